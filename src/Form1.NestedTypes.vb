' Defines helpers and constants that Form1 uses: two small classes that update text boxes, enums
' for result codes, CSV save modes, test modes and result slot indexes, and Win32 declarations for
' shutting Windows down. The helper methods take no arguments, so their public fields must be
' assigned before any method is called. The Win32 functions are used in sequence: open the current
' process token, look up the shutdown privilege LUID, enable it with AdjustTokenPrivileges, close
' the token, then call ExitWindowsEx.
Imports System.Runtime.InteropServices

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Partial Friend NotInheritable Class StatusBoxUpdater
        ''' <summary>
        ''' Must be set before any Set method runs. Each method changes only one color property, so
        ''' a full red-on-white look needs both SetRedBackColor and SetWhiteForeColorOnRed.
        ''' </summary>
        Public TargetBox As TextBox

        Friend Sub SetRedBackColor()
            TargetBox.BackColor = Color.Red
        End Sub

        ''' <summary>
        ''' Has the same effect as SetWhiteForeColorOnGreen. The name only pairs it with a
        ''' background.
        ''' </summary>
        Friend Sub SetWhiteForeColorOnRed()
            TargetBox.ForeColor = Color.White
        End Sub

        Friend Sub SetGreenBackColor()
            TargetBox.BackColor = Color.Green
        End Sub

        Friend Sub SetWhiteForeColorOnGreen()
            TargetBox.ForeColor = Color.White
        End Sub

        Friend Sub SetOrangeBackColor()
            TargetBox.BackColor = Color.Orange
        End Sub

        Friend Sub SetBlackForeColor()
            TargetBox.ForeColor = Color.Black
        End Sub
    End Class

    Friend NotInheritable Class ProgressTextUpdater
        ''' <summary>
        ''' Both fields must be set before UpdateProgressText, which copies ProgressText into
        ''' Owner's txtX100senseProgress box.
        ''' </summary>
        Public ProgressText As String
        Public Owner As Form1

        Public Sub New()
        End Sub

        Friend Sub UpdateProgressText()
            Owner.txtX100senseProgress.Text = ProgressText
        End Sub
    End Class

    ''' <summary>
    ''' These are ExitWindowsEx uFlags bits and can be combined with Or. For example, EWX_SHUTDOWN
    ''' Or EWX_FORCE gives &amp;H5.
    ''' </summary>
    Public Enum ExitWindows
        EWX_LOGOFF = &H0
        EWX_SHUTDOWN = &H1
        EWX_REBOOT = &H2
        EWX_POWEROFF = &H8
        EWX_RESTARTAPPS = &H40
        EWX_FORCE = &H4
        EWX_FORCEIFHUNG = &H10
    End Enum

    ''' <summary>
    ''' Implicit values run from OK = 0 to DATA_SAVE_NG = 6.
    ''' </summary>
    Public Enum REP
        OK
        NON_035
        X100_NG
        NG
        ABORT
        START
        DATA_SAVE_NG
    End Enum

    Public Enum SAVE_CSV
        FROM_RIG
        FROM_ME_ONLY_CHECKED
        FROM_ME_ALL
    End Enum

    ''' <summary>
    ''' With Pack:=1 the layout is 4 + 8 + 4 = 16 bytes, matching the native structure with one
    ''' LUID_AND_ATTRIBUTES entry. Default alignment would pad Luid to offset 8, giving 24 bytes.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Private Structure TOKEN_PRIVILEGES
        Public PrivilegeCount As Integer
        Public Luid As Long
        Public Attributes As Integer
    End Structure

    ''' <summary>
    ''' Combined with Or for OpenProcessToken, these give &amp;H28.
    ''' </summary>
    Private Const TOKEN_ADJUST_PRIVILEGES As Integer = &H20
    Private Const TOKEN_QUERY As Integer = &H8
    Private Const SE_PRIVILEGE_ENABLED As Integer = &H2
    Private Const SE_SHUTDOWN_NAME As String = "SeShutdownPrivilege"

    Private Declare Function GetCurrentProcess Lib "kernel32" () As IntPtr
    Private Declare Function OpenProcessToken Lib "advapi32" (ByVal ProcessHandle As IntPtr, ByVal DesiredAccess As Integer, ByRef TokenHandle As IntPtr) As Boolean
    Private Declare Auto Function LookupPrivilegeValue Lib "advapi32" (ByVal lpSystemName As String, ByVal lpName As String, ByRef lpLuid As Long) As Boolean
    ''' <summary>
    ''' NewState is passed ByRef so the native side receives a pointer. PreviousState and
    ''' ReturnLength can be IntPtr.Zero when the old state is not needed.
    ''' </summary>
    Private Declare Function AdjustTokenPrivileges Lib "advapi32" (ByVal TokenHandle As IntPtr, ByVal DisableAllPrivileges As Boolean, ByRef NewState As TOKEN_PRIVILEGES, ByVal BufferLength As Integer, ByVal PreviousState As IntPtr, ByVal ReturnLength As IntPtr) As Boolean
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Boolean
    ''' <summary>
    ''' Shutdown, reboot and power-off fail unless SeShutdownPrivilege is enabled in this process's
    ''' token first.
    ''' </summary>
    Private Declare Function ExitWindowsEx Lib "user32" (ByVal uFlags As ExitWindows, ByVal dwReason As Integer) As Boolean

    ''' <summary>
    ''' The first five members take 0 to 4. TxOnly and RxOnly are pinned to 11 and 12, so 5 to 10
    ''' are unused.
    ''' </summary>
    Public Enum TxRxTest
        Non
        Tx
        Rx
        TR_Tx
        TR_Rx
        TxOnly = 11
        RxOnly = 12
    End Enum

    ''' <summary>
    ''' Values are implicit, from Temperature = 0 to M3BT = 36. Inserting or reordering a
    ''' member renumbers every later slot.
    ''' </summary>
    Public Enum resultOrder As Integer
        Temperature
        Frequency
        Tx_PowerH
        Tx_PowerM
        Tx_PowerL
        Deviation
        Squelch
        SINAD
        SINAD2
        ChannelSpace
        BER
        AGC
        Distortion1KHZ
        OwBw
        ACPHigh
        ACPMid
        ACPLow
        SpuriousHigh
        SpuriousMid
        SpuriousLow
        FskError
        data00
        data01
        data10
        data11
        Freq2
        BER26V
        Deviation2
        BERbt
        Batt
        Current
        DeviationBT
        FskErrorBT
        P3BT
        P1BT
        M1BT
        M3BT
    End Enum

    ''' <summary>
    ''' Values are implicit from wfmSense = 0 and blank lines do not affect them. For example,
    ''' fmDist = 10, amBand1Sense = 31 and clockShiftOn = 65, giving 66 slots.
    ''' </summary>
    Public Enum resultOrderX100 As Integer

        wfmSense
        wfmSmeter

        fmBand1Sense
        fmBand2Sense
        fmBand3Sense
        fmBand4Sense
        nfmBand1Sense
        nfmBand2Sense
        nfmBand3Sense
        nfmBand4Sense

        fmDist
        fmSN
        extAF
        ctcss
        dcs

        fmBand1sql
        fmBand1smt
        fmBand2sql
        fmBand2smt
        fmBand3sql
        fmBand3smt
        fmBand4sql
        fmBand4smt

        nfmBand1sql
        nfmBand1smt
        nfmBand2sql
        nfmBand2smt
        nfmBand3sql
        nfmBand3smt
        nfmBand4sql
        nfmBand4smt

        amBand1Sense
        amBand2Sense
        amBand3Sense
        amBand4Sense
        amBand1sql
        amBand1smt
        amBand2sql
        amBand2smt
        amBand3sql
        amBand3smt
        amBand4sql
        amBand4smt

        berT98band1
        berT98band2
        berT98band3
        berT98band4
        berT98free
        berQPSKband1
        berQPSKband2
        berQPSKband3
        berQPSKband4
        berQPSKfree

        digBand1sql
        digBand1smt
        digBand2sql
        digBand2smt
        digBand3sql
        digBand3smt
        digBand4sql
        digBand4smt

        att
        atton

        fcount
        clockShift
        clockShiftOn
    End Enum

End Class
