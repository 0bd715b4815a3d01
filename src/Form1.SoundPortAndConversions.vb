' Forms code for talking to a device over a serial port and for converting files into formats the
' device or its firmware build uses. Replies are read into InBuff by SendAscData or SendBinData,
' and then OKorNG or RfOKorNG classify the reply by reading a two-letter status plus CR LF at a
' caller-chosen offset in InBuff. Both send routines poll with Application.DoEvents until enough
' bytes are buffered or Timer1 is disabled. Dropped files are routed by the sending control to a
' loader or converter. The font and bitmap converters write their results as C-style hex text, and
' the bitmap converter can also stream the pixels to the device in 32-byte blocks.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' r8c is filled by OpenR8C and then indexed by memory address to read embedded strings; mot2
    ''' is loaded from a file dropped on txtMOTforCompare.
    ''' </summary>
    Dim mot2 As New RX113_CPU
    Dim r8c As New RX113_CPU
    ''' <summary>
    ''' Each buffer holds 1150 bytes (indices 0 to 1149); OpenLCDbmpConvert fills only the first 32
    ''' bytes of TxBuff for each block it sends.
    ''' </summary>
    Private TxBuff(1149) As Byte
    Private RxBuff(1149) As Byte
    Private arGPS(64) As String
    Private intTxCounter As Integer
    Private intRxCounter As Integer
    Private intTxRxRetryCounter As Integer
    Private intTestMode As Integer
    ''' <summary>
    ''' SendBinData writes 24 bytes from OutBuff0 for flash type 0 and 14 bytes from OutBuff2 for
    ''' type 2, so each must be at least that long when used.
    ''' </summary>
    Private OutBuff0 As Byte()
    Private OutBuff2 As Byte()

    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents txtMOT113 As System.Windows.Forms.TextBox
    Friend WithEvents txtFC As System.Windows.Forms.TextBox
    Friend WithEvents btnFlashX1 As System.Windows.Forms.Button
    Friend WithEvents txtMOTx1 As System.Windows.Forms.TextBox
    Friend WithEvents txtWriteMax As System.Windows.Forms.TextBox
    Friend WithEvents ProgWriteBar As System.Windows.Forms.ProgressBar
    Friend WithEvents txtWritePer As System.Windows.Forms.TextBox
    Friend WithEvents txtWriteNow As System.Windows.Forms.TextBox
    Friend WithEvents MSComm1 As System.IO.Ports.SerialPort
    Friend WithEvents txtDSPver As System.Windows.Forms.TextBox
    Friend WithEvents btnFlashX1_2 As System.Windows.Forms.Button
    Friend WithEvents txtMOTx1_2 As System.Windows.Forms.TextBox
    Friend WithEvents txtMOTx1_3 As System.Windows.Forms.TextBox
    Friend WithEvents btnFlashX1_3 As System.Windows.Forms.Button
    Friend WithEvents txtMOTx1ver As System.Windows.Forms.TextBox
    Friend WithEvents txtManualCmd As System.Windows.Forms.TextBox
    Friend WithEvents txtCQohm As System.Windows.Forms.TextBox
    Friend WithEvents txtCRC As System.Windows.Forms.TextBox
    Friend WithEvents txtCTSRTS As System.Windows.Forms.TextBox
    Friend WithEvents txtCTSRTS2 As System.Windows.Forms.TextBox
    Friend WithEvents txtCert As System.Windows.Forms.TextBox
    Friend WithEvents txtLCDbmpConvert As System.Windows.Forms.TextBox
    Friend WithEvents txtMOTx1model As System.Windows.Forms.TextBox
    Friend WithEvents txtFontConvert As System.Windows.Forms.TextBox
    Friend WithEvents chkBMPtoBINonly As System.Windows.Forms.CheckBox


    ''' <summary>
    ''' Maximum is set before Value because a ProgressBar rejects a Value above its current Maximum.
    ''' The percentage is floored, so 3 of 8 shows 37. A zero on either side shows 0 instead of
    ''' dividing.
    ''' </summary>
    Private Sub ProgWriteBarState(ByVal NowValue As Integer, ByVal MaxValue As Integer)
        ProgWriteBar.Maximum = MaxValue
        ProgWriteBar.Value = NowValue
        If NowValue = 0 Or MaxValue = 0 Then
            txtWritePer.Text = "0"
        Else
            txtWritePer.Text = Math.Floor((NowValue / MaxValue) * 100)
        End If

        ' Current and maximum counts are displayed in hexadecimal, for example 255 shows as FF.
        txtWriteNow.Text = Hex(NowValue)
        txtWriteMax.Text = Hex(MaxValue)

    End Sub

    ''' <summary>
    ''' Fixes the frame format at 8 data bits, one stop bit, no parity and no handshaking. Only the
    ''' rate varies; Rate is read but never written back.
    ''' </summary>
    Private Sub SetBaudRate(ByRef Rate As Integer)
        MSComm1.BaudRate = Rate
        'Bit
        MSComm1.DataBits = 8
        'ストップビット
        MSComm1.StopBits = IO.Ports.StopBits.One
        'パリティビット
        MSComm1.Parity = IO.Ports.Parity.None
        'ハンド制御
        MSComm1.Handshake = IO.Ports.Handshake.None
    End Sub

    ''' <summary>
    ''' An open port is closed first because SerialPort refuses a PortName change while it is open.
    ''' Open throws if the selected port is missing or busy; SetRfUnitCmd catches that with its
    ''' error handler.
    ''' </summary>
    Private Sub OpenPort()
        If MSComm1.IsOpen Then
            MSComm1.Close()
        End If
        MSComm1.PortName = cmbComm1.SelectedItem
        'ポートを開く
        MSComm1.Open()

    End Sub

    Private Sub ClosePort()
        If MSComm1.IsOpen Then
            MSComm1.Close()
        End If

    End Sub


    ''' <summary>
    ''' Reads four bytes starting at intTopSuffix, which must be a two-letter ASCII status followed
    ''' by CR LF. Each recognised pair maps to a code from 0 to 7. intTopSuffix + 3 must stay within
    ''' InBuff, which the send routines size to 300 bytes.
    ''' </summary>
    Private Function OKorNG(ByRef intTopSuffix As Int16) As Int16
        If (InBuff(intTopSuffix) = &H4F) And (InBuff(intTopSuffix + 1) = &H4B) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            '0ok
            Return 0
        ElseIf (InBuff(intTopSuffix) = &H4E) And (InBuff(intTopSuffix + 1) = &H47) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            'NG
            Return 1
        ElseIf (InBuff(intTopSuffix) = &H45) And (InBuff(intTopSuffix + 1) = &H44) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            ' ED
            Return 2
        ElseIf (InBuff(intTopSuffix) = &H43) And (InBuff(intTopSuffix + 1) = &H54) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            ' CT
            Return 3
        ElseIf (InBuff(intTopSuffix) = &H42) And (InBuff(intTopSuffix + 1) = &H45) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            ' BE
            Return 4
        ElseIf (InBuff(intTopSuffix) = &H50) And (InBuff(intTopSuffix + 1) = &H47) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            ' PG
            Return 5
        ElseIf (InBuff(intTopSuffix) = &H52) And (InBuff(intTopSuffix + 1) = &H41) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            ' RA
            Return 6
        ElseIf (InBuff(intTopSuffix) = &H45) And (InBuff(intTopSuffix + 1) = &H45) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            ' EE
            Return 7
        Else

            ' Anything that is not one of the listed pairs, including a missing CR LF, gives 8.
            Return 8
        End If

    End Function

    ''' <summary>
    ''' Returns the raw reply string without any parsing, after closing the _serialIo channel.
    ''' </summary>
    Private Function PrmModel() As String
        Dim strModel As String
        strModel = _serialIo.SioSendData("AL~WHO", 200)
        _serialIo.SioClose()

        Return strModel
    End Function

    ''' <summary>
    ''' Sends OutBuffStr as text, which the caller must set first, and waits up to timeout seconds
    ''' for ReadSize bytes. Returns the number of bytes copied into InBuff, or -1 if more than 300
    ''' arrived.
    ''' </summary>
    Private Function SendAscData(ByRef WriteSize As Int16,
                                 ByRef ReadSize As Int16,
                                 ByRef timeout As Int16) As Int16
        Dim ReadChar As Int32

        ReDim InBuff(0 To 299)
        ' Both buffers are cleared so leftover bytes from an earlier exchange do not count toward
        ' ReadSize.
        MSComm1.DiscardInBuffer()        ' 受信バッファクリア
        MSComm1.DiscardOutBuffer()        ' 送信バッファクリア

        MSComm1.Write(OutBuffStr)

        ' timeout is in seconds, so a timeout of 2 gives a 2000 ms interval.
        Timer1.Interval = timeout * 1000
        Timer1.Enabled = True               'タイマー開始

        ' DoEvents keeps the UI and timer events running while waiting. The loop clears Timer1
        ' itself once ReadSize bytes are buffered, which ends the wait early.
        Do

            Application.DoEvents()
            If (MSComm1.BytesToRead >= ReadSize) Then
                Timer1.Enabled = False
            End If
        Loop While (Timer1.Enabled = True)

        ReadChar = MSComm1.BytesToRead                      ' 受信データ数取得
        ' InBuff has room for exactly 300 bytes (0 to 299), so a larger count is refused and
        ' nothing is read.
        If (ReadChar > 300) Then
            SendAscData = -1
            Exit Function
        End If

        ' Reads whatever arrived, which may be fewer than ReadSize after a timeout; the caller
        ' compares the count itself.
        MSComm1.Read(InBuff, 0, ReadChar)   ' 受信()
        SendAscData = ReadChar
    End Function
    ''' <summary>
    ''' FlashType chooses the buffer and the expected reply size. Type 0 sends 24 bytes and waits
    ''' for 28, type 1 sends 264 and waits for 268, and type 2 sends 14 and waits for 40. Any other
    ''' type sends nothing and leaves CheckSize at 0, so the first poll stops the timer.
    ''' </summary>
    Private Function SendBinData(ByRef FlashType As Int16,
                                 ByRef timeout As Int16) As Int16
        Dim ReadChar As Int32
        Dim intDelFront As Integer
        Dim CheckSize As Int16

        intDelFront = 0
        ReDim InBuff(0 To 299)
        MSComm1.DiscardInBuffer()        ' 受信バッファクリア
        MSComm1.DiscardOutBuffer()        ' 送信バッファクリア
        Select Case FlashType
            Case 0
                CheckSize = 28
                intDelFront = 4
                MSComm1.Write(OutBuff0, 0, CheckSize - intDelFront)

            Case 1
                CheckSize = 268
                intDelFront = 4
                MSComm1.Write(OutBuff1, 0, CheckSize - intDelFront)

            Case 2
                CheckSize = 40
                intDelFront = 26
                MSComm1.Write(OutBuff2, 0, CheckSize - intDelFront)

        End Select
        Timer1.Interval = timeout * 1000
        Timer1.Enabled = True               'タイマー開始

        ' The outer loop tests the same condition as the inner one, so all of the waiting happens
        ' in the inner loop.
        Do While Timer1.Enabled
            Do While Timer1.Enabled
                Application.DoEvents()
                If (MSComm1.BytesToRead >= CheckSize) Then
                    Timer1.Enabled = False
                End If
            Loop

        Loop

        ReadChar = MSComm1.BytesToRead                      ' 受信データ数取得
        ' The 300-byte limit matches the size of InBuff, as in SendAscData.
        If (ReadChar > 300) Then
            SendBinData = -1
            Exit Function
        End If

        MSComm1.Read(InBuff, 0, ReadChar)   ' 受信()
        SendBinData = ReadChar
    End Function
    ''' <summary>
    ''' Sends CmdVal plus CR at the selected baud rate and expects a reply of CmdVal.Length + 7
    ''' bytes, with the status at offset CmdVal.Length + 3. For a four-character command it sends 5
    ''' bytes, waits for 11, and checks bytes 7 to 10. Returns the RfOKorNG code, or 1 on a short
    ''' reply or any runtime error. The port is opened and closed only when OpePort is True.
    ''' </summary>
    Private Function SetRfUnitCmd(ByVal CmdVal As String, OpePort As Boolean) As Int16
        Dim WriteSize As Int16
        Dim ReadSize As Int16
        Dim ReadLen As Int32
        Dim Ret2 As Int16
        Dim intTmpBaud As Integer

        ' The selected baud item is converted to an Integer, applied to the port, and written back
        ' to the combo box.
        intTmpBaud = cmbBaud.SelectedItem
        SetBaudRate(intTmpBaud)
        cmbBaud.SelectedItem = intTmpBaud

        OutBuffStr = ""
        ' WriteSize is reused as the offset of the status bytes in the reply, not as a send
        ' length.
        WriteSize = CmdVal.Length + 3
        ReadSize = CmdVal.Length + 7

        OutBuffStr = CmdVal + vbCr

        'ここで１秒待つといい？場合がある
        On Error GoTo L0
        ' When the port is opened here, any runtime error from opening or sending jumps to L0, so
        ' an unavailable port returns 1 like an NG reply.
        If OpePort Then   'もう開いてる場合があるようで
            OpenPort()
        End If
        ReadLen = SendAscData(WriteSize, ReadSize, 2)
        ' A reply shorter than ReadSize is treated the same as NG.
        If (ReadLen >= ReadSize) Then
            Ret2 = RfOKorNG(WriteSize)
            SetRfUnitCmd = Ret2

        Else
            SetRfUnitCmd = 1
        End If
        GoTo L1
