' Loads firmware images and bitmap files into the form and drives a connected device with text
' commands over the serial link. Open113 passes the form's shared cpu object to Open113sub, which
' loads the file, puts it at the top of the cmbMOT113 history and then calls ExpandMotInformation
' to show identification strings read from fixed image addresses. The two updating flags are set
' to 1 while a history combo is rebuilt in code, so its change handler can tell user picks from
' program changes. The serial handlers send "AL~" commands through _serialIo.SioSendData, treat an
' empty reply as failure and close the port afterwards. The two bitmap converters turn pixel data
' into text: a .h file of digits, or a block of 0b literals.
Imports System.IO.Ports

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Open113sub enables this button after an image loads and disables it when loading fails.
    ''' </summary>
    Friend WithEvents btnFlash As System.Windows.Forms.Button
    Friend WithEvents txtCS1 As System.Windows.Forms.TextBox
    Friend WithEvents txtCS1x1 As System.Windows.Forms.TextBox
    Friend WithEvents txtCS2 As System.Windows.Forms.TextBox
    Friend WithEvents txtCS2x1 As System.Windows.Forms.TextBox
    Friend WithEvents txtCSM As System.Windows.Forms.TextBox
    ''' <summary>
    ''' ExpandMotInformation fills this and txtCS1 with chip-select values as decimal text.
    ''' </summary>
    Friend WithEvents txtCS0 As System.Windows.Forms.TextBox
    Friend WithEvents txtCS0x1 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' ExpandMotInformation fills this with the model string, and that text decides which image
    ''' addresses the version, DSP and comment strings are read from.
    ''' </summary>
    Friend WithEvents txtMOTmodel As System.Windows.Forms.TextBox
    Friend WithEvents txtMOTver As System.Windows.Forms.TextBox
    Friend WithEvents txtManualRes As System.Windows.Forms.TextBox
    Friend WithEvents txtMOTcomment As System.Windows.Forms.TextBox
    Friend WithEvents txtMotDspVer As System.Windows.Forms.TextBox



