' Runs one complete production test of a connected radio. It checks that at least one test item is
' selected, powers the unit and asks the radio over the serial link for its model reply. If that
' reply matches the selected model button, it derives pass limits and signal-generator levels from
' the model and the loss entered on the form. The selected tests then run in a fixed order; each
' helper returns 0 on pass, and any nonzero result only sets an error flag, so later tests still
' run. Between steps, a disabled Stop button ends the run as aborted. Otherwise the radio is told
' to finish, results are optionally saved to it, the overall verdict is shown and the supply is
' released.
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Base levels for the signal generator. At the start of each run every base is added to the
    ''' loss value from txtLossTest, and the sum goes into the matching non-constant field declared
    ''' below.
    ''' </summary>
    Private Const SG_TEST_BER_BASE_STJR As Double = 0
    Private Const SG_TEST_BER_BASE_GSCR As Double = 0
    Private Const SG_TEST_BER_BASE_S70 As Double = 0
    Private Const SG_TEST_BER_BASE_M60 As Double = 0
    Private Const SG_TEST_BER_BASE_M46 As Double = 0
    Private Const SG_TEST_SMT_ON_BASE_S70 As Double = 0
    Private Const SG_TEST_SMT_ON_BASE_M60 As Double = 0
    Private Const SG_TEST_SMT2_ON_BASE_S70 As Double = 0
    Private Const SG_TEST_SMT2_ON_BASE_M60 As Double = 0
    Private Const SG_TEST_CS_BASE_DPX1 As Double = 0
    Private Const SG_TEST_CS_BASE As Double = 0
    Private Const SG_TEST_SQL5_BASE As Double = 0
    Private Const SG_TEST_SMT_OFF_BASE As Double = 0
    Private Const SG_TEST_SMT2_OFF_BASE As Double = 0
    Private Const SG_TEST_AGC_STRONG_BASE As Double = 0
    Private Const SG_TEST_AGC_WEAK_BASE As Double = 0
    ''' <summary>
    ''' Per-run generator levels, each equal to a base constant plus the normalized loss. They are
    ''' form fields, so they keep the last run's values until the next run recomputes them; none is
    ''' read before being set in the current run.
    ''' </summary>
    Dim SG_TEST_BER, SG_TEST_SMT_ON, SG_TEST_SMT2_ON, SG_TEST_CS, SG_TEST_SQL5, SG_TEST_SMT_OFF, SG_TEST_SMT2_OFF, SG_TEST_AGC_STRONG, SG_TEST_AGC_WEAK As Double