' Both the error path and the normal path reach L1, so the port is closed whenever this call
' opened it.
L0:
        SetRfUnitCmd = 1
L1:
        If OpePort Then
            ClosePort()
        End If
    End Function

    ''' <summary>
    ''' Uses the same four-byte layout as OKorNG but a different code table. An unrecognised reply
    ''' returns 1, the same as NG, so callers cannot tell the two apart.
    ''' </summary>
    Private Function RfOKorNG(ByRef intTopSuffix As Int16) As Int16

        If (InBuff(intTopSuffix) = &H4F) And (InBuff(intTopSuffix + 1) = &H4B) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            '0ok
            RfOKorNG = 0
        ElseIf (InBuff(intTopSuffix) = &H4E) And (InBuff(intTopSuffix + 1) = &H47) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            'NG
            RfOKorNG = 1
        ElseIf (InBuff(intTopSuffix) = &H54) And (InBuff(intTopSuffix + 1) = &H58) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            ' TX
            RfOKorNG = 2
        ElseIf (InBuff(intTopSuffix) = &H52) And (InBuff(intTopSuffix + 1) = &H58) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            ' RX
            RfOKorNG = 3
        ElseIf (InBuff(intTopSuffix) = &H4E) And (InBuff(intTopSuffix + 1) = &H4F) And (InBuff(intTopSuffix + 2) = &HD) And (InBuff(intTopSuffix + 3) = &HA) Then
            ' NO
            RfOKorNG = 4
        Else
            RfOKorNG = 1
        End If

    End Function

    ''' <summary>
    ''' Sound data is reset before a new file is opened.
    ''' </summary>
    Private Sub btnSoundFile_Click(sender As Object, e As EventArgs)
        ResetSoundData()    'リセット

        SoundOpen()
    End Sub

    Private Sub btnDSPverClr_Click(sender As Object, e As EventArgs)
        txtDSPver.Text = ""

    End Sub

    ''' <summary>
    ''' Controls are disabled during the exchange. A leading "vr" or two spaces is removed from the
    ''' reply; any other reply is shown whole. An empty reply shows ERR. The channel is closed and
    ''' the controls are re-enabled on both paths.
    ''' </summary>
    Private Sub btnDSPver_Click(sender As Object, e As EventArgs)
        SetControl(False)
        txtDSPver.Text = ""
        strRx = _serialIo.SioSendData("AL~DSPTHRUvr", 200)
        If strRx = "" Then

        Else
            If Mid(strRx, 1, 2) = "vr" Then
                txtDSPver.Text = Mid(strRx, 3)
            ElseIf Mid(strRx, 1, 2) = "  " Then
                txtDSPver.Text = Mid(strRx, 3)
            Else
                txtDSPver.Text = Mid(strRx, 1)
            End If
            ' The jump skips the error box after a non-empty reply.
            GoTo L0
        End If
        MsgBox("ERR")
