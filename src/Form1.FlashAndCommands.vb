' Runs the firmware-flash and serial-command screens of the form. The flash click checks the
' device's reported version and model over the main serial link against the loaded image, switches
' to the flash baud rate, and hands block, ROM-size and font options to cpu.FlashMacro. Every exit
' path restores the command baud rate and re-enables the controls. Command buttons, text boxes and
' function keys all funnel into SendCommandSub, which pauses Timer2 around a send on the chosen
' serial object and shows the reply in both result boxes. Combo and checkbox handlers push port
' names, baud rates and line options into the serial objects. File_Check compares one source file
' across three folders, and the RF-014 handlers drive connect, disconnect and an adjust loop over
' channels.
Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Every exit, including errors, ends at endsub, so the baud rate, port, progress bar, font
    ''' checkbox and controls are restored whatever happens in between.
    ''' </summary>
    Private Sub btnFlash_Click(sender As Object, e As EventArgs) Handles btnFlashRX_2.Click
        Dim pbar As ProgressBar
        Dim mv As String
        Dim mf As Boolean

        ' The progress bar passed to FlashMacro and hidden at the end is the one on whichever tab
        ' is active, firmware or command.
        If TabControl1.SelectedTab.Name = TabPageFirmware.Name Then
            pbar = Me.pbar
        ElseIf TabControl1.SelectedTab.Name = TabPageCommand.Name Then
            pbar = Me.pbar2
        End If
        SetControl(False)
        ' An empty reply to AL~VER counts as a link failure and goes to the error message. A reply
        ' equal to the version shown for the loaded image means there is nothing to rewrite, so
        ' the run stops after an information box.
        If chkSkipCPUverCheck.Checked = False Then
            mv = _serialIo.SioSendData("AL~VER", 200)
            If mv = "" Then GoTo msgend
            If mv = txtMOTver.Text Then
                MessageBox.Show("同一バージョンのため書換不要", "CPU", MessageBoxButtons.OK, MessageBoxIcon.Information)
                GoTo endsub
            End If
        End If
        ' mf is set when this run clears the font-skip box because device and image differ, so
        ' that endsub can tick the box again.
        mf = False
        txtFlash.Text = ""
        ' Open113 loads the selected image and shows PrmStrError on failure. The msgend label sits
        ' here so that later failures show the same message and then fall through to endsub.
        If Open113(cmbMOT113.SelectedItem) = False Then
msgend:
            MsgBox(PrmStrError)
        Else
            Dim i As Integer
            If txtMOTmodel.Text = "DJ-X100" Then
                If Environment.MachineName = "devpc.example" Then
                    Dim flg As Integer = MOTfixAreaCompare(1) 'OK=1/NG=0/両方あり=-1/ROM無し=-2
                End If
                ' Font skip is kept only if the device's bytes match the image. The reply is read
                ' as 64 pairs of hex digits, and each pair is compared with the cpu byte at the
                ' same offset; i reaches 64 only when all match. For example, a reply starting
                ' "1A2B" gives 0x1A for offset 0 and 0x2B for offset 1.
                If chkSkipFont.Checked = True Then
                    'RAM数値に触れているか?
                    mv = _serialIo.SioSendData("AL~ROMFFF80000R", 200)
                    For i = 0 To 63
                        If Val(cpu(&HF80000 + i)) <> Val("&H" & Mid(mv, 1 + i * 2, 2)) Then Exit For
                    Next
                    If i <> 64 Then
                        chkSkipFont.Checked = False
                        mf = True
                    End If
                End If
                ' The same comparison over 4 bytes in a second area, made only if the first check
                ' left the box ticked.
                If chkSkipFont.Checked = True Then
                    'もう片方のRAMも触れているか?
                    mv = _serialIo.SioSendData("AL~ROMFFFEFFF0R", 200)
                    For i = 0 To 3
                        If Val(cpu(&HFEFFF0 + i)) <> Val("&H" & Mid(mv, 1 + i * 2, 2)) Then Exit For
                    Next
                    If i <> 4 Then
                        chkSkipFont.Checked = False
                        mf = True
                    End If
                End If
                ' When grpCSM is ticked, one write command is sent with a 1000 ms timeout before
                ' the link check.
                If grpCSM.Checked = True Then
                    _serialIo.SioSendData("AL~F00E00WA5", 1000)
                End If
            End If
            ' "AL" must answer "OK". If it fails at the current rate, the port is closed, set to
            ' the flash baud rate and tried once more; a second failure shows the error.
            txtFlash.Text = "Uart check"
            If _serialIo.SioSendData("AL", 200) = "OK" Then GoTo uartgood
            _serialIo.SioClose()
            System.Threading.Thread.Sleep(100)
            _serialIo.BAUD_RATE = cmbBaudFlash.SelectedItem
            If _serialIo.SioSendData("AL", 200) = "OK" Then GoTo uartgood
            GoTo msgend

