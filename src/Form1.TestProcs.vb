Option Strict Off
Option Explicit On

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region "調整用メソッド"
    '---------------------------------------------------------------------------------
    '   機能：周波数測定
    '   引数：mode　(FREQ/FREQ2) 
    '   返値：0=正常終了、0以外=異常終了
    '---------------------------------------------------------------------------------
    Private Function TestFreqProc(ByVal mode As String, ByVal waitTx As Integer) As Integer
        ' Every stage below writes to this one box and, on its first failure, returns its own
        ' nonzero code, so the caller can tell which stage stopped the test; only a full pass
        ' reaches Return 0. The mode string has two jobs: "FREQ" selects txtTestFreq and any other
        ' value selects txtTestFreq2, and the same string is appended to the transceiver command,
        ' so it must be a suffix the transceiver accepts.
        Dim txtFreq As TextBox
        Dim monitor As RF014TxMonitor
        If mode = "FREQ" Then
            txtFreq = txtTestFreq
        Else
            txtFreq = txtTestFreq2
        End If

        ' Across these procedures the second WriteText argument follows one pattern: 3 while a
        ' test runs, 2 for a failure, 1 for a pass, and 4 for a borderline value or an empty
        ' reading.
        Call WriteText(txtFreq, 3, "Testing", "検査中")

        '====== Rig設定： 送信モード設定 ======
        If RF014SetMode(RF014Mode.TxTest) Then
            ' RF014SetMode and RF014SetFreq are used as if they return True on failure, so a True
            ' result takes the error path. The rig is set up before the transceiver is told to
            ' transmit.
            Call WriteText(txtFreq, 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        '====== Rig設定：周波数設定  ======
        If RF014SetFreq(dblFreqTest) Then
            Call WriteText(txtFreq, 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        '====== マイコン設定： Tx設定： 周波数設定  ======
        If _serialIo.SioSendData("AL~TEST" & mode, 1000) <> "OK" Then
            ' The transceiver must reply exactly "OK" within 1000 ms. Any other reply counts as a
            ' failure.
            Call WriteText(txtFreq, 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        '====== 送信  ======
        If TXandWait(waitTx) Then
            Call WriteText(txtFreq, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        '====== 測定 ======
        If GetMonitorWithAdjustRange3times(monitor, txtFreq) Then
            ' The result box is passed to GetMonitorWithAdjustRange3times, and this path writes no
            ' message of its own before returning.
            Return 6
        End If
        ' When the first three characters of the reading are "NaN", the analyser gave no numeric
        ' frequency. The raw text is shown as a failure, and the code is the same 6 used for a
        ' failed monitor read.
        If Mid(monitor.TxRfFrequency, 1, 3) = "NaN" Then
            Call WriteText(txtFreq, 2, monitor.TxRfFrequency, monitor.TxRfFrequency)
            Return 6
        End If
        ' The point always goes after the third character. For a reading whose text is 145012345,
        ' this gives "145.012345MHz". Digits after the ninth are dropped.
        Dim strFreq As String = Mid(monitor.TxRfFrequency, 1, 3) & "." & Mid(monitor.TxRfFrequency, 4, 6) & "MHz"
        ' The tolerance is 200 in the units of dblFreqTest, on either side. With a target of
        ' 145000000, a reading of 144999750 is 250 low and returns 7, a reading 201 high returns
        ' 8, and a reading 150 high passes. A difference of exactly 200 passes.
        If monitor.TxRfFrequency < dblFreqTest Then
            If (dblFreqTest - monitor.TxRfFrequency) > 200 Then
                Call WriteText(txtFreq, 2, strFreq, strFreq)
                Return 7
            End If
        Else
            If (monitor.TxRfFrequency - dblFreqTest) > 200 Then
                Call WriteText(txtFreq, 2, strFreq, strFreq)
                Return 8
            End If
        End If

        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            ' The command that puts the radio back into receive is sent only after the reading has
            ' passed. Every failure above returns before reaching it.
            Call WriteText(txtFreq, 2, "Transceiver Error", "Transceiver Error")
            Return 9
        End If

        '====== 判定 ======
        Call WriteText(txtFreq, 1, strFreq, strFreq)
        Return 0
    End Function

    '---------------------------------------------------------------------------------
    '   機能：電力測定
    '   引数：power, power_min_dB, power_max_dB, power_min2_dB, power_max2_dB
    '   返値：0=正常終了、0以外=異常終了
    '---------------------------------------------------------------------------------
    Private Function TestPowProc(ByVal power As Integer, ByVal power_min_dB As Double, ByVal power_max_dB As Double _
                                    , ByVal power_min2_dB As Double, ByVal power_max2_dB As Double) As Integer

        ' power has two jobs: it indexes the txtTestPow box array and it is appended to the
        ' transmit command. The limits form two bands. Outside power_min_dB..power_max_dB is a
        ' hard failure (style 2, codes 10/11). Inside that band but outside
        ' power_min2_dB..power_max2_dB is marked with style 4 and returns 12/13.
        Dim monitor As RF014TxMonitor
        Dim strPower As String
        Dim Pow_mW As Double
        Dim Pow_dB As Double


        Call WriteText(txtTestPow(power), 3, "Testing", "検査中")

        '====== Rig設定：送信モード設定  ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Call WriteText(txtTestPow(power), 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        '====== Rig設定：周波数設定  ======
        If RF014SetFreq(dblFreqTest) Then
            Call WriteText(txtTestPow(power), 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        '====== マイコン設定： Tx設定  ======
        If _serialIo.SioSendData("AL~TESTPOW" & Trim(power), 1000) <> "OK" Then
            Call WriteText(txtTestPow(power), 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        '====== 送信  ======
        If TXandWait(1) Then
            Call WriteText(txtTestPow(power), 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        '====== 測定 ======
        If GetMonitorWithAdjustRange3times(monitor, txtTestPow(power)) Then
            Return 6
        End If

        '====== 判定 ======
        Dim s() As String

        ' The loss typed into txtLossTest is added to the analyser reading, so the jig loss counts
        ' toward the radio's output. CType throws if that text is empty or not a number.
        Pow_dB = monitor.TxRfPower + CType(txtLossTest.Text, Double)

        ' Pow_dB is treated as dBm when converted to milliwatts. Splitting on "." keeps only the
        ' integer part, which truncates rather than rounds. For example, 37 gives about 5011.87
        ' mW, shown as "5011mW", and 30 gives "1000mW".
        Pow_mW = 10 ^ (Pow_dB / 10)
        s = Pow_mW.ToString.Split(New Char() {"."c})
        strPower = s(0) & "mW"
        ' The outer limits are checked first, so a value outside both bands reports 10 or 11,
        ' never 12 or 13. With min 36 and min2 36.5, a reading of 35.5 returns 10 and a reading of
        ' 36.2 returns 12. Values equal to a limit pass that check.
        If Pow_dB < power_min_dB Then
            Call WriteText(txtTestPow(power), 2, strPower, strPower)
            Return 10
        ElseIf Pow_dB > power_max_dB Then
            Call WriteText(txtTestPow(power), 2, strPower, strPower)
            Return 11
        ElseIf Pow_dB < power_min2_dB Then
            Call WriteText(txtTestPow(power), 4, strPower, strPower)
            Return 12
        ElseIf Pow_dB > power_max2_dB Then
            Call WriteText(txtTestPow(power), 4, strPower, strPower)
            Return 13
        End If

        ' The supply is queried only when one of the listed model buttons is selected and chkTexio
        ' is both checked and visible. It is queried before the receive command, while the test
        ' transmission is still set up.
        If (rdoModelM60.Checked Or rdoModelM61.Checked Or rdoModelM62.Checked Or rdoModelDC15.Checked _
                                Or rdoModelDC46.Checked Or rdoModelBU60D.Checked Or rdoModelBU61D.Checked) _
                                And chkTexio.Checked = True And chkTexio.Visible = True Then

            ' A negative result from TMI_MoniDataQ counts as a supply-reading failure (code 14).
            ' MCurrent is judged later in this method.
            If TMI_MoniDataQ(DeviceId, 1, MVoltage, MCurrent, MCvcc) < 0 Then
                Call WriteText(txtTestPow(power), 2, "Power Supply Err", "")
                Return 14
            End If
        End If
        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            Call WriteText(txtTestPow(power), 2, "Transceiver Error", "Transceiver Error")
            Return 16
        End If
        ' This is the same condition as the supply query above, so MCurrent is judged only in
        ' calls where that query ran. The receive command has already been sent by this point.
        If (rdoModelM60.Checked Or rdoModelM61.Checked Or rdoModelM62.Checked Or rdoModelDC15.Checked _
                                Or rdoModelDC46.Checked Or rdoModelBU60D.Checked Or rdoModelBU61D.Checked) _
                                And chkTexio.Checked = True And (chkTexio.Visible = True) Then
            ' More than 1.8 fails with code 15, so 1.80 passes and 1.81 fails. The current is
            ' shown to two decimals after the power, for example "5011mW(1.75A)".
            If MCurrent > 1.8 Then
                Call WriteText(txtTestPow(power), 2, strPower & "(" & MCurrent.ToString("F2") & "A)", "")
                Return 15
            Else
                Call WriteText(txtTestPow(power), 1, strPower & "(" & MCurrent.ToString("F2") & "A)", "")
            End If
        Else
            Call WriteText(txtTestPow(power), 1, strPower, "")
        End If

        Return 0
    End Function

    ''' <summary>
    ''' Unlike the Test procedures, this writes to no text box and sends no transmit command. It
    ''' sets the rig, sends the receive command and reads the analyser once, then returns nonzero
    ''' when the reading plus jig loss is above the limit. Code 1 is shared by a failed mode setting
    ''' and a reading above the limit.
    ''' </summary>
    Private Function CheckRigPower() As Integer
        Dim monitor As RF014TxMonitor

        '====== Rig設定：送信モード設定  ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Return 1
        End If

        '====== Rig設定：周波数設定  ======
        If RF014SetFreq(dblFreqTest) Then
            Return 2
        End If

        ' A one-second pause separates the rig setup from the receive command and the measurement.
        Wait(1000)

        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            Return 14
        End If

        '====== 測定 ======
        If RF014GetTxMonitor(monitor) Then
            Return 5
        End If

        '====== 判定 ======
        If monitor.TxRangeOver <> RF014OverUnder.Ok _
                Or monitor.TxRangeUnder <> RF014OverUnder.Ok Then
            '電力値がOveやunderの場合値が信頼できないため
            '仮設定のレンジに固定して測定しなおす

            '   レンジ設定
            _lastStatus = RF014Sdk.ExecuteAdjustRange(deviceHandle)
            ' Only SUCCESS continues; any other status returns 6. The status also stays in
            ' _lastStatus after the method returns.
            Select Case _lastStatus
                Case RF014Status.SUCCESS
                Case Else
                    Return 6
            End Select

            ' The method pauses after the range change before reading again, and it adjusts the
            ' range only once, with no retry loop.
            Wait(1000)
            ' 測定
            If RF014GetTxMonitor(monitor) Then
                Return 8
            End If
            If monitor.TxRangeOver <> RF014OverUnder.Ok _
                    Or monitor.TxRangeUnder <> RF014OverUnder.Ok Then
                '仮設定レンジ外=正常
                Return 0
            End If
        End If


        '   JIG損失を考慮

        Dim Pow_dB As Double

        ' The reading reaches this point only if it was in range, either at once or after the
        ' single adjustment. The jig loss is added here, as in TestPowProc.
        Pow_dB = monitor.TxRfPower + CType(txtLossTest.Text, Double)

        ' 10 * Log10(10) equals 10, so the limit is 10 dB after loss. For example, 8.5 plus a loss
        ' of 2.0 gives 10.5 and returns 1, while 9.9 returns 0. Exactly 10 passes.
        If Pow_dB > (10 * Math.Log10(10)) Then
            Return 1
        End If

        Return 0
    End Function

    '---------------------------------------------------------------------------------
    '   機能：周波数変動測定
    '   引数：mode　(DEV/DEV2) 
    '   返値：0=正常終了、0以外=異常終了
    '---------------------------------------------------------------------------------
    Private Function TestDevProc(ByVal mode As String, ByVal min As Double, ByVal max As Double) As Integer
        ' "DEV" selects txtTestDev, "DEVBT" or "DEVCSR" selects txtTestDevBT, and any other mode
        ' selects txtTestDev2. The mode is also appended to the transmit command. min and max
        ' bound the peak-to-peak deviation, and both limits are inclusive.
        Dim monitor As RF014TxMonitor
        Dim txtDev As TextBox
        If mode = "DEV" Then
            txtDev = txtTestDev
        ElseIf mode = "DEVBT" Or mode = "DEVCSR" Then
            txtDev = txtTestDevBT
        Else
            txtDev = txtTestDev2
        End If

        Call WriteText(txtDev, 3, "Testing", "検査中")

        '====== Rig設定：送信モード設定  ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Call WriteText(txtDev, 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        '====== Rig設定：周波数設定  ======
        If RF014SetFreq(dblFreqTest) Then
            Call WriteText(txtDev, 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        '====== マイコン設定： Tx設定： 周波数設定  ======
        If _serialIo.SioSendData("AL~TEST" & mode, 1000) <> "OK" Then
            Call WriteText(txtDev, 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        ' This procedure pauses 500 ms between the transceiver command and keying the transmitter,
        ' which TestFreqProc does not do.
        Wait(500)

        '====== 送信  ======
        If TXandWait(1) Then
            Call WriteText(txtDev, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        '====== 測定 ======
        If GetMonitorWithAdjustRange3times(monitor, txtDev) Then
            Return 5
        End If

        '====== 判定 ======
        If monitor.DeviationPeakToPeak < min Then
            ' The reading is cut to its first seven characters, not rounded. For example,
            ' 4523.4567 is shown as "4523.45Hz". Below min returns 6 and above max returns 7, both
            ' before the receive command.
            Call WriteText(txtDev, 2, Mid(monitor.DeviationPeakToPeak, 1, 7) & "Hz", "")
            Return 6
        ElseIf monitor.DeviationPeakToPeak > max Then
            Call WriteText(txtDev, 2, Mid(monitor.DeviationPeakToPeak, 1, 7) & "Hz", "")
            Return 7
        End If

        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            Call WriteText(txtDev, 2, "Transceiver Error", "Transceiver Error")
            Return 8
        End If

        Call WriteText(txtDev, 1, Mid(monitor.DeviationPeakToPeak, 1, 7) & "Hz", "")
        Return 0
    End Function

    '---------------------------------------------------------------------------------
    '   機能：OBW測定
    '   引数：passLevel　(単位Hz)
    '   返値：0=正常終了、0以外=異常終了
    '---------------------------------------------------------------------------------
    Private Function TestObw(ByVal passLevel As Double) As Integer
        ' The occupied bandwidth must be strictly below passLevel (Hz). A value equal to passLevel
        ' fails with code 6.
        Dim monitor As RF014TxMonitor
        Dim txtObw As TextBox = txtTestObw


        Call WriteText(txtObw, 3, "Testing", "検査中")


        '====== Rig設定：送信モード設定  ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Call WriteText(txtObw, 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        '====== Rig設定：周波数設定  ======
        If RF014SetFreq(dblFreqTest) Then
            Call WriteText(txtObw, 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        '====== マイコン設定： Tx設定  ======
        If _serialIo.SioSendData("", 1000) <> "OK" Then
            Call WriteText(txtObw, 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        '====== 送信  ======
        If TXandWait(1) Then
            Call WriteText(txtObw, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        '====== 測定 ======
        If GetMonitorWithAdjustRange3times(monitor, txtObw) Then
            Return 5
        End If

        '====== 判定 ======
        If monitor.OccupiedBandwidth >= passLevel Then
            ' Only the first four characters of the bandwidth are shown. For example, 8312.5 is
            ' shown as "8312Hz".
            Call WriteText(txtObw, 2, Mid(monitor.OccupiedBandwidth, 1, 4) & "Hz", "")
            Return 6
        End If

        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            Call WriteText(txtObw, 2, "Transceiver Error", "")
            Return 8
        End If

        Call WriteText(txtObw, 1, Mid(monitor.OccupiedBandwidth, 1, 4) & "Hz", "")
        Return 0
    End Function

    '---------------------------------------------------------------------------------
    '   機能：FSK誤差率測定
    '   引数：mode　(""/CSR) 
    '   返値：0=正常終了、0以外=異常終了
    '---------------------------------------------------------------------------------
    Private Function TestFskErrorProc(ByVal mode As String) As Integer
        ' A mode of "" selects the main set of five boxes, and any other mode selects the BT set.
        ' "CSR" also lowers the nominal deviation. The FSK error alone decides the return value.
        ' The four symbol deviations only mark their boxes as pass, fail or empty.
        Dim monitor As RF014TxMonitor
        Dim monitorEx As New RF014TxMonitorEx
        Dim txtFSK_ERROR As TextBox
        Dim tbPlus3 As TextBox
        Dim tbPlus1 As TextBox
        Dim tbMinus3 As TextBox
        Dim tbMinus1 As TextBox
        Dim strVal As String
        Dim deviation As Double
        Dim pass As Boolean

        If mode = "" Then
            txtFSK_ERROR = txtTestFskError
            tbPlus3 = txtPlus3
            tbPlus1 = txtPlus1
            tbMinus3 = txtMinus3
            tbMinus1 = txtMinus1
        Else
            txtFSK_ERROR = txtTestFskErrorBT
            tbPlus3 = txtPlus3BT
            tbPlus1 = txtPlus1BT
            tbMinus3 = txtMinus3BT
            tbMinus1 = txtMinus1BT
        End If

        ' deviation_G is the nominal deviation for the ±1 symbols, and the ±3 symbols are expected
        ' at three times that. Each window is ±5%. With 315 the ±1 window is 299.25..330.75 and
        ' the ±3 window is 897.75..992.25. With 260 they are 247..273 and 741..819.
        Dim deviation_G As Double = 315        '測定信号変調周波数 2400bpsの340Hzから引き下げ
        If mode = "CSR" Then
            deviation_G = 260
        End If


        Call WriteText(txtFSK_ERROR, 3, "Testing", "検査中")


        '====== Rig設定：送信モード設定  ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Call WriteText(txtFSK_ERROR, 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        '====== Rig設定：周波数設定  ======
        If RF014SetFreq(dblFreqTest) Then
            Call WriteText(txtFSK_ERROR, 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        '====== マイコン設定： Tx設定：  ======
        If _serialIo.SioSendData("AL~TESTFSKERROR" & mode, 1000) <> "OK" Then
            Call WriteText(txtFSK_ERROR, 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        Wait(500)

        '====== 送信  ======
        If TXandWait(1) Then
            Call WriteText(txtFSK_ERROR, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        '====== 標準測定 ======
        If GetMonitorWithAdjustRange3times(monitor, txtFSK_ERROR) Then
            ' The standard and extended measurements each follow their own TXandWait, so the radio
            ' transmits twice in this test.
            Return 5
        End If

        '====== 拡張測定 ======
        If TXandWait(1) Then
            Call WriteText(txtFSK_ERROR, 2, "Transceiver Error", "Transceiver Error")
            Return 6
        End If

        ' The extended monitor supplies the four per-symbol deviations judged below, while
        ' FskError comes from the standard reading.
        If RF014GetTxMonitorEx(monitorEx) Then
            Call WriteText(txtFSK_ERROR, 2, "RF014 Error", "RF014 Error")
            Return 7
        End If

        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            ' Unlike the other procedures, the receive command is sent before any judgement, so
            ' the radio goes back to receive even when the FSK error then fails.
            Call WriteText(txtFSK_ERROR, 2, "Transceiver Error", "")
            Return 8
        End If

        ' FSK誤差率
        pass = True
        ' The limit is 1.9: a value of 1.9 or more fails. The shown value is cut to four
        ' characters, so 1.234 is shown as "1.23%". A failure only clears pass, so every symbol
        ' box below is still filled in.
        If (monitor.FskError) + 0 >= 1.9 Then
            Call WriteText(txtFSK_ERROR, 2, Mid(monitor.FskError + 0, 1, 4) & "%", "")
            pass = False
        Else
            Call WriteText(txtFSK_ERROR, 1, Mid(monitor.FskError + 0, 1, 4) & "%", "")
        End If


        ' Spm+3の測定値取得、
        ' 空測定の場合は "---"を表示
        ' 範囲外の場合は赤字
        If System.Text.RegularExpressions.Regex.IsMatch(monitorEx.Plus3SymbolDeviation.ToString, "[Nn][Aa][Nn]") Then
            ' The regex matches "nan" in any letter case anywhere in the value's text. Such a
            ' reading is shown as "---" in the borderline style, and no window check is made.
            Call WriteText(tbPlus3, 4, "---", "")
        Else
            ' Adding 0.005 before keeping six characters makes the truncation behave like rounding
            ' to two decimals. For example, 944.567 becomes 944.572, shown as "944.57". Val turns
            ' that text back into the number that is compared.
            strVal = Mid(monitorEx.Plus3SymbolDeviation + 0.005, 1, 6)
            deviation = Val(strVal)
            ' With deviation_G 315, 944.57 lies inside 897.75..992.25 and is marked as a pass. A
            ' value at either end of the window also passes.
            If deviation < deviation_G * 3 * 0.95 Or deviation > deviation_G * 3 * 1.05 Then
                Call WriteText(tbPlus3, 2, strVal, "")
            Else
                Call WriteText(tbPlus3, 1, strVal, "")
            End If
        End If

        ' Spm+1の測定値取得、
        ' 空測定の場合は "---"を表示
        ' 範囲外の場合は赤字
        If System.Text.RegularExpressions.Regex.IsMatch(monitorEx.Plus1SymbolDeviation.ToString, "[Nn][Aa][Nn]") Then
            Call WriteText(tbPlus1, 4, "---", "")
        Else
            strVal = Mid(monitorEx.Plus1SymbolDeviation + 0.005, 1, 6)
            deviation = Val(strVal)
            ' This is the ±1 window with no factor of three: with 315, 299.25..330.75.
            If deviation < deviation_G * 0.95 Or deviation > deviation_G * 1.05 Then
                Call WriteText(tbPlus1, 2, strVal, "")
            Else
                Call WriteText(tbPlus1, 1, strVal, "")
            End If
        End If

        ' Smp-1の測定値取得、
        ' 空測定の場合は "---"を表示
        ' 範囲外の場合は赤字
        If System.Text.RegularExpressions.Regex.IsMatch(monitorEx.Minus1SymbolDeviation.ToString, "[Nn][Aa][Nn]") Then
            Call WriteText(tbMinus1, 4, "---", "")
        Else
            ' For negative values, 0.005 is subtracted and seven characters are kept to allow for
            ' the minus sign. For example, -314.876 becomes -314.881, shown as "-314.88".
            strVal = Mid(monitorEx.Minus1SymbolDeviation - 0.005, 1, 7)
            deviation = Val(strVal)
            ' Because the values are negative, the comparisons are reversed. A pass needs -1.05·G
            ' ≤ value ≤ -0.95·G, which with 315 is -330.75..-299.25.
            If deviation > deviation_G * (-0.95) Or deviation < deviation_G * (-1.05) Then
                Call WriteText(tbMinus1, 2, strVal, "")
            Else
                Call WriteText(tbMinus1, 1, strVal, "")
            End If
        End If

        ' Smp-3の測定値取得、
        ' 空測定の場合は "---"を表示
        ' 範囲外の場合は赤字
        If System.Text.RegularExpressions.Regex.IsMatch(monitorEx.Minus3SymbolDeviation.ToString, "[Nn][Aa][Nn]") Then
            Call WriteText(tbMinus3, 4, "---", "")
        Else
            strVal = Mid(monitorEx.Minus3SymbolDeviation - 0.005, 1, 7)
            deviation = Val(strVal)
            ' With deviation_G 315, the -3 symbol window is -992.25..-897.75.
            If deviation > deviation_G * 3 * (-0.95) Or deviation < deviation_G * 3 * (-1.05) Then
                Call WriteText(tbMinus3, 2, strVal, "")
            Else
                Call WriteText(tbMinus3, 1, strVal, "")
            End If
        End If

        ' Code 8 here means the FSK error failed. The same code is used above when the receive
        ' command fails.
        If pass = False Then
            Return 8
        End If
        Return 0
    End Function

    '---------------------------------------------------------------------------------
    '   機能：ACP測定
    '   引数：passLevel　(単位dBm)
    '   返値：0=正常終了、0以外=異常終了
    '---------------------------------------------------------------------------------
    Private Function TestAcpr(ByVal power As Integer, ByVal passLevel As Double) As Integer
        ' power indexes the txtTestAcpr box array and is appended to the command. Instead of
        ' TXandWait, this test sends a separate continuous-transmit command and then waits one
        ' second before measuring.
        Dim acrpUpper As Double
        Dim acrpLower As Double
        Dim txtTestAcp As TextBox = txtTestAcpr(power)
        Dim monitor As RF014TxMonitor
        Dim adjacentChannel As RF014TxAdjacentChannel


        Call WriteText(txtTestAcp, 3, "Testing", "検査中")


        '====== Rig設定：送信モード設定  ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Call WriteText(txtTestAcp, 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        '====== Rig設定：周波数設定  ======
        If RF014SetFreq(dblFreqTest) Then
            Call WriteText(txtTestAcp, 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        '====== マイコン設定： Tx設定  ======
        If _serialIo.SioSendData("AL~TESTACPR" & Trim(power), 1000) <> "OK" Then
            Call WriteText(txtTestAcp, 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        '====== マイコン設定： 連続送信設定  ======
        If _serialIo.SioSendData("AL~TX", 500) <> "OK" Then
            Call WriteText(txtTestAcp, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        Wait(1000)

        '====== 事前測定 ======
        If GetMonitorWithAdjustRange3times(monitor, txtTestAcp) Then
            ' A failed preliminary reading returns 6, the same code as a failing ACPR result
            ' below.
            Return 6
        End If

        '====== ACPR測定 ======
        _lastStatus = RF014Sdk.ExecuteTxAdjacentChannel(deviceHandle, adjacentChannel, AddressOf CallbackFunction)
        ' The SUCCESS branch is empty, so only that status goes on. Any other status shows a range
        ' error and returns 5. CallbackFunction reports progress while the SDK measures.
        Select Case _lastStatus
            Case RF014Status.SUCCESS
            Case Else
                Call WriteText(txtTestAcp, 2, "RF014 Range Error", "")
                Return 5
        End Select


        ' The jig loss is added to both sides. A side fails when its corrected value is at or
        ' above passLevel. For example, with passLevel -60 and a loss of 1.5, a raw -62.3 gives
        ' -60.8 and passes, while a raw -61.0 gives -59.5 and fails.
        acrpUpper = adjacentChannel.UpperAcpr + CType(txtLossTest.Text, Double)
        acrpLower = adjacentChannel.LowerAcpr + CType(txtLossTest.Text, Double)

        '====== 判定 ======
        If acrpUpper >= passLevel _
                Or acrpLower >= passLevel Then

            ' Each side is cut to six characters, upper side first. For example, -60.812 and
            ' -61.204 are shown as "-60.81 : -61.20".
            Call WriteText(txtTestAcp, 2, Mid(acrpUpper, 1, 6) & " : " & Mid(acrpLower, 1, 6), "")
            Return 6
        End If

        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            Call WriteText(txtTestAcp, 2, "Transceiver Error", "Transceiver Error")
            Return 7
        End If

        Call WriteText(txtTestAcp, 1, Mid(acrpUpper, 1, 6) & " : " & Mid(acrpLower, 1, 6), "")

        Return 0
    End Function

    '---------------------------------------------------------------------------------
    '   機能：Harmonics測定
    '   引数：passLevel　(単位dBc)
    '   返値：0=正常終了、0以外=異常終了
    '---------------------------------------------------------------------------------
    Private Function TestHarmonics(ByVal power As Integer, ByVal passLevel As Double) As Integer
        ' The flow matches TestAcpr: continuous transmit, a preliminary reading, then the SDK
        ' harmonics measurement with progress reported through CallbackFunction. passLevel is in
        ' dBc.
        Dim secondRatio As Double
        Dim thirdRatio As Double
        Dim txtHarm As TextBox = txtTestHarm(power)
        Dim monitor As RF014TxMonitor
        Dim harmonics As RF014TxHarmonics

        Call WriteText(txtHarm, 3, "Testing", "検査中")


        '====== Rig設定：送信モード設定  ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Call WriteText(txtHarm, 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        '====== Rig設定：周波数設定  ======
        If RF014SetFreq(dblFreqTest) Then
            Call WriteText(txtHarm, 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        '====== マイコン設定： Tx設定  ======
        If _serialIo.SioSendData("AL~TESTHARM" & Trim(power), 1000) <> "OK" Then
            Call WriteText(txtHarm, 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        '====== マイコン設定： 連続送信設定  ======
        If _serialIo.SioSendData("AL~TX", 500) <> "OK" Then
            Call WriteText(txtHarm, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        Wait(1000)

        '====== 事前測定 ======
        If GetMonitorWithAdjustRange3times(monitor, txtHarm) Then
            Return 6
        End If

        '====== Harmonics測定 ======
        _lastStatus = RF014Sdk.ExecuteTxHarmonics(deviceHandle, harmonics, AddressOf CallbackFunction)
        Select Case _lastStatus
            Case RF014Status.SUCCESS
            Case Else
                Call WriteText(txtHarm, 2, "RF014 Error", "RF014 Error")
                Return 5
        End Select

        ' The ratios are judged as returned, with no txtLossTest correction. A ratio strictly
        ' above passLevel fails, so with passLevel -60 a ratio of -58 fails and exactly -60
        ' passes. ACPR, by contrast, fails at equality.
        secondRatio = harmonics.SecondRatio
        thirdRatio = harmonics.ThirdRatio

        '====== 判定 ======
        If secondRatio > passLevel _
                Or thirdRatio > passLevel Then

            ' Second and third harmonic ratios are shown in that order, each cut to six
            ' characters. A failure returns 10 before the receive command.
            Call WriteText(txtHarm, 2, Mid(secondRatio, 1, 6) & " : " & Mid(thirdRatio, 1, 6), "")
            Return 10
        End If

        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            Call WriteText(txtHarm, 2, "Transceiver Error", "Transceiver Error")
            Return 11
        End If

        Call WriteText(txtHarm, 1, Mid(secondRatio, 1, 6) & " : " & Mid(thirdRatio, 1, 6), "")

        Return 0
    End Function

    ''' <summary>
    ''' Invoke runs setLabelText on the thread that owns the form and waits for it to finish, so the
    ''' label can be updated whichever thread the SDK calls this from. The format pads the rounded
    ''' percentage to three characters, so 7.6 is shown as "  8". The callback always returns 1.
    ''' </summary>
    Private Function CallbackFunction(ByVal progress As Double) As Integer
        ' progress [%]
        Me.Invoke(New Action(Of Label, String)(AddressOf setLabelText), Label1, String.Format("測定中({0,3:F0} %)", progress))
        Return 1
    End Function

    Private Sub setLabelText(ByVal label As Label, ByVal text As String)
        label.Text = text
    End Sub

    ''' <summary>
    ''' The generator sends a signal at SG_Lv on the test frequency. Ten polls must each see "1" as
    ''' the first character of the reply. The output is then switched off, and after a one-second
    ''' settle ten more polls must each see "0". Both kinds of failure return 4 and are told apart
    ''' only by the message.
    ''' </summary>
    Private Function TestSQLproc(ByVal SG_Lv As Double) As Integer
        Dim i As Integer
        Dim txtSql As TextBox = txtTestSql

        Call WriteText(txtSql, 3, "Testing", "検査中")


        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("", 1000) <> "OK" Then
            Call WriteText(txtSql, 2, "Transceiver Error", "Transceiver Error")
            Return 1
        End If

        '====== SG設定：信号出力ON ======
        If RF014SetRfCombo(SG_Lv _
                , dblFreqTest _
                , RF014BbType.T98Fsk4ContPn9 _
                , RF014RfOutMode.Cw) Then
            Call WriteText(txtSql, 2, "RF014 Error", "RF014 Error")
            Return 3
        End If

        ' The generator output is given 500 ms to settle before polling starts, so the open check
        ' takes at least 1.5 s in all.
        Wait(500)

        '====== 開放判定 ======
        For i = 10 To 1 Step -1
            ' The loop counter only counts polls. Each of the ten rounds waits 100 ms and then
            ' needs a fresh reply, so a single wrong reply ends the test.
            Wait(100)
            ' strRx is not declared in this method, so each poll overwrites a value held by the
            ' form.
            strRx = _serialIo.SioSendData("", 1000)
            If Mid(strRx, 1, 1) <> "1" Then
                Call WriteText(txtSql, 2, "NG(Not open)", "")
                ' This failure path switches the rig back to its transmit-test mode without
                ' checking the result, so an error from that call is not reported.
                RF014SetMode(RF014Mode.TxTest)     'Rxをオフにするためモード設定でRx停止
                Return 4
            End If
        Next

        '====== SG設定：信号出力OFF ======
        If RF014SetRfCombo(SG_Lv _
                , dblFreqTest _
                , RF014BbType.T98Fsk4ContPn9 _
                , RF014RfOutMode.Off) Then
            Call WriteText(txtSql, 2, "RF014 Error", "RF014 Error")
            Return 5
        End If

        '====== 閉鎖確認 ======
        Wait(1000)
        ' The close check runs only after the generator output has been switched off and the
        ' one-second settle has passed.
        For i = 10 To 1 Step -1
            Wait(100)
            strRx = _serialIo.SioSendData("", 1000)
            If Mid(strRx, 1, 1) <> "0" Then
                Call WriteText(txtSql, 2, "NG(Not close)", "")
                RF014SetMode(RF014Mode.TxTest)     'Rxをオフにするためモード設定でRx停止
                Return 4
            End If
        Next


        '====== Rig設定： 送信モード設定 ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Call WriteText(txtSql, 2, "RF014 Error", "RF014 Error")
            Return 6
        End If

        Call WriteText(txtSql, 1, "OK", "")
        Return 0
    End Function

    ''' <summary>
    ''' The second character of the reply must equal SmeterPass at SG_Lv0, then "0" at SG_Lv1, with
    ''' the output still on in Cw mode. Mid returns one character, so a match is only possible for
    ''' SmeterPass from 0 to 9. Both generator failures return 3.
    ''' </summary>
    Private Function TestSMTproc(ByVal SG_Lv0 As Double, ByVal SmeterPass As Integer, ByVal SG_Lv1 As Double) As Integer
        Dim i As Integer
        Dim txtSmt As TextBox = txtTestSmt

        Call WriteText(txtSmt, 3, "Testing", "検査中")


        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("", 1000) <> "OK" Then
            Call WriteText(txtSmt, 2, "Transceiver Error", "Transceiver Error")
            Return 1
        End If

        '====== S設定：信号出力ON ======
        If RF014SetRfCombo(SG_Lv0 _
                , dblFreqTest _
                , RF014BbType.T98Fsk4ContPn9 _
                , RF014RfOutMode.Cw) Then
            Call WriteText(txtSmt, 2, "RF014 Error", "RF014 Error")
            Return 3
        End If

        Wait(500)

        '====== 開放判定 ======
        For i = 10 To 1 Step -1
            Wait(100)
            strRx = _serialIo.SioSendData("", 1000)
            ' CStr turns SmeterPass into the digit it is compared with. For example, SmeterPass 5
            ' needs the second character of the reply to be "5" on all ten polls.
            If Mid(strRx, 2, 1) <> CStr(SmeterPass) Then
                Call WriteText(txtSmt, 2, "NG(Lv." & SmeterPass & " test)", "")
                RF014SetMode(RF014Mode.TxTest)     'Rxをオフにするためモード設定でRx停止
                Return 4
            End If
        Next

        '====== SG設定：信号出力 ======
        If RF014SetRfCombo(SG_Lv1 _
                , dblFreqTest _
                , RF014BbType.T98Fsk4ContPn9 _
                , RF014RfOutMode.Cw) Then
            Call WriteText(txtSmt, 2, "RF014 Error", "RF014 Error")
            Return 3
        End If

        Wait(500)

        '====== 開放判定 ======
        For i = 10 To 1 Step -1
            Wait(100)
            strRx = _serialIo.SioSendData("", 1000)
            If Mid(strRx, 2, 1) <> "0" Then
                Call WriteText(txtSmt, 2, "NG(Lv.0 test)", "")
                RF014SetMode(RF014Mode.TxTest)     'Rxをオフにするためモード設定でRx停止
                Return 4
            End If
        Next


        '====== Rig設定： 送信モード設定 ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Call WriteText(txtSmt, 2, "RF014 Error", "RF014 Error")
            Return 6
        End If

        Call WriteText(txtSmt, 1, "OK", "")
        Return 0
    End Function


    ''' <summary>
    ''' This is the same two-stage check as TestSMTproc, but on the fourth character of the reply.
    ''' That character must be "C" with the generator on at SG_Lv0, and "0" after the output is
    ''' switched off. SG_Lv1 is still passed to that second call.
    ''' </summary>
    Private Function TestSMT2proc(ByVal SG_Lv0 As Double, ByVal SmeterPass As Integer, ByVal SG_Lv1 As Double) As Integer
        Dim i As Integer
        Dim txtSmt2 As TextBox = txtTestSmt2

        Call WriteText(txtSmt2, 3, "Testing", "検査中")


        '====== マイコン設定： Rx設定  ======
        If _serialIo.SioSendData("", 1000) <> "OK" Then
            Call WriteText(txtSmt2, 2, "Transceiver Error", "Transceiver Error")
            Return 1
        End If

        '====== S設定：信号出力 ======
        If RF014SetRfCombo(SG_Lv0 _
                , dblFreqTest _
                , RF014BbType.T98Fsk4ContPn9 _
                , RF014RfOutMode.Cw) Then
            Call WriteText(txtSmt2, 2, "RF014 Error", "RF014 Error")
            Return 3
        End If

        Wait(500)

        '====== 開放判定 ======
        For i = 10 To 1 Step -1
            Wait(100)
            strRx = _serialIo.SioSendData("", 1000)
            ' The fourth character must be "C" on all ten polls. The first wrong reply ends the
            ' test with code 4.
            If Mid(strRx, 4, 1) <> "C" Then
                Call WriteText(txtSmt2, 2, "NG(Lv.12 test)", "")
                RF014SetMode(RF014Mode.TxTest)     'Rxをオフにするためモード設定でRx停止
                Return 4
            End If
        Next

        '====== SG設定：信号出力 ======
        If RF014SetRfCombo(SG_Lv1 _
                , dblFreqTest _
                , RF014BbType.T98Fsk4ContPn9 _
                , RF014RfOutMode.Off) Then
            Call WriteText(txtSmt2, 2, "RF014 Error", "RF014 Error")
            Return 3
        End If

        Wait(500)

        '====== 開放判定 ======
        For i = 10 To 1 Step -1
            Wait(100)
            strRx = _serialIo.SioSendData("", 1000)
            ' The output is off at this stage, so each poll must find "0" in the fourth position.
            If Mid(strRx, 4, 1) <> "0" Then
                Call WriteText(txtSmt2, 2, "NG(Lv.0 test)", "")
                RF014SetMode(RF014Mode.TxTest)     'Rxをオフにするためモード設定でRx停止
                Return 4
            End If
        Next


        '====== Rig設定： 送信モード設定 ======
        If RF014SetMode(RF014Mode.TxTest) Then
            Call WriteText(txtSmt2, 2, "RF014 Error", "RF014 Error")
            Return 6
        End If

        Call WriteText(txtSmt2, 1, "OK", "")
        Return 0
    End Function

#End Region


End Class
