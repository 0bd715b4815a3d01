' Stand-in for the power supply DLL, not the real library. It talks to no supply:
' every call succeeds, and TMI_MoniDataQ reads back the voltage and current last set.

Option Strict Off
Option Explicit On

Public Module TMI

    Public Const Output_OFF As Integer = 0
    Public Const Output_ON As Integer = 1
    Public Const Preset_ON As Integer = 1
    Public Const Display_ON As Integer = 1

    Private ReadOnly _voltage As New Dictionary(Of Integer, Double)
    Private ReadOnly _current As New Dictionary(Of Integer, Double)

    ' Returns a device id greater than 0 on success.
    Public Function TMI_HandleOpen(ByVal model As String, ByVal address As String) As Integer
        Return 1
    End Function

    ' The remaining functions return 0 on success and a negative value on error.
    Public Function TMI_HandleClose(ByVal id As Integer) As Integer
        Return 0
    End Function

    Public Function TMI_RemoteLocal(ByVal id As Integer) As Integer
        Return 0
    End Function

    Public Function TMI_MainOutput(ByVal id As Integer, ByVal state As Integer) As Integer
        Return 0
    End Function

    Public Function TMI_OutputSel(ByVal id As Integer, ByVal output As Integer, ByVal state As Integer) As Integer
        Return 0
    End Function

    Public Function TMI_Display(ByVal id As Integer, ByVal state As Integer) As Integer
        Return 0
    End Function

    Public Function TMI_Preset(ByVal id As Integer, ByVal state As Integer) As Integer
        Return 0
    End Function

    Public Function TMI_Voltage(ByVal id As Integer, ByVal output As Integer, ByVal index As Integer, ByVal value As Double) As Integer
        _voltage(output) = value
        Return 0
    End Function

    Public Function TMI_Current(ByVal id As Integer, ByVal output As Integer, ByVal index As Integer, ByVal value As Double) As Integer
        _current(output) = value
        Return 0
    End Function

    ' cvcc is left 0.
    Public Function TMI_MoniDataQ(ByVal id As Integer, ByVal output As Integer, ByRef voltage As Double, ByRef current As Double, ByRef cvcc As Byte) As Integer
        voltage = 0
        current = 0
        cvcc = 0
        If _voltage.ContainsKey(output) Then voltage = _voltage(output)
        If _current.ContainsKey(output) Then current = _current(output)
        Return 0
    End Function

End Module
