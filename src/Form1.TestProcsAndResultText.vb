' Runs receiver checks on a transceiver reached through _serialIo while the RF014 routines set the
' RF signal fed to it, and shows each outcome in a result text box. Each test procedure sends a
' start command that must answer "OK", configures RF014, pauses with Wait, polls the transceiver
' and judges the replies against limits picked from the model radio buttons. Each returns 0 on
' pass or a numbered failure code, and most failure paths after RF014 setup put RF014 back in
' TxTest mode first. The procedures share strRx, dblFreqTest and strLastValidBerString with the
' rest of the form, and all screen output goes through WriteText so it works from any thread.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks the carrier-sense reply: after "AL~TESTCS" is accepted and RF014 sends a CW carrier
    ''' at SG_Lv on dblFreqTest, ten "AL~SDSMTCS" polls must all carry the model's expected digit in
    ''' their third character, and listed models then repeat the check at low gain. Returns 0 on
    ''' pass, 1 for a rejected command or bad version reply, 3 for RF014 setup failure, 4 for a
    ''' wrong reading and 6 if RF014 cannot be returned to TxTest.
    ''' </summary>
    Private Function TestCSproc(ByVal SG_Lv As Double) As Integer
        Dim i As Integer
        With txtTestCS
            WriteText(txtTestCS, 3, "Testing", "検査中")

            ' No RF014 reset is needed on this path, since RF014 has not been changed yet.
            If _serialIo.SioSendData("AL~TESTCS", 1000) <> "OK" Then
                WriteText(txtTestCS, 2, "Transceiver Error", "Transceiver Error")
                Return 1
            End If

            If RF014SetRfCombo(SG_Lv, dblFreqTest, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Cw) <> 0 Then
                WriteText(txtTestCS, 2, "RF014 Error", "RF014 Error")
                Return (3)
            End If
            ' Lets the transceiver settle on the carrier before the first poll.
            Wait(500)

            ' DPX1 and DPX2 must report "1" in the third character, all other models "2". A single
            ' mismatch fails at once, and a reply shorter than three characters gives an empty Mid
            ' result and so also fails.
            For i = 10 To 1 Step -1
                Wait(100)
                strRx = _serialIo.SioSendData("AL~SDSMTCS", 1000)
                If rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Then
                    If Mid(strRx, 3, 1) <> "1" Then
                        WriteText(txtTestCS, 2, "NG Nml(" & strRx & ")", "")
                        ' The RF014SetMode result is not checked on error paths like this one;
                        ' code 4 is returned either way.
                        RF014SetMode(RF014Mode.TxTest)
                        Return (4)
                    End If
                Else
                    If Mid(strRx, 3, 1) <> "2" Then
                        WriteText(txtTestCS, 2, "NG Nml(" & strRx & ")", "")
                        RF014SetMode(RF014Mode.TxTest)
                        Return (4)
                    End If
                End If
            Next i

            ' Only these models run the second, low-gain stage; all others go straight to the
            ' final RF014 reset.
            If rdoModelS70.Checked = True Or rdoModelS71.Checked = True _
            Or rdoModelBU70D.Checked = True _
            Or rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True _
            Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Then

                strRx = _serialIo.SioSendData("AL~VER", 200)
                ' The reply must start with "ver " including the space, or the test ends with code
                ' 1.
                If Mid(strRx, 1, 4) <> "ver " Then
                    WriteText(txtTestCS, 2, "Version Error", "")
                    RF014SetMode(RF014Mode.TxTest)
                    Return (1)
                End If

                Dim iVer As Integer
                ' Joins the 5th character, characters 7–8 and characters 10–12 into one number.
                ' For example "ver 4.01.4" gives "4" & "01" & "4" = 4014, since Mid past the end
                ' returns only what exists.
                iVer = CType(Val(Mid(strRx, 5, 1) & Mid(strRx, 7, 2) & Mid(strRx, 10, 3)), Integer)

                If _serialIo.SioSendData("AL~TESTGAIN1", 1000) <> "OK" Then
                    WriteText(txtTestCS, 2, "Transceiver Error", "Transceiver Error")
                    RF014SetMode(RF014Mode.TxTest)
                    Return (1)
                End If
                WriteText(txtTestCS, 3, "Low gain test", "ゲイン変更で検査")
                ' Longer settling time than the first stage, after the gain change.
                Wait(1000)
                For i = 10 To 1 Step -1
                    Wait(100)
                    strRx = _serialIo.SioSendData("AL~SDSMTCS", 1000)
                    ' A number of 4014 or more needs "6" in the third character, a lower one needs
                    ' "0"; the example above takes the "6" branch.
                    If iVer >= 4014 Then
                        If Mid(strRx, 3, 1) <> "6" Then
                            WriteText(txtTestCS, 2, "NG Gain(" & strRx & ")", "")
                            RF014SetMode(RF014Mode.TxTest)
                            Return (4)
                        End If
                    Else
                        If Mid(strRx, 3, 1) <> "0" Then
                            WriteText(txtTestCS, 2, "NG Gain(" & strRx & ")", "")
                            RF014SetMode(RF014Mode.TxTest)
                            Return (4)
                        End If
                    End If
                Next i
            End If

            ' Reached only when every poll passed, and leaves RF014 in TxTest mode for the next
            ' test.
            If RF014SetMode(RF014Mode.TxTest) <> 0 Then
                WriteText(txtTestCS, 2, "RF014 Error", "RF014 Error")
                Return (6)
            End If
            WriteText(txtTestCS, 1, "OK", "")

        End With
        Return (0)
    End Function

    ''' <summary>
    ''' Checks AGC in two steps: at SG_Lv0 the first reply character must be "0" on ten polls, then
    ''' at SG_Lv1 fifty consecutive "AL~BER" readings must each be 0. Codes match TestCSproc: 1
    ''' rejected command, 3 RF014 setup, 4 failed reading, 6 final reset failure, 0 pass.
    ''' </summary>
    Private Function TestAGCproc(ByVal SG_Lv0 As Double, ByVal SG_Lv1 As Double) As Integer
        Dim i, j As Integer
        With txtTestAgc
            WriteText(txtTestAgc, 3, "Testing", "検査中")

            If _serialIo.SioSendData("AL~TESTAGC", 1000) <> "OK" Then
                WriteText(txtTestAgc, 2, "Transceiver Error", "Transceiver Error")
                Return 1
            End If

            ' Uses modulated output, unlike the CW carrier in TestCSproc.
            If RF014SetRfCombo(SG_Lv0, dblFreqTest, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Mod) <> 0 Then
                WriteText(txtTestAgc, 2, "RF014 Error", "RF014 Error")
                Return 3
            End If
            WriteText(txtTestAgc, 3, "Test(" & SG_Lv0 & "dB)", "検査中(" & SG_Lv0 & "dB)")
            Wait(1000)

            For i = 10 To 1 Step -1
                Wait(100)
                strRx = _serialIo.SioSendData("AL~SDSMTCS", 1000)
                ' Only the first character is judged; an empty reply gives "" and fails.
                If Mid(strRx, 1, 1) <> "0" Then
                    WriteText(txtTestAgc, 2, "NG(not close)", "")
                    RF014SetMode(RF014Mode.TxTest)
                    Return (4)
                End If
            Next i

            If RF014SetRfCombo(SG_Lv1, dblFreqTest, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Mod) <> 0 Then
                WriteText(txtTestAgc, 2, "RF014 Error", "")
                Return (3)
            End If
            WriteText(txtTestAgc, 3, "Test(" & SG_Lv1 & "dB)", "検査中(" & SG_Lv1 & "dB)")
            ' Three one-second waits give three seconds of settling at SG_Lv1 before counting
            ' starts.
            Wait(1000)
            Wait(1000)
            Wait(1000)
            ' j holds the retries left: two nonzero readings may restart the count, and a third
            ' ends the test with code 4.
            j = 2
            For i = 50 To 1 Step -1
                Wait(100)
                strRx = _serialIo.SioSendData("AL~BER", 1000)
                ' An empty reply is shown as a transceiver error and "OOS" as out of sync. Both
                ' end the test at once, with no retry.
                If strRx = "OOS" OrElse strRx = "" Then
                    WriteText(txtTestAgc, 2, If(strRx = "", "Transceiver Error", "Out of sync"), "")
                    RF014SetMode(RF014Mode.TxTest)
                    Return (4)
                End If

                ' Only the first six characters of the reply are read as the error value. A reply
                ' with no leading number reads as 0; no reply at all fails above.
                If Val(Mid(strRx, 1, 6)) <> 0 Then
                    If j = 0 Then
                        WriteText(txtTestAgc, 2, "NG(Not 0%)", "")
                        RF014SetMode(RF014Mode.TxTest)
                        Return (4)
                    Else
                        WriteText(txtTestAgc, 3, "Wait for retry", "リトライ待機中")
                        j = j - 1
                        Wait(1000)
                        ' Setting i to 51 makes Next i step back to 50, so the count of fifty
                        ' starts over. Example: a nonzero reading at i = 20 with j = 2 sets j to
                        ' 1, shows [51] once, then runs 50 more readings.
                        i = 51
                    End If
                End If
                ' Shows the count after each reading, so the box counts down from [50] to [1].
                WriteText(txtTestAgc, 3, "Test(" & SG_Lv1 & "dB)" & "[" & i & "]", "検査中(" & SG_Lv1 & "dB)" & "[" & i & "]")
            Next i

            If RF014SetMode(RF014Mode.TxTest) <> 0 Then
                WriteText(txtTestAgc, 2, "RF014 Error", "")
                Return (6)
            End If
            WriteText(txtTestAgc, 1, "OK", "")
        End With
        Return (0)
    End Function

    ''' <summary>
    ''' Measures audio output. After "AL~TEST1KHZ" is accepted, RF014 output is switched off, one
    ''' receive-monitor reading is taken and RF014 goes back to TxTest; the audio level is then
    ''' converted to a power value and judged against a model limit. Returns 3 for RF014 setup, 4
    ''' for the monitor read, 5 if TxTest cannot be restored, 6 below limit, 0 on pass.
    ''' </summary>
    Private Function Test1kHzProc() As Integer
        Dim RxMonitor As RF014RxMonitor
        Dim lit As Double

        With txtTest1KHZ
            WriteText(txtTest1KHZ, 3, "Testing", "検査中")

            If _serialIo.SioSendData("AL~TEST1KHZ", 1000) <> "OK" Then
                WriteText(txtTest1KHZ, 2, "Transceiver Error", "Transceiver Error")
                Return 1
            End If

            If RF014SetRfCombo(0, dblFreqTest, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Off) <> 0 Then
                WriteText(txtTest1KHZ, 2, "RF014 Error", "")
                Return (3)
            End If
            Wait(1000)

            ' RxMonitor is used below only when this call returns 0; otherwise the test ends here.
            If RF014GetRxMonitor(RxMonitor) <> 0 Then
                WriteText(txtTest1KHZ, 2, "RF014 Error", "")
                RF014SetMode(RF014Mode.TxTest)
                Return (4)
            End If

            ' RF014 is restored before judging, so the code 6 limit failures below need no reset
            ' of their own.
            If RF014SetMode(RF014Mode.TxTest) <> 0 Then
                WriteText(txtTest1KHZ, 2, "RF014 Error", "")
                Return (5)
            End If

            ' Converts the level from dB to a linear ratio and scales it by 75. For example a
            ' level of 7 gives 10^0.7 ≈ 5.01, and 5.01 × 75 ≈ 376, which passes the 350 limit but
            ' fails the 2000 one.
            lit = 10 ^ (RxMonitor.RxAfLevel / 10)
            lit = lit * 75

            ' Limits are 350 for these models, 300 for DPX1 and DPX2, and 2000 for any other
            ' model, including when no listed button is checked.
            If rdoModelS70.Checked = True Or rdoModelS71.Checked = True _
            Or rdoModelBU70D.Checked = True _
            Or rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True _
            Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Then
                If lit < 350 Then
                    ' Only the whole part of the number is shown, so decimals are cut rather than
                    ' rounded.
                    WriteText(txtTest1KHZ, 2, Int(lit) & "mW", "")
                    Return (6)
                End If
                WriteText(txtTest1KHZ, 1, Int(lit) & "mW", "")
            ElseIf rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Then
                If lit < 300 Then
                    WriteText(txtTest1KHZ, 2, Int(lit) & "mW", "")
                    Return (6)
                End If
                WriteText(txtTest1KHZ, 1, Int(lit) & "mW", "")
            Else
                If lit < 2000 Then
                    WriteText(txtTest1KHZ, 2, Int(lit) & "mW", "")
                    Return (6)
                End If
                WriteText(txtTest1KHZ, 1, Int(lit) & "mW", "")
            End If

        End With
        Return (0)
    End Function

    ''' <summary>
    ''' Measures receive sensitivity. After an optional custom baseband upload and a box-specific
    ''' start command, RF014 sends a modulated signal at SG_Lv on freq, and three "AL~BER" readings
    ''' are averaged and passed with SG_Lv to calc_sens. That value is judged against a model limit.
    ''' Returns 1 for setup command failures, 3 RF014 setup, 4 bad reading, 7 and 8 for RF014
    ''' shutdown, 9 at or over limit, 0 pass.
    ''' </summary>
    Private Function TestBERproc(ByVal SG_Lv As Double, ByVal txtBox As TextBox, ByVal freq As Double) As Integer
        Dim i As Integer
        Dim dbl As Double

        ' A failed WriteCustomBasebandData shows a missing-file message and returns 1 before
        ' anything is sent to the transceiver.
        If useCustomeBaseband = True Then
            If WriteCustomBasebandData() <> 0 Then
                WriteText(txtBox, 2, "ファイル不在", "")
                Return 1
            End If
        End If

        WriteText(txtBox, 3, "Testing", "検査中")



        ' The start command is chosen by comparing box names; a box matching none of these sends
        ' no command and the test goes on.
        If txtBox.Name = txtX100ber.Name Then
            If _serialIo.SioSendData("AL~TESTBER", 1000) <> "OK" Then
                WriteText(txtBox, 2, "Transceiver Error", "Transceiver Error")
                Return 1
            End If
        ElseIf txtBox.Name = txtAdjBERbt.Name Or txtBox.Name = txtTestBERbt.Name Then
            If _serialIo.SioSendData("AL~TESTBERBT", 1000) <> "OK" Then
                WriteText(txtBox, 2, "Transceiver Error", "Transceiver Error")
                Return 1
            End If
        ElseIf txtBox.Name = txtAdjBER.Name Or txtBox.Name = txtTestBER.Name Or txtBox.Name = txtTestBER26V.Name Then
            If _serialIo.SioSendData("AL~TESTBER", 1000) <> "OK" Then
                WriteText(txtBox, 2, "Transceiver Error", "Transceiver Error")
                Return 1
            End If
        Else

        End If

        ' The model string must equal "XESTJR2 " exactly, trailing space included, or STJRT must
        ' be selected; then "AL~FORMAT1" must also be accepted.
        If strModel = "XESTJR2 " Or rdoModelSTJRT.Checked = True Then
            If _serialIo.SioSendData("AL~FORMAT1", 1000) <> "OK" Then
                WriteText(txtBox, 2, "4800bps mode transition Error", "4800bpsモードへの変更が失敗しました")
                Return 1
            End If
        End If
        Wait(500)

        Dim FinalBerSG_Lv As Double
        FinalBerSG_Lv = SG_Lv


        ' For txtX100ber this procedure never touches RF014, here or on the error and shutdown
        ' paths below, so readings are taken with whatever RF014 state already exists.
        If txtBox.Name = txtX100ber.Name Then
            'Nothing
        Else
            If useCustomeBaseband = True Then
                If RF014SetRfCombo(FinalBerSG_Lv, freq, RF014BbType.Custom, RF014RfOutMode.Mod) <> 0 Then
                    WriteText(txtBox, 2, "RF014 Error", "")
                    Return (3)
                End If
            Else
                ' Without custom baseband, chkX100berQPSK picks T61ContPn9, and otherwise
                ' T98Fsk4ContPn9 is used.
                If chkX100berQPSK.Checked = True Then
                    If RF014SetRfCombo(FinalBerSG_Lv, freq, RF014BbType.T61ContPn9, RF014RfOutMode.Mod) <> 0 Then
                        WriteText(txtBox, 2, "RF014 Error", "")
                        Return (3)
                    End If
                Else
                    If RF014SetRfCombo(FinalBerSG_Lv, freq, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Mod) <> 0 Then
                        WriteText(txtBox, 2, "RF014 Error", "")
                        Return (3)
                    End If
                End If
            End If
        End If

        WriteText(txtBox, 3, "Test(" & FinalBerSG_Lv & "dB)", "検査中(" & FinalBerSG_Lv & "dB)")

        ' Two seconds of settling before the first reading.
        Wait(1000)
        Wait(1000)

        ' Cleared here so that after the loop it holds only this run's replies, each followed by a
        ' comma, e.g. "0.12,0.10,0.11,". A failed reading leaves only the replies collected before
        ' it.
        strLastValidBerString = ""
        ' Three readings one second apart; any "OOS" or empty reply stops the test with code 4 at
        ' once.
        For i = 3 To 1 Step -1
            Wait(1000)
            strRx = _serialIo.SioSendData("AL~BER", 1000)
            If strRx = "OOS" OrElse strRx = "" Then
                WriteText(txtBox, 2, If(strRx = "", "Transceiver Error", "Out of sync"), "")
                If txtBox.Name = txtX100ber.Name Then
                    'Nothing
                Else
                    RF014SetMode(RF014Mode.TxTest)
                End If
                Return (4)
            End If
            ' dbl starts at 0 from its declaration and adds the number read from the first six
            ' characters of each reply; a reply with no leading number adds 0.
            dbl = dbl + Val(Mid(strRx, 1, 6))

            strLastValidBerString = strLastValidBerString & strRx & ","

        Next i

        If txtBox.Name = txtX100ber.Name Then
            'Nothing
        Else
            ' Switches RF output off using dblFreqTest rather than freq, with SG_Lv as the level.
            If RF014SetRfCombo(SG_Lv, dblFreqTest, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Off) <> 0 Then
                WriteText(txtBox, 2, "RF014 Error", "")
                Return (7)
            End If

            If RF014SetMode(RF014Mode.TxTest) <> 0 Then
                WriteText(txtBox, 2, "RF014 Error", "")
                Return (8)
            End If

        End If


        Dim Sens As Double
        ' The average of the three readings goes to calc_sens; for example, readings 0.5, 1.0 and
        ' 1.5 sum to 3.0 and pass 1.0.
        Sens = calc_sens(SG_Lv, dbl / 3)
        ' The 26V box has its own limits: -3 for DC46, BU60D and BU61D, and 0 for every other
        ' model.
        If txtBox.Name = txtTestBER26V.Name Then
            If rdoModelDC46.Checked = True Or rdoModelBU60D.Checked = True Or rdoModelBU61D.Checked = True Then
                If Sens >= -3 Then
                    WriteText(txtBox, 2, Sens & "dB", "")
                    Return (9)
                End If
            Else
                If Sens >= 0 Then
                    WriteText(txtBox, 2, Sens & "dB", "")
                    Return (9)
                End If
            End If
        Else
            ' Otherwise the limit is -5, -7 or -3 by model group, and a model in none of the
            ' groups has no limit and always passes. The test is >=, so a value exactly at the
            ' limit fails.
            If rdoModelS70.Checked = True Or rdoModelS71.Checked = True _
            Or rdoModelBU70D.Checked = True Or rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Then
                If Sens >= -5 Then
                    WriteText(txtBox, 2, Sens & "dB", "")
                    Return (9)
                End If
            ElseIf rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True _
            Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Then
                If Sens >= -7 Then
                    WriteText(txtBox, 2, Sens & "dB", "")
                    Return (9)
                End If
            ElseIf rdoModelM60.Checked = True Or rdoModelM61.Checked = True _
            Or rdoModelM62.Checked = True Or rdoModelDC15.Checked = True _
            Or rdoModelDC46.Checked = True Or rdoModelBU60D.Checked = True _
            Or rdoModelBU61D.Checked = True Then
                If Sens >= -3 Then
                    WriteText(txtBox, 2, Sens & "dB", "")
                    Return (9)
                End If
            End If
        End If
        ' Reaching here means a pass, shown with mode 1.
        WriteText(txtBox, 1, Sens & "dB", "")
        Return (0)
    End Function

    ''' <summary>
    ''' Stopping the timer on its first tick is what ends the loop in Wait.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Pauses for TimeVal milliseconds without freezing the form. It starts Timer1 and pumps
    ''' messages with Application.DoEvents until Timer1_Tick disables the timer, so other events
    ''' such as button clicks can run during the wait. Always returns 0.
    ''' </summary>
    Function Wait(ByVal TimeVal As Integer) As Integer
        Timer1.Interval = TimeVal
        Timer1.Enabled = True
        While Timer1.Enabled = True
            Application.DoEvents()
        End While
        Return (0)
    End Function

    Private Sub cmbCHadj_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCHadj.SelectedIndexChanged
        ' Reads up to ten characters from the eighth onward and scales them to Hz; "429.175" there
        ' gives 429,175,000, and text with no number at that spot gives 0.
        dblFreqAdj = Val(Mid(cmbCHadj.Text, 8, 10)) * 1000000
    End Sub

    Private Sub cmbCHtest_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbCHtest.SelectedIndexChanged
        ' Same parsing for the test channel. dblFreqTest is the frequency used by the CS, AGC and
        ' 1 kHz tests and by the BER shutdown.
        dblFreqTest = Val(Mid(cmbCHtest.Text, 8, 10)) * 1000000
    End Sub

    ''' <summary>
    ''' Sets every adjustment check box to val in one call, e.g. True to select all and False to
    ''' clear all.
    ''' </summary>
    Private Sub CheckAllAdjItem(ByVal val As Boolean)
        chkAdjFreq2.Checked = val
        chkAdjFreq.Checked = val
        chkAdjPow(2).Checked = val
        chkAdjPow(1).Checked = val
        chkAdjPow(0).Checked = val
        chkAdjDev2.Checked = val
        chkAdjDev.Checked = val
        chkAdjAGCstart.Checked = val
        chkAdjAGCstop.Checked = val
        chkAdjSql1.Checked = val
        chkAdjSql9.Checked = val
        chkAdjCS.Checked = val
        chkAdjCSopp.Checked = val
        chkAdjSmt1.Checked = val
        chkAdjSmt3.Checked = val
        chkAdjSmt21.Checked = val
        chkAdjSmt212.Checked = val
        chkAdjSens.Checked = val
        chkAdjBatt1.Checked = val
        chkAdjBatt2.Checked = val
        chkAdjBER.Checked = val

        chkAdjVox.Checked = val
        chkAdjBERbt.Checked = val
        chkAdjDevBT.Checked = val

    End Sub

    ''' <summary>
    ''' Same as CheckAllAdjItem, for the normal test check boxes.
    ''' </summary>
    Private Sub CheckNormalTestItem(ByVal val As Boolean)
        chkTestTemp.Checked = val
        chkTestFreq.Checked = val
        chkTestPow(2).Checked = val
        chkTestPow(1).Checked = val
        chkTestPow(0).Checked = val
        chkTestDev2.Checked = val
        chkTestDev.Checked = val
        chkTestSql.Checked = val
        chkTestSmt.Checked = val
        chkTestSmt2.Checked = val
        chkTestCS.Checked = val
        chkTestBER.Checked = val
        chkTest1KHZ.Checked = val
        chkTestBatt.Checked = val
        chkTestCurrent.Checked = val
        chkTestAgc.Checked = val
        chkTestFskError.Checked = val
        chkTestFreq2.Checked = val
        chkTestBERbt.Checked = val
        chkTestDevBT.Checked = val
        chkTestFskErrorBT.Checked = val
    End Sub

    ''' <summary>
    ''' Same as CheckAllAdjItem, for this group of extended test check boxes.
    ''' </summary>
    Private Sub CheckExtTestItem(ByVal val As Boolean)
        chkTestObw.Checked = val
        chkTestAcpr(2).Checked = val
        chkTestAcpr(1).Checked = val
        chkTestAcpr(0).Checked = val
        chkTestHarm(2).Checked = val
        chkTestHarm(1).Checked = val
        chkTestHarm(0).Checked = val

    End Sub

    ''' <summary>
    ''' Parameterless delegate that wraps the lambdas WriteText passes to Invoke.
    ''' </summary>
    Delegate Sub RunHandler()

    ''' <summary>
    ''' Writes a result to a text box and colours it by mode: 0 black on white, 1 white on blue, 2
    ''' white on red, 3 white on green, 4 black on orange; any other mode keeps the current colours.
    ''' str1 is shown only when chkJapanese is checked and str1 is not empty, otherwise str0.
    ''' </summary>
    Private Sub WriteText(ByVal txt As TextBox, ByVal mode As Integer, ByVal str0 As String, ByVal str1 As String)
        ' From another thread, each property change is marshalled to the UI thread with its own
        ' Invoke call, and each call waits until the UI thread has run it.
        If txt.InvokeRequired Then
            If chkJapanese.Checked = False Or str1 = "" Then
                Invoke(New RunHandler(Sub() txt.Text = str0))
            Else
                Invoke(New RunHandler(Sub() txt.Text = str1))
            End If

            If mode = 0 Then
                Invoke(New RunHandler(Sub() txt.BackColor = Color.White))
                Invoke(New RunHandler(Sub() txt.ForeColor = Color.Black))

            ElseIf mode = 1 Then
                Invoke(New RunHandler(Sub() txt.BackColor = Color.Blue))
                Invoke(New RunHandler(Sub() txt.ForeColor = Color.White))

            ElseIf mode = 2 Then
                Invoke(New RunHandler(Sub() txt.BackColor = Color.Red))
                Invoke(New RunHandler(Sub() txt.ForeColor = Color.White))

            ElseIf mode = 3 Then
                Invoke(New RunHandler(Sub() txt.BackColor = Color.Green))
                Invoke(New RunHandler(Sub() txt.ForeColor = Color.White))

            ElseIf mode = 4 Then
                Invoke(New RunHandler(Sub() txt.BackColor = Color.Orange))
                Invoke(New RunHandler(Sub() txt.ForeColor = Color.Black))

            End If

        Else
            If chkJapanese.Checked = False Or str1 = "" Then
                txt.Text = str0
            Else
                txt.Text = str1
            End If


            If mode = 0 Then
                txt.BackColor = Color.White
                txt.ForeColor = Color.Black

            ElseIf mode = 1 Then
                txt.BackColor = Color.Blue
                txt.ForeColor = Color.White
            ElseIf mode = 2 Then
                txt.BackColor = Color.Red
                txt.ForeColor = Color.White
            ElseIf mode = 3 Then
                txt.BackColor = Color.Green
                txt.ForeColor = Color.White
            ElseIf mode = 4 Then
                txt.BackColor = Color.Orange
                txt.ForeColor = Color.Black
            End If

        End If
    End Sub

    ''' <summary>
    ''' Resets every adjustment and test result box, plus the progress and MAC address boxes, to
    ''' empty text with mode 0 colours.
    ''' </summary>
    Private Sub btnClearTextbox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        WriteText(txtProgress, 0, "", "")
        WriteText(txtAdjFreq, 0, "", "")
        WriteText(txtAdjPow(0), 0, "", "")
        WriteText(txtAdjPow(1), 0, "", "")
        WriteText(txtAdjPow(2), 0, "", "")
        WriteText(txtAdjDev, 0, "", "")
        WriteText(txtAdjAGCstart, 0, "", "")
        WriteText(txtAdjAGCstop, 0, "", "")
        WriteText(txtAdjSql1, 0, "", "")
        WriteText(txtAdjSql9, 0, "", "")
        WriteText(txtAdjCS, 0, "", "")
        WriteText(txtAdjCSopp, 0, "", "")
        WriteText(txtAdjSmt1, 0, "", "")
        WriteText(txtAdjSmt3, 0, "", "")
        WriteText(txtAdjSmt21, 0, "", "")
        WriteText(txtAdjSmt212, 0, "", "")
        WriteText(txtAdjSens, 0, "", "")
        WriteText(txtAdjBatt1, 0, "", "")
        WriteText(txtAdjBatt2, 0, "", "")
        WriteText(txtAdjBER, 0, "", "")
        WriteText(txtAdjFreq2, 0, "", "")
        WriteText(txtAdjDev2, 0, "", "")
        WriteText(txtAdjVox, 0, "", "")

        WriteText(txtAdjBERbt, 0, "", "")
        WriteText(txtAdjDevBT, 0, "", "")


        WriteText(txtTestTemp, 0, "", "")
        WriteText(txtTestFreq, 0, "", "")
        WriteText(txtTestPow(0), 0, "", "")
        WriteText(txtTestPow(1), 0, "", "")
        WriteText(txtTestPow(2), 0, "", "")
        WriteText(txtTestDev, 0, "", "")
        WriteText(txtTestSql, 0, "", "")
        WriteText(txtTestSmt, 0, "", "")
        WriteText(txtTestSmt2, 0, "", "")
        WriteText(txtTestCS, 0, "", "")
        WriteText(txtTestBER, 0, "", "")
        WriteText(txtTest1KHZ, 0, "", "")
        WriteText(txtTestAgc, 0, "", "")
        WriteText(txtTestObw, 0, "", "")
        WriteText(txtTestAcpr(0), 0, "", "")
        WriteText(txtTestAcpr(1), 0, "", "")
        WriteText(txtTestAcpr(2), 0, "", "")
        WriteText(txtTestHarm(0), 0, "", "")
        WriteText(txtTestHarm(1), 0, "", "")
        WriteText(txtTestHarm(2), 0, "", "")
        WriteText(txtTestFskError, 0, "", "")
        WriteText(txtPlus3, 0, "", "")
        WriteText(txtPlus1, 0, "", "")
        WriteText(txtMinus1, 0, "", "")
        WriteText(txtMinus3, 0, "", "")
        WriteText(txtTestFreq2, 0, "", "")
        WriteText(txtTestBER26V, 0, "", "")
        WriteText(txtTestDev2, 0, "", "")

        WriteText(txtTestBERbt, 0, "", "")
        WriteText(txtTestBatt, 0, "", "")
        WriteText(txtTestCurrent, 0, "", "")
        WriteText(txtTestDevBT, 0, "", "")
        WriteText(txtTestFskErrorBT, 0, "", "")
        WriteText(txtPlus3BT, 0, "", "")
        WriteText(txtPlus1BT, 0, "", "")
        WriteText(txtMinus1BT, 0, "", "")
        WriteText(txtMinus3BT, 0, "", "")

        WriteText(txtMacAddress, 0, "", "")

    End Sub

    Private Sub btnExitFact_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExitFact2.Click
        ' Shows "ERR" only when no reply comes back, and closes the serial link either way.
        strRx = _serialIo.SioSendData("AL~ADJOFF", 1000)

        If strRx <> "" Then
        Else
            MsgBox("ERR")
        End If
        _serialIo.SioClose()

    End Sub

    Private Sub btnAllBlack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAllBlack2.Click
        ' DPX models get "AL~ADJ" instead of "AL~ADJALLDISP"; reply handling and closing match
        ' btnExitFact_Click.
        If rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Then
            strRx = _serialIo.SioSendData("AL~ADJ", 1000)
        Else
            strRx = _serialIo.SioSendData("AL~ADJALLDISP", 1000)
        End If

        If strRx <> "" Then
        Else
            MsgBox("ERR")
        End If
        _serialIo.SioClose()
    End Sub

    Private Sub btnUserReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Same pattern as btnExitFact_Click, with a longer 1500 ms timeout.
        strRx = _serialIo.SioSendData("AL~USERRESET", 1500)

        If strRx <> "" Then
        Else
            MsgBox("ERR")
        End If
        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Builds one line of adjustment results in a fixed order, with every field followed by a comma
    ''' including the last, so 18 boxes give 18 commas. A box whose text holds a comma shifts all
    ''' later columns.
    ''' </summary>
    Private Function GetAdjustResultString() As String

        Dim strText As String = ""

        strText = strText & txtAdjFreq.Text & ","
        strText = strText & txtAdjPowH.Text & ","
        strText = strText & txtAdjPowM.Text & ","
        strText = strText & txtAdjPowL.Text & ","
        strText = strText & txtAdjDev.Text & ","
        strText = strText & txtAdjAGCstart.Text & ","
        strText = strText & txtAdjAGCstop.Text & ","
        strText = strText & txtAdjSql1.Text & ","
        strText = strText & txtAdjSql9.Text & ","
        strText = strText & txtAdjCS.Text & ","
        strText = strText & txtAdjCSopp.Text & ","
        strText = strText & txtAdjSmt1.Text & ","
        strText = strText & txtAdjSmt3.Text & ","
        strText = strText & txtAdjSmt21.Text & ","
        strText = strText & txtAdjSmt212.Text & ","
        strText = strText & txtAdjSens.Text & ","
        strText = strText & txtAdjBatt1.Text & ","
        strText = strText & txtAdjBER.Text & ","


        Return strText

    End Function

    ''' <summary>
    ''' Same format for test results: 37 fields, each followed by a comma, in the order below.
    ''' </summary>
    Private Function GetAllTestResultString() As String

        Dim strText As String = ""

        strText = strText & txtTestTemp.Text & ","
        strText = strText & txtTestFreq.Text & ","
        strText = strText & txtTestPowH.Text & ","
        strText = strText & txtTestPowM.Text & ","
        strText = strText & txtTestPowL.Text & ","
        strText = strText & txtTestDev.Text & ","
        strText = strText & txtTestSql.Text & ","
        strText = strText & txtTestSmt.Text & ","
        strText = strText & txtTestSmt2.Text & ","
        strText = strText & txtTestCS.Text & ","
        strText = strText & txtTestBER.Text & ","
        strText = strText & txtTestAgc.Text & ","
        strText = strText & txtTest1KHZ.Text & ","
        strText = strText & txtTestObw.Text & ","
        strText = strText & txtTestAcprH.Text & ","
        strText = strText & txtTestAcprM.Text & ","
        strText = strText & txtTestAcprL.Text & ","
        strText = strText & txtTestHarmH.Text & ","
        strText = strText & txtTestHarmM.Text & ","
        strText = strText & txtTestHarmL.Text & ","
        strText = strText & txtTestFskError.Text & ","
        strText = strText & txtPlus3.Text & ","
        strText = strText & txtPlus1.Text & ","
        strText = strText & txtMinus1.Text & ","
        strText = strText & txtMinus3.Text & ","
        strText = strText & txtTestFreq2.Text & ","
        strText = strText & txtTestBER26V.Text & ","
        strText = strText & txtTestDev2.Text & ","

        strText = strText & txtTestBERbt.Text & ","
        strText = strText & txtTestBatt.Text & ","
        strText = strText & txtTestCurrent.Text & ","
        strText = strText & txtTestDevBT.Text & ","
        strText = strText & txtTestFskErrorBT.Text & ","
        strText = strText & txtPlus3BT.Text & ","
        strText = strText & txtPlus1BT.Text & ","
        strText = strText & txtMinus1BT.Text & ","
        strText = strText & txtMinus3BT.Text & ","

        Return strText

    End Function

End Class
