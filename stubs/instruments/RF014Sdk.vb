' Stand-in for the radio test set SDK, not the real library. It talks to no instrument:
' every call succeeds, one device is reported, and monitors read back only what was set.
' Readings that nothing sets stay 0.

Option Strict Off
Option Explicit On

Imports System.Text

Public Enum RF014Status
    Success = 0
End Enum

Public Enum RF014System
    AribStdT98Fsk4 = 0
    AribStdT61 = 1
End Enum

Public Enum RF014Mode
    TxTest = 0
    RxTest = 1
End Enum

Public Enum RF014BbType
    T98Fsk4ContPn9 = 0
    T98Fsk4TestTone = 1
    T61ContPn9 = 2
    Custom = 3
End Enum

Public Enum RF014RfOutMode
    Off = 0
    OffOutput = 1
    Cw = 2
    [Mod] = 3
End Enum

' 0 (the default) means the alarm is not raised.
Public Enum RF014Alarm
    [Set] = 1
End Enum

' Callers also compare against 0, so Ok must be 0.
Public Enum RF014OverUnder
    Ok = 0
End Enum

' The caller reports Disable as 0 and Enable as 1.
Public Enum RF014State
    Disable = 0
    Enable = 1
End Enum

Public Enum RF014Support
    Supported = 1
End Enum

Public Enum RF014BbState
    Exist = 1
End Enum

Public Structure RF014TxMonitor
    Public TxRfFrequency As Double
    Public TxRfPower As Double
    Public FskError As Double
    Public DeviationPeakToPeak As Double
    Public OccupiedBandwidth As Double
    Public TxRangeOver As RF014OverUnder
    Public TxRangeUnder As RF014OverUnder
    Public NoBurst As RF014Alarm
    Public BatteryLow As RF014Alarm
    Public BatteryOver As RF014Alarm
    Public TemperatureOver As RF014Alarm
    Public PllUnlock As RF014Alarm
    Public QmodUnlock As RF014Alarm
    Public TxRfPowerOver As RF014Alarm
End Structure

Public Structure RF014TxMonitorEx
    Public TxRfFrequency As Double
    Public TxRfPower As Double
    Public FskError As Double
    Public DeviationPeakToPeak As Double
    Public Plus3SymbolDeviation As Double
    Public Plus1SymbolDeviation As Double
    Public Minus1SymbolDeviation As Double
    Public Minus3SymbolDeviation As Double
    Public NoBurst As RF014Alarm
    Public BatteryLow As RF014Alarm
    Public BatteryOver As RF014Alarm
    Public TemperatureOver As RF014Alarm
    Public PllUnlock As RF014Alarm
    Public QmodUnlock As RF014Alarm
    Public TxRfPowerOver As RF014Alarm
End Structure

Public Structure RF014RxMonitor
    Public RxAfLevel As Double
    Public BerClockError As RF014Alarm
    Public BatteryLow As RF014Alarm
    Public BatteryOver As RF014Alarm
    Public TemperatureOver As RF014Alarm
    Public PllUnlock As RF014Alarm
    Public QmodUnlock As RF014Alarm
    Public TxRfPowerOver As RF014Alarm
End Structure

Public Structure RF014TxAdjacentChannel
    Public UpperAcpr As Double
    Public LowerAcpr As Double
End Structure

Public Structure RF014TxHarmonics
    Public SecondRatio As Double
    Public ThirdRatio As Double
End Structure

