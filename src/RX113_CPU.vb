''' <summary>
''' Holds a 16 MB byte image of target flash, fills it from Motorola S-record lines, and writes it
''' to the device over the serial link owned by Form1. OpenBinFile resets the image with InitROM,
''' passes every line to SetMotData, and for models other than the named one records which of ten
''' blocks are blank. FlashMacro drives a device session in a fixed order: a handshake, an optional
''' comparison of the device's top 64 KB against the image, then erase, page programming and end.
''' Each of those steps returns False to abort the rest. The erase, program and end frames share one
''' 1032-byte layout: FF FE, a two-letter command, a payload, and a final byte holding the low eight
''' bits of the sum of bytes 2 through 1030. The address ranges depend on the model and vendor-ID
''' text on Form1 and on the INCLUDE_OS and SKIP_FONT flags.
''' </summary>
Public Class RX113_CPU
    ''' <summary>
    ''' Lowest address that InitROM resets to FF; bytes below it keep their current values.
    ''' </summary>
    Private Const ADR_TOP As Long = &H80000
    Public Property MOT_LOADED As Boolean = False
    Private strTargetBlock As String
    ''' <summary>
    ''' Image indexed by the 24-bit flash address; FF marks an unwritten byte, which the blank
    ''' checks, page counting and program frames all rely on.
    ''' </summary>
    Private intRom(&H1000000 - 1) As Byte
    ''' <summary>
    ''' One flag per block 0 to 9, set by InitROM and CheckBlank; True means every byte of the block
    ''' is FF.
    ''' </summary>
    Private blBlankBlock(9) As Boolean
    Private blTargetBlock(9) As Boolean
    Private blIncludeOS As Boolean
    Private blSkipFont As Boolean

    Private intRomSize As Integer
    ''' <summary>
    ''' Start and end hex addresses of the ten blocks read by CheckBlank, from block 0 at
    ''' F8000–FFFFF down to block 9 at 80000–8FFFF; this table and the end table must stay
    ''' index-aligned.
    ''' </summary>
    Private arTopAdrF055 As Array =
        {"000F8000", "000F0000", "000E8000", "000E0000", "000D0000", "000C0000", "000B0000", "000A0000", "00090000", "00080000"}
    Private arBtmAdrF055 As Array =
        {"000FFFFF", "000F7FFF", "000EFFFF", "000E7FFF", "000DFFFF", "000CFFFF", "000BFFFF", "000AFFFF", "0009FFFF", "0008FFFF"}

    Private arTopAdr3614 As Array =
        {"000F8000", "000F0000", "000E8000", "000E0000", "000D0000", "000C0000", "000B0000", "000A0000", "00090000", "00080000"}
    Private arBtmAdr3614 As Array =
        {"000FFFFF", "000F7FFF", "000EFFFF", "000E7FFF", "000DFFFF", "000CFFFF", "000BFFFF", "000AFFFF", "0009FFFF", "0008FFFF"}


    Public Sub New()
        InitROM()
    End Sub

    ''' <summary>
    ''' Only the value 128 is tested, in the erase frame, where it moves the erase start to
    ''' FFFE0000.
    ''' </summary>
    Public Property ROM_SIZE As Integer
        Get
            Return intRomSize
        End Get
        Set(ByVal intValue As Integer)
            intRomSize = intValue
        End Set
    End Property

    ''' <summary>
    ''' Default indexer reading and writing the image directly; an index outside 0 to &amp;HFFFFFF
    ''' throws.
    ''' </summary>
    Default Public Property ROM(ix As Long) As Byte
        Get
            Return intRom(ix)
        End Get
        Set(value As Byte)
            intRom(ix) = value
        End Set
    End Property

    Public Property INCLUDE_OS As Boolean
        Get
            Return blIncludeOS
        End Get
        Set(value As Boolean)
            blIncludeOS = value
        End Set
    End Property

    Public Property SKIP_FONT As Boolean
        Get
            Return blSkipFont
        End Get
        Set(value As Boolean)
            blSkipFont = value
        End Set
    End Property

    ''' <summary>
    ''' Valid indexes are 0 to 9, matching the ten entries of the backing array.
    ''' </summary>
    Public Property [TARGET_BLOCK](ix As Integer) As Boolean
        Get
            Return blTargetBlock(ix)
        End Get
        Set(value As Boolean)
            blTargetBlock(ix) = value
        End Set
    End Property

    Private Property [BLANK_BLOCK](ix As Integer) As Boolean
        Get
            Return blBlankBlock(ix)
        End Get
        Set(value As Boolean)
            blBlankBlock(ix) = value
        End Set
    End Property

    ''' <summary>
    ''' Resets the image from ADR_TOP upward and marks all ten blocks blank. The constructor calls
    ''' it, and so does the start of each OpenBinFile, so a new load never mixes with a previous
    ''' one.
    ''' </summary>
    Public Sub InitROM()
        Dim i As Long

        For i = ADR_TOP To &HFFFFFF
            intRom(i) = &HFF
        Next
        For i = 0 To 9
            blBlankBlock(i) = True
        Next
        MOT_LOADED = False
    End Sub

    ''' <summary>
    ''' Reads the block's bounds from the text tables, then scans until the first non-FF byte; the
    ''' flag stays True only if the whole range is FF.
    ''' </summary>
    Private Sub CheckBlank(block As Integer)
        Dim topAdr As Long
        Dim btmAdr As Long
        Dim i As Long

        topAdr = CLng(Val("&H" & arTopAdrF055(block)))
        btmAdr = CLng(Val("&H" & arBtmAdrF055(block)))

        blBlankBlock(block) = True
        For i = topAdr To btmAdr
            If intRom(i) <> &HFF Then
                blBlankBlock(block) = False
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Plain sum of the bytes, inclusive at both ends and never wrapped to a byte or word; for
    ''' example, 1024 bytes of FF give 261120.
    ''' </summary>
    Public Function GetCS(adrStart As Long, adrEnd As Long) As Long
        Dim i As Long
        Dim retCS As Long

        retCS = 0
        For i = adrStart To adrEnd
            retCS = retCS + intRom(i)
        Next
        GetCS = retCS
    End Function

    ''' <summary>
    ''' Counts the 1024-byte pages from adrStart that hold any non-FF byte, which are the pages
    ''' FlashProgramSub sends, so the result sizes the progress bar. For example, FC0000–FDFFFF is
    ''' 128 pages; if only two of them hold data, the result is 2.
    ''' </summary>
    Private Function GetWriteCount(adrStart As Long, adrEnd As Long) As Long
        Dim blocks As Long
        Dim i As Long
        Dim j As Integer

        blocks = 0
        For i = adrStart To adrEnd Step 1024
            For j = 0 To 512 * 2 - 1
                If intRom(i + j) <> &HFF Then
                    blocks += 1
                    Exit For
                End If
            Next
        Next
        GetWriteCount = blocks
    End Function


    ''' <summary>
    ''' Returns False as soon as any stage fails. The text box shows the current stage, and pbar
    ''' advances once per page written.
    ''' </summary>
    Public Function FlashMacro(blAuto As Boolean, txt As System.Windows.Forms.TextBox, pbar As System.Windows.Forms.ProgressBar) As Boolean
        Dim rcv As String

        txt.Text = "Connect"

        Dim tempAdr As Long
        Dim tempData As String
        Dim tempdataindex As Integer

        ' The handshake gates only the comparison and FlashConnect; erase and programming run
        ' after this block either way.
        If Form1._serialIo.SioSendData("AL", 100) = "OK" Then
            If Form1.txtMOTmodel.Text = "DJ-X100" Then
                If Form1._serialIo.SioSendData("AL~COMM1", 500) <> "OK" Then
                End If
                System.Threading.Thread.Sleep(200)

                'check old-data
                If (System.Environment.MachineName <> "dev-pc.example") OrElse Form1.chkDoOScheck.Checked Then

                    ' The device read-back runs only when no comparison file is named on the form.
                    If Form1.txtMOTforCompare.Text = "" Then
                        ' These literals are the Integers -65536 and -1, so the loop walks 64
                        ' pages of 1024 bytes starting at FFFF0000. Hex of the negative Long gives
                        ' 16 digits, and Right keeps the last 8, for example FFFF0000. If every
                        ' page matches, the loop runs out with tempAdr at 0.
                        For tempAdr = &HFFFF0000 To &HFFFFFFFF Step 1024
                            Dim sStartAdr As String = Right(Hex(tempAdr), 8)
                            Form1.txtFlash.Text = sStartAdr
                            tempData = Form1._serialIo.SioSendData("AL~ROM" + sStartAdr + "L", 3000)
                            ' Each reply carries 1024 bytes as 2048 hex characters; any other
                            ' length aborts the session.
                            If tempData.Length <> 2048 Then
                                Return False
                            End If
                            For tempdataindex = 0 To 2047 Step 2
                                ' Subtracting &HFF000000 (Integer -16777216) maps the address into
                                ' the image: -65536 + 16777216 = &HFF0000, so the top 64 KB of the
                                ' image is compared.
                                If intRom(tempAdr - &HFF000000 + tempdataindex / 2) <> Val("&H" & Mid(tempData, tempdataindex + 1, 2)) Then
                                    Exit For
                                End If
                            Next
                            ' An early exit leaves the index below 2048, which marks this page as
                            ' the first mismatch.
                            If tempdataindex < 2048 Then
                                Exit For
                            End If
                        Next
                        ' A non-zero value means a mismatch was found. Differing device contents
                        ' stop the run unless INCLUDE_OS is set, and the message shows the page
                        ' address plus the byte offset of the first difference.
                        If tempAdr <> 0 Then
                            If Not INCLUDE_OS Then
                                MessageBox.Show("フラッシュ領域が異なるのにOSチェックがない(0x" & Right(Hex(tempAdr), 8) & " + 0x" & Hex(tempdataindex / 2) & ")",
                                            "警告"
                                            )
                                Return False
                            End If
                        Else
                            ' When the contents match but the OS range is selected, the user must
                            ' confirm, with No as the default. No clears INCLUDE_OS and both OS
                            ' checkboxes, so erase and program then leave that range out.
                            If INCLUDE_OS Then
                                Dim res1 As DialogResult
                                res1 = MessageBox.Show("フラッシュ領域は一致してるけど、それでも書き換える？",
                                           "確認",
                                           MessageBoxButtons.YesNo,
                                           MessageBoxIcon.Question,
                                           MessageBoxDefaultButton.Button2
                                           )
                                If res1 = vbYes Then
                                ElseIf res1 = vbNo Then
                                    INCLUDE_OS = False
                                    Form1.chkOS.Checked = False
                                    Form1.chkOSinOre.Checked = False

                                End If
                            End If
                        End If


                    End If
                End If
            End If

            FlashConnect()
        End If

        txt.Text = "Erase"

        If Not FlashErase() Then
            Return False
        End If

        ' The progress bar is reset here; FlashProgram sets its Maximum.
        pbar.Value = 0
        pbar.Visible = True
        If Not FlashProgram(txt, pbar) Then
            Return False
        End If


        txt.Text = "Disconnect"

        If Not FlashDisconnect() Then
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Tries two entry commands, and a CT answer to either gives True. The port is closed
    ''' afterwards, as every step here does.
    ''' </summary>
    Private Function FlashConnect() As Boolean
        Dim ret As Boolean = False

        If Form1._serialIo.SioSendData("AL~FLASH", 500) = "CT" Then
            ret = True
        End If
        If Form1._serialIo.SioSendData("AL~FLASH2", 500) = "CT" Then
            ret = True
        End If

        Form1._serialIo.SioClose()
        Return ret
    End Function

    ''' <summary>
    ''' Sends the erase frame and waits up to 5 s for the reply B E CR LF.
    ''' </summary>
    Private Function FlashErase() As Boolean
        Dim sBuff(&H3FF + 8) As Byte
        Dim rBuff(3) As Byte
        Dim ret As Boolean

        ret = False

        SetFlashModeEraseCommand(sBuff)
        If Form1._serialIo.SioSendBinData(sBuff, rBuff, &H3FF + 8 + 1, 4, 5000) Then
            If rBuff(0) = Asc("B") And rBuff(1) = Asc("E") And rBuff(2) = &HD And rBuff(3) = &HA Then
                ret = True
            End If
        End If
        Form1._serialIo.SioClose()
        FlashErase = ret
    End Function

    ''' <summary>
    ''' Picks the ranges to write from the model, the vendor-ID text and the two flags. It sets
    ''' pbar's Maximum to the count of non-empty pages plus one, then writes range by range,
    ''' stopping at the first failure. The ranges mirror the erase frame; for example, SKIP_FONT
    ''' with the listed vendor ID writes E00000–F7FFFF, matching an erase end of FFF7FFFF.
    ''' </summary>
    Private Function FlashProgram(txt As System.Windows.Forms.TextBox, pbar As System.Windows.Forms.ProgressBar) As Boolean
        Dim blocks As Long
        Dim lngStartAdr As Long
        Dim lngEndAdr As Long
        Dim ret As Boolean = True

        pbar.Value = 0
        pbar.Maximum = 0
        If Form1.txtMOTmodel.Text = "DJ-X100" Then
            If Form1.txtUSBvendorID.Text = "0x3614" Then
                If INCLUDE_OS Then
                    lngStartAdr = &HE0_0000
                    lngEndAdr = &HFF_FFFF
                ElseIf SKIP_FONT Then
                    lngStartAdr = &HE0_0000
                    lngEndAdr = &HF7_FFFF
                Else
                    lngStartAdr = &HE0_0000
                    lngEndAdr = &HFE_FFFF
                End If
            Else
                If INCLUDE_OS Then
                    lngStartAdr = &HE0_0000
                    lngEndAdr = &HFF_FFFF
                ElseIf SKIP_FONT Then
                    lngStartAdr = &HE0_0000
                    lngEndAdr = &HFA_FFFF
                Else
                    lngStartAdr = &HE0_0000
                    lngEndAdr = &HFE_FFFF
                End If
            End If
            pbar.Maximum += GetWriteCount(lngStartAdr, lngEndAdr)
            pbar.Maximum += 1

            ret = FlashProgramSub(txt, pbar, lngStartAdr, lngEndAdr)
            If Not ret Then Return ret
        Else
            ' For other models, either all of FC0000–FFFFFF is written, or the pieces
            ' FC0000–FDFFFF, an optional FE0000–FF7FFF and FF8000–FFBFFF; FFC000–FFFFFF is written
            ' only with INCLUDE_OS.
            If INCLUDE_OS Then
                pbar.Maximum += GetWriteCount(&HFC_0000, &HFF_FFFF)
                pbar.Maximum += 1
                ret = FlashProgramSub(txt, pbar, &HFC_0000, &HFF_FFFF)
                If Not ret Then Return ret
            Else
                pbar.Maximum += GetWriteCount(&HFC_0000, &HFD_FFFF)
                If Not SKIP_FONT Then pbar.Maximum += GetWriteCount(&HFE_0000, &HFF_7FFF)
                pbar.Maximum += GetWriteCount(&HFF_8000, &HFF_BFFF)

                pbar.Maximum += 1
                ret = FlashProgramSub(txt, pbar, &HFC_0000, &HFD_FFFF)
                If Not ret Then Return ret

                If Not SKIP_FONT Then
                    ret = FlashProgramSub(txt, pbar, &HFE_0000, &HFF_7FFF)
                    If Not ret Then Return ret
                End If

                ret = FlashProgramSub(txt, pbar, &HFF_8000, &HFF_BFFF)
                If Not ret Then Return ret
            End If
        End If

        If pbar.Maximum > 1 Then
            pbar.Maximum -= 2
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Walks the range in 1024-byte pages, and pages that are all FF are not sent. Each sent page
    ''' must be answered P G CR LF within 1 s. A failed send or any other reply ends the whole range
    ''' with False, and the port is closed on every exit through alldone.
    ''' </summary>
    Private Function FlashProgramSub(txt As System.Windows.Forms.TextBox, pbar As System.Windows.Forms.ProgressBar, lngStartAdr As Long, lngEndAdr As Long) As Boolean
        Dim sBuff(&H3FF + 8) As Byte
        Dim rBuff(3) As Byte
        Dim i As Long
        Dim j As Integer
        Dim success As Boolean = True

        For i = lngStartAdr To lngEndAdr Step 1024
            j = 0
            If SetFlashWriteCommand(sBuff, i) Then
                txt.Text = Hex(i)
                Do
                    If Not Form1._serialIo.SioSendBinData(sBuff, rBuff, &H3FF + 8 + 1, 4, 1000) Then
                        success = False
                        GoTo alldone
                    End If
                    If rBuff(0) = Asc("P") And rBuff(1) = Asc("G") And rBuff(2) = &HD And rBuff(3) = &HA Then
                        Exit Do
                    End If
                    j += 1
                    ' With j starting at 0, the first wrong reply already exceeds the limit, so
                    ' each page is sent once.
                    If j > 0 Then
                        success = False
                        GoTo alldone
                    End If
                Loop
                ' The net effect is one step per written page.
                pbar.Value += 2
                pbar.Value -= 1
                System.Threading.Thread.Sleep(20)
            End If

        Next
