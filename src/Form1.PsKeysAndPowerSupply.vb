' Serial-command and bench-instrument handlers for the main form. PS key lists are written or
' verified over sio4 at 38400 baud, single PS key, flash and restart commands go out as AL~
' strings, a TMI power supply is stepped through voltages, and a baseband pattern is written on a
' background delegate. LoadAndWritePsrFile, btnRestart_Click and btnRescueEME80_Click share one
' sequence: disable buttons, save and stop Timer2, close _serialIo, talk on sio4, then close sio4,
' restore _serialIo's baud from cmbBaud, restore Timer2 and re-enable buttons. The supply handle
' lives in DeviceId, where any value at or below zero means closed; SetPowerSupply opens it
' lazily, and ReleasePowerSupply and the close button reset it to 0.
Imports System.IO

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes the entries that LoadPsrFile put into strPSW, one serial command each, or reads them
    ''' back and compares when intVeryfyMode is 1. Progress shows in txtRes2 as "done/total" and the
    ''' run ends with "OK" or "NG". An empty path or a file yielding zero entries returns before any
    ''' port or timer is touched, so those exits have nothing to restore.
    ''' </summary>
    Private Sub LoadAndWritePsrFile(ByVal strFile As String, ByVal intVeryfyMode As Integer)

        '共通関数みたいなもん

        txtRes2.Text = ""
        If strFile = "" Then
            Exit Sub
        End If

        Dim PSR_File_Counts As Integer

        PSR_File_Counts = LoadPsrFile(strFile)
        If PSR_File_Counts = 0 Then
            Exit Sub
        End If


        Dim j As Integer
        Dim o As Boolean

        EnableOrDisableButton(False)

        ''swの角欠けを防ぐ
        o = Timer2.Enabled
        ' Timer2's prior state is kept in o and restored at ErrPSR on every path that gets this
        ' far, success or failure.
        If Timer2.Enabled = True Then
            Timer2.Enabled = False
            Wait(150)
        End If

        ' 上書きを防止

        If chkEMS87.Checked = True AndAlso chkNoAG.Checked = False Then      'BTH音声書き込みの場合
            ' The condition is read again at ErrPSR, so AL~BTHFUART0 is sent there only if
            ' chkEMS87 is still on and chkNoAG still off at that point.
            SendCommand("AL~BTHFUART1")
            _serialIo.SioClose()
            Wait(200)
        End If

        ' _serialIo is closed so that sio4 can use the line. sio4 always runs at 38400 here, and
        ' _serialIo's baud is reset from cmbBaud at the end.
        _serialIo.SioClose()
        sio4.BAUD_RATE = 38400

        ' j is one retry budget for the whole file, not for each entry. After three retries in
        ' total, the next mismatch or non-OK reply goes straight to LabelErr2.
        j = 0
        txtRes2.Text = "0 /" & PSR_File_Counts

        Dim i As Integer

        ' Entries are taken from strPSW(0) upward. The first empty entry ends the run through
        ' NoErrPSR, so entries after a gap are never sent. A retry jumps back to RetryPSR with the
        ' same i.
        For i = 0 To 100
RetryPSR:
            If strPSW(i) = "" Then
                GoTo NoErrPSR
            End If

            If intVeryfyMode = 1 Then

                Dim strCmd As String

                ' For an entry "AL~PSW3D,0A0B", Mid gives "AL~PSW3D" and the replace makes it
                ' "AL~PSR3D". The reply, stripped to hex digits, must then equal "0A0B", the text
                ' from character 10 on. Every W in the first eight characters becomes R, not only
                ' the command letter.
                strCmd = Mid(strPSW(i), 1, 8)
                strCmd = System.Text.RegularExpressions.Regex.Replace(strCmd, "W", "R")
                strRx = sio4.SioSendData(strCmd, 200)
                strRx = System.Text.RegularExpressions.Regex.Replace(strRx, "[^0-9A-Fa-f]", "")
                If strRx <> Mid(strPSW(i), 10) Then

                    If j >= 3 Then
                        GoTo LabelErr2
                    Else
                        j = j + 1
                        Wait(500)
                        GoTo RetryPSR
                    End If
                Else
                    Wait(50)
                End If
            Else
                ' In write mode the whole entry is sent as it stands, and only an exact "OK" reply
                ' counts as success.
                strRx = sio4.SioSendData(strPSW(i), 200)
                If strRx <> "OK" Then
                    If j >= 3 Then
                        GoTo LabelErr2
                    Else
                        j = j + 1
                        Wait(500)
                        GoTo RetryPSR
                    End If
                End If
            End If

            ' The count shows i + 1 because i is zero-based.
            txtRes2.Text = i + 1 & "/" & PSR_File_Counts

        Next i

