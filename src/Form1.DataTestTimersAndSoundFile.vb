' Runs a serial link test, checks a transceiver's RTS/CTS lines and loads a voice data text file
' into a memory image. For the link test, Timer3 sends numbered frames on one port and Timer4
' reads frames of the same length from the other, checking each frame's sequence byte. The two
' timers share intTxCounter, intRxCounter, intTxRxRetryCounter and txtTestStatus.ForeColor; Black
' means undecided, and each pass or fail step runs only while it is Black. For voice loading,
' SoundOpen parses each line, SetSoundSection fixes the sizes, SetSoundRdData gathers one voice's
' bytes and SetSoundWtData commits that voice with a 24-byte status record; setSoundCode runs
' last.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each tick builds and sends one frame. The frame kind is picked in the order ISRI, 1100 byte,
    ''' 1024, CSR, then 512 by default. Timer4 picks RxCount in the same order, so the two chains
    ''' must change together or frames will not line up.
    ''' </summary>
    Private Sub Timer3_Tick(sender As Object, e As EventArgs) Handles Timer3.Tick
        Dim a As Integer
        Dim TxLength As Integer

        'タイマー間隔をセットする
        If intTxCounter = 0 Then
            If chk1024.Checked = True Then
                Timer3.Interval = 2000
            Else
                Timer3.Interval = 1300
            End If

        Else
            If chk1024.Checked = True Then
                Timer3.Interval = 1000
            Else
                Timer3.Interval = 1000
            End If
        End If

        ' ISRI frame: a fixed 9-byte header, then 512 payload bytes read two hex characters at a
        ' time from arGPS(intTxCounter Mod 64), 521 bytes in all. With a = 511 the read is at
        ' characters 1023-1024, so each arGPS entry used here must hold at least 1024 hex
        ' characters.
        If chkISRI.Checked = True Then
            TxBuff(0) = &H3EUS '">"コマンド  '&H3E
            TxBuff(1) = &H61US
            TxBuff(2) = &H62US
            TxBuff(3) = &H20US
            TxBuff(4) = &H35US
            TxBuff(5) = &H31US
            TxBuff(6) = &H32US
            TxBuff(7) = &HDUS
            TxBuff(8) = &HAUS
            For a = 0 To 511
                TxBuff(a + 9) = CByte("&H" & Mid(arGPS(intTxCounter Mod 64), 1 + a * 2, 2))
            Next
            ' Byte 9, the first payload byte, is replaced by the sequence number, which Timer4
            ' reads at hex position 19. For example, intTxCounter = 300 gives 300 Mod 256 = 44.
            TxBuff(9) = intTxCounter Mod 256
            TxLength = 521
        ElseIf chk1100byte.Checked Then
            ' With chkSameCharacter set, every byte of the frame is the sequence number. This also
            ' puts the sequence number in byte 0 for the check.
            If chkSameCharacter.Checked = True Then
                For a = 0 To 1149
                    TxBuff(a) = intTxCounter Mod 256
                Next
            Else
                ' The first 512 bytes come from entry k = intTxCounter Mod 64 and bytes 512-1023
                ' come from entry k + 1. The last 126 bytes repeat the start of entry k + 1.
                For a = 0 To 512 - 1
                    TxBuff(a) = CByte("&H" & Mid(arGPS(intTxCounter Mod 64), 1 + a * 2, 2))
                Next
                For a = 512 To 1024 - 1
                    TxBuff(a) = CByte("&H" & Mid(arGPS((intTxCounter Mod 64) + 1), 1 + (a - 512) * 2, 2))
                Next
                For a = 1024 To 1149
                    TxBuff(a) = CByte("&H" & Mid(arGPS((intTxCounter Mod 64) + 1), 1 + (a - 1024) * 2, 2))
                Next
                ' For every frame kind except ISRI, byte 0 carries the sequence number, which
                ' matches wkB = 1 in Timer4.
                TxBuff(0) = intTxCounter Mod 256
            End If
            TxLength = 1150
        ElseIf chk1024.Checked Then
            If chkSameCharacter.Checked = True Then
                For a = 0 To 1023
                    TxBuff(a) = intTxCounter Mod 256
                Next
            Else
                For a = 0 To 512 - 1
                    TxBuff(a) = CByte("&H" & Mid(arGPS(intTxCounter Mod 64), 1 + a * 2, 2))
                Next
                For a = 512 To 1024 - 1
                    TxBuff(a) = CByte("&H" & Mid(arGPS((intTxCounter Mod 64) + 1), 1 + (a - 512) * 2, 2))
                Next
                TxBuff(0) = intTxCounter Mod 256
            End If
            TxLength = 1024
        ElseIf btnTxRxModeCSR.Checked Then
            If chkSameCharacter.Checked = True Then
                For a = 0 To 400 - 1
                    TxBuff(a) = intTxCounter Mod 256
                Next
            Else
                For a = 0 To 400 - 1
                    TxBuff(a) = CByte("&H" & Mid(arGPS(intTxCounter Mod 64), 1 + a * 2, 2))
                Next
                TxBuff(0) = intTxCounter Mod 256
            End If
            TxLength = 400
        Else
            If chkSameCharacter.Checked = True Then
                For a = 0 To 512 - 1
                    TxBuff(a) = intTxCounter Mod 256
                Next
            Else
                For a = 0 To 512 - 1
                    TxBuff(a) = CByte("&H" & Mid(arGPS(intTxCounter Mod 64), 1 + a * 2, 2))
                Next
                TxBuff(0) = intTxCounter Mod 256
            End If
            TxLength = 512
        End If

        ' Tx and TR_Tx send on sio2 and the other modes send on sio3. Timer4 reads sio3 for Tx and
        ' TR_Tx and sio2 for Rx and TR_Rx, so in those modes each frame crosses from one port to
        ' the other.
        If intTestMode = TxRxTest.Tx Or intTestMode = TxRxTest.TR_Tx Then
            sio2.SioSendBinData(TxBuff, RxBuff, TxLength, 0, 3000)
        Else
            sio3.SioSendBinData(TxBuff, RxBuff, TxLength, 0, 3000)
        End If

        ' Toggling the label each tick makes it blink once per frame, so the user can see that
        ' sending is going on.
        If lblTxRxTest.Visible = False Then
            lblTxRxTest.Visible = True
        Else
            lblTxRxTest.Visible = False
        End If

        ' The counter advances after the send, so the display shows frames sent against frames
        ' received and checked.
        intTxCounter += 1
        txtTestCounter.Text = intTxCounter & " / " & intRxCounter

        '検査中
        If intTestMode >= TxRxTest.Tx And intTestMode <= TxRxTest.TR_Rx Then
            '遅れが無いかを確認
            If intTxCounter - intRxCounter > Val(txtMaxDelay.Text) Then
                '最大遅延となった最初の時のみ処理する
                If txtTestStatus.ForeColor = Color.Black Then
                    'リトライと設定され、回数が残っているか確認
                    If (rdoRetry1.Checked = True And intTxRxRetryCounter = 0) Or (rdoRetry2.Checked = True And intTxRxRetryCounter < 2) Then
                        ' Reached when sent minus checked exceeds txtMaxDelay while the status is
                        ' still Black. A retry is allowed once with rdoRetry1, or twice with
                        ' rdoRetry2 (retry counter 0 and 1). Both timers are stopped so that
                        ' neither tick runs during Wait(3000), Timer4's previous state is kept and
                        ' restored, and both counters restart so the sequence begins again at 0.
                        Timer3.Enabled = False
                        Dim timer4State As Boolean = Timer4.Enabled
                        Timer4.Enabled = False
                        intTxRxRetryCounter += 1
                        ' The text shows the attempt number, one more than the retries made, so
                        ' the first retry shows 2.
                        txtRetryCount.Text = intTxRxRetryCounter + 1 & "回目"
                        'プロトコル制御変数を初期化する
                        intTxCounter = 0
                        intRxCounter = 0
                        txtTestCounter.Text = intTxCounter & " / " & intRxCounter
                        '無線機の通信待機
                        Wait(3000)
                        'タイマーの設定を戻す
                        Timer3.Enabled = True
                        Timer4.Enabled = timer4State
                    Else
                        ' Setting the colour to Red stops every later pass or fail step, because
                        ' those steps all require Black.
                        txtTestStatus.ForeColor = Color.Red
                        If intTestMode = TxRxTest.Tx Then
                            txtTestStatus.Text = "送信ＮＧ(遅延)"
                        ElseIf intTestMode = TxRxTest.Rx Then
                            txtTestStatus.Text = "受信ＮＧ(遅延)"
                        ElseIf intTestMode = TxRxTest.TR_Tx Then
                            txtTestStatus.Text = "送受信の送信ＮＧ(遅延)"
                        ElseIf intTestMode = TxRxTest.TR_Rx Then
                            txtTestStatus.Text = "送受信の受信ＮＧ(遅延)"
                        End If
                        ' Two asterisk sounds, 1200 ms apart, mark the failure.
                        System.Media.SystemSounds.Asterisk.Play()
                        Wait(1200)
                        System.Media.SystemSounds.Asterisk.Play()
                        ' With chkNonStop set, the timers keep running after a failure and the
                        ' counters keep updating, but the status stays Red.
                        If chkNonStop.Checked = False Then
                            StopDataTest()
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Polls the receiving port and acts only once a whole frame is buffered. A partial frame stays
    ''' in the port until a later tick finds at least RxCount bytes.
    ''' </summary>
    Private Sub Timer4_Tick(sender As Object, e As EventArgs) Handles Timer4.Tick
        Dim wk As String
        Dim wkA As String
        Dim wkB As Byte
        Dim sio As serial_io
        Dim RxCount As Integer
        Dim chkL As Boolean

        ' RxCount must equal the TxLength that Timer3 uses for the same checkbox state.
        If chkISRI.Checked = True Then
            RxCount = 521
        ElseIf chk1100byte.Checked Then
            RxCount = 1150
        ElseIf chk1024.Checked Then
            RxCount = 1024
        ElseIf btnTxRxModeCSR.Checked Then
            RxCount = 400
        Else
            RxCount = 512
        End If

        ' RxOnly reads sio3 like Tx. The port is chosen for each tick from intTestMode.
        If intTestMode = TxRxTest.Tx Or intTestMode = TxRxTest.TR_Tx Or intTestMode = TxRxTest.RxOnly Then
            sio = sio3
        Else
            sio = sio2
        End If

        'データ受信が終わったか見ている
        If sio.port.BytesToRead >= RxCount Then
            'データ受信
            sio.port.Read(RxBuff, 0, RxCount)
            ' The frame becomes an uppercase hex string, two characters per byte. A byte of &H0A
            ' is padded from "A" to "0A", which keeps the character position of every byte fixed
            ' for the check below.
            wk = ""
            For i As Integer = 0 To RxCount - 1
                wkA = Hex(RxBuff(i))
                While wkA.Length < 2
                    wkA = "0" & wkA
                End While
                wk = wk + wkA
            Next
            txtTestRx.Text = wk
            ' The dump is shown and then saved once for each complete frame, before the check.
            SaveDataToFileTxRxTest("")

            'データのチェック
            If chkISRI.Checked = True Then
                wkB = 19
            Else
                wkB = 1
            End If

            ' The sequence byte sits at hex position wkB of the dump. Position 19 is byte 9, just
            ' after the 9-byte ISRI header, and position 1 is byte 0. It must equal intRxCounter
            ' Mod 256, so a lost, repeated or reordered packet fails here.
            If Val("&H" & Mid(wk, wkB, 2)) <> intRxCounter Mod 256 Then
                'データチェックＮＧの場合
                If txtTestStatus.ForeColor = Color.Black Then
                    ' This retry path matches the delay retry in Timer3, and both share the same
                    ' retry counter. It also reads and discards any bytes still in the port after
                    ' the wait, so the next read starts on a fresh frame. Timer3's previous state
                    ' is held in chkL.
                    If (rdoRetry1.Checked = True And intTxRxRetryCounter = 0) Or (rdoRetry2.Checked = True And intTxRxRetryCounter < 2) Then
                        Timer4.Enabled = False
                        chkL = Timer3.Enabled
                        Timer3.Enabled = False
                        intTxRxRetryCounter += 1
                        txtRetryCount.Text = intTxRxRetryCounter + 1 & "回目"

                        'プロトコル制御変数を初期化する
                        intTxCounter = 0
                        intRxCounter = 0
                        txtTestCounter.Text = intTxCounter & " / " & intRxCounter
                        '無線機の通信待機
                        Wait(3000)

                        '残っているゴミを抜き取る
                        If sio.port.BytesToRead >= 1 Then sio.port.Read(RxBuff, 0, sio.port.BytesToRead)

                        'タイマーの設定を戻す
                        Timer4.Enabled = True
                        Timer3.Enabled = chkL
                    Else
                        txtTestStatus.ForeColor = Color.Red
                        If intTestMode = TxRxTest.Tx Then
                            txtTestStatus.Text = "送信ＮＧ(欠落)"
                        ElseIf intTestMode = TxRxTest.Rx Then
                            txtTestStatus.Text = "受信ＮＧ(欠落)"
                        ElseIf intTestMode = TxRxTest.TR_Tx Then
                            txtTestStatus.Text = "送受信の送信ＮＧ(欠落)"
                        ElseIf intTestMode = TxRxTest.TR_Rx Then
                            txtTestStatus.Text = "送受信の受信ＮＧ(欠落)"
                        Else
                            ' In RxOnly mode the message includes intRxCounter, which is the
                            ' sequence number that was expected.
                            txtTestStatus.Text = "単独受信NG[" & intRxCounter & "]"
                        End If
                        System.Media.SystemSounds.Asterisk.Play()
                        Wait(1200)
                        System.Media.SystemSounds.Asterisk.Play()
                        If chkNonStop.Checked = False Then
                            StopDataTest()
                        End If
                    End If
                End If
            Else
                'データチェックＯＫの場合
                intRxCounter += 1
                ' intRxCounter advances only on a match, so the next frame must carry the next
                ' number Mod 256. After frame 255 the expected value wraps to 0, in step with the
                ' sender.
                txtTestCounter.Text = intTxCounter & " / " & intRxCounter

                '規定数に達したかを確認
                If intRxCounter >= Val(txtPassBorder.Text) Then
                    'レーベルが黒色で無いと実行しない
                    If txtTestStatus.ForeColor = Color.Black Then
                        ' Blue marks a pass. The pass is reported only once, when the
                        ' txtPassBorder count is first reached while the status is still Black.
                        txtTestStatus.ForeColor = Color.Blue
                        If intTestMode = TxRxTest.Tx Then
                            txtTestStatus.Text = "送信ＯＫ"
                        ElseIf intTestMode = TxRxTest.Rx Then
                            txtTestStatus.Text = "受信ＯＫ"
                        ElseIf intTestMode = TxRxTest.TR_Tx Then
                            txtTestStatus.Text = "送受信の送信ＯＫ"
                        ElseIf intTestMode = TxRxTest.TR_Rx Then
                            txtTestStatus.Text = "送受信ＯＫ"
                        Else
                            txtTestStatus.Text = "単独受信ＯＫ"
                        End If
                        If chkNonStop.Checked = False Then
                            StopDataTest()
                        End If
                        ' A pass in the send half of a send-and-receive test starts the receive
                        ' half after 2000 ms instead of beeping. StopDataTest still runs first
                        ' unless chkNonStop is set.
                        If intTestMode = TxRxTest.TR_Tx Then
                            Wait(2000)
                            StartDataTest(TxRxTest.TR_Rx, "送受信検査の受信")
                        Else
                            System.Media.SystemSounds.Asterisk.Play()
                            Wait(1200)
                            System.Media.SystemSounds.Asterisk.Play()
                        End If
                    End If
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Checks the handshake lines on sio2 when txtbox is txtCTSRTS and on sio3 for any other box.
    ''' It reports progress in txtbox and returns True only if every step passes. It first has the
    ''' device drive its RTS and samples CtsHolding here, then drives RtsEnable here and asks the
    ''' device to report its CTS.
    ''' </summary>
    Private Function TestRTS_CTS(txtbox As TextBox) As Boolean
        Dim wk As String
        Dim sio As serial_io
        Dim cmdPrefix As String

        ' The boxes are matched by Name, so two boxes with the same name would both select sio2.
        If txtbox.Name = txtCTSRTS.Name Then
            sio = sio2
        Else
            sio = sio3
        End If

        'デフォルトは失敗
        TestRTS_CTS = False

        WriteText(txtbox, 3, "Start testing", "検査開始")

        sio.SioOpen()


        ' In non-ISRI mode, "++++" must answer "@00" (one retry is allowed) and commands take the
        ' prefix "AL~". ISRI mode uses the prefix ">" with no such step. After exit0, non-ISRI
        ' mode sends "++++" again and expects "@02".
        If chkISRI.Checked Then
            cmdPrefix = ">"
        Else
            cmdPrefix = "AL~"
            wk = sio.SioSendData("++++", 200)
            If wk <> "@00" Then
                'もう一度やり直す
                wk = sio.SioSendData("++++", 200)
                If wk <> "@00" Then
                    WriteText(txtbox, 2, "Can't communicate with transceiver", "無線機と通信できません")
                    GoTo exit0
                End If
            End If
        End If

        '制御コマンドをおくってRTSをＬに落とす
        wk = sio.SioSendData(cmdPrefix & "RTSL", 200)
        ' After RTSL, CtsHolding here must read True, and after RTSH it must read False. Each
        ' command must first answer "OK".
        If wk <> "OK" Then
            WriteText(txtbox, 2, "Can't communicate with transceiver", "無線機と通信できません")
            GoTo exit0
        End If
        ' The 50 ms wait comes before the line is sampled.
        Wait(50)
        '状態確認
        If sio.port.CtsHolding = False Then
            WriteText(txtbox, 2, "Check RTS line", "RTSのラインを確認してください")
            GoTo exit0
        End If

        '制御コマンドをおくってRTSをＨ戻す
        wk = sio.SioSendData(cmdPrefix & "RTSH", 200)
        If wk <> "OK" Then
            WriteText(txtbox, 2, "Can't communicate with transceiver", "無線機と通信できません")
            GoTo exit0
        End If
        Wait(50)
        '状態確認
        If sio.port.CtsHolding = True Then
            WriteText(txtbox, 2, "Check RTS line", "RTSのラインを確認してください")
            GoTo exit0
        End If


        ' The reverse direction: with RtsEnable True the device must answer "LO" to the CTS query,
        ' and with it False the device must answer "HI".
        sio.port.RtsEnable = True       '画面のRTSをHi にする
        Wait(50)

        wk = sio.SioSendData(cmdPrefix & "CTS", 200)
        If wk <> "LO" Then
            WriteText(txtbox, 2, "Check CTS line", "CTSのラインを確認してください")
            GoTo exit0
        End If

        sio.port.RtsEnable = False       '画面のRTSをLO にする
        Wait(50)

        wk = sio.SioSendData(cmdPrefix & "CTS", 200)
        If wk <> "HI" Then
            WriteText(txtbox, 2, "Check CTS line", "CTSのラインを確認してください")
            GoTo exit0
        End If

        '最後に制御コマンドをおくってCTSを基に戻す
        wk = sio.SioSendData(cmdPrefix & "RTS0", 200)
        If wk <> "OK" Then
            WriteText(txtbox, 2, "Can't communicate with transceiver", "無線機と通信できません")
            GoTo exit0
        End If

        WriteText(txtbox, 1, "Success", "検査成功")
        TestRTS_CTS = True

' Success and every failure branch reach here, so the closing "++++" exchange and SioClose run on
' all of these paths.
exit0:

        If chkISRI.Checked = False Then
            wk = sio.SioSendData("++++", 200)
            If wk <> "@02" Then  '@02があるか確認
                WriteText(txtbox, 2, "Can't communicate with transceiver", "無線機と通信できません")
            End If
        End If

        sio.SioClose()


    End Function

    ''' <summary>
    ''' Clears the first port's box and runs the check on sio2. The Boolean result is not used.
    ''' </summary>
    Private Sub btnTestCTSRTS_Click(sender As Object, e As EventArgs)
        WriteText(txtCTSRTS, 0, "", "")
        Wait(50)
        TestRTS_CTS(txtCTSRTS)
    End Sub

    ''' <summary>
    ''' The same check for the second port, sio3, shown in txtCTSRTS2.
    ''' </summary>
    Private Sub btnTestCTSRTS2_Click(sender As Object, e As EventArgs)
        WriteText(txtCTSRTS2, 0, "", "")
        Wait(50)
        TestRTS_CTS(txtCTSRTS2)
    End Sub

    Private Sub btnOpenVoice_Click(sender As Object, e As EventArgs)
        SoundOpen()

    End Sub
    ''' <summary>
    ''' Loads a text file of voice data. The first line must be an AlOne_Voice_Data_ header, or an
    ''' Al_Voice_Section_ header with "MN_" at column 33. Each ALNxt_Voice_Data_ line commits the
    ''' voice gathered so far and starts a new one, and any other line is parsed as data bytes. End
    ''' of file commits the last voice and computes the sound code. New voices go after whatever is
    ''' already loaded.
    ''' </summary>
    Private Sub SoundOpen()
        Dim FileData As String      'ファイル名
        Dim hFile As Integer
        Dim line_cnt As Integer
        Dim wkCount As Integer
        Dim SectionName As String
        Dim wkResult As Short
        Dim FilenameName As String

        Dim ofd As New System.Windows.Forms.OpenFileDialog()

        ' Errors in the dialog go to GetError. Cancel leaves FileName empty, and the method then
        ' returns at once.
        On Error GoTo GetError
        With ofd
            .RestoreDirectory = True
            '[ファイルの種類]に表示される選択肢を指定する
            '指定しないとすべてのファイルが表示される
            .Filter = "Sound file (*.txt)|*.txt|All files (*.*)|*.*"
            .ShowDialog()

            'ユーザがキャンセルボタンを押した時は以降の処理を行わない
            If Len(.FileName) = 0 Then Exit Sub

            '選択されたオーディオファイルをfileに取り出す
            FileData = .FileName
        End With

        ' From here on, errors go to err_set. It shows intErrCode with the current line count, or
        ' "File Open Error" when intErrCode is 0.
        On Error GoTo err_set

        '処理ファイルのオープン
        hFile = FreeFile()
        FileOpen(hFile, FileData, OpenMode.Input)

        Cursor = Cursors.WaitCursor
        line_cnt = 0

        ' Only the last three characters are checked, upper-cased, so "voice.txt" and "VOICE.TXT"
        ' both pass.
        FilenameName = UCase(Microsoft.VisualBasic.Right(FileData, 3))
        If FilenameName = "TXT" Then
            '処理ファイルを順次読み込む
            SectionName = ""
            ' txtLastVoiceNumber counts voice headers. VB adds the text and the number
            ' numerically, so "0" + 1 shows 1.
            txtLastVoiceNumber.Text = "0"
            Do Until EOF(hFile) = True

                '1行を読み込む
                FilenameName = LineInput(hFile)

                '各行の設定名称の場合（データの中である）
                If line_cnt = 0 Then
                    '行が変わった場合には全角を半角にして（クリア）をとる
                    If Microsoft.VisualBasic.Left(FilenameName, 17) = "AlOne_Voice_Data_" Then
                        ' The 10 characters after the 17-character prefix become the voice title.
                        SectionName = Mid(FilenameName, 18, 10)
                        wkCount = 0                                      '書き込み数値クリア
                        '一度もセクションをよんでいない場合にセクション無しで保存機能のエラーにする
                        If SoundSetSize = 0 Then
                            SoundModel = "MN_ALLTYPE"
                            wkResult = SetSoundSection("2200006421F600")
                            If wkResult = 0 Then GoTo OverSize
                        End If
                        txtLastVoiceNumber.Text = txtLastVoiceNumber.Text + 1

                    Else
                        '製品名
                        If Microsoft.VisualBasic.Left(FilenameName, 17) = "Al_Voice_Section_" And Mid(FilenameName, 33, 3) = "MN_" Then
                            ' SoundModel takes 10 characters from column 33, and the 14 characters
                            ' from column 18 are handed to SetSoundSection as six, two and six hex
                            ' digits.
                            SoundModel = Mid(FilenameName, 33, 3 + 7)
                            SectionName = Mid(FilenameName, 18, 14)
                            wkCount = 0                                      '書き込み数値クリア
                            wkResult = SetSoundSection(SectionName)
                            If wkResult = 0 Then GoTo OverSize
                        Else
                            GoTo err_set

                        End If
                    End If
                Else

                    '各行の設定名称の場合（データの中でいきなりAlOne_Voice_Data_の次データを処理する場合）
                    If Microsoft.VisualBasic.Left(FilenameName, 17) = "AlOne_Voice_Data_" And line_cnt = 1 Then
                        ' An AlOne_Voice_Data_ line as the second line, right after a section
                        ' header, names the first voice.
                        SectionName = Mid(FilenameName, 18, 10)
                        wkCount = 0                                      '書き込み数値クリア
                        txtLastVoiceNumber.Text = txtLastVoiceNumber.Text + 1

                    Else
                        '各行の設定名称の場合（データの中でALNxt_Voice_Data_処理する場合）
                        If Microsoft.VisualBasic.Left(FilenameName, 17) = "ALNxt_Voice_Data_" Then
                            ' Commits the previous voice with its wkCount bytes. Resetting wkCount
                            ' makes the new voice's data lines fill SoundReadData again from index
                            ' 0.
                            wkResult = SetSoundWtData(SectionName, wkCount)   '次の音声の１回分の登録
                            If wkResult = 0 Then GoTo OverSize

                            ProgMemoryBarState(SoundSetSize)
                            SectionName = Mid(FilenameName, 18, 10)
                            wkCount = 0                                      '書き込み数値クリア
                            txtLastVoiceNumber.Text = txtLastVoiceNumber.Text + 1
                        Else
                            ' Returns the number of bytes parsed. A value of 0 means a malformed
                            ' line, a line under 5 characters such as a blank line, or data beyond
                            ' SoundFlashSize, and each of these ends the load through err_set.
                            wkResult = SetSoundRdData(FilenameName, wkCount)     '音声の１行分の登録
                            If wkResult = 0 Then GoTo err_set
                            wkCount += wkResult

                        End If
                    End If

                End If
                line_cnt += 1
                ' SetSoundRdData sets intErrCode to 0 on each call, and any nonzero value ends the
                ' load with the error code and line count.
                If intErrCode <> 0 Then GoTo err_set
            Loop

            ' The last voice has no ALNxt line after it, so it is committed here. setSoundCode
            ' then runs once SoundStateSum covers every voice.
            wkResult = SetSoundWtData(SectionName, wkCount)   '次の音声の１回分の登録
            If wkResult = 0 Then GoTo OverSize
            setSoundCode()
            ProgMemoryBarState(SoundSetSize)
        Else
            GoTo err_set
        End If
        '処理ファイルのクローズ
        FileClose(hFile)
        Cursor = Cursors.Default
        GoTo exit0


