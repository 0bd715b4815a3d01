' Flashes DSP firmware over the serial link, and also holds a set of bench-test form handlers.
' btnDSPwrite_Click runs the flashing sequence. SendBootImage streams bootImage in 400-byte chunks
' and returns the 11-byte reply text. Text commands then reset the device, read the version and
' erase bank 1. SendDSPdata streams binDSP as addressed 256-byte frames, and a sum modulo 65536
' over a 256 KiB image is compared with the device's before "gp" is sent. btnALTHRU0_Click
' compares the device's version with the chosen file and sends AL~THRU0 before calling that
' sequence. The other handlers read and write product names and stored values, toggle X100
' checklists, and unlock hidden controls on a Shift+Ctrl double-click.
Option Explicit On
Imports System.Math
Imports System.IO.Ports
Imports System.IO
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Control fields wired with WithEvents, so the Handles clauses on the handlers below can bind
    ''' to their events.
    ''' </summary>
    Friend WithEvents pbar As System.Windows.Forms.ProgressBar
    Friend WithEvents pbar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents pbar3 As System.Windows.Forms.ProgressBar
    Friend WithEvents TabPageAdjTest As System.Windows.Forms.TabPage
    Friend WithEvents txtTestFreqWFM As System.Windows.Forms.TextBox
    Friend WithEvents txtTest1KHZ As System.Windows.Forms.TextBox
    Friend WithEvents txtTestAcprH As System.Windows.Forms.TextBox
    Friend WithEvents txtTestAcprL As System.Windows.Forms.TextBox
    Friend WithEvents txtTestAcprM As System.Windows.Forms.TextBox
    Friend WithEvents txtTestAgc As System.Windows.Forms.TextBox
    Friend WithEvents txtTestDev As System.Windows.Forms.TextBox
    Friend WithEvents txtTestDev2 As System.Windows.Forms.TextBox
    Friend WithEvents txtTestDevBT As System.Windows.Forms.TextBox
    Friend WithEvents txtTestFreq As System.Windows.Forms.TextBox
    Friend WithEvents txtTestFreq2 As System.Windows.Forms.TextBox
    Friend WithEvents txtTestFskError As System.Windows.Forms.TextBox
    Friend WithEvents txtTestFskErrorBT As System.Windows.Forms.TextBox
    Friend WithEvents txtTestHarmH As System.Windows.Forms.TextBox
    Friend WithEvents txtTestHarmL As System.Windows.Forms.TextBox
    Friend WithEvents txtTestHarmM As System.Windows.Forms.TextBox
    Friend WithEvents txtTestObw As System.Windows.Forms.TextBox
    Friend WithEvents txtTestPowH As System.Windows.Forms.TextBox
    Friend WithEvents txtTestPowL As System.Windows.Forms.TextBox
    Friend WithEvents txtTestPowM As System.Windows.Forms.TextBox
    Friend WithEvents txtTestRx As System.Windows.Forms.TextBox
    Friend WithEvents txtTestSmt As System.Windows.Forms.TextBox
    Friend WithEvents txtTestSmt2 As System.Windows.Forms.TextBox
    Friend WithEvents txtTestSql As System.Windows.Forms.TextBox
    Friend WithEvents txtTestStatus As System.Windows.Forms.TextBox
    Friend WithEvents txtTimeout As System.Windows.Forms.TextBox
    Friend WithEvents txtHFnameM62W As System.Windows.Forms.TextBox
    Friend WithEvents chkSkipDSPverCheck As System.Windows.Forms.CheckBox
    Friend WithEvents rdoRewrite87wnc As System.Windows.Forms.RadioButton
    Friend WithEvents rdoRetry1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoRetry2 As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Sent unchanged by SendBootImage in 400-byte pieces; its length sets how many pieces there
    ''' are.
    ''' </summary>
    Private bootImage As Byte()
    ''' <summary>
    ''' Firmware bytes that SendDSPdata frames by address and that btnDSPwrite_Click sums for the
    ''' checksum; both of them read binDSP.Length.
    ''' </summary>
    Private binDSP As Byte()
    ''' <summary>
    ''' Set to 1 by btnDSPwrite_Click before the boot image goes out; it is Public, so code outside
    ''' this file can read it.
    ''' </summary>
    Public intDoEchoCheck As Integer
    Dim intX100testItemNumber As Integer
    Dim X100testItems() As String
    ''' <summary>
    ''' Comma-separated column headings, each followed by a comma, including the last one, so the
    ''' line ends with a separator.
    ''' </summary>
    Dim strFactTestSaveItemHeading As String = "Temperature,Frequency,Tx_PowerH,Tx_PowerM,Tx_PowerL,Deviation,Squelch,SINAD,SINAD2,ChannelSpace,BER,AGC,Distortion1KHZ,OwBw,ACPHigh,ACPMid,ACPLow,SpuriousHigh,SpuriousMid,SpuriousLow,FskError,data00,data01,data10,data11,Freq2,BER26V,Deviation2,BERbt,Batt,Current,DeviationBT,FskErrorBT,P3BT,P1BT,M1BT,M3BT,"
    Dim strFactTestSaveItemHeadingX100 As String = "AdjFreqBand1,AdjFreqBand2,AdjFreqBand3,AdjFreqBand4,wfmSense,wfmSmeter,fmSenseBand1,fmSenseBand2,fmSenseBand3,fmSenseBand4,nfmSenseBand1,nfmSenseBand2,nfmSenseBand3,nfmSenseBand4,fmDist,fmSN,extAF,ctcss,dcs,amSenseBand1,amSenseBand2,amSenseBand3,amSenseBand4,berT98band1,berT98band2,berT98band3,berT98band4,berT98free,berQPSKband1,berQPSKband2,berQPSKband3,berQPSKband4,berQPSKfree,sqlMode0,sqlMode1,sqlMode2,sqlMode3,sqlMode4,sqlMode5,sqlMode6,sqlMode7,sqlMode8,sqlMode9,smtMode0,smtMode1,smtMode2,smtMode3,smtMode4,smtMode5,smtMode6,smtMode7,smtMode8,smtMode9,att,attOn,fcount,clockShift,clockShiftOn,"
    Dim StartTime As Date
    Dim chkX100test() As CheckBox
    Dim txtX100test() As TextBox
    ''' <summary>
    ''' Three rows of twelve check boxes (indices 0..2 by 0..11).
    ''' </summary>
    Dim chkSenseMeasure(2, 11) As CheckBox
    ''' <summary>
    ''' Each array is 2 by 4 by 2 check boxes; both names share the one As CheckBox clause.
    ''' </summary>
    Dim chkAdjX100sql(1, 3, 1), chkAdjX100smt(1, 3, 1) As CheckBox
    Dim chkAdjX100new(9, 3) As CheckBox
    Dim txtSenseMeasureStart(,), txtSenseMeasureStop(,), txtSenseMeasureStep(,) As TextBox
    Dim txtSound() As TextBox
    Dim rdoCmdBank() As RadioButton
    ''' <summary>
    ''' Starts at 1 before any handler runs.
    ''' </summary>
    Dim intDisableCmdBankChange As Integer = 1
    ''' <summary>
    ''' Full flash sequence: boot image, reset, version, erase, data, checksum, then run. Every
    ''' failure jumps to ERREXIT and every path ends at EXIT1, so the progress bar is hidden, the
    ''' port is closed and the controls are re-enabled whatever happens.
    ''' </summary>
    Private Sub btnDSPwrite_Click(sender As Object, e As EventArgs) Handles btnDSPwrite.Click
        'Press Enter Boot key
        Dim strRx As String
        Dim i As Integer
        Dim usum As Integer

        StartTime = System.DateTime.Now
        SetControl(False)                                   'Disable操作
        txtDSP.BackColor = Color.Orange                     'テキストBOXでの処理中の唯一な目印（黄色だと見にくいから）

        intDoEchoCheck = 1                                  '2020.03.30 ECHOチェックの有効化、指令書込段階に入った
        ' An empty return means the last chunk got no reply starting with the expected eight
        ' bytes, so nothing else is sent.
        txtDSP.Text = SendBootImage()
        If txtDSP.Text = "" Then GoTo ERREXIT

        ' Must be set before the first text command, because the device leaves boot mode expecting
        ' CR+LF-terminated commands.
        _serialIo.CRLF = True                                               'Enableと同時にBootモードから i10/gpモード CR+LFがtrueでないといけない

        Wait(100)                                                           '少なくとも2us以上
        strRx = _serialIo.SioSendData("fi", 200)                            'リセット
        txtDSP.Text = strRx
        Wait(100)                                                           '少なくとも2us以上
        txtDSP.Text = _serialIo.SioSendData("vr", 200)                      'バージョンチェック

        Wait(100)                                                           '少なくとも2us以上
        strRx = _serialIo.SioSendData("fe1", 200)                           'セクタ消去(バンク1)

        txtDSP.Text = strRx
        ' Only "fb" aborts here; "ok" or any other reply falls through to the erase wait below.
        Select Case strRx
            Case "ok"
            Case "fb"
                GoTo ERREXIT
        End Select

        txtDSP.Text = "フラッシュ消去中"
        Wait(100)                                                           '少なくとも2us以上
        ' Empty command with a 15 s timeout: nothing new is sent, and this just waits for the
        ' erase to report "fc".
        strRx = _serialIo.SioSendData("", 15000)
        txtDSP.Text = strRx
        Select Case strRx
            Case "fc"                                                       'Exec完了
            Case Else
                GoTo ERREXIT
        End Select

        If chkDSPeraseOnly.Checked Then
            txtDSP.Text = "消去のみ完了"
            txtDSP.BackColor = Color.Lime
            GoTo EXIT1
        End If

        ' SendDSPdata returns False on the first frame not answered with "fc"; the port is then
        ' closed at EXIT1.
        If Not SendDSPdata() Then
            GoTo ERREXIT
        End If

        Wait(100)                                                           '少なくとも2us以上

        strRx = _serialIo.SioSendData("sc", 200)                            'チェックサム
        txtDSP.Text = strRx
        Select Case strRx
            Case "ok"
            Case Else
                GoTo ERREXIT
        End Select

        txtDSP.Text = "DSPからのチェックサム待ち"
        Wait(100)                                                           '少なくとも2us以上
        strRx = _serialIo.SioSendData("", 15000)
        txtDSP.Text = strRx

        ' The reply must be "sc" followed by the device's checksum in decimal, which is parsed
        ' below with Val.
        If Mid(strRx, 1, 2) <> "sc" Then
            GoTo ERREXIT
        End If

        ' Sums the image as if padded with 0xFF to 256 KiB (262144 bytes). Example: bytes 01 02
        ' give 3 + 255*262142 = 66846213, and 66846213 mod 65536 = 65029. The largest total,
        ' 262144*255, still fits in an Integer.
        usum = 0
        For i = 0 To binDSP.Length - 1
            usum = usum + binDSP(i)
        Next
        For i = (binDSP.Length) To 256 * 1024 - 1
            usum = usum + 255
        Next
        ' Shows the raw sum before it is reduced modulo 65536.
        txtDSP.Text = usum

        usum = usum Mod 65536

        If Val(Mid(strRx, 3)) <> usum Then
            GoTo ERREXIT
        End If

        ' Timeout 0: the run command is sent and the reply is not checked.
        strRx = _serialIo.SioSendData("gp", 0)
        txtDSP.Text = "DSP書込完了"
        txtDSP.BackColor = Color.Lime
        GoTo EXIT1

