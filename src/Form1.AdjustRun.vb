' Runs one adjustment pass on a connected radio from the form. It checks that at least one item is
' selected and sets the power supply from txtTexioInit. It confirms over the serial link that the
' model the radio reports matches the model radio button that is checked. From that model it
' builds the output tables and the signal-level targets, which are the base constants plus the
' loss offset. It then runs the selected items in a fixed order through the Adj* and TestBERproc
' helpers, each of which returns nonzero on failure. A failure only sets a flag, so later items
' still run, while btnStop.Enabled is checked between items as an abort signal. A final command
' closes the session before the summary is shown and the supply is released.
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Base signal levels, one per adjusted item or model group. Each run adds the loss offset from
    ''' txtLossAdj to these to get the working values in the fields below, so changing a base shifts
    ''' every run for that item.
    ''' </summary>
    Private Const SG_ADJ_BER_BASE_STJR As Double = 0
    Private Const SG_ADJ_BER_BASE_GSCR As Double = 0
    Private Const SG_ADJ_BER_BASE_S70 As Double = 0
    Private Const SG_ADJ_BER_BASE_M60 As Double = 0
    Private Const SG_ADJ_BER_BASE_M46 As Double = 0
    Private Const SG_ADJ_AGC_START_BASE As Double = 0
    Private Const SG_ADJ_AGC_STOP_BASE As Double = 0
    Private Const SG_ADJ_SQL1_BASE As Double = 0
    Private Const SG_ADJ_SQL9_BASE_S71 As Double = 0
    Private Const SG_ADJ_SQL9_BASE_OTHER As Double = 0
    Private Const SG_ADJ_CS_BASE_S71 As Double = 0
    Private Const SG_ADJ_CS_BASE_OTHER As Double = 0
    Private Const SG_ADJ_SMT1_BASE As Double = 0
    Private Const SG_ADJ_SMT3_BASE As Double = 0
    Private Const SG_ADJ_SMT2_1_BASE As Double = 0
    Private Const SG_ADJ_SMT2_12_BASE As Double = 0
    ''' <summary>
    ''' Per-run levels, recomputed in btnAdj_Click_sub before any item runs. They are passed to
    ''' AdjSQLSMT and TestBERproc, and hold only the values of the most recent run.
    ''' </summary>
    Dim SG_ADJ_BER, SG_ADJ_AGC_START, SG_ADJ_AGC_STOP, SG_ADJ_SQL1, SG_ADJ_SQL9, SG_ADJ_CS, SG_ADJ_SMT1, SG_ADJ_SMT3, SG_ADJ_SMT2_1, SG_ADJ_SMT2_12 As Double

    ''' <summary>
    ''' Drives a complete adjustment run. Any early Exit Sub leaves later items unrun, and it also
    ''' skips the closing command and ReleasePowerSupply at the end.
    ''' </summary>
    Private Sub btnAdj_Click_sub(sender As System.Object, e As System.EventArgs)
        Dim retry As Integer
        Dim AdjRet As Integer
        Dim arTxPower(2) As Double
        Dim arTxField(2) As Integer
        Dim arAudioPow(2) As Integer

        ' Clears the address and progress displays, so that values left from a previous run are
        ' not mistaken for this one.
        txtMacAddress.Text = ""
        WriteText(txtProgress, 0, "", "")

        '=== 調整項目が選択されているか
        Dim AdjChkVal As Integer = 0
        ' AdjChkVal is a bit mask. Bit 1 marks any item that needs the measuring connection opened
        ' by RF014Connect, and bit 2 marks the battery items only. For example, Batt1 alone gives
        ' 2, while Freq plus Batt2 gives 3. A value of 0 means nothing visible is checked.
        If chkAdjFreq.Visible = True AndAlso chkAdjFreq.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjPow(2).Visible = True AndAlso chkAdjPow(2).Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjPow(1).Visible = True AndAlso chkAdjPow(1).Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjPow(0).Visible = True AndAlso chkAdjPow(0).Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjDev.Visible = True AndAlso chkAdjDev.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjSql1.Visible = True AndAlso chkAdjSql1.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjSql9.Visible = True AndAlso chkAdjSql9.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjCS.Visible = True AndAlso chkAdjCS.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjVox.Visible = True AndAlso chkAdjVox.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjVox.Visible = True AndAlso chkAdjVox.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjBERbt.Visible = True AndAlso chkAdjBERbt.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjSmt1.Visible = True AndAlso chkAdjSmt1.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjSmt3.Visible = True AndAlso chkAdjSmt3.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjSmt21.Visible = True AndAlso chkAdjSmt21.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjSmt212.Visible = True AndAlso chkAdjSmt212.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjBER.Visible = True AndAlso chkAdjBER.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjCSopp.Visible = True AndAlso chkAdjCSopp.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjBatt1.Visible = True AndAlso chkAdjBatt1.Checked = True Then AdjChkVal = AdjChkVal Or 2
        If chkAdjBatt2.Visible = True AndAlso chkAdjBatt2.Checked = True Then AdjChkVal = AdjChkVal Or 2
        If chkAdjSens.Visible = True AndAlso chkAdjSens.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjAGCstart.Visible = True AndAlso chkAdjAGCstart.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjAGCstop.Visible = True AndAlso chkAdjAGCstop.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjFreq2.Visible = True AndAlso chkAdjFreq2.Checked = True Then AdjChkVal = AdjChkVal Or 1
        If chkAdjDevBT.Visible = True AndAlso chkAdjDevBT.Checked = True Then AdjChkVal = AdjChkVal Or 1

        ' A hidden checkbox never counts, even if it is checked, because every test above requires
        ' Visible as well as Checked.
        If AdjChkVal = 0 Then
            WriteText(txtProgress, 2, "Select Adjust Item(s)", "調整する項目が選択されていません")
            Exit Sub
        End If

        ' The supply is set before any serial command, so the radio is powered before the
        ' identification and LCD commands below.
        SetPowerSupply(CDbl(txtTexioInit.Text), 1000)

        ' btnStop.Enabled acts as the run's abort flag. It is set here, and every checkpoint below
        ' exits with "Aborted" once it has been cleared.
        btnStop.Enabled = True

        '=== DPX1/DPX2はLCDを停止する
        If rdoModelDPX1.Checked = True OrElse rdoModelDPX2.Checked = True Then
            ' Up to 5 attempts, 100 ms apart. The counter reaches 0 only when every attempt failed
            ' to return "OK", which is what the test after the loop checks.
            retry = 5
            While retry
                If _serialIo.SioSendData("AL~LCDX", 50) = "OK" Then Exit While
                retry -= 1
                Wait(100)
            End While
            If retry = 0 Then
                WriteText(txtProgress, 2, "Can't stop LCD or Model NG. Try again.", "LCDを停止できないか機種が異なります。再実行。")
                Exit Sub
            End If
        End If

        ' Normalises the loss text to a number with Val, so that later expressions such as base +
        ' txtLossAdj.Text convert the text back to a Double. For example, "3.5dB" becomes "3.5",
        ' and blank text becomes "0".
        txtLossAdj.Text = Val(txtLossAdj.Text)
        '=== 機種の確認
        strModel = _serialIo.SioSendData("AL~WHO", 200)

        ' The AL~WHO reply must equal the model string for the checked radio button. Several
        ' replies are compared as full eight-character strings including trailing spaces, so a
        ' trimmed reply would fall through to "Model NG".
        If (strModel = "DJ-DPS70" AndAlso rdoModelS70.Checked) OrElse _
            (strModel = "DJ-BU70D" AndAlso rdoModelBU70D.Checked) OrElse _
            (((strModel = "XESTJR  " OrElse strModel = "XESTJR2 ") AndAlso rdoModelSTJR.Checked)) OrElse _
            (strModel = "XEGSCR  " AndAlso rdoModelGSCR.Checked) OrElse _
            (strModel = "XESTJRT " AndAlso rdoModelSTJRT.Checked) OrElse _
            (strModel = "XEGSCRT " AndAlso rdoModelGSCRT.Checked) Then

            '==== S70/BU70D/STJR/GSCR/STJRT/GSCRT
            arTxPower(0) = 10 * Math.Log10(950)
            ' The three output targets are 10·log10 of the raw values, one per power index. For
            ' example, 950 gives about 29.78, 2000 about 33.01 and 5150 about 37.12.
            arTxPower(1) = 10 * Math.Log10(2000)
            arTxPower(2) = 10 * Math.Log10(5150)

            ' The field and audio values for each index are passed unchanged to AdjPowProc along
            ' with arTxPower. This group uses a different field table from the branch that
            ' follows.
            arTxField(0) = 150
            arTxField(1) = 160
            arTxField(2) = 200

            arAudioPow(0) = 90
            arAudioPow(1) = 100
            arAudioPow(2) = 140

            ' The BER level depends on which radio button in this group is checked. The STJR and
            ' STJRT buttons share one base, the GSCR button has its own, and all the others use
            ' the S70 base.
            If rdoModelSTJR.Checked OrElse rdoModelSTJRT.Checked Then
                SG_ADJ_BER = SG_ADJ_BER_BASE_STJR + txtLossAdj.Text
            ElseIf rdoModelGSCR.Checked Then
                SG_ADJ_BER = SG_ADJ_BER_BASE_GSCR + txtLossAdj.Text
            Else
                SG_ADJ_BER = SG_ADJ_BER_BASE_S70 + txtLossAdj.Text
            End If

        ElseIf strModel = "DJ-DPS71" AndAlso rdoModelS71.Checked Then
            '==== S71
            arTxPower(0) = 10 * Math.Log10(950)
            arTxPower(1) = 10 * Math.Log10(2000)
            arTxPower(2) = 10 * Math.Log10(5150)

            arTxField(0) = 180
            arTxField(1) = 190
            arTxField(2) = 200

            arAudioPow(0) = 90
            arAudioPow(1) = 100
            arAudioPow(2) = 140

            ' This branch shares the S70 BER base, even though its field table differs.
            SG_ADJ_BER = SG_ADJ_BER_BASE_S70 + txtLossAdj.Text
        ElseIf (strModel = "DJ-DPX1 " AndAlso rdoModelDPX1.Checked) _
        OrElse (strModel = "DJ-DPX2 " AndAlso rdoModelDPX2.Checked) Then
            '==== DPX
            arTxPower(0) = 10 * Math.Log10(950)
            arTxPower(1) = 10 * Math.Log10(2000)
            arTxPower(2) = 10 * Math.Log10(5150)

            arTxField(0) = 250
            arTxField(1) = 250
            arTxField(2) = 250

            arAudioPow(0) = 90
            arAudioPow(1) = 100
            arAudioPow(2) = 140

            ' Uses the S70 BER base. All three field values are the same here, so the power
            ' indices differ only in output and audio.
            SG_ADJ_BER = SG_ADJ_BER_BASE_S70 + txtLossAdj.Text

        ElseIf (strModel = "DR-DPM60" AndAlso rdoModelM60.Checked) _
        OrElse (strModel = "DR-DPM61" AndAlso rdoModelM61.Checked) _
        OrElse (strModel = "DR-DPM62" AndAlso rdoModelM62.Checked) Then
            '==== M6x
            arTxPower(0) = 10 * Math.Log10(1000)
            ' The values 1000 and 5100 give targets of exactly 30 and about 37.08.
            arTxPower(1) = 10 * Math.Log10(2000)
            arTxPower(2) = 10 * Math.Log10(5100)

            arTxField(0) = 255
            arTxField(1) = 255
            arTxField(2) = 255

            ' The audio values are zero for this group and for every branch below it, and they are
            ' still passed to AdjPowProc.
            arAudioPow(0) = 0
            arAudioPow(1) = 0
            arAudioPow(2) = 0

            SG_ADJ_BER = SG_ADJ_BER_BASE_M60 + txtLossAdj.Text

        ElseIf Mid(strModel, 1, 6) = "XEDC15" AndAlso rdoModelDC15.Checked Then
            '==== DC15
            arTxPower(0) = 10 * Math.Log10(1000)
            ' Only the first six characters of the reply are compared, so any suffix after them is
            ' accepted.
            arTxPower(1) = 10 * Math.Log10(2000)
            arTxPower(2) = 10 * Math.Log10(5100)

            arTxField(0) = 255
            arTxField(1) = 255
            arTxField(2) = 255

            arAudioPow(0) = 0
            arAudioPow(1) = 0
            arAudioPow(2) = 0

            ' Shares the M60 BER base with the previous group.
            SG_ADJ_BER = SG_ADJ_BER_BASE_M60 + txtLossAdj.Text

        ElseIf Mid(strModel, 1, 6) = "XEDC46" AndAlso rdoModelDC46.Checked Then
            '==== DC46
            arTxPower(0) = 10 * Math.Log10(1000)
            arTxPower(1) = 10 * Math.Log10(2000)
            arTxPower(2) = 10 * Math.Log10(5100)

            arTxField(0) = 255
            arTxField(1) = 255
            arTxField(2) = 255

            arAudioPow(0) = 0
            arAudioPow(1) = 0
            arAudioPow(2) = 0

            ' Uses the M46 base, which the branch below also uses.
            SG_ADJ_BER = SG_ADJ_BER_BASE_M46 + txtLossAdj.Text

        ElseIf (strModel = "DR-BU60D" AndAlso rdoModelBU60D.Checked) _
        OrElse (strModel = "DR-BU61D" AndAlso rdoModelBU61D.Checked) Then
            '==== BU6x
            arTxPower(0) = 10 * Math.Log10(1000)
            arTxPower(1) = 10 * Math.Log10(2000)
            arTxPower(2) = 10 * Math.Log10(5100)

            arTxField(0) = 255
            arTxField(1) = 255
            arTxField(2) = 255

            arAudioPow(0) = 0
            arAudioPow(1) = 0
            arAudioPow(2) = 0

            SG_ADJ_BER = SG_ADJ_BER_BASE_M46 + txtLossAdj.Text
        Else
            ' Reached when the reply matches no model, or matches a model other than the checked
            ' button. No power tables are set and nothing is adjusted.
            WriteText(txtProgress, 2, "Model NG", "無線機が不一致か判別できません")
            Exit Sub
        End If

        ' Lv BER時の出力を追加
        If txt5Wadj.Enabled = True Then
            ' Optionally replaces only the highest output target with the value typed in txt5Wadj,
            ' and only when it lies strictly between 4500 and 6000. For example, 5500 gives about
            ' 37.40, while 4500, 6000 or non-numeric text keep the model default.
            If Val(txt5Wadj.Text) > 4500 AndAlso Val(txt5Wadj.Text) < 6000 Then arTxPower(2) = 10 * Math.Log10(Val(txt5Wadj.Text))
        End If
        '--- αの設定
        SG_ADJ_AGC_START = SG_ADJ_AGC_START_BASE + txtLossAdj.Text
        ' The AGC start level is capped at 50 after the loss is added. For example, a base plus
        ' loss of 53 is sent as 50.
        If SG_ADJ_AGC_START > 50 Then
            SG_ADJ_AGC_START = 50
        End If
        SG_ADJ_AGC_STOP = SG_ADJ_AGC_STOP_BASE + txtLossAdj.Text
        SG_ADJ_SQL1 = SG_ADJ_SQL1_BASE + txtLossAdj.Text
        ' The SQL9 and CS bases depend on whether the S71 button is checked; every other level
        ' uses one base for all models.
        If rdoModelS71.Checked = True Then
            ' S71
            SG_ADJ_SQL9 = SG_ADJ_SQL9_BASE_S71 + txtLossAdj.Text
            SG_ADJ_CS = SG_ADJ_CS_BASE_S71 + txtLossAdj.Text
        Else
            SG_ADJ_SQL9 = SG_ADJ_SQL9_BASE_OTHER + txtLossAdj.Text
            SG_ADJ_CS = SG_ADJ_CS_BASE_OTHER + txtLossAdj.Text
        End If
        SG_ADJ_SMT1 = SG_ADJ_SMT1_BASE + txtLossAdj.Text
        SG_ADJ_SMT3 = SG_ADJ_SMT3_BASE + txtLossAdj.Text
        SG_ADJ_SMT2_1 = SG_ADJ_SMT2_1_BASE + txtLossAdj.Text
        SG_ADJ_SMT2_12 = SG_ADJ_SMT2_12_BASE + txtLossAdj.Text

        '@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@@
        '=== 調整実行フェーズ(PC調整項目)

        Dim AdjNgFlg As Integer = 0

        '=== PC調整項目調整開始
        WriteText(txtProgress, 0, "Start Adjusting", "調整開始")

        '=== Bluetooth アドレスの設定
        If txtMacAddress.Visible = True Then
            ' The debug-off step is skipped for the M61, M62 and BU61D buttons. For every other
            ' model the run aborts if the radio never answers "OK" within 5 tries.
            If rdoModelM61.Checked = False AndAlso rdoModelM62.Checked = False AndAlso rdoModelBU61D.Checked = False Then
                ' M61/M62/BU61D以外
                '--- BTDEBUG:OFFに
                retry = 5
                While retry
                    If _serialIo.SioSendData("AL~BTDEBUGOFF", 50) = "OK" Then Exit While
                    retry -= 1
                    Wait(100)
                End While
                If retry = 0 Then
                    WriteText(txtProgress, 2, "Can't stop BT debug or Model NG. Try again.", "BTデバッグを停止できないか機種が異なります。再実行。")
                    Exit Sub
                End If
            End If
            ' Some models get an AL~ADJALLDISP command followed by a fixed pause of 2 or 3 seconds
            ' before the address is read. The reply to that command is not checked.
            If rdoModelS71.Checked Then
                '--- S71:すべてのROMパラメータ書込み(ダミーコマンド)
                _serialIo.SioSendData("AL~ADJALLDISP", 2000)
                Wait(2000)
            ElseIf rdoModelM61.Checked OrElse rdoModelM62.Checked OrElse rdoModelBU61D.Checked Then
                '--- M61:すべてのROMパラメータ書込み
                _serialIo.SioSendData("AL~ADJALLDISP", 2000)
                Wait(3000)
            End If

            '--- Bluetooth アドレスの取得、表示
            retry = 5
            Dim bt_address As String = ""
            While retry
                bt_address = _serialIo.SioSendData("AL~BTADDR", 1000)
                If String.IsNullOrEmpty(bt_address) Then
                    '' 空
                ElseIf Regex.IsMatch(bt_address, "^2442BC[0-9A-Fa-f]{6}$") Then
                    Exit While
                End If
                retry -= 1
                Wait(100)
            End While
            ' Shows the last reply even when it failed the pattern. A 12-character reply is split
            ' 4-2-6, so "AABBCCDDEEFF" displays as "AABB CC DDEEFF".
            If String.IsNullOrEmpty(bt_address) Then
                '' 空
            ElseIf bt_address.Length = 12 Then
                txtMacAddress.Text = Mid(bt_address, 1, 4) & " " & Mid(bt_address, 5, 2) & " " & Mid(bt_address, 7)
            Else
                txtMacAddress.Text = bt_address
            End If

            ' The counter reaches 0 only when no reply matched the pattern in 5 tries, and the run
            ' then stops with the last reply still visible.
            If retry = 0 Then
                WriteText(txtProgress, 2, "Bad Bluetooth address", "Bluetoothのアドレスを確認してください") : Exit Sub
            End If
        End If

        '--- RF014が必要であれば接続する(RF014は周波数、電力調整で使用)
        If (AdjChkVal And 1) Then
            If RF014Connect() <> 0 Then
                WriteText(txtProgress, 2, "Fail: connect to RF014", "RF014との接続に失敗しました") : Exit Sub
            Else
                btnCon.Enabled = False : btnDis.Enabled = True
            End If
        End If

        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        '--- 動作中チェック
        If rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked Then
            strRx = _serialIo.SioSendData("AL~RUN?", 100)
            If strRx <> "OK" Then
                retry = 15
                While retry
                    WriteText(txtProgress, 0, "Wait for staring : " & retry, "起動待ち。リトライ残り" & retry & "回")
                    Wait(1000)
                    If _serialIo.SioSendData("AL~RUN?", 100) = "OK" Then Exit While
                    retry -= 1
                End While
            End If
            If retry = 0 Then
                WriteText(txtProgress, 2, "Try again.", "もう一度やり直してください") : Exit Sub
            End If

            If _serialIo.SioSendData("AL~TEST", 1000) <> "OK" Then
                WriteText(txtProgress, 2, "Try again.", "もう一度やり直してください") : Exit Sub
            End If
        End If

        '--- 調整CHに設定する
        Dim strChCmd As String = "AL~CH" & Format(cmbCHadj.SelectedIndex + 1, "00")
        If _serialIo.SioSendData(strChCmd, 200) <> "OK" Then
            WriteText(txtProgress, 2, "CH set failed.", "無線機のチャンネル設定に失敗しました") : Exit Sub
        End If
        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        '--- 調整項目開始
        '---- 周波数調整用
        If rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked OrElse rdoModelBU70D.Checked OrElse rdoModelDC15.Checked OrElse rdoModelSTJRT.Checked OrElse rdoModelGSCRT.Checked Then
            If chkAdjFreq2.Visible = True AndAlso chkAdjFreq2.Checked = True Then
                ' 有効かつ選択されている
                If rdoModelDC15.Checked = True Then
                    WriteText(txtProgress, 0, "Start sub freq. adjusting", "周波数調整2開始")
                    AdjRet = AdjFreqProc("FREQ2125", 2)
                Else
                    WriteText(txtProgress, 0, "Start RX freq. adjusting", "受信用周波数調整開始")  ' freq.rx
                    AdjRet = AdjFreqProc("FREQR", 2)  ' freq.rx
                End If
                ' In this single-line If, both statements run only on failure: the NG flag is set
                ' and AL~RXW is sent, and the run then continues with the next item.
                If AdjRet Then AdjNgFlg = 1 : _serialIo.SioSendData("AL~RXW", 200)
            End If
        End If
        If chkAdjFreq.Visible = True AndAlso chkAdjFreq.Checked = True Then
            ' 有効かつ選択されている
            WriteText(txtProgress, 0, "Start freq. adjusting", "周波数調整開始")
            AdjRet = AdjFreqProc("FREQ", 2) ' freq.tx
            If AdjRet Then AdjNgFlg = 1 : _serialIo.SioSendData("AL~RXW", 200)
        End If

        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        '---- 送信電力調整用
        For idx_rf = 2 To 0 Step -1
            If chkAdjPow(idx_rf).Visible = True AndAlso chkAdjPow(idx_rf).Checked = True Then
                ' 有効かつ選択されている
                WriteText(txtProgress, 0, "Start TX power " & arIndex2Watt(idx_rf) & " adjusting", "パワー調整 " & arIndex2Watt(idx_rf) & " 開始")
                AdjRet = AdjPowProc(idx_rf, arTxPower(idx_rf), arAudioPow(idx_rf), arTxField(idx_rf))
                If AdjRet Then AdjNgFlg = 1 : _serialIo.SioSendData("AL~RXW", 200)
            End If

            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If
        Next

        ' For the DC15 button, the same chkAdjFreq2 box that selected the second frequency item
        ' also selects the "DEV2125" deviation item.
        If rdoModelDC15.Checked = True Then
            ' DC15のみ
            If chkAdjFreq2.Visible = True AndAlso chkAdjFreq2.Checked = True Then
                ' 有効かつ選択されている
                WriteText(txtProgress, 0, "Start DEV(for 21.25) adjusting", "DEV(for 21.25)調整開始")
                AdjRet = AdjDevProc("DEV2125")  ' dev
                If AdjRet Then AdjNgFlg = 1 : _serialIo.SioSendData("AL~RXW", 200)
            End If
        End If

        If chkAdjDev.Visible = True AndAlso chkAdjDev.Checked = True Then
            ' 有効かつ選択されている
            WriteText(txtProgress, 0, "Start DEV adjusting", "DEV調整開始")
            AdjRet = AdjDevProc("DEV")  ' dev
            If AdjRet Then AdjNgFlg = 1 : _serialIo.SioSendData("AL~RXW", 200)
        End If

        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        ' The STJRT button selects the "DEVCSR" item and every other model uses "DEVBT". Both go
        ' through AdjDevProc, and a failure sends AL~RXW as the other TX items do.
        If chkAdjDevBT.Visible = True AndAlso chkAdjDevBT.Checked = True Then
            ' 有効かつ選択されている
            If rdoModelSTJRT.Checked = True Then
                ' STJRTのみ
                WriteText(txtProgress, 0, "Start DEV CSR adjusting", "DEV CSR調整開始")
                AdjRet = AdjDevProc("DEVCSR")
            Else
                WriteText(txtProgress, 0, "Start DEV BT adjusting", "DEV BT調整開始")
                AdjRet = AdjDevProc("DEVBT")
            End If
            If AdjRet Then AdjNgFlg = 1 : _serialIo.SioSendData("AL~RXW", 200)
        End If

        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        '--- 無線機を受信に戻す
        If (AdjChkVal And 1) Then
            If CheckRigPower() Then
                WriteText(txtProgress, 4, "Transceiver can't change RX mode", "無線機が受信に戻れないため中断しました") : Exit Sub
            End If
        End If

        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        ' The AGC start and stop items exist only for this model group. They use the capped start
        ' level and the uncapped stop level computed earlier.
        If rdoModelS70.Checked OrElse rdoModelS71.Checked OrElse rdoModelBU70D.Checked OrElse rdoModelSTJR.Checked OrElse rdoModelGSCR.Checked OrElse rdoModelSTJRT.Checked OrElse rdoModelGSCRT.Checked Then
            '==== S70/S71/BU70D/STJR/GSCR/STJRT/GSCRT
            '=== AGCSTART/AGCSTOP調整用
            If chkAdjAGCstart.Visible = True AndAlso chkAdjAGCstart.Checked = True Then
                ' 有効かつ選択されている
                WriteText(txtProgress, 0, "Start AGC adjusting", "AGC調整開始")
                AdjRet = AdjSQLSMT("AGCSTART", SG_ADJ_AGC_START)
                If AdjRet Then AdjNgFlg = 1
            End If

            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If

            If chkAdjAGCstop.Visible = True AndAlso chkAdjAGCstop.Checked = True Then
                ' 有効かつ選択されている
                WriteText(txtProgress, 0, "Start AGCL adjusting", "AGCL調整開始")
                AdjRet = AdjSQLSMT("AGCSTOP", SG_ADJ_AGC_STOP)
                If AdjRet Then AdjNgFlg = 1
            End If

            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If
        End If

        ' DC15追加 2022.08.08
        If rdoModelM60.Checked OrElse rdoModelM61.Checked OrElse rdoModelM62.Checked OrElse rdoModelDC15.Checked OrElse rdoModelDC46.Checked OrElse rdoModelBU60D.Checked OrElse rdoModelBU61D.Checked Then
            '==== M60/M61/M62/DC15/DC46/BU60D/BU61D
            '=== RX Sense調整用
            If chkAdjSens.Visible = True AndAlso chkAdjSens.Checked = True Then
                ' 有効かつ選択されている
                WriteText(txtProgress, 0, "Start RX sense adjusting", "受信感度調整開始")  ' Sens.rx
                ' The receive sensitivity item runs only for the M6x, DC and BU6x group, with the
                ' fixed argument -5. It is not given one of the computed signal levels.
                AdjRet = AdjSens(-5)
                If AdjRet Then AdjNgFlg = 1
            End If

            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If

        End If

        '=== VOX調整用
        If rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked Then
            If chkAdjVox.Visible = True AndAlso chkAdjVox.Checked = True Then
                WriteText(txtProgress, 0, "Start getting VOX thresh Lv.", "VOX閾値取込開始")
                AdjRet = AdjVoxProc()
                If AdjRet Then AdjNgFlg = 1
            End If
        End If
        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        '=== SQL1調整用
        If chkAdjSql1.Visible = True AndAlso chkAdjSql1.Checked = True Then
            WriteText(txtProgress, 0, "Start getting SQL1 Lv.", "SQL1取込開始")
            AdjRet = AdjSQLSMT("SQL1", SG_ADJ_SQL1)
            If AdjRet Then AdjNgFlg = 1
        End If
        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        '=== SQL9調整用
        If chkAdjSql9.Visible = True AndAlso chkAdjSql9.Checked = True Then
            WriteText(txtProgress, 0, "Start getting SQL9 Lv.", "SQL9取込開始")
            AdjRet = AdjSQLSMT("SQL9", SG_ADJ_SQL9)
            If AdjRet Then AdjNgFlg = 1
        End If
        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        '=== CS調整用
        If chkAdjCS.Visible = True AndAlso chkAdjCS.Checked = True Then
            WriteText(txtProgress, 0, "Start getting CS Lv.", "CS取込開始")
            AdjRet = AdjSQLSMT("CS", SG_ADJ_CS)
            If AdjRet Then AdjNgFlg = 1
        End If
        '--- 通過チェック
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
        End If

        '=== CS逆ヘテロ調整用
        If rdoModelS70.Checked OrElse rdoModelS71.Checked OrElse rdoModelBU70D.Checked OrElse rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked OrElse rdoModelSTJR.Checked OrElse rdoModelGSCR.Checked OrElse rdoModelSTJRT.Checked OrElse rdoModelGSCRT.Checked Then
            '==== S70/S71/BU70D/DPX/STJR/GSCR/STJRT/GSCRT
            If chkAdjCSopp.Visible = True AndAlso chkAdjCSopp.Checked = True Then
                WriteText(txtProgress, 0, "Start getting CS rev Lv.", "CS逆ヘテロ取込開始")
                AdjRet = AdjSQLSMT("CSOPP", SG_ADJ_CS)
                If AdjRet Then AdjNgFlg = 1
            End If
            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If
        End If

        ' The four SMT items are skipped entirely on DPX models, whatever their checkboxes show.
        If rdoModelDPX1.Checked = False AndAlso rdoModelDPX2.Checked = False Then
            '==== DPX除く
            '=== SMT1調整用
            If chkAdjSmt1.Visible = True AndAlso chkAdjSmt1.Checked = True Then
                WriteText(txtProgress, 0, "Start getting SMT1 Lv.", "SMT1取込開始")
                AdjRet = AdjSQLSMT("SMT1", SG_ADJ_SMT1)
                If AdjRet Then AdjNgFlg = 1
            End If
            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If

            '=== SMT3調整用
            If chkAdjSmt3.Visible = True AndAlso chkAdjSmt3.Checked = True Then
                WriteText(txtProgress, 0, "Start getting SMT3 Lv.", "SMT3取込開始")
                AdjRet = AdjSQLSMT("SMT3", SG_ADJ_SMT3)
                If AdjRet Then AdjNgFlg = 1
            End If
            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If

            '=== SMT2-1調整用
            If chkAdjSmt21.Visible = True AndAlso chkAdjSmt21.Checked = True Then
                WriteText(txtProgress, 0, "Start getting SMT2-1 Lv.", "SMT2-1取込開始")
                AdjRet = AdjSQLSMT("SMT21", SG_ADJ_SMT2_1)
                If AdjRet Then AdjNgFlg = 1
            End If
            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If

            '=== SMT2-12調整用
            If chkAdjSmt212.Visible = True AndAlso chkAdjSmt212.Checked = True Then
                WriteText(txtProgress, 0, "Start getting SMT2-12 Lv.", "SMT2-12取込開始")
                AdjRet = AdjSQLSMT("SMT212", SG_ADJ_SMT2_12)
                If AdjRet Then AdjNgFlg = 1
            End If
            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If
        End If


        If rdoModelS70.Checked OrElse rdoModelS71.Checked OrElse rdoModelBU70D.Checked OrElse rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked OrElse rdoModelSTJR.Checked OrElse rdoModelGSCR.Checked OrElse rdoModelSTJRT.Checked OrElse rdoModelGSCRT.Checked Then
            'S70/S71/BU70D/DPX/STJR/GSCR/STJRT/GSCRT
            '=== BATT1取得
            If chkAdjBatt1.Visible = True AndAlso chkAdjBatt1.Checked = True Then
                WriteText(txtProgress, 0, "Start getting Batt Lv.", "電源電圧取込開始")
                AdjRet = AdjBattProc(1)
                If AdjRet Then AdjNgFlg = 1
            End If
            '--- 通過チェック
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
            End If

            ' BATT2 runs only when chkTexio is checked. The supply is set to 8.0 right after
            ' AdjBattProc(2) and before its result is tested, so the voltage changes whether or
            ' not the reading passed.
            If chkTexio.Checked = True Then
                '=== BATT2取得
                If chkAdjBatt2.Visible = True AndAlso chkAdjBatt2.Checked = True Then
                    WriteText(txtProgress, 0, "Start getting Batt Lv.", "電源電圧取込開始")
                    AdjRet = AdjBattProc(2)
                    SetPowerSupply(8.0, 1000)   '' ここでTEXIO出力電圧8.0V設定
                    If AdjRet Then AdjNgFlg = 1
                End If
                '--- 通過チェック
                If btnStop.Enabled = False Then
                    WriteText(txtProgress, 4, "Aborted", "中断しました") : Exit Sub
                End If
            End If
        End If

        '=== BER調整
        If chkAdjBER.Visible = True AndAlso chkAdjBER.Checked = True Then
            WriteText(txtProgress, 0, "Start BER", "BER測定開始")
            AdjRet = TestBERproc(SG_ADJ_BER, txtAdjBER, dblFreqAdj)
            If AdjRet Then AdjNgFlg = 1
        End If

        '--- BER(BT ON)
        If rdoModelS71.Checked OrElse rdoModelDPX2.Checked Then
            ' S71/DPX2のみ有効
            If chkAdjBERbt.Visible = True AndAlso chkAdjBERbt.Checked = True Then
                ' 有効かつ選択されている
                WriteText(txtProgress, 0, "Start BER(BT ON)", "BER(BT ON)測定開始")
                AdjRet = TestBERproc(SG_ADJ_BER, txtAdjBERbt, dblFreqAdj)
                If AdjRet Then AdjNgFlg = 1
            End If
        End If

        '=======================================================
        '=== 調整終了処理
        retry = 3
        While retry
            strRx = _serialIo.SioSendData("AL~ADJFIN", 1000)
            If strRx = "OK" Then Exit While
            WriteText(txtProgress, 3, "Closing process : " & retry, "終了処理中" & retry)
            Wait(1000)
            retry -= 1
        End While
        If retry = 0 Then
            WriteText(txtProgress, 2, "Closing process NG", "終了処理NG") : Exit Sub
        End If

        ' The summary reflects every item that ran. Any single nonzero helper result during the
        ' run produces the NG message, even if later items succeeded.
        If AdjNgFlg = 0 Then
            WriteText(txtProgress, 1, "Success adjusting", "調整が終了しました")
        Else
            WriteText(txtProgress, 2, "Finish adjusting(include NG)", "調整が終了しました(NG項目あり)")
        End If

        ' Clears the abort flag and releases the supply only on this normal completion path.
        btnStop.Enabled = False
        ReleasePowerSupply()

    End Sub

End Class