uartgood:
            'ModelNameCheck
            If chkSkipModel.Checked = False Then
                If txtMOTmodel.Text = "" Then
                    MsgBox("MODEL NG")
                    GoTo endsub
                End If

                mv = _serialIo.SioSendData("AL~WHO", 200)
                ' An empty WHO reply leaves the model check unapplied and the run continues.
                If mv <> "" Then
                    For i = 0 To 7
                        If (cpu(&HFFFF00 + i) = 0 OrElse cpu(&HFFFF00 + i) = &HFF) _
                        AndAlso Len(mv) = i Then
                            i = 8
                            Exit For
                        End If
                        If Mid(mv, 1 + i, 1) = "" OrElse cpu(&HFFFF00 + i) <> Asc(Mid(mv, 1 + i, 1)) Then Exit For
                    Next
                    '先頭6文字 XEDC46から先は載っているのに、末尾がまともに読めない時があるようだ。CPUが関係しているのかもしれません。
                    If i <> 8 Then
                        If txtMOTmodel.Text = "DR-BU60D" Then
                            If Mid(mv, 1, 6) = "XEDC46" Then
                                i = 8
                            End If
                        Else
                            If Mid(txtMOTmodel.Text, 1, 6) = "XEDC46" Then  '"DR-BU60D"
                                If mv = "DR-BU60D" Then
                                    i = 8
                                ElseIf Mid(mv, 1, 6) = "XEDC46" Then
                                    i = 8
                                End If
                            ElseIf Mid(txtMOTmodel.Text, 1, 6) = "XEDC15" Then
                                If Mid(mv, 1, 6) = "XEDC15" Then
                                    i = 8
                                End If
                            End If
                        End If
                    End If
                    If i <> 8 Then
                        MsgBox("MODEL NG")
                        GoTo endsub
                    End If
                End If
            End If

            ' The port is closed and set to the flash baud rate before FlashMacro, whichever rate
            ' answered the link check.
            _serialIo.SioClose()
            System.Threading.Thread.Sleep(100)
            _serialIo.BAUD_RATE = cmbBaudFlash.SelectedItem

            ' In manual mode the ten block checkboxes decide TARGET_BLOCK; in auto mode it is left
            ' unchanged here.
            If rdoManual.Checked = True Then
                For i = 0 To 9
                    cpu.TARGET_BLOCK(i) = chkBlock(i).Checked
                Next
            End If
            ' mv still holds the last reply, which is the WHO reply when the model check ran, and
            ' it picks the options. The default is 384 with the user's font-skip choice; one reply
            ' keeps 384 with no font skip, and another gives 128 with no font skip.
            cpu.ROM_SIZE = 384
            cpu.SKIP_FONT = False
            Select Case mv  'DSP-Ver
                Case "DJ-DPS15"
                Case "XE3030  "
                    cpu.ROM_SIZE = 128
                Case Else
                    cpu.SKIP_FONT = chkSkipFont.Checked
            End Select
            ' Ticking either OS checkbox includes the OS in the flash.
            If chkOS.Checked = True OrElse chkOSinOre.Checked Then cpu.INCLUDE_OS = True Else cpu.INCLUDE_OS = False
            ' FlashMacro receives the auto/manual flag, the status box and the active progress
            ' bar; a False return shows the error message.
            If cpu.FlashMacro(rdoAuto.Checked, txtFlash, pbar) = False Then GoTo msgend
        End If
