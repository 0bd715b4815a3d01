' Loads register tables from text or .mac files and writes them to the device over the serial
' link, one command per register. It also converts register lists to .mac files or to a C header,
' reads and writes a 40-bit I/O state through a checkbox array, sends key presses from buttons or
' the keyboard, compares a ROM area with a reference image, and appends result lines to log files.
' Each serial action sends a command with _serialIo.SioSendData, checks the reply for "OK" or an
' empty string, then closes the port with SioClose. The two register buffers are shared by the
' load, convert and write handlers, and each handler refills them before use.
Option Explicit On

Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtProgress As TextBox
    Friend WithEvents txtPassBorder As System.Windows.Forms.TextBox
    Friend WithEvents txtPlus1 As System.Windows.Forms.TextBox
    Friend WithEvents txtPlus1BT As System.Windows.Forms.TextBox
    Friend WithEvents txtPlus3 As System.Windows.Forms.TextBox
    Friend WithEvents txtPlus3BT As System.Windows.Forms.TextBox
    Friend WithEvents chkAutoSave As CheckBox
    Friend WithEvents btnAllWrite As Button
    Friend WithEvents chkDisableMacAddressCheck As CheckBox
    Friend WithEvents txtCharCode As TextBox
    Friend WithEvents txtCharacter As TextBox
    Friend WithEvents txt2571 As TextBox
    Friend WithEvents txtIO As TextBox

    '環境や機種用の変数
    Private mot24base As New RX113_CPU 'class。最初にロードしたOSが入る

    ''' <summary>
    ''' Holds 44 register values (indices 0 to 43) as hex text. The load, .mac conversion and header
    ''' export handlers all overwrite it, so it holds only the most recently loaded set.
    ''' </summary>
    Dim _registers2571(43) As String
    ''' <summary>
    ''' Holds 8 register values (indices 0 to 7) as six-digit hex text, filled by
    ''' btnLoadWrite2485_Click.
    ''' </summary>
    Dim _registers2485(7) As String

#Region "F38AG"
#Region "KAN"
    ''' <summary>
    ''' ExpandIOstr and MakeIOstr index these checkboxes from 39 down to 0, so they expect 40
    ''' entries.
    ''' </summary>
    Dim chkIO() As CheckBox
