' Builds comma-separated result records for a test run and drives the form's buttons for picking
' test items, starting instrument tests, showing memory tables, and reading or writing two device
' identifiers. The result builders send AL~TESTREAD over _serialIo, pad the reply to a fixed field
' count, then overwrite the fields of checked items with values from the form's text boxes. The
' handlers keep the last serial reply in the shared strRx field. The howling, CS, CPU-reset,
' serial-number and CSM handlers end every path at SioClose, and the last two wrap their work in
' SetControl(False)/SetControl(True).
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads only the form, not the device: each of the intX100testItemNumber text boxes is
    ''' followed by a comma, so three items "a", "", "c" give "a,,c,".
    ''' </summary>
    Private Function GetAllTestResultStringX100() As String
        Dim i As Integer
        Dim allResult As String = ""

        For i = 0 To (intX100testItemNumber - 1)
            allResult = allResult & txtX100test(i).Text & ","
        Next i
        Return allResult
    End Function

    ''' <summary>
    ''' Returns the text only when the box colour is Blue, White or SystemColors.Window; any other
    ''' colour gives "", which blanks that field in the record.
    ''' </summary>
    Private Function GetSingleTestResultStringOnlyPassed(txtbox As TextBox) As String
        If (txtbox.BackColor = Color.Blue Or txtbox.BackColor = Color.White) Or txtbox.BackColor = SystemColors.Window Then
            Return txtbox.Text
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Unlike the passed-only variant, this ignores the box colour and always returns the text.
    ''' </summary>
    Private Function GetSingleTestResultStringIncludeNG(txtbox As TextBox) As String
        Return txtbox.Text
    End Function

    ''' <summary>
    ''' Returns "" when the device does not answer. Otherwise it returns exactly one field per
    ''' resultOrder member, each followed by a comma, with resultOrder values used as field
    ''' positions.
    ''' </summary>
    Private Function UpdateResultString() As String
        Dim i As Integer
        Dim allResultString As String = ""
        Dim testReadStringArray() As String

        ' The 1000 ms timeout allows for a longer reply, and an empty reply is treated as no
        ' answer.
        strRx = _serialIo.SioSendData("AL~TESTREAD", 1000)
        If strRx = "" Then
            Return allResultString
        ElseIf strRx = "<< No data >>" Then
            strRx = ",,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,,"
        End If
        testReadStringArray = Split(strRx, ",")
        ' Split gives one more element than there are commas. Commas are added until the array has
        ' more elements than resultOrder has members, so every enum index below is in range.
        While testReadStringArray.Length <= System.Enum.GetValues(GetType(resultOrder)).Length
            strRx = strRx & ","
            testReadStringArray = Split(strRx, ",")
        End While

        ' Fields of unchecked items keep whatever the device returned, and checked items take the
        ' panel value, or "" if the box colour does not mark a pass.
        If chkTestTemp.Checked Then testReadStringArray(resultOrder.Temperature) = GetSingleTestResultStringOnlyPassed(txtTestTemp)
        If chkTestFreq.Checked Then testReadStringArray(resultOrder.Frequency) = GetSingleTestResultStringOnlyPassed(txtTestFreq)
        If chkTestPow(2).Checked Then testReadStringArray(resultOrder.Tx_PowerH) = GetSingleTestResultStringOnlyPassed(txtTestPowH)
        If chkTestPow(1).Checked Then testReadStringArray(resultOrder.Tx_PowerM) = GetSingleTestResultStringOnlyPassed(txtTestPowM)
        If chkTestPow(0).Checked Then testReadStringArray(resultOrder.Tx_PowerL) = GetSingleTestResultStringOnlyPassed(txtTestPowL)
        If chkTestDev.Checked Then testReadStringArray(resultOrder.Deviation) = GetSingleTestResultStringOnlyPassed(txtTestDev)
        If chkTestSql.Checked Then testReadStringArray(resultOrder.Squelch) = GetSingleTestResultStringOnlyPassed(txtTestSql)
        If chkTestSmt.Checked Then testReadStringArray(resultOrder.SINAD) = GetSingleTestResultStringOnlyPassed(txtTestSmt)
        If chkTestSmt2.Checked Then testReadStringArray(resultOrder.SINAD2) = GetSingleTestResultStringOnlyPassed(txtTestSmt2)
        If chkTestCS.Checked Then testReadStringArray(resultOrder.ChannelSpace) = GetSingleTestResultStringOnlyPassed(txtTestCS)
        If chkTestBER.Checked Then testReadStringArray(resultOrder.BER) = GetSingleTestResultStringOnlyPassed(txtTestBER)
        If chkTestAgc.Checked Then testReadStringArray(resultOrder.AGC) = GetSingleTestResultStringOnlyPassed(txtTestAgc)
        If chkTest1KHZ.Checked Then testReadStringArray(resultOrder.Distortion1KHZ) = GetSingleTestResultStringOnlyPassed(txtTest1KHZ)
        If chkTestObw.Checked Then testReadStringArray(resultOrder.OwBw) = GetSingleTestResultStringOnlyPassed(txtTestObw)
        If chkTestAcpr(2).Checked Then testReadStringArray(resultOrder.ACPHigh) = GetSingleTestResultStringOnlyPassed(txtTestAcprH)
        If chkTestAcpr(1).Checked Then testReadStringArray(resultOrder.ACPMid) = GetSingleTestResultStringOnlyPassed(txtTestAcprM)
        If chkTestAcpr(0).Checked Then testReadStringArray(resultOrder.ACPLow) = GetSingleTestResultStringOnlyPassed(txtTestAcprL)
        If chkTestHarm(2).Checked Then testReadStringArray(resultOrder.SpuriousHigh) = GetSingleTestResultStringOnlyPassed(txtTestHarmH)
        If chkTestHarm(1).Checked Then testReadStringArray(resultOrder.SpuriousMid) = GetSingleTestResultStringOnlyPassed(txtTestHarmM)
        If chkTestHarm(0).Checked Then testReadStringArray(resultOrder.SpuriousLow) = GetSingleTestResultStringOnlyPassed(txtTestHarmL)
        ' One checkbox controls five fields: the FSK error and the four symbol-level boxes.
        If chkTestFskError.Checked Then
            testReadStringArray(resultOrder.FskError) = GetSingleTestResultStringOnlyPassed(txtTestFskError)
            testReadStringArray(resultOrder.data00) = GetSingleTestResultStringOnlyPassed(txtPlus3)
            testReadStringArray(resultOrder.data01) = GetSingleTestResultStringOnlyPassed(txtPlus1)
            testReadStringArray(resultOrder.data10) = GetSingleTestResultStringOnlyPassed(txtMinus1)
            testReadStringArray(resultOrder.data11) = GetSingleTestResultStringOnlyPassed(txtMinus3)
        End If
        If chkTestFreq2.Checked Then testReadStringArray(resultOrder.Freq2) = GetSingleTestResultStringOnlyPassed(txtTestFreq2)
        If chkTestBER26V.Checked Then testReadStringArray(resultOrder.BER26V) = GetSingleTestResultStringOnlyPassed(txtTestBER26V)
        If chkTestDev2.Checked Then testReadStringArray(resultOrder.Deviation2) = GetSingleTestResultStringOnlyPassed(txtTestDev2)
        If chkTestBERbt.Checked Then testReadStringArray(resultOrder.BERbt) = GetSingleTestResultStringOnlyPassed(txtTestBERbt)
        If chkTestBatt.Checked Then testReadStringArray(resultOrder.Batt) = GetSingleTestResultStringOnlyPassed(txtTestBatt)
        If chkTestCurrent.Checked Then testReadStringArray(resultOrder.Current) = GetSingleTestResultStringOnlyPassed(txtTestCurrent)
        If chkTestDevBT.Checked Then testReadStringArray(resultOrder.DeviationBT) = GetSingleTestResultStringOnlyPassed(txtTestDevBT)
        ' The BT FSK group follows the same five-field pattern as the one above.
        If chkTestFskErrorBT.Checked Then
            testReadStringArray(resultOrder.FskErrorBT) = GetSingleTestResultStringOnlyPassed(txtTestFskErrorBT)
            testReadStringArray(resultOrder.P3BT) = GetSingleTestResultStringOnlyPassed(txtPlus3BT)
            testReadStringArray(resultOrder.P1BT) = GetSingleTestResultStringOnlyPassed(txtPlus1BT)
            testReadStringArray(resultOrder.M1BT) = GetSingleTestResultStringOnlyPassed(txtMinus1BT)
            testReadStringArray(resultOrder.M3BT) = GetSingleTestResultStringOnlyPassed(txtMinus3BT)
        End If

        ' Only the first resultOrder-count fields are emitted, so any extra fields in the device
        ' reply are dropped.
        For i = 0 To System.Enum.GetValues(GetType(resultOrder)).Length - 1
            allResultString = allResultString & testReadStringArray(i) & ","
        Next i
        Return allResultString
    End Function
    ''' <summary>
    ''' Works like UpdateResultString but is sized by intX100testItemNumber and uses the X100 check
    ''' and text arrays by index.
    ''' </summary>
    Private Function UpdateResultStringX100() As String
        Dim i As Integer
        Dim allResultString As String = ""
        Dim testReadStringArray() As String

        strRx = _serialIo.SioSendData("AL~TESTREAD", 1000)
        If strRx = "" Then
            Return allResultString
        ElseIf strRx = "<< No data >>" Then
            ' A single comma is enough here because the loop below pads to the needed length.
            strRx = ","
        End If
        testReadStringArray = Split(strRx, ",")
        ' Padding continues until the array has more than intX100testItemNumber elements, so every
        ' index 0..n-1 exists.
        While testReadStringArray.Length <= intX100testItemNumber
            strRx = strRx & ","
            testReadStringArray = Split(strRx, ",")
        End While

        For i = 0 To (intX100testItemNumber - 1)
            ' Checked items take their box text whatever its colour, so NG values are recorded as
            ' well.
            If (chkX100test(i).Checked) Then testReadStringArray(i) = GetSingleTestResultStringIncludeNG(txtX100test(i))
        Next i
        For i = 0 To (intX100testItemNumber - 1)
            allResultString = allResultString & testReadStringArray(i) & ","
        Next i
        Return allResultString
    End Function

    ''' <summary>
    ''' Returns "" when the user cancels. An empty or null filter leaves the dialog's default
    ''' filter.
    ''' </summary>
    Private Function SelectSaveFile(filter As String) As String
        Dim fileDialog As New SaveFileDialog
        Dim result As String = ""
        If Not String.IsNullOrEmpty(filter) Then fileDialog.Filter = filter
        fileDialog.FilterIndex = 0
        fileDialog.RestoreDirectory = True
        ' CheckFileExists is off because a save target may be new, while CheckPathExists still
        ' requires that the folder exists.
        fileDialog.CheckFileExists = False
        fileDialog.CheckPathExists = True

        If fileDialog.ShowDialog() = DialogResult.OK Then result = fileDialog.FileName
        Return result
    End Function

    Private Sub btnFC2_Click(sender As Object, e As EventArgs)

        ' Clears the box first so that the lines below build a fresh list of one File_Check result
        ' per name, each on its own line, all checked with argument 2.
        txtFC.Text = ""

        txtFC.Text = txtFC.Text & File_Check("ad.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("beep.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("bk.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("bt.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("dbsct.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("dsp.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("eep2w.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("fl.c", 2) & vbCrLf '要注意
        txtFC.Text = txtFC.Text & File_Check("func.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("general.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("init.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("intprg.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("lcd.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("lcd_gen.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("mode.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("pll.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("save.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("scan.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("setmode.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("state.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("timer.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("uart.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("uart2.c", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("ud.c", 2) & vbCrLf '要注意
        txtFC.Text = txtFC.Text & File_Check("beep.h", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("def.h", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("dsp.h", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("func.h", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("init.h", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("lcd_tbl.h", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("proto.h", 2) & vbCrLf
        txtFC.Text = txtFC.Text & File_Check("var.h", 2) & vbCrLf
    End Sub

    Private Sub btnStop_Click(sender As Object, e As EventArgs) Handles btnStop.Click
        ' Only disables the button.
        btnStop.Enabled = False
    End Sub

    ''' <summary>
    ''' Uses a 10^((nf-113)/10) noise term and the inverse error function of 1-2pe, then converts
    ''' back to dB. Example: nf=13 and pe=0.01 give n0=1e-10 and invertf(0.98)≈1.645, so
    ''' n0min≈1e-10/5.41≈1.85e-11 and the result is ≈-107.3.
    ''' </summary>
    Function noise(ByVal arg1 As Double, ByVal arg2 As Double) As Double
        Dim nf As Double    '雑音指数
        Dim n0 As Double    'システム雑音
        Dim pe As Double    '誤り率
        Dim tmp As Double


        nf = arg1
        pe = arg2
        n0 = 10 ^ ((nf - 113) * 0.1)

        ' With pe=0.5 the argument is 0, invertf returns 0, and the division below produces an
        ' infinite Double.
        tmp = invertf(1.0 - 2.0 * pe)
        Dim n0min As Double
        n0min = n0 / (2 * tmp ^ 2)
        Dim nfmin As Double
        nfmin = 10 * Math.Log(n0min) / Math.Log(10)

        Return nfmin
    End Function

    ''' <summary>
    ''' arg2 is a percentage, divided by 100 below. The function's final value is the last
    ''' assignment to calc_sens, so the nfmin stored first is replaced by ms.
    ''' </summary>
    Function calc_sens(ByVal arg1 As Double, ByVal arg2 As Double) As Double
        Dim nf As Double    '雑音指数
        Dim n0 As Double    'システム雑音
        Dim pe As Double    '誤り率
        Dim tmp As Double

        nf = arg1
        ' Example: arg2=1 gives pe=0.01.
        pe = arg2 / 100
        Dim n0min As Double
        Dim nfmin As Double

        n0 = 10 ^ ((nf - 113) * 0.1)
        tmp = invertf(1.0 - 2.0 * pe)

        n0min = n0 / (2 * tmp ^ 2)
        nfmin = 10 * Math.Log(n0min) / Math.Log(10)
        calc_sens = nfmin

        '最小受信電界計算
        pe = 0.01
        ' The second stage fixes the error rate at 1% to find the signal level for that rate from
        ' the noise floor computed above.
        tmp = invertf(1.0 - 2.0 * pe)
        Dim psmin As Double
        ' In effect ms = nf + 10·log10(tmp(0.01)²/tmp(pe)²). When arg2=1 the two tmp values are
        ' equal, so arg1=13 returns 13.00.
        psmin = 2 * n0min * tmp ^ 2
        Dim ms As Double
        ms = 10 * Math.Log(psmin) / Math.Log(10) + 113
        ' Rounds to two decimals, with halves rounded away from zero.
        calc_sens = System.Math.Round(ms, 2, MidpointRounding.AwayFromZero)
    End Function

    'は？なんでいきなり逆関数？
    Function invertf(ByVal z As Double) As Double
        Dim sgm As Double
        Dim p(2941) As Double
        Dim pie As Double
        Dim i As Long
        Dim j As Long

        ' Sums the standard Maclaurin series of the inverse error function, erfinv(z) = Σ
        ' p(k)/(2k+1)·(√π/2·z)^(2k+1), with terms k = 0..2941. The coefficient table is rebuilt on
        ' every call.
        pie = Math.PI

        p(0) = 1.0

        For i = 1 To 2941
            p(i) = 0
            For j = 0 To i - 1

                ' The series recurrence p(i) = Σ p(j)p(i-1-j)/((j+1)(2j+1)). Example: p(1)=1 and
                ' p(2)=1+1/6=7/6.
                p(i) = p(i) + (p(j) * p(i - 1 - j)) / ((j + 1) * (2 * j + 1))
            Next j
        Next i
        sgm = 0
        For i = 0 To 2941

            ' Terms shrink slowly as |z| nears 1, so the fixed term count sets the accuracy there.
            ' At z=0 every term is 0.
            sgm = sgm + (p(i) / (2 * i + 1)) * (((pie ^ 0.5) / 2 * z) ^ (2 * i + 1))
        Next i

        invertf = sgm
    End Function

    'AL~CSMthroughにしたので最新は必要なし(CSMはAL~RESETも必要なので注意)
    'そういえばADJを主軸とし始めてからCPU RESETが利用されて無いんだよな
    Private Sub btnCpuReset_Click(sender As Object, e As EventArgs)

        ' An empty reply within 200 ms is shown as ERR, but the port is closed either way.
        strRx = _serialIo.SioSendData("AL~RESET", 200)
        If strRx = "" Then
            MsgBox("ERR")
        End If
        _serialIo.SioClose()
    End Sub

    Private Sub btnSelAdj_Click(sender As Object, e As EventArgs)

        ' chkAdjFreq serves as the toggle state: when it is unchecked every adjustment item is
        ' checked, and when it is checked every item is cleared.
        If Not chkAdjFreq.Checked Then
            '周波数調整 ON/OFF
            CheckAllAdjItem(True) '全てチェックを入れる

            ' Assigning 0 to Checked converts to False, so the two BER adjustment items stay off
            ' for these model buttons.
            If (rdoModelS70.Checked Or rdoModelS71.Checked Or rdoModelBU70D.Checked Or rdoModelDPX1.Checked Or rdoModelDPX2.Checked Or rdoModelSTJR.Checked Or rdoModelSTJRT.Checked Or rdoModelGSCR.Checked Or rdoModelGSCRT.Checked) Then
                '存在してはいけない機種にて不要チェック入れるのを解除
                chkAdjBER.Checked = 0
                chkAdjBERbt.Checked = 0
            End If
        Else
            'チェックを外す
            CheckAllAdjItem(False)
        End If

    End Sub

    Private Sub btnSelNmlTest_Click(sender As Object, e As EventArgs)

        ' chkTestTemp is read as the toggle state for the normal test group.
        If (rdoModelS70.Checked Or rdoModelS71.Checked Or rdoModelBU70D.Checked Or rdoModelDPX1.Checked Or rdoModelDPX2.Checked Or rdoModelSTJR.Checked Or rdoModelGSCR.Checked Or rdoModelSTJRT.Checked Or rdoModelGSCRT.Checked) Then

            If Not chkTestTemp.Checked Then
                CheckNormalTestItem(1) '検査全てチェックを入れる
            Else
                CheckNormalTestItem(0)
            End If

            ' These clears run after both the select and the clear branch, so for S71 CS and BER
            ' are always left off.
            If rdoModelS71.Checked Then
                chkTestCS.Checked = 0
                chkTestBER.Checked = 0
            End If

            If (rdoModelS70.Checked Or rdoModelBU70D.Checked Or rdoModelSTJRT.Checked Or rdoModelGSCRT.Checked) Then
                '存在してはいけない機種にて不要チェック入れるのを解除
                chkTestCS.Checked = 0
            End If
        Else
            ' For the other models, Temp unchecked with BER26V unchecked checks everything. Temp
            ' unchecked with BER26V checked clears only BER26V. Temp checked clears the group and
            ' then checks BER26V alone.
            If Not chkTestTemp.Checked Then
                If Not chkTestBER26V.Checked Then
                    CheckNormalTestItem(1)
                Else
                    chkTestBER26V.Checked = 0
                End If
            Else
                CheckNormalTestItem(0)
                chkTestBER26V.Checked = 1
            End If

        End If
    End Sub

    Private Sub btnSelExtTest_Click(sender As Object, e As EventArgs)
        ' chkTestObw serves as the toggle state for the extended group.
        If Not chkTestObw.Checked Then
            CheckExtTestItem(1) '検査全てチェックを入れる
        Else
            CheckExtTestItem(0)
        End If
    End Sub

    Private Sub btnTestHowling_Click(sender As Object, e As EventArgs) Handles btnTestHowling.Click
        Dim chNo As String

        ' Steps must run in this order: connect to RF014, set the channel, switch the radio to
        ' howling test mode, then configure the generator. A failure at any step skips the
        ' remaining steps.
        WriteText(txtProgress, 3, "Start Howling test", "")
        '無線機接続
        If RF014Connect() = 0 Then
            btnCon.Enabled = False
            btnDis.Enabled = True
        Else
            ' A failed connection only writes progress text and goes straight to closing the port,
            ' with no ERR box.
            WriteText(txtProgress, 2, "Fail: connect to RF014", "RF014との接続に失敗しました")
            GoTo Finish
        End If
        '無線機チャンネル設定
        chNo = "AL~CH" & Format(cmbCHtest.SelectedIndex + 1, "00") '4.チャネルコマンド
        ' The channel command is the combo index plus 1 in two digits, so index 4 sends AL~CH05.
        ' The radio must answer exactly OK.
        If _serialIo.SioSendData(chNo, 200) <> "OK" Then
            WriteText(txtProgress, 2, "CH set failed.", "無線機のチャンネル設定に失敗しました")
            GoTo Finish
        End If

        'ハウリング検査モードに自動変更
        If _serialIo.SioSendData("AL~TESTHOWLING", 1000) <> "OK" Then
            GoTo Err
        End If

        '信号発生器設定
        '時定数OFF。1stLockGate基準OFF。
        If RF014SetRfCombo(50, dblFreqTest, RF014BbType.T98Fsk4TestTone, RF014RfOutMode.Mod) <> 0 Then GoTo Err

        ' Success jumps over the Err label so that ERR is shown only for failed steps, and both
        ' paths fall through to Finish.
        GoTo Finish

        Err:
        MsgBox("ERR")

        Finish:
        _serialIo.SioClose()
    End Sub

    Private Sub btnTestCS_Click(sender As Object, e As EventArgs) Handles btnTestCS.Click
        Dim chNo As String

        ' Same sequence as the howling test, but with AL~TESTCS2 and a generator call of 15 with
        ' Cw output instead of 50 with Mod.
        WriteText(txtProgress, 3, "Start CS test", "")
        '無線機接続
        If RF014Connect() = 0 Then
            btnCon.Enabled = False
            btnDis.Enabled = True
        Else
            WriteText(txtProgress, 2, "Fail: connect to RF014", "RF014との接続に失敗しました")
            GoTo Finish
        End If

        '無線機チャンネル設定
        chNo = "AL~CH" & Format(cmbCHtest.SelectedIndex + 1, "00") '4.チャネルコマンド
        If _serialIo.SioSendData(chNo, 200) <> "OK" Then
            WriteText(txtProgress, 2, "CH set failed.", "無線機のチャンネル設定に失敗しました")
            GoTo Finish
        End If

        'CS検査モードに自動変更
        If _serialIo.SioSendData("AL~TESTCS2", 1000) <> "OK" Then
            GoTo Err
        End If

        '信号発生器設定
        '時定数OFF。1stLockGate基準OFF。
        If RF014SetRfCombo(15, dblFreqTest, RF014BbType.T98Fsk4TestTone, RF014RfOutMode.Cw) <> 0 Then GoTo Err

        GoTo Finish

        Err:
        MsgBox("ERR")

        Finish:
        _serialIo.SioClose()
    End Sub

    '以下、RF014
    Private Sub btn014tx_Click(sender As Object, e As EventArgs)
        '無線機・疑似負荷接続
        If RF014Connect() = 0 Then
            ' Unlike the two tests above, this handler sends no radio commands and leaves the
            ' serial port as it is on every path.
            btnCon.Enabled = False
            btnDis.Enabled = True
        Else
            WriteText(txtProgress, 2, "Fail: connect to RF014", "RF014との接続に失敗しました")
            Exit Sub
        End If


        '信号発生器設定
        '時定数OFF。1stLockGate基準OFF。
        If RF014SetRfCombo(15, dblFreqTest, RF014BbType.T98Fsk4TestTone, RF014RfOutMode.Off) <> 0 Then GoTo Err

        '無線機モード設定
        If RF014SetMode(RF014Mode.TxTest) <> 0 Then GoTo Err
        ' The progress message is written only after both the generator and mode calls return 0.
        WriteText(txtProgress, 1, "RF014 stopped.", "")

        GoTo Finish

        Err:
        MsgBox("ERR")

        Finish:
    End Sub

    Private Sub btnROM_Click(sender As Object, e As EventArgs)
        Dim lngCount As Long
        Dim stringData As String

        ' Builds 256 bytes from cpu in rows of 16. Each row starts with the row's hex address,
        ' e.g. txtCS0="1000" gives "[1000]" and then "[1010]" on the next row.
        stringData = ""
        For lngCount = 0 To &HFF
            If lngCount Mod 16 = 0 Then
                ' The box text is read as hex through the "&H" prefix and conversion to Double.
                ' Text that is not valid hex makes the conversion throw.
                stringData = stringData & "[" & Hex(CType("&h" + txtCS0.Text, Double) + lngCount) & "]"
            End If

            ' Values below 16 get an extra 0 so each byte shows two digits, e.g. 10 becomes 0x0A
            ' and 200 becomes 0xC8.
            If cpu(CType("&H" + txtCS0.Text, Double) + lngCount) < 16 Then
                stringData = stringData & "0x0" & Hex(cpu(CType("&H" + txtCS0.Text, Double) + lngCount)) & ","
            Else
                stringData = stringData & "0x" & Hex(cpu(CType("&H" + txtCS0.Text, Double) + lngCount)) & ","
            End If

            ' A line break follows every sixteenth value, so the dump has 16 lines.
            If (lngCount Mod 16 = 15) Then
                stringData = stringData & vbCrLf
            End If
        Next lngCount

        txtROM.Text = stringData

    End Sub

    Private Sub btnROMx1_Click(sender As Object, e As EventArgs)
        Dim lngCount As Long
        Dim stringData As String

        ' Same dump layout as btnROM_Click, but it reads r8c starting at the address in txtCS0x1.
        stringData = ""
        For lngCount = 0 To &HFF
            If lngCount Mod 16 = 0 Then
                stringData = stringData & "[" & Hex(CType("&h" + txtCS0x1.Text, Double) + lngCount) & "]"
            End If

            If r8c(CType("&H" + txtCS0x1.Text, Double) + lngCount) < 16 Then
                stringData = stringData & "0x0" & Hex(r8c(CType("&H" + txtCS0x1.Text, Double) + lngCount)) & ","
            Else
                stringData = stringData & "0x" & Hex(r8c(CType("&H" + txtCS0x1.Text, Double) + lngCount)) & ","
            End If

            If (lngCount Mod 16 = 15) Then
                stringData = stringData & vbCrLf
            End If
        Next lngCount

        txtROM.Text = stringData

    End Sub

    Private Sub btnCSM_Click(sender As Object, e As EventArgs)
        Dim command As String
        Dim ir As DialogResult

        ' Controls stay disabled until Finish, which every exit from this handler reaches.
        SetControl(False)
        ' An empty box means read the value. A 9-digit value with Ctrl+Shift held means write it.
        ' Any other case only shows a warning.
        If txtCSM.Text = "" Then
            strRx = _serialIo.SioSendData("AL~CSM", 200)
            If strRx = "" Then
                GoTo Err
            ElseIf strRx = "NG" Then
                ' When AL~CSM answers NG, one of two model commands is sent (the second only if
                ' the first is not answered OK) before the raw read is tried.
                If _serialIo.SioSendData("AL~DJ-DPS70", 200) <> "OK" Then
                    _serialIo.SioSendData("AL~DJ-DPS71", 200)
                End If
                'AL~CSM(==書込み)をAL~F0FF0RとAL~F0FF0Wに分解

                strRx = _serialIo.SioSendData("AL~F0FF0R", 200)

                ' The raw read must start with nine pairs made of "3" and a digit, followed by
                ' "00".
                If Regex.IsMatch(strRx, "^3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]00") Then
                    ' Takes the digit of each pair, at positions 2, 4 … 18. Example:
                    ' "31323334353637383900" gives "123456789".
                    txtCSM.Text = Mid(strRx, 2, 1) & Mid(strRx, 4, 1) & Mid(strRx, 6, 1) & Mid(strRx, 8, 1) & Mid(strRx, 10, 1) & Mid(strRx, 12, 1) & Mid(strRx, 14, 1) & Mid(strRx, 16, 1) & Mid(strRx, 18, 1)
                Else
                    txtCSM.Text = ""
                End If
            Else
                txtCSM.Text = strRx
            End If
        ElseIf ((Control.ModifierKeys = (Keys.Control Or Keys.Shift))) And Regex.IsMatch(txtCSM.Text, "^[0-9]{9}$") Then
            'ModifierKeys修飾子プロパティを参照すれば押されていることを確認できる
            strRx = _serialIo.SioSendData("AL~CSM", 200)
            ' ModifierKeys must equal exactly Ctrl+Shift. The current value is read first so that
            ' an overwrite can be confirmed.
            If strRx = "NG" Then
                If _serialIo.SioSendData("AL~DJ-DPS70", 200) <> "OK" Then
                    _serialIo.SioSendData("AL~DJ-DPS71", 200)
                End If
                'AL~CSM(==書込み)をAL~F0FF0RとAL~F0FF0Wに分解
                strRx = _serialIo.SioSendData("AL~F0FF0R", 200)
                If Regex.IsMatch(strRx, "^3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]3[0-9]00") Then
                    strRx = Mid(strRx, 2, 1) & Mid(strRx, 4, 1) & Mid(strRx, 6, 1) & Mid(strRx, 8, 1) & Mid(strRx, 10, 1) & Mid(strRx, 12, 1) & Mid(strRx, 14, 1) & Mid(strRx, 16, 1) & Mid(strRx, 18, 1)
                Else
                    ' If the raw read does not match the pattern, the write is done straight away
                    ' with no overwrite prompt.
                    GoTo WriteCsm
                End If
            End If
            ' Nothing is written when the stored value already equals the box. Any other reply,
            ' even an empty one, leads to the prompt.
            If strRx = txtCSM.Text Then GoTo Finish
            ' The default button is No, so pressing Enter does not overwrite.
            ir = MessageBox.Show("[" & strRx & "] has already written. Overwrite?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            If ir = DialogResult.Yes Then
WriteCsm:
                ' The direct write command has a 1000 ms timeout. Only an exact OK skips the
                ' fallback.
                strRx = _serialIo.SioSendData("AL~CSM" & txtCSM.Text, 1000)
                If strRx = "OK" Then
                Else
                    ' The fallback sends AL~FEX and ignores its reply, then writes the raw form.
                    _serialIo.SioSendData("AL~FEX", 200)
                    'AL~CSM(==書込み)をAL~F0FF0RとAL~F0FF0Wに分解
                    command = "AL~F0FF0W"
                    ' Rebuilds the raw form read above, "3" plus each digit, ending in "00".
                    ' Example: "123456789" sends AL~F0FF0W31323334353637383900.
                    For i As Integer = 1 To 9
                        command = command & "3" & Mid(txtCSM.Text, i, 1)
                    Next
                    command = command & "00"
                    strRx = _serialIo.SioSendData(command, 200)
                    If strRx = "OK" Then
                        ' After a successful raw write the device is sent AL~RESET, and its reply
                        ' is not checked.
                        _serialIo.SioSendData("AL~RESET", 200)
                    Else
                        GoTo Err
                    End If
                End If

            ElseIf ir = DialogResult.No Then
                MessageBox.Show("NOT write")
            End If
        Else
            MessageBox.Show("can't write", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        GoTo Finish
        Err:
        MsgBox("ERR")

        Finish:
        _serialIo.SioClose()
        SetControl(True)
    End Sub

    Private Sub btnSer_Click(sender As Object, e As EventArgs)
        Dim ir As DialogResult

        SetControl(False)
        ' The read, write and warning branches follow the same pattern as btnCSM_Click, but with
        ' no format check on the text and no raw-read fallback.
        If txtSer.Text = "" Then
            strRx = _serialIo.SioSendData("AL~SER", 200)
            If strRx = "" Then
                GoTo Err
            ElseIf strRx = "NG" Then
                txtSer.Text = ""
            Else
                txtSer.Text = strRx
            End If
        ElseIf ((Control.ModifierKeys = (Keys.Control Or Keys.Shift))) Then
            'ModifierKeys修飾子プロパティを参照すれば押されていることを確認できる
            strRx = _serialIo.SioSendData("AL~SER", 200)
            ' An NG reply is taken as nothing stored, so the write goes ahead without a prompt.
            If strRx = "NG" Then
                strRx = _serialIo.SioSendData("AL~SER" & txtSer.Text, 1000)
                If strRx = "OK" Then
                Else
                    GoTo Err
                End If
            ElseIf strRx = txtSer.Text Then
            Else
                ' Reached for any reply that is neither NG nor equal to the box, including an
                ' empty reply. The default button is No.
                ir = MessageBox.Show("[" & strRx & "] has already written. Overwrite?", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If ir = DialogResult.Yes Then
                    strRx = _serialIo.SioSendData("AL~SER" & txtSer.Text, 1000)
                    If strRx = "OK" Then
                    Else
                        GoTo Err
                    End If
                ElseIf ir = DialogResult.No Then
                    MessageBox.Show("NOT write")
                End If
            End If
        Else
            ' Shown when the box already holds text but Ctrl+Shift is not held exactly.
            MessageBox.Show("can't write", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        GoTo Finish
        Err:
        MsgBox("ERR")

        Finish:
        _serialIo.SioClose()
        SetControl(True)
    End Sub

End Class
