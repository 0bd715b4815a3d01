' Drives a Windows Forms test panel for a Bluetooth headset: an offline calculator that appends a
' CRC to a hex packet and applies whitening, a Timer2 poll that shows the headset's button and
' battery status, and handlers that send "AL~" commands over the serial link and check each reply.
' Command handlers share the class fields strRx and strHSmodel. Most of them follow one order:
' disable the form's buttons, stop Timer2 and wait 150 ms, send commands that must each answer
' "OK", then restore Timer2's earlier state and re-enable the buttons. The pairing button's
' caption doubles as a state flag that Timer2_Tick and btnBTpairing_Click both read and write.
' Clearing pairing and saving serial data talk through sio4 at 38400 baud, then set _serialIo back
' to the rate chosen in cmbBaud.
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Parses the hex text in txtSMS into bytes and appends a 16-bit CRC. It XORs every byte, CRC
    ''' included, with the matching byte of strWhitening and writes the result to txtFC as uppercase
    ''' hex. It also shows the byte count and the CRC on their own.
    ''' </summary>
    Private Sub btnWhitening_Click(sender As Object, e As EventArgs)
        '---------------------------------------------------------------------------------------
        'ホワイトニング用
        'shift + f2 2文字選択
        '0xとスペースの所が1文字になっているかも知れない

        Dim strDmy As String, strDmy2 As String, bytData(1025) As Byte
        Dim ii As Integer
        strDmy = txtSMS.Text
        ' For example "0x12, 0x34" plus a line break becomes "1234".
        strDmy = Regex.Replace(strDmy, "(0x|,|\r|\n|\t|\s)", "") '余分な文字を削除（0x、カンマ、スペース、改行、タブ）
        strDmy2 = strDmy
        ' Because the pattern uses *, empty input passes this check; it gives zero data bytes, and
        ' the two zeroed CRC bytes yield a CRC of 0000.
        If Not Regex.IsMatch(strDmy, "^[0-9A-Fa-f]*$") Then
            MessageBox.Show("フォーマットエラー", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ii = 0
        Do While (strDmy <> "")
            ' Each pass takes two digits as one byte, so an odd digit count ends with a
            ' single-digit byte ("ABC" gives AB, 0C). The buffer has 1026 entries, so the data
            ' plus the two CRC bytes must fit: at most 1024 data bytes.
            bytData(ii) = CByte("&H" & Mid(strDmy, 1, 2))
            strDmy = Mid(strDmy, 3)
            ii = ii + 1
        Loop
        ' Shows the count in hex and in decimal; "1234" gives "0x2(2)".
        txtByte.Text = "0x" & Hex(ii) & "(" & ii & ")" 'Byte数計算
        ' Two zero bytes are appended so that shifting the whole buffer through the register below
        ' leaves the finished CRC remainder.
        bytData(ii) = &H0 'CRC部分は0x00として計算する
        ii = ii + 1
        bytData(ii) = &H0
        ii = ii + 1

        Dim crc As Integer, j As Integer, k As Integer, m As Integer
        Dim bytData_length As Integer
        bytData_length = ii
        '------------------------------------------------------------------------------------------------------------
        'CRC部分は0x00として計算する
        '------------------------------------------------------------------------------------------------------------
        '※注意 !!:CRC計算は16進数データで計算するため0xの数字以外はすべてフォーマットエラー
        '------------------------------------------------------------------------------------------------------------ 

        'ホワイトニングを入力データから解除
        strDmy = ""
        ' Rebuilds the payload, without the two CRC slots, as two-digit uppercase hex so the input
        ' box shows the normalized form.
        For ii = 0 To bytData_length - 3 'CRCは除く
            If bytData(ii) < &H10 Then
                strDmy = strDmy & "0" & Hex(bytData(ii))
            Else
                strDmy = strDmy & Hex(bytData(ii))
            End If
        Next ii
        txtSMS.Text = strDmy

        ' The stripped input and the rebuilt text differ when the input had an odd digit count,
        ' since "ABC" comes back as "AB0C".
        If strDmy = strDmy2 Then
        Else
            MsgBox("strDmyとstrDmy2が異なるので確認すること")
        End If

        'CRC計算
        crc = 0
        ' Bit-by-bit CRC with polynomial 1021, starting from 0, MSB first. Example: a single byte
        ' 01 puts 1 in the register, and sixteen zero bits later it reaches 10000 and is folded to
        ' 1021.
        For ii = 0 To bytData_length - 1
            m = &H80
            Do While (m <> 0)
                crc = crc << 1
                If (bytData(ii) And m) Then
                    crc = crc + &H1
                End If
                ' Folding whenever bit 16 is set keeps crc within 16 bits, so the shift on the
                ' next bit cannot overflow the Integer.
                If (crc And &H10000) Then
                    crc = crc Xor &H11021
                End If
                m = m >> 1
            Loop
        Next
        txtCRC.Text = Hex(crc)
        ' Pads to four digits, e.g. a CRC of 21 is shown as 0021.
        Do While (txtCRC.Text.Length < 4)
            txtCRC.Text = "0" & txtCRC.Text
        Loop

        'CRCセット
        bytData(bytData_length - 2) = crc >> 8
        ' The CRC replaces the two zero bytes in big-endian order: high byte first, then low byte.
        bytData(bytData_length - 1) = crc And &HFF

        '-----------------------------------------------------------------------
        'ホワイトニング時
        '-----------------------------------------------------------------------
        strDmy = ""
        For ii = 0 To bytData_length - 1
            ' strWhitening must hold two hex digits for every byte, the CRC bytes included; byte
            ' ii uses digits ii*2+1 and ii*2+2.
            bytData(ii) = bytData(ii) Xor CLng("&H" & Mid(strWhitening, ii * 2 + 1, 2))
            If bytData(ii) < &H10 Then
                strDmy = strDmy & "0" & Hex(bytData(ii))
            Else
                strDmy = strDmy & Hex(bytData(ii))
            End If
        Next ii
        txtFC.Text = strDmy
    End Sub

    Private Sub btnClearOreInput_Click(sender As Object, e As EventArgs)
        txtSMS.Text = ""
    End Sub

    ''' <summary>
    ''' Copies the input box to the clipboard and briefly flashes it blue as feedback.
    ''' </summary>
    Private Sub btnCopyOreInput_Click(sender As Object, e As EventArgs)
        Dim strDmy As String

        strDmy = txtSMS.Text
        ' Clipboard.SetText rejects an empty string, so empty text returns before the call.
        If strDmy = "" Then Return
        Clipboard.SetText(strDmy)

        txtSMS.BackColor = Color.Blue
        Wait(50)
        txtSMS.BackColor = SystemColors.Control
    End Sub

    Private Sub btnCopyOreOutput_Click(sender As Object, e As EventArgs)
        Dim strDmy As String

        strDmy = txtFC.Text
        If strDmy = "" Then Return
        Clipboard.SetText(strDmy)

        txtFC.BackColor = Color.Blue
        Wait(50)
        txtFC.BackColor = SystemColors.Control
    End Sub

    ''' <summary>
    ''' Sets every status label to the system control color, the "off" look that Timer2_Tick uses
    ''' when a bit is clear.
    ''' </summary>
    Private Sub BTheadsetStatusReset()
        lblBTbatt.ForeColor = SystemColors.Control
        lblBTdansen.ForeColor = SystemColors.Control
        lblBTpowerKey.ForeColor = SystemColors.Control
        lblBTptt.ForeColor = SystemColors.Control
        lblBTup.ForeColor = SystemColors.Control
        lblBTdn.ForeColor = SystemColors.Control
    End Sub


    '====================================================================

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' In test mode the poll only sends "AL". An empty reply or "OK" returns early, and any
        ' other reply also ends the tick with no change.
        If chkTest.Checked Then
            strRx = _serialIo.SioSendData("AL", 50)
            If String.IsNullOrEmpty(strRx) Then Return
            If strRx = "OK" Then Return
        Else
            ' An empty reply, such as a timeout, turns all status lights off.
            strRx = _serialIo.SioSendData("AL~BTHS", 50) 'BTヘッドセットステータス
            If String.IsNullOrEmpty(strRx) Then
                BTheadsetStatusReset()
            Else
                ' A six-digit uppercase hex reply means a headset is linked. The caption change is
                ' what the pairing loop in btnBTpairing_Click watches for. The model code is then
                ' read into strHSmodel.
                If Regex.IsMatch(strRx, "^[0-9A-F]{6}$") Then
                    btnBTpairing.Text = "配対(ペアリング)成功"
                    txtBTreply.Text = strRx
                    strHSmodel = _serialIo.SioSendData("AL~BTHSMODEL", 50)
                ElseIf strRx = "NO AUDIO STATE" Then
                    '電源を入れる前にボタンを押した時等の対処　WMAと同じ事
                    If btnBTpairing.Text = "配対(ペアリング)中" OrElse btnBTpairing.Text = "配対(ペアリング)成功" Then
                        ' Putting the caption back to idle also stops the pairing loop, which
                        ' exits when it sees that caption.
                        BTheadsetStatusReset()
                        btnBTpairing.Text = "配対(ペアリング)" '見た目が一瞬ちらつくが良しとする
                    End If
                    Return
                Else
                    BTheadsetStatusReset()
                    Return
                End If

                ' Bit 80 of the first status byte decides the light. When it is set, the light
                ' stays on only while Timer5 is running. When it is clear, the light turns on, and
                ' for model "57" Timer5 starts a 3-second hold.
                If (CLng("&H" & Mid(strRx, 1, 2)) And &H80) Then '傍受受信の時は持続時間タイマー中ONでもライト点灯しないようにする
                    If Timer5.Enabled Then
                        lblBTdansen.ForeColor = Color.Black
                    Else
                        lblBTdansen.ForeColor = SystemColors.Control
                    End If
                Else
                    lblBTdansen.ForeColor = Color.Black
                    If strHSmodel = "57" Then '傍受ステータスが関係するのはAH
                        Timer5.Interval = 3000 '3秒間ライト点灯
                        Timer5.Enabled = True
                    End If
                End If

                ' Bits 40 and 20 are read but cause no change, and bit 04 is never tested.
                If (CLng("&H" & Mid(strRx, 1, 2)) And &H40) Then
                    '音声入力ステータス
                End If

                If (CLng("&H" & Mid(strRx, 1, 2)) And &H20) Then
                    '音声出力ステータス
                End If

                ' The low four bits map to lights: 10 power key, 08 PTT, 02 up, 01 down. Example:
                ' reply "1A0003" has first byte 1A, which lights power, PTT and up and leaves down
                ' off.
                If (CLng("&H" & Mid(strRx, 1, 2)) And &H10) Then
                    lblBTpowerKey.ForeColor = Color.Black
                Else
                    lblBTpowerKey.ForeColor = SystemColors.Control
                End If

                If (CLng("&H" & Mid(strRx, 1, 2)) And &H8) Then
                    lblBTptt.ForeColor = Color.Black
                Else
                    lblBTptt.ForeColor = SystemColors.Control
                End If

                If (CLng("&H" & Mid(strRx, 1, 2)) And &H2) Then
                    lblBTup.ForeColor = Color.Black
                Else
                    lblBTup.ForeColor = SystemColors.Control
                End If

                If (CLng("&H" & Mid(strRx, 1, 2)) And &H1) Then
                    lblBTdn.ForeColor = Color.Black
                Else
                    lblBTdn.ForeColor = SystemColors.Control
                End If

                ' Battery level is the low two bits of the third byte, range 0–3. "1A0003" shows
                ' level 3.
                lblBTbatt.Text = "電池余量" & Val(CLng("&H" & Mid(strRx, 5, 2)) And &H3)
                lblBTbatt.ForeColor = Color.Black '常に表示
            End If
        End If
    End Sub




    ''' <summary>
    ''' Pressed while pairing or paired, this cancels: it stops the poll and resets the caption.
    ''' Otherwise it resets the headset's VOX and CB, turns Bluetooth on, clears old pairings,
    ''' enters pairing mode, and polls until a single link is reported.
    ''' </summary>
    Private Sub btnBTpairing_Click(sender As Object, e As EventArgs) Handles btnBTpairing.Click
        If btnBTpairing.Text = "配対(ペアリング)中" OrElse btnBTpairing.Text = "配対(ペアリング)成功" Then
            Timer2.Enabled = False
            BTheadsetStatusReset()
            btnBTpairing.Text = "配対(ペアリング)"
            Return
        End If
        'AL~BTDEBUGOFF ok endのように、OKに改行(CR+LF等)が2個付く。正常の時はOKのみ返る
        Timer2.Enabled = False
        EnableOrDisableButton(False)
        ' Only the pairing button stays enabled. Clicking it while the caption shows pairing in
        ' progress resets the caption to idle, and the loop below exits on that caption.
        btnBTpairing.Enabled = True
        btnBTvox.Text = "声控(VOX)"
        btnBTcb.Text = "自己声音確認(CB)"
        BTheadsetStatusReset()

        Wait(150) 'Timer2(Tick) ウェイトは 100～ 基本的に 100 単位
        ' Each step must answer exactly "OK", or the sequence jumps to the error label.
        strRx = _serialIo.SioSendData("AL~BTDEBUGOFF", 200) 'BTモジュールのデバッグモードOFF コマンド送信時にBTモジュールAT受付停止->応答無し  受話リセットのような事か
        If strRx = "OK" Then
        Else
            GoTo btnBTpairingERR
        End If

        strRx = _serialIo.SioSendData("AL~VOX0", 200)
        If strRx = "OK" Then
        Else
            GoTo btnBTpairingERR
        End If

        strRx = _serialIo.SioSendData("AL~CB0", 200)
        If strRx = "OK" Then
        Else
            GoTo btnBTpairingERR
        End If

        strRx = _serialIo.SioSendData("AL~BTON", 200)
        If strRx = "OK" Then
        Else
            GoTo btnBTpairingERR
        End If
        Wait(1000)

        ' The reply to clearing pairings is not checked, so the sequence continues either way.
        strRx = _serialIo.SioSendData("AL~BTCLR", 1000) 'ヘッドセットのBT配対情報を消去
        If strRx = "OK" Then '通常時応答
        Else

        End If

        ' This reply must be "OK" too, so headsets that stay silent at this step end on the error
        ' path.
        strRx = _serialIo.SioSendData("AL~BTPR", 200) '配対モードへ　DAH-8000　のみOKを返してくる
        If strRx = "OK" Then
        Else
            GoTo btnBTpairingERR
        End If

        BTheadsetStatusReset()
        btnBTpairing.Text = "配対(ペアリング)中"

        Do
            strRx = _serialIo.SioSendData("AL~BTSTT", 200) 'HFステータス取得
            ' Replies are 4 to 10 hex digits, and characters 3–4 give the link state. For example
            ' "000700" has "07", a single link. Non-matching replies loop again with no pause.
            If Regex.IsMatch(strRx, "^[0-9A-F]{4,10}$") Then '00とか000000とか000C0072とか返ってくることがあるのか
                If Mid(strRx, 3, 2) = "07" Then 'シングルリンク
                    btnBTpairing.Text = "配対(ペアリング)成功"
                    strHSmodel = _serialIo.SioSendData("AL~BTHSMODEL", 50)
                    ' Timer2 is off here, so this branch leaves pairing mode and then starts the
                    ' status poll. The success caption stays visible while Timer2 keeps it
                    ' updated.
                    If Timer2.Enabled = False Then
                        '配対完了後、成功表示を暫らく見せるためここで実行してしまう
                        strRx = _serialIo.SioSendData("AL~BTDEBUGOFF", 200) '配対モードからAT受付停止へ
                        If strRx = "OK" Then
                        Else
                            btnBTpairing.Text = "配対(ペアリング)"
                            GoTo btnBTpairingERR
                        End If
                        Timer2.Enabled = True
                    End If
                    Exit Do
                Else
                    Wait(500)
                End If
            End If
            If btnBTpairing.Text = "配対(ペアリング)" Then 'Timer2でBTHSステータスを取得しているため、その中で値が配対(ペアリング)に変更される
                Exit Do
            End If
        Loop

        '配対成功しても切断される可能性があるため、他のコマンドはTimer2_Tickに任せる
        EnableOrDisableButton(True)
        Return

' The error path re-enables the buttons but leaves Timer2 off, so status polling resumes only
' after a successful pairing.
btnBTpairingERR:
        MsgBox("ERR(btnBTpairing)")
        EnableOrDisableButton(True)
    End Sub


    '----------------------------------------------------------------------
    Private Sub btnBTcb_Click(sender As Object, e As EventArgs) Handles btnBTcb.Click
        ' Toggles the headset's CB setting: it reads the current value, sets CB5 when that value
        ' is "00", and CB0 for any other reply.
        EnableOrDisableButton(False)

        ' The earlier Timer2 state is saved so both the success and error paths can restore
        ' exactly that state.
        Dim wTimer2Enabled As Boolean
        wTimer2Enabled = Timer2.Enabled
        If Timer2.Enabled Then
            Timer2.Enabled = False
            Wait(150)
        End If

        strRx = _serialIo.SioSendData("AL~BTDEBUGOFF", 200)
        If strRx = "OK" Then
        Else
            GoTo btnBTcbERR
        End If

        strRx = _serialIo.SioSendData("AL~CB", 1000) '-l次的に消されない
        If strRx = "00" Then
            strRx = _serialIo.SioSendData("AL~CB5", 1000)
            If strRx = "OK" Then
                btnBTcb.Text = "自己声音確認(CB)有効"
            Else
                GoTo btnBTcbERR
            End If
        Else '02でもその他の値でも
            strRx = _serialIo.SioSendData("AL~CB0", 1000)
            If strRx = "OK" Then
                btnBTcb.Text = "自己声音確認(CB)無効"
            Else
                GoTo btnBTcbERR
            End If
        End If
        GoTo btnBTcbEND
' The error label falls through into the end label, so the Timer2 restore and button re-enable
' always run.
btnBTcbERR:
        MsgBox("ERR")
btnBTcbEND:
        Timer2.Enabled = wTimer2Enabled '勿論戻しておく
        EnableOrDisableButton(True)
    End Sub

    '---------------------------------------
    Private Sub btnBTvox_Click(sender As Object, e As EventArgs) Handles btnBTvox.Click
        ' Toggles VOX. When the query answers "00", it turns VOX on at the level picked in
        ' cmbBTvox and checks the result; any other reply turns VOX off.
        EnableOrDisableButton(False)

        Dim wTimer2Enabled As Boolean
        wTimer2Enabled = Timer2.Enabled
        If Timer2.Enabled Then
            Timer2.Enabled = False
            Wait(150)
        End If

        strRx = _serialIo.SioSendData("AL~BTDEBUGOFF", 200)
        If strRx = "OK" Then
        Else
            GoTo btnBTvoxERR
        End If

        strRx = _serialIo.SioSendData("AL~VOX", 1000) '-l次的に消されない
        If strRx = "00" Then
            Dim commandString As String
            Dim count As Integer = 0
            ' Each attempt enables VOX, sets the level and reads it back. If the read-back fails,
            ' VOX is turned off again and the attempt repeats after 500 ms.
            While True
                commandString = "AL~VOX01"
                strRx = _serialIo.SioSendData(commandString, 1000)
                If strRx = "OK" Then
                Else
                    GoTo btnBTvoxERR
                End If

                ' The combo index is zero-based and the command level one-based; the first entry
                ' sends "AL~VOXLV1".
                commandString = "AL~VOXLV" & (cmbBTvox.SelectedIndex + 1)
                strRx = _serialIo.SioSendData(commandString, 1000)
                If strRx = "OK" Then
                Else
                    GoTo btnBTvoxERR
                End If

                commandString = "AL~DSPTHRUvl"
                strRx = _serialIo.SioSendData(commandString, 1000)
                ' Only the exact reply "vl00001" counts as VOX active.
                If strRx = "vl00001" Then
                    btnBTvox.Text = "声控(VOX)有効"
                    Exit While
                Else
                    strRx = _serialIo.SioSendData("AL~VOX0", 1000)
                End If

                ' count is tested before it is incremented, so the sixth failed attempt (count 5)
                ' goes to the error path.
                If count >= 5 Then
                    GoTo btnBTvoxERR
                End If
                count += 1


                Wait(500)

            End While

        Else '02でもその他の値でも ※VOXの時にもNG状態になるようだ
            strRx = _serialIo.SioSendData("AL~VOX0", 1000)
            If strRx = "OK" Then
                btnBTvox.Text = "声控(VOX)無効"
            Else
                GoTo btnBTvoxERR
            End If
        End If
        GoTo btnBTvoxEND
btnBTvoxERR:
        MsgBox("ERR")
btnBTvoxEND:
        Timer2.Enabled = wTimer2Enabled '勿論戻しておく
        EnableOrDisableButton(True)
    End Sub

    '---------------------------------------
    Private Sub btnReadVoxThresh_Click(sender As Object, e As EventArgs) Handles btnReadVoxThresh.Click
        ' Reads the VOX threshold into txtVoxThresh. The reply must be one or two decimal digits,
        ' otherwise it goes to the error path.
        EnableOrDisableButton(False)

        Dim wTimer2Enabled As Boolean
        wTimer2Enabled = Timer2.Enabled
        If Timer2.Enabled Then
            Timer2.Enabled = False
            Wait(150)
        End If

        strRx = _serialIo.SioSendData("AL~BTDEBUGOFF", 200)
        If strRx = "OK" Then
        Else
            GoTo btnReadVoxThreshERR
        End If

        strRx = _serialIo.SioSendData("AL~DSPVOX", 200)
        If Regex.IsMatch(strRx, "^[0-9]{1,2}$") Then
            txtVoxThresh.Text = strRx
        Else
            GoTo btnReadVoxThreshERR
        End If
        GoTo btnReadVoxThreshEND
btnReadVoxThreshERR:
        MsgBox("ERR")
btnReadVoxThreshEND:
        Timer2.Enabled = wTimer2Enabled '勿論戻しておく
        EnableOrDisableButton(True)
    End Sub

    '---------------------------------------
    Private Sub btnWriteVoxThresh_Click(sender As Object, e As EventArgs) Handles btnWriteVoxThresh.Click
        ' Sends the text of txtVoxThresh as-is after "AL~DSPVOX", so a value shown by the read
        ' button can be written back unchanged.
        EnableOrDisableButton(False)

        Dim wTimer2Enabled As Boolean
        wTimer2Enabled = Timer2.Enabled
        If Timer2.Enabled Then
            Timer2.Enabled = False
            Wait(150)
        End If

        strRx = _serialIo.SioSendData("AL~BTDEBUGOFF", 200)
        If strRx = "OK" Then
        Else
            GoTo btnWriteVoxThreshERR
        End If

        strRx = _serialIo.SioSendData("AL~DSPVOX" & txtVoxThresh.Text, 200)
        If strRx = "OK" Then
        Else
            GoTo btnWriteVoxThreshERR
        End If
        GoTo btnWriteVoxThreshEND
btnWriteVoxThreshERR:
        MsgBox("ERR")
btnWriteVoxThreshEND:
        Timer2.Enabled = wTimer2Enabled '勿論戻しておく
        EnableOrDisableButton(True)
    End Sub

    ''' <summary>
    ''' Resets the headset over sio4 at 38400 baud, up to three tries 500 ms apart. It then sends
    ''' "AL~NOBT" on the main port at 115200, unless chkNoAG is checked.
    ''' </summary>
    Private Sub btnHSbtClear_Click(sender As Object, e As EventArgs) Handles btnHSbtClear.Click
        Dim ii As Integer
        Dim wTimer2Enabled As Boolean

        EnableOrDisableButton(False)

        wTimer2Enabled = Timer2.Enabled
        If Timer2.Enabled Then
            Timer2.Enabled = False
            Wait(150)
        End If

        ' The main port is closed before sio4 opens the same link at another rate.
        _serialIo.SioClose()

        'AGの配対(ペアリング)を解除ついでに38400になる。但しDAH-1000にはレジューム機能は無い模様
        sio4.BAUD_RATE = 38400

        For ii = 0 To 2
            strRx = sio4.SioSendData("AL~RST", 200)
            'OKは返ってくる
            If strRx = "OK" Then
                sio4.SioClose()

                ' 115200 applies only to the "AL~NOBT" step below. At BTclear10 the rate is
                ' overwritten with the cmbBaud selection.
                _serialIo.BAUD_RATE = 115200
                'AL~RESUME 変換アダプタースルーモード速度復帰　DAH-1000にはレジューム機能は無い模様

                If chkNoAG.Checked Then
                    MessageBox.Show("清除成功", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    GoTo BTclear10
                End If

                'AL~NOAG 直後再接続でrecive data error OKは返ってくる
                strRx = _serialIo.SioSendData("AL~NOBT", 200)
                If strRx = "OK" Then
                    MessageBox.Show("清除成功", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    GoTo BTclear10
                End If
                MessageBox.Show("AG停止失敗", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                GoTo BTclear10
            Else
                Wait(500)
            End If
        Next


        'エラー
        MessageBox.Show("失敗(清除藍牙配対)", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
' Every outcome, success or failure, closes both ports and restores the main port rate and Timer2.
BTclear10:
        _serialIo.SioClose()
        sio4.SioClose()

        _serialIo.BAUD_RATE = cmbBaud.SelectedItem

        Timer2.Enabled = wTimer2Enabled '勿論戻しておく
        EnableOrDisableButton(True)
    End Sub

    '----------------------------------------------------------------------
    Private Sub btnBtVoice_Click(sender As Object, e As EventArgs) Handles btnBtVoice.Click
        ' Sends a voice-prompt command built from the number in txtBtVoiceNumber, then adds one
        ' and selects the box so repeated presses step through the numbers.
        Dim bank As Double

        If chkVoice.Checked Then
            ' With chkVoice checked, 128 is added: 5 gives 133, sent as "AL~BTCR285". Unchecked,
            ' values under 16 are zero-padded, so 5 sends "AL~BTCR205" and 20 sends "AL~BTCR214".
            _serialIo.SioSendData("AL~BTCR2" & Hex(128 + Val(txtBtVoiceNumber.Text)), 200)
        Else
            If Val(txtBtVoiceNumber.Text) < 16 Then
                _serialIo.SioSendData("AL~BTCR20" & Hex(Val(txtBtVoiceNumber.Text)), 200)
            Else
                _serialIo.SioSendData("AL~BTCR2" & Hex(Val(txtBtVoiceNumber.Text)), 200)
            End If
        End If

        bank = Val(txtBtVoiceNumber.Text)
        bank = bank + 1
        txtBtVoiceNumber.Text = bank
        txtBtVoiceNumber.SelectAll()
        txtBtVoiceNumber.Focus()
    End Sub

    ''' <summary>
    ''' Enter in the number box does the same as btnBtVoice_Click; the two command builders must
    ''' stay identical.
    ''' </summary>
    Private Sub txtBtVoiceNumber_KeyDown(sender As Object, e As KeyEventArgs) Handles txtBtVoiceNumber.KeyDown
        Dim bank As Double

        If e.KeyCode = Keys.Enter Then
            If chkVoice.Checked Then
                _serialIo.SioSendData("AL~BTCR2" & Hex(128 + Val(txtBtVoiceNumber.Text)), 200)
            Else
                If Val(txtBtVoiceNumber.Text) < 16 Then
                    _serialIo.SioSendData("AL~BTCR20" & Hex(Val(txtBtVoiceNumber.Text)), 200)
                Else
                    _serialIo.SioSendData("AL~BTCR2" & Hex(Val(txtBtVoiceNumber.Text)), 200)
                End If
            End If

            bank = Val(txtBtVoiceNumber.Text)
            bank = bank + 1
            txtBtVoiceNumber.Text = bank
            txtBtVoiceNumber.SelectAll()
            txtBtVoiceNumber.Focus()
        End If
    End Sub

    Private Sub btnSerialSaveFile_Click(sender As Object, e As EventArgs)
        Dim strFILENAME As String

        strFILENAME = SelectSaveFile("txt(*.txt)|*.txt|All Files(*.*)|*.*")

        ' Canceling keeps the current path; a chosen path that does not end in "txt" clears it.
        If String.IsNullOrEmpty(strFILENAME) Then
        ElseIf Microsoft.VisualBasic.Right(strFILENAME, 3) = "txt" Then
            txtBTserialSaveFile.Text = strFILENAME
        Else
            txtBTserialSaveFile.Text = ""
        End If
        txtBTserial.Text = ""
        txtBTserial.Focus()
    End Sub

    ''' <summary>
    ''' Reads the headset's name, firmware version and address over sio4 and checks them. It writes
    ''' the serial number into the name for the listed models, then appends one CSV row, in
    ''' Shift_JIS, to the chosen file.
    ''' </summary>
    Private Sub btnBTserialSave_Click(sender As Object, e As EventArgs) Handles btnBTserialSave.Click
        Dim ii As Integer

        Dim sjisEnc As Encoding = Encoding.GetEncoding("shift_jis")

        Dim strFILENAME, strCSVLINE As String
        Dim wTimer2Enabled As Boolean

        EnableOrDisableButton(False)

        wTimer2Enabled = Timer2.Enabled

        Dim strHFname, strSerialNumber, strHFmac, strHFmacStr As String
        Dim strHFmacUnder10, strHFmacUnder9, strHFmacUnder8, strHFmacUnder7 As String
        strHFmacUnder10 = ""
        strHFmacUnder9 = ""
        strHFmacUnder8 = ""
        strHFmacUnder7 = ""

        Dim strSave As String
        strSave = "失敗(保存)"
        ' This check comes before Timer2 is touched, so the jump to saveEND only restores a state
        ' that was never changed.
        If txtBTserialSaveFile.Text = "" OrElse txtBTserial.Text = "" Then
            MessageBox.Show(strSave, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            GoTo saveEND
        End If

        If Timer2.Enabled Then
            Timer2.Enabled = False
            Wait(150)
        End If

        ' With chkEMS87 checked and chkNoAG clear, UART use is switched off here and switched back
        ' on at saveEND.
        If chkEMS87.Checked AndAlso chkNoAG.Checked = False Then
            SendCommand("AL~BTHFUART1") 'UART使用中だと書き込みできないため
            _serialIo.SioClose()
            Wait(200)
        End If

        _serialIo.SioClose()
        sio4.BAUD_RATE = 38400

        ' Each pass ends by jumping to saveEND or saveERR, so the body completes one pass.
        For ii = 0 To 2
            '1 HF name read
            strHFname = ReadHFname()
            ' An empty name gets one retry after 1 s.
            If strHFname = "" Then
                Wait(1000)
                strHFname = ReadHFname()
            End If
            ' A name is accepted only when it has one of the two prefixes tested here. The default
            ' name and an unreadable name each get their own message.
            If strHFname = "(default name)" Then
                strSave = "失敗(HF名前未書込)"
                GoTo saveERR
            ElseIf strHFname = "" Then
                strSave = "失敗(HF名前不可読出)"
                GoTo saveERR
            ElseIf Mid(strHFname, 1, 9) = "DRARALIN-" OrElse Mid(strHFname, 1, 3) = "AL-" Then
            Else
                strSave = "失敗(HF名前不正？)"
                GoTo saveERR
            End If

            ' For these five base names, the serial is written into the name after a hyphen:
            ' serial 123 makes base name N become N-123.
            If strHFname = "AL-EME80WMA" OrElse strHFname = "AL-EMS87W" OrElse strHFname = "AL-EMS87WNC" OrElse strHFname = "AL-EME83WNC" OrElse strHFname = "AL-EMS938W" Then
                WriteHFname(strHFname & "-" & txtBTserial.Text)
            End If

            'バージョン読出
            Dim strVersion As String
            ' "NG" gives an empty version, which later shows a warning. A reply starting with
            ' eight digits is cut to those eight. Anything else is kept whole.
            strVersion = sio4.SioSendData("AL~PSR2E", 200)
            If strVersion = "NG" Then
                strVersion = ""
            ElseIf Regex.IsMatch(strVersion, "^[0-9]{8}") Then
                strVersion = Mid(strVersion, 1, 8)
            Else
                strVersion = strVersion
            End If

            'アドレス取得
            strHFmacStr = sio4.SioSendData("AL~ADDR", 200)
            ' Up to five reads, 500 ms apart, until the address is 12 characters long. Each short
            ' reply is kept in the strHFmacUnder fields.
            If strHFmacStr.Length <> 12 Then
                strHFmacUnder10 = strHFmacStr
                Wait(500)
                strHFmacStr = sio4.SioSendData("AL~ADDR", 200)
            End If
            If strHFmacStr.Length <> 12 Then
                strHFmacUnder9 = strHFmacStr
                Wait(500)
                strHFmacStr = sio4.SioSendData("AL~ADDR", 200)
            End If
            If strHFmacStr.Length <> 12 Then
                strHFmacUnder8 = strHFmacStr
                Wait(500)
                strHFmacStr = sio4.SioSendData("AL~ADDR", 200)
            End If
            If strHFmacStr.Length <> 12 Then
                strHFmacUnder7 = strHFmacStr
                Wait(500)
                strHFmacStr = sio4.SioSendData("AL~ADDR", 200)
            End If

            ' The address must be the fixed six-digit prefix plus six hex digits, unless
            ' chkIgnore2442BC is checked.
            If Regex.IsMatch(strHFmacStr, "^2442BC[0-9A-Fa-f]{6}$") OrElse chkIgnore2442BC.Checked Then

            Else '2442BCからはじまる12桁の数字
                strSave = "失敗(番地確認)"
                GoTo saveERR
            End If

            strFILENAME = txtBTserialSaveFile.Text
            strSerialNumber = txtBTserial.Text

            '存在しない場合は書込前に先に頭をCSVファイルに書き込み
            Try
                ' For an existing file, CheckCsvFile must return 0 or the save stops. A new file
                ' gets the header line first.
                If System.IO.File.Exists(strFILENAME) Then
                    If CheckCsvFile(strFILENAME, strSerialNumber, strHFmacStr) = 0 Then
                    Else
                        GoTo saveEND
                    End If
                Else
                    System.IO.File.AppendAllText(strFILENAME, strBTfileHeading & vbCrLf, sjisEnc)
                End If

                '2 data add to CSV file
                strHFname = ReadHFname()
                ' The name is read again so the row records a name that was just rewritten. The
                ' serial is used as a regex pattern, so it acts as a substring test only when it
                ' has no regex metacharacters.
                If chkModelNameAndSerialNumber.Checked Then
                    If Regex.IsMatch(strHFname, strSerialNumber) Then
                    Else
                        strSave = "HF名にシリアル番号が含まれていません"
                        GoTo saveERR
                    End If
                End If

                ' Row order is name, version, serial, address, date. The escaped slashes keep "/"
                ' in the date whatever the culture's date separator is.
                strCSVLINE = strHFname & "," & strVersion & "," & strSerialNumber & "," & strHFmacStr & "," & DateTime.Now.ToString("yyyy\/MM\/dd")
                System.IO.File.AppendAllText(strFILENAME, strCSVLINE, sjisEnc)
                System.IO.File.AppendAllText(strFILENAME, vbCrLf, sjisEnc)
                If strVersion = "" Then
                    MessageBox.Show("保存成功(version不明) [" & strCSVLINE & "]", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Else
                    MessageBox.Show("保存成功 [" & strCSVLINE & "]", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Catch ex As Exception
                MessageBox.Show(Err.Description, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            GoTo saveEND
        Next ii
saveERR:
        'エラー
        MessageBox.Show(strSave, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
saveEND:
        ' Undoes the UART switch made before reading, under the same checkbox condition.
        If chkEMS87.Checked AndAlso chkNoAG.Checked = False Then
            SendCommand("AL~BTHFUART0")
            _serialIo.SioClose()
        End If

        sio4.SioClose()
        _serialIo.BAUD_RATE = cmbBaud.SelectedItem

        Timer2.Enabled = wTimer2Enabled '勿論戻しておく
        EnableOrDisableButton(True)
        ' Clears the serial box and focuses it, ready for the next unit.
        txtBTserial.Text = ""
        txtBTserial.Focus()
    End Sub

    ''' <summary>
    ''' Sends the port-reset command with a 500 ms timeout and reports OK or ERR, with the usual
    ''' Timer2 pause and restore.
    ''' </summary>
    Private Sub btnBTportReset_Click(sender As Object, e As EventArgs) Handles btnBTportReset.Click
        EnableOrDisableButton(False)

        Dim wTimer2Enabled As Boolean
        wTimer2Enabled = Timer2.Enabled
        If Timer2.Enabled Then
            Timer2.Enabled = False
            Wait(150)
        End If

        strRx = _serialIo.SioSendData("AL~BTPORTRESET", 500)
        If strRx = "OK" Then
            MsgBox("OK")
        Else
            GoTo btnBTportResetERR
        End If
        GoTo btnBTportResetEND
btnBTportResetERR:
        MsgBox("ERR")
btnBTportResetEND:
        Timer2.Enabled = wTimer2Enabled '勿論戻しておく
        EnableOrDisableButton(True)
    End Sub

End Class
