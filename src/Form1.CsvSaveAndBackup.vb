' Handles the form's maintenance buttons: it sends "AL~" commands over _serialIo to read or write
' a certificate value, read test results and flash blocks, and save test results to a Shift-JIS
' CSV file or back to the device. Most serial handlers put the reply in the shared form field
' strRx, treat an empty reply as failure and jump to a closing label that calls
' _serialIo.SioClose, so the port is closed on both the success and the error path. A block write
' depends on strBK, which only a successful block read fills. The model-selection handler sets the
' baud rate, layout, channel lists and button visibility for the checked model. A few helpers
' convert text to and from four-digit hex groups.
Imports System.IO
Imports System.Text

Partial Public Class Form1
    Inherits Form

    ''' <summary>
    ''' Reads the certificate when the text box is empty. It writes it only when Ctrl+Shift is held
    ''' during the click; any other click with text present just shows "can't write".
    ''' </summary>
    Private Sub btnCert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' strCommandTX is built here but the sends below build their command strings inline.
        Dim strCommandTX As String = "AL~CERT" & txtCert.Text
        ' Disables the controls while the serial exchange runs; the KEKKA label re-enables them on
        ' every path.
        SetControl(False)
        If txtCert.Text = "" Then
            'Read from device
            strRx = _serialIo.SioSendData("AL~CERT", 200)
            ' An empty reply means the device did not answer; "NG" means no certificate is stored,
            ' so the box is cleared rather than showing "NG".
            If strRx = "" Then GoTo ERR
            If strRx = "NG" Then
                txtCert.Text = ""
            Else
                txtCert.Text = strRx
            End If
            GoTo KEKKA
        End If
        ' Both modifier keys must be down and no others, because ModifierKeys is compared for
        ' equality with the combined flags.
        If Control.ModifierKeys = (Keys.Control Or Keys.Shift) Then
            'Write to device
            strRx = _serialIo.SioSendData("AL~CERT", 200)
            ' The write path first reads back the stored value, so an existing certificate is
            ' never replaced without confirmation.
            If strRx = "NG" Then
                'Not written yet. Write value to device
                strRx = _serialIo.SioSendData("AL~CERT" & txtCert.Text, 1000)
                ' Writes use a 1000 ms timeout, longer than the 200 ms for reads, and only a
                ' literal "OK" counts as success.
                If strRx <> "OK" Then GoTo ERR
            Else
                If strRx = txtCert.Text Then
                    'Already written. No need to overwrite
                Else
                    'Already written. Try to overwrite
                    Dim ret As DialogResult = MessageBox.Show("[" & strRx & "] has already written. Overwrite?", Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                    If ret = DialogResult.Yes Then
                        strRx = _serialIo.SioSendData("AL~CERT" & txtCert.Text, 1000)
                        If strRx <> "OK" Then GoTo ERR
                    ElseIf ret = DialogResult.No Then
                        MessageBox.Show("NOT write")
                    End If
                End If
            End If
            GoTo KEKKA
        End If

        MessageBox.Show("can't write", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        GoTo KEKKA
' Every failure, whether no reply or a write not answered with "OK", ends up at this single
' message.
ERR:
        MsgBox("ERR")
' Both the success and the error path reach this label, so the port is always closed and the
' controls re-enabled.
KEKKA:
        _serialIo.SioClose()

        'ボタンを押せるようにする
        SetControl(True)
    End Sub

    Private Sub btnSerClr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtSer.Text = ""
    End Sub

    Private Sub btnCSMclr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtCSM.Text = ""
    End Sub

    Private Sub btnCertClr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtCert.Text = ""
    End Sub


    Private Sub btnVerClr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        txtVer.Text = ""
    End Sub

    ''' <summary>
    ''' Encodes txtSMS as four hex digits per character, then right-pads with "0" and truncates to
    ''' exactly 128 digits, which holds 32 characters. For example "AB" becomes "00410042" followed
    ''' by 120 zeros.
    ''' </summary>
    Private Sub btnMakeSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strTemp As String
        Dim strG As String
        Dim strAsc As String
        Dim lngAsc As Integer

        strTemp = ""

        strG = txtSMS.Text

        Do
            If Len(strG) <= 0 Then Exit Do
            strAsc = Mid(strG, 1, 1)
            ' Asc returns the character code in the system ANSI code page, and Hex turns it into
            ' uppercase digits without leading zeros, so 65 becomes "41".
            lngAsc = Asc(strAsc)
            strAsc = Hex(lngAsc)
            Do
                If Len(strAsc) >= 4 Then Exit Do
                strAsc = "0" & strAsc
            Loop
            ' Left-padding makes every group at least four digits, and Mid from Len-3 keeps only
            ' the last four, so a hex string longer than four digits contributes just its low four
            ' digits.
            strTemp = strTemp & Mid(strAsc, Len(strAsc) - 3, 4)

            strG = Mid(strG, 2)
        Loop

        Do
            ' Padding uses single "0" characters, so the tail decodes as "0000" groups, i.e. code
            ' 0.
            If Len(strTemp) >= 128 Then Exit Do
            strTemp = strTemp & "0"
        Loop

        ' Input longer than 32 characters is cut here, after encoding, so only the first 32
        ' characters survive.
        strTemp = Mid(strTemp, 1, 128)

        txtFC.Text = strTemp
    End Sub

    ''' <summary>
    ''' Reverses btnMakeSMS: it takes the first 128 characters of txtSMS as 32 four-digit hex groups
    ''' and turns each into one character. For example "0041" gives Val("&amp;H0041") = 65, which
    ''' Chr turns into "A".
    ''' </summary>
    Private Sub btnExpandSMS_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim strTemp As String
        Dim strG As String
        Dim lngAsc As Integer

        strG = Mid(txtSMS.Text, 1, 128)

        strTemp = ""

        ' The loop always runs 32 times and appends one character per pass, so trailing "0000"
        ' padding becomes code-0 characters in the result.
        For i As Integer = 1 To 32
            ' The two two-character Mid calls together simply take the next four characters of the
            ' remaining string.
            lngAsc = Val("&H" & Mid(strG, 1, 2) & Mid(strG, 3, 2))
            strTemp = strTemp & Chr(lngAsc)
            ' Dropping the first four characters advances to the next group; once the input is
            ' exhausted, Mid returns an empty string.
            strG = Mid(strG, 5)
        Next

        txtFC.Text = strTemp
    End Sub

    Private Sub btnReadSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadSave.Click
        saveCSV(SAVE_CSV.FROM_RIG)
    End Sub

    Private Sub btnReadSaveX100_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReadSaveX100.Click
        saveCSVx100(SAVE_CSV.FROM_RIG)
    End Sub

    ''' <summary>
    ''' Shared by the read-and-save and save buttons. In device mode it first reads the result row
    ''' with AL~TESTREAD; otherwise it builds the row from form state. It then appends the row to a
    ''' user-chosen CSV file.
    ''' </summary>
    Private Sub saveCSV(mode As Integer) 'Integerモードは0, 1, 2 (読み出して保存のモード、読み出して検査成功した項目を保存するモード、保存済み内部変数を保存するモード)
        ' All writes use Shift-JIS so that the Japanese heading and result text share one encoding
        ' within the file.
        Dim sjisEnc = Encoding.GetEncoding("shift_jis")
        ' Clears the progress display before any outcome is reported.
        WriteText(Me.txtProgress, 0, "", "")

        If mode = SAVE_CSV.FROM_RIG Then
            'Read from device
            strRx = _serialIo.SioSendData("AL~TESTREAD", 1000)
            ' No reply means nothing is written and the dialog is never shown; control goes
            ' straight to closing the port.
            If strRx = "" Then
                WriteText(Me.txtProgress, 2, "Can't read from transceiver", "データを無線機から読み出せませんでした")
                GoTo KEKKA
            End If
        End If
        'Save to csv file
        Try
            Dim str As String = SelectSaveFile("csv files(*.csv)|*.csv|All files(*.*)|*.*")
            ' An empty path, as when the save dialog is cancelled, is reported as a failed save.
            If String.IsNullOrEmpty(str) Then
                WriteText(Me.txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
                GoTo KEKKA
            End If
            Dim strFileName As String = str

            ' The heading is written only when the file is new, so choosing an existing file
            ' appends one more data row beneath its old rows.
            If Not File.Exists(strFileName) Then
                'Add heading text
                File.AppendAllText(strFileName, strFactTestSaveItemHeading + vbCrLf, sjisEnc)
            End If
            'Add item
            If mode = SAVE_CSV.FROM_RIG Then
                ' The device reply is written as received, without a line ending; the separate
                ' vbCrLf append below ends every row the same way in all three modes.
                File.AppendAllText(strFileName, strRx, sjisEnc)
            ElseIf mode = SAVE_CSV.FROM_ME_ONLY_CHECKED Then
                File.AppendAllText(strFileName, UpdateResultString(), sjisEnc)
            Else
                File.AppendAllText(strFileName, GetAllTestResultString(), sjisEnc)
            End If

            File.AppendAllText(strFileName, vbCrLf, sjisEnc)
            WriteText(Me.txtProgress, 1, "Saved successfully", "保存しました")
        Catch ex As Exception
            WriteText(Me.txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
        End Try

' Reached on every path, including the read failure, so the port closes and controls come back
' even when no file was written.
KEKKA:
        _serialIo.SioClose()

        'ボタンを押せるようにする
        SetControl(True)
    End Sub

    ''' <summary>
    ''' Same flow as saveCSV but for the X100 result set: it uses the X100 heading and the X100
    ''' result-string builders, so rows line up with a different column set.
    ''' </summary>
    Private Sub saveCSVx100(mode As Integer)
        Dim sjisEnc = Encoding.GetEncoding("shift_jis")
        WriteText(Me.txtProgress, 0, "", "")

        If mode = SAVE_CSV.FROM_RIG Then
            'Read from device
            strRx = _serialIo.SioSendData("AL~TESTREAD", 1000)
            If strRx = "" Then
                WriteText(Me.txtProgress, 2, "Can't read from transceiver", "データを無線機から読み出せませんでした")
                GoTo KEKKA
            End If
        End If
        'Save to csv file

        Try
            Dim str As String = SelectSaveFile("csv files(*.csv)|*.csv|All files(*.*)|*.*")
            If String.IsNullOrEmpty(str) Then
                WriteText(Me.txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
                GoTo KEKKA
            End If
            Dim strFileName As String = str

            ' As in saveCSV, the X100 heading is added only when the chosen file does not already
            ' exist.
            If Not File.Exists(strFileName) Then
                'Add heading text
                File.AppendAllText(strFileName, strFactTestSaveItemHeadingX100 + vbCrLf, sjisEnc)
            End If
            'Add item
            If mode = SAVE_CSV.FROM_RIG Then
                File.AppendAllText(strFileName, strRx, sjisEnc)
            ElseIf mode = SAVE_CSV.FROM_ME_ONLY_CHECKED Then
                File.AppendAllText(strFileName, UpdateResultStringX100(), sjisEnc)
            Else
                File.AppendAllText(strFileName, GetAllTestResultStringX100(), sjisEnc)
            End If

            File.AppendAllText(strFileName, vbCrLf, sjisEnc)
            WriteText(Me.txtProgress, 1, "Saved successfully", "保存しました")
        Catch ex As Exception
            WriteText(Me.txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
        End Try

KEKKA:
        _serialIo.SioClose()

        'ボタンを押せるようにする
        SetControl(True)
    End Sub

    ''' <summary>
    ''' Sends the checked results back to the device instead of to a file. The row from
    ''' UpdateResultString is appended to "AL~TESTSAVE", and only an "OK" reply within 2000 ms
    ''' counts as saved.
    ''' </summary>
    Private Sub btnSaveCheckedItem_Click(sender As Object, e As EventArgs) Handles btnSaveCheckedItem.Click
        Dim strCommand As String
        WriteText(Me.txtProgress, 0, "", "")

        ' The result row is stored in the shared strRx field, so any later reader of strRx sees
        ' this row until the next serial exchange.
        strRx = UpdateResultString()
        ' An empty result row is reported as a failure without sending anything to the device.
        If strRx <> "" Then
            strCommand = "AL~TESTSAVE" + strRx
            If _serialIo.SioSendData(strCommand, 2000) <> "OK" Then
                WriteText(Me.txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
            Else
                WriteText(Me.txtProgress, 1, "Saved successfully", "保存しました")
            End If
        Else
            WriteText(Me.txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
        End If
    End Sub

    ''' <summary>
    ''' X100 counterpart of btnSaveCheckedItem_Click; it uses the same command prefix and timeout
    ''' and only changes the row builder.
    ''' </summary>
    Private Sub btnSaveCheckedItemX100_Click(sender As Object, e As EventArgs) Handles btnSaveCheckedItemX100.Click
        Dim strCommand As String
        WriteText(Me.txtProgress, 0, "", "")

        strRx = UpdateResultStringX100()
        If strRx <> "" Then
            strCommand = "AL~TESTSAVE" + strRx
            If _serialIo.SioSendData(strCommand, 2000) <> "OK" Then
                WriteText(Me.txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
            Else
                WriteText(Me.txtProgress, 1, "Saved successfully", "保存しました")
            End If
        Else
            WriteText(Me.txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
        End If
    End Sub

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        saveCSV(SAVE_CSV.FROM_ME_ALL)
    End Sub

    Private Sub btnSaveX100_Click(sender As Object, e As EventArgs) Handles btnSaveX100.Click
        saveCSVx100(SAVE_CSV.FROM_ME_ALL)
    End Sub

    ''' <summary>
    ''' Reads the device's comma-separated test results and shows one field per txtX100test box.
    ''' Fields 0 to 3 are shown neutrally; later fields are colored by content.
    ''' </summary>
    Private Sub ReadFromX100AndPutOnMe()

        WriteText(Me.txtProgress, 0, "", "")

        'Read from device
        strRx = _serialIo.SioSendData("AL~TESTREAD", 1000)
        ' An empty reply leaves every result box unchanged.
        If strRx = "" Then
            WriteText(Me.txtProgress, 2, "Can't read from transceiver", "データを無線機から読み出せませんでした")
            Exit Sub
        End If
        ' The no-data marker is replaced by a single comma, which splits into two empty fields, so
        ' every box is then cleared.
        If strRx = "<< No data >>" Then strRx = ","
        Dim values As String() = Split(strRx, ",")
        ' Appends commas until there are more than intX100testItemNumber fields, so indexing up to
        ' intX100testItemNumber - 1 never runs past the array. For example, with 10 items a
        ' two-field reply grows to 11 fields.
        While values.Length <= intX100testItemNumber
            strRx = strRx + ","
            values = Split(strRx, ",")
        End While
        For i As Integer = 0 To 3
            WriteText(txtX100test(i), 0, values(i), "")
        Next i
        For i As Integer = 4 To intX100testItemNumber - 1
            ' The pattern escapes the brackets, so only the literal "[NG]" marks a field as
            ' failed; a bare "NG" without brackets is shown as a pass.
            If System.Text.RegularExpressions.Regex.IsMatch(values(i), "\[NG\]") = True Then '「NG」と言う文字が含まれている
                WriteText(txtX100test(i), 2, values(i), "")
            ElseIf values(i) = "" Then
                WriteText(txtX100test(i), 0, values(i), "")
            Else
                WriteText(txtX100test(i), 1, values(i), "")
            End If
        Next i
        WriteText(Me.txtProgress, 1, "Read successfully", "読み出しました")

    End Sub

    ''' <summary>
    ''' Sends one command and treats any non-empty reply as success.
    ''' </summary>
    Private Sub btnFront_Click(sender As Object, e As EventArgs) 'おそらくコマンドモード又は設定モードからFrontまで戻る
        strRx = _serialIo.SioSendData("AL~FRONT", 200)
        If strRx = "" Then GoTo ERR
        GoTo KEKKA
ERR:
        MsgBox("ERR")
KEKKA:
        _serialIo.SioClose()
    End Sub

    ''' <summary>
    ''' Runs when the Texio check box or certain model radios change. It hides the adjust and test
    ''' groups, reconfigures everything for the checked model, then shows the groups again, so the
    ''' user never sees a half-updated layout.
    ''' </summary>
    Private Sub rdoS70_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkTexio.CheckedChanged, rdoModelSTJR.CheckedChanged, rdoModelBU61D.CheckedChanged, rdoModelM62.CheckedChanged
        Dim i As Integer

        txtNoSinc.Visible = False
        txtSinc.Visible = False
        grpAdj.Visible = False
        grpTest.Visible = False

        Dim intAdjIndex As Integer
        Dim intTestIndex As Integer

        'ボーレートをセットする
        If intDisableCmdBankChange = 0 Then
            'コマンドバンクの切り替えを行う場合
            If rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Then
                ' The baud rate is picked by searching arBaud for the exact text. If the value is
                ' missing, the loop ends without a match and the current selection stays.
                For i = 0 To arBaud.Length - 1
                    If arBaud(i) = "38400" Then
                        cmbBaud.SelectedIndex = i
                        Exit For
                    End If
                Next i
            Else
                For i = 0 To arBaud.Length - 1
                    If arBaud(i) = "115200" Then
                        cmbBaud.SelectedIndex = i
                        Exit For
                    End If
                Next i
            End If
        End If

        'グループボックスの位置を変える
        If rdoModelS70.Checked = True Or rdoModelS71.Checked = True Or rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Or rdoModelBU70D.Checked = True Or rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Then
            ' The S70-style layout also shows the Texio controls. Every other model gets the M60
            ' layout with those controls hidden.
            PutControlS70()
            chkTexio.Visible = True
            txtTexioInit.Visible = True
            lblTexioInit.Visible = True
        Else
            PutControlM60()
            chkTexio.Visible = False
            txtTexioInit.Visible = False
            lblTexioInit.Visible = False
        End If

        '周波数セレクトを変える
        'まず同じ設定にしていおく
        intAdjIndex = cmbCHadj.SelectedIndex
        ' Both indexes are saved before the lists are cleared, because Items.Clear resets the
        ' selection.
        intTestIndex = cmbCHtest.SelectedIndex
        'セレクトを設定する
        If rdoModelS70.Checked = True Or rdoModelS71.Checked = True Or rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Or rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Or rdoModelM60.Checked = True Or rdoModelM61.Checked = True Or rdoModelM62.Checked = True Then
            cmbCHadj.Items.Clear()
            cmbCHtest.Items.Clear()
            For i = 0 To arFreqRegistered.Length - 1
                cmbCHadj.Items.Add(arFreqRegistered(i))
                cmbCHtest.Items.Add(arFreqRegistered(i))
            Next i
        ElseIf rdoModelBU70D.Checked = True Or rdoModelDC46.Checked = True Or rdoModelBU60D.Checked = True Or rdoModelBU61D.Checked = True Then
            cmbCHadj.Items.Clear()
            cmbCHtest.Items.Clear()
            For i = 0 To arFreqLicensed.Length - 1
                cmbCHadj.Items.Add(arFreqLicensed(i))
                cmbCHtest.Items.Add(arFreqLicensed(i))
            Next i
        ElseIf rdoModelDC15.Checked = True Then
            cmbCHadj.Items.Clear()
            cmbCHtest.Items.Clear()
            For i = 0 To arFreq154M.Length - 1
                cmbCHadj.Items.Add(arFreq154M(i))
                cmbCHtest.Items.Add(arFreq154M(i))
            Next i
        End If
        ' The model list here is the union of the three list branches above, so indexes are
        ' restored only after a list was actually rebuilt.
        If rdoModelS70.Checked = True Or rdoModelS71.Checked = True Or rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Or rdoModelBU70D.Checked = True Or rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Or rdoModelM60.Checked = True Or rdoModelM61.Checked = True Or rdoModelM62.Checked = True Or rdoModelDC15.Checked = True Or rdoModelDC46.Checked = True Or rdoModelBU60D.Checked = True Or rdoModelBU61D.Checked = True Then
            'もとあったindexと同じになるよう試みる
            If intAdjIndex < cmbCHadj.Items.Count Then
                ' The previous index is kept when it still fits the new list; otherwise the first
                ' entry is chosen. For example, index 12 on a 10-entry list becomes 0.
                cmbCHadj.SelectedIndex = intAdjIndex
            Else
                cmbCHadj.SelectedIndex = 0
            End If
            If intTestIndex < cmbCHtest.Items.Count Then
                cmbCHtest.SelectedIndex = intTestIndex
            Else
                cmbCHtest.SelectedIndex = 0
            End If

            'ここで周波数を生成する

            dblFreqAdj = Val(Mid$(cmbCHadj.Text, 8, 10)) * 1000 * 1000
            ' Val parses the leading number in characters 8 to 17 of the channel text and stops at
            ' the first non-numeric character; the result is scaled by one million. For example
            ' "12.5" there gives 12500000.
            dblFreqTest = Val(Mid$(cmbCHtest.Text, 8, 10)) * 1000 * 1000
        End If

        'Adjボタン、Testボタンが今ある機種はすべてそのままのグレーアウトの有無
        'ALL Blackボタン
        If rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Then
            ' The DPX models reuse the ALL Black button as "Adjust Mode" and add a separate
            ' test-mode button.
            btnAllBlack.Text = "Adjust Mode"
            btnTestMode.Visible = True
        Else
            btnAllBlack.Text = "ALL Black"
            btnTestMode.Visible = False
        End If
        'Goto Agingボタン
        If rdoModelS70.Checked = True Or rdoModelS71.Checked = True Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Then
            btnGotoAging.Visible = True
            btnGotoAndStartAging.Visible = True
        Else
            btnGotoAging.Visible = False
            btnGotoAndStartAging.Visible = False
        End If

        If rdoModelDPX2.Checked = True Then
            'DPX2だけ固定にする
            lblMacAddress.Visible = True
            ' Only DPX2 always shows the MAC address field. For S71, M61, M62 and BU61D it depends
            ' on the disable check box, and every other model hides it.
            txtMacAddress.Visible = True
        ElseIf rdoModelS71.Checked = True Or rdoModelM61.Checked = True Or rdoModelM62.Checked = True Or rdoModelBU61D.Checked = True Then
            'S71、M61/2はまだMACアドレスはない
            If chkDisableMacAddressCheck.Checked = True Then
                lblMacAddress.Visible = False
                txtMacAddress.Visible = False
            Else
                lblMacAddress.Visible = True
                txtMacAddress.Visible = True
            End If
        Else
            lblMacAddress.Visible = False
            txtMacAddress.Visible = False
        End If

        'Adjボタンを有効にする
        btnAdj.Enabled = True
        btnTest.Enabled = True
        grpTest.Refresh()


        grpAdj.Visible = True
        grpTest.Visible = True

        ' The custom-baseband flag is set only for the STJR and GSCR variants, the same set that
        ' gets 38400 baud above.
        If rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Then
            useCustomeBaseband = True
        Else
            useCustomeBaseband = False
        End If
    End Sub

    ''' <summary>
    ''' Selects the models with six commands, each of which must return a non-empty reply within 100
    ''' ms. It then reads a block and accepts it only if the reply is exactly 512 characters long.
    ''' </summary>
    Private Sub btnBKread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'モデルセレクト
        strRx = _serialIo.SioSendData("AL~DJ-DPS70", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-DPS71", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-BU70D", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-BU71D", 100)
        If strRx = "" Then GoTo ERR

        ' The trailing space is part of the command string sent to the device.
        strRx = _serialIo.SioSendData("AL~DJ-DPX1 ", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-DPX2 ", 100)
        If strRx = "" Then GoTo ERR

        'ブロック読み出し
        strRx = _serialIo.SioSendData("AL~F0E00M", 1000)
        If strRx = "" Then GoTo ERR

        'ブロックの長さを確認する
        If strRx.Length <> 512 Then GoTo ERR

        'ブロックのデータを用意する
        strBK = strRx

        'ボタンを有効にする
        btnBKwrite.Enabled = True

        ' Storing the block and enabling the write button happen only after the length check
        ' passes, so a short or failed read never replaces the previous strBK.
        txtRes.Text = "BK read OK" & vbCrLf & strBK

        GoTo KEKKA
ERR:
        MsgBox("ERR")
KEKKA:
        _serialIo.SioClose()
    End Sub

    ''' <summary>
    ''' Writes strBK back. It repeats the model selection, erases with AL~FEX, then sends four
    ''' 128-character slices, each of which must be answered "OK".
    ''' </summary>
    Private Sub btnBKwrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBKwrite.Click

        'モデルセレクト
        strRx = _serialIo.SioSendData("AL~DJ-DPS70", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-DPS71", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-BU70D", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-BU71D", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-DPX1 ", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-DPX2 ", 100)
        If strRx = "" Then GoTo ERR

        'イレースする
        If _serialIo.SioSendData("AL~FEX", 1000) <> "OK" Then GoTo ERR

        'ブロック書き込み
        If _serialIo.SioSendData("AL~F0E00W" & Mid(strBK, 1, 128), 1000) <> "OK" Then GoTo ERR
        ' The slices start at characters 1, 129, 257 and 385, covering the 512 characters from the
        ' read. The address in each command steps E00, E40, E80, EC0 as the offset grows.
        If _serialIo.SioSendData("AL~F0E40W" & Mid(strBK, 129, 128), 1000) <> "OK" Then GoTo ERR
        If _serialIo.SioSendData("AL~F0E80W" & Mid(strBK, 257, 128), 1000) <> "OK" Then GoTo ERR
        If _serialIo.SioSendData("AL~F0EC0W" & Mid(strBK, 385, 128), 1000) <> "OK" Then GoTo ERR

        ' Success is reported only after all four writes return "OK". A failure part-way leaves
        ' the device with only the earlier slices written after the erase.
        txtRes.Text = "BK write OK"

        GoTo KEKKA
ERR:
        MsgBox("ERR")
KEKKA:
        _serialIo.SioClose()
    End Sub

    ''' <summary>
    ''' Draws a closed six-segment outline inside the group box. Whatever model is checked, control
    ''' reaches the drawing, so the outline is painted every time.
    ''' </summary>
    Private Sub GroupBox2_Paint(sender As Object, e As PaintEventArgs)
        If rdoModelS70.Checked = True Or rdoModelS71.Checked = True Or rdoModelBU70D.Checked = True Or rdoModelDPX1.Checked = True Or rdoModelDPX2.Checked = True Or rdoModelSTJR.Checked = True Or rdoModelGSCR.Checked = True Or rdoModelSTJRT.Checked = True Or rdoModelGSCRT.Checked = True Then
            'OK
        Else
            'M60 is missing
            If rdoModelM60.Checked = True Then GoTo jump1
            If rdoModelM61.Checked = True Then GoTo jump1 'M61 is added (5-10-23)
            If rdoModelM62.Checked = True Then GoTo jump1
            If rdoModelDC15.Checked = True Then GoTo jump1
            If rdoModelDC46.Checked = True Then GoTo jump1
            If rdoModelBU60D.Checked = True Then GoTo jump1
            If rdoModelBU61D.Checked = True Then 'Same as M61
            End If
        End If
jump1:
        ' The segments trace (5,50), (183,50), (183,246), (515,246), (515,415), (5,415) and back
        ' to (5,50), forming a stepped outline.
        e.Graphics.DrawLine(Pens.Black, New PointF(5, 50), New PointF(183, 50))
        e.Graphics.DrawLine(Pens.Black, New PointF(183, 50), New PointF(183, 246))
        e.Graphics.DrawLine(Pens.Black, New PointF(183, 246), New PointF(515, 246))
        e.Graphics.DrawLine(Pens.Black, New PointF(515, 246), New PointF(515, 415))
        e.Graphics.DrawLine(Pens.Black, New PointF(5, 50), New PointF(5, 415))
        e.Graphics.DrawLine(Pens.Black, New PointF(5, 415), New PointF(515, 415))
    End Sub


    ''' <summary>
    ''' Converts txtSMS one hex character at a time by looking up its bit string in arBinString,
    ''' consuming the input as it goes. The output is appended to whatever txtFC already holds.
    ''' </summary>
    Private Sub btnHex2Bin_Click(sender As Object, e As EventArgs)
        Dim strbin As String

        Do While txtSMS.Text <> ""
            ' The "&H" prefix lets the character convert implicitly to an integer index, so "A"
            ' selects entry 10; a non-hex character makes this conversion throw.
            strbin = arBinString("&H" & Mid(txtSMS.Text, 1, 1))
            txtFC.Text = txtFC.Text & strbin
            txtSMS.Text = Mid(txtSMS.Text, 2)
        Loop

    End Sub

    ''' <summary>
    ''' Queries the RF014 device and shows each value in its own message box: library version,
    ''' firmware version and bypass support. It then sets the bypass to Disable and to Enable,
    ''' reading each state back, so the device is left with it enabled.
    ''' </summary>
    Private Sub btnDebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A non-zero result from RF014Connect skips all SDK calls.
        If RF014Connect() <> 0 Then GoTo KEKKA

        Dim major As Byte
        Dim minor As Byte
        Dim patch As Byte
        If RF014Sdk.GetLibraryVersionEx(major, minor, patch) = RF014Status.Success Then
            MessageBox.Show(major, "major")
            MessageBox.Show(minor, "minor")
            MessageBox.Show(patch, "patch")
        Else
            MessageBox.Show(PrmStrError, PrmStrError)
        End If
        ' The same major, minor and patch variables are reused, so each box shows the value just
        ' returned.
        If RF014Sdk.GetFirmwareVersionEx(deviceHandle, major, minor, patch) = RF014Status.Success Then
            MessageBox.Show(major, "major")
            MessageBox.Show(minor, "minor")
            MessageBox.Show(patch, "patch")
        Else
            MessageBox.Show(PrmStrError, PrmStrError)
        End If
        Dim CheckSupport As RF014Support
        If RF014Sdk.GetTxT98Fsk4BypassInverseSincSupported(deviceHandle, CheckSupport) = RF014Status.Success Then
            MessageBox.Show(CheckSupport, "support")
        Else
            MessageBox.Show(PrmStrError, PrmStrError)
        End If
        If RF014Sdk.SetTxT98Fsk4BypassInverseSinc(deviceHandle, RF014State.Disable) = RF014Status.Success Then
            MessageBox.Show("0をセットした", "state")
        Else
            MessageBox.Show(PrmStrError, PrmStrError)
        End If
        Dim ChkEnable As RF014State
        If RF014Sdk.GetTxT98Fsk4BypassInverseSinc(deviceHandle, ChkEnable) = RF014Status.Success Then
            MessageBox.Show(ChkEnable, "state")
        Else
            MessageBox.Show(PrmStrError, PrmStrError)
        End If
        If RF014Sdk.SetTxT98Fsk4BypassInverseSinc(deviceHandle, RF014State.Enable) = RF014Status.Success Then
            MessageBox.Show("1をセットした", "state")
        Else
            MessageBox.Show(PrmStrError, PrmStrError)
        End If
        If RF014Sdk.GetTxT98Fsk4BypassInverseSinc(deviceHandle, ChkEnable) = RF014Status.Success Then
            MessageBox.Show(ChkEnable, "state")
        Else
            MessageBox.Show(PrmStrError, PrmStrError)
        End If

KEKKA:


    End Sub

    ''' <summary>
    ''' Like btnBKread_Click but for the second block: it sends only two model-select commands,
    ''' reads from a different address and stores the 512-character result in strBK2.
    ''' </summary>
    Private Sub btnBK2read_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        'なにに書き込むかの内部変数をセットする
        strRx = _serialIo.SioSendData("AL~DJ-DPS70", 100)
        If strRx = "" Then GoTo ERR

        strRx = _serialIo.SioSendData("AL~DJ-BU70D", 100)
        If strRx = "" Then GoTo ERR

        'ブロック読み出し
        strRx = _serialIo.SioSendData("AL~F0300M", 1000)
        If strRx = "" Then GoTo ERR

        'ブロックの長さを確認する
        If strRx.Length <> 512 Then GoTo ERR

        'ブロックのデータを用意する
        strBK2 = strRx

        'ボタンを有効にする
        btnBK2write.Enabled = True

        ' The BK2 write button is enabled only after this successful length-checked read.
        txtRes.Text = "BK2 read OK"

        GoTo KEKKA
ERR:
        MsgBox("ERR")
KEKKA:
        _serialIo.SioClose()
    End Sub

End Class
