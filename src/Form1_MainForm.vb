Imports System.Runtime.InteropServices

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Partial Friend NotInheritable Class StatusBoxUpdater
        ''' <summary>
        ''' Must be assigned before any Set call, or it throws a NullReferenceException.
        ''' </summary>
        Public TargetBox As TextBox

        Friend Sub SetRedBackColor()
            TargetBox.BackColor = Color.Red
        End Sub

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
        Public ProgressText As String
        Public Owner As Form1

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Owner must be set first. ProgressText is copied to the box as is, including Nothing.
        ''' </summary>
        Friend Sub UpdateProgressText()
            Owner.txtX100senseProgress.Text = ProgressText
        End Sub
    End Class

    ''' <summary>
    ''' These are bit flags for ExitWindowsEx, combined with Or, for example EWX_SHUTDOWN Or
    ''' EWX_FORCE = &amp;H5. Keep the values as they are.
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
    ''' Pack:=1 keeps Luid at offset 4, matching the native TOKEN_PRIVILEGES with a single
    ''' LUID_AND_ATTRIBUTES entry (16 bytes). Default alignment would pad Long to offset 8. Only one
    ''' privilege fits.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, Pack:=1)>
    Private Structure TOKEN_PRIVILEGES
        Public PrivilegeCount As Integer
        Public Luid As Long
        Public Attributes As Integer
    End Structure

    Public Enum TxRxTest
        Non
        Tx
        Rx
        TR_Tx
        TR_Rx
        ''' <summary>
        ''' TxOnly and RxOnly are pinned to 11 and 12, apart from the implicit 0 to 4 above.
        ''' </summary>
        TxOnly = 11
        RxOnly = 12
    End Enum

    ''' <summary>
    ''' Values are implicit, from TestTemp = 0 to TestMinus3BT = 36. Inserting or reordering a
    ''' member renumbers every later slot.
    ''' </summary>
    Public Enum resultOrder As Integer
        TestTemp
        TestFreq
        TestPowH
        TestPowM
        TestPowL
        TestDev
        TestSql
        TestSmt
        TestSmt2
        TestCS
        TestBER
        TestAgc
        Test1KHZ
        TestObw
        TestAcprH
        TestAcprM
        TestAcprL
        TestHarmH
        TestHarmM
        TestHarmL
        TestFskError
        TestPlus3
        TestPlus1
        TestMinus1
        TestMinus3
        TestFreqRx
        TestBER26V
        TestDev2
        TestBERbt
        TestBatt
        TestCurrent
        TestDevBT
        TestFskErrorBT
        TestPlus3BT
        TestPlus1BT
        TestMinus1BT
        TestMinus3BT
    End Enum

    ''' <summary>
    ''' Blank lines do not affect numbering, so wfmSense = 0 and clockShiftOn = 65. Inserting a
    ''' member shifts all later values.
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