Public Class RF014Sdk

    ' Room for one serial number in the buffer passed to GetSerialNumbers.
    Public Const SerialBufferLength As Integer = 32

    Private Const StandInSerial As String = "STANDIN"
    Private Shared ReadOnly StandInHandle As New IntPtr(1)

    Private Shared _txRfFrequency As Double
    Private Shared _bypassInverseSinc As RF014State
    Private Shared _basebandFile As String = ""

    Public Shared Function GetLibraryVersionEx(ByRef major As Byte, ByRef minor As Byte, ByRef patch As Byte) As RF014Status
        major = 0
        minor = 0
        patch = 0
        Return RF014Status.Success
    End Function

    Public Shared Function GetDeviceCount(ByVal system As RF014System, ByRef count As Integer) As RF014Status
        count = 1
        Return RF014Status.Success
    End Function

    ' Serial numbers come back comma-separated in buffer.
    Public Shared Function GetSerialNumbers(ByVal system As RF014System, ByVal buffer As StringBuilder, ByVal maxCount As Integer, ByRef count As Integer) As RF014Status
        buffer.Length = 0
        If maxCount < 1 Then
            count = 0
        Else
            buffer.Append(StandInSerial)
            count = 1
        End If
        Return RF014Status.Success
    End Function

    Public Shared Function Open(ByVal system As RF014System, ByVal serialNumber As String, ByRef handle As IntPtr) As RF014Status
        handle = StandInHandle
        Return RF014Status.Success
    End Function

    Public Shared Function Close(ByVal handle As IntPtr) As RF014Status
        Return RF014Status.Success
    End Function

    Public Shared Function GetFirmwareVersionEx(ByVal handle As IntPtr, ByRef major As Byte, ByRef minor As Byte, ByRef patch As Byte) As RF014Status
        major = 0
        minor = 0
        patch = 0
        Return RF014Status.Success
    End Function

    Public Shared Function SetMode(ByVal handle As IntPtr, ByVal mode As RF014Mode) As RF014Status
        Return RF014Status.Success
    End Function

    Public Shared Function SetTxRfFrequency(ByVal handle As IntPtr, ByVal frequency As Double) As RF014Status
        _txRfFrequency = frequency
        Return RF014Status.Success
    End Function

    Public Shared Function GetTxMonitor(ByVal handle As IntPtr, ByRef monitor As RF014TxMonitor) As RF014Status
        monitor = New RF014TxMonitor
        monitor.TxRfFrequency = _txRfFrequency
        Return RF014Status.Success
    End Function

    Public Shared Function GetTxMonitorEx(ByVal handle As IntPtr, ByRef monitor As RF014TxMonitorEx) As RF014Status
        monitor = New RF014TxMonitorEx
        monitor.TxRfFrequency = _txRfFrequency
        Return RF014Status.Success
    End Function

    Public Shared Function ExecuteAdjustRange(ByVal handle As IntPtr) As RF014Status
        Return RF014Status.Success
    End Function

    ' progress is called with the percentage done.
    Public Shared Function ExecuteTxAdjacentChannel(ByVal handle As IntPtr, ByRef result As RF014TxAdjacentChannel, ByVal progress As Func(Of Double, Integer)) As RF014Status
        result = New RF014TxAdjacentChannel
        If progress IsNot Nothing Then progress(100)
        Return RF014Status.Success
    End Function

    Public Shared Function ExecuteTxHarmonics(ByVal handle As IntPtr, ByRef result As RF014TxHarmonics, ByVal progress As Func(Of Double, Integer)) As RF014Status
        result = New RF014TxHarmonics
        If progress IsNot Nothing Then progress(100)
        Return RF014Status.Success
    End Function

    Public Shared Function GetTxT98Fsk4BypassInverseSincSupported(ByVal handle As IntPtr, ByRef support As RF014Support) As RF014Status
        support = RF014Support.Supported
        Return RF014Status.Success
    End Function

    Public Shared Function SetTxT98Fsk4BypassInverseSinc(ByVal handle As IntPtr, ByVal state As RF014State) As RF014Status
        _bypassInverseSinc = state
        Return RF014Status.Success
    End Function

    Public Shared Function GetTxT98Fsk4BypassInverseSinc(ByVal handle As IntPtr, ByRef state As RF014State) As RF014Status
        state = _bypassInverseSinc
        Return RF014Status.Success
    End Function

    Public Shared Function SetRxRfOutFrequency(ByVal handle As IntPtr, ByVal frequency As Double) As RF014Status
        Return RF014Status.Success
    End Function

    Public Shared Function SetRxRfOutLevel(ByVal handle As IntPtr, ByVal level As Double) As RF014Status
        Return RF014Status.Success
    End Function

    Public Shared Function SetRxBasebandDataType(ByVal handle As IntPtr, ByVal type As RF014BbType) As RF014Status
        Return RF014Status.Success
    End Function

    Public Shared Function SetRxRfOutMode(ByVal handle As IntPtr, ByVal mode As RF014RfOutMode) As RF014Status
        Return RF014Status.Success
    End Function

    Public Shared Function GetRxMonitor(ByVal handle As IntPtr, ByRef monitor As RF014RxMonitor) As RF014Status
        monitor = New RF014RxMonitor
        Return RF014Status.Success
    End Function

    ' Reports Exist once the same file has been written with WriteCustomBasebandData.
    Public Shared Function CheckCustomBasebandData(ByVal handle As IntPtr, ByVal fileName As String, ByRef state As RF014BbState) As RF014Status
        If _basebandFile <> "" AndAlso String.Equals(_basebandFile, fileName, StringComparison.OrdinalIgnoreCase) Then
            state = RF014BbState.Exist
        Else
            state = 0
        End If
        Return RF014Status.Success
    End Function

    ' Each callback is called with the percentage done of its stage.
    Public Shared Function WriteCustomBasebandData(ByVal handle As IntPtr, ByVal fileName As String, ByVal eraseProgress As Action(Of Double), ByVal writeProgress As Action(Of Double), ByVal verifyProgress As Action(Of Double)) As RF014Status
        If eraseProgress IsNot Nothing Then eraseProgress(100)
        If writeProgress IsNot Nothing Then writeProgress(100)
        If verifyProgress IsNot Nothing Then verifyProgress(100)
        _basebandFile = fileName
        Return RF014Status.Success
    End Function

End Class