L0:
        _serialIo.SioClose()

        SetControl(True)
    End Sub

    Private Sub btnALLCD_Click(sender As Object, e As EventArgs)

        SendCommand("AL~LCD")
    End Sub
    ''' <summary>
    ''' Only file drops get the Copy effect, so DragDrop is raised only when a file list is present.
    ''' </summary>
    Private Sub File_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtMOTforCompare.DragEnter, cmbMOT113.DragEnter, cmbDSP.DragEnter
        'ドラッグされたデータ形式を調べ、ファイルのときはコピーとする
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Only the first dropped path is used, and only if that file exists. The sender decides the
    ''' action, and any control not tested below falls through to OpenR8C.
    ''' </summary>
    Private Sub File_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles txtMOTforCompare.DragDrop, cmbMOT113.DragDrop, cmbDSP.DragDrop
        Dim files() As String = e.Data.GetData(DataFormats.FileDrop, False)
        Dim strTemp As String
        Dim intFrameNo As Integer

        '読み込むファイルが存在する時
        If File.Exists(files(0).ToString) Then
            If (sender Is txtMOT113) OrElse (sender Is cmbMOT113) Then
                Open113(files(0).ToString)
            ElseIf sender Is txtMOTforCompare Then

                '読み込みファイルの表示
                If mot2.OpenBinFile(files(0).ToString) Then
                    txtMOTforCompare.Text = files(0).ToString
                End If
            ElseIf sender Is txtManualCmd Then
                txtManualCmd.Text = files(0).ToString
                OpenCsvAndComm(txtManualCmd.Text)
            ElseIf sender Is txtLCDbmpConvert Then
                If chkBMPtoBINonly.Checked Then
                    ConvertBMPtoBin(files(0).ToString)
                Else
                    OpenLCDbmpConvert(files(0).ToString)
                End If
            ElseIf sender Is txtFontConvert Then
                FontConvertProc(files(0).ToString)
            ElseIf sender Is txtCQohm Then

                strTemp = ""
                ' This branch ignores the dropped file and converts 18 numbered frame files. Frame
                ' n is paired with index 18 - n formatted as two digits, so frame 1 uses 17 and
                ' frame 18 uses 00. The results are joined in order into txtFC.
                For intFrameNo = 1 To 18
                    strTemp = strTemp + OpenBMPandConvertToG7("D:\2020G7G_03\g7ganime_00" & Format$(18 - intFrameNo, "00") & "_フレーム " & CStr(intFrameNo) & ".bmp")
                Next
                txtFC.Text = strTemp
            ElseIf sender Is cmbDSP Then
                UpdateDSPlist(files(0).ToString)

            Else
                OpenR8C(files(0).ToString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the file into r8c. On success it enables the three flash buttons, shows the path and
    ''' file name, and pulls two 16-byte ASCII fields from fixed addresses. On failure it disables
    ''' the buttons and clears the path and version boxes. Returns whether the load succeeded.
    ''' </summary>
    Private Function OpenR8C(strFile As String) As Boolean
        Dim Ret As Boolean
        Dim strBuff As String
        Dim intDataLine As Integer

        '読み込みファイルの表示
        Ret = r8c.OpenBinFile(strFile)
        If Ret Then
            btnFlashX1.Enabled = True
            btnFlashX1_2.Enabled = True
            btnFlashX1_3.Enabled = True
            txtMOTx1.Text = strFile
            txtMOTx1_2.Text = Path.GetFileName(strFile)
            txtMOTx1_3.Text = Path.GetFileName(strFile)

            strBuff = ""
            ' A field ends at the first zero byte, and bytes outside printable ASCII (0x20 to
            ' 0x7E) are skipped. For example, bytes 41 42 01 43 00 44 give "ABC", since 01 is
            ' dropped and 44 lies after the terminator.
            For intDataLine = &HFFC0 To &HFFCF
                If r8c(intDataLine) = 0 Then
                    'nop
                    Exit For
                ElseIf r8c(intDataLine) < &H20 Then
                    'nop
                ElseIf r8c(intDataLine) > &H7E Then
                    'nop
                Else
                    strBuff = strBuff + (Chr(r8c(intDataLine)))
                End If
            Next
            txtMOTx1model.Text = strBuff

            strBuff = ""
            ' The second field comes from &HDEE0 to &HDEEF and uses the same filtering rules.
            For intDataLine = &HDEE0 To &HDEEF
                If r8c(intDataLine) = 0 Then
                    'nop
                    Exit For
                ElseIf r8c(intDataLine) < &H20 Then
                    'nop
                ElseIf r8c(intDataLine) > &H7E Then
                    'nop
                Else
                    strBuff = strBuff + (Chr(r8c(intDataLine)))
                End If
            Next
            txtMOTx1ver.Text = strBuff

            OpenR8C = True
        Else
            btnFlashX1.Enabled = False
            btnFlashX1_2.Enabled = False
            btnFlashX1_3.Enabled = False
            txtMOTx1.Text = ""
            txtMOTx1_2.Text = ""
            txtMOTx1_3.Text = ""
            txtMOTx1ver.Text = ""
            OpenR8C = False
        End If
    End Function
    '入力ファイル名を渡してほしい
    Private Function FontConvertProc(ByVal strFileName As String) As Integer
        Dim charEnc As Encoding = Encoding.GetEncoding("shift_jis")
        Dim intLine As Integer
        Dim intBitCount As Integer
        Dim strTemp0 As String
        Dim strTemp1 As String
        Dim intTemp2 As Long
        Dim intTempX As Integer
        Dim strOutFileName As String

        ' The output name replaces a final ".txt" (any case) with "_new.txt", or adds "_new.txt" to
        ' any other name. The file is emptied before conversion starts.
        strOutFileName = Regex.Replace(strFileName, "\.txt$", "", RegexOptions.IgnoreCase) & "_new.txt"
        System.IO.File.WriteAllText(strOutFileName, "", charEnc)

        ' Any exception ends the conversion silently. Lines already appended stay in the file, and
        ' the function returns 1.
        Try
            ' Every input line is expected to hold 16 hex bytes; the "0x" prefixes and commas are
            ' removed before parsing.
            Dim allLines As String() = System.IO.File.ReadAllLines(strFileName, charEnc)
            Dim arLines(0 To allLines.Length - 1) As String

            For intLine = 0 To allLines.Length - 1
                allLines(intLine) = Regex.Replace(allLines(intLine), "0x", "")
                allLines(intLine) = Regex.Replace(allLines(intLine), ",", "")

                strTemp0 = ""
                ' Takes two hex digits at positions 1, 3, ... 31 and turns each into 8 binary
                ' digits, so one line becomes 128 bits. For example, "0A" gives 10, which becomes
                ' "1010" and is padded to "00001010".
                For intBitCount = 1 To 31 Step 2
                    intTemp2 = Val("&H" + Mid$(allLines(intLine), intBitCount, 2))
                    strTemp1 = Convert.ToString(intTemp2, 2)
                    strTemp1 = strTemp1.PadLeft(8, "0"c)

                    strTemp0 = strTemp0 & strTemp1
                Next intBitCount
                allLines(intLine) = strTemp0
            Next

            ' Two consecutive lines form a 256-bit glyph, read as 16 rows of 16 bits with row r at
            ' offset 16 * r.
            For intLine = 0 To allLines.Length / 2 - 1
                strTemp1 = allLines(intLine * 2) + allLines(intLine * 2 + 1)
                arLines(intLine) = ""

                ' Transposes the glyph. For each column x from 15 down to 0, it collects bit x of
                ' rows 0 to 15. The first 16 output bits are therefore the last bit of every row,
                ' which turns the bitmap a quarter turn.
                For intTempX = 15 To 0 Step -1
                    For intBitCount = 0 To 15 * 16 Step 16
                        arLines(intLine) = arLines(intLine) + Mid$(strTemp1, intTempX + intBitCount + 1, 1)
                    Next
                Next

                strTemp0 = ""
                For intBitCount = 1 To 256 Step 8
                    ' Each 8-bit slice fits in Int16 (at most 255). Convert.ToString with base 16
                    ' gives lower-case hex, so 10 becomes "0a" after padding.
                    intTemp2 = Convert.ToInt16(Mid$(arLines(intLine), intBitCount, 8), 2)
                    strTemp1 = Convert.ToString(intTemp2, 16)
                    strTemp1 = strTemp1.PadLeft(2, "0"c)

                    strTemp0 = strTemp0 + "0x" + strTemp1 + ","

                Next intBitCount
                arLines(intLine) = strTemp0
                ' Each glyph is written as one line of 32 "0x..," entries, appended as soon as it
                ' is finished.
                System.IO.File.AppendAllText(strOutFileName, arLines(intLine) + vbCrLf, charEnc)

            Next
        Catch ex As Exception
            Return 1
        End Try

        Return 0


    End Function
    ''' <summary>
    ''' Reads a BMP file, checks its header, and lays the pixels out in 64-byte-aligned rows. It
    ''' uploads the pixels to the device and writes them as a C header file. Returns True when the
    ''' file is rejected with a message and False once processing finishes.
    ''' </summary>
    Private Function OpenLCDbmpConvert(ByVal strFileName As String) As Boolean
        Dim objFileStream As FileStream
        Dim arReadData() As Byte
        Dim FileSize As Integer
        Dim ReadPoint As Integer
        Dim Length As Integer
        Dim intBMPsize As Integer
        Dim intBMPoffset As Integer
        Dim intBMPheight As Integer
        Dim intBMPwidth As Integer
        Dim intByteCount As Integer
        Dim intWidthCount As Integer
        Dim intHeightCount As Integer
        Dim intLoopCount As Integer
        Dim strFileName2 As String
        Dim strFileNameTmp As String
        Dim strLineBuff As String
        Dim arByteColor(,) As Byte
        Dim arByteColor2() As Byte
        Dim charEnc As Encoding = Encoding.GetEncoding("shift_jis")
        Dim strTextBuff As String
        Dim intBMPbitcount As Integer
        Dim intBMPXbyteCount As Integer

        Dim arStream() As Byte

        ' The whole file is read into arReadData in chunks of up to 1024 bytes.
        objFileStream = New FileStream(strFileName, FileMode.Open, FileAccess.Read)

        FileSize = CInt(objFileStream.Length)
        ReDim arReadData(FileSize - 1)

        Length = FileSize
        ReadPoint = 0
        While (Length > 0)
            Dim chunk As Integer = objFileStream.Read(arReadData, ReadPoint, Math.Min(1024, Length))
            Length -= chunk

            ReadPoint += chunk
        End While
        objFileStream.Close()

        '予測なので弾く
        If (arReadData(0) <> &H42) OrElse (arReadData(1) <> &H4D) Then
            MsgBox("Bitmap fileじゃない")
            Return True
        End If

        intBMPsize = 0
        ' Header fields are little-endian, and 256 is the byte base. For example,
        ' bytes 36 84 03 00 give 0x038436 = 230454, which is 54 + 320*240*3.
        intBMPsize = arReadData(5)
        intBMPsize = intBMPsize * 256 + arReadData(4)
        intBMPsize = intBMPsize * 256 + arReadData(3)
        intBMPsize = intBMPsize * 256 + arReadData(2)

        ' The size stored in bytes 2 to 5 must equal the real file length.
        If FileSize <> intBMPsize Then
            MsgBox("ファイルサイズの情報がおかしい")
            Return True
        End If


        ' Bytes 28 and 29 hold the bits-per-pixel field. Only 24 and 8 are accepted; 1 and 4 get
        ' their own messages.
        If (arReadData(28) = 1) AndAlso (arReadData(29) = 0) Then
            MsgBox("256色(8bit)じゃなくてモノクロだ")
            Return True

        End If

        If (arReadData(28) = 4) AndAlso (arReadData(29) = 0) Then
            MsgBox("256色(8bit)じゃなくて16色(4bit)だ")
            Return True
        End If

        If (arReadData(28) = 24) AndAlso (arReadData(29) = 0) Then
            intBMPbitcount = 24
        ElseIf (arReadData(28) = 8) AndAlso (arReadData(29) = 0) Then
            intBMPbitcount = 8
        Else
            MsgBox("256色(8bit)じゃない")
            Return True
        End If

        ' Height comes from bytes 22 to 25 and width from bytes 18 to 21, both little-endian.
        intBMPheight = arReadData(25)
        intBMPheight = intBMPheight * 256 + arReadData(24)
        intBMPheight = intBMPheight * 256 + arReadData(23)
        intBMPheight = intBMPheight * 256 + arReadData(22)
        intBMPwidth = arReadData(21)
        intBMPwidth = intBMPwidth * 256 + arReadData(20)
        intBMPwidth = intBMPwidth * 256 + arReadData(19)
        intBMPwidth = intBMPwidth * 256 + arReadData(18)

        ' The row stride is rounded up to a multiple of 64 bytes. For 8-bit it is one byte per
        ' pixel, so 240 gives 256. For 24-bit it is four bytes per pixel, so 240 gives 960.
        If intBMPbitcount = 8 Then
            intBMPXbyteCount = intBMPwidth + 63
            intBMPXbyteCount = Math.Floor((intBMPXbyteCount) / 64)
            intBMPXbyteCount = intBMPXbyteCount * 64
        Else
            intBMPXbyteCount = intBMPwidth * 4 + 63
            intBMPXbyteCount = Math.Floor((intBMPXbyteCount) / 64)
            intBMPXbyteCount = intBMPXbyteCount * 64
        End If

        txtLCDbmpConvert.Text = "縦 " & intBMPheight & "、横 " & intBMPwidth & " (" & intBMPXbyteCount & ")"


        ' Only images 320 high and 240 wide continue, so the array sizes and send counts below
        ' assume those dimensions.
        If (intBMPheight <> 320) OrElse (intBMPwidth <> 240) Then
            MsgBox("320*240じゃない")
            Return True
        End If


        ' Both arrays hold height × stride bytes, which is 320 × 256 = 81920 for 8-bit and 320 ×
        ' 960 = 307200 for 24-bit. These match the send loop limits.
        ReDim arByteColor(0 To intBMPheight - 1, 0 To intBMPXbyteCount - 1)
        ReDim arByteColor2(0 To intBMPheight * intBMPXbyteCount - 1)
        ReDim arStream(0 To 1023)

        ' Bytes 10 to 13 give the offset where pixel data starts; the palette lies between byte 54
        ' and that offset.
        intBMPoffset = arReadData(13)
        intBMPoffset = intBMPoffset * 256 + arReadData(12)
        intBMPoffset = intBMPoffset * 256 + arReadData(11)
        intBMPoffset = intBMPoffset * 256 + arReadData(10)

        If intBMPbitcount = 8 Then
            strLineBuff = "const unsigned char arTestLUT[] = {" & vbCrLf

            ' The palette bytes are written as C text, with a line break every 32 bytes and a
            ' space every 4. They are also copied into arStream, which holds 1024 bytes (256
            ' entries of 4 bytes).
            For intByteCount = 54 To intBMPoffset - 1
                If arReadData(intByteCount) < &H10 Then
                    strLineBuff = strLineBuff & "0x0" & Hex(arReadData(intByteCount)) & ","
                Else
                    strLineBuff = strLineBuff & "0x" & Hex(arReadData(intByteCount)) & ","
                End If
                arStream(intByteCount - 54) = arReadData(intByteCount)

                If ((intByteCount - 54) Mod 32) = 31 Then
                    strLineBuff = strLineBuff & vbCrLf
                ElseIf ((intByteCount - 54) Mod 4) = 3 Then
                    strLineBuff = strLineBuff & " "
                End If
            Next

            ' After the loop, intByteCount equals the pixel offset, so this tests the palette
            ' length. A 1024-byte palette adds nothing here because its last byte already ended a
            ' line.
            If ((intByteCount - 54) Mod 16) <> 0 Then
                strLineBuff = strLineBuff & vbCrLf
            End If
            strLineBuff = strLineBuff & "};" & vbCrLf & vbCrLf
        Else
            strLineBuff = ""

        End If

        If intBMPbitcount = 8 Then

            ' BMP rows are stored bottom-up, so the first row read goes to index height - 1 and
            ' the arrays end up top-down. The read position advances with no row-padding skip; 240
            ' bytes per row needs none.
            For intHeightCount = intBMPheight - 1 To 0 Step -1
                For intWidthCount = 0 To intBMPwidth - 1
                    arByteColor(intHeightCount, intWidthCount) = arReadData(intBMPoffset)
                    ' The flat index uses the 8-bit stride of 256.
                    arByteColor2(intHeightCount * 256 + intWidthCount) = arReadData(intBMPoffset)
                    intBMPoffset = intBMPoffset + 1
                Next
                For intWidthCount = intBMPwidth To intBMPXbyteCount - 1
                    arByteColor(intHeightCount, intWidthCount) = 0
                    arByteColor2(intHeightCount * 256 + intWidthCount) = 0
                Next
            Next

        Else
            For intHeightCount = intBMPheight - 1 To 0 Step -1
                For intWidthCount = 0 To intBMPwidth - 1
                    ' Each 24-bit pixel's three file bytes go into a 4-byte slot whose fourth byte
                    ' is zero, using the stride of 960. For example, row 0 column 10 fills flat
                    ' indices 40 to 43. The 720 file bytes per row need no padding skip.
                    arByteColor(intHeightCount, intWidthCount * 4 + 0) = arReadData(intBMPoffset)
                    arByteColor2(intHeightCount * 960 + intWidthCount * 4 + 0) = arReadData(intBMPoffset)
                    intBMPoffset = intBMPoffset + 1
                    arByteColor(intHeightCount, intWidthCount * 4 + 1) = arReadData(intBMPoffset)
                    arByteColor2(intHeightCount * 960 + intWidthCount * 4 + 1) = arReadData(intBMPoffset)
                    intBMPoffset = intBMPoffset + 1
                    arByteColor(intHeightCount, intWidthCount * 4 + 2) = arReadData(intBMPoffset)
                    arByteColor2(intHeightCount * 960 + intWidthCount * 4 + 2) = arReadData(intBMPoffset)
                    intBMPoffset = intBMPoffset + 1
                    arByteColor(intHeightCount, intWidthCount * 4 + 3) = 0
                    arByteColor2(intHeightCount * 960 + intWidthCount * 4 + 3) = 0

                Next
                For intWidthCount = intBMPwidth * 4 To intBMPXbyteCount - 1
                    arByteColor(intHeightCount, intWidthCount) = 0
                    arByteColor2(intHeightCount * 960 + intWidthCount) = 0
                Next
            Next

        End If
        If (intBMPheight = 320) AndAlso (intBMPwidth = 240) Then
            If intBMPbitcount = 8 Then
                ' The upload starts only if the command reply is exactly "OK". Otherwise it is
                ' skipped, but the header file is still written.
                If _serialIo.SioSendData("AL~LCDIMAGE8", 100) = "OK" Then
                    _serialIo.SioClose()
                    For intWidthCount = 0 To 1023
                        ' Bytes are staged at index mod 32, and a block is sent when the 32nd slot
                        ' is filled. The 1024 palette bytes and the 81920 or 307200 pixel bytes
                        ' are all multiples of 32, so no partial block remains. Replies to the
                        ' blocks are not checked.
                        TxBuff((intWidthCount Mod 32)) = arStream(intWidthCount)
                        If (intWidthCount Mod 32) = 31 Then
                            _serialIo.SioSendBinData(TxBuff, RxBuff, 32, 0, 1000)

                        End If
                    Next

                    For intWidthCount = 0 To 81919
                        TxBuff((intWidthCount Mod 32)) = arByteColor2(intWidthCount)
                        If (intWidthCount Mod 32) = 31 Then
                            _serialIo.SioSendBinData(TxBuff, RxBuff, 32, 0, 1000)

                        End If
                    Next
                    _serialIo.SioClose()
                End If
            Else
                If _serialIo.SioSendData("AL~LCDIMAGE24", 100) = "OK" Then
                    _serialIo.SioClose()

                    For intWidthCount = 0 To 307199
                        TxBuff((intWidthCount Mod 32)) = arByteColor2(intWidthCount)
                        If (intWidthCount Mod 32) = 31 Then
                            _serialIo.SioSendBinData(TxBuff, RxBuff, 32, 0, 1000)

                        End If
                    Next
                    _serialIo.SioClose()
                End If
            End If
        End If

        Try

            ' The pattern is case-sensitive, so only a trailing lower-case ".bmp" becomes ".h";
            ' any other name is used unchanged as the output path.
            strFileName2 = Regex.Replace(strFileName, "\.bmp$", ".h")
            ' The output file is emptied first, because everything after this appends.
            Call System.IO.File.WriteAllText(strFileName2, "", charEnc)
            If intBMPbitcount = 8 Then
                Call System.IO.File.AppendAllText(strFileName2, strLineBuff, charEnc)

            End If

            strFileNameTmp = "#pragma" & vbTab & "SECTION" & vbTab & "C CpicFrame" & vbCrLf & "const unsigned char arTestPicture2[] = {" & vbCrLf
            Call System.IO.File.AppendAllText(strFileName2, strFileNameTmp, charEnc)

            intLoopCount = 0

            ' Each row writes every stride byte, including the zero padding, so the array has
            ' 81920 or 307200 entries.
            For intHeightCount = 0 To intBMPheight - 1
                strFileNameTmp = ""
                strTextBuff = ""
                For intWidthCount = 0 To intBMPXbyteCount - 1
                    If arByteColor(intHeightCount, intWidthCount) < &H10 Then
                        strFileNameTmp = strFileNameTmp & "0x0" & Hex(arByteColor(intHeightCount, intWidthCount)) & "," & vbCrLf
                    Else
                        strFileNameTmp = strFileNameTmp & "0x" & Hex(arByteColor(intHeightCount, intWidthCount)) & "," & vbCrLf
                    End If
                Next

                System.IO.File.AppendAllText(strFileName2, strFileNameTmp, charEnc)

            Next

            strFileNameTmp = "};" & vbCrLf & "#pragma" & vbTab & "SECTION" & vbCrLf & vbCrLf
            System.IO.File.AppendAllText(strFileName2, strFileNameTmp, charEnc)

        Catch Ex As Exception
            ' A write failure is reported in a message box, and the function still returns False.
            MsgBox(Err.Description)
        End Try


        objFileStream.Close()
        Return False
    End Function

End Class
