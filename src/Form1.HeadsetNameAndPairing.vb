' Form1 drives devices over serial links using text commands that start with "AL~", and each
' handler checks the reply string for "OK", "NG" or empty. Most handlers use _serialIo. The name
' writer, the model writer and the headset reset use sio4, and each of those closes sio4 when it
' finishes. Any handler that talks to the port while Timer2 may be running first saves Timer2's
' Enabled state, stops it, waits 150 ms and restores it afterwards, with EnableOrDisableButton
' locking the controls in between. WriteHFmodel chains a name write, per-model configuration
' writes and a restart, retrying each up to three times, and every failure jumps to one error
' message before the shared cleanup. The pairing handlers fill listPairing from the device and
' send the first 12 characters of the selected entry back as the target.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents chkEcho As System.Windows.Forms.CheckBox
    Friend WithEvents chkCrLf As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoCr As System.Windows.Forms.CheckBox
    Friend WithEvents chkNonStop As System.Windows.Forms.CheckBox
    Friend WithEvents chkTailOnly As System.Windows.Forms.CheckBox
    Friend WithEvents chkTimeout As System.Windows.Forms.CheckBox
    Friend WithEvents btnBTstart As System.Windows.Forms.Button
    Friend WithEvents btnBK2write As System.Windows.Forms.Button
    Friend WithEvents btnBKwrite As System.Windows.Forms.Button
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents btnBTpairing As System.Windows.Forms.Button
    Friend WithEvents btnBTvox As System.Windows.Forms.Button
    Friend WithEvents btnBTcb As System.Windows.Forms.Button
    Friend WithEvents btnWriteVoxThresh As System.Windows.Forms.Button
    Friend WithEvents btnReadVoxThresh As System.Windows.Forms.Button
    Friend WithEvents btnRxTest As System.Windows.Forms.Button
    Friend WithEvents btnRxTestSTJR As System.Windows.Forms.Button
    Friend WithEvents btnRxTestSTJRT As System.Windows.Forms.Button
    Friend WithEvents btnBtVoice As System.Windows.Forms.Button
    Friend WithEvents btnBTserialSave As System.Windows.Forms.Button
    Friend WithEvents txtBTserial As System.Windows.Forms.TextBox
    Friend WithEvents txtBTreply As System.Windows.Forms.TextBox
    Friend WithEvents txtBTserialSaveFile As System.Windows.Forms.TextBox
    Friend WithEvents txtBtVoiceNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtByte As System.Windows.Forms.TextBox
    Friend WithEvents btnBTserialSaveFile As System.Windows.Forms.Button
    Friend WithEvents btnBTportReset As System.Windows.Forms.Button
    Friend WithEvents cmbBTchan As System.Windows.Forms.ComboBox
    Friend WithEvents chkTest As System.Windows.Forms.CheckBox
    Friend WithEvents chkTest1KHZ As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestAcprH As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestAcprL As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestAcprM As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestAgc As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestDev As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestDev2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestDevBT As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestFreq As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestFreq2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestFskError As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestFskErrorBT As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestHarmH As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestHarmL As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestHarmM As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestObw As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestPowH As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestPowL As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestPowM As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestSmt As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestSmt2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestSql As System.Windows.Forms.CheckBox
    Friend WithEvents chkTestTemp As System.Windows.Forms.CheckBox
    Friend WithEvents txtDebug As System.Windows.Forms.TextBox
    Friend WithEvents listPairing As System.Windows.Forms.ListBox
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents txtHFname As System.Windows.Forms.TextBox
    Friend WithEvents chkEMS87 As System.Windows.Forms.CheckBox
    Friend WithEvents chkNoAG As System.Windows.Forms.CheckBox

    ''' <summary>
    ''' Of these three serial_io objects, only sio4 is used in this code: the name read and write,
    ''' the model write and the headset reset go through it, and each of them closes it when done.
    ''' </summary>
    Public sio2 As New serial_io
    Public sio3 As New serial_io
    Public sio4 As New serial_io
    Dim strModel As String
    Dim strHSmodel As String
    Dim HScolor As Color = Color.LightSkyBlue
    ''' <summary>
    ''' Declared with an upper bound of 100, so the array holds 101 strings, indices 0 to 100.
    ''' </summary>
    Dim strPSW(100) As String
    Dim strBTfileHeading As String = "name,version,serial,address,date"

    ''' <summary>
    ''' Each of these is a complete command line, not a payload: WriteHFmodel passes it to
    ''' SioSendData as it is, and the Ctrl+Shift handlers display it as it is.
    ''' </summary>
    Dim strEMS87PSkeyCharge As String
    Dim strEMS87PSkeyGain As String
    Dim strEMS83PSkeyDSP11 As String
    Dim strEMS83PSkeyDSP12 As String

    ''' <summary>
    ''' WriteHFmodel sends the WNC pair for EMS87WNC and the EME83W pair for EME83WNC, and swaps in
    ''' the matching 9dB pair when OptionCheckBox is checked.
    ''' </summary>
    Dim strEMS87W_PSkeyDSP44 As String
    Dim strEMS87W_PSkeyDSP45 As String
    Dim strEMS87WNC_PSkeyDSP44 As String
    Dim strEMS87WNC_PSkeyDSP45 As String
    Dim strEMS87WNC9dB_PSkeyDSP44 As String
    Dim strEMS87WNC9dB_PSkeyDSP45 As String
    Dim strEME83W_PSkeyDSP44 As String
    Dim strEME83W_PSkeyDSP45 As String
    Dim strEME83W9dB_PSkeyDSP44 As String
    Dim strEME83W9dB_PSkeyDSP45 As String

    ''' <summary>
    ''' Locks or unlocks the serial-related controls as one group, so no second command can start
    ''' while one is in progress; each caller passes False before the exchange and True in its
    ''' cleanup.
    ''' </summary>
    Private Sub EnableOrDisableButton(ByVal truefalse As Boolean)
        '2G
        btnBTpairing.Enabled = truefalse
        btnBTcb.Enabled = truefalse
        btnBTstart.Enabled = truefalse
        btnBTvox.Enabled = truefalse
        btnReadVoxThresh.Enabled = truefalse
        btnWriteVoxThresh.Enabled = truefalse
        btnBTserialSave.Enabled = truefalse
        btnBTportReset.Enabled = truefalse
        btnBTserialSaveFile.Enabled = truefalse
        txtBTserial.Enabled = truefalse
        cmbComm1.Enabled = truefalse
        cmbBaud.Enabled = truefalse
        chkEcho.Enabled = truefalse
        chkNoCr.Enabled = truefalse
        chkCrLf.Enabled = truefalse
        chkTailOnly.Enabled = truefalse
        btnBtVoice.Enabled = truefalse
    End Sub

    ''' <summary>
    ''' Reads the channel in two steps: debug output is switched off and must be acknowledged with
    ''' "OK" before the channel query is sent; the reply is then mapped to a zero-based index in
    ''' cmbBTchan.
    ''' </summary>
    Private Sub btnReadChan_Click(sender As Object, e As EventArgs)
        Dim Timer2_EnabledBackup As Boolean
        EnableOrDisableButton(False)
        Timer2_EnabledBackup = Timer2.Enabled
        If Timer2.Enabled Then
            Timer2.Enabled = False
            ' Gives the stopped timer a pause before the port is used; the wait is skipped when
            ' the timer was already off.
            Wait(150)
        End If
        strRx = _serialIo.SioSendData("AL~BTDEBUGOFF", 200)
        If strRx = "OK" Then
            strRx = _serialIo.SioSendData("AL~ch", 200)
            ' Accepts "1" to "9" and "10" to "39"; for example, "12" gives SelectedIndex 11. Any
            ' other reply, including an empty one, jumps to the ERR label inside the Else branch,
            ' so both kinds of failure share one message.
            If (System.Text.RegularExpressions.Regex.IsMatch(strRx, "^[1-9]$")) Then
                cmbBTchan.SelectedIndex = Val(strRx) - 1
            ElseIf (System.Text.RegularExpressions.Regex.IsMatch(strRx, "^[123][0-9]$")) Then
                cmbBTchan.SelectedIndex = Val(strRx) - 1
            Else
                GoTo ERR
            End If
        Else
ERR:
            MsgBox("ERR")
        End If
        ' Restored on every path, so a failed read never leaves polling stopped or the buttons
        ' locked.
        Timer2.Enabled = Timer2_EnabledBackup
        EnableOrDisableButton(True)
    End Sub

    ''' <summary>
    ''' Writes the selected channel back to the device: SelectedIndex 4 formats as "05", so the
    ''' command is "AL~CH05"; with no selection, index -1 formats as "00".
    ''' </summary>
    Private Sub btnWriteChan_Click(sender As Object, e As EventArgs)
        Dim Timer2_EnabledBackup As Boolean
        EnableOrDisableButton(False)
        Timer2_EnabledBackup = Timer2.Enabled
        If Timer2.Enabled Then
            Timer2.Enabled = False
            Wait(150)
        End If
        strRx = _serialIo.SioSendData("AL~BTDEBUGOFF", 200)
        If strRx = "OK" Then
            ' チャンネル設定
            strRx = _serialIo.SioSendData("AL~CH" & Format(cmbBTchan.SelectedIndex + 1, "00"), 200)
            ' Only "OK" counts as success and needs no further action; any other reply goes to the
            ' shared ERR message.
            If strRx = "OK" Then

            Else
                GoTo ERR
            End If
        Else
ERR:
            MsgBox("ERR")
        End If
        Timer2.Enabled = Timer2_EnabledBackup
        EnableOrDisableButton(True)
    End Sub

    ''' <summary>
    ''' The port handlers save and restore Timer2.Enabled directly, so a handler that runs while
    ''' this box is checked brings polling back when it finishes.
    ''' </summary>
    Private Sub chkTest_CheckedChanged(sender As Object, e As EventArgs) Handles chkTest.CheckedChanged
        If chkTest.Checked Then
            Timer2.Enabled = True
        Else
            Timer2.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Sends AL~BTPR with a 2-second timeout and treats only an empty reply as a failure; the port
    ''' is closed afterwards whether or not a reply arrived.
    ''' </summary>
    Private Sub btnDPX2pairingMode_Click(sender As Object, e As EventArgs)

        strRx = _serialIo.SioSendData("AL~BTPR", 2000)
        If strRx = "" Then
ERR:
            MsgBox("ERR")
        End If
        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Same pattern as the DPX2 handler but on sio4 with AL~RST: only a missing reply counts as an
    ''' error, and sio4 is closed afterwards.
    ''' </summary>
    Private Sub btnHSpairingMode_Click(sender As Object, e As EventArgs) Handles btnHSpairingMode.Click

        strRx = sio4.SioSendData("AL~RST", 2000)
        If strRx = "" Then
ERR:
            MsgBox("ERR")
        End If
        sio4.SioClose()

    End Sub

    ''' <summary>
    ''' Works in two stages: AL~BTPI? returns the number of paired devices, then AL~BTPI0, AL~BTPI1
    ''' and so on fetch each entry. Only an empty reply is retried, 10 tries in all with 200 ms
    ''' between them; any non-empty reply ends the loop after one pass.
    ''' </summary>
    Private Sub btReadPairing_Click(sender As Object, e As EventArgs)
        ' ペアリング情報を取り込む
        Dim i As Integer
        Dim cnt As Integer
        Dim Pcnt As Integer

        cnt = 10

        Do While cnt <> 0
            strRx = _serialIo.SioSendData("AL~BTPI?", 100)
            If String.IsNullOrEmpty(strRx) Then
                ' "NG"
                cnt = cnt - 1
                If cnt <> 0 Then
                    ' ペアリング解除は、すぐに反映されないので、適当に待つ
                    System.Threading.Thread.Sleep(200)
                Else
                    ' NG
                    MsgBox("ペアリング情報を取得できませんでした")
                    Exit Do
                End If
            ElseIf (strRx = "NG") Then
                MsgBox("Bluetoothの設定をONにしてからボタンを押してください")
                Exit Do
            ElseIf (strRx = "0") Then
                MsgBox("ペアリングされた機器はありません")
                listPairing.Items.Clear()
                Exit Do
            ElseIf (strRx.Length = 1) Then
                ' ペアリング台数 ex "5"
                listPairing.Items.Clear()
                ' A count is accepted only as a one-character reply, so a reply such as "12" falls
                ' to the last Else and is reported as a failure. For example, "3" sends AL~BTPI0,
                ' AL~BTPI1 and AL~BTPI2.
                Pcnt = CInt(strRx)
                For i = 0 To Pcnt - 1
                    strRx = _serialIo.SioSendData("AL~BTPI" & i, 100)
                    ' Each entry is cut to 99 characters; entry replies are not checked, so an
                    ' empty reply adds an empty line to the list.
                    listPairing.Items.Add(Mid(strRx, 1, 99))
                Next
                Exit Do
            Else
                MsgBox("ペアリング情報を取得できませんでした")
                Exit Do
            End If
        Loop
        ' Runs after every branch, including the failure messages.
        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Sends the first 12 characters of the selected entry after AL~BTSID and copies the same
    ''' command into txtDebug so it can be seen; the reply is stored but not checked, and the port
    ''' is closed even when nothing is selected.
    ''' </summary>
    Private Sub btConnectPairing_Click(sender As Object, e As EventArgs)
        ' 接続

        If (listPairing.SelectedItem <> "") Then
            txtDebug.Text = "AL~BTSID" & Mid(listPairing.SelectedItem, 1, 12)
            strRx = _serialIo.SioSendData("AL~BTSID" & Mid(listPairing.SelectedItem, 1, 12), 100)
        End If
        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Uses the same 12-character key as the connect handler, with AL~BTPC and a 500 ms timeout;
    ''' only "OK" counts as unpaired. listPairing is not refreshed, so the removed entry stays
    ''' visible until the list is read again.
    ''' </summary>
    Private Sub btDeletePairing_Click(sender As Object, e As EventArgs)
        ' ペアリング解除

        If (listPairing.SelectedItem <> "") Then
            txtDebug.Text = "AL~BTPC" & Mid(listPairing.SelectedItem, 1, 12)
            strRx = _serialIo.SioSendData("AL~BTPC" & Mid(listPairing.SelectedItem, 1, 12), 500)
            If String.IsNullOrEmpty(strRx) Then
                ' NG
                MsgBox("ペアリング情報を解除できませんでした。")
            ElseIf (strRx = "OK") Then
                MsgBox("ペアリング情報を解除しました")
            Else
                MsgBox("ペアリング情報を解除できませんでした")
            End If
        End If
        _serialIo.SioClose()

    End Sub

    Private Sub btnListClear_Click(sender As Object, e As EventArgs)
        ' リストクリア
        listPairing.Items.Clear()
    End Sub

    Private Sub btnClearComment_Click(sender As Object, e As EventArgs)
        txtComment.Text = ""
    End Sub

    ''' <summary>
    ''' Reads the comment area with AL~ROMDFFD0R and decodes the reply two hex digits per byte;
    ''' SetControl keeps the form locked from the send until the port is closed.
    ''' </summary>
    Private Sub btnComment_Click(sender As Object, e As EventArgs)
        Dim strResult As String
        Dim i As Integer

        SetControl(False)
        txtComment.Text = ""
        strResult = ""
        strRx = _serialIo.SioSendData("AL~ROMDFFD0R", 200)
        If strRx = "" Then