endsub:
        ' The command baud rate is restored so the next open after SioClose uses it.
        _serialIo.BAUD_RATE = cmbBaud.SelectedItem
        _serialIo.SioClose()
        pbar.Visible = False
        ' Ticks font skip again if this run cleared it, so the user's setting survives a mismatch.
        If mf = True Then chkSkipFont.Checked = True
        SetControl(True)
    End Sub

    Private Sub btnVer_Click(sender As Object, e As EventArgs)
        SetControl(False)
        txtVer.Text = ""
        ' strRx is a shared field; an empty result is treated as no answer.
        strRx = _serialIo.SioSendData("AL~VER", 200)
        If strRx = "" Then
            MsgBox("ERR")
        Else
            txtVer.Text = strRx
        End If
        _serialIo.SioClose()

        SetControl(True)
    End Sub

    Private Sub btnCS_Click(sender As Object, e As EventArgs)
        txtCS2.Text = ""
        ' Both fields are parsed as hex through Val with an "&H" prefix, and the GetCS result is
        ' shown in hex.
        txtCS2.Text = CStr(Hex(cpu.GetCS(Val("&H" & txtCS0.Text), Val("&H" & txtCS1.Text))))
    End Sub

    Private Sub btnCommand_click(sender As Object, e As EventArgs)
        ' Buttons and text boxes are parallel arrays, so the button's index selects its text box.
        ' A box coloured HScolor is sent through AccessHFuart on sio4. Ctrl alone or Shift alone
        ' appends "R"; Ctrl and Shift together send the text plain.
        Dim i As Integer = Array.IndexOf(btnCommand, sender)
        If txtCommand(i).BackColor = HScolor Then
            AccessHFuart(txtCommand(i).Text)
        Else
            If Control.ModifierKeys = Keys.Control OrElse Control.ModifierKeys = Keys.Shift Then
                SendCommand(txtCommand(i).Text & "R")
            Else
                SendCommand(txtCommand(i).Text)
            End If
        End If
    End Sub

