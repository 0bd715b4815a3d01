' Runs the form's transceiver adjustment and test steps, sending "AL~" commands over _serialIo and
' judging each reply, while RF014 calls drive the signal instrument and SetPowerSupply sets the
' supply voltage. Each routine that owns a result TextBox first marks it with WriteText code 3 and
' an in-progress text. On the first failing step it writes code 2 with a message and returns a
' nonzero code; otherwise it writes code 1 with the measured value and returns 0. Limits and
' timeouts depend on which model radio button is checked, tested in If/ElseIf order so an earlier
' matching group wins. AdjSQLSMT and AdjSens turn the instrument's carrier on, read the
' transceiver, then switch the carrier off and put the instrument back into TxTest mode, the mode
' AdjDevProc also selects before it measures.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' These three values are passed to TMI_MoniDataQ by TestCurrentProc; only MCurrent is read
    ''' back afterwards, rounded to three decimals and compared with the model's current limits.
    ''' </summary>
    Private MVoltage As Double
    Private MCurrent As Double
    Private MCvcc As Byte

    ''' <summary>
    ''' Each adjust or test routine reports into one of these text boxes, chosen by its mode or type
    ''' argument, so two modes that share a box overwrite each other's result.
    ''' </summary>
    Friend WithEvents txtAdjCS As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjSmt3 As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjSmt1 As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjSql9 As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjSql1 As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjAGCstart As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjDev As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjSens As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjBatt1 As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjBER As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjBERbt As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjSmt212 As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjSmt21 As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjAGCstop As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjCSopp As System.Windows.Forms.TextBox
    ''' <summary>
    ''' The model radio buttons are only read through Checked; a model matched by no explicit group
    ''' falls to the final Else branch of each routine and gets that branch's limits.
    ''' </summary>
    Friend WithEvents rdoModelS70 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoModelDPX1 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoModelDC46 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoModelDC15 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoModelBU60D As System.Windows.Forms.RadioButton
    Friend WithEvents txtAdjVox As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjDev2 As System.Windows.Forms.TextBox
    Friend WithEvents rdoModelDPX2 As System.Windows.Forms.RadioButton
    Friend WithEvents rdoModelS71 As System.Windows.Forms.RadioButton
    Friend WithEvents txtAdjDevBT As System.Windows.Forms.TextBox
    Friend WithEvents rdoModelGSCR As System.Windows.Forms.RadioButton
    Friend WithEvents rdoModelGen As System.Windows.Forms.RadioButton
    Friend WithEvents rdoModelSTJRT As System.Windows.Forms.RadioButton
    Friend WithEvents rdoModelGSCRT As System.Windows.Forms.RadioButton

