' These Form1 handlers move EEPROM contents between a serial-connected device and the PC, flash
' firmware through r8c, and start and stop timer-driven data tests on sio2 and sio3. The strEEPROM
' array is the shared buffer: each entry is one 512-character page of hex text. btnAllRead_Click
' and btnEEPROMload_Click fill it, and btnAllWrite_Click and btnSaveAllEEPROMtoPC_Click consume
' it. btnAllWrite is disabled at the start of a read or load and re-enabled only when that read or
' load completes. StartDataTest opens both ports and enables Timer3 and Timer4, and StopDataTest
' reverses this.
Option Strict Off
Option Explicit On

Imports System.Text
Imports System.Text.RegularExpressions

Imports System.IO
Imports System.Threading


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Writes strBK2 to the device as four 128-character pieces after two setup commands and an
    ''' "AL~FEX" command that must answer "OK". An empty reply to the very first command returns at
    ''' once. Any later failure shows ERR and falls through to FIN_, which closes the port.
    ''' </summary>
    Private Sub btnBK2write_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnBK2write.Click

        strRx = _serialIo.SioSendData("AL~DJ-DPS70", 100)
        If strRx = "" Then Exit Sub

        strRx = _serialIo.SioSendData("AL~DJ-BU70D", 100)
        If strRx = "" Then GoTo ERR_
        If _serialIo.SioSendData("AL~FEX", 1000) <> "OK" Then GoTo ERR_

        ' The pieces go to 0300, 0340, 0380 and 03C0, which are 0x40 apart for 128 characters, so
        ' each byte is two hex characters. Mid returns a shorter or empty piece if strBK2 is under
        ' 512 characters.
        If _serialIo.SioSendData("AL~F0300W" & Mid(strBK2, 1, 128), 1000) <> "OK" Then GoTo ERR_
        If _serialIo.SioSendData("AL~F0340W" & Mid(strBK2, 129, 128), 1000) <> "OK" Then GoTo ERR_
        If _serialIo.SioSendData("AL~F0380W" & Mid(strBK2, 257, 128), 1000) <> "OK" Then GoTo ERR_
        If _serialIo.SioSendData("AL~F03C0W" & Mid(strBK2, 385, 128), 1000) <> "OK" Then GoTo ERR_

        txtRes.Text = "BK2 write OK"

        GoTo FIN_
ERR_:
        MsgBox("ERR")
FIN_:
        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Reads every page into strEEPROM. The device counts as the large variant when "AL~DJ-X100"
    ''' answers "OK" or "AL~WHO" answers "DJ-X100". An empty reply to the X100 command aborts, while
    ''' any other reply just leaves flgCommand at 0.
    ''' </summary>
    Private Sub btnAllRead_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim flgCommand As Integer = 0

        Dim i As Long
        Dim strAdr As String
        btnAllWrite.Enabled = False

        strRx = _serialIo.SioSendData("AL~DJ-DPS70", 100)
        If strRx = "" Then Exit Sub

        strRx = _serialIo.SioSendData("AL~DJ-BU70D", 100)
        If strRx = "" Then GoTo ERR_

        strRx = _serialIo.SioSendData("AL~DJ-DPX1 ", 100)
        If strRx = "" Then GoTo ERR_
        strRx = _serialIo.SioSendData("AL~DJ-DPX2 ", 100)
        If strRx = "" Then GoTo ERR_


        strRx = _serialIo.SioSendData("AL~DJ-X100", 100)
        If strRx = "OK" Then
            flgCommand = 1
        ElseIf strRx = "" Then
            GoTo ERR_
        End If

        strRx = _serialIo.SioSendData("AL~WHO", 100)
        If strRx = "DJ-X100" Then
            flgCommand = 1
        End If

        If flgCommand = 1 Then

            ' Large variant: 1024 pages with three-digit page numbers. For example, i = &H2A gives
            ' "02A", the command "AL~F02A00M" and the display text "02A00".
            For i = &H0 To &H3FF Step 1
                strAdr = Hex(i)
                Do While (Len(strAdr) < 3)
                    strAdr = "0" & strAdr
                Loop
                strRx = _serialIo.SioSendData("AL~F" & strAdr & "00" & "M", 1000)
                ' DoEvents lets the address box repaint during this long loop.
                Application.DoEvents()
                txtAllReadAdr.Text = strAdr & "00"
                ' Each reply must be exactly 512 characters, or the read aborts. Pages read before
                ' the failure stay in strEEPROM, and btnAllWrite stays disabled.
                If (String.IsNullOrEmpty(strRx) = False) AndAlso strRx.Length = 512 Then
                    strEEPROM(i) = strRx
                Else
                    GoTo ERR_
                End If
            Next i
        Else
            ' Small variant: 64 pages with two-digit page numbers, so i = 5 sends "AL~F0500M".
            ' Entries 64 and above keep whatever they held before.
            For i = &H0 To &H3F Step 1
                strAdr = Hex(i)
                Do While (Len(strAdr) < 2)
                    strAdr = "0" & strAdr
                Loop

                strRx = _serialIo.SioSendData("AL~F" & strAdr & "00" & "M", 1000)
                If (String.IsNullOrEmpty(strRx) = False) AndAlso strRx.Length = 512 Then
                    strEEPROM(i) = strRx
                Else
                    GoTo ERR_
                End If

            Next i
        End If

        btnAllWrite.Enabled = True

        MessageBox.Show("EEPROM丸ごと読出完了", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        GoTo FIN_

ERR_:
        MsgBox("ERR")
FIN_:
        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Uses the same variant detection as the read, then requires "AL~FEX" to answer "OK" before
    ''' writing strEEPROM back page by page. The first rejected write aborts, and pages already
    ''' written remain written.
    ''' </summary>
    Private Sub btnAllWrite_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnAllWrite.Click

        Dim flgCommand As Integer, i As Long
        Dim strAdr As String


        strRx = _serialIo.SioSendData("AL~DJ-DPS70", 100)
        If strRx = "" Then Exit Sub

        strRx = _serialIo.SioSendData("AL~DJ-BU70D", 100)
        If strRx = "" Then GoTo ERR_

        strRx = _serialIo.SioSendData("AL~DJ-DPX1 ", 100)
        If strRx = "" Then GoTo ERR_
        strRx = _serialIo.SioSendData("AL~DJ-DPX2 ", 100)
        If strRx = "" Then GoTo ERR_


        strRx = _serialIo.SioSendData("AL~DJ-X100", 100)
        If strRx = "OK" Then
            flgCommand = 1
        ElseIf strRx = "" Then
            GoTo ERR_
        End If

        strRx = _serialIo.SioSendData("AL~WHO", 100)
        If strRx = "DJ-X100" Then
            flgCommand = 1
        End If

        If _serialIo.SioSendData("AL~FEX", 1000) <> "OK" Then GoTo ERR_

        If (flgCommand = 1) Then

            For i = &H0 To &H3FF Step 1
                ' In the large variant, pages 0x10 through 0x3F are skipped. Every other page goes
                ' out as a single 512-character W command.
                If i >= &H10 And i < &H40 Then
                    ''EEPROM 0x1000-0x3FFF(Reserve Special Setting)
                Else
                    strAdr = Hex(i)
                    Do While (Len(strAdr) < 3)
                        strAdr = "0" & strAdr
                    Loop
                    If _serialIo.SioSendData("AL~F" & strAdr & "00" & "W" & Mid(strEEPROM(i), 1, 512), 1000) = "OK" Then
                        Application.DoEvents()
                        txtAllReadAdr.Text = strAdr & "00"
                    Else
                        GoTo ERR_
                    End If
                End If
            Next i
        Else
            For i = &H0 To &H3F Step 1
                ' In the small variant, pages 5–8 and 0x0F are skipped. Each remaining page is
                ' split into four 128-character writes at sub-offsets 00, 40, 80 and C0, so page 3
                ' uses "0300", "0340", "0380" and "03C0".
                If (i >= &H5 And i <= &H8) Or i = &HF Then
                Else
                    strAdr = Hex(i)
                    Do While (Len(strAdr) < 2)
                        strAdr = "0" & strAdr
                    Loop
                    If _serialIo.SioSendData("AL~F" & strAdr & "00" & "W" & Mid(strEEPROM(i), 1, 128), 1000) <> "OK" Then GoTo ERR_
                    If _serialIo.SioSendData("AL~F" & strAdr & "40" & "W" & Mid(strEEPROM(i), 129, 128), 1000) <> "OK" Then GoTo ERR_
                    If _serialIo.SioSendData("AL~F" & strAdr & "80" & "W" & Mid(strEEPROM(i), 257, 128), 1000) <> "OK" Then GoTo ERR_
                    If _serialIo.SioSendData("AL~F" & strAdr & "C0" & "W" & Mid(strEEPROM(i), 385, 128), 1000) <> "OK" Then GoTo ERR_
                End If
            Next i
        End If

        MessageBox.Show("大体全エリア書込成功", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        GoTo FIN_

ERR_:
        MsgBox("ERR")
FIN_:

        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Saves the buffer as a Shift-JIS text file: a timestamp line, then four lines per page for
    ''' all 1024 pages. This count holds even when only 64 pages were read from the device.
    ''' </summary>
    Private Sub btnSaveAllEEPROMtoPC_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim strFile As String
        Dim enc As Encoding = Encoding.GetEncoding("shift_jis")

        WriteText(txtProgress, 0, "", "")
        Try
            Dim strPath As String = SelectSaveFile("txt files(*.txt)|*.txt|All files(*.*)|*.*")

            If String.IsNullOrEmpty(strPath) Then
                MessageBox.Show("保存失敗", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If

            strFile = strPath

            ' The file is started anew with the timestamp, so a dump saved over an existing file
            ' replaces it.
            File.WriteAllText(strFile, Now & vbCrLf, enc)

            ' Each line carries a five-digit bracketed address and 128 characters. For i = &H12,
            ' the second line is "[01240] " followed by characters 129–256 of strEEPROM(18).
            ' btnEEPROMload_Click parses this format.
            For i As Long = &H0 To &H3FF Step 1

                Dim strAdr As String = Hex(i)
                Do While (Len(strAdr) < 3)
                    strAdr = "0" & strAdr
                Loop

                File.AppendAllText(strFile, "[" & strAdr & "00] " & Mid(strEEPROM(i), 1, 128) & vbCrLf, enc)
                File.AppendAllText(strFile, "[" & strAdr & "40] " & Mid(strEEPROM(i), 129, 128) & vbCrLf, enc)
                File.AppendAllText(strFile, "[" & strAdr & "80] " & Mid(strEEPROM(i), 257, 128) & vbCrLf, enc)
                File.AppendAllText(strFile, "[" & strAdr & "C0] " & Mid(strEEPROM(i), 385, 128) & vbCrLf, enc)
            Next

            MessageBox.Show("保存成功", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch
            ' Any exception, including a failed write or an invalid path, ends the save with a
            ' warning, and lines written before it remain in the file.
            MessageBox.Show(Err.Description, PrmStrError, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds strEEPROM from a dump file and enables btnAllWrite only when the number of
    ''' recognised lines matches a full dump.
    ''' </summary>
    Private Sub btnEEPROMload_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim i As Integer, strPath As String, strFile As String

        Dim intAdr As Integer
        Dim intSubAdr As Integer
        Dim lineCount As Integer

        Dim enc As Encoding = Encoding.GetEncoding("shift_jis")

        btnAllWrite.Enabled = False


        strPath = SelectOpenFile("txt files(*.txt)|*.txt|All files(*.*)|*.*")

        If String.IsNullOrEmpty(strPath) Then Exit Sub


        strFile = strPath

        Try
            ' Every one of the 1024 pages is first reset to 512 "F" characters, so any region
            ' missing from the file holds FF bytes.
            For i = 0 To 1023
                strEEPROM(i) = ""
                Do While (strEEPROM(i).Length < 512)
                    strEEPROM(i) = strEEPROM(i) & "FF"
                Loop

            Next i

            Dim lines() As String = File.ReadAllLines(strFile, enc)

            lineCount = 0
            For i = 0 To lines.Length - 1
                ' Four-digit address lines give a two-digit page and a two-digit sub-offset. The
                ' sub-offset is converted to a 1-based character position as offset×2+1, so "C0"
                ' becomes 192×2+1 = 385. The timestamp line and any other text match neither
                ' pattern and are ignored.
                If Regex.IsMatch(lines(i), "^\[[0-3][0-9A-F][048C]0\] [0-9A-F]{128}$") Then
                    intAdr = CInt("&H" & Mid(lines(i), 2, 2))
                    intSubAdr = Val("&H" & Mid(lines(i), 4, 2)) * 2 + 1
                    ' The Mid statement overwrites 128 characters in place, so the page keeps its
                    ' 512-character length.
                    Mid(strEEPROM(intAdr), intSubAdr, 128) = Mid(lines(i), 8, 128)
                    lineCount += 1
                ElseIf Regex.IsMatch(lines(i), "^\[[0-3][0-9A-F][0-9A-F][048C]0\] [0-9A-F]{128}$") Then
                    '4096 EEPROM
                    intAdr = CInt("&H" & Mid(lines(i), 2, 3))
                    ' Five-digit address lines, as written by the save handler, work the same way.
                    ' For example, "[01240] …" gives page &H012 = 18 and position &H40×2+1 = 129,
                    ' with the data starting at character 9.
                    intSubAdr = Val("&H" & Mid(lines(i), 5, 2)) * 2 + 1
                    Mid(strEEPROM(intAdr), intSubAdr, 128) = Mid(lines(i), 9, 128)
                    lineCount += 1
                End If
            Next

            ' Success requires exactly 256 lines (64 pages × 4) or 4096 lines (1024 pages × 4),
            ' and duplicate addresses count toward this total. On any other count the buffer keeps
            ' the partial load, but writing stays disabled.
            If lineCount = 256 Or lineCount = 4096 Then
                MessageBox.Show("読出成功", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                btnAllWrite.Enabled = True
            Else
                MessageBox.Show("読出失敗", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch
            MessageBox.Show(Err.Description, PrmStrError, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    Private Sub txtROM_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtROM.TextChanged

    End Sub

    ''' <summary>
    ''' This toggle and the similar ones below react only when exactly Ctrl+Shift are held, since
    ''' the comparison is for equality and adding Alt fails it. Both loss boxes follow the current
    ''' state of txtLossAdj.
    ''' </summary>
    Private Sub txtProgress_DoubleClick(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles txtProgress.DoubleClick
        Dim keyFlags As Keys
        keyFlags = Control.ModifierKeys
        If keyFlags = (Keys.Shift Or Keys.Control) Then
            If txtLossAdj.Enabled = True Then
                txtLossTest.Enabled = False
                txtLossAdj.Enabled = False
            Else
                txtLossTest.Enabled = True
                txtLossAdj.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+Shift double-click toggles txt5Wadj between enabled and disabled.
    ''' </summary>
    Private Sub lbl5Wadj_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim keyFlags As Keys
        keyFlags = Control.ModifierKeys
        If keyFlags = (Keys.Shift Or Keys.Control) Then
            If txt5Wadj.Enabled = True Then
                txt5Wadj.Enabled = False
            Else
                txt5Wadj.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+Shift double-click toggles txt5Wjudge between enabled and disabled.
    ''' </summary>
    Private Sub lbl5Wjudge_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
        Dim keyFlags As Keys
        keyFlags = Control.ModifierKeys
        If keyFlags = (Keys.Shift Or Keys.Control) Then
            If txt5Wjudge.Enabled = True Then
                txt5Wjudge.Enabled = False
            Else
                txt5Wjudge.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+Shift double-click toggles txtTexioInit between enabled and disabled.
    ''' </summary>
    Private Sub lblTexioInit_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblTexioInit.DoubleClick
        Dim keyFlags As Keys
        keyFlags = Control.ModifierKeys
        If keyFlags = (Keys.Shift Or Keys.Control) Then
            If txtTexioInit.Enabled = True Then
                txtTexioInit.Enabled = False
            Else
                txtTexioInit.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+Shift double-click toggles txtPARcorrectionValue between enabled and disabled.
    ''' </summary>
    Private Sub lblPARcorrectionValue_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles lblPARcorrectionValue.DoubleClick
        Dim keyFlags As Keys
        keyFlags = Control.ModifierKeys
        If keyFlags = (Keys.Shift Or Keys.Control) Then
            If txtPARcorrectionValue.Enabled = True Then
                txtPARcorrectionValue.Enabled = False
            Else
                txtPARcorrectionValue.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the chosen .mot file through OpenR8C. Cancelling the dialog returns an empty path, and
    ''' nothing is loaded.
    ''' </summary>
    Private Sub btnOpenMOTX1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        Dim strPath As String = SelectOpenFile("mot(*.mot)|*.mot|All Files(*.*)|*.*")

        If strPath <> "" Then
            OpenR8C(strPath)
        End If

    End Sub

    ''' <summary>
    ''' Reloads the image named in txtMOTx1 and shows r8c.GetCS over the two hex bounds. The
    ''' trailing "&amp;" makes Val parse a Long, so "FFFF" becomes 65535 instead of -1.
    ''' </summary>
    Private Sub btnCSx1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)

        If txtMOTx1.Text = "" Then Exit Sub
        If OpenR8C(txtMOTx1.Text) = False Then Exit Sub

        txtCS2x1.Text = ""

        txtCS2x1.Text = Hex(r8c.GetCS(Val("&H" + txtCS0x1.Text + "&"), Val("&H" + txtCS1x1.Text + "&")))

    End Sub
    ''' <summary>
    ''' Flashes the image named in txtMOTx1. Controls are disabled for the whole run, and the FIN_
    ''' block always restores the normal baud rate, hides the progress bar and re-enables controls.
    ''' </summary>
    Private Sub btnFlashX1_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnFlashX1.Click
        Dim i As Integer
        Dim intMODEL As Integer
        Dim activeProgressBar As ProgressBar

        ' The progress bar used is chosen by the selected tab, with pbar3 as the fallback for any
        ' other tab.
        Select Case TabControl1.SelectedTab.Name
            Case TabPageFirmware.Name
                activeProgressBar = pbar
            Case TabPageCommand.Name
                activeProgressBar = pbar2
            Case Else
                activeProgressBar = pbar3
        End Select

        SetControl(False)

        txtFlashX1.Text = ""
        If OpenR8C(txtMOTx1.Text) = False Then GoTo ERR_

        txtFlashX1.Text = "Uart check"

        ' If "AL" is not answered with "OK", the port is reopened at the flash baud rate and "AL"
        ' is sent once more. The reply to that retry does not stop the flow.
        If _serialIo.SioSendData("AL", 200) <> "OK" Then 'AL
            _serialIo.SioClose()
            Thread.Sleep(100)
            _serialIo.BAUD_RATE = CLng(cmbBaudFlash.SelectedItem)

            If _serialIo.SioSendData("AL", 200) <> "OK" Then 'AL
            End If
        End If

        If chkSkipModelX1.Checked = False Then

            strRx = _serialIo.SioSendData("AL~WHO", 200)

            ' Compares up to eight characters of the WHO reply with bytes &HFFC0–&HFFC7 of the
            ' image. The loop leaves at the first mismatch or when the reply runs out, so a
            ' 7-character reply stops at intMODEL = 7 and gives MODEL NG. An empty reply skips the
            ' check.
            If strRx <> "" Then
                For intMODEL = 0 To 7
                    If Mid(strRx, intMODEL + 1, 1) <> "" AndAlso r8c(&HFFC0 + intMODEL) = Asc(Mid(strRx, intMODEL + 1, 1)) Then

                    Else
                        Exit For
                    End If
                Next intMODEL

                If intMODEL = 8 Then

                Else
                    MsgBox("MODEL NG")
                    GoTo FIN_
                End If
            End If
        End If
        ' The port is closed and switched to the flash baud rate before FlashMacro uses it.
        _serialIo.SioClose()
        Thread.Sleep(100)
        _serialIo.BAUD_RATE = CLng(cmbBaudFlash.SelectedItem)


        '全エリア書換え許可
        For i = 0 To 8
            ' All nine blocks are marked as targets first. Block 0 stays included only when either
            ' OS checkbox is checked.
            r8c.TARGET_BLOCK(i) = True
        Next i

        If (chkOS.Checked OrElse chkOSinOre.Checked) Then
            'OSは書かない　または　OSはオレオレ仕様
        Else
            r8c.TARGET_BLOCK(0) = False
        End If

        If r8c.FlashMacro(rdoAuto.Checked, txtFlashX1, activeProgressBar) = False Then GoTo ERR_
        GoTo FIN_

ERR_:
        MsgBox(PrmStrError)
FIN_:
        _serialIo.BAUD_RATE = CLng(cmbBaud.SelectedItem)
        _serialIo.SioClose()

        activeProgressBar.Visible = False

        SetControl(True)

    End Sub

    Private Sub btnRxTest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnRxTest.Click, btnRxTestSTJR.Click, btnRxTestSTJRT.Click, btnTxRxTest.Click, btnTxRxTestSTJRT.Click, btnTxTestSTJRT.Click, btnTxTest.Click

        If (eventSender.name = btnRxTestSTJR.Name OrElse eventSender.name = btnRxTestSTJRT.Name OrElse eventSender.name = btnTxTestSTJRT.Name) OrElse eventSender.name = btnTxRxTestSTJRT.Name Then

            sio2.ECHO = True
            sio2.CRLF = False
            sio2.TAIL_ONLY = False
            sio2.NO_CR = False


            If (eventSender.name = btnRxTestSTJRT.Name OrElse eventSender.name = btnTxTestSTJRT.Name) OrElse eventSender.name = btnTxRxTestSTJRT.Name Then
                strRx = sio2.SioSendData("++++", 200)  'Dut command mode save this time command data
                If strRx <> "@00" Then
                    strRx = sio2.SioSendData("++++", 200)
                    If strRx <> "@00" Then
                        MsgBox("無線機をコマンドモードに移行できませんでした")
                        GoTo ERR_
                    End If
                End If
            End If

            ' The format command depends on which radio button is checked. If neither is checked,
            ' no format command is sent.
            If btnTxRxModeDRARALIN.Checked = True Then 'DRARALIN format y00x00zzzzzz......*****\r   
                strRx = sio2.SioSendData("AL~FORMAT1", 200)
                If strRx <> "OK" Then
                    MsgBox("FORMATをALINCO(512bytes)に設定できませんでした")
                    GoTo ERR_
                End If

            ElseIf btnTxRxModeCSR.Checked = True Then 'CSR format SOH y00x00zzzzzz......***** ETX CHECK SUM CRLF
                If sio2.SioSendData("AL~FORMAT0", 500) <> "OK" Then
                    MsgBox("FORMATをCSR(400bytes)に設定できませんでした")
                    GoTo ERR_
                End If
            End If

            If (eventSender.name = btnRxTestSTJRT.Name OrElse eventSender.name = btnTxTestSTJRT.Name) OrElse eventSender.name = btnTxRxTestSTJRT.Name Then
                If sio2.SioSendData("++++", 200) <> "@02" Then 'dut Data change
                    If sio2.SioSendData("++++", 200) <> "@02" Then 'dut Data change
                        MsgBox("無線機をデータモードに移行できませんでした")
                        GoTo ERR_
                    End If
                End If
            End If

            Call Wait(1500)

        Else
            sio2.ECHO = False
            sio2.CRLF = True
            sio2.TAIL_ONLY = True
            sio2.NO_CR = False
            ''Rx mode default on DUT is Data mode



            btnTxRxModeDRARALIN.Checked = True

        End If

        ' Maps the pressed button to a test mode and the caption shown in the status box.
        If eventSender.name = btnRxTest.Name OrElse eventSender.name = btnRxTestSTJR.Name OrElse eventSender.name = btnRxTestSTJRT.Name Then
            StartDataTest(TxRxTest.Rx, "受信検査")
        ElseIf eventSender.name = btnTxRxTest.Name OrElse eventSender.name = btnTxRxTestSTJRT.Name Then
            StartDataTest(TxRxTest.TR_Tx, "送受信検査の送信")
        ElseIf eventSender.name = btnTxTestSTJRT.Name OrElse eventSender.name = btnTxTest.Name Then
            StartDataTest(TxRxTest.Tx, "送信検査")
        End If

        Exit Sub
' Puts the sio2 flags back to their defaults and closes the port before leaving, so a failed
' STJR/STJRT setup leaves sio2 in its default configuration.
ERR_:
        sio2.ECHO = False
        sio2.CRLF = True
        sio2.TAIL_ONLY = True
        sio2.NO_CR = False
        sio2.SioClose()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Opens both ports, resets the counters and the retry state, and stores testMode in
    ''' intTestMode. It then enables Timer3 at 1 ms and Timer4 at 100 ms.
    ''' </summary>
    Private Sub StartDataTest(testMode As Integer, strItem As String)
        If SetDUT() = False Then
            MessageBox.Show("ERR")
            Exit Sub
        End If

        If SetJIG() = False Then
            MessageBox.Show("ERR")
            Exit Sub
        End If

        txtTestRx.Text = ""
        btnTxTest.Enabled = False
        btnRxTest.Enabled = False
        btnStopTest.Enabled = True
        txtTestStatus.ForeColor = Color.Black

        If strItem <> "" Then txtTestStatus.Text = strItem

        txtTestCounter.Text = ""

        intTxCounter = 0
        intRxCounter = 0
        intTestMode = testMode
        Timer3.Interval = 1
        Timer3.Enabled = True

        Timer4.Interval = 100
        Timer4.Enabled = True

        intTxRxRetryCounter = 0
        txtRetryCount.Text = "初回"

    End Sub

    ''' <summary>
    ''' Opens sio2 and reports True.
    ''' </summary>
    Private Function SetDUT() As Boolean
        sio2.SioOpen()
        Return True
    End Function

    ''' <summary>
    ''' Opens sio3 and reports True.
    ''' </summary>
    Private Function SetJIG() As Boolean
        sio3.SioOpen()
        Return True
    End Function


    Private Sub btnStopTest_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles btnStopTest.Click
        Call StopDataTest()
    End Sub

    ''' <summary>
    ''' Timer3 is stopped before the Wait(1500) call and Timer4 only after it, so Timer4 keeps
    ''' ticking during that wait. Both ports are closed last.
    ''' </summary>
    Private Sub StopDataTest()
        lblTxRxTest.Visible = False
        Timer3.Enabled = False

        Call Wait(1500)
        Timer4.Enabled = False
        btnTxTest.Enabled = True
        btnRxTest.Enabled = True
        btnStopTest.Enabled = False
        sio2.SioClose()
        sio3.SioClose()

    End Sub

End Class