#Region "Sound"
    Private Sub AccessHFuart(ByRef txt As String)
        ' When chkEMS87 is ticked and chkNoAG is not, the main device is told to switch on
        ' AL~BTHFUART1 first, with a 200 ms pause after closing the main port, and to switch it
        ' off again afterwards.
        If chkEMS87.Checked = True AndAlso chkNoAG.Checked = False Then
            SendCommand("AL~BTHFUART1")
            _serialIo.SioClose()
            Wait(200)
        End If
        ' Because txt is ByRef and callers pass a TextBox's Text property, VB copies the
        ' space-stripped string back into that box.
        txt = System.Text.RegularExpressions.Regex.Replace(txt, " ", "")
        SendCommandSio4(txt)
        ' The sio4 reply is saved before the closing command, whose own reply would overwrite
        ' txtRes, and is then put back into both result boxes.
        Dim str As String = txtRes.Text
        sio4.SioClose()
        If chkEMS87.Checked = True AndAlso chkNoAG.Checked = False Then
            SendCommand("AL~BTHFUART0")
            _serialIo.SioClose()
        End If
        txtRes.Text = str
        txtRes2.Text = str
    End Sub

    Private Sub SendCommand(ByVal txt As String)

        Call SendCommandSub(txt, _serialIo)

    End Sub

    Private Sub SendCommandSio4(ByVal txt As String)

        Call SendCommandSub(txt, sio4)

    End Sub

    ''' <summary>
    ''' The common send path; an empty command returns before any control or timer is touched.
    ''' </summary>
    Private Sub SendCommandSub(ByVal txt As String, sio_ As serial_io)
        Dim i As Integer
        Dim str2, str As String
        Dim buf(1) As Byte

        If txt = "" Then Exit Sub
        SetControl(False)
        ' Timer2's state is saved and restored at the end. If it was running, it is stopped and
        ' the main port is closed after 150 ms, even when the send goes to sio4.
        Dim enb As Boolean = Timer2.Enabled

        If (Timer2.Enabled = True) Then
            Timer2.Enabled = False
            Wait(150) 'おそらくアクティブなコマンドなので、完了までに130ms前後必要
            _serialIo.SioClose()
        End If

        ' The timeout comes from txtTimeout when chkTimeout is ticked, and is otherwise 5000 ms.
        If chkTimeout.Checked = True Then
            strRx = sio_.SioSendData(txt, Val(txtTimeout.Text))
        Else
            strRx = sio_.SioSendData(txt, 5000)         ' 5 sec Wait until string is received
        End If

        If strRx <> "" Then
            ' The LCD reply is hex text of Shift JIS bytes. Each two-digit pair becomes one byte,
            ' so "82A0" gives 0x82 and 0xA0. The buffer size (len+1)\2 gives a 4-digit reply two
            ' bytes, and an odd length gets one extra byte for the last digit.
            If txt = "AL~LCD" Then
                'この戻しの文字列はShift JISです。
                ReDim buf((Len(strRx) + 1) \ 2 - 1)
                Do While strRx <> ""
                    ' The "&H" string is converted implicitly to Byte.
                    buf(i) = "&H" & Mid(strRx, 1, 2)
                    strRx = Mid(strRx, 3)
                    i += 1
                Loop
                str = System.Text.Encoding.GetEncoding("sjis").GetString(buf)
                txtRes.Text = str
                txtRes2.Text = str

            Else
                txtRes.Text = strRx
                txtRes2.Text = strRx
            End If
        Else
            ' The failure message names the port and the command that got no reply.
            str2 = "失敗(" & sio_.COMM & ":" & txt & ")"
            MessageBox.Show(str2, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        ' The port stays open after the send only when chkPortNoClose is ticked.
        If chkPortNoClose.Checked = False Then sio_.SioClose()
        SetControl(True)
        Timer2.Enabled = enb
    End Sub

    Private Sub cmbComm1_MouseDown(sender As Object, e As MouseEventArgs) Handles cmbComm1.MouseDown
        ' On each mouse-down the list is refilled with the port names present now, and the
        ' previously selected name is selected again.
        Dim c As ComboBox = sender
        Dim str As String = c.SelectedItem
        c.Items.Clear()
        For Each stp As String In My.Computer.Ports.SerialPortNames
            c.Items.Add(stp)
        Next
        c.SelectedItem = str
    End Sub

    Private Sub cmbCom_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbComm1.SelectedIndexChanged
        ' The port is closed before COMM is changed, so no open handle stays on the old port; the
        ' other port combos follow the same order.
        _serialIo.SioClose()
        _serialIo.COMM = cmbComm1.SelectedItem
    End Sub

    Private Sub cmbCom2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCom2.SelectedIndexChanged
        sio2.SioClose()
        sio2.COMM = cmbCom2.SelectedItem
    End Sub

    Private Sub cmbCom3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCom3.SelectedIndexChanged
        sio3.SioClose()
        sio3.COMM = cmbCom3.SelectedItem
    End Sub

    Private Sub cmbCommBT_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbCommBT.SelectedIndexChanged
        sio4.SioClose()
        sio4.COMM = cmbCommBT.SelectedItem
    End Sub

    Private Sub cmbbaud_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbbaud.SelectedIndexChanged
        ' Baud changes only set BAUD_RATE and do not close the port.
        _serialIo.BAUD_RATE = cmbBaud.SelectedItem
    End Sub

    Private Sub cmbbaud2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBaud2.SelectedIndexChanged
        sio2.BAUD_RATE = cmbBaud2.SelectedItem
    End Sub

    Private Sub cmbbaud3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbBaud3.SelectedIndexChanged
        sio3.BAUD_RATE = cmbBaud3.SelectedItem
    End Sub

    Private Sub chkEcho_CheckedChanged(sender As Object, e As EventArgs) Handles chkEcho.CheckedChanged
        ' Echo, tail-only, CR/LF and no-CR checkboxes each copy their state straight to the main
        ' serial object.
        _serialIo.ECHO = chkEcho.Checked
    End Sub

    Private Sub chkTailOnly_CheckedChanged(sender As Object, e As EventArgs) Handles chkTailOnly.CheckedChanged
        _serialIo.TAIL_ONLY = chkTailOnly.Checked
    End Sub

    Private Sub chkCrLf_CheckedChanged(sender As Object, e As EventArgs) Handles chkCrLf.CheckedChanged
        _serialIo.CRLF = chkCrLf.Checked
    End Sub

    Private Sub txtCommand_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Enter sends this box's text, adding "R" with Ctrl but not with Shift, and routes HScolor
        ' boxes to sio4. F1 to F10 send boxes 0 to 9, whichever box has focus.
        Dim i As Integer = Array.IndexOf(txtCommand, sender)

        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            If txtCommand(i).BackColor = HScolor Then
                AccessHFuart(txtCommand(i).Text)
            Else
                If Control.ModifierKeys = Keys.Control Then
                    SendCommand(txtCommand(i).Text & "R")
                Else
                    SendCommand(txtCommand(i).Text)
                End If
            End If
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F1 Then
            SendCommand(txtCommand(0).Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F2 Then
            SendCommand(txtCommand(1).Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F3 Then
            SendCommand(txtCommand(2).Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F4 Then
            SendCommand(txtCommand(3).Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F5 Then
            SendCommand(txtCommand(4).Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F6 Then
            SendCommand(txtCommand(5).Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F7 Then
            SendCommand(txtCommand(6).Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F8 Then
            SendCommand(txtCommand(7).Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F9 Then
            SendCommand(txtCommand(8).Text)
        ElseIf e.KeyCode = System.Windows.Forms.Keys.F10 Then
            SendCommand(txtCommand(9).Text)
        End If
    End Sub

    Private Sub txtSound_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Dim i As Integer
        Dim str As String

        ' The box's array index is the voice number, so box 5 sends "AL~VOICE5"; indexes above 200
        ' send nothing.
        i = Array.IndexOf(txtSound, sender)
        If e.KeyCode = System.Windows.Forms.Keys.Enter Then
            If i <= 200 Then
                str = "AL~VOICE" & CStr(i)
                SendCommand(str)
            End If
        End If
    End Sub

    Private Sub txtSound_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim i As Integer
        Dim str As String

        i = Array.IndexOf(txtSound, sender)
        If i <= 200 Then
            str = "AL~VOICE" & CStr(i)
            SendCommand(str)
        End If
    End Sub

    ''' <summary>
    ''' The block checkboxes and the three preset buttons are shown only in manual mode.
    ''' </summary>
    Private Sub rdoAuto_CheckedChanged(sender As Object, e As EventArgs) Handles rdoAuto.CheckedChanged
        Dim i As Integer
        For i = 0 To 9
            chkBlock(i).Visible = rdoManual.Checked
        Next
        btn512.Visible = rdoManual.Checked
        btn384.Visible = rdoManual.Checked
        btn256.Visible = rdoManual.Checked
    End Sub
    Private Sub rdoManual_CheckedChanged(sender As Object, e As EventArgs) Handles rdoManual.CheckedChanged

    End Sub

    ''' <summary>
    ''' Each preset clears all ten blocks and then ticks a range starting at block 1, so block 0 is
    ''' never set. This one ticks 1 to 9, btn384 ticks 1 to 7, and btn256 ticks 1 to 5.
    ''' </summary>
    Private Sub btn512_Click(sender As Object, e As EventArgs) Handles btn512.Click
        Dim i As Integer

        For i = 0 To 9
            chkBlock(i).Checked = False
        Next
        For i = 1 To 9
            chkBlock(i).Checked = True
        Next
    End Sub

    Private Sub btn384_Click(sender As Object, e As EventArgs) Handles btn384.Click
        Dim i As Integer

        For i = 0 To 9
            chkBlock(i).Checked = False
        Next
        For i = 1 To 7
            chkBlock(i).Checked = True
        Next
    End Sub

    Private Sub btn256_Click(sender As Object, e As EventArgs) Handles btn256.Click
        Dim i As Integer

        For i = 0 To 9
            chkBlock(i).Checked = False
        Next
        For i = 1 To 5
            chkBlock(i).Checked = True
        Next
    End Sub

    ''' <summary>
    ''' When txtRes gets focus its text goes to the clipboard with CR turned into CRLF, and the box
    ''' flashes blue for 50 ms. Focus then moves to txtCmd0, so a later click triggers the copy
    ''' again; empty text skips all of this.
    ''' </summary>
    Private Sub txtRes_GotFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtRes.GotFocus
        Dim str = txtRes.Text
        str = str.Replace(vbCr, vbCrLf)
        If str = "" Then Exit Sub
        Clipboard.SetText(str)
        txtRes.BackColor = Color.Blue
        Wait(50)
        txtRes.BackColor = SystemColors.Control
        txtCmd0.Focus()
    End Sub

    Private Sub txtRes_KeyDown(sender As Object, e As KeyEventArgs) Handles txtRes.KeyDown
        ' Return is ignored here; other keys, including F1 to F10, are passed on to the
        ' command-box key handler.
        If e.KeyCode = System.Windows.Forms.Keys.Return Then Exit Sub
        txtCommand_KeyDown(sender, e)
    End Sub

    Private Sub chkNoCr_CheckedChanged(sender As Object, e As EventArgs) Handles chkNoCr.CheckedChanged
        _serialIo.NO_CR = chkNoCr.Checked
    End Sub

    ''' <summary>
    ''' Reads the file from three sources, labelled S70 (first folder box), S15 (a fixed folder) and
    ''' M60 (second folder box); a skip value of 1, 2 or 3 leaves one source out. A missing or
    ''' skipped file counts as 0 lines, and an exception is reported with the file name.
    ''' </summary>
    Private Function File_Check(ByVal file As String, ByVal skip As Integer) As String
        Dim str As String
        Dim i As Long
        Dim ue As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim orig(2) As Integer
        str = ""
        Try
            Dim a, b, c As String()
            If skip <> 1 AndAlso System.IO.File.Exists(txtFile1.Text & "\" & file) Then
                a = System.IO.File.ReadAllLines(txtFile1.Text & "\" & file, ue)
                orig(0) = a.Length
            Else
                orig(0) = 0
            End If
            If skip <> 2 AndAlso System.IO.File.Exists("d:\al\s15\" & file) Then
                b = System.IO.File.ReadAllLines("d:\al\s15\" & file, ue)
                orig(1) = b.Length
            Else
                orig(1) = 0
            End If
            If skip <> 3 AndAlso System.IO.File.Exists(txtFile2.Text & "\" & file) Then
                c = System.IO.File.ReadAllLines(txtFile2.Text & "\" & file, ue)
                orig(2) = c.Length
            Else
                orig(2) = 0
            End If
            ' With equal line counts all lines are compared, giving "=" or the 1-based number of
            ' the first differing line; two empty sources count as equal. With unequal counts only
            ' the shorter length is compared. For example, 10 and 12 lines that agree throughout
            ' give "@11". If the shorter count is 0, nothing is reported for that pair.
            If orig(0) = orig(1) Then
                For i = 0 To orig(0) - 1
                    If a(i) <> b(i) Then Exit For
                Next
                If i = orig(0) Then
                    str = str & "S70=S15 / "
                Else
                    str = str & "S70<>S15@" & i + 1 & " / "
                End If
            Else
                Dim j As Integer = orig(0)
                If orig(1) < j Then j = orig(1)
                If j > 0 Then
                    For i = 0 To j - 1
                        If a(i) <> b(i) Then Exit For
                    Next
                    str = str & "S70<>S15@" & i + 1 & " / "
                End If
            End If
            If orig(1) = orig(2) Then
                For i = 0 To orig(1) - 1
                    If b(i) <> c(i) Then Exit For
                Next
                If i = orig(1) Then
                    str = str & "S15=M60 / "
                Else
                    str = str & "S15<>M60@" & i + 1 & " / "
                End If
            Else
                Dim j As Integer = orig(1)
                If orig(2) < j Then j = orig(2)
                If j > 0 Then
                    For i = 0 To j - 1
                        If b(i) <> c(i) Then Exit For
                    Next
                    str = str & "S15<>M60@" & i + 1 & " / "
                End If
            End If
            If orig(0) = orig(2) Then
                For i = 0 To orig(0) - 1
                    If a(i) <> c(i) Then Exit For
                Next
                If i = orig(0) Then
                    str = str & "S70=M60 / "
                Else
                    str = str & "S70<>M60@" & i + 1 & " / "
                End If
            Else
                Dim j As Integer = orig(0)
                If orig(2) < j Then j = orig(2)
                If j > 0 Then
                    For i = 0 To j - 1
                        If a(i) <> c(i) Then Exit For
                    Next
                    str = str & "S70<>M60@" & i + 1 & " / "
                End If
            End If

            ' The name is bracketed and left-padded to 13 characters, so "ad.c" becomes six spaces
            ' followed by "[ad.c] ".
            file = "[" & file & "] "
            While Len(file) < 13
                file = " " & file
            End While
            ' No pair reported gives the all-different message, three equal pairs give OK, and
            ' otherwise the trailing " / " is trimmed.
            If str = "" Then
                str = file & "全部違う"
            ElseIf str = "S70=S15 / S15=M60 / S70=M60 / " Then
                str = file & "OK"
            Else
                str = file & Mid(str, 1, Len(str) - 3)
            End If
        Catch ex As Exception
            str = file & " : " & Err.Description
        End Try
        Return str
    End Function
    Private Sub btnFC_Click(sender As Object, e As EventArgs)
        txtFC.Text = ""
        ' The second argument leaves one source out for a few files: bk.c skips the first folder,
        ' lcd.c and setmode.c the fixed one, and key.c and lis.c the second folder.
        txtFC.Text = txtFC.Text & File_Check("ad.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("beep.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("bk.c", 1) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("bt.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("dbsct.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("dsp.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("eep2w.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("fl.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("func.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("general.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("init.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("intprg.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("key.c", 3) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("lcd.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("lcd_gen.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("lis.c", 3) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("mode.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("pll.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("save.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("setmode.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("state.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("timer.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("uart.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("uart2.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("ud.c", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("def.h", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("dsp.h", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("func.h", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("init.h", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("lcd_tbl.h", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("proto.h", 0) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("var.h", 0) & vbCrLf
    End Sub

#End Region

#Region "RF-014"

    Private Sub btnCon_Click(sender As Object, e As EventArgs) Handles btnCon.Click
        ' A return of 0 from RF014Connect is taken as connected and swaps which of the two buttons
        ' is enabled.
        If RF014Connect() = 0 Then
            btnCon.Enabled = False
            btnDis.Enabled = True
        Else
            btnCon.Enabled = True
            btnDis.Enabled = False
        End If
    End Sub

    Private Sub btnDis_Click(sender As Object, e As EventArgs) Handles btnDis.Click
        ' The module is put into TxTest mode before closing; only a close result of 0 re-enables
        ' Connect.
        RF014SetMode(RF014Mode.TxTest)
        If RF014Close() = 0 Then
            btnCon.Enabled = True
            btnDis.Enabled = False
        Else
            btnCon.Enabled = False
            btnDis.Enabled = True
        End If
    End Sub

    Private Sub btnAdj_Click(sender As Object, e As EventArgs) Handles btnAdj.Click
        Dim i As Integer
        ' In all-channel mode the first 30 channel entries are each selected, followed by a 200 ms
        ' wait and one adjust run. Each channel gives a tab-separated row in txtRes (channel, then
        ' the ticked BER columns), ended by CR.
        If chkAllCh.Checked = True Then
            txtRes.Text = ""
            For i = 0 To 29
                cmbCHadj.SelectedIndex = i
                Sleep(200)
                btnAdj_Click_sub(sender, e)
                txtRes.Text = txtRes.Text & cmbCHadj.SelectedItem & vbTab
                If chkAdjBER.Checked = True Then txtRes.Text = txtRes.Text & txtAdjBER.Text & vbTab
                If chkAdjBERbt.Checked = True Then txtRes.Text = txtRes.Text & txtAdjBERbt.Text & vbTab
                txtRes.Text = txtRes.Text & vbCr
            Next
        Else
            btnAdj_Click_sub(sender, e)
        End If
        _serialIo.SioClose()
        ' The follow-up test runs only if the progress box shows the success message, in English
        ' or Japanese, and chkAdjAndTest is ticked.
        If txtProgress.Text = "Success adjusting" OrElse txtProgress.Text = "調整が終了しました" Then
            If chkAdjAndTest.Checked = True Then btnTest_Click(sender, e)
        End If
    End Sub

#End Region
End Class
