' Declares a block of this form's WithEvents controls and adds a timed wait that keeps the UI
' responsive. WaitSync sets Timer1 to the requested interval and starts it. It then spins on
' Application.DoEvents until Timer1.Enabled turns False, so window messages, including the timer's
' Tick and any button clicks, keep being processed while the caller waits. It never awaits
' anything, so callers that Await it still sit in that loop and then receive an already completed
' task.
Imports System.Math
Imports System.Convert
Imports System.Threading.Thread


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checkbox and text box fields come in pairs that share a suffix, such as chkX100sqlMode7 with
    ''' txtX100sqlMode7. The WithEvents modifier lets Handles clauses on this form bind to their
    ''' events. chkX100sqlMode8 has no matching text box among these fields.
    ''' </summary>
    Friend WithEvents chkX100sqlMode8 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100sqlMode7 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100sqlMode7 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100sqlMode6 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100sqlMode6 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100sqlMode5 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100sqlMode5 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100sqlMode4 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100sqlMode4 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100sqlMode3 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100sqlMode3 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100sqlMode2 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100sqlMode2 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100sqlMode1 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100sqlMode1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100sqlMode0 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100sqlMode0 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The band fields follow the same pairing, four per prefix (fm, nfm, am), numbered 1 to 4.
    ''' </summary>
    Friend WithEvents chkX100fmSenseBand4 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100fmSenseBand4 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100fmSenseBand3 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100fmSenseBand3 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100fmSenseBand2 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100fmSenseBand2 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100fmSenseBand1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100fmSenseBand1 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100nfmSenseBand4 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100nfmSenseBand4 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100nfmSenseBand3 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100nfmSenseBand3 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100nfmSenseBand2 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100nfmSenseBand2 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100nfmSenseBand1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100nfmSenseBand1 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100amSenseBand4 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100amSenseBand4 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100amSenseBand3 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100amSenseBand3 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100amSenseBand2 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100amSenseBand2 As System.Windows.Forms.TextBox
    Friend WithEvents chkX100amSenseBand1 As System.Windows.Forms.CheckBox
    Friend WithEvents txtX100amSenseBand1 As System.Windows.Forms.TextBox
    Friend WithEvents lblDSPeraseOnly As System.Windows.Forms.Label
    Friend WithEvents chkAlertBeepAfterFactTest As System.Windows.Forms.CheckBox
    Friend WithEvents chkDoOScheck As System.Windows.Forms.CheckBox
    Friend WithEvents lblTestFreqWFM As System.Windows.Forms.Label
    Friend WithEvents lblTxRxTest As System.Windows.Forms.Label
    Friend WithEvents btnClearHFnameM62W As System.Windows.Forms.Button
    Friend WithEvents btnReadHFnameM62W As System.Windows.Forms.Button
    Friend WithEvents btnReadHFname As System.Windows.Forms.Button
    Friend WithEvents btnWriteHFnameM62W As System.Windows.Forms.Button
    Friend WithEvents btnWriteHFname As System.Windows.Forms.Button
    Friend WithEvents chkSkipCPUverCheck As System.Windows.Forms.CheckBox
    Friend WithEvents btnCPUandDSPupdate As System.Windows.Forms.Button
    Friend WithEvents grpVersionRead As System.Windows.Forms.GroupBox
    Friend WithEvents grpSerialCSM As System.Windows.Forms.GroupBox
    Friend WithEvents grpDSP As System.Windows.Forms.GroupBox
    Friend WithEvents btnDmy2 As System.Windows.Forms.Button
    Friend WithEvents btnDmy1 As System.Windows.Forms.Button

    ''' <summary>
    ''' Waits about TimeVal milliseconds and returns 0. TimeVal is an Int16, so the longest wait is
    ''' 32767 ms. Timer.Interval rejects values below 1 with an ArgumentOutOfRangeException, so zero
    ''' or negative input fails before the wait starts.
    ''' </summary>
    Public Async Function WaitSync(ByVal TimeVal As Int16) As Task(Of Integer)
        Timer1.Interval = TimeVal
        Timer1.Enabled = True
        ' A WinForms Timer keeps ticking until it is disabled, so this loop ends only when
        ' something sets Enabled back to False; if nothing does, the loop never exits. Because
        ' DoEvents runs other handlers here, one of them can call WaitSync again and reset the
        ' same Timer1.
        While Timer1.Enabled = True
            Application.DoEvents()
        End While
        Return (0)
    End Function

End Class