#End Region
#End Region

    ''' <summary>
    ''' Tries a single aging command first and sends the two-step fallback only if that command is
    ''' not acknowledged.
    ''' </summary>
    Private Sub btnGotoAndStartAging_Click(sender As Object, e As EventArgs) Handles btnGotoAndStartAging.Click
        Dim str As String
        str = _serialIo.SioSendData("AL~TESTAGINGRUN", 1000)
        If (str = "OK") Then
        Else
            strRx = _serialIo.SioSendData("AL~TESTAGING", 1000)
            strRx = _serialIo.SioSendData("AL~ROM001BW1B", 1000)
        End If
        ' If the first reply was "OK", AndAlso skips the strRx test, so an old strRx value cannot
        ' raise an error. Otherwise the error shows only when the last fallback command got no
        ' reply at all.
        If str <> "OK" AndAlso strRx = "" Then
            MsgBox("ERR")
        End If
        _serialIo.SioClose()
    End Sub

    ''' <summary>
    ''' Only Ctrl+Shift together, with no other modifier, matches because ModifierKeys must equal
    ''' the combined flags exactly. Each such double-click flips whether the checkbox can be used.
    ''' </summary>
    Private Sub lblMacAddress_DoubleClick(sender As Object, e As EventArgs) Handles lblMacAddress.DoubleClick
        If (Control.ModifierKeys = (Keys.Shift + Keys.Control)) Then
            If chkDisableMacAddressCheck.Enabled = True Then
                chkDisableMacAddressCheck.Enabled = False
            Else
                chkDisableMacAddressCheck.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hides the group when focus enters it while exactly Ctrl+Shift is held. Nothing in this
    ''' handler shows it again.
    ''' </summary>
    Private Sub grpModel_Enter(sender As Object, e As EventArgs) Handles grpModel.Enter
        If (Control.ModifierKeys = (Keys.Shift + Keys.Control)) Then
            grpModel.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Asc reads only the first character, so extra characters in the box are ignored.
    ''' </summary>
    Private Sub btnGetCharInfo_Click(sender As Object, e As EventArgs)
        If (txtCharacter.Text <> "") Then
            txtCharCode.Text = Hex(Asc(txtCharacter.Text))
        End If
    End Sub

    Private Sub chkNoAG_CheckedChanged(sender As Object, e As EventArgs) Handles chkNoAG.CheckedChanged
        If chkNoAG.Checked = True Then
            chkEMS87.Visible = False
        Else
            chkEMS87.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Reads a 44-register file, shows the values, then sends each one as "AL~2571H" plus six hex
    ''' digits with a 1500 ms timeout. It stops at the first reply that is not "OK".
    ''' </summary>
    Private Sub btnLoadWrite2571_Click(sender As Object, e As EventArgs)
        Dim i As Integer
        Dim sFileName As String
        Dim sFileNameTmp As String

        Dim tmpString As String

        Dim sEncoding As Encoding = Encoding.GetEncoding("shift_jis")

        sFileName = SelectOpenFile("TI Files(*.txt;*.mac)|*.txt;*.mac|All files (*.*)|*.*")
        If String.IsNullOrEmpty(sFileName) Then
            Exit Sub
        End If

        sFileNameTmp = sFileName
        Try
            Dim lines() As String
            lines = File.ReadAllLines(sFileNameTmp, sEncoding)
            Dim count As Integer
            Dim value2571 As Integer
            count = 0 ' 読み込んだ行数を記録
            ' The test is case-sensitive, so a name ending in ".TXT" is parsed as a .mac file.
            If (Strings.Right(sFileName, 3) = "txt") Then
                For i = 0 To lines.Length - 1
                    ' Accepts only lines such as "R26<tab>0x1A2B3C": an optional register number,
                    ' a tab, and exactly six uppercase hex digits. Lowercase hex or trailing text
                    ' is skipped. The prefix is stripped, leaving "1A2B3C".
                    If System.Text.RegularExpressions.Regex.IsMatch(lines(i), "^R[0-9]*\t0x[0-9A-F]{6}$") Then
                        _registers2571(count) = Regex.Replace(lines(i), "^R[0-9]*\t0x", "")
                        count += 1
                    Else
                    End If
                Next
            Else
                For i = 0 To lines.Length - 1
                    ' The greedy ".*=" strips everything up to the last "=", leaving the decimal
                    ' value.
                    If Regex.IsMatch(lines(i), "^VALUE.*=") Then
                        _registers2571(count) = Regex.Replace(lines(i), "^VALUE.*=", "")
                        ' Val reads the leading decimal number. X6 then gives at least six
                        ' uppercase hex digits, for example 1715004 becomes "1A2B3C", the same
                        ' form the .txt branch produces.
                        value2571 = CInt(Val(_registers2571(count)))
                        _registers2571(count) = value2571.ToString("X6")
                        count += 1
                    Else
                    End If
                Next
            End If
            ' Anything other than exactly 44 matched lines is reported as a read failure and
            ' nothing is sent. A 45th match would index past the array, throw, and end in the
            ' Catch.
            If count = 44 Then
                tmpString = ""
                For i = 0 To 43
                    tmpString = tmpString & _registers2571(i) & vbCrLf
                Next i

                txtRes.Text = tmpString
                For i = 0 To 43

                    tmpString = "AL~2571H" & _registers2571(i)

                    txt2571.Text = tmpString
                    strRx = _serialIo.SioSendData(tmpString, 1500)
                    If (strRx <> "OK") Then
                        MessageBox.Show("書込み失敗" & "(" & tmpString & ")" & strRx, PrmStrError,
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        ' Jumps past the success message. Success, failure and exceptions all
                        ' reach EndSubRoutine, so the port is closed on every path after a file
                        ' was chosen.
                        GoTo EndSubRoutine
                    End If
                Next i
                MessageBox.Show("書き込み成功", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("読出失敗", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            MessageBox.Show(Err.Description, PrmStrError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

EndSubRoutine:
        _serialIo.SioClose()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Same flow as the 44-register loader, but it expects 8 registers and sends "AL~2485" plus the
    ''' value, with no "H". It also disables btnAllWrite before the file dialog, even if the dialog
    ''' is cancelled.
    ''' </summary>
    Private Sub btnLoadWrite2485_Click(sender As Object, e As EventArgs)
        Dim i As Integer
        Dim sFileName As String
        Dim sFileNameTmp As String
        Dim sEncoding As Encoding = Encoding.GetEncoding("shift_jis")
        Dim tmpString As String

        btnAllWrite.Enabled = False 'カウントアップされるため以後昇順に流し込みができなくなる

        sFileName = SelectOpenFile("TI Files(*.txt;*.mac)|*.txt;*.mac|All files (*.*)|*.*")
        If String.IsNullOrEmpty(sFileName) Then
            Exit Sub
        End If

        sFileNameTmp = sFileName
        Try
            Dim lines() As String
            lines = File.ReadAllLines(sFileNameTmp, sEncoding)
            Dim count As Integer
            Dim value2485 As Integer
            count = 0 ' 読み込んだ行数を記録
            If (Strings.Right(sFileName, 3) = "txt") Then
                For i = 0 To lines.Length - 1
                    If System.Text.RegularExpressions.Regex.IsMatch(lines(i), "^R[0-9]*\t0x[0-9A-F]{6}$") Then
                        _registers2485(count) = Regex.Replace(lines(i), "^R[0-9]*\t0x", "")
                        count += 1
                    Else
                    End If
                Next
            Else
                For i = 0 To lines.Length - 1
                    If Regex.IsMatch(lines(i), "^VALUE.*=") Then
                        _registers2485(count) = Regex.Replace(lines(i), "^VALUE.*=", "")
                        value2485 = CInt(Val(_registers2485(count)))
                        _registers2485(count) = value2485.ToString("X6")
                        count += 1
                    Else
                    End If
                Next
            End If
            ' Exactly 8 matching lines are required before anything is sent.
            If count = 8 Then
                tmpString = ""
                For i = 0 To 7
                    tmpString = tmpString & _registers2485(i) & vbCrLf
                Next i

                txtRes.Text = tmpString
                For i = 0 To 7

                    tmpString = "AL~2485" & _registers2485(i)

                    ' The command text is shown in txt2571, the same box the 44-register writer
                    ' uses.
                    txt2571.Text = tmpString
                    strRx = _serialIo.SioSendData(tmpString, 1500)
                    If (strRx <> "OK") Then
                        MessageBox.Show("書込み失敗" & "(" & tmpString & ")" & strRx, PrmStrError,
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        GoTo EndSubRoutine
                    End If
                Next i
                MessageBox.Show("書き込み成功", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("読出失敗", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            MessageBox.Show(Err.Description, PrmStrError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

EndSubRoutine:
        _serialIo.SioClose()
        Exit Sub
    End Sub

    ''' <summary>
    ''' Reads the I/O state and rebuilds the 40-checkbox string from two slices of the reply.
    ''' </summary>
    Private Sub btnIO1read_Click(sender As Object, e As EventArgs)
        txtIO.Text = ""
        strRx = _serialIo.SioSendData("AL~IO", 200)
        If (strRx = "") Then
        Else
            ' Characters 31 to 54 of the reply are placed first and characters 6 to 21 second.
            ' That gives 40 flags: the first 24 go to chkIO(39) to chkIO(16), the last 16 to
            ' chkIO(15) to chkIO(0).
            ExpandIOstr(Mid(strRx, 31, 24) + Mid(strRx, 6, 16))
            txtIO.Text = "OK"
            GoTo success
        End If
        MsgBox("ERR")
success:
        _serialIo.SioClose()

        SetControl(True)

    End Sub

    ''' <summary>
    ''' Sends the checkbox state as "AL~IO" plus 40 "0"/"1" characters, built in the same order
    ''' ExpandIOstr reads them.
    ''' </summary>
    Private Sub btnIOwrite_Click(sender As Object, e As EventArgs)
        Dim str As String

        txtIO.Text = ""
        str = MakeIOstr()
        strRx = _serialIo.SioSendData("AL~IO" & str, 200)
        If (strRx = "OK") Then
            txtIO.Text = "OK"
            GoTo success
        Else
        End If
        MsgBox("ERR")
success:
        _serialIo.SioClose()

        SetControl(True)

    End Sub

    ''' <summary>
    ''' Consumes the string one character at a time: the first character sets chkIO(39) and the 40th
    ''' sets chkIO(0). If the string is shorter, Mid returns "" for the remaining positions, so
    ''' those boxes are unchecked.
    ''' </summary>
    Private Sub ExpandIOstr(ByVal strIO As String)
        For i As Integer = 39 To 0 Step -1
            If (Mid(strIO, 1, 1) = "1") Then
                chkIO(i).Checked = True
            Else
                chkIO(i).Checked = False
            End If
            strIO = Mid(strIO, 2)
        Next i
    End Sub

    ''' <summary>
    ''' Builds the 40-character flag string from chkIO(39) down to chkIO(0), so ExpandIOstr on the
    ''' result restores the same checkboxes.
    ''' </summary>
    Private Function MakeIOstr() As String
        Dim str As String
        Dim TF As Boolean
        str = ""
        For i As Integer = 39 To 0 Step -1
            TF = chkIO(i).Checked
            If (TF = True) Then
                str = str & "1"
            Else
                str = str & "0"
            End If
        Next i
        Return str
    End Function

    ''' <summary>
    ''' Converts a 44-register .txt list into a .mac file next to the source. The source file is
    ''' left unchanged.
    ''' </summary>
    Private Sub btn2571txt2mac_Click(sender As Object, e As EventArgs)
        Dim i As Integer
        Dim sFileName As String
        Dim sFileNameTmp As String
        Dim sFileNameNew As String

        Dim tmpString As String
        Dim sEncoding As Encoding = Encoding.GetEncoding("shift_jis")

        btnAllWrite.Enabled = False 'カウントアップされるため以後昇順に流し込みができなくなる
        sFileName = SelectOpenFile("txt files(*.txt)|*.txt|All files(*.*)|*.*")
        If String.IsNullOrEmpty(sFileName) Then
            Exit Sub
        End If
        sFileNameTmp = sFileName
        ' Drops the last four characters (the ".txt" extension) and adds "_", a yyyyMMdd_HHmmss
        ' stamp and ".mac". Each run therefore writes a new file instead of overwriting one.
        sFileNameNew = Mid(sFileNameTmp, 1, Len(sFileNameTmp) - 4) & "_" & DateTime.Now.ToString("yyyyMMdd_HHmmss") & ".mac"
        Try
            Dim lines() As String
            lines = File.ReadAllLines(sFileNameTmp, sEncoding)
            Dim count As Integer
            count = 0 ' 読み込んだ行数を記録

            For i = 0 To lines.Length - 1
                If System.Text.RegularExpressions.Regex.IsMatch(lines(i), "^R[0-9]*\t0x[0-9A-F]{6}$") Then
                    _registers2571(count) = Regex.Replace(lines(i), "^R[0-9]*\t0x", "")
                    count += 1
                Else
                End If
            Next

            ' The header and footer sections are fixed text. Only the NAME/VALUE pairs come from
            ' the loaded registers.
            If count = 44 Then
                tmpString = "[SETUP]" & vbCrLf &
                    "ADDRESS=888" & vbCrLf &
                    "CLOCK=8" & vbCrLf &
                    "DATA=4" & vbCrLf &
                    "LE=2" & vbCrLf &
                    "PART=LMX2571" & vbCrLf &
                    "PINPOSITION00=10" & vbCrLf &
                    "PINPOSITION01=1" & vbCrLf &
                    "PINPOSITION02=7" & vbCrLf &
                    "PINPOSITION03=3" & vbCrLf &
                    "[MODES]" & vbCrLf
                For i = 0 To 43
                    ' The first two hex digits form the register number, and the full six digits
                    ' become the decimal value. For example, "1A2B3C" gives NAME=R26 and
                    ' VALUE=1715004, which the loaders turn back into "1A2B3C".
                    tmpString = tmpString & "NAME" & Format(i, "00") & "=R" & CLng("&H" & Mid(_registers2571(i), 1, 2)) & vbCrLf
                    tmpString = tmpString & "VALUE" & Format(i, "00") & "=" & CLng("&H" & _registers2571(i)) & vbCrLf
                Next i
                tmpString = tmpString &
                    "OSCIN00=19.2" & vbCrLf &
                    "EXTRA_PLL_N_DIV_1_00=1" & vbCrLf &
                    "OSCIN01=20" & vbCrLf &
                    "EXTRA_PLL_N_DIV_1_01=1" & vbCrLf &
                    "PINS=512" & vbCrLf &
                    "[BURST]" & vbCrLf &
                    "COUNT=0" & vbCrLf &
                    "[FLEXHASH]" & vbCrLf &
                    "HASHVALUE=0" & vbCrLf
                txtRes.Text = tmpString

                System.IO.File.WriteAllText(sFileNameNew, tmpString, sEncoding)
                MessageBox.Show("変換成功", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("読出失敗", Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

        Catch ex As Exception
            MessageBox.Show(Err.Description, PrmStrError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

    End Sub

    ''' <summary>
    ''' Turns every .mac file under a chosen folder, including subfolders, into a C array appended
    ''' to a fixed header path. It then appends a list array that names each one.
    ''' </summary>
    Private Sub btn2571txt2c_Click(sender As Object, e As EventArgs)
        Dim i As Integer
        Dim j As Integer

        Dim tmpString As String

        Dim value2571 As Long
        Dim sEncoding As Encoding = Encoding.GetEncoding("shift_jis")
        Dim count As Integer
        ' The file is appended to, never truncated, so repeated runs add duplicate definitions
        ' after the earlier ones.
        Dim sFileNameNew As String = "D:\al\2571preset.h"
        Dim FilesArray() As String = New String(999) {}

        Dim dirStr As String = ""

        'ファイルダイアログ
        Dim fbd As New FolderBrowserDialog With {
            .Description = "2571の.macが置いてあるフォルダを選択",
            .RootFolder = Environment.SpecialFolder.MyComputer,
            .SelectedPath = "L:\Dept\電子\電子共通\Common\デジタルハンディーレシーバー\soft\mot\2571\"
        }
        If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            dirStr = fbd.SelectedPath
        End If
        'フォルダダイアログリソースを解放
        fbd.Dispose()

        If (dirStr = "") Then
            Exit Sub
        End If

        ' AllDirectories includes subfolders. The order of fileNames decides the order of both the
        ' arrays and the list.
        Dim fileNames As String() = System.IO.Directory.GetFiles(dirStr, "*.mac", System.IO.SearchOption.AllDirectories)

        Dim total As Integer = fileNames.Length
        For i = 0 To total - 1
            Dim sFileNameTmp As String = fileNames(i)
            FilesArray(i) = System.IO.Path.GetFileName(sFileNameTmp)
            ' The greedy pattern removes everything up to the last underscore, then the extension
            ' is removed and dots become underscores. For example, "preset_12.5M.mac" becomes
            ' "12_5M", a valid C identifier suffix.
            FilesArray(i) = Regex.Replace(FilesArray(i), "^.*_", "")
            FilesArray(i) = Regex.Replace(FilesArray(i), "\.[Mm][Aa][Cc]", "")
            FilesArray(i) = Regex.Replace(FilesArray(i), "\.", "_")
            Try
                Dim lines() As String
                lines = File.ReadAllLines(sFileNameTmp, sEncoding)
                count = 0 ' 読み込んだ行数を記録

                For j = 0 To lines.Length - 1
                    ' Requires exactly two characters between VALUE and "=", which matches the
                    ' two-digit index written by the .mac converter.
                    If Regex.IsMatch(lines(j), "^VALUE..=") Then
                        _registers2571(count) = Regex.Replace(lines(j), "^VALUE..=", "")
                        count += 1
                    Else
                    End If
                Next

                If count = 44 Then
                    tmpString = "const unsigned long ar2571preset_" &
                        FilesArray(i) & "[] = {" & vbCrLf & vbTab
                    For j = 0 To 43
                        ' Converts the decimal text to a number and writes it as lowercase hex
                        ' padded to six digits, for example 1715004 becomes "0x1a2b3c".
                        value2571 = CLng(Int(_registers2571(j)))
                        _registers2571(j) = "0x" & Convert.ToString(value2571, 16).PadLeft(6, "0"c)

                        tmpString = tmpString & _registers2571(j) & ", "
                        ' Breaks the array after the 22nd value, so the 44 values print as two
                        ' rows of 22.
                        If (j = 21) Then
                            tmpString = tmpString & vbCrLf & vbTab
                        End If
                    Next j
                    tmpString = tmpString & vbCrLf & "};" & vbCrLf
                    txtRes.Text = tmpString
                    Clipboard.SetText(tmpString)
                    System.IO.File.AppendAllText(sFileNameNew, tmpString, sEncoding)
                Else
                    MessageBox.Show(sFileNameTmp, "Error",
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
            Catch ex As Exception
                MessageBox.Show(Err.Description, PrmStrError, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Next
        ' Every entry ends with ", ". A line break follows every tenth entry except the last, and
        ' the entry starting each new line gets a tab.
        tmpString = "const unsigned long * const ar2571presetList[] = {" & vbCrLf & vbTab
        System.IO.File.AppendAllText(sFileNameNew, tmpString, sEncoding)
        For i = 0 To total - 1
            tmpString = "ar2571preset_" & FilesArray(i) & ", "
            If (i <> total - 1) And (i Mod 10 = 9) Then
                tmpString = tmpString & vbCrLf
            End If
            If (i <> 0) And (i Mod 10 = 0) Then
                tmpString = vbTab & tmpString
            End If
            System.IO.File.AppendAllText(sFileNameNew, tmpString, sEncoding)
        Next
        tmpString = vbCrLf & "};" & vbCrLf
        System.IO.File.AppendAllText(sFileNameNew, tmpString, sEncoding)
        MessageBox.Show("変換終了", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub


    ''' <summary>
    ''' Enables auto-save only while exactly Ctrl+Shift is held. Nothing here disables it again.
    ''' </summary>
    Private Sub Label44_Click(sender As Object, e As EventArgs)
        If (Control.ModifierKeys = (Keys.Shift + Keys.Control)) Then
            chkAutoSave.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Despite the name, this handles DoubleClick. Like Label44_Click, it only ever enables the
    ''' checkbox.
    ''' </summary>
    Private Sub lblAutoSaveX100_Click(sender As Object, e As EventArgs) Handles lblAutoSaveX100.DoubleClick
        If (Control.ModifierKeys = (Keys.Shift + Keys.Control)) Then
            chkAutoSaveX100.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows the result string, then sends "AL" only if that string is not empty. An empty string
    ''' or a reply other than "OK" both print the same failure text.
    ''' </summary>
    Private Sub btnDebugAutoSave_Click(sender As Object, e As EventArgs)
        strRx = UpdateResultString()
        txtFC.Text = strRx

        Dim str As String

        If strRx <> "" Then
            str = "AL"
            If _serialIo.SioSendData(str, 2000) = "OK" Then
            Else
                WriteText(txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
            End If
        Else
            WriteText(txtProgress, 2, "Data save failed.", "データの保存に失敗しました")
        End If
    End Sub

    ''' <summary>
    ''' sender.text is read late-bound, so each button's caption is the key name sent to the device.
    ''' </summary>
    Private Sub btnKey_Click(sender As Object, e As EventArgs) Handles btnKeyVM.Click, btnKey9.Click, btnKey8.Click, btnKey7.Click, btnKeyStep.Click, btnKey6.Click, btnKey5.Click, btnKey4.Click, btnKeyMode.Click, btnKey3.Click, btnKey2.Click, btnKey1.Click, btnKeyReR.Click, btnKeyReL.Click, btnKeyVolR.Click, btnKeyVolL.Click

        ' The long-press checkbox applies to a single key only. It is cleared before the KEYL
        ' command is sent.
        If chkKeyLP.Checked Then
            chkKeyLP.Checked = False
            strRx = _serialIo.SioSendData("AL~KEYL" & sender.text, 200)
        Else
            strRx = _serialIo.SioSendData("AL~KEYS" & sender.text, 200)
        End If
        Wait(150) 'wait time is necessary to hold RX113's setting by SDI signal. Receiving the next key code does it.
        _serialIo.SioClose()
    End Sub

    ''' <summary>
    ''' Maps physical keys to device key names; several keys share one name, such as Back and
    ''' Escape. Keys with no mapping leave strKey empty and touch no serial port.
    ''' </summary>
    Private Sub txtKeyboardKey_KeyDown(sender As Object, e As KeyEventArgs) Handles txtKeyboardKey.KeyDown
        Dim strKey As String

        strKey = ""
        ''テンキーの SHIFT時とそうでない時は,入力される数値が通常と異なる
        If (e.KeyCode = Keys.NumPad0) Then
            strKey = "0"
        ElseIf (e.KeyCode = Keys.NumPad1) Then
            strKey = "1"
        ElseIf (e.KeyCode = Keys.NumPad2) Then
            strKey = "2"
        ElseIf (e.KeyCode = Keys.NumPad3) Then
            strKey = "3"
        ElseIf (e.KeyCode = Keys.NumPad4) Then
            strKey = "4"
        ElseIf (e.KeyCode = Keys.NumPad5) Then
            strKey = "5"
        ElseIf (e.KeyCode = Keys.NumPad6) Then
            strKey = "6"
        ElseIf (e.KeyCode = Keys.NumPad7) Then
            strKey = "7"
        ElseIf (e.KeyCode = Keys.NumPad8) Then
            strKey = "8"
        ElseIf (e.KeyCode = Keys.NumPad9) Then
            strKey = "9"
        ElseIf (e.KeyCode = Keys.Back) Then
            strKey = "MONI"
        ElseIf (e.KeyCode = Keys.Escape) Then
            strKey = "MONI"
        ElseIf (e.KeyCode = Keys.Enter) Then
            strKey = "SET"
        ElseIf (e.KeyCode = Keys.Decimal) Then
            strKey = "."
        ElseIf (e.KeyCode = Keys.Right) Then
            strKey = "RER"
        ElseIf (e.KeyCode = Keys.Down) Then
            strKey = "RER"
        ElseIf (e.KeyCode = Keys.Left) Then
            strKey = "REL"
        ElseIf (e.KeyCode = Keys.Up) Then
            strKey = "REL"
        ElseIf (e.KeyCode = Keys.F) Then
            strKey = "FUNC"
        ElseIf (e.KeyCode = Keys.M) Then
            strKey = "MODE"
        ElseIf (e.KeyCode = Keys.S) Then
            strKey = "STEP"
        ElseIf (e.KeyCode = Keys.C) Then
            strKey = "SCAN"
        ElseIf (e.KeyCode = Keys.V) Then
            strKey = "V/M"
        End If

        If (strKey <> "") Then
            ' Only Shift alone selects the long-press form. Shift combined with Ctrl or Alt sends
            ' the short form.
            If (Control.ModifierKeys = Keys.Shift) Then
                strRx = _serialIo.SioSendData("AL~KEYL" & strKey, 200)
            Else
                strRx = _serialIo.SioSendData("AL~KEYS" & strKey, 200)
            End If
            Wait(150) 'wait time is necessary to hold RX113's setting by SDI signal. Receiving the next key code does it.
            _serialIo.SioClose()
        End If
    End Sub

    Private Sub btnMOTcompare_Click(sender As Object, e As EventArgs) Handles btnMOTcompare.Click
        MOTfixAreaCompare(1)
    End Sub

    ''' <summary>
    ''' Returns 1 when no file is selected, 4 at the first ROM byte in &amp;HFF0000 to &amp;HFFFFFF
    ''' that differs from the reference, and 0 when all bytes match. drawMsgBox = 1 enables the
    ''' message box and the brief "OS ok" label.
    ''' </summary>
    Private Function MOTfixAreaCompare(drawMsgBox As Integer) As Integer
        Dim i As Long
        If cmbMOT113.SelectedItem = "" Then
            Return 1
        End If
        Open113(cmbMOT113.SelectedItem)
        ' Feeds arMOT24base entries into mot24base one at a time and stops at the first one for
        ' which SetMotData returns 1.
        For idx As Integer = 0 To arMOT24base.Length - 1
            If mot24base.SetMotData(arMOT24base(idx)) = 1 Then
                Exit For
            End If
        Next

        ' Compares byte by byte and stops at the first difference, so the warning shows only the
        ' lowest differing address.
        For i = &HFF0000 To &HFFFFFF
            If cpu.ROM(i) <> mot24base.ROM(i) Then
                If (drawMsgBox = 1) Then
                    MessageBox.Show("OSにちゃう部分あり(0x" & Hex(i) & ")", "警告" _
                       , MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
                Return 4
            End If
        Next i
        If (drawMsgBox = 1) Then
            lblX100osCheckResult.Text = "OS ok"
            Wait(500)
            lblX100osCheckResult.Text = ""
        End If
        Return 0

    End Function

    ''' <summary>
    ''' Handles TextChanged despite its name. The updating flag stops it from running while the list
    ''' is being refilled, and it does nothing when no item is selected.
    ''' </summary>
    Private Sub cmbMOT_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbMOT113.TextChanged
        If cmbMOT113listUpdating <> 0 Then Exit Sub
        If cmbMOT113.SelectedIndex = -1 Then Exit Sub
        Open113sub(cmbMOT113.SelectedItem, cpu)
    End Sub

    Private Sub cmbDSP_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDSP.TextChanged
        If cmbDSPlistUpdating <> 0 Then Exit Sub
        If cmbDSP.SelectedIndex = -1 Then Exit Sub
        UpdateDSPlist(cmbDSP.SelectedItem)
    End Sub

    Private Sub btnClearHist_Click(sender As Object, e As EventArgs) Handles btnClearHist.Click
        cmbMOT113.Items.Clear()
    End Sub

    ''' <summary>
    ''' Returns True only when a line was appended. An empty file name box returns False without
    ''' writing anything.
    ''' </summary>
    Private Function SaveDataToFileOfSenseResult(strSaveString As String, intToNGfile As Integer) As Boolean
        Dim sEncoding As Encoding = Encoding.GetEncoding("shift_jis")
        Dim returnResult As Boolean = False
        ' Updates the progress box through Invoke when called from another thread, because
        ' WinForms controls may only be changed on their own thread.
        If txtX100senseProgress.InvokeRequired Then
            Me.Invoke(Sub() txtX100senseProgress.Text = strSaveString)
        Else
            txtX100senseProgress.Text = strSaveString
        End If
        If txtSaveFileName.Text <> "" Then
            Dim saveString As String
            Dim saveFileName As String
            saveFileName = txtSaveFileName.Text
            ' Redirects to a sibling file with "_NG" before the extension, for example "run.csv"
            ' becomes "run_NG.csv" in the same folder.
            If intToNGfile = 1 Then
                Dim directory As String = Path.GetDirectoryName(saveFileName)
                Dim filename As String = Path.GetFileNameWithoutExtension(saveFileName)
                Dim extension As String = Path.GetExtension(saveFileName)
                saveFileName = String.Format("{0}\{1}_NG{2}", directory, filename, extension)
            End If
            Try
                ' The escaped slashes force a literal "/" whatever the culture's date separator
                ' is. CLng throws on a non-numeric frequency, which is caught and makes the
                ' function return False.
                saveString = txtSensePosition.Text & DateTime.Now.ToString("yyyy\/MM\/dd HH:mm:ss") & "," & CLng(txtSenseNowFreq.Text).ToString("D") & "," & strSaveString
                System.IO.File.AppendAllText(saveFileName, saveString, sEncoding)
                System.IO.File.AppendAllText(saveFileName, vbCrLf, sEncoding)
                returnResult = True
            Catch ex As Exception
                MessageBox.Show(Err.Description, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        Return returnResult

    End Function

    ''' <summary>
    ''' Keeps the chosen name only if it ends in lowercase "txt". Otherwise the box is cleared,
    ''' which makes SaveDataToFileTxRxTest write nothing.
    ''' </summary>
    Private Sub btnFileTxRxTest_Click(sender As Object, e As EventArgs) Handles btnFileTxRxTest.Click
        Dim sFileName As String = SelectSaveFile("txt(*.txt)|*.txt|All Files(*.*)|*.*")
        If String.IsNullOrEmpty(sFileName) Then
            Exit Sub
        End If

        If (Strings.Right(sFileName, 3) = "txt") Then
            txtSaveFileNameTxRxTest.Text = sFileName
        Else
            txtSaveFileNameTxRxTest.Text = ""
        End If
    End Sub

    ''' <summary>
    ''' Each record is a timestamp in hundredths of a second, then the data if any, then a line
    ''' break. With empty data the line holds just the timestamp and a comma.
    ''' </summary>
    Private Function SaveDataToFileTxRxTest(strSaveString As String) As Boolean
        Dim sEncoding As Encoding = Encoding.GetEncoding("shift_jis")
        Dim returnResult As Boolean = False
        Dim saveFileName As String = txtSaveFileNameTxRxTest.Text
        If saveFileName = "" Then
            returnResult = False
        Else
            Try
                System.IO.File.AppendAllText(saveFileName, DateTime.Now.ToString("yyyy\/MM\/dd HH:mm:ss.ff") & ",", sEncoding)
                'fileへの書き込み
                If strSaveString <> "" Then
                    System.IO.File.AppendAllText(saveFileName, strSaveString & ",", sEncoding)
                End If
                System.IO.File.AppendAllText(saveFileName, vbCrLf, sEncoding)
                returnResult = True
            Catch ex As Exception
                MessageBox.Show(Err.Description, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
        Return returnResult
    End Function

End Class