alldone:
        Form1._serialIo.SioClose()
        Return success
    End Function

    ''' <summary>
    ''' Sends the end frame and expects E D CR LF within 1 s.
    ''' </summary>
    Private Function FlashDisconnect() As Boolean
        Dim sBuff(&H3FF + 8) As Byte
        Dim rBuff(3) As Byte
        Dim ret As Boolean

        ret = False
        SetFlashModeEndCommand(sBuff)
        If Form1._serialIo.SioSendBinData(sBuff, rBuff, &H3FF + 8 + 1, 4, 1000) Then
            If rBuff(0) = Asc("E") And rBuff(1) = Asc("D") And rBuff(2) = &HD And rBuff(3) = &HA Then
                ret = True
            End If
        End If
        Form1._serialIo.SioClose()

        FlashDisconnect = ret
    End Function

    ''' <summary>
    ''' Builds the erase frame: FF FE, the letters B E and three FF bytes, then four-byte big-endian
    ''' addresses from index 7 as start and end pairs, FF padding up to 1030, and the checksum at
    ''' 1031. On the model path the pair runs from FFE00000 to FFFFFFFF, FFF7FFFF, FFFAFFFF or
    ''' FFFEFFFF, which are FlashProgram's end addresses with FF prefixed.
    ''' </summary>
    Private Sub SetFlashModeEraseCommand(ByRef buff() As Byte)
        Dim i As Long
        Dim adr As Long


        buff(0) = &HFF
        buff(1) = &HFE
        buff(2) = Asc("B")
        buff(3) = Asc("E")
        buff(4) = &HFF
        buff(5) = &HFF
        buff(6) = &HFF


        If Form1.txtMOTmodel.Text = "DJ-X100" Then
            buff(7) = &HFF
            buff(8) = &HE0
            buff(9) = 0
            buff(10) = 0
            If INCLUDE_OS Then
                buff(11) = &HFF
                buff(12) = &HFF
                buff(13) = &HFF
                buff(14) = &HFF
            ElseIf SKIP_FONT Then
                If Form1.txtUSBvendorID.Text = "0x3614" Then
                    buff(11) = &HFF
                    buff(12) = &HF7
                    buff(13) = &HFF
                    buff(14) = &HFF
                Else
                    buff(11) = &HFF
                    buff(12) = &HFA
                    buff(13) = &HFF
                    buff(14) = &HFF
                End If
            Else
                buff(11) = &HFF
                buff(12) = &HFE
                buff(13) = &HFF
                buff(14) = &HFF
            End If
            i = 15
        Else
            ' The start address is FFFE0000 when ROM_SIZE is 128. Otherwise it is FFFA0000 if the
            ' image holds data in FA0000–FBFFFF, else FFFC0000.
            If ROM_SIZE = 128 Then
                buff(7) = &HFF
                buff(8) = &HFE
                buff(9) = 0
                buff(10) = 0
            Else
                If GetWriteCount(&HFA_0000, &HFB_FFFF) <> 0 Then 'OSファイルにフラッシュデータあり
                    buff(7) = &HFF
                    buff(8) = &HFA
                    buff(9) = 0
                    buff(10) = 0
                Else
                    buff(7) = &HFF
                    buff(8) = &HFC
                    buff(9) = 0
                    buff(10) = 0
                End If
            End If
            ' i tracks the next free byte, so the padding below starts right after the last pair.
            i = 11
            If INCLUDE_OS Then
                buff(i + 0) = &HFF
                buff(i + 1) = &HFF
                buff(i + 2) = &HFF
                buff(i + 3) = &HFF
                i += 4
            Else
                buff(i + 0) = &HFF
                buff(i + 1) = &HFD
                buff(i + 2) = &HFF
                buff(i + 3) = &HFF
                i += 4

                ' SKIP_FONT drops the FFFE0000–FFFF7FFF pair, matching FlashProgram skipping
                ' FE0000–FF7FFF.
                If Not SKIP_FONT Then
                    buff(i + 0) = &HFF
                    buff(i + 1) = &HFE
                    buff(i + 2) = 0
                    buff(i + 3) = 0
                    i += 4

                    buff(i + 0) = &HFF
                    buff(i + 1) = &HFF
                    buff(i + 2) = &H7F
                    buff(i + 3) = &HFF
                    i += 4
                End If

                buff(i + 0) = &HFF
                buff(i + 1) = &HFF
                buff(i + 2) = &H80
                buff(i + 3) = 0
                i += 4

                buff(i + 0) = &HFF
                buff(i + 1) = &HFF
                buff(i + 2) = &HBF
                buff(i + 3) = &HFF
                i += 4
            End If
        End If

        Dim sumCheck As Integer

        For adr = i To 1030
            buff(adr) = &HFF
        Next

        ' The checksum is the low byte of the sum of bytes 2 to 1030, which leaves out the FF FE
        ' lead-in; every frame uses this same rule.
        sumCheck = 0
        For adr = 2 To 1030
            sumCheck += CInt(buff(adr))
        Next
        buff(1031) = CByte(sumCheck And &HFF)

    End Sub

    ''' <summary>
    ''' Builds one program frame: FF FE, the letters P G, the page address as three big-endian
    ''' bytes, 1024 image bytes from adr, and the checksum at 1031. For example, adr &amp;HE00400
    ''' gives hex E00400 and the bytes E0 04 00, and &amp;H80000 is padded to 080000. Returns False
    ''' when the page is all FF; the checksum is then left unset and the caller sends nothing.
    ''' </summary>
    Private Function SetFlashWriteCommand(ByRef buff() As Byte, adr As Long) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim sumBuff As Integer
        Dim adrHex As String
        Dim adrData As Boolean = False

        buff(0) = &HFF
        buff(1) = &HFE
        buff(2) = Asc("P")
        buff(3) = Asc("G")

        i = 4
        adrHex = Hex(adr)
        Do While Len(adrHex) < 6
            adrHex = "0" + adrHex
        Loop
        buff(i) = CByte(Val("&H" + Mid(adrHex, 1, 2) + "&"))
        buff(i + 1) = CByte(Val("&H" + Mid(adrHex, 3, 2) + "&"))
        buff(i + 2) = CByte(Val("&H" + Mid(adrHex, 5, 2) + "&"))

        For i = 7 To 1030
            ' adr is a by-value parameter, so advancing it does not move the caller's page
            ' address.
            buff(i) = intRom(adr)
            If buff(i) <> &HFF Then
                adrData = True
            End If
            adr += 1
        Next

        If adrData Then
            sumBuff = 0
            For j = 2 To 1030
                sumBuff += buff(j)
            Next

            buff(1031) = CByte(sumBuff And &HFF)
        End If
        SetFlashWriteCommand = adrData
    End Function

    ''' <summary>
    ''' The end frame is E D followed by FF padding. Its checksum is (69 + 68 + 1027 × 255) mod 256
    ''' = 262022 mod 256 = 134, that is &amp;H86.
    ''' </summary>
    Private Sub SetFlashModeEndCommand(ByRef buff() As Byte)
        Dim i As Integer
        Dim j As Integer

        buff(0) = &HFF
        buff(1) = &HFE
        buff(2) = Asc("E")
        buff(3) = Asc("D")

        For i = 4 To 1030
            buff(i) = &HFF
        Next

        Dim sumBuff As Integer
        sumBuff = 0
        For j = 2 To 1030
            sumBuff += buff(j)
        Next

        buff(1031) = CByte(sumBuff And &HFF)

    End Sub

    ''' <summary>
    ''' Loads an S-record file, read as Shift-JIS, into a freshly reset image one line at a time.
    ''' Codes 1 and 2 from SetMotData stop the load with a message giving the 1-based line number,
    ''' while code 3 (non-data records) is ignored. A blank line fails as a format error. MOT_LOADED
    ''' is set only after every line is stored, and any exception returns False.
    ''' </summary>
    Public Function OpenBinFile(strFile As String) As Boolean
        Dim i As Long
        Dim msg As String
        Dim sjisEncoding As System.Text.encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim errChk As Integer

        InitROM()
        Try
            Dim Word() As String = System.IO.File.ReadAllLines(strFile, sjisEncoding)
            For i = 0 To Word.Length - 1
                errChk = SetMotData(Word(i))
                If errChk = 1 Then
                    MsgBox("format error @" & i + 1)
                    Return False
                ElseIf errChk = 2 Then
                    MsgBox("checksum error @" & i + 1)
                    Return False
                ElseIf errChk = 3 Then
                End If
            Next
        Catch
            If System.Environment.MachineName = "dev-pc.example" Then
            Else
                MessageBox.Show(Err.Description, "ERROR")
            End If
            Return False
        End Try

        MOT_LOADED = True

        ' Blank flags are refreshed only for models other than the one named here.
        If Form1.txtMOTmodel.Text <> "DJ-X100" Then
            For i = 0 To 9
                CheckBlank(CInt(i))
            Next
        End If
        Return True
    End Function

    ''' <summary>
    ''' Parses one S1, S2 or S3 line into the image. Returns 0 when stored, 1 for a format error, 2
    ''' for a checksum error, and 3 for any other record type.
    ''' </summary>
    Public Function SetMotData(strLine As String) As Integer
        Dim dataLength As Long
        Dim bytedata As Long
        Dim lngadr As Long
        Dim strData As String = ""
        Dim startData As Long
        Dim endData As Long
        Dim i As Long
        Dim checksum As Long
        Dim lngLine As Integer
        Dim valRom As Integer
        Dim strRom As String

        If Mid(strLine, 1, 1) <> "S" Then
            Return 1
        End If

        lngLine = CInt(Val(Mid(strLine, 2, 1)))
        If lngLine = 1 OrElse lngLine = 2 OrElse lngLine = 3 Then

        Else
            Return 3
        End If

        Dim adrData As String
        adrData = Mid(strLine, 3, 2)

        dataLength = CLng(Val("&H" & adrData))

        Dim len As Integer
        len = strLine.Length
        ' The count byte must equal the number of hex pairs after the first four characters; for a
        ' 42-character line, (42 - 4) / 2 = 19 = &H13.
        If len Mod 2 = 1 Then
            Return 1
        End If

        len = CInt((len - 4) / 2)
        If dataLength <> len Then
            Return 1
        End If

        Dim str As String
        str = Mid(strLine, 3)
        ' Sums every byte from the count through the checksum; a valid record sums to FF modulo
        ' 256, because its checksum byte is the complement of the rest.
        checksum = 0
        Do While str <> ""
            checksum += Val("&h" & Mid(str, 1, 2))
            str = Mid(str, 3)
        Loop

        If (checksum Mod 256) <> 255 Then
            Return 2
        End If


        ' The address is 2, 3 or 4 bytes wide, and the data bytes are the count minus the address
        ' bytes and the checksum byte. For example, an S1 record with count &H13 has 16 data bytes
        ' at characters 9 to 40.
        Select Case lngLine
            Case 1
                startData = 9
                endData = (dataLength - 3) * 2 + 9 - 1
                strData = Mid(strLine, 5, 4)
            Case 2
                startData = 11
                endData = (dataLength - 4) * 2 + 11 - 1
                strData = Mid(strLine, 5, 6)
            Case 3
                startData = 13
                endData = (dataLength - 5) * 2 + 13 - 1
                strData = Mid(strLine, 5, 8)
                ' S3 keeps only the low three address bytes, so FFE00000 lands at image index
                ' E00000.
                strData = Mid(strData, 3)
        End Select

        ' The trailing & makes Val parse a Long, so an S1 address such as FFFF reads as 65535
        ' rather than -1.
        lngadr = CLng(Val("&H" & strData & "&"))
        For i = startData To endData Step 2
            strRom = Mid(strLine, CInt(i), 2)
            valRom = CInt(Val("&H" & strRom))
            intRom(lngadr) = CByte(valRom)
            lngadr += 1
        Next


        Return 0

    End Function

    ''' <summary>
    ''' Turns the file into VB source text beside it: the last three characters of the path become
    ''' txt, so a.mot becomes a.txt. The text declares arMOT in Module_MOT, and each input line is
    ''' written quoted and comma-separated, with no comma after the last.
    ''' </summary>
    Public Sub ProcessBinFile(strFile As String)
        Dim i As Long
        Dim sjisEncoding As System.Text.encoding = System.Text.Encoding.GetEncoding("shift_jis")
        Dim destTXT As String


        If strFile = "" Then
            Exit Sub
        End If


        destTXT = strFile
        destTXT = Mid(destTXT, 1, Len(destTXT) - 3) + "txt"

        Dim msg As String
        Try
            Dim Word() As String = System.IO.File.ReadAllLines(strFile, sjisEncoding)

            System.IO.File.WriteAllText(destTXT, "Module Module_MOT" & vbCrLf & vbCrLf & "    Public arMOT As Array = {" & vbCrLf, sjisEncoding)

            For i = 0 To Word.Length - 2
                System.IO.File.AppendAllText(destTXT, ControlChars.Quote & Word(i) & ControlChars.Quote & "," & vbCrLf, sjisEncoding)
            Next
            ' After the loop, i equals Word.Length - 1, so this writes the last line; an empty
            ' input makes this index throw, which the Catch reports.
            System.IO.File.AppendAllText(destTXT, ControlChars.Quote & Word(i) & ControlChars.Quote & vbCrLf, sjisEncoding)

            System.IO.File.AppendAllText(destTXT, "}" & vbCrLf & vbCrLf & "End Module" & vbCrLf, sjisEncoding)

            MessageBox.Show("OK", "OK")

        Catch
            MessageBox.Show(Err.Description, "ERROR")
            Exit Sub
        End Try
    End Sub

End Class