#Region "メイン割り込み処理"
    ''' <summary>
    ''' Drives the whole test sequence on the UI thread. It returns early (via Return) on any setup
    ''' or communication failure. It only reaches the final verdict, Stop disable and power release
    ''' when every step and the closing handshake succeed.
    ''' </summary>
    Private Sub btnTest_Click_sub(sender As Object, e As EventArgs)
        Dim iRet, k, i As Integer
        Dim iSmtLevel(2) As Double
        Dim dHighLevel(2) As Double
        Dim dLowLevel(2) As Double
        Dim dAcprHigh(2) As Double
        Dim dHarmLevel(2) As Double

        ' Cleared first so an early return never leaves the previous unit's Bluetooth address on
        ' screen.
        txtMacAddress.Text = ""

        ' The second argument to WriteText selects the kind of message; every call passes the same
        ' text in English and Japanese.
        WriteText(txtProgress, 0, "", "")
        Dim iErrFlag As Integer
        Dim strError As String '保存用
        Dim strTemp As String

        '検査が選択されているか確認
        Dim intCheckedTestItem As Integer = 0
        ' Builds a bit mask of the selected items. Bit 1 marks items that need the measuring
        ' instrument link (RF014Connect, CheckRigPower). Bit 2 marks the temperature, battery and
        ' current items, which do not. For example, ticking only battery gives 2, so the run skips
        ' the instrument connection.
        If chkTestTemp.Visible AndAlso chkTestTemp.Checked Then intCheckedTestItem = intCheckedTestItem Or 2
        If chkTestFreq.Visible AndAlso chkTestFreq.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestPow(2).Visible AndAlso chkTestPow(2).Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestPow(1).Visible AndAlso chkTestPow(1).Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestPow(0).Visible AndAlso chkTestPow(0).Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestDev.Visible AndAlso chkTestDev.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestSql.Visible AndAlso chkTestSql.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestBERbt.Visible AndAlso chkTestBERbt.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestSmt.Visible AndAlso chkTestSmt.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestSmt2.Visible AndAlso chkTestSmt2.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestCS.Visible AndAlso chkTestCS.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestBER.Visible AndAlso chkTestBER.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestObw.Visible AndAlso chkTestObw.Checked Then intCheckedTestItem = intCheckedTestItem Or 1

        If chkTestAcpr(2).Visible AndAlso chkTestAcpr(2).Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestAcpr(1).Visible AndAlso chkTestAcpr(1).Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestAcpr(0).Visible AndAlso chkTestAcpr(0).Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestHarm(2).Visible AndAlso chkTestHarm(2).Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestHarm(1).Visible AndAlso chkTestHarm(1).Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestHarm(0).Visible AndAlso chkTestHarm(0).Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestFskError.Visible AndAlso chkTestFskError.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestAgc.Visible AndAlso chkTestAgc.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestBatt.Visible AndAlso chkTestBatt.Checked Then intCheckedTestItem = intCheckedTestItem Or 2
        If chkTestCurrent.Visible AndAlso chkTestCurrent.Checked Then intCheckedTestItem = intCheckedTestItem Or 2

        If chkTestFreq2.Visible AndAlso chkTestFreq2.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestDev2.Visible AndAlso chkTestDev2.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestBER26V.Visible AndAlso chkTestBER26V.Checked Then intCheckedTestItem = intCheckedTestItem Or 1

        If chkTest1KHZ.Visible AndAlso chkTest1KHZ.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestDevBT.Visible AndAlso chkTestDevBT.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        If chkTestFskErrorBT.Visible AndAlso chkTestFskErrorBT.Checked Then intCheckedTestItem = intCheckedTestItem Or 1
        ' Zero means no visible item is ticked; nothing has been powered or sent yet, so returning
        ' here changes no hardware state.
        If intCheckedTestItem = 0 Then
            WriteText(txtProgress, 2, "Select Test Item(s)", "テストする項目が選択されていません")
            Return
        End If
        '電源ON
        SetPowerSupply((txtTexioInit.Text), 1000)
        ' From here on, btnStop.Enabled doubles as the "run in progress" flag checked between
        ' steps. A run counts as aborted whenever it reads False before the end.
        btnStop.Enabled = True

        '_DPX1/2_______________
        If rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked Then
            ' Up to five attempts with a 50 ms reply timeout and a 100 ms pause. k reaches 0 only
            ' when all five fail; a success on the last try exits with k = 1.
            k = 5
            Do While k <> 0
                If _serialIo.SioSendData("AL~LCDX", 50) = "OK" Then Exit Do
                k -= 1
                Wait(100)
            Loop
            If k = 0 Then
                WriteText(txtProgress, 2, "Can't stop LCD or Model NG. Try again.", "LCDを停止できないか機種が異なります。再実行。")
                Return
            End If
        End If

        '_Normarizing
        txtLossTest.Text = Val(txtLossTest.Text)

        '_MODEL_CHECK__________
        strModel = _serialIo.SioSendData("AL~WHO", 200)
        ' Several accepted replies are compared with trailing spaces, so the radio's reply must
        ' match that padding exactly. The generic model button accepts any reply, including an
        ' empty one.
        If rdoModelGen.Checked _
         OrElse (strModel = "DJ-DPS70" AndAlso rdoModelS70.Checked) _
         OrElse (strModel = "DJ-DPS71" AndAlso rdoModelS71.Checked) _
         OrElse (strModel = "DJ-BU70D" AndAlso rdoModelBU70D.Checked) _
         OrElse (strModel = "DJ-DPX1 " AndAlso rdoModelDPX1.Checked) _
         OrElse (strModel = "DJ-DPX2 " AndAlso rdoModelDPX2.Checked) _
         OrElse ((strModel = "XESTJR  " OrElse strModel = "XESTJR2 ") AndAlso rdoModelSTJR.Checked) _
         OrElse (strModel = "XEGSCR  " AndAlso rdoModelGSCR.Checked) _
         OrElse (strModel = "XESTJRT " AndAlso rdoModelSTJRT.Checked) _
         OrElse (strModel = "XEGSCRT " AndAlso rdoModelGSCRT.Checked) _
         Then
            '_ARRAY_SET___________
            iSmtLevel(0) = 10 * Math.Log10(800)
            ' Limits are kept as 10·log10 of a linear value, one per power index (the same index
            ' used with arIndex2Watt). For example, 10·log10(1100) ≈ 30.41 and 10·log10(5400) ≈
            ' 37.32.
            dHighLevel(0) = 10 * Math.Log10(1100)
            iSmtLevel(1) = 10 * Math.Log10(1800)
            dHighLevel(1) = 10 * Math.Log10(2200)
            iSmtLevel(2) = 10 * Math.Log10(5000)
            dHighLevel(2) = 10 * Math.Log10(5400)

            ' TestPowProc receives low and ACPR-high limits as separate arrays. They start as
            ' copies of the SMT and high levels, but only dLowLevel(2) and iSmtLevel(2) can later
            ' be changed by the 5 W entry.
            dLowLevel(0) = iSmtLevel(0)
            dAcprHigh(0) = dHighLevel(0)
            dLowLevel(1) = iSmtLevel(1)
            dAcprHigh(1) = dHighLevel(1)
            dLowLevel(2) = iSmtLevel(2)
            dAcprHigh(2) = dHighLevel(2)

            ' Harmonic limits per power index, used only by TestHarmonics near the end of the run.
            dHarmLevel(0) = -58
            dHarmLevel(1) = -61
            dHarmLevel(2) = -61
            If rdoModelSTJR.Checked OrElse rdoModelSTJRT.Checked Then
                ' This sum and the others use the loss text as normalized by Val above.
                SG_TEST_BER = SG_TEST_BER_BASE_STJR + txtLossTest.Text
            ElseIf rdoModelGSCR.Checked Then
                SG_TEST_BER = SG_TEST_BER_BASE_GSCR + txtLossTest.Text
            Else
                SG_TEST_BER = SG_TEST_BER_BASE_S70 + txtLossTest.Text
            End If
            SG_TEST_SMT_ON = SG_TEST_SMT_ON_BASE_S70 + txtLossTest.Text
            SG_TEST_SMT2_ON = SG_TEST_SMT2_ON_BASE_S70 + txtLossTest.Text
        ElseIf (strModel = "DR-DPM60" AndAlso rdoModelM60.Checked) _
         OrElse (strModel = "DR-DPM61" AndAlso rdoModelM61.Checked) _
         OrElse (strModel = "DR-DPM62" AndAlso rdoModelM62.Checked) _
         Then
            '_ARRAY_SET___________
            iSmtLevel(0) = 10 * Math.Log10(800)
            ' This group uses wider windows than the first group at indices 0 and 1. For example,
            ' index 1 spans 10·log10(1700) ≈ 32.30 to 10·log10(2300) ≈ 33.62.
            dHighLevel(0) = 10 * Math.Log10(1200)
            iSmtLevel(1) = 10 * Math.Log10(1700)
            dHighLevel(1) = 10 * Math.Log10(2300)
            iSmtLevel(2) = 10 * Math.Log10(5000)
            dHighLevel(2) = 10 * Math.Log10(5400)

            dLowLevel(0) = iSmtLevel(0)
            dAcprHigh(0) = dHighLevel(0)
            dLowLevel(1) = iSmtLevel(1)
            dAcprHigh(1) = dHighLevel(1)
            dLowLevel(2) = iSmtLevel(2)
            dAcprHigh(2) = dHighLevel(2)

            dHarmLevel(0) = -58
            dHarmLevel(1) = -61
            dHarmLevel(2) = -61
            ' The three receive-side levels for this group come from the M60 bases.
            SG_TEST_BER = SG_TEST_BER_BASE_M60 + txtLossTest.Text
            SG_TEST_SMT_ON = SG_TEST_SMT_ON_BASE_M60 + txtLossTest.Text
            SG_TEST_SMT2_ON = SG_TEST_SMT2_ON_BASE_M60 + txtLossTest.Text

            'DC15追加
        ElseIf Mid(strModel, 1, 6) = "XEDC15" AndAlso rdoModelDC15.Checked Then
            '_ARRAY_SET___________
            iSmtLevel(0) = 10 * Math.Log10(800)
            dHighLevel(0) = 10 * Math.Log10(1200)
            iSmtLevel(1) = 10 * Math.Log10(1700)
            dHighLevel(1) = 10 * Math.Log10(2300)
            iSmtLevel(2) = 10 * Math.Log10(5000)
            dHighLevel(2) = 10 * Math.Log10(5400)

            dLowLevel(0) = iSmtLevel(0)
            dAcprHigh(0) = dHighLevel(0)
            dLowLevel(1) = iSmtLevel(1)
            dAcprHigh(1) = dHighLevel(1)
            dLowLevel(2) = iSmtLevel(2)
            dAcprHigh(2) = dHighLevel(2)

            dHarmLevel(0) = -58
            dHarmLevel(1) = -61
            dHarmLevel(2) = -61
            SG_TEST_BER = SG_TEST_BER_BASE_M60 + txtLossTest.Text
            SG_TEST_SMT_ON = SG_TEST_SMT_ON_BASE_M60 + txtLossTest.Text
            SG_TEST_SMT2_ON = SG_TEST_SMT2_ON_BASE_M60 + txtLossTest.Text

            'DC46追加
        ElseIf Mid(strModel, 1, 6) = "XEDC46" AndAlso rdoModelDC46.Checked Then
            '_ARRAY_SET___________
            iSmtLevel(0) = 10 * Math.Log10(800)
            dHighLevel(0) = 10 * Math.Log10(1200)
            iSmtLevel(1) = 10 * Math.Log10(1700)
            dHighLevel(1) = 10 * Math.Log10(2300)
            iSmtLevel(2) = 10 * Math.Log10(5000)
            dHighLevel(2) = 10 * Math.Log10(5400)

            dLowLevel(0) = iSmtLevel(0)
            dAcprHigh(0) = dHighLevel(0)
            dLowLevel(1) = iSmtLevel(1)
            dAcprHigh(1) = dHighLevel(1)
            dLowLevel(2) = iSmtLevel(2)
            dAcprHigh(2) = dHighLevel(2)

            dHarmLevel(0) = -58
            dHarmLevel(1) = -61
            dHarmLevel(2) = -61

            ' The BER level comes from the M46 base, while the two SMT levels still use the M60
            ' bases.
            SG_TEST_BER = SG_TEST_BER_BASE_M46 + txtLossTest.Text
            SG_TEST_SMT_ON = SG_TEST_SMT_ON_BASE_M60 + txtLossTest.Text
            SG_TEST_SMT2_ON = SG_TEST_SMT2_ON_BASE_M60 + txtLossTest.Text

        ElseIf (strModel = "DR-BU60D" AndAlso rdoModelBU60D.Checked) _
         OrElse (strModel = "DR-BU61D" AndAlso rdoModelBU61D.Checked) _
         Then
            '_ARRAY_SET___________
            iSmtLevel(0) = 10 * Math.Log10(800)
            dHighLevel(0) = 10 * Math.Log10(1200)
            iSmtLevel(1) = 10 * Math.Log10(1700)
            dHighLevel(1) = 10 * Math.Log10(2300)
            iSmtLevel(2) = 10 * Math.Log10(5000)
            dHighLevel(2) = 10 * Math.Log10(5400)

            dLowLevel(0) = iSmtLevel(0)
            dAcprHigh(0) = dHighLevel(0)
            dLowLevel(1) = iSmtLevel(1)
            dAcprHigh(1) = dHighLevel(1)
            dLowLevel(2) = iSmtLevel(2)
            dAcprHigh(2) = dHighLevel(2)

            dHarmLevel(0) = -58
            dHarmLevel(1) = -61
            dHarmLevel(2) = -61
            ' This group uses the same base choice as the preceding group: M46 for BER, M60 for
            ' both SMT levels.
            SG_TEST_BER = SG_TEST_BER_BASE_M46 + txtLossTest.Text
            SG_TEST_SMT_ON = SG_TEST_SMT_ON_BASE_M60 + txtLossTest.Text
            SG_TEST_SMT2_ON = SG_TEST_SMT2_ON_BASE_M60 + txtLossTest.Text
        Else
            ' Any mismatch between the reply and the selected button ends the run before any test.
            ' The power supply stays as set above.
            WriteText(txtProgress, 2, "Model NG", "無線機が不一致か判別できません")
            Return
        End If

        '_5wjudge______
        If txt5Wjudge.Enabled Then
            ' Only an entry strictly between 4500 and 6000 is used. For example, 5200 gives
            ' 10·log10(5200) ≈ 37.16, which replaces both iSmtLevel(2) and dLowLevel(2).
            ' dHighLevel(2) and dAcprHigh(2) stay at about 37.32. Entries of 4500 or 6000 and
            ' below or above are ignored.
            If (Val(txt5Wjudge.Text)) > 4500 AndAlso (Val(txt5Wjudge.Text) < 6000) Then
                iSmtLevel(2) = 10 * Math.Log10(Val(txt5Wjudge.Text))
                dLowLevel(2) = iSmtLevel(2)
            End If
        End If

        '_Model_Dependent_Setting(4)____
        If (strModel = "DJ-DPX1 " AndAlso rdoModelDPX1.Checked) _
           OrElse (strModel = "DJ-DPX2 " AndAlso rdoModelDPX2.Checked) _
           Then
            ' Only the DPX models use a different base for the CS level; every other model uses
            ' SG_TEST_CS_BASE.
            SG_TEST_CS = SG_TEST_CS_BASE_DPX1 + txtLossTest.Text
        Else
            SG_TEST_CS = SG_TEST_CS_BASE + txtLossTest.Text
        End If

        SG_TEST_SQL5 = SG_TEST_SQL5_BASE + txtLossTest.Text
        SG_TEST_SMT_OFF = SG_TEST_SMT_OFF_BASE + txtLossTest.Text
        SG_TEST_SMT2_OFF = SG_TEST_SMT2_OFF_BASE + txtLossTest.Text

        SG_TEST_AGC_STRONG = SG_TEST_AGC_STRONG_BASE + txtLossTest.Text
        ' The strong AGC level is capped at 50 after the loss is added. For example, a sum of 52.3
        ' becomes 50, while the weak level is never capped.
        If SG_TEST_AGC_STRONG > 50 Then
            SG_TEST_AGC_STRONG = 50
        End If
        SG_TEST_AGC_WEAK = SG_TEST_AGC_WEAK_BASE + txtLossTest.Text

        ' iErrFlag only ever goes from 0 to 1. It decides between the two final messages but never
        ' stops the sequence.
        iErrFlag = 0
        WriteText(txtProgress, 0, "Start Testing", "検査開始")
        If txtMacAddress.Visible Then
            ' The debug-off command is not sent to these three models. They go straight to the
            ' display command and address query below.
            If (Not rdoModelM61.Checked) AndAlso (Not rdoModelM62.Checked) AndAlso (Not rdoModelBU61D.Checked) Then

                k = 5
                Do While k <> 0
                    If _serialIo.SioSendData("AL~BTDEBUGOFF", 50) = "OK" Then Exit Do
                    k -= 1
                    Wait(100)
                Loop
                If k = 0 Then
                    WriteText(txtProgress, 2, "Can't stop BT debug or Model NG. Try again.", "BTデバッグを停止できないか機種が異なります。再実行。")
                    Return
                End If

            End If

            'S71追加
            If rdoModelS71.Checked Then
                ' The pause after the command is fixed at 2 s for this model, and 3 s for the
                ' following group. The command's own reply is not checked.
                _serialIo.SioSendData("AL~ADJALLDISP", 2000)
                Wait(2000)
                'M61追加
            ElseIf rdoModelM61.Checked OrElse rdoModelM62.Checked OrElse rdoModelBU61D.Checked Then
                _serialIo.SioSendData("AL~ADJALLDISP", 2000)
                Wait(3000)
            End If

            k = 5
            strTemp = ""
            Do While k <> 0
                ' A reply counts as valid only if it is exactly 12 characters: a fixed
                ' six-character prefix followed by six hex digits. Empty or malformed replies use
                ' up one of the five attempts.
                strTemp = _serialIo.SioSendData("AL~BTADDR", 1000)
                If String.IsNullOrEmpty(strTemp) Then
                ElseIf Regex.IsMatch(strTemp, "^2442BC[0-9A-Fa-f]{6}$") Then
                    Exit Do
                End If
                k -= 1
                Wait(100)
            Loop

            ' The last reply is shown even if it failed validation, so the operator sees what the
            ' radio sent. A 12-character reply is split 4-2-6; for example, "ABCDEF012345" is
            ' shown as "ABCD EF 012345".
            If String.IsNullOrEmpty(strTemp) Then
            ElseIf strTemp.Length = 12 Then
                txtMacAddress.Text = Mid(strTemp, 1, 4) & " " & Mid(strTemp, 5, 2) & " " & Mid(strTemp, 7)
            Else
                txtMacAddress.Text = strTemp
            End If

            If k = 0 Then
                WriteText(txtProgress, 2, "Bad Bluetooth address:" & strTemp, "Bluetoothのアドレスがおかしい:" & strTemp)
                Return
            End If
        End If

        '_START_CONNECTION_RF014_____
        If intCheckedTestItem And 1 Then
            If RF014Connect() = 0 Then
                btnCon.Enabled = False
                btnDis.Enabled = True
            Else
                WriteText(txtProgress, 2, "Fail: connect to RF014", "RF014との接続に失敗しました")
                Return
            End If
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If
        '_START_ONE_BY_ONE___________
        If rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked Then
            ' On DPX models the radio is polled for readiness before the test command. If the
            ' first query answers OK, the wait loop is skipped and the check below sees k still
            ' nonzero from the LCD loop, which would have returned had it reached 0.
            strRx = _serialIo.SioSendData("AL~RUN?", 100)
            If strRx <> "OK" Then
                ' Up to 15 further queries, one second apart, so the radio gets roughly 15 s to
                ' come up.
                k = 15
                Do While k <> 0
                    WriteText(txtProgress, 0, "Wait for staring : " & k, "起動待ち。リトライ残り" & k & "回")
                    Wait(1000)
                    If _serialIo.SioSendData("AL~RUN?", 100) = "OK" Then Exit Do
                    k -= 1
                Loop
            End If
            If k = 0 Then
                WriteText(txtProgress, 2, "Try again.", "もう一度やり直してください")
                Return
            End If

            If _serialIo.SioSendData("AL~TEST", 1000) <> "OK" Then
                WriteText(txtProgress, 2, "Try again.", "もう一度やり直してください")
                Return
            End If
        End If

        '_無線機のチャンネル設定__________
        strTemp = "AL~CH" & Format(cmbCHtest.SelectedIndex + 1, "00")
        If _serialIo.SioSendData(strTemp, 200) <> "OK" Then
            WriteText(txtProgress, 2, "CH set failed.", "無線機のチャンネル設定に失敗しました")
            Return
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If
        '_温度センサ検査__________
        If chkTestTemp.Visible AndAlso chkTestTemp.Checked Then
            WriteText(txtProgress, 0, "Start Temp. test", "温度センサ検査開始")
            iRet = TestTempProc()
            If iRet <> 0 Then iErrFlag = 1

        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_受信用周波数検査_______
        If rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked OrElse rdoModelBU70D.Checked OrElse rdoModelDC15.Checked OrElse rdoModelSTJRT.Checked OrElse rdoModelGSCRT.Checked Then
            If chkTestFreq2.Visible AndAlso chkTestFreq2.Checked Then
                If rdoModelDC15.Checked Then
                    WriteText(txtProgress, 0, "Start sub freq. test", "周波数検査2開始")
                    iRet = TestFreqProc("FREQ2125", 2)
                Else
                    WriteText(txtProgress, 0, "Start RX freq. test", "受信用周波数検査開始")
                    iRet = TestFreqProc("FREQR", 2)
                End If
                If iRet <> 0 Then
                    iErrFlag = 1
                    ' After a failed test the radio is sent AL~RXW before the sequence moves on.
                    ' The receive-side tests further down never send it.
                    _serialIo.SioSendData("AL~RXW", 200)
                End If
            End If
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました")
                Return
            End If
        End If

        '_周波数検査_______
        If chkTestFreq.Visible AndAlso chkTestFreq.Checked Then
            WriteText(txtProgress, 0, "Start freq. test", "周波数検査開始")
            iRet = TestFreqProc("FREQ", 2)
            If iRet <> 0 Then
                iErrFlag = 1
                _serialIo.SioSendData("AL~RXW", 200)
            End If
        End If

        '_パワー検査_______
        For i = 2 To 0 Step -1
            If chkTestPow(i).Visible AndAlso chkTestPow(i).Checked Then
                WriteText(txtProgress, 0, "Start TX power " & arIndex2Watt(i) & " test", "パワー検査 " & arIndex2Watt(i) & " 開始")
                iRet = TestPowProc(i, iSmtLevel(i), dHighLevel(i), dLowLevel(i), dAcprHigh(i))
                If iRet <> 0 Then
                    iErrFlag = 1
                    _serialIo.SioSendData("AL~RXW", 200)
                End If
            End If
            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました")
                Return
            End If
        Next

        '_DEV検査_______ DC15,M60はモード違い
        If rdoModelDC15.Checked Then '21.25
            If chkTestDev2.Visible AndAlso chkTestDev2.Checked Then
                WriteText(txtProgress, 0, "Start DEV(for 21.25) test", "DEV(21.25MHz)検査開始")
                ' Runs only for DC15 and only with its own checkbox. It uses the same 1083–1323
                ' window that the ordinary DEV test uses for this model group.
                iRet = TestDevProc("DEV2125", 1083, 1323)
                If iRet <> 0 Then
                    iErrFlag = 1
                    _serialIo.SioSendData("AL~RXW", 200)
                End If
            End If
        End If
        If chkTestDev.Visible AndAlso chkTestDev.Checked Then
            WriteText(txtProgress, 0, "Start DEV test", "DEV検査開始")
            ' The two windows share the centre 1203. The first is ±24.06, which is 2 % of 1203;
            ' the second is ±120, about 10 %. Between them the two model groups cover every model
            ' accepted by the model check, so iRet is always set here.
            If rdoModelGen.Checked OrElse rdoModelS70.Checked OrElse rdoModelS71.Checked OrElse rdoModelBU70D.Checked OrElse rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked OrElse rdoModelSTJR.Checked OrElse rdoModelGSCR.Checked OrElse rdoModelSTJRT.Checked OrElse rdoModelGSCRT.Checked Then
                iRet = TestDevProc("DEV", 1178.94, 1227.06)
            ElseIf rdoModelM60.Checked OrElse rdoModelM61.Checked OrElse rdoModelM62.Checked OrElse rdoModelDC15.Checked OrElse rdoModelDC46.Checked OrElse rdoModelBU60D.Checked OrElse rdoModelBU61D.Checked Then
                iRet = TestDevProc("DEV", 1083, 1323)
            End If
            If iRet <> 0 Then
                iErrFlag = 1
                _serialIo.SioSendData("AL~RXW", 200)
            End If
        End If
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_DEV検査_BT
        If chkTestDevBT.Visible AndAlso chkTestDevBT.Checked Then
            If rdoModelSTJRT.Checked Then
                WriteText(txtProgress, 0, "Start DEV(for CSR) test", "DEV(CSR)検査開始")
                ' The STJRT variant measures a separate mode against 980–1020 (1000 ± 20). Other
                ' models use DEVBT with the narrow 1203 ± 24.06 window.
                iRet = TestDevProc("DEVCSR", 980, 1020)
            Else
                WriteText(txtProgress, 0, "Start DEV BT test", "DEV BT検査開始")
                iRet = TestDevProc("DEVBT", 1178.94, 1227.06)
            End If
            If iRet <> 0 Then
                iErrFlag = 1
                _serialIo.SioSendData("AL~RXW", 200)
            End If
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_FSKエラー検査_______
        If chkTestFskError.Visible AndAlso chkTestFskError.Checked Then
            WriteText(txtProgress, 0, "Start FSK error test", "FSKエラー検査開始")
            iRet = TestFskErrorProc("")
            If iRet <> 0 Then
                iErrFlag = 1
                _serialIo.SioSendData("AL~RXW", 200)
            End If
        End If
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_FSKエラー検査(BT)
        If chkTestFskErrorBT.Visible AndAlso chkTestFskErrorBT.Checked Then
            If rdoModelSTJRT.Checked Then
                WriteText(txtProgress, 0, "Start FSK error CSR test", "FSKエラーCSR検査開始")
                ' The argument chooses the FSK error variant: empty for the main test, "CSR" for
                ' STJRT and "BT" for the rest.
                iRet = TestFskErrorProc("CSR")
            Else
                WriteText(txtProgress, 0, "Start FSK error BT test", "FSKエラーBT検査開始")
                iRet = TestFskErrorProc("BT")
            End If
            If iRet <> 0 Then
                iErrFlag = 1
                _serialIo.SioSendData("AL~RXW", 200)
            End If
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If


        '_ここから受信検査_______
        '_Resume receive status
        If intCheckedTestItem And 1 Then
            ' Before the receive-side tests, the radio must confirm it is back in receive mode
            ' whenever any instrument-linked item was selected. A nonzero result aborts the run,
            ' unlike a failed test.
            If CheckRigPower() <> 0 Then
                WriteText(txtProgress, 4, "Transceiver can't change RX mode", "無線機が受信に戻れないため中断しました")
                Return
            End If
        End If
        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_SQL検査_______
        If chkTestSql.Visible AndAlso chkTestSql.Checked Then
            WriteText(txtProgress, 0, "Start SQL test", "SQL検査開始")
            ' SQL, SMT and CS each get one automatic retry with the same level. Only a second
            ' failure sets the error flag.
            iRet = TestSQLproc(SG_TEST_SQL5)
            If iRet <> 0 Then
                WriteText(txtProgress, 0, "Retry SQL test", "SQL検査リトライ")
                iRet = TestSQLproc(SG_TEST_SQL5)
                If iRet <> 0 Then
                    iErrFlag = 1
                End If
            End If
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_SMT検査_______
        'DPX1/2は予測ノイズなのでなし
        If rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked Then

        Else
            If chkTestSmt.Visible AndAlso chkTestSmt.Checked Then
                WriteText(txtProgress, 0, "Start SMT test", "SMT検査開始")
                iRet = TestSMTproc(SG_TEST_SMT_ON, 2, SG_TEST_SMT_OFF)
                If iRet <> 0 Then
                    WriteText(txtProgress, 0, "Retry SMT test", "SMT検査リトライ")
                    iRet = TestSMTproc(SG_TEST_SMT_ON, 2, SG_TEST_SMT_OFF)

                    If iRet <> 0 Then
                        iErrFlag = 1
                    End If
                End If
            End If

            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました")
                Return
            End If

            '_SMT2検査_______
            If chkTestSmt2.Visible AndAlso chkTestSmt2.Checked Then
                WriteText(txtProgress, 0, "Start SMT2 test", "SMT2検査開始")
                ' SMT2 has no retry; a single failure marks the run NG. Its second argument is 12,
                ' where the first SMT test passes 2.
                iRet = TestSMT2proc(SG_TEST_SMT2_ON, 12, SG_TEST_SMT2_OFF)
                If iRet <> 0 Then
                    iErrFlag = 1
                End If
            End If

            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました")
                Return
            End If
        End If

        '_CS検査_______
        If chkTestCS.Visible AndAlso chkTestCS.Checked Then
            WriteText(txtProgress, 0, "Start CS test", "CS検査開始")
            iRet = TestCSproc(SG_TEST_CS)
            If iRet <> 0 Then
                WriteText(txtProgress, 0, "Retry CS test", "CS検査リトライ")
                iRet = TestCSproc(SG_TEST_CS)
                If iRet <> 0 Then
                    iErrFlag = 1
                End If
            End If
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_BER検査_______
        If chkTestBER.Visible AndAlso chkTestBER.Checked Then
            WriteText(txtProgress, 0, "Start BER test", "BER測定開始")
            ' The target text box tells TestBERproc which result field to fill. The same generator
            ' level and dblFreqTest serve all three BER variants in this handler.
            iRet = TestBERproc(SG_TEST_BER, txtTestBER, dblFreqTest)
            If iRet <> 0 Then
                iErrFlag = 1
            End If
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_BER(BT on)検査_______
        If rdoModelS71.Checked OrElse rdoModelDPX2.Checked Then
            If chkTestBERbt.Visible AndAlso chkTestBERbt.Checked Then
                WriteText(txtProgress, 0, "Start BER(BT ON)", "BER(BT ON)測定開始")
                iRet = TestBERproc(SG_TEST_BER, txtTestBERbt, dblFreqTest)
                If iRet <> 0 Then
                    iErrFlag = 1
                End If
            End If
        End If


        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_AGC検査_______
        If rdoModelS70.Checked OrElse rdoModelS71.Checked OrElse rdoModelBU70D.Checked OrElse rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked OrElse rdoModelSTJR.Checked OrElse rdoModelGSCR.Checked OrElse rdoModelSTJRT.Checked OrElse rdoModelGSCRT.Checked Then
            If chkTestAgc.Visible AndAlso chkTestAgc.Checked Then
                WriteText(txtProgress, 0, "Start AGC test", "AGC検査開始")
                ' The weak level comes first, then the strong level that was capped at 50 earlier.
                iRet = TestAGCproc(SG_TEST_AGC_WEAK, SG_TEST_AGC_STRONG)
                If iRet <> 0 Then
                    iErrFlag = 1
                End If
            End If

            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました")
                Return
            End If
        End If

        '_1kHz検査_______
        If chkTest1KHZ.Visible AndAlso chkTest1KHZ.Checked Then
            WriteText(txtProgress, 0, "Start 1kHz sound test", "1kHz検査開始")
            iRet = Test1kHzProc()
            If iRet <> 0 Then
                iErrFlag = 1
            End If
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_Texio検査_______
        If rdoModelS70.Checked OrElse rdoModelS71.Checked OrElse rdoModelBU70D.Checked OrElse rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked OrElse rdoModelSTJR.Checked OrElse rdoModelGSCR.Checked OrElse rdoModelSTJRT.Checked OrElse rdoModelGSCRT.Checked Then
            ' Battery and current tests run only when the power-supply option box is ticked as
            ' well as their own boxes.
            If chkTexio.Visible AndAlso chkTexio.Checked Then
                'Texio検査_Batt_______
                If chkTestBatt.Visible AndAlso chkTestBatt.Checked Then
                    WriteText(txtProgress, 0, "Start Battery test", "電池検査開始")
                    iRet = TestBattProc()
                    ' The supply is set back with the fixed value 8 whatever the battery result,
                    ' so the tests that follow run on that supply setting.
                    SetPowerSupply(8, 1000)
                    If iRet <> 0 Then
                        iErrFlag = 1
                    End If
                End If

                If btnStop.Enabled = False Then
                    WriteText(txtProgress, 4, "Aborted", "中断しました")
                    Return
                End If

                '_Current検査_______
                If chkTestCurrent.Visible AndAlso chkTestCurrent.Checked Then
                    WriteText(txtProgress, 0, "Start Current test", "電流確認")
                    iRet = TestCurrentProc()
                    If iRet <> 0 Then
                        iErrFlag = 1
                    End If
                End If

                If btnStop.Enabled = False Then
                    WriteText(txtProgress, 4, "Aborted", "中断しました")
                    Return
                End If
            End If
        End If

        '_OBW検査_______
        If chkTestObw.Visible AndAlso chkTestObw.Checked Then
            WriteText(txtProgress, 0, "Start OBW test", "OBW検査開始")

            ' The OBW limit depends only on the model group: 5800 for this list, 4000 for
            ' everything else.
            If rdoModelS70.Checked OrElse rdoModelS71.Checked OrElse rdoModelBU70D.Checked OrElse rdoModelDPX1.Checked OrElse rdoModelDPX2.Checked OrElse rdoModelSTJR.Checked OrElse rdoModelGSCR.Checked OrElse rdoModelSTJRT.Checked OrElse rdoModelGSCRT.Checked Then
                iRet = TestObw(5800)
            Else
                iRet = TestObw(4000)
            End If

            If iRet <> 0 Then
                iErrFlag = 1
                _serialIo.SioSendData("AL~RXW", 200)
            End If
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If

        '_ACPR検査_______
        For i = 2 To 0 Step -1
            If chkTestAcpr(i).Visible AndAlso chkTestAcpr(i).Checked Then
                WriteText(txtProgress, 0, "Start ACPR " & arIndex2Watt(i) & " test", "ACPR " & arIndex2Watt(i) & " 検査開始")
                ' Every power index is checked against the same ACPR limit of -45, unlike the
                ' per-index harmonic limits below.
                iRet = TestAcpr(i, -45)
                If iRet <> 0 Then
                    iErrFlag = 1
                    _serialIo.SioSendData("AL~RXW", 200)
                End If

            End If

            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました")
                Return
            End If
        Next

        '_HARMONICS検査_______
        For i = 2 To 0 Step -1
            If chkTestHarm(i).Visible AndAlso chkTestHarm(i).Checked Then
                WriteText(txtProgress, 0, "Start HARMONICS " & arIndex2Watt(i) & " test", "HARMONICS " & arIndex2Watt(i) & " 検査開始")
                iRet = TestHarmonics(i, dHarmLevel(i))
                If iRet <> 0 Then
                    iErrFlag = 1
                    _serialIo.SioSendData("AL~RXW", 200)
                End If
            End If

            If btnStop.Enabled = False Then
                WriteText(txtProgress, 4, "Aborted", "中断しました")
                Return
            End If
        Next

        '_BER検査2_______
        If rdoModelM60.Checked OrElse rdoModelM61.Checked OrElse rdoModelM62.Checked OrElse rdoModelDC15.Checked OrElse rdoModelDC46.Checked OrElse rdoModelBU60D.Checked OrElse rdoModelBU61D.Checked Then
            If chkTestBER26V.Visible AndAlso chkTestBER26V.Checked Then
                WriteText(txtProgress, 0, "Start BER test", "BER測定開始")
                iRet = TestBERproc(SG_TEST_BER, txtTestBER26V, dblFreqTest)
                If iRet <> 0 Then
                    iErrFlag = 1
                End If
            End If
        End If

        If btnStop.Enabled = False Then
            WriteText(txtProgress, 4, "Aborted", "中断しました")
            Return
        End If


        '_検査終了処理_______
        k = 3
        ' Three attempts to close the test session, one second apart. A failure here returns
        ' before any save or verdict is shown.
        Do While k <> 0
            strRx = _serialIo.SioSendData("AL~TESTFIN", 1000)
            If strRx = "OK" Then Exit Do
            WriteText(txtProgress, 3, "Closing process : " & k, "終了処理中" & k)
            Wait(1000)
            k -= 1
        Loop

        If k = 0 Then
            WriteText(txtProgress, 2, "Closing process NG", "終了処理NG")
            Return
        End If

        '_DataSave
        '_2021-12-22_5
        If (chkAutoSave.Checked = True) Then
            ' The result string is appended directly after the save command. An empty string shows
            ' a save failure but does not return, so the final verdict message still follows and
            ' replaces it. A rejected save does return.
            strRx = UpdateResultString()
            If strRx <> "" Then
                strError = "AL~TESTSAVE" & strRx
                If _serialIo.SioSendData(strError, 2000) <> "OK" Then
                    WriteText(txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
                    Return
                End If
            Else
                WriteText(txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
            End If
        End If

        '終了確認
        If iErrFlag = 0 Then
            WriteText(txtProgress, 1, "Success testing", "検査が終了しました")
        Else
            WriteText(txtProgress, 2, "Finish testing(include NG)", "検査が終了しました(NG項目あり)")
        End If
        ' Disabling Stop here marks the run as finished. Only a run that gets this far releases
        ' the power supply; every earlier Return leaves the supply and the Stop button as they
        ' were.
        btnStop.Enabled = False
        '_電源OFF_________
        ReleasePowerSupply()

    End Sub

#End Region


End Class
