' Drives a single RF014 test set through its SDK and uses it to tune a transceiver's transmit
' frequency and power over a serial link. The transceiver is put into an adjust mode, keyed on and
' nudged one step at a time, and after each step the RF014 reading is compared with a target.
' Every SDK wrapper stores the SDK result in a shared status field, reports failures in English or
' Japanese and returns 0 on success or a nonzero step code. The adjust procedures depend on these
' wrappers and on an open device handle, so RF014Connect must succeed before either runs.
Imports System.Text
Imports System.Runtime.InteropServices

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents txt014freq As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Holds the serial number of the open RF014; together with txtRF014arib it is the only record
    ''' of whether a device is connected and under which system.
    ''' </summary>
    Friend WithEvents txtRF014ser As System.Windows.Forms.TextBox
    Friend WithEvents txtROM As System.Windows.Forms.TextBox
    Friend WithEvents txt014dev As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Filled from each transmit monitor reading by RF014GetTxMonitor and RF014GetTxMonitorEx,
    ''' along with txt014freq, txt014Pow and txt014dev.
    ''' </summary>
    Friend WithEvents txt014fskErr As System.Windows.Forms.TextBox
    Friend WithEvents txt014Pow As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjFreq As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjPowH As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjPowL As System.Windows.Forms.TextBox
    Friend WithEvents txtAdjPowM As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Bench loss in dB, added to every RF014 power reading in AdjPowProc before it is compared or
    ''' shown; the text is converted to a number implicitly, so it must hold a numeric value.
    ''' </summary>
    Friend WithEvents txtLossAdj As System.Windows.Forms.TextBox
    Friend WithEvents txtLastVoiceNumber As System.Windows.Forms.TextBox
    Friend WithEvents txtLossTest As System.Windows.Forms.TextBox
    ''' <summary>
    ''' When this group is hidden, checking chkX100berQPSK makes RF014Connect open the device as
    ''' ARIB T61 instead of T98/FSK4.
    ''' </summary>
    Friend WithEvents grpModel As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' When checked, AdjPowProc skips reading the adjust value back, so no range limit is enforced
    ''' for this model.
    ''' </summary>
    Friend WithEvents rdoModelBU70D As System.Windows.Forms.RadioButton
    Friend WithEvents txtAdjFreq2 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' Chooses which of the two texts DualMessageBox shows.
    ''' </summary>
    Friend WithEvents chkJapanese As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' When checked, each alarm flag in a monitor reading raises its own message box, so several
    ''' active alarms mean several dialogs in a row.
    ''' </summary>
    Friend WithEvents chkAlarmCheck As System.Windows.Forms.CheckBox

    '-----------------------------------------------------
    '       RF014 Control
    '-----------------------------------------------------

#Region "RF014"

    ''' <summary>
    ''' Handle filled by RF014Sdk.Open and passed to every later SDK call; it stays valid only until
    ''' RF014Close succeeds.
    ''' </summary>
    Dim deviceHandle As IntPtr
    ''' <summary>
    ''' Status of the most recent SDK call, overwritten by each wrapper and shown in its error
    ''' message.
    ''' </summary>
    Dim _lastStatus As RF014Status
    Dim useCustomeBaseband As Boolean
    Dim strPatternFile As String
    Dim isBusy As Boolean

    ''' <summary>
    ''' Reply to the most recent AL~ADJVALREAD command, shared by both adjust procedures.
    ''' </summary>
    Dim strRx As String
    Dim strLastValidBerString As String
    ''' <summary>
    ''' Target transmit frequency for both adjust procedures: it tunes the RF014 receiver and is the
    ''' value the frequency loop steers towards.
    ''' </summary>
    Dim dblFreqAdj As Double
    Dim dblFreqTest As Double

    ''' <summary>
    ''' Result boxes for power adjustment, indexed by the power argument of AdjPowProc.
    ''' </summary>
    Private txtAdjPow() As System.Windows.Forms.TextBox
    Private txtTestPow(), txtTestAcpr(), txtTestHarm() As System.Windows.Forms.TextBox
    Private chkAdjPow(), chkTestPow(), chkTestAcpr(), chkTestHarm() As System.Windows.Forms.CheckBox
    Dim arIndex2Watt() As String = {"1W", "2W", "5W"}


#Region "RF014 Control Function"

    ''' <summary>
    ''' Opens exactly one RF014 and returns 0 on success, 1 to 6 for the failed step, or 99 when the
    ''' SDK library cannot be loaded. An open device whose recorded system already matches is reused
    ''' without reconnecting; a mismatched one is closed first.
    ''' </summary>
    Private Function RF014Connect() As Integer

        Dim rf014sys As RF014System = RF014System.AribStdT98Fsk4 '★★★★★ ARIBT98/FSK4
        Dim rf014arib As Integer = 98 '★★★★★ ARIBT98/FSK4

        ' Default is ARIB T98/FSK4; both the enum and the number are switched together so the
        ' later comparison and the recorded text agree.
        If Me.chkX100berQPSK.Checked = True AndAlso Me.grpModel.Visible = False Then
            rf014arib = 61
            rf014sys = RF014System.AribStdT61
        End If

        ' A nonempty serial box means a device is already open; its recorded system number decides
        ' whether it can be reused.
        If txtRF014ser.Text <> "" Then
            If rf014arib = 61 Then '★★★★★ ARIBT61
                If txtRF014arib.Text = 61 Then
                    RF014Connect = 0
                    Exit Function
                End If
            Else '★★★★★ ARIBT98/FSK4
                If txtRF014arib.Text = 98 Then
                    RF014Connect = 0
                    Exit Function
                End If
            End If

            ' A failed close is reported but does not stop the new connection attempt.
            Call RF014Close()
        End If

        Dim Devices As Integer
        Dim sb As StringBuilder
        Dim SerialCount As Integer
        Dim serialNo() As String

        Application.DoEvents()
        ' Only the first SDK call is guarded, because that is where a missing library first
        ' surfaces as DllNotFoundException.
        Try
            _lastStatus = RF014Sdk.GetDeviceCount(rf014sys, Devices)
            If _lastStatus <> RF014Status.SUCCESS Then

                Dim strMsgJ As String = String.Format("デバイス個数の取得に失敗しました。({0})", _lastStatus)
                Dim strMsgE As String = String.Format("Fail to get device amount({0})", _lastStatus)
                Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)

                Return 1
            End If
        Catch ex As DllNotFoundException

            Dim strMsgJ As String = "実行ファイルと同じフォルダ内に rf014sdk_130.dll を置いてください"
            Dim strMsgE As String = "Place file(rf014sdk_130.dll) in the same folder of .exe file."
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 99
        End Try

        ' Exactly one device must be present; none and several are refused with different codes so
        ' the operator knows which to fix.
        If Devices = 0 Then

            Dim strMsgJ As String = "使用できるRF014がありません。"
            Dim strMsgE As String = "No RF014 available."
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 2
        ElseIf Devices > 1 Then

            Dim strMsgJ As String = "使用できるRF014が複数あります。1台だけ接続してください。"
            Dim strMsgE As String = "Several RF014 available. Choose one."
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 3
        End If

        Application.DoEvents()
        ' Buffer capacity is the per-device serial length times the device count, e.g. one device
        ' needs one serial-length slot.
        sb = New StringBuilder(Devices * RF014Sdk.SerialBufferLength)
        _lastStatus = RF014Sdk.GetSerialNumbers(rf014sys, sb, Devices, SerialCount)
        If _lastStatus <> RF014Status.SUCCESS Then

            Dim strMsgJ As String = String.Format("シリアル番号の取得に失敗しました。({0})", _lastStatus)
            Dim strMsgE As String = String.Format("Fail to get serial number({0})", _lastStatus)
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 4
        ElseIf SerialCount = 0 Then

            Dim strMsgJ As String = "使用できるRF014がありません。"
            Dim strMsgE As String = "No RF014 available."
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return 5
        End If

        Application.DoEvents()
        ' Serials come back comma-separated; with a single device the first entry is the one
        ' opened.
        serialNo = sb.ToString.Split(","c)

        _lastStatus = RF014Sdk.Open(rf014sys, serialNo(0), deviceHandle)
        If _lastStatus <> RF014Status.SUCCESS Then

            Dim strMsgJ As String = String.Format("デバイスのオープンに失敗しました。({0})", _lastStatus)
            Dim strMsgE As String = String.Format("Fail to activate the device({0})", _lastStatus)
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 6
        End If

        ' Recording the serial and system number marks the connection as open for the next
        ' RF014Connect call.
        txtRF014ser.Text = serialNo(0)

        If rf014arib = 61 Then
            txtRF014arib.Text = 61 '★★★★★ ARIBT61
        Else
            txtRF014arib.Text = 98 '★★★★★ ARIBT98/FSK4
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Closes the device and, only on success, clears both connection boxes so that RF014Connect
    ''' will open a device again; on failure the boxes keep their values and 1 is returned.
    ''' </summary>
    Private Function RF014Close() As Integer

        Application.DoEvents()
        _lastStatus = RF014Sdk.Close(deviceHandle)
        If _lastStatus <> RF014Status.SUCCESS Then

            Dim strMsgJ As String = String.Format("デバイスのクローズに失敗しました。({0})", _lastStatus)
            Dim strMsgE As String = String.Format("Fail to close the device({0})", _lastStatus)
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        Else
            txtRF014ser.Text = ""
            txtRF014arib.Text = ""
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Tunes the RF014 transmit-test frequency; returns 1 after showing the error if the SDK
    ''' refuses.
    ''' </summary>
    Private Function RF014SetFreq(ByVal dblFreq As Double) As Integer

        Application.DoEvents()
        _lastStatus = RF014Sdk.SetTxRfFrequency(deviceHandle, dblFreq)
        If _lastStatus <> RF014Status.SUCCESS Then

            Dim strMsgJ As String = String.Format("RF014の周波数設定にミスりました。({0})", _lastStatus)
            Dim strMsgE As String = String.Format("Fail to set the freq. of RF014({0})", _lastStatus)
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Switches the RF014 between transmit and receive test; callers run this before setting
    ''' frequencies for that mode.
    ''' </summary>
    Private Function RF014SetMode(ByVal mode As RF014Mode) As Integer

        Application.DoEvents()
        _lastStatus = RF014Sdk.SetMode(deviceHandle, mode)
        If _lastStatus <> RF014Status.SUCCESS Then

            Dim strMsgJ As String = String.Format("試験モードの移行に失敗しました。({0})", _lastStatus)
            Dim strMsgE As String = String.Format("Fail to change TX/RX mode({0})", _lastStatus)
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Reads one transmit measurement into the caller's structure, copies frequency, power, FSK
    ''' error and peak-to-peak deviation into the display boxes, then optionally reports alarms.
    ''' </summary>
    Private Function RF014GetTxMonitor(ByRef monitor As RF014TxMonitor) As Integer

        Application.DoEvents()
        _lastStatus = RF014Sdk.GetTxMonitor(deviceHandle, monitor)
        If _lastStatus <> RF014Status.SUCCESS Then

            Dim strMsgJ As String = String.Format("送信機試験モニター値を取得できませんでした。({0})", _lastStatus)
            Dim strMsgE As String = String.Format("Fail to get monitor values({0})", _lastStatus)
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End If

        txt014freq.Text = monitor.TxRfFrequency
        txt014Pow.Text = monitor.TxRfPower
        txt014fskErr.Text = monitor.FskError
        txt014dev.Text = monitor.DeviationPeakToPeak

        If chkAlarmCheck.Checked = True Then

            If monitor.NoBurst = RF014Alarm.Set Then MsgBox("NoBurst")
            If monitor.BatteryLow = RF014Alarm.Set Then MsgBox("BatteryLow")
            If monitor.BatteryOver = RF014Alarm.Set Then MsgBox("BatteryOver")
            If monitor.TemperatureOver = RF014Alarm.Set Then MsgBox("TemperatureOver")
            If monitor.PllUnlock = RF014Alarm.Set Then MsgBox("PllUnlock")
            If monitor.QmodUnlock = RF014Alarm.Set Then MsgBox("QmodUnlock")
            If monitor.TxRfPowerOver = RF014Alarm.Set Then MsgBox("TxRfPowerOver")

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Same flow as RF014GetTxMonitor but with the extended monitor structure; the same four values
    ''' are displayed.
    ''' </summary>
    Private Function RF014GetTxMonitorEx(ByRef monitorEx As RF014TxMonitorEx) As Integer

        Application.DoEvents()
        _lastStatus = RF014Sdk.GetTxMonitorEx(deviceHandle, monitorEx)
        If _lastStatus <> RF014Status.SUCCESS Then

            Dim strMsgJ As String = String.Format("送信機試験モニター値を取得できませんでした。({0})", _lastStatus)
            Dim strMsgE As String = String.Format("Fail to get monitor values({0})", _lastStatus)
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End If

        txt014freq.Text = monitorEx.TxRfFrequency
        txt014Pow.Text = monitorEx.TxRfPower
        txt014fskErr.Text = monitorEx.FskError
        txt014dev.Text = monitorEx.DeviationPeakToPeak

        If chkAlarmCheck.Checked = True Then

            If monitorEx.NoBurst = RF014Alarm.Set Then MsgBox("NoBurst")
            If monitorEx.BatteryLow = RF014Alarm.Set Then MsgBox("BatteryLow")
            If monitorEx.BatteryOver = RF014Alarm.Set Then MsgBox("BatteryOver")
            If monitorEx.TemperatureOver = RF014Alarm.Set Then MsgBox("TemperatureOver")
            If monitorEx.PllUnlock = RF014Alarm.Set Then MsgBox("PllUnlock")
            If monitorEx.QmodUnlock = RF014Alarm.Set Then MsgBox("QmodUnlock")
            If monitorEx.TxRfPowerOver = RF014Alarm.Set Then MsgBox("TxRfPowerOver")

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Reads a receive-test measurement; nothing is written to the display, and the alarm set has
    ''' BerClockError in place of NoBurst.
    ''' </summary>
    Private Function RF014GetRxMonitor(ByRef monitor As RF014RxMonitor) As Integer

        Application.DoEvents()
        _lastStatus = RF014Sdk.GetRxMonitor(deviceHandle, monitor)
        If _lastStatus <> RF014Status.SUCCESS Then

            Dim strMsgJ As String = String.Format("受信機試験モニター値を取得できませんでした。({0})", _lastStatus)
            Dim strMsgE As String = String.Format("Fail to get monitor values({0})", _lastStatus)
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 1
        End If

        If chkAlarmCheck.Checked = True Then

            If monitor.BerClockError = RF014Alarm.Set Then MsgBox("BerClockError")
            If monitor.BatteryLow = RF014Alarm.Set Then MsgBox("BatteryLow")
            If monitor.BatteryOver = RF014Alarm.Set Then MsgBox("BatteryOver")
            If monitor.TemperatureOver = RF014Alarm.Set Then MsgBox("TemperatureOver")
            If monitor.PllUnlock = RF014Alarm.Set Then MsgBox("PllUnlock")
            If monitor.QmodUnlock = RF014Alarm.Set Then MsgBox("QmodUnlock")
            If monitor.TxRfPowerOver = RF014Alarm.Set Then MsgBox("TxRfPowerOver")

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Sets up the RF014 as a signal source: receive-test mode, then frequency, level and baseband
    ''' type, then output mode last. With OffOutput only the mode is set; with Cw the baseband type
    ''' is skipped. Returns 0, or 1 to 5 for the failed step.
    ''' </summary>
    Private Function RF014SetRfCombo(ByVal SG_Lv As Double, ByVal dblFreq As Double, ByVal type As RF014BbType, ByVal mode As RF014RfOutMode) As Integer

        If RF014SetMode(RF014Mode.RxTest) <> 0 Then
            Return 1
        End If

        If mode <> RF014RfOutMode.OffOutput Then

            Application.DoEvents()
            _lastStatus = RF014Sdk.SetRxRfOutFrequency(deviceHandle, dblFreq)
            If _lastStatus <> RF014Status.SUCCESS Then

                Dim strMsgJ As String = String.Format("周波数の設定にミスりました。({0})", _lastStatus)
                Dim strMsgE As String = String.Format("Fail to set the freq. of RF014({0})", _lastStatus)
                Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return 2
            End If

            Application.DoEvents()
            ' The level passed to the SDK is SG_Lv minus 113, e.g. SG_Lv 10 gives -103.
            _lastStatus = RF014Sdk.SetRxRfOutLevel(deviceHandle, SG_Lv - 113)
            If _lastStatus <> RF014Status.SUCCESS Then

                Dim strMsgJ As String = String.Format("出力パワーの設定にミスりました。({0})", _lastStatus)
                Dim strMsgE As String = String.Format("Fail to set the TX power of RF014({0})", _lastStatus)
                Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return 3
            End If

            If mode <> RF014RfOutMode.Cw Then
                Application.DoEvents()
                _lastStatus = RF014Sdk.SetRxBasebandDataType(deviceHandle, type)
                If _lastStatus <> RF014Status.SUCCESS Then

                    Dim strMsgJ As String = String.Format("出力データタイプの設定にミスりました。({0})", _lastStatus)
                    Dim strMsgE As String = String.Format("Fail to set data type of RF014({0})", _lastStatus)
                    Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return 4
                End If
            End If
        End If

        Application.DoEvents()
        ' Runs for every mode, including OffOutput, so that output is turned off or started only
        ' after its parameters are in place.
        _lastStatus = RF014Sdk.SetRxRfOutMode(deviceHandle, mode)
        If _lastStatus <> RF014Status.SUCCESS Then

            Dim strMsgJ As String = String.Format("変調出力の設定にミスりました。({0})", _lastStatus)
            Dim strMsgE As String = String.Format("Fail to set modulation mode of RF014({0})", _lastStatus)
            Me.DualMessageBox(strMsgE, strMsgJ, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 5
        End If

        Return 0

    End Function

    ''' <summary>
    ''' Shows one of two message texts depending on chkJapanese; title, buttons and icon are shared.
    ''' </summary>
    Private Sub DualMessageBox(ByVal msgE As String, ByVal msgJ As String, ByVal title As String, ByVal btn As MessageBoxButtons, ByVal icon As MessageBoxIcon)

        If chkJapanese.Checked = False Then
            MessageBox.Show(msgE, title, btn, icon)
        Else
            MessageBox.Show(msgJ, title, btn, icon)
        End If
    End Sub