ERREXIT:
        MsgBox("ERR")

EXIT1:
        pbar.Visible = False
        _serialIo.SioClose()
        SetControl(True)                                    'Enable操作

    End Sub
    ''' <summary>
    ''' Returns the 11 reply bytes as ASCII text when the final chunk is answered with
    ''' s,r,F,l,s,U,r,t in its first eight bytes; in every other case it returns "". An empty
    ''' bootImage skips the loop and also returns "".
    ''' </summary>
    Private Function SendBootImage() As String
        Dim binBuf As Byte()
        Dim binBuf2 As Byte()
        Dim i As Integer
        Dim imgLen As Integer
        Dim Offset As Integer
        ReDim binBuf(399)       'シリアル送出用の配列
        ' Eleven bytes (0..10) receive the reply to the final chunk.
        ReDim binBuf2(10)         '2020.01.28

        SendBootImage = ""

        imgLen = bootImage.Length
        Offset = 0
        ' Loops while bytes remain. A remainder of exactly 400 takes the Else branch, so the last
        ' chunk is 1 to 400 bytes long.
        Do While imgLen
            Wait(40)
            If imgLen > 400 Then
                For i = 0 To 399
                    binBuf(i) = bootImage(i + Offset)
                Next
                txtDSP.Text = "ブートイメージ送出中(" & Offset + 400 & "byte / " & bootImage.Length & "byte)"
                ' Intermediate chunks ask for 0 reply bytes, and their return value is ignored.
                _serialIo.SioSendBinData(binBuf, binBuf2, 400, 0, 1000)    'IMAGE送出
                imgLen = imgLen - 400
                Offset = Offset + 400
            Else
                For i = 0 To imgLen - 1
                    binBuf(i) = bootImage(i + Offset)
                Next
                txtDSP.Text = "ブートイメージ送出中(" & Offset + imgLen & "byte / " & bootImage.Length & "byte)"
                ' Only the final chunk waits, up to 3 s, for an 11-byte reply.
                If _serialIo.SioSendBinData(binBuf, binBuf2, imgLen, 11, 3000) Then      '最後のIMG->仮のコマンドsr
                    'PSキー用の応答待ちがあったため、sr含めた11byteを受取バッファにすることにした
                    If binBuf2(0) = Asc("s") AndAlso binBuf2(1) = Asc("r") AndAlso _
                     binBuf2(2) = Asc("F") AndAlso binBuf2(3) = Asc("l") AndAlso _
                     binBuf2(4) = Asc("s") AndAlso binBuf2(5) = Asc("U") AndAlso _
                     binBuf2(6) = Asc("r") AndAlso binBuf2(7) = Asc("t") Then
                        SendBootImage = System.Text.Encoding.ASCII.GetString(binBuf2)
                    End If
                End If
                ' Zeroing imgLen ends the loop after the final chunk, whether or not the reply
                ' matched.
                imgLen = 0
            End If
        Loop

        'リセットは必要
        _serialIo.SioClose()
    End Function
    ''' <summary>
    ''' Each frame is 266 bytes: "fw", six ASCII hex address digits, 256 data bytes, then CR LF. The
    ''' device must answer each frame with "fc" before the next one is built. Returns False on the
    ''' first other reply, and True after the last frame is accepted.
    ''' </summary>
    Private Function SendDSPdata() As Boolean                                       '2020.11.02
        Dim binBuf As Byte()
        Dim binBuf2 As Byte()
        Dim ln As Integer
        Dim adrSend As Long
        Dim adrStr As String
        Dim i As Integer

        ReDim binBuf(265)       'シリアル送出用の配列
        ReDim binBuf2(3)          '応答 4byte分

        pbar.Value = 0
        pbar.Visible = True
        ' The bar's range is the firmware length in bytes, matching the adrSend values written to
        ' it below.
        pbar.Maximum = binDSP.Length

        ' The header bytes and the CR LF tail are fixed; each frame only rewrites bytes 2..263.
        binBuf(0) = &H66        ' "fw"
        binBuf(1) = &H77
        binBuf(264) = &HD       '\r
        binBuf(265) = &HA       '\n

        ln = binDSP.Length
        adrSend = 0

        Do While ln                                                             '(≒DSPの容量以上は2度と送らない)

            ' Zero-pads the uppercase hex address to six characters. Example: adrSend 6656 gives
            ' Hex "1A00", which becomes "001A00".
            adrStr = Hex(adrSend)
            Do While Len(adrStr) < 6
                adrStr = "0" & adrStr
            Loop
            binBuf(2) = Asc(Mid(adrStr, 1, 1))
            binBuf(3) = Asc(Mid(adrStr, 2, 1))
            binBuf(4) = Asc(Mid(adrStr, 3, 1))
            binBuf(5) = Asc(Mid(adrStr, 4, 1))
            binBuf(6) = Asc(Mid(adrStr, 5, 1))
            binBuf(7) = Asc(Mid(adrStr, 6, 1))

            If ln > 256 Then
                For i = 0 To 255
                    binBuf(8 + i) = binDSP(adrSend + i)
                Next
                ln = ln - 256
                adrSend = adrSend + 256
            Else
                For i = 0 To ln - 1
                    binBuf(8 + i) = binDSP(adrSend + i)
                Next
                ' A short last block is filled with 0xFF up to 256 bytes, matching the padding
                ' value the checksum assumes.
                For i = ln To 255
                    binBuf(8 + i) = &HFF
                Next
                adrSend = adrSend + ln
                ln = 0
            End If
            ' Expects a 4-byte reply within 5 s; the first two bytes are compared below.
            _serialIo.SioSendBinData(binBuf, binBuf2, 266, 4, 5000)

            If binBuf2(0) = &H66 AndAlso binBuf2(1) = &H63 Then                 'fc
                'Result OK
                txtDSP.Text = "データ書き込み中(" & adrSend & "byte / " & (binDSP.Length) & "byte)"
                ' Leaves the bar one below the bytes sent so far; adrSend is at least 1 after any
                ' frame, so the value stays within range.
                pbar.Value = adrSend
                pbar.Value = pbar.Value - 1
            Else
                If binBuf2(0) = &H66 AndAlso binBuf2(1) = &H62 Then                 'fb
                    txtDSP.Text = "ERR: fb @ " & adrSend

                Else
                    ' Joins the first two reply bytes as decimal numbers, not as characters.
                    txtDSP.Text = "ERR: " & binBuf2(0) & binBuf2(1) & " @ " & adrSend

                End If
                Return False
            End If
        Loop
        ' Reached only when every frame was accepted; the False paths leave closing the port to
        ' the caller's EXIT1.
        _serialIo.SioClose()
        Return True
    End Function
    ''' <summary>
    ''' The version check can be skipped with chkSkipDSPverCheck. If the version matches, or the
    ''' user declines a type mismatch, nothing is written. After AL~THRU0 returns "OK" it waits 1 s
    ''' and then runs the whole btnDSPwrite_Click sequence.
    ''' </summary>
    Private Sub btnALTHRU0_Click(sender As Object, e As EventArgs) Handles btnALTHRU0.Click
        SetControl(False)
        If Not chkSkipDSPverCheck.Checked Then
            'DSPバージョンチェック
            strRx = _serialIo.SioSendData("AL~DSPTHRUvr", 200)
            If strRx = "" Then
                GoTo ERREXIT
            End If
            If Mid(strRx, 1, 2) <> "vr" Then
                GoTo ERREXIT
            End If
            ' The selected DSP file name without its extension is the text that the device's
            ' version pieces are matched against.
            Dim b As Object = IO.Path.GetFileNameWithoutExtension(CStr(cmbDSP.SelectedItem))
            ' Characters 3 to 11 of the reply are used as a regex pattern. A match anywhere in the
            ' file name means the same version, so the write is skipped.
            If Regex.IsMatch(b, Mid(strRx, 3, 9)) Then
                MessageBox.Show("同一バージョンのため書換不要", "DSP", MessageBoxButtons.OK, MessageBoxIcon.Information)
                GoTo EXIT1
            End If
            ' A match on only the first six version characters is treated as the same type;
            ' otherwise the user must confirm, and No is the default button.
            If Regex.IsMatch(b, Mid(strRx, 3, 6)) Then
            Else
                Dim r As DialogResult = MessageBox.Show("DSPの種類が異なるみたいやけど書き込む？", "DSP", _
                    MessageBoxButtons.YesNo, MessageBoxIcon.Warning, _
                    MessageBoxDefaultButton.Button2)
                'どのボタンが押されたか調べる
                If r = DialogResult.No Then
                    GoTo EXIT1
                End If
            End If
        End If
        If _serialIo.SioSendData("AL~THRU0", 2000) = "OK" Then
            Wait(1000)                                                            '少なくとも2us以上
            'THRU0成功なら直接DSP書込指令
            btnDSPwrite_Click(sender, e)
        Else
ERREXIT:
            MsgBox("ERR")
        End If

EXIT1:
        _serialIo.SioClose()
        SetControl(True)
    End Sub
    Private Sub txtMOTforCompare_TextChanged(sender As Object, e As EventArgs) Handles txtMOTforCompare.TextChanged

    End Sub
    Private Sub btnSaveTimestamp_Click(sender As Object, e As EventArgs) Handles btnSaveTimestamp.Click
        SaveDataToFileTxRxTest("")

    End Sub

    ''' <summary>
    ''' Sends txtWFMleaveSteps key commands in one direction and then the same number in the other,
    ''' so the setting ends where it started. chkWFMccw swaps which command goes first. A blank or
    ''' zero count sends nothing.
    ''' </summary>
    Private Sub btnLeaveComeBackTest_Click(sender As Object, e As EventArgs) Handles btnLeaveComeBackTest.Click
        Dim leaveSteps, leaveWait, comeBackWait As Integer
        leaveSteps = Val(txtWFMleaveSteps.Text)
        While leaveSteps
            '席を立つ
            If chkWFMccw.Checked Then
                _serialIo.SioSendData("AL~KEYSREL", 200)
            Else
                _serialIo.SioSendData("AL~KEYSRER", 200)
            End If
            leaveWait = Val(txtWFMleaveWait.Text)
            ' Waits are in milliseconds and are read again on each step; Thread.Sleep blocks the
            ' form thread while it waits.
            If leaveWait Then
                System.Threading.Thread.Sleep(leaveWait)
            End If
            leaveSteps = leaveSteps - 1
        End While

        leaveSteps = Val(txtWFMleaveSteps.Text)
        While leaveSteps
            If chkWFMccw.Checked Then
                _serialIo.SioSendData("AL~KEYSRER", 200)                      '席に戻る
            Else
                _serialIo.SioSendData("AL~KEYSREL", 200)                      '席に戻る
            End If
            comeBackWait = Val(txtWFMcomeBackWait.Text)
            If comeBackWait Then
                System.Threading.Thread.Sleep(comeBackWait)
            End If
            leaveSteps = leaveSteps - 1                              '戻り試行回数
        End While

    End Sub

    Private Sub btnClearHFname_Click(sender As Object, e As EventArgs) Handles btnClearHFname.Click
        txtHFname.Text = ""
    End Sub
    ''' <summary>
    ''' The BT serial text is used as a regex pattern, so it counts as included if it matches
    ''' anywhere inside the HF name.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        'BT Serialに一致するHFname
        Dim bt As String
        Dim hf As String
        bt = txtBTserial.Text
        hf = txtHFname.Text
        If Regex.IsMatch(hf, bt) Then
            MessageBox.Show("Include", Me.Text, MessageBoxButtons.OK, _
    MessageBoxIcon.Information)
        Else
            MessageBox.Show("Not include", Me.Text, MessageBoxButtons.OK, _
MessageBoxIcon.Error)

        End If
    End Sub
    ''' <summary>
    ''' Sets items 4 onward to the opposite of item 4's current state, so repeated clicks flip the
    ''' whole list. Items 0 to 3 are never changed.
    ''' </summary>
    Private Sub btnCheckX100test_Click(sender As Object, e As EventArgs) Handles btnCheckX100test.Click
        Dim bFlag, i As Integer
        bFlag = chkX100test(4).Checked
        If bFlag Then
            bFlag = False
        Else
            bFlag = True
        End If
        For i = 4 To intX100testItemNumber - 1
            chkX100test(i).Checked = bFlag
        Next

    End Sub

    Private Sub btnCheckX100testNGitem_Click(sender As Object, e As EventArgs) Handles btnCheckX100testNGitem.Click
        Dim i As Integer
        For i = 4 To intX100testItemNumber - 1
            ' Selects exactly those items whose result text contains the literal "[NG]", and
            ' clears the rest.
            If Regex.IsMatch(txtX100test(i).Text, "\[NG\]") Then
                chkX100test(i).Checked = True
            Else
                chkX100test(i).Checked = False
            End If
        Next
    End Sub

    Private Sub btnClearX100test_Click(sender As Object, e As EventArgs) Handles btnClearX100test.Click
        Dim i As Integer
        For i = 4 To intX100testItemNumber - 1
            WriteText(txtX100test(i), 0, "", "")
        Next
        WriteText(txtProgress, 0, "", "")
    End Sub

    ''' <summary>
    ''' Builds "AL~LCDB1WEE" plus two lowercase hex fields: the vertical value plus 1 and the
    ''' horizontal value plus 4. Example: 3 and 20 give "AL~LCDB1WEE0418". PadLeft only adds zeros,
    ''' so a value above 255 makes its field longer than two digits.
    ''' </summary>
    Private Sub btnALLCDB1W_Click(sender As Object, e As EventArgs) Handles btnALLCDB1W.Click
        Dim strCmd As String
        Dim strHex As String
        Dim lHex As Long

        lHex = Val(txtVPbackPorchDriver.Text) + 1

        strHex = Convert.ToString(lHex, 16)            '16進数
        strHex = strHex.PadLeft(2, "0"c)                                '2桁に満たなければ0パディング
        strCmd = "AL~LCDB1WEE" + strHex

        lHex = Val(txtHPbackPorchDriver.Text) + 4

        strHex = Convert.ToString(lHex, 16)            '16進数
        strHex = strHex.PadLeft(2, "0"c)                                '2桁に満たなければ0パディング
        strCmd = strCmd + strHex

        strRx = _serialIo.SioSendData(strCmd, 200)

        ' Only "OK" skips the error box; an empty or any other reply shows "ERR".
        If strRx <> "OK" Then
        Else
            GoTo EXIT1
        End If