#Region "Transceiver Adjust Function"

    '***********************************************************************************************
    'Project   : 
    'Module    : AdjDevProc()
    'Abstract  :  AFTSデバイエーション調整
    'Argument  : mode : deviationTypeStr(="DEV", "DEVBT", "DEVCSR" ...)
    'Return    : 0:OK
    '          : 1:RF014 Err
    '          : 2:RF014 Err
    '          : 3:Transceiver Err
    '          : 4:Transceiver Err
    '          : 5:Transceiver Err
    '          : 6:comm Err / RF014 Err
    '          : 7:Transceiver Err
    '          : 8:Transceiver Err
    '          : 9:Transceiver Err
    '          : 10:Transceiver Err
    '          : 11:RF014 Err
    '          : 12:Transceiver Err
    '          : 13:Transceiver Err ADJ Err(基準値とならない)
    'Creation  : 
    'Update    :
    'Comment   :
    '***********************************************************************************************
    Private Function AdjDevProc(ByVal mode As String) As Integer
        ' Steps the transceiver's deviation setting one notch at a time toward adjTarget,
        ' measuring peak-to-peak deviation after each notch. Once the reading crosses the target
        ' it keeps whichever of the last two settings lies closer, then reports the final measured
        ' value.
        Dim RF014TxMon As RF014TxMonitor
        ' Holds the distance from target measured just before the last notch; it starts at 0 but
        ' is only compared after a change of direction, by which time a notch has set it.
        Dim stepDiff As Double     '偏差
        ' Direction of the last notch: 1 after an up step, 0 after a down step; the starting value
        ' 2 means no step yet, so the first pass can never take a crossing exit.
        Dim updwn As Integer        '+/-遷移ﾌﾗｸ 0:-回目 1:+回目
        ' Caps the loop at 255 notches; it is decremented only after a notch is sent, so reaching
        ' 0 means the target was never crossed and code 13 is returned.
        Dim retry As Integer        '自動調整ﾘﾄﾗｲ回数
        Dim targetAdjTextBox As TextBox
        Dim adjTarget As Integer

        '調整対象テキストボックス選択
        If mode = "DEV" Then
            ' "DEV" reports into txtAdjDev, "DEVBT" and "DEVCSR" share txtAdjDevBT, and any other
            ' mode string falls through to txtAdjDev2.
            targetAdjTextBox = Me.txtAdjDev
        ElseIf mode = "DEVBT" Or mode = "DEVCSR" Then
            targetAdjTextBox = Me.txtAdjDevBT
        Else
            targetAdjTextBox = Me.txtAdjDev2
        End If

        '調整目標設定 
        adjTarget = 1203
        ' DEVCSR aims at 1000 in place of the default 1203; the target is compared directly with
        ' RF014TxMon.DeviationPeakToPeak.
        If mode = "DEVCSR" Then
            adjTarget = 1000
        End If

        'テスト結果書き込み
        Call WriteText(targetAdjTextBox, 3, "Adjusting", "調整中")

        'RF014 TX_TESTモードに移行
        If RF014SetMode(RF014Mode.TxTest) <> 0 Then
            ' The instrument is set up before any transceiver command is sent, so a failure here
            ' returns 1 or 2 without having changed the transceiver's mode.
            Call WriteText(targetAdjTextBox, 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        'RF014 送信周波数設定
        If RF014SetFreq(dblFreqAdj) <> 0 Then
            Call WriteText(targetAdjTextBox, 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        'Transmitterモードに移行
        If _serialIo.SioSendData("AL~ADJ" + mode, 1000) <> "OK" Then
            Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        ' The transceiver is now in the mode named by "AL~ADJ" plus mode, for example
        ' "AL~ADJDEVBT"; a half-second wait and one TXandWait pass follow before the first
        ' measurement.
        Call Wait(500)

        If TXandWait(1) <> 0 Then
            Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        ' Start with no direction recorded and the full notch budget.
        updwn = 2
        retry = 255

        ' Each pass keys the transmitter, measures, then moves one notch. Trace with target 1203:
        ' reading 1150 is below and updwn is 2, so the setting is range-checked and stepped up,
        ' stepDiff 53, updwn 1. Reading 1190 steps up again with stepDiff 13. Reading 1210 is
        ' above with updwn 1, and its overshoot 7 is below 13, so the loop exits keeping that
        ' setting.
        Do Until retry = 0
            '送信
            If _serialIo.SioSendData("AL~TX10", 500) <> "OK" Then
                Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
                Return 5
            End If

            '変調度の測定
            If GetMonitorWithAdjustRange3times(RF014TxMon, targetAdjTextBox) <> 0 Then
                ' Code 6 is returned both when this helper fails and when the monitor read below
                ' fails, so a caller cannot tell the two apart from the code alone.
                Return 6
            End If

            ' RF014TxMon is passed again here, and its DeviationPeakToPeak after this call is the
            ' value the comparison below uses.
            If RF014GetTxMonitor(RF014TxMon) <> 0 Then
                Call WriteText(targetAdjTextBox, 2, "RF014 Error", "RF014 Error")
                Return 6
            End If

            ' Below target. A reading exactly equal to adjTarget goes to the Else branch and is
            ' handled as above target.
            If RF014TxMon.DeviationPeakToPeak < adjTarget Then
                ' Coming from a down step, the target has now been crossed from above. If the
                ' remaining shortfall is smaller than the overshoot saved before that down step,
                ' the current setting is closer and is kept. Otherwise one up step restores the
                ' previous setting. Either way the loop ends.
                If updwn = 0 Then
                    If (adjTarget - RF014TxMon.DeviationPeakToPeak) < stepDiff Then
                        Exit Do
                    End If
                    ' Codes 7 here and 8 in the normal up path tell which up step the transceiver
                    ' failed to acknowledge.
                    If _serialIo.SioSendData("AL~ADJVALUP", 1000) <> "OK" Then
                        Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
                        Return 7
                    End If
                    Exit Do
                End If

                ' The reply must be exactly four characters and is read as hexadecimal, e.g.
                ' "0FA0" is 4000, which already fails the first model group's ceiling below.
                strRx = _serialIo.SioSendData("AL~ADJVALREAD", 1000)  '現在の変調度読み込み
                If Len(strRx) <> 4 Then
                    Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
                    Return 4
                End If

                ' Before any up step the current setting is checked against a per-model ceiling:
                ' 4000 for this group, 9999 for S71, 5000 for all others. The check is at or
                ' above, so the loop cannot step beyond that bound.
                If rdoModelS70.Checked Or rdoModelDPX1.Checked Or rdoModelDPX2.Checked Or rdoModelSTJR.Checked Or rdoModelGSCR.Checked Or rdoModelSTJRT.Checked Or rdoModelGSCRT.Checked Then
                    If Val("&H" + strRx) >= 4000 Then
                        '変調度上限
                        Call WriteText(targetAdjTextBox, 2, "Range over(H)", "Range over(H)")
                        Return 4
                    End If
                ElseIf rdoModelS71.Checked Then
                    If Val("&H" + strRx) >= 9999 Then
                        Call WriteText(targetAdjTextBox, 2, "Range over(H)", "Range over(H)")
                        Return 4
                    End If
                Else
                    If Val("&H" + strRx) >= 5000 Then
                        Call WriteText(targetAdjTextBox, 2, "Range over(H)", "Range over(H)")
                        Return 4
                    End If
                End If

                If _serialIo.SioSendData("AL~ADJVALUP", 1000) <> "OK" Then
                    Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
                    Return 8
                End If
                ' The shortfall before this up step is saved so the next pass, if it lands above
                ' target, can compare its overshoot with it.
                stepDiff = adjTarget - RF014TxMon.DeviationPeakToPeak
                updwn = 1
            Else
                ' Mirror of the up case: coming from an up step, a reading at or above target
                ' means the target was crossed. If the overshoot is smaller than the shortfall
                ' saved before the up step the setting stays; otherwise one down step returns to
                ' the previous one.
                If updwn = 1 Then
                    If (RF014TxMon.DeviationPeakToPeak - adjTarget) < stepDiff Then
                        Exit Do
                    End If
                    If _serialIo.SioSendData("AL~ADJVALDN", 1000) <> "OK" Then
                        Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
                        Return 9
                    End If
                    Exit Do
                End If

                strRx = _serialIo.SioSendData("AL~ADJVALREAD", 1000)  '現在の変調度読み込み
                If Len(strRx) <> 4 Then
                    Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
                    Return 4
                End If

                ' Floors for the down direction: 1000 for DPX1 and DPX2, 1 for S71, 2500 for STJRT
                ' and GSCRT, and 3000 for all other models. A setting at or below its floor fails
                ' with code 4 before any down step is sent.
                If rdoModelDPX1.Checked Or rdoModelDPX2.Checked Then
                    If Val("&H" + strRx) <= 1000 Then
                        '下限出た
                        Call WriteText(targetAdjTextBox, 2, "Range over(L)", "Range over(L)")
                        Return 4
                    End If
                ElseIf rdoModelS71.Checked Then
                    If Val("&H" + strRx) <= 1 Then
                        Call WriteText(targetAdjTextBox, 2, "Range over(L)", "Range over(L)")
                        Return 4
                    End If
                ElseIf rdoModelSTJRT.Checked Or rdoModelGSCRT.Checked Then
                    If Val("&H" + strRx) <= 2500 Then
                        Call WriteText(targetAdjTextBox, 2, "Range over(L)", "Range over(L)")
                        Return 4
                    End If
                Else
                    If Val("&H" + strRx) <= 3000 Then
                        Call WriteText(targetAdjTextBox, 2, "Range over(L)", "Range over(L)")
                        Return 4
                    End If
                End If

                If _serialIo.SioSendData("AL~ADJVALDN", 1000) <> "OK" Then
                    Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
                    Return 10
                End If
                ' The overshoot before this down step is saved for the crossing test on the next
                ' pass.
                stepDiff = RF014TxMon.DeviationPeakToPeak - adjTarget
                updwn = 0
            End If
            retry = retry - 1
        Loop

        ' The monitor is read once more after the loop so the reported value includes any final up
        ' or down step taken on exit.
        If RF014GetTxMonitor(RF014TxMon) <> 0 Then
            Call WriteText(targetAdjTextBox, 2, "RF014 Error", "RF014 Error")
            Return 11
        End If

        ' "AL~RXW" is sent whether or not the target was reached, so a failure here returns 12
        ' even when the loop itself ran out of notches.
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            Call WriteText(targetAdjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 12
        End If

        ' retry is nonzero only when the loop left through an Exit Do. The shown value is the
        ' first seven characters of the deviation's string form plus "Hz", e.g. 1203.456789 shows
        ' as "1203.45Hz".
        If retry <> 0 Then
            Call WriteText(targetAdjTextBox, 1, Mid(RF014TxMon.DeviationPeakToPeak, 1, 7) + "Hz", Mid(RF014TxMon.DeviationPeakToPeak, 1, 7) + "Hz")
            Return 0
        Else
            Call WriteText(targetAdjTextBox, 2, "Error", "Error")
            Return 13
        End If
    End Function

    '***********************************************************************************************
    'Project   : 
    'Module    : AdjSQLSMT()
    'Abstract  : SQL SMT AGC　調整
    'Arguments :mode:modeStr
    '           SG_Lv:レベル設定
    'Return    : 0:OK
    '          : 1:Transceiver Err
    '          : 3:RF014 Err
    '          : 4:Transceiver Err
    '          : 5:RF014 Err
    '          : 6:RF014 Err
    '          : 7:ADJ Err(基準値とならない)
    'Creation  : 
    'Update    : 
    'Comment   :
    '***********************************************************************************************
    Private Function AdjSQLSMT(ByVal mode As String, ByVal SG_Lv As Double) As Integer
        ' Puts the transceiver in the mode named by mode, has the instrument send a carrier at
        ' SG_Lv, reads one value or a pair back, and judges it against limits picked by model and
        ' mode. After the carrier was set, every later path returns the instrument to TxTest mode
        ' before returning.
        Dim strData As String
        Dim mVal As String
        Dim lVal As Double
        Dim rVal As Double
        Dim lLimit As Integer
        Dim uLimit As Integer
        Dim adjTextBox As TextBox

        '調整対象テキストボックス選択,上下限設定
        Dim lLimit2, uLimit2 As Integer
        ' Defaults: if mode matches none of the names below, adjTextBox stays txtAdjSql1 and
        ' lLimit and uLimit stay 0, so only a reading of exactly 0 passes. The second range
        ' defaults to 0 to 99999, which any four-digit hex value (at most 65535) satisfies.
        adjTextBox = Me.txtAdjSql1
        lLimit2 = 0 : uLimit2 = 99999


        '機種/モードによる調整対象テキストボックス選択,上下限設定
        If rdoModelS70.Checked = True Or rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Or rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked Then
            If mode = "SQL1" Then
                If rdoModelDPX1.Checked Or rdoModelDPX2.Checked Then
                    lLimit = 280 : uLimit = 420
                Else
                    lLimit = 230 : uLimit = 350
                End If

                adjTextBox = Me.txtAdjSql1
            ElseIf mode = "SQL9" Then
                lLimit = 60 : uLimit = 200
                adjTextBox = Me.txtAdjSql9
            ElseIf mode = "SMT1" Then
                lLimit = 300 : uLimit = 420
                adjTextBox = Me.txtAdjSmt1
            ElseIf mode = "SMT3" Then
                lLimit = 400 : uLimit = 600
                adjTextBox = Me.txtAdjSmt3
            ElseIf mode = "SMT21" Then
                lLimit = 200 : uLimit = 400
                adjTextBox = Me.txtAdjSmt21
            ElseIf mode = "SMT212" Then
                lLimit = 400 : uLimit = 600
                adjTextBox = Me.txtAdjSmt212
            ElseIf mode = "CS" Then
                If rdoModelDPX1.Checked Or rdoModelDPX2.Checked Then
                    lLimit = 200 : uLimit = 350
                Else
                    lLimit = 350 : uLimit = 500
                End If
                adjTextBox = Me.txtAdjCS
            ElseIf mode = "CSOPP" Then
                If rdoModelDPX1.Checked Or rdoModelDPX2.Checked Then
                    lLimit = 50 : uLimit = 200
                Else
                    lLimit = 100 : uLimit = 300
                End If
                adjTextBox = Me.txtAdjCSopp
            ElseIf mode = "AGCSTART" Then
                lLimit = 470 : uLimit = 700
                adjTextBox = Me.txtAdjAGCstart
            ElseIf mode = "AGCSTOP" Then
                lLimit = 100 : uLimit = 260
                adjTextBox = Me.txtAdjAGCstop
            End If
        ElseIf rdoModelS71.Checked = True Then
            If mode = "SQL1" Then
                lLimit = 200 : uLimit = 350
                adjTextBox = Me.txtAdjSql1
            ElseIf mode = "SQL9" Then
                lLimit = 80 : uLimit = 300
                adjTextBox = Me.txtAdjSql9
            ElseIf mode = "SMT1" Then
                lLimit = 300 : uLimit = 480
                adjTextBox = Me.txtAdjSmt1
            ElseIf mode = "SMT3" Then
                lLimit = 400 : uLimit = 620
                adjTextBox = Me.txtAdjSmt3
            ElseIf mode = "SMT21" Then
                lLimit = 200 : uLimit = 420
                adjTextBox = Me.txtAdjSmt21
            ElseIf mode = "SMT212" Then
                lLimit = 400 : uLimit = 620
                adjTextBox = Me.txtAdjSmt212
            ElseIf mode = "CS" Then
                lLimit = 350 : uLimit = 600
                adjTextBox = Me.txtAdjCS
            ElseIf mode = "CSOPP" Then
                lLimit = 100 : uLimit = 350
                adjTextBox = Me.txtAdjCSopp
            ElseIf mode = "AGCSTART" Then
                lLimit = 470 : uLimit = 700
                adjTextBox = Me.txtAdjAGCstart
            ElseIf mode = "AGCSTOP" Then
                lLimit = 100 : uLimit = 290
                adjTextBox = Me.txtAdjAGCstop
            End If
        ElseIf rdoModelBU70D.Checked = True Then
            If mode = "SQL1" Then
                lLimit = 230 : uLimit = 350
                adjTextBox = Me.txtAdjSql1
            ElseIf mode = "SQL9" Then
                lLimit = 60 : uLimit = 200
                adjTextBox = Me.txtAdjSql9
            ElseIf mode = "SMT1" Then
                lLimit = 310 : uLimit = 400
                adjTextBox = Me.txtAdjSmt1
            ElseIf mode = "SMT3" Then
                lLimit = 450 : uLimit = 550
                adjTextBox = Me.txtAdjSmt3
            ElseIf mode = "SMT21" Then
                lLimit = 230 : uLimit = 310
                adjTextBox = Me.txtAdjSmt21
            ElseIf mode = "SMT212" Then
                lLimit = 450 : uLimit = 600
                adjTextBox = Me.txtAdjSmt212
            ElseIf mode = "CS" Then
                lLimit = 350 : uLimit = 450
                lLimit2 = 30 : uLimit2 = 80
                adjTextBox = Me.txtAdjCS
            ElseIf mode = "CSOPP" Then
                lLimit = 320 : uLimit = 400
                lLimit2 = 50 : uLimit2 = 160
                adjTextBox = Me.txtAdjCSopp
            ElseIf mode = "AGCSTART" Then
                lLimit = 500 : uLimit = 700
                adjTextBox = Me.txtAdjAGCstart
            ElseIf mode = "AGCSTOP" Then
                lLimit = 140 : uLimit = 260
                adjTextBox = Me.txtAdjAGCstop
            End If
        Else    'BU61D
            If mode = "SQL1" Then
                lLimit = 100 : uLimit = 400
                adjTextBox = Me.txtAdjSql1
            ElseIf mode = "SQL9" Then
                lLimit = 10 : uLimit = 200
                adjTextBox = Me.txtAdjSql9
            ElseIf mode = "SMT1" Then
                lLimit = 300 : uLimit = 550
                adjTextBox = Me.txtAdjSmt1
            ElseIf mode = "SMT3" Then
                lLimit = 450 : uLimit = 700
                adjTextBox = Me.txtAdjSmt3
            ElseIf mode = "SMT21" Then
                lLimit = 200 : uLimit = 500
                adjTextBox = Me.txtAdjSmt21
            ElseIf mode = "SMT212" Then
                lLimit = 450 : uLimit = 700
                adjTextBox = Me.txtAdjSmt212
            ElseIf mode = "CS" Then
                lLimit = 350 : uLimit = 600
                adjTextBox = Me.txtAdjCS
            ElseIf mode = "CSOPP" Then
                lLimit = 100 : uLimit = 300
                adjTextBox = Me.txtAdjCSopp
            ElseIf mode = "AGCSTART" Then
                lLimit = 500 : uLimit = 700
                adjTextBox = Me.txtAdjAGCstart
            ElseIf mode = "AGCSTOP" Then
                lLimit = 100 : uLimit = 250
                adjTextBox = Me.txtAdjAGCstop
            End If
        End If

        'テスト結果書き込み
        Call WriteText(adjTextBox, 3, "Adjusting", "調整中")

        'Transceiver モード変更
        If _serialIo.SioSendData("AL~ADJ" + mode, 1000) <> "OK" Then
            Call WriteText(adjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 1
        End If
        '----モード変更後RF014の変調度を設定しないと Scale Over

        If RF014SetRfCombo(SG_Lv, dblFreqAdj, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Cw) <> 0 Then
            Call WriteText(adjTextBox, 2, "RF014 Error", "RF014 Error")
            Return 3
        End If

        ' The one-second wait falls between switching the carrier on and asking for the value, so
        ' the reading is taken with the carrier already present.
        Call Wait(1000)

        ' The reply is either four hex digits or nine characters laid out as four hex digits, one
        ' separator and four more hex digits. For example, "0190/0032" gives lVal 400, rVal 50 and
        ' mVal "400/50".
        strData = _serialIo.SioSendData("AL~ADJGET", 1000)
        If Len(strData) <> 4 And Len(strData) <> 9 Then
            Call WriteText(adjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Call RF014SetMode(RF014Mode.TxTest)
            Return 4
        End If

        ' With a four-character reply rVal is 0, and the second range is never applied because the
        ' ElseIf below requires a nine-character reply.
        If Len(strData) = 4 Then
            lVal = Val("&H" + strData)
            rVal = 0.0#
            mVal = Val("&H" + strData)
        Else
            lVal = Val("&H" + Mid(strData, 1, 4))
            rVal = Val("&H" + Mid(strData, 6, 4))
            mVal = Val("&H" + Mid(strData, 1, 4)) & "/" & Val("&H" + Mid(strData, 6, 4))
        End If


        ' The carrier is switched off and TxTest mode restored before the limits are judged, so
        ' the instrument is reset even when the reading then fails.
        If RF014SetRfCombo(SG_Lv, dblFreqAdj, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Off) <> 0 Then
            Call WriteText(adjTextBox, 2, "RF014 Error", "RF014 Error")
            Call RF014SetMode(RF014Mode.TxTest)
            Return 5
        End If


        '----------------------------------------------------

        If RF014SetMode(RF014Mode.TxTest) <> 0 Then
            Call WriteText(adjTextBox, 2, "RF014 Error", "RF014 Error")
            Return 6
        End If

        ' lVal is judged first; the second value is checked only for nine-character replies, and
        ' uLimit2 is never 0 in the assignments above, so that check always runs for them.
        If (lVal < lLimit Or lVal > uLimit) Then
            Call WriteText(adjTextBox, 2, mVal, mVal)
            Return 7
        ElseIf (Len(strData) = 9 And uLimit2 <> 0) Then
            If (rVal < lLimit2 Or rVal > uLimit2) Then
                Call WriteText(adjTextBox, 2, mVal, mVal)
                Return 7
            End If
        End If

        ''''テスト結果書き込み
        Call WriteText(adjTextBox, 1, mVal, mVal)

        Return 0

    End Function

    '***********************************************************************************************
    'Project   : 
    'Module    : AdjBattProc()
    'Abstract  :　電源電圧数値補正
    'Arguments : 
    'Return    : 0:OK
    '          : 1:Power Supply Err
    '          : 2:Transceiver Err
    '          : 4:Transceiver Err
    '          : 7:ADJ Err(基準値とならない)
    '          : 8:ADJ Err(基準値とならない)
    'Creation  : 
    'Update    :  
    'Comment   :
    '***********************************************************************************************
    Private Function AdjBattProc(ByVal intType As Integer) As Integer
        ' intType 1 applies 8.0 V and sends "AL~ADJBATT1", passing 800 to 950 inclusive. Any other
        ' value applies 5.0 V and sends "AL~ADJBATT2", passing 500 up to but not including 600.
        ' The supply is set before the in-progress text is written, and its failure leaves the
        ' second text empty.
        Dim strData As String
        Dim adjTextBox As System.Windows.Forms.TextBox
        Dim strCommand As String

        '調整測定器設定,電圧ごとにTextBox,コマンド選択
        If intType = 1 Then
            adjTextBox = Me.txtAdjBatt1
            strCommand = "AL~ADJBATT1"
            If SetPowerSupply(8.0#, 1000) <> 0 Then
                Call WriteText(adjTextBox, 2, "Power Supply Err", "")
                Return 1
            End If
        Else
            adjTextBox = Me.txtAdjBatt2
            strCommand = "AL~ADJBATT2"
            If SetPowerSupply(5.0#, 1000) <> 0 Then
                Call WriteText(adjTextBox, 2, "Power Supply Err", "")
                Return 1
            End If
        End If

        'テスト結果書き込み
        Call WriteText(adjTextBox, 3, "Adjusting", "調整中")


        'Transceiver モード変更
        If _serialIo.SioSendData(strCommand, 1000) <> "OK" Then
            Call WriteText(adjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 2
        End If


        strData = _serialIo.SioSendData("AL~ADJGET", 1000)
        If Len(strData) <> 4 Then
            Call WriteText(adjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        ' strData is reused: the four-hex-digit reply is converted with Val and stored back as its
        ' decimal string, e.g. "0384" becomes "900", which is then compared with the limits and
        ' shown as the result.
        strData = Val("&H" + strData)

        If intType = 1 Then
            If (strData < 800 Or strData > 950) Then
                Call WriteText(adjTextBox, 2, strData, strData)
                Return 7
            End If
        Else
            If (strData < 500 Or strData >= 600) Then
                Call WriteText(adjTextBox, 2, strData, strData)
                Return 8
            End If
        End If

        ''''テスト結果書き込み
        Call WriteText(adjTextBox, 1, strData, strData)

        Return 0

    End Function

    '***********************************************************************************************
    'Project   : 
    'Module    : AdjVoxProc()
    'Abstract  :　Vox調整
    'Arguments : 
    'Return    : 0:OK
    '          : 1:Transceiver Err
    '          : 4:Transceiver Err
    '          : 7:ADJ Err(基準値とならない)
    'Creation  : 
    'Update    : 2015/10/29 Vox前Wait追加
    'Comment   :
    '***********************************************************************************************
    Private Function AdjVoxProc() As Integer
        ' Puts the transceiver in "AL~ADJVOX" mode, waits one second, then reads a four-hex-digit
        ' value that passes only within 450 to 510 inclusive; no instrument or supply setting is
        ' changed here.
        Dim strData As String
        Dim adjTextBox As System.Windows.Forms.TextBox

        '調整測定器設定
        adjTextBox = Me.txtAdjVox

        'テスト結果書き込み
        Call WriteText(adjTextBox, 3, "Adjusting", "調整中")


        'Transceiver モード変更
        If _serialIo.SioSendData("AL~ADJVOX", 1000) <> "OK" Then
            Call WriteText(adjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 1
        End If
        Call Wait(1000)
        strData = _serialIo.SioSendData("AL~ADJGET", 1000)
        If Len(strData) <> 4 Then
            Call WriteText(adjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        ''''テスト結果書き込み
        strData = Val("&H" + strData)
        ' For example "01F4" converts to 500 and passes, while "0200" converts to 512 and fails
        ' with code 7.
        If strData < 450 Or strData > 510 Then
            Call WriteText(adjTextBox, 2, strData, strData)
            Return 7
        Else
            Call WriteText(adjTextBox, 1, strData, strData)
            Return 0
        End If

    End Function

    '***********************************************************************************************
    'Project   : 
    'Module    : AdjSens()
    'Abstract  : 感度調整
    'Arguments : SG_Lv : レベル設定
    'Return    : 0:OK
    '          : 1:Transceiver Err
    '          : 3:RF014 Err
    '          : 4:Transceiver Err
    '          : 5:RF014 Err
    '          : 6:RF014 Err
    'Creation  : 
    'Update    : 2015/10/29 感度調整時　WAIT1s追加 , end時送信OFF追加
    'Comment   :
    '***********************************************************************************************
    Private Function AdjSens(ByVal SG_Lv As Double) As Integer
        ' Unlike AdjSQLSMT, no limit is applied: any four-character reply to "AL~ADJSENSRUN" is
        ' accepted, converted from hex and shown as the result. The carrier at SG_Lv is on while
        ' the run command executes and is switched off afterwards.
        Dim adjTextBox As System.Windows.Forms.TextBox

        adjTextBox = Me.txtAdjSens

        'テスト結果書き込み
        Call WriteText(adjTextBox, 3, "Adjusting", "調整中")


        'Transceiver モード変更
        If _serialIo.SioSendData("AL~ADJSENS", 1000) <> "OK" Then
            Call WriteText(adjTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 1
        End If


        '2015/10/29 
        If RF014SetRfCombo(SG_Lv, dblFreqAdj, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Cw) <> 0 Then
            Call WriteText(adjTextBox, 2, "RF014 Error", "RF014 Error")
            Return 3
        End If
        Call Wait(1000)

        ' The run command is given 20000 for DC46, BU60D and BU61D and 10000 for all other models,
        ' in the same units as the other SioSendData timeouts.
        If rdoModelDC46.Checked Or rdoModelBU60D.Checked Or rdoModelBU61D.Checked Then 'ADD 2022/10/26 BU61D
            strRx = _serialIo.SioSendData("AL~ADJSENSRUN", 20000)
        Else
            strRx = _serialIo.SioSendData("AL~ADJSENSRUN", 10000)
        End If
        If Len(strRx) <> 4 Then
            Call WriteText(adjTextBox, 2, "Transceiver Error", "Transceiver Error")

            '----モード変更後感度調整は　T98
            Call RF014SetMode(RF014Mode.TxTest)

            Return 4
        End If
        ' strRx now holds the decimal form of the reply, which is the text written as the result
        ' below.
        strRx = Val("&H" + strRx)

        '2015/10/29
        If RF014SetRfCombo(SG_Lv, dblFreqAdj, RF014BbType.T98Fsk4ContPn9, RF014RfOutMode.Off) <> 0 Then
            Call WriteText(adjTextBox, 2, "RF014 Error", "RF014 Error")
            Call RF014SetMode(RF014Mode.TxTest)
            Return 5
        End If


        '----------------------------------------------------

        If RF014SetMode(RF014Mode.TxTest) <> 0 Then
            Call WriteText(adjTextBox, 2, "RF014 Error", "RF014 Error")
            Return 6
        End If

        ''テスト結果書き込み
        Call WriteText(adjTextBox, 1, strRx, strRx)
        Return 0

    End Function

    '***********************************************************************************************
    'Project   : 
    'Module    : TXandWait()
    'Abstract  : 調整中,一時送信する
    'Arguments : count : 回数
    'Return    : 0:OK
    '          : 1:comm Err
    'Creation  : 
    'Update    : 
    'Comment   :
    '***********************************************************************************************
    Private Function TXandWait(ByVal count As Integer) As Integer

        ' Sends "AL~TX20" count times, pausing one second after each "OK"; it stops at the first
        ' other reply and returns 1, and a count of 0 returns 0 without sending anything.
        Do Until count = 0
            'Test Start
            If _serialIo.SioSendData("AL~TX20", 500) <> "OK" Then
                Return 1
            Else
                Call Wait(1000)
            End If

            count = count - 1
        Loop

        Return 0

    End Function


#End Region

#Region "Transceiver Test Function"

    '***********************************************************************************************
    'Project   : 
    'Module    : TestTempProc()
    'Abstract  :
    'Arguments : 
    'Return    : 0:OK
    '          : 1:Transceiver Err
    '          : 6:Temp Err(10-40度以外はNG)
    'Creation  : 
    'Update    : 
    'Comment   :
    '***********************************************************************************************
    Private Function TestTempProc() As Integer
        ' Switches the transceiver to its temperature test, waits half a second, then reads the
        ' temperature as text. Val parses the reply, so a reply that does not start with a number
        ' reads as 0 and fails. The pass range is 10 to 40 inclusive, and the raw reply is what is
        ' shown.
        Dim temp As Double
        Dim testTextBox As System.Windows.Forms.TextBox

        testTextBox = Me.txtTestTemp

        'テスト結果書き込み
        Call WriteText(testTextBox, 3, "Testing", "検査中")

        If _serialIo.SioSendData("AL~TESTTEMP", 1000) <> "OK" Then
            Call WriteText(testTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 1
        End If

        Call Wait(500)

        strRx = _serialIo.SioSendData("AL~TEMP", 1000)
        temp = Val(strRx)

        '' ''テスト結果書き込み
        If (temp < 10 Or temp > 40) Then
            Call WriteText(testTextBox, 2, strRx, strRx)
            Return 6
        Else
            Call WriteText(testTextBox, 1, strRx, strRx)
            Return 0
        End If

    End Function

    '***********************************************************************************************
    'Project   : 
    'Module    : TestBattProc()
    'Abstract  :　バッテリー電圧テスト
    'Arguments : 
    'Return    : 0:OK
    '          : 1:Transceiver Err
    '          : 2:Power Supply Err
    '          : 6:Batt Err(仕様値ではない)
    'Creation  : 
    'Update    : 
    'Comment   :
    '***********************************************************************************************
    Private Function TestBattProc() As Integer

        ' Steps the supply down through three voltages and checks the battery level the
        ' transceiver reports at each: "03" at 7.2 V, "00" at 6.3 V and "<0" at 4.8 V. The order
        ' matters, because each reply is compared with the level expected for the voltage just
        ' set. Any mismatch returns 6 with a message naming that step.
        Dim testTextBox As System.Windows.Forms.TextBox
        testTextBox = Me.txtTestBatt

        ' Test結果書き込み
        Call WriteText(testTextBox, 3, "Testing", "検査中")

        If _serialIo.SioSendData("AL~TESTBATT", 1000) <> "OK" Then
            Call WriteText(testTextBox, 2, "Transceiver Error", "Transceiver Error")
            Return 1
        End If

        '' ''-------------Set Power Supply 7.2V--------------
        If SetPowerSupply(7.2#, 2000) <> 0 Then
            Call WriteText(testTextBox, 2, "Power Supply Err", "")
            Return 2
        End If

        ' ''-------------Check Batt Level 3----------------
        strRx = _serialIo.SioSendData("AL~BATT", 1000)
        If strRx <> "03" Then
            Call WriteText(testTextBox, 2, "7.2V Lv.3 Err", "")
            Return 6
        End If

        '' ''-------------Set Power Supply 6.3V--------------
        Call SetPowerSupply(6.3, 5000)

        ' ''-------------Check Batt Level 0----------------
        strRx = _serialIo.SioSendData("AL~BATT", 1000)
        If strRx <> "00" Then
            Call WriteText(testTextBox, 2, "6.3V Lv.0 Err", "")
            Return 6
        End If

        ''''-------------Set Power Supply 4.8V--------------
        Call SetPowerSupply(4.8, 1000)

        '' ''-------------Check Batt Level <0----------------

        strRx = _serialIo.SioSendData("AL~BATT", 1000)
        If strRx <> "<0" Then
            Call WriteText(testTextBox, 2, "4.8V Sleep Err", "")
            Return 6
        End If

        ''''テスト結果書き込み
        Call WriteText(testTextBox, 1, "OK", "")
        Return 0

    End Function

    '***********************************************************************************************
    'Project   : 
    'Module    : TestCurrentProc()
    'Abstract  :　待ち受け電流テスト
    'Arguments : 
    'Return    : 0:OK
    '          : 1:Transceiver Err
    '          : 2:Power Supply Err / Current Err(仕様値ではない)
    'Creation  : 
    'Update    : 
    'Comment   :
    '***********************************************************************************************
    Private Function TestCurrentProc() As Integer
        ' Puts the transceiver in a standby state, applies 8.0 V, reads the supply current through
        ' TMI_MoniDataQ and checks it. DPX2 and S71 must lie within 0.1 to 0.15 A, and all other
        ' models within 0.1 to 0.135 A, both ends inclusive.
        Dim strF As String   '終端処理を行ったfloat値
        Dim testTextBox As System.Windows.Forms.TextBox

        testTextBox = Me.txtTestCurrent

        'テスト結果書き込み
        Call WriteText(testTextBox, 3, "Testing", "検査中")

        'KPX2 待ち受け電流=Standby Call
        If rdoModelDPX2.Checked Then
            If _serialIo.SioSendData("AL~TESTBT", 3000) <> "OK" Then
                Call WriteText(testTextBox, 2, "Transceiver Error", "Transceiver Error")
                Return 1
            End If
        Else
            If _serialIo.SioSendData("AL~ADJALLDISP", 2000) <> "OK" Then
                Call WriteText(testTextBox, 2, "Transceiver Error", "Transceiver Error")
                Return 1
            End If
            If rdoModelS71.Checked Then     'AGC復帰待ち
                Call Wait(1000)
            End If
        End If

        If SetPowerSupply(8.0#, 1000) <> 0 Then
            Call WriteText(testTextBox, 2, "Power Supply Err", "")
            Return 2
        End If

        '電流測定
        Call TMI_MoniDataQ(Me.DeviceId, 1, Me.MVoltage, Me.MCurrent, Me.MCvcc)
        ' Rounding to three decimals happens before the comparison, e.g. 0.1354 becomes "0.135"
        ' and passes the 0.135 ceiling, while 0.1356 becomes "0.136" and fails.
        strF = Me.MCurrent.ToString("F3")

        If rdoModelDPX2.Checked Or rdoModelS71.Checked Then
            ''' cトラの待ら受け仕様　　>=0.1 <=0.15
            If Val(strF) > 0.15 Or Val(strF) < 0.1 Then
                Call WriteText(testTextBox, 2, strF + "A", "")
                Return 2
            End If
        Else
            ''' icr30の場合　>=0.1 <=0.135
            If Val(strF) > 0.135 Or Val(strF) < 0.1 Then
                Call WriteText(testTextBox, 2, strF + "A", "")
                Return 2
            End If
        End If

        ''' テスト結果(電流値)書き込み
        Call WriteText(testTextBox, 1, strF + "A", "")

        Return 0


    End Function

#End Region

End Class