#End Region

#End Region

    '-----------------------------------------------------
    '       Adjust
    '-----------------------------------------------------

#Region "Adj_Form"

#Region "Freq Adj"

    ''' <summary>
    ''' Tunes the transceiver's transmit frequency towards dblFreqAdj. mode selects the result box
    ''' ("FREQ" uses txtAdjFreq, anything else txtAdjFreq2) and is appended to the AL~ADJ command.
    ''' Returns 0 with the final frequency shown, or a nonzero code; 4 is reused for several
    ''' failures.
    ''' </summary>
    Private Function AdjFreqProc(ByVal mode As String, ByVal waitTx As Integer) As Integer

        Dim monitor As RF014TxMonitor
        Dim txt As TextBox

        Dim diffPre As Double
        Dim modeFreqUp As Integer
        '---------------------------------------------------------------

        If mode = "FREQ" Then
            txt = Me.txtAdjFreq
        Else
            txt = Me.txtAdjFreq2
        End If

        ' The first argument of WriteText selects a display state: 3 while adjusting, 2 for errors
        ' and 1 for a result.
        Call WriteText(txt, 3, "Adjusting", "調整中")

        '----  Set Test Mode  ----------------------------------
        If RF014SetMode(RF014Mode.TxTest) <> 0 Then
            Call WriteText(txt, 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        '----  Set Tx Freq  ------------------------------------
        If RF014SetFreq(dblFreqAdj) <> 0 Then
            Call WriteText(txt, 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        '----  Start Transceiver Adjustment  -------------------
        If _serialIo.SioSendData("AL~ADJ" & mode, 1000) <> "OK" Then
            Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        '----  Tx ON  ------------------------------------------
        If TXandWait(waitTx) <> 0 Then
            Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        '---------------------------------------------------------------
        modeFreqUp = 2
        ' Caps the search at 255 steps; cnt stays nonzero only when the loop ends on Exit Do,
        ' which is how success is told from running out of steps.
        Dim cnt As Integer = &HFF

        Do While cnt

            If _serialIo.SioSendData("AL~TX10", 500) <> "OK" Then
                Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                Return 5
            End If

            If GetMonitorWithAdjustRange3times(monitor, txt) <> 0 Then
                Return 6
            End If


            ' Once the reading crosses the target, the side closer to it is kept. Target 100 with
            ' up-gap 0.0002 then 0.0001 below on the down side: smaller, so stop; 0.0003 instead:
            ' step back up once and stop.
            If monitor.TxRfFrequency < dblFreqAdj Then

                If modeFreqUp = 0 Then
                    If dblFreqAdj - monitor.TxRfFrequency < diffPre Then
                        Exit Do
                    End If
                    If _serialIo.SioSendData("AL~ADJVALUP", 1000) <> "OK" Then
                        Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                        Return 7
                    End If
                    Exit Do
                End If

                ' The reply must be four hex digits; stepping up is refused at 170 or more, e.g.
                ' "00AA" gives 170.
                strRx = _serialIo.SioSendData("AL~ADJVALREAD", 1000)
                If Len(strRx) <> 4 Then
                    Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                    Return 4
                End If
                If Val("&H" & strRx) >= 170 Then
                    Call WriteText(txt, 2, "Range over", "Range over")
                    Return 4
                End If

                If _serialIo.SioSendData("AL~ADJVALUP", 1000) <> "OK" Then
                    Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                    Return 8
                End If

                ' Stores the gap before the step so the next reading on the other side can be
                ' compared with it.
                diffPre = dblFreqAdj - monitor.TxRfFrequency
                modeFreqUp = 1

            Else

                If modeFreqUp = 1 Then
                    If monitor.TxRfFrequency - dblFreqAdj < diffPre Then
                        Exit Do
                    End If
                    If _serialIo.SioSendData("AL~ADJVALDN", 1000) <> "OK" Then
                        Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                        Return 9
                    End If
                    Exit Do
                End If

                strRx = _serialIo.SioSendData("AL~ADJVALREAD", 1000)
                If Len(strRx) <> 4 Then
                    Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                    Return 4
                End If
                ' Stepping down is refused at 100 or less, e.g. "0064".
                If Val("&H" & strRx) <= 100 Then
                    Call WriteText(txt, 2, "Range over", "Range over")
                    Return 4
                End If

                If _serialIo.SioSendData("AL~ADJVALDN", 1000) <> "OK" Then
                    Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                    Return 10
                End If

                diffPre = monitor.TxRfFrequency - dblFreqAdj
                modeFreqUp = 0
            End If

            cnt -= 1
        Loop


        '----  Get Tx Monitor Value  ---------------------------
        If RF014GetTxMonitor(monitor) <> 0 Then
            Call WriteText(txt, 2, "RF014 Error", "RF014 Error")
            Return 11
        End If

        '----  Tx OFF  -----------------------------------------
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
            Return 12
        End If

        '---------------------------------------------------------------
        If cnt Then
            ' Inserts a point after the first three characters of the reading's text, e.g.
            ' 154512345 gives "154.512345MHz".
            Dim ans As String = Mid(monitor.TxRfFrequency, 1, 3) & "." & Mid(monitor.TxRfFrequency, 4, 6) & "MHz"
            Call WriteText(txt, 1, ans, ans)
            Return 0
        Else
            Call WriteText(txt, 2, "Error", "Error")
            Return 13
        End If

    End Function

#End Region

#Region "Power Adj"

    ''' <summary>
    ''' Tunes transmit power at index power towards power_dB, measured as RF014 power plus
    ''' txtLossAdj. Uses the same crossing search as AdjFreqProc, with power_val_min and
    ''' power_val_max as the adjust-value limits. Returns 0 with the result in mW, or a nonzero
    ''' code.
    ''' </summary>
    Private Function AdjPowProc(ByVal power As Integer, ByVal power_dB As Double, ByVal power_val_min As Integer, ByVal power_val_max As Integer) As Integer

        Dim monitor As RF014TxMonitor
        Dim txt As TextBox

        Dim Str2 As String

        Dim diffPre As Double
        Dim modePowerUp As Integer
        Dim power_tx As Double
        '---------------------------------------------------------------

        txt = txtAdjPow(power)
        Call WriteText(txt, 3, "Adjusting", "調整中")

        '----  Set Test Mode  ----------------------------------
        If RF014SetMode(RF014Mode.TxTest) <> 0 Then
            Call WriteText(txt, 2, "RF014 Error", "RF014 Error")
            Return 1
        End If

        '----  Set Tx Freq  ------------------------------------
        If RF014SetFreq(dblFreqAdj) <> 0 Then
            Call WriteText(txt, 2, "RF014 Error", "RF014 Error")
            Return 2
        End If

        '----  Start Transceiver Adjustment  -------------------
        If _serialIo.SioSendData("AL~ADJPOW" & Trim(power), 1000) <> "OK" Then
            Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
            Return 3
        End If

        '----  Tx ON  ------------------------------------------
        If TXandWait(1) <> 0 Then
            Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        '---------------------------------------------------------------

        modePowerUp = 2
        Dim cnt As Integer = &HFF
        Do While cnt

            Str2 = _serialIo.SioSendData("AL~TX10", 500)
            If Str2 <> "OK" Then
                Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                Return 5
            End If

            If GetMonitorWithAdjustRange3times(monitor, txt) <> 0 Then
                Return 6
            End If


            ' Adds the bench loss to the reading, e.g. 36.5 read with 0.5 loss is 37 and meets a
            ' 37 target.
            power_tx = monitor.TxRfPower + txtLossAdj.Text

            ' Same crossing rule as the frequency loop: the first reading on the other side ends
            ' the search, keeping whichever side had the smaller gap.
            If power_tx < power_dB Then

                If modePowerUp = 0 Then
                    If power_dB - power_tx < diffPre Then
                        Exit Do
                    End If
                    If _serialIo.SioSendData("AL~ADJVALUP", 1000) <> "OK" Then
                        Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                        Return 11
                    End If
                    Exit Do
                End If

                ' For this model the adjust value is not read back, so stepping continues without
                ' a range check until the target is crossed or the steps run out.
                If rdoModelBU70D.Checked Then
                Else

                    strRx = _serialIo.SioSendData("AL~ADJVALREAD", 1000)

                    If Len(strRx) <> 4 Then
                        Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                        Return 4
                    End If
                    ' Refuses to step up once the hex adjust value reaches power_val_max.
                    If Val("&H" & strRx) >= power_val_max Then
                        Call WriteText(txt, 2, "Range over", "Range over")
                        Return 4
                    End If

                End If

                If _serialIo.SioSendData("AL~ADJVALUP", 1000) <> "OK" Then
                    Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                    Return 12
                End If

                diffPre = power_dB - power_tx
                modePowerUp = 1
            Else

                If modePowerUp = 1 Then
                    If power_tx - power_dB < diffPre Then
                        Exit Do
                    End If
                    If _serialIo.SioSendData("AL~ADJVALDN", 1000) <> "OK" Then
                        Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                        Return 13
                    End If
                    Exit Do
                End If

                If rdoModelBU70D.Checked Then
                Else

                    strRx = _serialIo.SioSendData("AL~ADJVALREAD", 1000)
                    If Len(strRx) <> 4 Then
                        Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                        Return 4
                    End If
                    ' Refuses to step down once the hex adjust value is at or below power_val_min.
                    If Val("&H" & strRx) <= power_val_min Then
                        Call WriteText(txt, 2, "Range under", "Range under")
                        Return 4
                    End If

                End If

                If _serialIo.SioSendData("AL~ADJVALDN", 1000) <> "OK" Then
                    Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
                    Return 14
                End If

                diffPre = power_tx - power_dB
                modePowerUp = 0
            End If

            cnt -= 1
        Loop

        ' Keys the transmitter again after the search so the final measurement is taken while
        ' transmitting at the adjusted setting.
        If TXandWait(1) <> 0 Then
            Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
            Return 4
        End If

        '----  Get Tx Monitor Value  ---------------------------
        If RF014GetTxMonitor(monitor) <> 0 Then
            Call WriteText(txt, 2, "RF014 Error", "RF014 Error")
            Return 15
        End If

        '----  Tx OFF  -----------------------------------------
        If _serialIo.SioSendData("AL~RXW", 500) <> "OK" Then
            Call WriteText(txt, 2, "Transceiver Error", "Transceiver Error")
            Return 16
        End If

        '----  Adj OK  -----------------------------------------
        If cnt Then
            Dim valMw As Double, valMw2() As String
            ' Converts the final reading (dBm, with the bench loss) to mW and drops the fraction by
            ' splitting at the decimal point: 37 gives 5011.87, shown as "5011mW". A whole result
            ' has no point and is shown unchanged.
            valMw = 10 ^ ((monitor.TxRfPower + txtLossAdj.Text) / 10)
            valMw2 = valMw.ToString.Split(".")
            Call WriteText(txt, 1, valMw2(0) & "mW", valMw2(0) & "mW")
            Return 0
        Else
            Call WriteText(txt, 2, "Error", "Error")
            Return 17
        End If

    End Function

#End Region

#End Region

End Class