ERR:
            MsgBox("ERR")
        Else
            i = 1
            Do While (1)
                ' A 00 byte ends the text. Bytes below 20h or above 7Eh are dropped but still use
                ' up two digits, so only printable ASCII reaches txtComment; for example,
                ' "410A4200" gives "AB".
                If (Val("&H" & Mid(strRx, i, 2)) = 0) Then
                    Exit Do
                ElseIf (Val("&H" & Mid(strRx, i, 2)) < &H20) Then
                ElseIf (Val("&H" & Mid(strRx, i, 2)) > &H7E) Then
                Else
                    strResult = strResult & Chr(Val("&H" & Mid(strRx, i, 2)))
                End If
                i = i + 2
                ' i takes the values 1, 3, ..., 31, so at most 16 bytes (32 hex digits) are
                ' decoded, however long the reply is.
                If (i > &H20 - 1) Then
                    Exit Do
                End If
            Loop
            txtComment.Text = strResult
        End If
        _serialIo.SioClose()
        SetControl(True)
    End Sub
    ''' <summary>
    ''' Only an empty result is treated as failure; the "(default name)" returned for NG is
    ''' non-empty, so no error is shown for it.
    ''' </summary>
    Private Sub btnReadHFname_Click(sender As Object, e As EventArgs) Handles btnReadHFname.Click
        txtHFname.Text = ReadHFname()
        If txtHFname.Text = "" Then
            MessageBox.Show("失敗", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' The function name doubles as the result variable that the loop appends to. An empty reply
    ''' leaves it "", "NG" gives "(default name)", and any other reply is decoded as hex.
    ''' </summary>
    Private Function ReadHFname() As String
        Dim tmp2 As String

        ReadHFname = ""
        strRx = sio4.SioSendData("AL~PSR2D", 1000)
        If (String.IsNullOrEmpty(strRx)) Then
        ElseIf strRx = "NG" Then
            ReadHFname = "(default name)"
        Else
            ' Keeps the first 64 hex digits (32 bytes). Each pair in 20h to 7Eh is appended as a
            ' character; other pairs, including 00 padding, are skipped and do not end the text,
            ' so "41420000" gives "AB".
            strRx = Mid(strRx, 1, 64)
            Do While strRx <> ""
                tmp2 = Mid(strRx, 1, 2)
                If (Val("&H" & tmp2) >= &H20 And Val("&H" & tmp2) < &H7F) Then
                    ReadHFname = ReadHFname & Chr(Val("&H" & tmp2))
                End If
                strRx = Mid(strRx, 3)
            Loop
        End If
        sio4.SioClose()
    End Function

    ''' <summary>
    ''' The text is cut to 31 characters before encoding. WriteHFname leaves sio4 open, so it is
    ''' closed here; a nonzero return means the write failed.
    ''' </summary>
    Private Sub btnWriteHFname_Click(sender As Object, e As EventArgs) Handles btnWriteHFname.Click
        If (WriteHFname(Mid(txtHFname.Text, 1, 31)) <> 0) Then
            MsgBox("ERR")
        End If
        sio4.SioClose()
    End Sub

    ''' <summary>
    ''' Encodes the name as hex and writes it with AL~PSW2D; returns 0 only on an "OK" reply. Any
    ''' character outside 32 to 126 returns 1 before anything is sent.
    ''' </summary>
    Private Function WriteHFname(ByVal strName As String) As Integer
        Dim Comment As String

        Comment = ""
        Do While strName <> ""
            If Asc(Mid(strName, 1, 1)) >= 32 And Asc(Mid(strName, 1, 1)) < 127 Then
                ' Within the accepted range, Hex always produces exactly two digits, so each
                ' character adds two hex digits.
                Comment = Comment & Hex(Asc(Mid(strName, 1, 1)))
            Else
                GoTo ERR
            End If
            strName = Mid(strName, 2)
        Loop

        ' Pads with "0" to a multiple of four hex digits (two bytes): "ABC" becomes "414243", then
        ' "41424300". An empty name sends "AL~PSW2D," with no data.
        Do While Comment.Length Mod 4 <> 0
            Comment = Comment & "0"
        Loop

        strRx = sio4.SioSendData("AL~PSW2D," & Comment, 500)
        ' Both an empty reply and any reply other than "OK" reach Return 1 through the ERR label.
        If String.IsNullOrEmpty(strRx) Then
            GoTo ERR
        ElseIf strRx = "OK" Then
        Else
ERR:
            Return 1
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Only the exact reply "000701" is reported as connected; any other non-empty reply is shown
    ''' in the message so the raw status can be read.
    ''' </summary>
    Private Sub btnConfirmBTstate_Click(sender As Object, e As EventArgs)
        strRx = _serialIo.SioSendData("AL~BTSTT", 100)
        If String.IsNullOrEmpty(strRx) Then
            MsgBox("状態を確認できませんでした")
        ElseIf (strRx = "000701") Then
            MsgBox("HFと接続中です")
        Else
            MsgBox("未接続です(" & strRx & ")")
        End If
        _serialIo.SioClose()
    End Sub

    ''' <summary>
    ''' The parameter strModel hides the form field of the same name, so the field is neither read
    ''' nor changed here. Each step is picked by model name, and every failure jumps to ERR before
    ''' the shared cleanup at EXITPOINT.
    ''' </summary>
    Private Sub WriteHFmodel(ByVal strModel As String)
        Dim Timer2_EnabledBackup As Boolean
        Dim i As Integer
        EnableOrDisableButton(False)

        ' タイマーで 監視している場合、その処理を避けるため、タイマー処理を停止
        Timer2_EnabledBackup = Timer2.Enabled
        If Timer2.Enabled Then
            Timer2.Enabled = False
            Wait(150)
        End If
        ' The switch to AL~BTHFUART1 here and the switch back to AL~BTHFUART0 at EXITPOINT use the
        ' same condition, so if this condition changes, both places must change together.
        If chkEMS87.Checked AndAlso Not chkNoAG.Checked Then
            ' aglink 機種にて、HFモードに設定  
            SendCommand("AL~BTHFUART1")
            _serialIo.SioClose()
            Wait(200)
        End If

        ' _serialIo is closed before sio4 is used, and its baud rate is set again from cmbBaud at
        ' the end.
        _serialIo.SioClose()
        ' sio4 runs at 38400 baud for every model write.
        sio4.BAUD_RATE = 38400
        i = 0
        ' Every write in this method uses the same retry pattern: up to three sends, 500 ms apart,
        ' where an empty or non-"OK" reply counts as a failed try; i equal to 3 after the loop
        ' means all tries failed.
        Do While i < 3
            '無制限市場
            If strModel = "EME80" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C494E434F2D656D653830626D6100", 200)
            ElseIf strModel = "EME81" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C494E434F2D656D653831626D6100", 200)
            ElseIf strModel = "EME80W" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C2D454D453830574D4100", 200)
            ElseIf strModel = "EMS87" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C494E434F2D656D7338376200", 200)
            ElseIf strModel = "EMS87BNC" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C494E434F2D656D733837626E6300", 200)
            ElseIf strModel = "EMS87W" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C2D454D5338375700", 200)
            ElseIf strModel = "EMS87WNC" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C2D454D533837574E4300", 200)
            ElseIf strModel = "EME83B" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C494E434F2D656D6538336200", 200)
            ElseIf strModel = "EME83WNC" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C2D454D453833574E4300", 200)
            ElseIf strModel = "EMS938W" Then
                strRx = sio4.SioSendData("AL~PSW2D,414C2D454D533933385700", 200)
            Else
                ' An unrecognised model name goes straight to ERR with nothing written.
                GoTo ERR
            End If
            If String.IsNullOrEmpty(strRx) Then
            ElseIf (strRx = "OK") Then
                Exit Do
            End If

            i = i + 1
            Wait(500)
        Loop
        If i = 3 Then
            GoTo ERR
        End If
        ' EMS87Wの場合は、47kのPSKスキップ
        If strModel = "EMS87W" Then
        ElseIf strModel = "EMS87WNC" Then
        ElseIf strModel = "EME83WNC" Then
        ElseIf strModel = "EMS938W" Then
        Else
            ' This block runs for EME80, EME81, EME80W, EMS87, EMS87BNC and EME83B. The condition
            ' gives EMS87, EMS87BNC and EME83B the strEMS87PSkeyCharge command and gives the other
            ' three the fixed AL~PSW0A command; its EMS87W and EMS87WNC terms cannot match here,
            ' because those models skip this block.
            i = 0
            ' EMS87,EME83,EMS87BNCの場合は、充電時23K、EMS87WNC,EME83WNC,EMS938Wの場合は、同じものを入れているので、充電skipする
            Do While i < 3
                If Not (strModel <> "EMS87" AndAlso strModel <> "EME83B" AndAlso strModel <> "EMS87BNC" AndAlso strModel <> "EMS87W") OrElse strModel = "EMS87WNC" Then
                    strRx = sio4.SioSendData(strEMS87PSkeyCharge, 200)
                Else
                    strRx = sio4.SioSendData("AL~PSW0A,0414001405140014069B1EAA00AF00B400FF00FF01140014004F013E030DFFFF000000000000000006140014109A0007470B00074704000347110003471200034713000347140000000080960000000000000000000000000000000000000000000000000000", 200)
                End If
                If String.IsNullOrEmpty(strRx) Then
                ElseIf (strRx = "OK") Then
                    Exit Do
                End If

                i = i + 1
                Wait(500)
            Loop
            If i = 3 Then
                GoTo ERR
            End If
        End If
        ' EMS87W、47kのゲイン設定skip
        If strModel = "EMS87W" Then
        ElseIf strModel = "EMS87WNC" Then
        ElseIf strModel = "EMS938W" Then

        Else
            ' GAIN設定  
            If Not (strModel <> "EMS87" AndAlso strModel <> "EMS87BNC" AndAlso strModel <> "EMS87W") OrElse strModel = "EMS87WNC" Then
                ' Given the surrounding skip, only EMS87 and EMS87BNC reach this gain write; every
                ' other model passes over it.
                i = 0
                Do While i < 3
                    strRx = sio4.SioSendData(strEMS87PSkeyGain, 200)
                    If String.IsNullOrEmpty(strRx) Then
                    ElseIf (strRx = "OK") Then
                        Exit Do
                    End If

                    i = i + 1
                    Wait(500)
                Loop
                If i = 3 Then
                    GoTo ERR
                End If
            End If
        End If

        If strModel = "EMS87W" Then
        ElseIf strModel = "EMS938W" Then
        Else
            ' DSP44 is written, then DSP45, only for EMS87WNC and EME83WNC, and OptionCheckBox
            ' picks the 9dB variant for both. Other models that enter this block write nothing
            ' here.
            If strModel = "EMS87WNC" Then
                '== dsp44
                i = 0
                Do While i < 3
                    If OptionCheckBox.Checked Then
                        strRx = sio4.SioSendData(strEMS87WNC9dB_PSkeyDSP44, 200)
                    Else
                        strRx = sio4.SioSendData(strEMS87WNC_PSkeyDSP44, 200)
                    End If
                    If String.IsNullOrEmpty(strRx) Then
                    ElseIf (strRx = "OK") Then
                        Exit Do
                    End If

                    i = i + 1
                    Wait(500)
                Loop
                If i = 3 Then
                    GoTo ERR
                End If
                '== dsp45
                i = 0
                Do While i < 3
                    If OptionCheckBox.Checked Then
                        strRx = sio4.SioSendData(strEMS87WNC9dB_PSkeyDSP45, 200)
                    Else
                        strRx = sio4.SioSendData(strEMS87WNC_PSkeyDSP45, 200)
                    End If
                    If String.IsNullOrEmpty(strRx) Then
                    ElseIf (strRx = "OK") Then
                        Exit Do
                    End If

                    i = i + 1
                    Wait(500)
                Loop
                If i = 3 Then
                    GoTo ERR
                End If
            End If
            If strModel = "EME83WNC" Then
                ' dsp44
                i = 0
                Do While i < 3
                    If OptionCheckBox.Checked Then
                        strRx = sio4.SioSendData(strEME83W9dB_PSkeyDSP44, 200)
                    Else
                        strRx = sio4.SioSendData(strEME83W_PSkeyDSP44, 200)
                    End If
                    If String.IsNullOrEmpty(strRx) Then
                    ElseIf (strRx = "OK") Then
                        Exit Do
                    End If

                    i = i + 1
                    Wait(500)
                Loop
                If i = 3 Then
                    GoTo ERR
                End If
                '== dsp45
                i = 0
                Do While i < 3
                    If OptionCheckBox.Checked Then
                        strRx = sio4.SioSendData(strEME83W9dB_PSkeyDSP45, 200)
                    Else
                        strRx = sio4.SioSendData(strEME83W_PSkeyDSP45, 200)
                    End If
                    If String.IsNullOrEmpty(strRx) Then
                    ElseIf (strRx = "OK") Then
                        Exit Do
                    End If

                    i = i + 1
                    Wait(500)
                Loop
                If i = 3 Then
                    GoTo ERR
                End If
            End If
        End If

        ' EME83B alone gets the DSP11 command followed by the DSP12 command.
        If strModel = "EME83B" Then
            ' 10.25k
            i = 0
            Do While i < 3
                strRx = sio4.SioSendData(strEMS83PSkeyDSP11, 200)

                If String.IsNullOrEmpty(strRx) Then
                ElseIf (strRx = "OK") Then
                    Exit Do
                End If

                i = i + 1
                Wait(500)
            Loop
            If i = 3 Then
                GoTo ERR
            End If
            ' 3.024k
            i = 0
            Do While i < 3
                strRx = sio4.SioSendData(strEMS83PSkeyDSP12, 200)
                If String.IsNullOrEmpty(strRx) Then
                ElseIf (strRx = "OK") Then
                    Exit Do
                End If

                i = i + 1
                Wait(500)
            Loop
            If i = 3 Then
                GoTo ERR
            End If
        End If

        ' The restart is tried up to three times, and any non-"OK" reply counts as a failed try.
        ' Running out of tries shows a message saying the write succeeded; it does not go to ERR.
        i = 0
        Do While i < 3
            strRx = sio4.SioSendData("AL~RESTART", 200)
            If (strRx = "OK") Then
                MessageBox.Show("成功", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                GoTo EXITPOINT
            End If
            i = i + 1
            Wait(500)
        Loop
        MessageBox.Show("再起動失敗(書込成功)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        GoTo EXITPOINT
' Every write failure lands here, shows the message, then falls through into the same cleanup used
' on success.
ERR:
        MessageBox.Show("失敗(WriteHFmodel)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
EXITPOINT:
        ' The cleanup runs on every path: the UART switch is undone, sio4 is closed, the _serialIo
        ' baud rate is restored from cmbBaud, and Timer2 and the controls are restored.
        If chkEMS87.Checked AndAlso Not chkNoAG.Checked Then
            ' aglink 機種にて、HFモードに設定を戻す
            SendCommand("AL~BTHFUART0")
            _serialIo.SioClose()
        End If

        sio4.SioClose()
        _serialIo.BAUD_RATE = CType(cmbBaud.SelectedItem, Long)
        Timer2.Enabled = Timer2_EnabledBackup
        EnableOrDisableButton(True)

    End Sub

    ''' <summary>
    ''' The model buttons only choose the name passed to WriteHFmodel; all sequencing and retries
    ''' happen there.
    ''' </summary>
    Private Sub btnEME80_Click(sender As Object, e As EventArgs) Handles btnEME80.Click
        WriteHFmodel("EME80")
    End Sub

    Private Sub btnEME80W_Click(sender As Object, e As EventArgs) Handles btnEME80W.Click
        WriteHFmodel("EME80W")
    End Sub

    Private Sub btnEMS87W_Click(sender As Object, e As EventArgs) Handles btnEMS87W.Click
        WriteHFmodel("EMS87W")
    End Sub

    Private Sub btnEMS87WNC_Click(sender As Object, e As EventArgs) Handles btnEMS87WNC.Click
        WriteHFmodel("EMS87WNC")
    End Sub

    Private Sub btnEMS938W_Click(sender As Object, e As EventArgs) Handles btnEMS938W.Click
        WriteHFmodel("EMS938W")
    End Sub

    Private Sub btnEMS87BNC_Click(sender As Object, e As EventArgs) Handles btnEMS87BNC.Click
        WriteHFmodel("EMS87BNC")
    End Sub

    Private Sub btnEMS87B_Click(sender As Object, e As EventArgs) Handles btnEMS87B.Click
        ' Requires exactly Ctrl+Shift: the check toggles the box that shows the charge and gain
        ' commands instead of writing. A plain click, or any other modifier combination, writes
        ' EMS87.
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) Then
            If txtConfirmEMS87cmd.Visible = True Then
                txtConfirmEMS87cmd.Visible = False
            Else
                txtConfirmEMS87cmd.Visible = True
                txtConfirmEMS87cmd.Text = strEMS87PSkeyCharge & vbCrLf & strEMS87PSkeyGain
            End If
        Else
            WriteHFmodel("EMS87")
        End If
    End Sub

    Private Sub btnEME83B_Click(sender As Object, e As EventArgs)
        ' Ctrl+Shift shows the same EMS87 charge and gain strings as the EMS87 button; any other
        ' click writes EME83B.
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) Then
            If txtConfirmEMS87cmd.Visible = True Then
                txtConfirmEMS87cmd.Visible = False
            Else
                txtConfirmEMS87cmd.Visible = True
                txtConfirmEMS87cmd.Text = strEMS87PSkeyCharge & vbCrLf & strEMS87PSkeyGain
            End If
        Else
            WriteHFmodel("EME83B")
        End If
    End Sub

    Private Sub btnOpenPsrFile0_Click(sender As Object, e As EventArgs) Handles btnOpenPsrFile0.Click
        Dim OpenFile As String
        ' An empty path, as when the dialog is cancelled, changes nothing.
        OpenFile = SelectOpenFile("psr(*.psr)|*.psr|All Files(*.*)|*.*")

        If OpenFile <> "" Then
            '== ファイルを読み込む
            If LoadPsrFile(OpenFile) <> 0 Then

                txtPsrFile0.Text = OpenFile
            End If
        End If
    End Sub

    Private Sub btnOpenPsrFile1_Click(sender As Object, e As EventArgs) Handles btnOpenPsrFile1.Click
        Dim OpenFile As String
        OpenFile = SelectOpenFile("psr(*.psr)|*.psr|All Files(*.*)|*.*")

        If OpenFile <> "" Then
            '== ファイルを読み込む
            If LoadPsrFile(OpenFile) = 0 Then
                txtPsrFile1.Text = ""
            Else
                txtPsrFile1.Text = OpenFile
            End If
        End If
    End Sub

    Private Sub btnWritePsrFile0_Click(sender As Object, e As EventArgs) Handles btnWritePsrFile0.Click
        ' b0が読み込み済みならば、書き込む
        LoadAndWritePsrFile(txtPsrFile0.Text, 0)
    End Sub

    Private Sub btnWritePsrFile1_Click(sender As Object, e As EventArgs) Handles btnWritePsrFile1.Click
        ' b1読み込み済みならば書き込む
        LoadAndWritePsrFile(txtPsrFile1.Text, 0)
    End Sub

    Private Sub btnVerifyPsrFile0_Click(sender As Object, e As EventArgs) Handles btnVerifyPsrFile0.Click
        LoadAndWritePsrFile(txtPsrFile0.Text, 1)
    End Sub

    Private Sub btnVerifyPsrFile1_Click(sender As Object, e As EventArgs) Handles btnVerifyPsrFile1.Click
        LoadAndWritePsrFile(txtPsrFile1.Text, 1)
    End Sub

End Class