#Region "RF014関連"
    ''' <summary>
    ''' The image holder that Open113 loads into; ExpandMotInformation reads bytes from it by
    ''' address through its default indexer.
    ''' </summary>
    Dim cpu As New RX113_CPU

    Dim cmbMOT113listUpdating As Integer               'cmbMOT113contentをプログラムからいじってる最中かどうか？その加減でソフトウエアイベントのcmbMOT113_SelectedIndexChanged内の処理を全部やるかどうか変わってくる
    ''' <summary>
    ''' Does the same job as cmbMOT113listUpdating, but for cmbDSP; UpdateDSPlist sets it to 1 and
    ''' clears it once the list has been rebuilt.
    ''' </summary>
    Dim cmbDSPlistUpdating As Integer
    Private Const SOUND_STATE_BIT As Integer = 24

    ''' <summary>
    ''' Returns True on every failure after showing a message, and False on success. It reads the
    ''' whole bitmap into myBytes, checks the header, copies the pixel rows top-first into
    ''' ary_color_source and then writes one text line per row to a .h file next to the input.
    ''' </summary>
    Private Function ConvertBMPtoBin(strFileName As String) As Boolean
        Dim line, bits, pixels As Integer
        Dim sjisEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim i As Long, j As Long, b As Long
        Dim strFileMono As String
        Dim binMono() As Byte
        Dim fs As System.IO.FileStream = New System.IO.FileStream(strFileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim fs_length = fs.Length
        Dim ary_size = CType(fs_length, Int32)
        Dim myBytes() As Byte = New Byte(ary_size - 1) {}

        ' ファイル全体をメモリ上のバッファに読み込む
        Dim ReadSize As Int32
        Dim restSize As Integer = ary_size
        Dim readOffset As Integer = 0
        ' Reads in chunks of up to 1024 bytes, moving readOffset forward, until restSize reaches
        ' zero.
        Do While restSize > 0
            ReadSize = fs.Read(myBytes, readOffset, Math.Min(1024, restSize))
            readOffset += ReadSize
            restSize -= ReadSize
        Loop
        ' The whole file is in memory now, so the stream is closed before any early return.
        fs.Close()

        Dim bmp_file_size, bmp_size, bmp_start, p, q, r, s As Integer
        Dim V_Size, H_Size, H_Size_align As Integer
        Dim color As Byte
        Dim ary_color_source(,) As Byte


        ' The first two bytes of a bitmap file are the ASCII signature 'B' (66) and 'M' (77).
        If myBytes(0) <> 66 OrElse myBytes(1) <> 77 Then
            MsgBox("Bitmap fileじゃない")
            Return True
        End If

        p = 0
        ' Builds the little-endian 32-bit file size from bytes 5 down to 2. For example, bytes
        ' 2..5 = 36 0C 00 00 gives 0, 0, 12 and then 12*256+54 = 3126, which must equal the real
        ' file length.
        bmp_file_size = myBytes(5) : bmp_file_size = bmp_file_size * &H100 + myBytes(4) : bmp_file_size = bmp_file_size * &H100 + myBytes(3) : bmp_file_size = bmp_file_size * &H100 + myBytes(2)
        If ary_size <> bmp_file_size Then
            MsgBox("ファイルサイズの情報がおかしい")
            Return True
        End If

        If myBytes(28) = 1 AndAlso myBytes(29) = 0 Then
            bits = 1
        End If
        If myBytes(28) = 4 AndAlso myBytes(29) = 0 Then
            bits = 4
        End If
        ' Only a bit depth of 8 or 24 gets past this final If/ElseIf; any other value reaches the
        ' error message.
        If myBytes(28) = 24 AndAlso myBytes(29) = 0 Then
            bits = 24
        ElseIf myBytes(28) = 8 AndAlso myBytes(29) = 0 Then
            bits = 8
        Else
            MsgBox("1,4,8,24以外の色ビット数")
            Return True
        End If

        ' Height comes from header bytes 22-25 and width from bytes 18-21, both read little-endian
        ' in the same way as the file size.
        V_Size = myBytes(25) : V_Size = V_Size * &H100 + myBytes(24) : V_Size = V_Size * &H100 + myBytes(23) : V_Size = V_Size * &H100 + myBytes(22)
        H_Size = myBytes(21) : H_Size = H_Size * &H100 + myBytes(20) : H_Size = H_Size * &H100 + myBytes(19) : H_Size = H_Size * &H100 + myBytes(18)

        ' Rounds the row length in bytes up to a multiple of 64. 8-bit uses one byte per pixel, so
        ' width 100 gives Int(163/64)*64 = 128. The other depth uses four bytes per pixel, so
        ' width 100 gives Int(463/64)*64 = 448.
        If bits = 8 Then
            H_Size_align = H_Size + 63 : H_Size_align = Int(H_Size_align / 64) : H_Size_align = H_Size_align * 64
        Else
            H_Size_align = H_Size * 4 + 63 : H_Size_align = Int(H_Size_align / 64) : H_Size_align = H_Size_align * 64
        End If
        txtLCDbmpConvert.Text = "縦 " & V_Size & "、横 " & H_Size & " (" & H_Size_align & ")"
        ' Rows are indexed by r with row 0 at the top. Columns are byte positions within the
        ' aligned row, not pixels.
        ReDim ary_color_source(V_Size - 1, H_Size_align - 1)
        ReDim binMono(V_Size * H_Size_align - 1)


        Dim buf(1023) As Byte

        ' Pixel data starts at the offset stored in header bytes 10-13. q walks forward from there
        ' through the file.
        bmp_start = myBytes(13) : bmp_start = bmp_start * &H100 + myBytes(12) : bmp_start = bmp_start * &H100 + myBytes(11) : bmp_start = bmp_start * &H100 + myBytes(10)
        q = bmp_start

        If bits = 8 Then
            ' Bitmap rows are stored bottom row first, so r counts down and row 0 of the array
            ' ends up as the image's top row.
            For r = V_Size - 1 To 0 Step -1
                If r = 0 Then
                    s = 0
                End If
                For p = 0 To H_Size - 1
                    ary_color_source(r, p) = (myBytes(q))
                    q = q + 1
                Next
                ' Skips the padding that brings each stored row to a multiple of 4 bytes from the
                ' data start. For example, a width of 10 reads 10 bytes and then skips 2.
                Do Until ((q - bmp_start) Mod 4 = 0)
                    q = q + 1
                Loop
                ' Zeroes the columns between the real width and the aligned width, so the unused
                ' part of the row is 0.
                For p = H_Size To H_Size_align - 1
                    ary_color_source(r, p) = 0
                Next
            Next
        Else
            ' Copies the three stored colour bytes of each pixel, in file order, into byte columns
            ' p*4..p*4+2, and writes 0 to the fourth byte. binMono receives the same values in one
            ' flat array with rows H_Size_align bytes apart.
            For r = V_Size - 1 To 0 Step -1
                For p = 0 To H_Size - 1
                    ary_color_source(r, p * 4 + 0) = (myBytes(q))
                    binMono(r * H_Size_align + p * 4 + 0) = (myBytes(q))
                    q = q + 1
                    ary_color_source(r, p * 4 + 1) = (myBytes(q))
                    binMono(r * H_Size_align + p * 4 + 1) = (myBytes(q))
                    q = q + 1
                    ary_color_source(r, p * 4 + 2) = (myBytes(q))
                    binMono(r * H_Size_align + p * 4 + 2) = (myBytes(q))
                    q = q + 1
                    ary_color_source(r, p * 4 + 3) = 0
                    binMono(r * H_Size_align + p * 4 + 3) = 0
                Next
                ' Each 24-bit row is padded to a 4-byte boundary as well.
                Do Until ((q - bmp_start) Mod 4 = 0)
                    q = q + 1
                Loop
                ' Zeroes the aligned tail of the row, from byte H_Size*4 up to H_Size_align-1.
                For p = H_Size * 4 To H_Size_align - 1
                    ary_color_source(r, p * 1) = 0
                    binMono(r * H_Size_align + p * 1) = 0
                Next
            Next
        End If

        Try

            ' The pattern matches only a lowercase ".bmp" at the end of the name, so "logo.bmp"
            ' becomes "logo.h".
            strFileMono = System.Text.RegularExpressions.Regex.Replace(strFileName, "\.bmp$", ".h")
            ' Creates or empties the output file before the rows are appended one by one.
            IO.File.WriteAllText(strFileMono, "", sjisEnc)
            bits = 0
            ' Each character stands for the byte at columns 0..H_Size-1 of one row: &HFF gives
            ' "1", 0 gives "0" and any other value gives "2".
            For r = 0 To V_Size - 1
                Dim strRun, strTmp As String
                strTmp = ""
                strRun = ""
                For p = 0 To H_Size - 1
                    If ary_color_source(r, p) = &HFF Then
                        strTmp = strTmp & "1"
                    ElseIf ary_color_source(r, p) = &H0 Then
                        strTmp = strTmp & "0"
                    Else
                        strTmp = strTmp & "2"

                    End If
                Next
                ' Appends the row and a CRLF in Shift_JIS, reopening the file for each row.
                IO.File.AppendAllText(strFileMono, strTmp + vbCrLf, sjisEnc)
            Next
        Catch
            ' A write error is shown and reported as True, like the other failures.
            MsgBox(Err.Description)
            Return True
        End Try

        fs.Close()
        Return False
    End Function

    ''' <summary>
    ''' Moves strFile to the top of the cmbDSP history, keeps up to 64 earlier entries without
    ''' blanks or copies of strFile, and selects the top entry. There is only one return, with True.
    ''' </summary>
    Private Function UpdateDSPlist(ByVal strFile As String) As Boolean
        Dim i As Integer
        Dim k As Integer
        ' The history holds at most 65 entries: the new file and the first 64 kept. When the list
        ' is empty the loop is skipped and k stays 0.
        Dim contents(64) As String

        cmbDSPlistUpdating = 1

        If cmbDSP.Items.Count <> 0 Then
            For i = 0 To Math.Min(cmbDSP.Items.Count, 64) - 1
                contents(i) = cmbDSP.Items.Item(i)
            Next
        End If

        ' When the For loop ends, i is one past the last copied index, so k is the number of
        ' entries copied. The next loop runs 0..k inclusive, and contents(k) is Nothing, which VB
        ' compares as equal to "" so it is skipped. For example, 3 old items give k = 3.
        k = i
        cmbDSP.Items.Clear()
        cmbDSP.Items.Add(strFile)
        For i = 0 To k
            If contents(i) <> "" Then
                If contents(i) <> strFile Then
                    cmbDSP.Items.Add(contents(i))
                End If
            End If
        Next
        ' Setting the selection raises SelectedIndexChanged while cmbDSPlistUpdating is still 1.
        cmbDSP.SelectedIndex = 0

        cmbDSPlistUpdating = 0

        Return True
    End Function

    ''' <summary>
    ''' Loads strFile into the form's shared cpu object.
    ''' </summary>
    Private Function Open113(strFile As String) As Boolean
        Return Open113sub(strFile, cpu)
    End Function

    ''' <summary>
    ''' On a successful OpenBinFile, enables flashing, rebuilds the cmbMOT113 history the same way
    ''' UpdateDSPlist does, and shows the image strings, returning True. On failure, it may offer to
    ''' remove the entry from the history, then clears the path and info boxes and returns False.
    ''' </summary>
    Private Function Open113sub(ByVal strFile As String, targetCPU As RX113_CPU) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim contents(64) As String
        Dim yn As DialogResult
        If targetCPU.OpenBinFile(strFile) Then
            btnFlash.Enabled = True
            txtMOT113.Text = strFile

            cmbMOT113listUpdating = 1

            If cmbMOT113.Items.Count <> 0 Then
                For i = 0 To Math.Min(cmbMOT113.Items.Count, 64) - 1
                    contents(i) = cmbMOT113.Items.Item(i)
                Next
            End If

            ' As in UpdateDSPlist, i here is the number of entries copied, so the loop below runs
            ' one index past them onto an empty slot.
            j = i
            cmbMOT113.Items.Clear()
            cmbMOT113.Items.Add(strFile)
            For i = 0 To j
                If contents(i) <> "" Then
                    If contents(i) <> strFile Then
                        cmbMOT113.Items.Add(contents(i))
                    End If
                End If
            Next
            cmbMOT113.SelectedIndex = 0
            cmbMOT113listUpdating = 0

            ' Runs only after the image has loaded, because it reads the strings straight from
            ' targetCPU's memory.
            ExpandMotInformation(targetCPU)

            Return True
        Else
            '存在しないファイル・規格外のファイル選んでた時は消しちゃう
            If System.Environment.MachineName = "workstation.example" Then
            Else
                ' Button2 (No) is the default, so pressing Enter keeps the entry.
                yn = MessageBox.Show("履歴から消去しとく？", Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
                If yn = DialogResult.Yes Then
                    cmbMOT113.Items.Remove(strFile)
                End If
            End If


            btnFlash.Enabled = False

            txtMOT113.Text = ""
            ' -1 clears the visible selection in the combo.
            cmbMOT113.SelectedIndex = -1
            txtMOTmodel.Text = ""
            txtMOTver.Text = ""
            txtMOTcomment.Text = ""

            Return False
        End If

    End Function

    ''' <summary>
    ''' Each string is read from one fixed 16-byte slot. Reading stops at the first 0 byte, and
    ''' bytes outside 32..126 are dropped without ending the string; for example, 41 42 0A 43 00
    ''' gives "ABC". The model string at &amp;HFF0000 decides which addresses the other strings come
    ''' from.
    ''' </summary>
    Private Sub ExpandMotInformation(targetCPU As RX113_CPU)
        Dim BuiltModel As String
        Dim i As Integer

        BuiltModel = ""
        For i = &HFF0000 To &HFF000F
            If targetCPU(i) <> 0 Then
                If targetCPU(i) < 32 Then
                ElseIf targetCPU(i) > 126 Then
                Else
                    BuiltModel = BuiltModel & Chr(targetCPU(i))
                End If
            Else
                Exit For
            End If
        Next
        txtMOTmodel.Text = BuiltModel

        ' The vendor ID box is shown only in the one branch below that fills it.
        txtUSBvendorID.Visible = False

        ' In this branch only the version is read, from &HFFABB0, so txtMotDspVer and
        ' txtMOTcomment keep whatever they showed before.
        If Mid(txtMOTmodel.Text, 1, 6) = "XE3030" Then

            ' バージョン番号文字列の取得
            BuiltModel = ""
            For i = &HFFABB0 To &HFFABBF
                If targetCPU(i) <> 0 Then
                    If targetCPU(i) < 32 Then
                    ElseIf targetCPU(i) > 126 Then
                    Else
                        BuiltModel = BuiltModel & Chr(targetCPU(i))
                    End If
                Else
                    Exit For
                End If
            Next
            txtMOTver.Text = BuiltModel

        ElseIf txtMOTmodel.Text = "DJ-X100" Then
            txtUSBvendorID.Visible = True
            ' Shows the two bytes at &HFE0F46 (high) and &HFE0F45 (low) as four hex digits, each
            ' padded to two; bytes 12 and 0A give "0x120A".
            txtUSBvendorID.Text = "0x" & Hex(targetCPU(&HFE0F46)).PadLeft(2, "0"c) & Hex(targetCPU(&HFE0F45)).PadLeft(2, "0"c)
            ' Four fixed marker bytes at &HFB0000 select the block at &HFB0000. Without them, the
            ' same three strings are read from the block at &HF80000.
            If (targetCPU(&HFB0000) = &H76 AndAlso targetCPU(&HFB0001) = &H65 AndAlso targetCPU(&HFB0002) = &H72 AndAlso targetCPU(&HFB0003) = &H20) Then
                ' バージョン番号文字列の取得
                BuiltModel = ""
                For i = &HFB0000 To &HFB000F
                    If targetCPU(i) <> 0 Then
                        If targetCPU(i) < 32 Then
                        ElseIf targetCPU(i) > 126 Then
                        Else
                            BuiltModel = BuiltModel & Chr(targetCPU(i))
                        End If
                    Else
                        Exit For
                    End If
                Next
                txtMOTver.Text = BuiltModel
                ' DSPバージョン文字列の取得
                BuiltModel = ""
                ' The DSP version sits &H10 after the version slot, and the comment sits &H20
                ' after it.
                For i = &HFB0010 To &HFB001F
                    If targetCPU(i) <> 0 Then
                        If targetCPU(i) < 32 Then
                        ElseIf targetCPU(i) > 126 Then
                        Else
                            BuiltModel = BuiltModel & Chr(targetCPU(i))
                        End If
                    Else
                        Exit For
                    End If
                Next
                txtMotDspVer.Text = BuiltModel
                ' コメント番号文字列の取得
                BuiltModel = ""
                For i = &HFB0020 To &HFB002F
                    If targetCPU(i) <> 0 Then
                        If targetCPU(i) < 32 Then
                        ElseIf targetCPU(i) > 126 Then
                        Else
                            BuiltModel = BuiltModel & Chr(targetCPU(i))
                        End If
                    Else
                        Exit For
                    End If
                Next
                txtMOTcomment.Text = BuiltModel
            Else
                ' バージョン番号文字列の取得
                BuiltModel = ""
                For i = &HF80000 To &HF8000F
                    If targetCPU(i) <> 0 Then
                        If targetCPU(i) < 32 Then
                        ElseIf targetCPU(i) > 126 Then
                        Else
                            BuiltModel = BuiltModel & Chr(targetCPU(i))
                        End If
                    Else
                        Exit For
                    End If
                Next
                txtMOTver.Text = BuiltModel
                ' DSPバージョン文字列の取得
                BuiltModel = ""
                For i = &HF80010 To &HF8001F
                    If targetCPU(i) <> 0 Then
                        If targetCPU(i) < 32 Then
                        ElseIf targetCPU(i) > 126 Then
                        Else
                            BuiltModel = BuiltModel & Chr(targetCPU(i))
                        End If
                    Else
                        Exit For
                    End If
                Next
                txtMotDspVer.Text = BuiltModel
                ' コメント番号文字列の取得
                BuiltModel = ""
                For i = &HF80020 To &HF8002F
                    If targetCPU(i) <> 0 Then
                        If targetCPU(i) < 32 Then
                        ElseIf targetCPU(i) > 126 Then
                        Else
                            BuiltModel = BuiltModel & Chr(targetCPU(i))
                        End If
                    Else
                        Exit For
                    End If
                Next
                txtMOTcomment.Text = BuiltModel
            End If
        Else
            ' バージョン番号文字列の取得
            BuiltModel = ""
            ' For all other models the version and comment come from &HFE0000 and &HFE0020, and
            ' the DSP version comes from &HFD0030.
            For i = &HFE0000 To &HFE000F
                If targetCPU(i) <> 0 Then
                    If targetCPU(i) < 32 Then
                    ElseIf targetCPU(i) > 126 Then
                    Else
                        BuiltModel = BuiltModel & Chr(targetCPU(i))
                    End If
                Else
                    Exit For
                End If
            Next
            txtMOTver.Text = BuiltModel

            ' DSPバージョン文字列の取得
            BuiltModel = ""
            For i = &HFD0030 To &HFD003F
                If targetCPU(i) <> 0 Then
                    If targetCPU(i) < 32 Then
                    ElseIf targetCPU(i) > 126 Then
                    Else
                        BuiltModel = BuiltModel & Chr(targetCPU(i))
                    End If
                Else
                    Exit For
                End If
            Next
            txtMotDspVer.Text = BuiltModel

            ' コメント番号文字列の取得
            BuiltModel = ""
            For i = &HFE0020 To &HFE002F
                If targetCPU(i) <> 0 Then
                    If targetCPU(i) < 32 Then
                    ElseIf targetCPU(i) > 126 Then
                    Else
                        BuiltModel = BuiltModel & Chr(targetCPU(i))
                    End If
                Else
                    Exit For
                End If
            Next
            txtMOTcomment.Text = BuiltModel
        End If

        If txtMOTmodel.Text = "DJ-X100" Then
            ' Assigning an Integer to Text gives decimal text: &HE00000 shows as 14680064 and
            ' &HFFFFFF as 16777215.
            txtCS0.Text = &HE00000   'CS0 setup
            txtCS1.Text = &HFFFFFF   'CS1 setup
        Else
            ' &HFC0000 shows as 16515072.
            txtCS0.Text = &HFC0000   'CS0 setup
            txtCS1.Text = &HFFFFFF   'CS1 setup
        End If
    End Sub

    ''' <summary>
    ''' An empty reply from SioSendData counts as failure. The port is closed afterwards whatever
    ''' the outcome.
    ''' </summary>
    Private Sub btnTestMode_Click(sender As Object, e As EventArgs) Handles btnTestMode.Click
        strRx = _serialIo.SioSendData("AL~TEST", 1000)
        If strRx = "" Then
            MsgBox("ERR")
        End If
        _serialIo.SioClose()
    End Sub
    Private Sub btnEzRestart_Click(sender As Object, e As EventArgs)
        strRx = _serialIo.SioSendData("AL~RESTART", 2000)
        If strRx = "" Then
            MsgBox("ERR")
        End If
        _serialIo.SioClose()
    End Sub

    ''' <summary>
    ''' TabControl1 stays disabled for the whole update. The steps are: stop the LCD, compare the
    ''' version, add the sound data, flash, then read back the version and serial number. Every path
    ''' falls through to the cleanup at the end, which closes the port, resets the progress bar and
    ''' re-enables the tabs.
    ''' </summary>
    Private Sub btnVoiceAndFirmware_Click(sender As Object, e As EventArgs)
        Dim cnt As Integer
        Dim strVer As String
        Dim usDispCnt As Short

        TabControl1.Enabled = False

        If SoundSectionFlg = False Then
            MessageBox.Show("Select correct sound file", "NG", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            'LCD停止
            cnt = 5
            ' Makes up to five attempts, 100 apart, to get "OK". After the loop, cnt = 0 means
            ' every attempt failed; success on the third try leaves cnt = 3.
            Do Until cnt = 0
                If _serialIo.SioSendData("AL~LCDX", 50) = "OK" Then Exit Do
                cnt -= 1
                Wait(100)
            Loop
            _serialIo.SioClose()

            If cnt = 0 Then
                MessageBox.Show("LCD output can't be stopped.", "NG", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                strVer = _serialIo.SioSendData("AL~VER", 200)
                _serialIo.SioClose()

                If strVer = "" Then
                    MessageBox.Show("Version number can't be read.", "NG", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ElseIf strVer = txtMOTx1ver.Text Then
                    MessageBox.Show("Same firmware is already written.", "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    ' 10 means a checksum failure and 9 means the sound could not be added. Any
                    ' other value except 0 and 11 is a general failure, so only 0 and 11 go on to
                    ' flashing.
                    usDispCnt = SoundAddWrite()
                    If usDispCnt = 10 Then    'ChksumNG
                        MessageBox.Show("Add NG. Need to write again.", "NG", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ElseIf usDispCnt = 9 Then
                        MessageBox.Show("Can't add sound", "NG", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    ElseIf usDispCnt <> 11 AndAlso usDispCnt <> 0 Then
                        MessageBox.Show("Add NG", "NG", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Else
                        '11は音声入れない時、それでも進む
                        ProgWriteBarState(0, 0)

                        ' Calls the flash button's handler directly, passing the same sender and
                        ' event arguments.
                        btnFlashX1_Click(sender, e)

                        ' Waits 1000 before each of up to three version reads, giving the device
                        ' time to answer after flashing.
                        cnt = 3
                        Do Until cnt = 0
                            Wait(1000)
                            strVer = _serialIo.SioSendData("AL~VER", 200)
                            If strVer <> "" Then Exit Do
                            cnt -= 1
                        Loop

                        If cnt = 0 Then
                            MessageBox.Show("Version number can't be read.", "NG", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Else
                            Dim strSer As String = _serialIo.SioSendData("AL~SER", 200)

                            If strSer = "" Then
                                MessageBox.Show("Serial number can't be read.", "NG", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Else
                                ' A reply of "NG" is shown as an empty serial number rather than
                                ' as an error.
                                If strSer = "NG" Then
                                    strSer = ""
                                End If
                                Dim strMessage As String = "Version number : " & strVer & vbCrLf & "Serial number : " & strSer
                                MessageBox.Show(strMessage, "Update finished successfully", MessageBoxButtons.OK, MessageBoxIcon.Information)
                            End If
                        End If
                    End If
                End If
            End If
        End If

        _serialIo.SioClose()
        ProgWriteBarState(0, 0)
        TabControl1.Enabled = True

    End Sub

    ''' <summary>
    ''' Shows the version reply, then calls SetControl(True) after closing the port.
    ''' </summary>
    Private Sub btnVer2_Click(sender As Object, e As EventArgs)
        strRx = _serialIo.SioSendData("AL~VER", 200)
        If strRx = "" Then
            MsgBox("ERR")
        Else
            MessageBox.Show(strRx, "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

        _serialIo.SioClose()
        SetControl(True)
    End Sub

    ''' <summary>
    ''' Return codes: 0 means the reading is in range, either at first or after an adjustment; 1
    ''' means the first read failed. 2, 3 and 4 mean the read failed after the first, second or
    ''' third adjustment; 5 means the reading is still out of range after the third; 8 means the
    ''' transceiver did not answer "OK". monitor is ByRef, so the caller receives the last reading.
    ''' </summary>
    Private Function GetMonitorWithAdjustRange3times(ByRef monitor As RF014TxMonitor, ByVal txtbox As TextBox) As Integer
        '送信モニタが取れるまし、レンジ取って戻り値は0

        Dim stRF As Integer

        stRF = RF014GetTxMonitor(monitor)
        If stRF <> 0 Then
            Return 1
        End If

        '1回目のレンジ調整で読み込みエラー出したら、もう打ち切る
        If monitor.TxRangeOver <> 0 OrElse monitor.TxRangeUnder <> 0 Then
            'レンジ調整したい時
            If _serialIo.SioSendData("AL~TX20", 500) <> "OK" Then
                WriteText(txtbox, 2, "Transceiver Error", "Transceiver Error")
                Return 8
            End If
            Wait(500)
            WriteText(txtbox, 3, "Adjust range1", "レンジ調整1")
            ' A nonzero status is only logged; the monitor is read again anyway, and that read
            ' decides the result.
            _lastStatus = RF014Sdk.ExecuteAdjustRange(deviceHandle) 'レンジ調整
            If _lastStatus <> 0 Then
                WriteText(txtbox, 3, "Adjust range1 err", "レンジ調整1Err")
            End If
            stRF = RF014GetTxMonitor(monitor)
            If stRF <> 0 Then
                WriteText(txtbox, 2, "RF014 Error", "")
                Return 2
            End If
            '2回目のレンジ調整で読み込みエラー出したらもう打ち切る
            If monitor.TxRangeOver <> 0 OrElse monitor.TxRangeUnder <> 0 Then
                ' The second and third adjustments both send AL~TX25, and wait 1000 and 1500
                ' instead of 500 before adjusting.
                If _serialIo.SioSendData("AL~TX25", 500) <> "OK" Then
                    WriteText(txtbox, 2, "Transceiver Error", "Transceiver Error")
                    Return 8
                End If
                Wait(1000)
                WriteText(txtbox, 3, "Adjust range2", "レンジ調整2")
                _lastStatus = RF014Sdk.ExecuteAdjustRange(deviceHandle) 'レンジ調整
                If _lastStatus <> 0 Then
                    WriteText(txtbox, 3, "Adjust range2 err", "レンジ調整2Err")
                End If
                stRF = RF014GetTxMonitor(monitor)
                If stRF <> 0 Then
                    WriteText(txtbox, 2, "RF014 Error", "")
                    Return 3
                End If
                If monitor.TxRangeOver <> 0 OrElse monitor.TxRangeUnder <> 0 Then
                    If _serialIo.SioSendData("AL~TX25", 500) <> "OK" Then
                        WriteText(txtbox, 2, "Transceiver Error", "Transceiver Error")
                        Return 8
                    End If
                    Wait(1500)
                    WriteText(txtbox, 3, "Adjust range3", "レンジ調整3")
                    _lastStatus = RF014Sdk.ExecuteAdjustRange(deviceHandle) 'レンジ調整
                    If _lastStatus <> 0 Then
                        WriteText(txtbox, 3, "Adjust range3 err", "レンジ調整3Err")
                    End If
                    stRF = RF014GetTxMonitor(monitor)
                    If stRF <> 0 Then
                        WriteText(txtbox, 2, "RF014 Error", "")
                        Return 4
                    End If
                    ' A third adjustment that still leaves the reading over or under range ends
                    ' the method with code 5.
                    If monitor.TxRangeOver <> 0 OrElse monitor.TxRangeUnder <> 0 Then
                        'レンジ調整ではみ出たら終了
                        WriteText(txtbox, 2, "Adjust range error", "レンジ調整エラー")
                        Return 5
                    End If
                End If
            End If

        End If

        Return 0

    End Function

    ''' <summary>
    ''' Reads a Shift_JIS script in which each line is command,pattern,timeout. It sends each
    ''' command, logs "n) command,reply" in txtManualRes, and stops at the first reply that does not
    ''' match, showing the 1-based line number. A read error or a bad pattern is caught and shown,
    ''' and the port is closed in every case.
    ''' </summary>
    Private Sub OpenCsvAndComm(ByVal strFileName As String)
        Dim rData() As String
        Dim matchASparenthesis As String
        Dim timeoutime As Integer
        Dim i As Integer
        Dim x As String

        Dim sjisEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Try
            Dim lines() As String = System.IO.File.ReadAllLines(strFileName, sjisEnc)
            For i = 0 To lines.Length - 1
                rData = Split(lines(i), ",")
                txtManualRes.Text = txtManualRes.Text & i + 1 & ") " & rData(0) & ","
                ' The timeout is used only when there are at least three fields. A missing, zero
                ' or non-numeric value (Val gives 0) becomes 2000.
                If UBound(rData) > 1 Then
                    timeoutime = Val(rData(2))
                    If timeoutime = 0 Then
                        timeoutime = 2000
                    End If
                Else
                    timeoutime = 2000      '決まってない時は適当に2秒待ち
                End If
                If UBound(rData) = 0 Then
                    matchASparenthesis = ""
                Else
                    matchASparenthesis = rData(1)
                End If
                ' For example, the line "AL~VER,OK,500" sends AL~VER with timeout 500 and passes
                ' if the reply contains "OK".
                strRx = _serialIo.SioSendData(rData(0), timeoutime)
                txtManualRes.Text = txtManualRes.Text & strRx
                ' IsMatch is unanchored, so the pattern may match anywhere in the reply, and an
                ' empty pattern matches every reply, including an empty one.
                If System.Text.RegularExpressions.Regex.IsMatch(strRx, matchASparenthesis) Then
                    txtManualRes.Text = txtManualRes.Text & vbCrLf
                Else
                    txtManualRes.Text = txtManualRes.Text & "[NG]" & vbCrLf
                    MessageBox.Show("ERROR" & " at line " & i + 1, PrmStrError)
                    Exit For
                End If
            Next
        Catch
            MessageBox.Show(Err.Description, PrmStrError)
        End Try
        txtManualRes.Text = txtManualRes.Text & vbCrLf
        _serialIo.SioClose()

    End Sub

    ''' <summary>
    ''' Expects 24-bit, 128x64 pixel data starting at byte 54, read with no row padding; 128*3 = 384
    ''' bytes per row is already a multiple of 4. The file needs at least 54 + 8192*3 = 24630 bytes.
    ''' The header is not checked.
    ''' </summary>
    Private Function OpenBMPandConvertToG7(strFileName As String) As String
        Dim fileName As String = strFileName
        Dim strRet As String

        ' FileStream オブジェクトを作成する
        Dim fs As System.IO.FileStream = New System.IO.FileStream( _
            fileName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
        Dim fsLen As Integer = fs.Length

        Dim byteBuffer(fsLen - 1) As Byte

        ' ファイル全体をメモリ上のバッファに読み込む
        Dim readSize As Int32
        Dim restSize As Integer = fsLen
        Dim readOffset As Integer = 0
        Do While restSize > 0
            readSize = fs.Read(byteBuffer, readOffset, Math.Min(1024, restSize))
            readOffset += readSize
            restSize -= readSize
        Loop
        fs.Close()

        ' Holds 64 rows by 132 columns; columns 128-131 are filled with 0.
        Dim ary_color_source(63, 131) As Byte

        Dim yy, xx, xxPointer As Integer


        xxPointer = 54
        ' Rows are stored bottom first, so yy counts down to put the top row at index 0.
        For yy = 63 To 0 Step -1
            For xx = 0 To 127
                ' White (255,255,255) gives 0, pure black or 1,1,1 gives 1, and every other colour
                ' gives 0.
                If byteBuffer(xxPointer) = 255 AndAlso byteBuffer(xxPointer + 1) = 255 AndAlso byteBuffer(xxPointer + 2) = 255 Then
                    ary_color_source(yy, xx) = 0
                ElseIf byteBuffer(xxPointer) = 1 AndAlso byteBuffer(xxPointer + 1) = 1 AndAlso byteBuffer(xxPointer + 2) = 1 Then
                    ary_color_source(yy, xx) = 1
                ElseIf byteBuffer(xxPointer) = 0 AndAlso byteBuffer(xxPointer + 1) = 0 AndAlso byteBuffer(xxPointer + 2) = 0 Then
                    ary_color_source(yy, xx) = 1
                Else
                    ary_color_source(yy, xx) = 0 '作る時は白（10進数で65535、表示輝度は7ビット幅なので、255-）
                End If
                xxPointer = xxPointer + 3
            Next
            For xx = 128 To 131
                ary_color_source(yy, xx) = 0
            Next
        Next

        strRet = ""

        ' Here yy walks the 132 columns and xx the 64 rows, so the output is transposed. Each
        ' column becomes one line of eight 0b literals, each holding 8 rows from top to bottom; a
        ' column whose top 8 pixels are black starts with "0b11111111,".
        For yy = 0 To 131
            For xx = 0 To 63
                If xx Mod 8 = 0 Then
                    strRet = strRet & "0b"
                End If
                strRet = strRet & ary_color_source(xx, yy)
                If xx Mod 8 = 7 Then
                    strRet = strRet & ","
                End If
            Next
            strRet = strRet & vbCrLf
        Next

        Return strRet
    End Function
#End Region

End Class