LabelErr2:
        MessageBox.Show("失敗", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        txtRes2.Text = "NG"

        GoTo ErrPSR

NoErrPSR:
        ' At this point i is the index of the first empty entry. With PSR_File_Counts = 5 and
        ' entries 0 to 4 filled, i is 5 and the result is OK; a count that differs from i gives
        ' NG.
        If i = PSR_File_Counts Then
            txtRes2.Text = "OK"
        Else
            txtRes2.Text = "NG"
        End If

ErrPSR:

        If chkEMS87.Checked = True AndAlso chkNoAG.Checked = False Then
            SendCommand("AL~BTHFUART0")
            _serialIo.SioClose()
        End If

        sio4.SioClose()
        ' The rate comes from cmbBaud's selected item, so _serialIo gets the user's chosen rate
        ' back rather than the 38400 used on sio4.
        _serialIo.BAUD_RATE = cmbBaud.SelectedItem

        Timer2.Enabled = o

        EnableOrDisableButton(True)

        Exit Sub

    End Sub

    ''' <summary>
    ''' With Ctrl+Shift held, the listed pages are removed and re-added in a fixed order, which puts
    ''' TabPageForOre last and selects TabPageBluetooth. The size changes below run on every
    ''' double-click, with or without the keys.
    ''' </summary>
    Private Sub TabControl1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TabControl1.DoubleClick

        If ModifierKeys = (Keys.Control Or Keys.Shift) Then
            TabControl1.TabPages.Remove(TabPageFirmware)
            TabControl1.TabPages.Remove(TabPageCommand)
            TabControl1.TabPages.Remove(TabPageAdjTest)
            TabControl1.TabPages.Remove(TabPageForOre)
            TabControl1.TabPages.Remove(TabPageDataTest)
            TabControl1.TabPages.Remove(TabPageSound)
            TabControl1.TabPages.Remove(TabPageBluetooth)
            TabControl1.TabPages.Remove(TabPageNote)

            TabControl1.TabPages.Add(TabPageFirmware)
            TabControl1.TabPages.Add(TabPageCommand)
            TabControl1.TabPages.Add(TabPageAdjTest)
            TabControl1.TabPages.Add(TabPageDataTest)
            TabControl1.TabPages.Add(TabPageSound)
            TabControl1.TabPages.Add(TabPageBluetooth)
            TabControl1.TabPages.Add(TabPageNote)
            TabControl1.TabPages.Add(TabPageForOre)

            TabControl1.SelectedTab = TabPageBluetooth


        End If


        ' These three sizes go together: grpCommSettings sits 18 past the widened TabControl (1041
        ' + 18 = 1059), and the form is widened to hold both.
        TabControl1.Width = 1041
        grpCommSettings.Left = 1059
        Me.Width = 1178


    End Sub


    ''' <summary>
    ''' Any edit to txtComment, even one character, moves TabPageForOre to the end of the tabs and
    ''' shows the three voice controls.
    ''' </summary>
    Private Sub txtComment_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtComment.TextChanged
        TabControl1.TabPages.Remove(TabPageForOre)
        TabControl1.TabPages.Add(TabPageForOre)
        chkVoice.Visible = True
        txtBtVoiceNumber.Visible = True
        btnBtVoice.Visible = True
        Dim i As Integer

    End Sub

    ''' <summary>
    ''' Sends AL~RESTART on sio4 up to three times, 500 apart. Success is reported on the first
    ''' exact OK; the failure message appears only after all three attempts miss. Port and timer
    ''' setup and teardown match LoadAndWritePsrFile.
    ''' </summary>
    Private Sub btnRestart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRestart.Click

        EnableOrDisableButton(False)

        Dim i As Integer

        Dim o As Boolean

        ''swの角欠けを防ぐ
        o = Timer2.Enabled
        If Timer2.Enabled = True Then
            Timer2.Enabled = False
            Wait(150)
        End If

        ' 上書きを防止

        If chkEMS87.Checked = True AndAlso chkNoAG.Checked = False Then      'BTH音声書き込みの場合
            SendCommand("AL~BTHFUART1")
            _serialIo.SioClose()
            Wait(200)
        End If

        _serialIo.SioClose()
        sio4.BAUD_RATE = 38400

        For i = 0 To 2
            strRx = sio4.SioSendData("AL~RESTART", 200)
            If strRx = "OK" Then
                MessageBox.Show("再起動成功", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                GoTo NoErrRestart
            End If
            Wait(500)
        Next
        MessageBox.Show("失敗(再起動)", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)


NoErrRestart:

        If chkEMS87.Checked = True AndAlso chkNoAG.Checked = False Then
            SendCommand("AL~BTHFUART0")
            _serialIo.SioClose()
        End If

        ' _serialIo is closed again even when the BTHFUART0 branch already closed it, so the port
        ' ends closed on every path.
        _serialIo.SioClose()
        sio4.SioClose()
        _serialIo.BAUD_RATE = cmbBaud.SelectedItem

        Timer2.Enabled = o


        EnableOrDisableButton(True)

    End Sub

    ''' <summary>
    ''' Writes PS key 62 with a fixed value and reads it back. The loop leaves after the first OK
    ''' write whether or not the readback matches: a mismatch shows nothing, and the failure message
    ''' appears only when all three writes fail. Here Timer2 is stopped unconditionally and sio4's
    ''' baud is not set.
    ''' </summary>
    Private Sub CvcButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CvcButton.Click

        EnableOrDisableButton(False)

        Dim i As Integer

        Dim o As Boolean

        o = Timer2.Enabled

        Timer2.Enabled = False
        Wait(150)

        _serialIo.SioClose()

        For i = 0 To 2
            strRx = sio4.SioSendData("AL~PSW62,CB9AA971BC11ECCA01FF", 200)
            If strRx = "OK" Then

                strRx = sio4.SioSendData("AL~PSR62", 200)
                ' Only the first 20 characters of the reply are compared.
                If Mid(strRx, 1, 20) = "CB9AA971BC11ECCA01FF" Then
                    MsgBox("CVC書込完了")
                End If


                GoTo Err08220
            End If
            Wait(500)
        Next
        MsgBox("失敗")
Err08220:
        sio4.SioClose()

        Timer2.Enabled = o

        EnableOrDisableButton(True)
        Exit Sub

    End Sub

    Private Sub cmbBTvox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbBTvox.SelectedIndexChanged
    End Sub

    ''' <summary>
    ''' This timer fires once: its first tick disables it and sets lblBTdansen's text to the default
    ''' control color.
    ''' </summary>
    Private Sub Timer5_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer5.Tick
        Timer5.Enabled = False
        lblBTdansen.ForeColor = SystemColors.Control
    End Sub


    ''' <summary>
    ''' chkEMS87 is enabled only when Ctrl and Shift are both held during the double-click.
    ''' </summary>
    Private Sub lblHScommPort_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblHScommPort.DoubleClick

        If ModifierKeys = (Keys.Control Or Keys.Shift) Then
            chkEMS87.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Toggles the TMI supply. Opening selects address 1, opens "PW-A" on USB:1:1, turns output 1,
    ''' display and preset on, and sets the current value to 2.0. It then steps 5.0, 7.2, 6.3, 4.8
    ''' and 8.0 V with 1000 pauses, twice: first with main output off, then again after main output
    ''' is switched on. Closing turns main output off, returns control to local and closes the
    ''' handle.
    ''' </summary>
    Private Sub btnOpenClosePWA_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpenClosePWA.Click

        Dim ret As Integer

        ' DeviceId 0 (or a failed open's negative value) means no supply is open, so the button
        ' toggles between open and close.
        If DeviceId <= 0 Then


            ' ======================================
            PcAddr = 1
            SYSAddr = ":ADDR 1"

            ' 'PWA'でデバイスオープン
            DeviceId = TMI_HandleOpen("PW-A", "USB:1:1")
            ' -------------------------------------
            If DeviceId > 0 Then
                ' メイン出力OFF
                TMI_MainOutput(DeviceId, Output_OFF)
                ' 出力1のON
                TMI_OutputSel(DeviceId, 1, Output_ON)
                ' プリセット電圧(MaxCurr.)の表示設定(ON)
                TMI_Display(DeviceId, Display_ON)
                ' プリセットモードON
                TMI_Preset(DeviceId, Preset_ON)
                ' Max.Current値設定
                TMI_Current(DeviceId, 1, 1, 2.0)
                btnOpenClosePWA.Text = "CLOSE"


                Text1.Text = ""

                ' Any negative TMI_Voltage return leaves the handler at once, with the device
                ' still open and the button reading CLOSE, so the next click takes the close
                ' branch.
                ret = TMI_Voltage(DeviceId, 1, 1, 5.0)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "5.0V"
                Wait(1000)
                ret = TMI_Voltage(DeviceId, 1, 1, 7.2)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "7.2V"
                Wait(1000)

                ret = TMI_Voltage(DeviceId, 1, 1, 6.3)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "6.3V"
                Wait(1000)

                ret = TMI_Voltage(DeviceId, 1, 1, 4.8)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "4.8V"
                Wait(1000)


                ret = TMI_Voltage(DeviceId, 1, 1, 8.0)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "8.0V"
                Wait(1000)


                'mainoutパワアン
                'Device = 1,
                'Output = 1(output 1 on)
                ret = TMI_MainOutput(DeviceId, Output_ON)

                ' The second sweep repeats the same five voltages, now with main output on.
                ret = TMI_Voltage(DeviceId, 1, 1, 5.0)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "5.0V"
                Wait(1000)

                ret = TMI_Voltage(DeviceId, 1, 1, 7.2)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "7.2V"
                Wait(1000)

                ret = TMI_Voltage(DeviceId, 1, 1, 6.3)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "6.3V"
                Wait(1000)

                ret = TMI_Voltage(DeviceId, 1, 1, 4.8)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "4.8V"
                Wait(1000)


                ret = TMI_Voltage(DeviceId, 1, 1, 8.0)
                If ret < 0 Then
                    Exit Sub
                End If

                Text1.Text = "8.0V"
                Wait(1000)
                ' ======================================
            Else
                ' After a failed open DeviceId stays at or below zero, so the next click tries to
                ' open again.
                Text1.Text = "Device Open ERR"
            End If
            ' -------------------------------------
        Else
            ' ---------------------------------------------------
            ' メイン出力OFF
            ' メイン出力がOFF時、または'リモート'状態へ遷移時、操作パネルのボタン操作によりメイン出力ON/OFFが可能     'パワアンOFF
            TMI_MainOutput(DeviceId, Output_OFF)

            ' リモート/ローカルコントロール設定　'リモートコントロー'解除する
            TMI_RemoteLocal(DeviceId)

            ' デバイスのクローズ
            TMI_HandleClose(DeviceId)
            ' Resetting to 0 lets this button and SetPowerSupply open the device again.
            DeviceId = 0
            Text1.Text = ""
            ' ---------------------------------------------------
        End If


    End Sub

    ''' <summary>
    ''' Sets the supply to voltage plus the correction in txtPARcorrectionValue. It returns 0 on
    ''' success; 1 when chkTexio is unchecked or hidden, or the device cannot be opened; and 2 when
    ''' setting the voltage fails. The handle is opened only if needed and stays open until
    ''' ReleasePowerSupply or the close button resets DeviceId. Main output is switched on before
    ''' the voltage is sent.
    ''' </summary>
    Private Function SetPowerSupply(ByVal voltage As Double, ByVal waitTime As Integer) As Integer

        ' A hidden chkTexio counts as off even when it is checked.
        If chkTexio.Checked = False OrElse chkTexio.Visible = False Then
            Return 1
        End If

        If DeviceId <= 0 Then

            DeviceId = TMI_HandleOpen("PW-A", "USB:1:1")
            If DeviceId <= 0 Then
                Return 1
            End If

        End If

        'メイン出力パワーアンプ
        'Device = 1,
        ' 'Output = 1(output 1 on)
        TMI_MainOutput(DeviceId, Output_ON)
        ' 出力1のON 
        TMI_OutputSel(DeviceId, 1, Output_ON)
        ' プリセット電圧(MaxCurr.)の表示設定
        TMI_Display(DeviceId, Display_ON)
        ' プリセットモードON
        TMI_Preset(DeviceId, Preset_ON)
        ' Max.Current値設定
        TMI_Current(DeviceId, 1, 1, 2.0)

        '電圧設定
        If TMI_Voltage(DeviceId, 1, 1, voltage + Val(txtPARcorrectionValue.Text)) < 0 Then
            ' The voltage sent is voltage + Val(txtPARcorrectionValue.Text). Val reads the leading
            ' number and gives 0 for empty or non-numeric text, so a blank field sends the plain
            ' voltage. For example, 7.2 with "0.15" sends 7.35, and with "-0.1" sends 7.1.
            Return 2
        End If

        ' A waitTime of 0 returns as soon as the voltage has been sent.
        If waitTime <> 0 Then
            Wait(waitTime)
        End If

        Return 0

    End Function

    ''' <summary>
    ''' DeviceId 0 or below means nothing is open. After closing it is reset so SetPowerSupply opens again.
    ''' </summary>
    Private Sub ReleasePowerSupply()

        ' Unlike the close branch of btnOpenClosePWA_Click, TMI_MainOutput is not called here; the
        ' device is only returned to local control and closed. With nothing open, the method does
        ' nothing.
        If DeviceId <= 0 Then
            Exit Sub
        End If

        TMI_RemoteLocal(DeviceId)
        TMI_HandleClose(DeviceId)
        DeviceId = 0

    End Sub


    Private Sub btnClearWho_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClearWho.Click
        txtWho.Text = ""

    End Sub

    ''' <summary>
    ''' Sends AL~WHO on _serialIo and shows the raw reply. An empty reply within the 200 timeout
    ''' shows ERR instead. Both paths close the port and call SetControl(True).
    ''' </summary>
    Private Sub btnWho_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnWho.Click

        SetControl(False)

        txtWho.Text = ""
        strRx = _serialIo.SioSendData("AL~WHO", 200)
        If strRx = "" Then
            GoTo ERR_WHO
        End If


        txtWho.Text = strRx

        GoTo LabelErrWho


ERR_WHO:
        MsgBox("ERR")

LabelErrWho:
        _serialIo.SioClose()
        SetControl(True)

    End Sub

    Private Sub btnPlus4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlus4.Click

        txtWho.Text = ""
        strRx = _serialIo.SioSendData("++++", 1200)

        If strRx = "@00" OrElse strRx = "@02" OrElse strRx = "@fa" Then
            btnPlus4.Text = strRx
            Wait(500)
            btnPlus4.Text = "++++"
        ElseIf strRx <> "" Then
            MsgBox(strRx)
        End If
        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Each rdoCmdBank button owns the file cmd_bank_&lt;index&gt;.ini; for example, index 2 uses
    ''' cmd_bank_2.ini. The button losing its check saves its bank through SaveCmdFile, and the one
    ''' gaining it clears every txtCommand box and loads its file. When intDisableCmdBankChange is
    ''' 1, both actions are skipped. The sender is matched by Name.
    ''' </summary>
    Private Sub rdoCmdBank_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If intDisableCmdBankChange = 1 Then
            Exit Sub
        End If

        Dim i As Integer
        Dim j As Integer

        Dim index As Integer

        For index = 0 To rdoCmdBank.Length - 1

            If sender.name = rdoCmdBank(index).Name Then

                If sender.checked = False Then
                    SaveCmdFile(index)
                Else

                    ' Any box that LoadIniFile does not fill stays empty rather than keeping the
                    ' previous bank's text.
                    For i = 0 To txtCommand.Length - 1
                        txtCommand(i).Text = ""
                    Next

                    Dim strFile As String
                    strFile = "cmd_bank_" & index & ".ini"
                    LoadIniFile(strFile)

                End If

            End If
        Next

    End Sub

    Private Sub btnMotArrange_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMotArrange.Click

        cpu.ProcessBinFile(cmbMOT113.SelectedItem)

    End Sub

    ''' <summary>
    ''' Enables the shutdown privilege on this process's own token, which ExitWindowsEx needs before
    ''' it can power off. On platforms other than Win32NT it returns without doing anything. One
    ''' privilege, looked up by SE_SHUTDOWN_NAME, is switched on, and the token handle is closed
    ''' afterwards.
    ''' </summary>
    Public Shared Sub AdjustToken()

        ' シャットダウン関連処理

        ' WindowsNT系以外では何もしない
        If Not System.Environment.OSVersion.Platform = System.PlatformID.Win32NT Then
            Return
        End If

        ' 自分自身のプロセスのアクセストークンを開く
        Dim hProcess As IntPtr = GetCurrentProcess()
        Dim hToken As IntPtr = Nothing
        OpenProcessToken(hProcess, TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY, hToken)

        ' アクセストークンの特権を使用可能にする
        Dim tp As New TOKEN_PRIVILEGES
        tp.Attributes = SE_PRIVILEGE_ENABLED
        tp.PrivilegeCount = 1
        LookupPrivilegeValue(Nothing, SE_SHUTDOWN_NAME, tp.Luid)
        AdjustTokenPrivileges(hToken, False, tp, 0, IntPtr.Zero, IntPtr.Zero)

        ' 閉じる
        CloseHandle(hToken)

    End Sub

    ''' <summary>
    ''' On the one named machine the user chooses: Yes powers off normally, No adds EWX_FORCE so
    ''' applications are closed without waiting, and Cancel does nothing. No is the default button,
    ''' so pressing Enter forces the shutdown. On every other machine the PC is forced off at once
    ''' with no prompt.
    ''' </summary>
    Private Sub btnShutdown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShutdown.Click

        If Environment.MachineName = "BENCH-PC01" Then
            Dim Btn As DialogResult
            Btn = MessageBox.Show("確認ぐらいしとく？", Me.Text, MessageBoxButtons.YesNoCancel, _
                                  MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)

            Select Case Btn
                Case DialogResult.Yes
                    AdjustToken()
                    ExitWindowsEx(ExitWindows.EWX_POWEROFF, 0)
                    Return

                Case DialogResult.No
                    AdjustToken()
                    ExitWindowsEx(ExitWindows.EWX_POWEROFF Or ExitWindows.EWX_FORCE, 0)
                    Return

                Case DialogResult.Cancel
                    Return

            End Select
            Return
        End If

        AdjustToken()
        ExitWindowsEx(ExitWindows.EWX_POWEROFF Or ExitWindows.EWX_FORCE, 0)

    End Sub

    ''' <summary>
    ''' Returns 1 only when strPatternFile is missing. Otherwise it returns 0 whether or not the
    ''' device connects or the write succeeds, and the outcome shows in lblBBtest. If the pattern
    ''' already exists on the device, nothing is written.
    ''' </summary>
    Private Function WriteCustomBasebandData() As Integer

        ' BB 書込(仮)

        Dim state As RF014BbState

        If Not File.Exists(strPatternFile) Then
            MessageBox.Show("実行ファイルと同じフォルダ内に" & vbCrLf & strPatternFile & vbCrLf & "を置いてください", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return 1
        End If

        If RF014Connect() = 0 Then

            RF014Sdk.CheckCustomBasebandData(deviceHandle, strPatternFile, state)
            If state = RF014BbState.Exist Then
                lblBBtest.Text = "既に書き込まれています"
            Else
                ' isBusy is set before BeginInvoke so a fast completion cannot clear it before it
                ' is set. The write then runs on a thread-pool thread while this thread spins on
                ' DoEvents until writeCustomBasebandDataCompleted clears isBusy. Pumping messages
                ' here is what lets the callbacks' Me.Invoke calls reach the UI thread; a wait
                ' that blocked without pumping would leave them stuck.
                isBusy = True
                Dim caller As Func(Of RF014Status) = AddressOf executeWriteCustomBasebandData
                caller.BeginInvoke(AddressOf writeCustomBasebandDataCompleted, caller)
                ' 非同期処理待
                While isBusy
                    Application.DoEvents()
                End While
            End If
        End If

        Return 0

    End Function
    Private Function executeWriteCustomBasebandData() As RF014Status
        ' Runs on the background thread. The three methods below are handed to the SDK as progress
        ' callbacks for the erase, write and verify phases.
        Return RF014Sdk.WriteCustomBasebandData(deviceHandle, strPatternFile, AddressOf eraseCallback, AddressOf writeCallback, AddressOf verifyCallback)
    End Function
    ''' <summary>
    ''' The caller delegate comes back through AsyncState so that EndInvoke can return the status.
    ''' Labels are set through Me.Invoke because this is not the UI thread. Me.Invoke waits for the
    ''' update, so isBusy is cleared only after the final text is shown.
    ''' </summary>
    Private Sub writeCustomBasebandDataCompleted(ByVal ar As IAsyncResult)

        Dim caller = TryCast(ar.AsyncState, Func(Of RF014Status))

        ' 処理結果の取得
        Dim returnValue As RF014Status = caller.EndInvoke(ar)
        If returnValue <> RF014Status.SUCCESS Then
            Me.Invoke(New Action(Of Label, String)(AddressOf setLabelText), lblBBtest, "BB書込失敗")
        Else
            Me.Invoke(New Action(Of Label, String)(AddressOf setLabelText), lblBBtest, "BB書込完了")
        End If
        isBusy = False
    End Sub
    ''' <summary>
    ''' {0,3:F0} rounds to a whole number right-aligned in three characters: 7.6 shows as "  8 %"
    ''' and 100 as "100 %".
    ''' </summary>
    Private Sub eraseCallback(ByVal progressPercentage As Double)
        Me.Invoke(New Action(Of Label, String)(AddressOf setLabelText), lblBBtest, String.Format("消去中({0,3:F0} %)", progressPercentage))
    End Sub
    Private Sub writeCallback(ByVal progressPercentage As Double)
        Me.Invoke(New Action(Of Label, String)(AddressOf setLabelText), lblBBtest, String.Format("書込中({0,3:F0} %)", progressPercentage))
    End Sub
    Private Sub verifyCallback(ByVal progressPercentage As Double)
        Me.Invoke(New Action(Of Label, String)(AddressOf setLabelText), lblBBtest, String.Format("確認中({0,3:F0} %)", progressPercentage))
    End Sub

    ''' <summary>
    ''' For each of 100 keys, the reply to AL~PSR must equal the reply to AL~PSAR at a fixed
    ''' address. Keys 0 to 49 map to addresses counting up from &amp;H28A, and keys 50 to 99 to
    ''' addresses counting up from &amp;H2258. The first error or mismatch stops the test.
    ''' </summary>
    Private Sub btnPsKeyNewCmdTest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPsKeyNewCmdTest.Click

        Dim i As Integer
        Dim intAddrUsr As Integer

        Dim strValueCmd As String
        Dim strValueUsr As String
        Dim strCmdUsr As String
        Dim strCmdDsp As String

        Dim intTestCount_of_NG As Integer


        intTestCount_of_NG = 0


        For i = 0 To 49

            txtPsKeyNewCmdTest.Text = "USR" & i

            intAddrUsr = &H28A + i


            ' Key numbers are hex with no padding: i = 10 gives "AL~PSRA", and address &H28A + 10
            ' = &H294 gives "AL~PSAR0294".
            strCmdUsr = "AL~PSR" & i.ToString("X")

            strValueUsr = _serialIo.SioSendData(strCmdUsr, 1000)
            ' The filter keeps hex digits plus N and G, so a literal NG reply survives. An empty
            ' result means no usable reply and aborts the test.
            strValueUsr = System.Text.RegularExpressions.Regex.Replace(strValueUsr, "[^0-9A-Fa-fNG]", "")

            If strValueUsr = "" Then
                MsgBox("Error at " & strCmdUsr)
                GoTo LabelErr
            End If

            Wait(100)

            strCmdDsp = "AL~PSAR" & (intAddrUsr).ToString("X4")
            strValueCmd = _serialIo.SioSendData(strCmdDsp, 1000)
            strValueCmd = System.Text.RegularExpressions.Regex.Replace(strValueCmd, "[^0-9A-Fa-fNG]", "")

            If strValueCmd = "" Then
                MsgBox("Error at " & strCmdDsp)
                GoTo LabelErr
            End If


            ' A mismatch shows both commands and both values run together, then stops the test.
            If strValueUsr <> strValueCmd Then
                MsgBox(strCmdUsr & strCmdDsp & strValueUsr & strValueCmd)
                GoTo LabelErr
            End If

            ' Matching NG replies count as agreement but are tallied. A total of 100 means every
            ' key answered NG, which gets its own message.
            If strValueUsr = "NG" Then
                intTestCount_of_NG = intTestCount_of_NG + 1
            End If

            Wait(100)

        Next

        For i = 0 To 49

            txtPsKeyNewCmdTest.Text = "DSP" & i

            intAddrUsr = &H2258 + i

            ' In this block, i = 0 sends "AL~PSR32" (50 in hex) and "AL~PSAR2258", and i = 49
            ' sends "AL~PSR63" and "AL~PSAR2289".
            strCmdUsr = "AL~PSR" & (50 + i).ToString("X")

            strValueUsr = _serialIo.SioSendData(strCmdUsr, 1000)
            strValueUsr = System.Text.RegularExpressions.Regex.Replace(strValueUsr, "[^0-9A-Fa-fNG]", "")

            If strValueUsr = "" Then
                MsgBox("Error at " & strCmdUsr)
                GoTo LabelErr
            End If

            Wait(100)

            strCmdDsp = "AL~PSAR" & intAddrUsr.ToString("X4")
            strValueCmd = _serialIo.SioSendData(strCmdDsp, 1000)
            strValueCmd = System.Text.RegularExpressions.Regex.Replace(strValueCmd, "[^0-9A-Fa-fNG]", "")

            If strValueCmd = "" Then
                MsgBox("Error at " & strCmdDsp)
                GoTo LabelErr
            End If


            If strValueUsr <> strValueCmd Then
                MsgBox(strCmdUsr & strCmdDsp & strValueUsr & strValueCmd)
                GoTo LabelErr
            End If

            If strValueUsr = "NG" Then
                intTestCount_of_NG = intTestCount_of_NG + 1
            End If

            Wait(100)

        Next

        If intTestCount_of_NG = 100 Then
            MsgBox("ALL OK?(All items are ""NG"")")
        Else
            MsgBox("ALL OK")
        End If

        GoTo NoErr

' LabelErr and NoErr share one exit, so error and success both close the port and call
' SetControl(True).
LabelErr:
NoErr:

        _serialIo.SioClose()
        SetControl(True)

    End Sub

    Private Sub lblMaxDelay_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblMaxDelay.DoubleClick

        If ModifierKeys = (Keys.Control Or Keys.Shift) Then
            txtMaxDelay.Enabled = True
        End If

    End Sub


    ''' <summary>
    ''' btnERW7 and btn232C only set the four terminal checkboxes to fixed presets; neither sends
    ''' anything.
    ''' </summary>
    Private Sub btnERW7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnERW7.Click

        chkEcho.Checked = True
        chkNoCr.Checked = False
        chkCrLf.Checked = False
        chkTailOnly.Checked = False

    End Sub

    Private Sub btn232C_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn232C.Click

        chkEcho.Checked = False
        chkNoCr.Checked = False
        chkCrLf.Checked = True
        chkTailOnly.Checked = True

    End Sub

    ''' <summary>
    ''' Writes two fixed PS key 3D values over sio4 at 38400, then restarts the device, giving each
    ''' step up to three attempts 500 apart. A failed write jumps to RescueError_EMG and skips the
    ''' restart. A restart failure after both writes gets its own message saying the write
    ''' succeeded.
    ''' </summary>
    Private Sub btnRescueEME80_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        EnableOrDisableButton(False)

        Dim i As Integer

        Dim o As Boolean

        ''swの角欠けを防ぐ
        o = Timer2.Enabled
        If Timer2.Enabled = True Then
            Timer2.Enabled = False
            Wait(150)
        End If

        _serialIo.SioClose()

        sio4.BAUD_RATE = 38400

        ''電気合わせ
        For i = 0 To 2
            strRx = sio4.SioSendData("AL~PSW3D,2263000000C1E000007EEF06B8517E00B85109FF003C" & _
                                     "10028AC3863CEA798AC3398745641A56306076FAEDF4302476FAC1FB80005D0019EC" & _
                                     "C300000000010001002D00023381000000000100720014810000000000000000000080000100C852", 200)

            ' Any reply other than OK, empty or not, reaches Err1 and waits; only the third failed
            ' attempt (i = 2) gives up.
            If strRx = "" Then
                GoTo Err1
            ElseIf strRx = "OK" Then
                Exit For
            End If

Err1:
            Wait(500)
            If i = 2 Then
                GoTo RescueError_EMG

            End If
        Next


        For i = 0 To 2
            strRx = sio4.SioSendData("AL~PSW3D,2263000001C1C0007E7EB851B85113FF003C" & _
                                     "10028AC3863CEA798AC3398745641A56306076FAEDF4302476FAC1FB5D0019EC00010000" & _
                                     "0001800000000001000000000000000000602C00CCCC000200008100020100" & _
                                     "00C85210815A029DF600000100C852", 200)

            If strRx = "" Then
                GoTo Err2
            ElseIf strRx = "OK" Then
                Exit For
            End If

Err2:
            Wait(500)
            If i = 2 Then
                GoTo RescueError_EMG

            End If
        Next

        For i = 0 To 2
            strRx = sio4.SioSendData("AL~RESTART", 200)
            If strRx = "OK" Then
                MessageBox.Show("成功", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                GoTo NoErrRescueEME80
            End If
            Wait(500)
        Next
        MessageBox.Show("再起動失敗(書込成功)", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)


        GoTo NoErrRescueEME80


RescueError_EMG:
        MessageBox.Show("失敗", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

NoErrRescueEME80:
        sio4.SioClose()
        _serialIo.BAUD_RATE = cmbBaud.SelectedItem

        Timer2.Enabled = o

        EnableOrDisableButton(True)


    End Sub

    ''' <summary>
    ''' Tries three alternative commands in order and continues on the first OK. It then sends
    ''' AL~FEX, writes all-F data to three F0 areas, reads each back, and ends with AL~RESET. Any
    ''' non-OK step or readback mismatch shows ERR; the port is closed and controls re-enabled on
    ''' both paths.
    ''' </summary>
    Private Sub btnClear3items_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        SetControl(False)

        strRx = _serialIo.SioSendData("AL~XESTJR  ", 200)
        If strRx <> "OK" Then
            strRx = _serialIo.SioSendData("AL~XEGSCR  ", 200)
            If strRx <> "OK" Then
                strRx = _serialIo.SioSendData("AL~XESTJR2 ", 200)
                If strRx <> "OK" Then
                    GoTo LabelErrFEX
                End If
            End If
        End If

        strRx = _serialIo.SioSendData("AL~FEX", 200)
        If strRx <> "OK" Then
            GoTo LabelErrFEX
        End If

        strRx = _serialIo.SioSendData("AL~F0FE0WFFFFFFFFFFFFFFFFFFFF", 200)
        If strRx <> "OK" Then
            GoTo LabelErrFEX
        End If

        strRx = _serialIo.SioSendData("AL~F0FF0WFFFFFFFFFFFFFFFFFFFF", 200)
        If strRx <> "OK" Then
            GoTo LabelErrFEX
        End If

        strRx = _serialIo.SioSendData("AL~F0FA0WFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF", 200)
        If strRx <> "OK" Then
            GoTo LabelErrFEX
        End If

        ' Readback compares only the first 20, 20 and 34 characters of each reply, so anything
        ' after that prefix is ignored.
        strRx = _serialIo.SioSendData("AL~F0FE0R", 200)
        If Mid(strRx, 1, 20) <> "FFFFFFFFFFFFFFFFFFFF" Then
            GoTo LabelErrFEX
        End If

        strRx = _serialIo.SioSendData("AL~F0FF0R", 200)
        If Mid(strRx, 1, 20) <> "FFFFFFFFFFFFFFFFFFFF" Then
            GoTo LabelErrFEX
        End If

        strRx = _serialIo.SioSendData("AL~F0FA0R", 200)
        If Mid(strRx, 1, 34) <> "FFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFFF" Then
            GoTo LabelErrFEX
        End If

        strRx = _serialIo.SioSendData("AL~RESET", 200)
        If strRx <> "OK" Then
            GoTo LabelErrFEX
        End If

        MessageBox.Show("OK", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        GoTo NoErrFEX

LabelErrFEX:
        MessageBox.Show("ERR", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

NoErrFEX:
        _serialIo.SioClose()
        SetControl(True)

    End Sub

    ''' <summary>
    ''' Any non-empty reply to AL~TESTAGING within the 1000 timeout counts as started and shows
    ''' nothing; only an empty reply shows ERR. The port is closed either way.
    ''' </summary>
    Private Sub btnGotoAging_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGotoAging.Click

        strRx = _serialIo.SioSendData("AL~TESTAGING", 1000)
        If strRx = "" Then
            GoTo LabelErrStartAging
        End If

        GoTo LABELStartAging

LabelErrStartAging:
        MsgBox("ERR")
LABELStartAging:

        _serialIo.SioClose()

    End Sub

End Class