ERREXIT:
        MsgBox("ERR")

EXIT1:
        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Moves the single txtProgress box onto tab 9 or tab 2, whichever is shown, at a position set
    ''' for that page; other tabs leave it where it is.
    ''' </summary>
    Private Sub TabControl1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles TabControl1.SelectedIndexChanged
        If TabControl1.SelectedIndex = 9 Then                                    'X100adjust
            TabPageAdjTest.Controls.Remove(txtProgress)
            TabPageX100adjust.Controls.Add(txtProgress)
            txtProgress.Left = 15
            txtProgress.Top = 11
        ElseIf TabControl1.SelectedIndex = 2 Then
            TabPageX100adjust.Controls.Remove(txtProgress)
            TabPageAdjTest.Controls.Add(txtProgress)
            txtProgress.Left = 17
            txtProgress.Top = 15
        End If
    End Sub

    Private Sub btnFromRadioToMe_Click(sender As Object, e As EventArgs) Handles btnFromRadioToMe.Click
        ReadFromX100AndPutOnMe()
    End Sub

    Private Sub chkX100att_CheckedChanged(sender As Object, e As EventArgs) Handles chkX100att.CheckedChanged
        chkX100attOn.Checked = chkX100att.Checked
    End Sub

    Private Sub chkX100clockShift_CheckedChanged(sender As Object, e As EventArgs) Handles chkX100clockShift.CheckedChanged
        chkX100clockShiftOn.Checked = chkX100clockShift.Checked
    End Sub

    Private Sub lblDetailedSINAD_Click(sender As Object, e As EventArgs) Handles lblDetailedSINAD.DoubleClick
        ' The equality needs exactly Shift and Ctrl, so holding Alt as well does not unlock.
        If ModifierKeys = (Keys.Shift Or Keys.Control) Then
            chkDetailedSINAD.Enabled = True
        End If
    End Sub

    Private Sub btnReadHFnameDSP48_Click(sender As Object, e As EventArgs) Handles btnReadHFnameDSP48.Click
        txtHFname.Text = ""
        txtDSP48.Text = ""
        txtHFname.Text = ReadHFname()
        If txtHFname.Text = "" Then
            MessageBox.Show("失敗(0)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        ' A name failing the pattern only shows "失敗(1)"; the DSP48 read below still runs.
        If Regex.IsMatch(txtHFname.Text, "^AL-(EME80WMA|EME83WNC|EMS87W)-M\d{6}$") Then
        Else
            MessageBox.Show("失敗(1)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
        ' The raw reply to AL~PSR62 is kept in txtDSP48, and btnWriteHFnameDSP48_Click later
        ' writes it back unchanged.
        txtDSP48.Text = sio4.SioSendData("AL~PSR62", 500)
        If txtDSP48.Text = "" Then
            MessageBox.Show("失敗(2)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        MessageBox.Show("読出成功", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Switches the highlight to Write, so the read must be followed by a write (or a reset)
        ' before reading again.
        btnReadHFnameDSP48.Enabled = False                                                                'AL~PSR62
        btnReadHFnameDSP48.BackColor = Color.Transparent
        btnWriteHFnameDSP48.Enabled = True                                                                'AL~PSR62
        btnWriteHFnameDSP48.BackColor = Color.Yellow
    End Sub

    Private Sub btnWriteHFnameDSP48_Click(sender As Object, e As EventArgs) Handles btnWriteHFnameDSP48.Click
        ' Accepts EMS87WNC in addition to the three models the read check allows. A -M0 name is
        ' written with WriteHFname (first 31 characters), while a -M1 name skips that write and
        ' goes straight to the DSP48 restore.
        If Regex.IsMatch(txtHFname.Text, "^AL-(EME80WMA|EME83WNC|EMS87W|EMS87WNC)-M\d{6}$") Then
            If Regex.IsMatch(txtHFname.Text, "^AL-(EME80WMA|EME83WNC|EMS87W|EMS87WNC)-M0\d{5}$") Then 'HFname元 PCB出荷時点
                'DSP48を含めてHFnameを書き込む
                If WriteHFname(Mid(txtHFname.Text, 1, 31)) <> 0 Then             'まず、Write Product Name実行
                    MessageBox.Show("失敗(0)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            Else    '-M1
                If Regex.IsMatch(txtHFname.Text, "^AL-(EME80WMA|EME83WNC|EMS87W|EMS87WNC)-M1\d{5}$") Then
                Else
                    'フォーマットが違う
                    MessageBox.Show("名前のフォーマットが違う(0)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
        Else
            MessageBox.Show("名前のフォーマットが違う(1)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        strRx = sio4.SioSendData("AL~PSW62," + txtDSP48.Text, 500)
        If String.IsNullOrEmpty(strRx) Then
            MessageBox.Show("失敗(PSW62:NULL)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        Else
        End If
        If strRx = "OK" Then
        Else
            MessageBox.Show("失敗(PSW62:NOT OK)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim i As Integer
        ' Each selected model sends two stored strings. Each string gets up to three attempts 500
        ' ms apart, and i reaches 3 only when all three got no "OK". If neither radio button is
        ' checked, only the DSP48 restore is done.
        If rdoRewrite83.Checked Then                                                                                    'ラジオボタンの「EME-83W」がオンならば
            i = 0
            While i < 3
                strRx = sio4.SioSendData(strEME83W9dB_PSkeyDSP44, 200)
                If String.IsNullOrEmpty(strRx) Then
                Else
                    If strRx = "OK" Then
                        Exit While
                    Else
                    End If
                End If
                i += 1
                Wait(500)
            End While
            If i = 3 Then
                MessageBox.Show("失敗(PSW5E)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            i = 0
            While i < 3
                strRx = sio4.SioSendData(strEME83W9dB_PSkeyDSP45, 200)
                If String.IsNullOrEmpty(strRx) Then
                Else
                    If strRx = "OK" Then
                        Exit While
                    Else
                    End If
                End If
                i += 1
                Wait(500)
            End While
            If i = 3 Then
                MessageBox.Show("失敗(PSW5F)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        ElseIf rdoRewrite87wnc.Checked Then                                                                   'ラジオボタンの「EMS-87WNC」がオンならば
            i = 0
            While i < 3
                strRx = sio4.SioSendData(strEMS87WNC9dB_PSkeyDSP44, 200)
                If String.IsNullOrEmpty(strRx) Then
                Else
                    If strRx = "OK" Then
                        Exit While
                    Else
                    End If
                End If
                i += 1
                Wait(500)
            End While
            If i = 3 Then
                MessageBox.Show("失敗(PSW5E)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
            i = 0
            While i < 3
                strRx = sio4.SioSendData(strEMS87WNC9dB_PSkeyDSP45, 200)
                If String.IsNullOrEmpty(strRx) Then
                Else
                    If strRx = "OK" Then
                        Exit While
                    Else
                    End If
                End If
                i += 1
                Wait(500)
            End While
            If i = 3 Then
                MessageBox.Show("失敗(PSW5F)", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        End If
        MessageBox.Show("書込成功", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        btnReadHFnameDSP48.Enabled = True                                                                'AL~PSR62
        btnReadHFnameDSP48.BackColor = Color.Yellow
        btnWriteHFnameDSP48.Enabled = False                                                                'AL~PSR62
        btnWriteHFnameDSP48.BackColor = Color.Transparent
        ' After a successful write, txtDSP48 is disabled again and Read becomes the highlighted
        ' next step.
        txtDSP48.Enabled = False
    End Sub

    Private Sub btnResetHFnameDSP48_Click(sender As Object, e As EventArgs) Handles btnResetHFnameDSP48.Click
        btnReadHFnameDSP48.Enabled = True                                                                'AL~PSR62
        btnReadHFnameDSP48.BackColor = Color.Yellow
        btnWriteHFnameDSP48.Enabled = False                                                                'AL~PSR62
        btnWriteHFnameDSP48.BackColor = Color.Transparent
        txtDSP48.Enabled = False

    End Sub

    Private Sub btnRegExTest_Click(sender As Object, e As EventArgs) Handles btnRegExTest.Click
        ' An empty box is filled with a sample name so the patterns can be tried. A -M0 name is
        ' rewritten to -M1 in the box.
        If txtHFname.Text = "" Then txtHFname.Text = "AL-EME80WMA-M000401"
        If Regex.IsMatch(txtHFname.Text, "^AL-(EME80WMA|EME83WNC|EMS87W)-M\d{6}$") Then
            If Regex.IsMatch(txtHFname.Text, "^AL-(EME80WMA|EME83WNC|EMS87W)-M0\d{5}$") Then
                txtHFname.Text = Regex.Replace(txtHFname.Text, "-M0", "-M1")
                MsgBox("OK1")
            Else
                MsgBox("OK2")

            End If
        Else
            MsgBox("NG")
        End If

    End Sub
    ''' <summary>
    ''' Shift+Ctrl double-click enables the flash button and the erase-only option.
    ''' </summary>
    Private Sub lblDSPeraseOnly_Click(sender As Object, e As EventArgs) Handles lblDSPeraseOnly.DoubleClick
        If ModifierKeys = (Keys.Shift Or Keys.Control) Then
            btnDSPwrite.Enabled = True
            chkDSPeraseOnly.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Needs no modifier keys: it lets txtDSP48 be typed into and goes straight to the write step,
    ''' without a read.
    ''' </summary>
    Private Sub lblDSP48_Click(sender As Object, e As EventArgs) Handles lblDSP48.DoubleClick
        txtDSP48.Enabled = True
        btnReadHFnameDSP48.Enabled = False                                                                'AL~PSR62
        btnReadHFnameDSP48.BackColor = Color.Transparent
        btnWriteHFnameDSP48.Enabled = True                                                                'AL~PSR62
        btnWriteHFnameDSP48.BackColor = Color.Yellow
    End Sub

    Private Sub lblTestFreqWFM_Click(sender As Object, e As EventArgs) Handles lblTestFreqWFM.DoubleClick
        If ModifierKeys = (Keys.Shift Or Keys.Control) Then
            txtTestFreqWFM.Enabled = True
        End If
    End Sub

    Private Sub btnWriteHFnameM62W_Click(sender As Object, e As EventArgs) Handles btnWriteHFnameM62W.Click
        'M62も流用
        If WriteHFnameM62W(Mid(txtHFnameM62W.Text, 1, 31)) <> 0 Then             'まず、Write Product Name実行
            MsgBox("ERR")
        Else
            MsgBox("OK")
        End If

        _serialIo.SioClose()
    End Sub
    ''' <summary>
    ''' Returns 0 only when the device replies "OK", and 1 for a non-printable character or any
    ''' other reply. Each character must be in ASCII 32..126, which always gives two uppercase hex
    ''' digits. Example: "ABC" becomes "414243", which is padded to "41424300".
    ''' </summary>
    Private Function WriteHFnameM62W(ByVal strName As String) As Integer
        Dim baBuf As String

        baBuf = ""
        Do While strName <> ""
            If Asc(Mid(strName, 1, 1)) >= 32 AndAlso Asc(Mid(strName, 1, 1)) < 127 Then
                baBuf = baBuf + Hex(Asc(Mid(strName, 1, 1)))
            Else

                Return 1
            End If
            strName = Mid(strName, 2)
        Loop

        ' Appends "0" until the hex length is a multiple of 4; an empty name leaves the payload
        ' empty and it is still sent.
        Do While baBuf.Length Mod 4                               '4の倍数に0パディング
            baBuf = baBuf + "0"
        Loop

        strRx = _serialIo.SioSendData("AL~FRAL~BTAL~PSW2D," + baBuf, 1000)
        If String.IsNullOrEmpty(strRx) Then
            Return 1
        Else
        End If
        If strRx = "OK" Then
        Else
            Return 1
        End If

        Return 0

    End Function

    Private Sub btnReadHFnameM62W_Click(sender As Object, e As EventArgs) Handles btnReadHFnameM62W.Click
        txtHFnameM62W.Text = ReadHFnameM62W()
        If txtHFnameM62W.Text = "" Then
            MessageBox.Show("失敗", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub
    ''' <summary>
    ''' Returns "(default name)" when the reply is "NG". Otherwise it decodes up to 64 hex
    ''' characters (32 bytes) two at a time and keeps only ASCII 32..126. Example: "414200FF" gives
    ''' "AB". An empty reply gives "", which the caller reports as a failure.
    ''' </summary>
    Private Function ReadHFnameM62W() As String
        Dim strHex As String
        ReadHFnameM62W = ""

        strRx = _serialIo.SioSendData("AL~FRAL~BTAL~PSR2D", 1000)
        If String.IsNullOrEmpty(strRx) Then
        Else
        End If

        If strRx = "NG" Then                'デフォルト状態  255
            ReadHFnameM62W = "(default name)"

        Else
            strRx = Mid(strRx, 1, 64)
            Do While strRx <> ""
                strHex = Mid(strRx, 1, 2)
                ' Val with the "&H" prefix parses the pair as hexadecimal, so "FF" becomes 255 and
                ' is dropped.
                If Val("&H" + strHex) >= 32 AndAlso Val("&H" + strHex) < 127 Then

                    ReadHFnameM62W = ReadHFnameM62W + Chr(Val("&H" + strHex))
                Else
                End If
                strRx = Mid(strRx, 3)
            Loop
        End If

        _serialIo.SioClose()
        Return ReadHFnameM62W
    End Function

    Private Sub btnClearHFnameM62W_Click(sender As Object, e As EventArgs) Handles btnClearHFnameM62W.Click
        txtHFnameM62W.Text = ""

    End Sub
End Class