GetError:
        FileClose(hFile)
        GoTo exit0
' Reached when SetSoundSection rejects the header sizes, or when SetSoundWtData finds the voice
' count full or the data past SoundFlashSize.
OverSize:
        MessageBox.Show("Size Over", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        GoTo exit0
err_set:
        FileClose(hFile)
        If intErrCode <> 0 Then
            SectionName = "Error Code = " & CInt(intErrCode) & " ; Line = " & line_cnt
            MessageBox.Show(SectionName, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            MessageBox.Show("File Open Error", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        End If

exit0:
        FileClose(hFile)
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Parses three hex fields: characters 1-6 give the total size, 7-8 the voice count and 9-14
    ''' the flash size. It returns 1 after storing them in the Sound globals, or 0 with the globals
    ''' unchanged if any check fails.
    ''' </summary>
    Private Function SetSoundSection(strLine As String) As Short
        Dim wkControllerAllSize As Integer
        Dim wkVoiceNumber As Integer
        Dim wkVoiceFlashSize As Integer
        Dim wkSectionStr As String

        '16ビット変換 Unsigned なので符号なし
        wkSectionStr = "&H" & Mid(strLine, 1, 6)            'コード格納
        wkControllerAllSize = Val("&H" & Mid(strLine, 1, 6))
        wkVoiceNumber = Val("&H" & Mid(strLine, 7, 2))
        wkVoiceFlashSize = Val("&H" & Mid(strLine, 9, 6))

        SetSoundSection = 0
        ' Each size must be in 1 to SOUND_MAX_SIZE and the voice count in 1 to SOUND_MAX_NUMBER.
        If wkControllerAllSize > SOUND_MAX_SIZE Or wkControllerAllSize <= 0 Then Exit Function
        If wkVoiceFlashSize > SOUND_MAX_SIZE Or wkVoiceFlashSize <= 0 Then Exit Function
        If wkVoiceNumber > SOUND_MAX_NUMBER Or wkVoiceNumber <= 0 Then Exit Function

        Dim wkStatusSize As Integer
        ' The status area is what remains after the flash data. For example, a total of &H000400
        ' (1024) and a flash size of &H000300 (768) leave 256 bytes, which must hold one
        ' SOUND_STATE_BIT record for each voice and be a multiple of SOUND_NUMBER.
        wkStatusSize = wkControllerAllSize - wkVoiceFlashSize
        If wkStatusSize < wkVoiceNumber * SOUND_STATE_BIT Or wkStatusSize Mod SOUND_NUMBER <> 0 Then Exit Function

        SoundNumber = wkVoiceNumber      'フレーム数
        SoundAllSize = wkControllerAllSize     'ＩＣ情報からのプログラム総容量
        SoundStateSize = wkStatusSize    'ステータス情報のサイズ
        SoundFlashSize = wkVoiceFlashSize    'ＩＣ情報のフラッシュに書く容量

        SoundSectionFlg = True

        SetSoundSection = 1

    End Function
    ''' <summary>
    ''' Parses one data line of five-character tokens "0xHH," into SoundReadData from index intCnt
    ''' and returns the token count. The count is length \ 5, so "0x1A,0x2B," (10 characters) gives
    ''' the bytes &amp;H1A and &amp;H2B and returns 2, while a trailing token shorter than 5
    ''' characters is ignored.
    ''' </summary>
    Private Function SetSoundRdData(strLine As String, intCnt As Integer) As Short
        Dim wkData As Integer
        Dim j As Short
        Dim wkJ As Short
        Dim wkVal As String

        intErrCode = 0
        SetSoundRdData = CShort(strLine.Length)                'データの文字数をセット
        SetSoundRdData = SetSoundRdData \ 5
        If SetSoundRdData <= 0 Then Exit Function

        ' A line that would fill SoundReadData up to SoundFlashSize or beyond returns 0.
        If intCnt + SetSoundRdData >= SoundFlashSize Then
            SetSoundRdData = 0
            Exit Function
        End If


        'データを逆順に配置する
        For wkJ = 0 To SetSoundRdData - 1
            ' Token wkJ starts at character wkJ * 5 + 1 and its byte goes to intCnt + wkJ, in the
            ' order the tokens appear.
            j = wkJ * 5 + 1
            If Mid(strLine, j, 2) <> "0x" Or Mid(strLine, j + 4, 1) <> "," Then
                SetSoundRdData = 0
                Exit Function
            End If
            wkVal = Mid(strLine, j + 2, 2)
            wkData = Val("&H" & wkVal)
            If wkData < 0 Or wkData > 255 Then
                SetSoundRdData = 0
                Exit Function
            End If
            SoundReadData(intCnt + wkJ) = CByte(wkData)
        Next

    End Function

    ''' <summary>
    ''' Commits one voice. It appends RdSize bytes from SoundReadData to SoundWriteData at
    ''' SoundSetSize, builds a 24-byte status record, writes the record after the flash area in slot
    ''' SoundSetNumber and copies it into SoundFileState. It returns 0 without writing anything if
    ''' the voice count is already SoundNumber or the data would pass SoundFlashSize.
    ''' </summary>
    Private Function SetSoundWtData(RdTitle As String, RdSize As Integer) As Short
        Dim TitleLenght As Short
        Dim jCount As Integer
        Dim wkChk As Long
        Dim wkStateSize As Integer

        wkChk = 0

        'フレームナンバーがオーバーかどうかの関数
        If SoundSetNumber < SoundNumber Then
            SoundSetNumber += 1
        Else
            GoTo err_set
        End If
        'フレーム数がオーバーかどうかの関数
        If SoundSetSize + RdSize > SoundFlashSize Then SoundSetNumber -= 1 : GoTo err_set

        For jCount = 0 To RdSize - 1
            SoundWriteData(SoundSetSize + jCount) = SoundReadData(jCount)            'ボイス本体のデータセット
            ' wkChk is the plain sum of the voice's bytes, held in a Long.
            wkChk += SoundReadData(jCount)
        Next

        SoundSetSize += RdSize                 'プログラムの書き込みサイズをずらす

        'ステータス関数の確定
        SoundReadState(0) = CByte((SoundSetNumber))                                      'ステータスナンバー
        ' Bytes 1-3 hold the 24-bit start offset and bytes 4-6 the length, high byte first. For
        ' example, a voice of 500 bytes that starts at 1000 gives 00 03 E8 and 00 01 F4.
        SoundReadState(1) = CByte(((SoundSetSize - RdSize) >> 16) And &HFF&)       'スタートアドレス
        SoundReadState(2) = CByte(((SoundSetSize - RdSize) >> 8) And &HFF&)       'スタートアドレス
        SoundReadState(3) = CByte((SoundSetSize - RdSize) And &HFF&)               'スタートアドレス
        SoundReadState(4) = CByte((RdSize >> 16) And &HFF&)                           'エンドアドレス
        SoundReadState(5) = CByte((RdSize >> 8) And &HFF&)                           'エンドアドレス
        SoundReadState(6) = CByte(RdSize And &HFF&)                                   'エンドアドレス

        TitleLenght = CShort(RdTitle.Length)
        ' Bytes 7-16 hold the title padded with zeros. Bytes 17 onward are written after the
        ' title, so at most 10 title characters remain, even for a 14-character section name.
        For jCount = 7 To 16
            SoundReadState(jCount) = 0
        Next
        If TitleLenght > 0 Then
            For jCount = 1 To TitleLenght
                SoundReadState(7 + jCount - 1) = CByte(Asc(Mid(RdTitle, jCount, 1)) And &HFF&)
            Next
        End If
        ' Bytes 17-20 hold the data sum as 32 bits, high byte first.
        SoundReadState(17) = CByte(((wkChk >> 24) And &HFF&))     '比べ
        SoundReadState(18) = CByte(((wkChk >> 16) And &HFF&))       '比べ
        SoundReadState(19) = CByte(((wkChk >> 8) And &HFF&))        '比べ
        SoundReadState(20) = CByte(wkChk And &HFF&)             '比べ
        SoundReadState(21) = &HFF   '空白
        Dim wkState As Integer

        wkState = 0

        For jCount = 0 To 21
            wkState += SoundReadState(jCount)             '足し算
        Next

        ' Bytes 22-23 hold the 16-bit sum of bytes 0-21. That sum is at most 22 × 255 = 5610, so
        ' the high byte never drops bits.
        SoundReadState(22) = CByte(((wkState >> 8) And &HFF&))
        SoundReadState(23) = CByte((wkState And &HFF&))


        'ステータスのテストデータを最後の音声データの次から入れる
        For jCount = 0 To 23
            ' Status records are placed one after another, starting at SoundFlashSize. Voice n
            ' uses offset SoundFlashSize + (n - 1) × SOUND_STATE_BIT.
            SoundWriteData(SoundFlashSize + (SoundSetNumber - 1) * SOUND_STATE_BIT + jCount) = SoundReadState(jCount)
        Next
        wkStateSize = 0
        wkStateSize = wkStateSize + SoundReadState(17)
        wkStateSize = wkStateSize * SOUND_NUMBER + SoundReadState(18)
        wkStateSize = wkStateSize * SOUND_NUMBER + SoundReadState(19)
        wkStateSize = wkStateSize * SOUND_NUMBER + SoundReadState(20)
        ' SoundSetSum collects the data sums and SoundStateSum collects the record sums. The
        ' record sum is rebuilt from bytes 22-23 using SOUND_NUMBER as the base, and setSoundCode
        ' uses SoundStateSum.
        SoundSetSum += wkChk
        wkStateSize = 0
        wkStateSize = wkStateSize + SoundReadState(22)
        wkStateSize = wkStateSize * SOUND_NUMBER + SoundReadState(23)
        SoundStateSum += wkStateSize
        setSoundText(SoundSetNumber, RdTitle)

        For jCount = 0 To 23
            SoundFileState(SoundSetNumber - 1, jCount) = SoundReadState(jCount)    '書き込みデータvoice
        Next
        Return 1


err_set:
        Return 0
    End Function

    ''' <summary>
    ''' Builds the code from the flash size in 64K units, the voice count and the state sum. For
    ''' example, a flash size of &amp;H30000 with 5 voices gives 3 × 256 + 5 = 773, which times
    ''' &amp;H40000 is 202637312, and the low 18 bits of SoundStateSum are then added.
    ''' </summary>
    Private Sub setSoundCode()
        SoundSetCode = 0
        SoundSetCode += SoundFlashSize
        SoundSetCode = (SoundSetCode \ &H10000) * 256 + SoundNumber
        SoundSetCode *= &H40000
        SoundSetCode += SoundStateSum Mod &H40000

    End Sub
    ''' <summary>
    ''' Returns every Sound buffer, count, size and sum to zero, clears title boxes 1 to
    ''' SOUND_MAX_NUMBER and the model, and resets both memory bars. SoundOpen does not call it, so
    ''' without it a second load continues from the current SoundSetSize and SoundSetNumber.
    ''' </summary>
    Private Sub ResetSoundData()
        Dim Index As Integer
        Dim txtIndex As Short

        'フレーム数
        SoundSetSize = 0        '書き込み点数
        SoundSetNumber = 0         'ナンバー
        SoundSetCode = 0


        For txtIndex = 1 To SOUND_MAX_NUMBER               '音声
            setSoundText(txtIndex, "")
        Next

        For Index = 0 To SOUND_MAX_SIZE - 1            'Voiceデータ
            SoundWriteData(Index) = 0
        Next

        For Index = 0 To SOUND_MAX_SIZE - 1            'ACCデータ
            SoundReadData(Index) = 0
        Next

        For Index = 0 To SOUND_STATE_BIT - 1             'ACC情報
            SoundReadState(Index) = 0
        Next

        SoundNumber = 0         'フレーム数
        SoundAllSize = 0     'ＩＣ情報からのプログラム総容量
        SoundStateSize = 0     'ステータス情報のサイズ
        SoundFlashSize = 0     'ＩＣ情報のフラッシュに書く容量

        SoundSetSum = 0         '設定書き込み
        SoundStateSum = 0         'パラーメータ書き込み
        SoundSectionFlg = False         'セクションをよんだ

        SoundModel = ""

        txtSoundCodeRead.Text = "" 'ストップモード
        txtSoundCodeRead.BackColor = Color.White 'ノーマル色

        ProgMemoryBarState(0) 'プログラムメモリー検査
        ProgWriteBarState(0, 0)    'プログラムメモリー検査


    End Sub

    ''' <summary>
    ''' Voice numbers start at 1, so txtSound must have an element for every index up to
    ''' SOUND_MAX_NUMBER.
    ''' </summary>
    Private Sub setSoundText(txtNmber As Short, txtName As String)
        txtSound(txtNmber).Text = txtName
    End Sub


End Class
