' Stand-in for the radio, not the product.
' It plays the handheld on one end of a pty pair, so the updater can be run against it.
'
' mono Radio.exe <pty path> <cpu .mot file> <dsp version> [--off] [--model NAME] [--dump DIR] [--mute-pg]

Imports System.Collections.Generic
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports System.Threading

''' <summary>
''' Keeps a 16 MiB CPU flash image loaded from S-records and a 256 KiB DSP image that begins with
''' the version text, then serves one byte stream on a pty. A background thread reads the port into
''' a locked queue, and Main's loop takes bytes from that queue through GetByte, with timeouts. The
''' first byte chooses the path. FF starts a checksummed flash frame: BE blanks address ranges, PG
''' writes 1024 bytes, and ED ends boot mode. An "f" followed by "w" starts a 256-byte DSP page
''' write. Any other byte begins a text command, which is echoed and then answered from the flash,
''' the version strings or the PS-key table. After AL~THRU0, the next byte begins a boot image, and
''' the boot-mode commands that follow it erase, sum and start the DSP image. The --off option
''' answers AL commands with SLEEP and nothing else, and --mute-pg leaves PG frames unanswered.
''' </summary>
Module Radio

    Const FLASH_SIZE As Integer = &H1000000     ' CPU flash, 16 MiB
    Const DSP_SIZE As Integer = &H40000         ' DSP flash, 256 KiB
    Const FRAME_SIZE As Integer = 1032          ' FF FE frame
    Const FW_SIZE As Integer = 266              ' "fw" frame

    Dim flash(FLASH_SIZE - 1) As Byte
    Dim dsp(DSP_SIZE - 1) As Byte
    Dim dspVer As String
    Dim dspTop As Integer = -1                  ' highest DSP address written by fw frames
    Dim psKeys As New Dictionary(Of String, String)    ' headset PS keys: AL~PSW<key>,<value> / AL~PSR<key>

    Dim switchedOff As Boolean
    Dim mutePg As Boolean                       ' PG frames are taken and never answered
    Dim modelName As String
    Dim dumpDir As String

    Dim thruPending As Boolean                  ' boot image comes next
    Dim bootMode As Boolean                     ' DSP boot loader is running

    Dim outStream As FileStream
    Dim inQueue As New Queue(Of Byte)
    Dim inLock As New Object
    Dim inClosed As Boolean

    Function Main(args() As String) As Integer
        Dim pos As New List(Of String)
        Dim i As Integer = 0

        Do While i < args.Length
            Select Case args(i)
                Case "--off"
                    switchedOff = True
                Case "--mute-pg"
                    mutePg = True
                Case "--model"
                    i += 1
                    If i < args.Length Then modelName = args(i)
                Case "--dump"
                    i += 1
                    If i < args.Length Then dumpDir = args(i)
                Case Else
                    pos.Add(args(i))
            End Select
            i += 1
        Loop
        If pos.Count <> 3 Then
            Console.Error.WriteLine("usage: mono Radio.exe <pty path> <cpu .mot file> <dsp version> [--off] [--model NAME] [--dump DIR]")
            Return 2
        End If

        LoadMot(pos(1))
        dspVer = pos(2)
        For i = 0 To DSP_SIZE - 1
            dsp(i) = &HFF
        Next
        ' the DSP image starts with its version text
        For i = 0 To dspVer.Length - 1
            dsp(i) = CByte(AscW(dspVer(i)) And &HFF)
        Next

        ' two plain streams on the pty: one read by a thread, one written here
        Dim inStream As New FileStream(pos(0), FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 16)
        outStream = New FileStream(pos(0), FileMode.Open, FileAccess.Write, FileShare.ReadWrite, 16)
        Dim reader As New Thread(AddressOf ReadLoop)
        reader.IsBackground = True
        reader.Start(inStream)

        Log("radio on " & pos(0) & ": model " & FlashModel() & ", CPU " & CpuVersion() & ", DSP " & dspVer &
            If(switchedOff, ", switched off", "") & If(modelName IsNot Nothing, ", plays " & modelName, ""))

        Do
            Dim b As Integer = GetByte(-1)
            If b = -2 Then Exit Do
            If thruPending Then
                TakeBootImage()
            ElseIf b = &HFF Then
                TakeFlashFrame()
            ElseIf b = 13 OrElse b = 10 Then
                ' empty line: nothing to do
            ElseIf b = AscW("f"c) Then
                Dim c As Integer = GetByte(1000)
                If c = AscW("w"c) Then
                    TakeDspFrame()
                ElseIf c = 13 OrElse c = 10 OrElse c < 0 Then
                    HandleLine("f")
                Else
                    TakeLine("f" & ChrW(c))
                End If
            Else
                TakeLine(ChrW(b).ToString())
            End If
        Loop
        Log("port closed")
        Return 0
    End Function

#Region "Port"

    Sub ReadLoop(o As Object)
        Dim s As FileStream = CType(o, FileStream)
        Dim buf(4095) As Byte
        Dim n As Integer
        Do
            Try
                n = s.Read(buf, 0, buf.Length)
            Catch ex As IOException
                n = 0
            End Try
            SyncLock inLock
                If n <= 0 Then
                    inClosed = True
                Else
                    For i As Integer = 0 To n - 1
                        inQueue.Enqueue(buf(i))
                    Next
                End If
                Monitor.PulseAll(inLock)
            End SyncLock
        Loop While n > 0
    End Sub

    ' Next byte; -1 after timeoutMs of silence (negative waits for ever), -2 when the port is gone.
    Function GetByte(timeoutMs As Integer) As Integer
        Dim deadline As Integer = Environment.TickCount + timeoutMs
        SyncLock inLock
            Do While inQueue.Count = 0
                If inClosed Then Return -2
                If timeoutMs < 0 Then
                    Monitor.Wait(inLock)
                Else
                    Dim left As Integer = deadline - Environment.TickCount
                    If left <= 0 Then Return -1
                    Monitor.Wait(inLock, left)
                End If
            Loop
            Return inQueue.Dequeue()
        End SyncLock
    End Function

    ' Fills buf from index start on; False when the sender stops for a second.
    Function GetBytes(buf() As Byte, start As Integer) As Boolean
        For i As Integer = start To buf.Length - 1
            Dim b As Integer = GetByte(1000)
            If b < 0 Then Return False
            buf(i) = CByte(b)
        Next
        Return True
    End Function

    Sub Send(text As String)
        Dim buf(text.Length - 1) As Byte
        For i As Integer = 0 To text.Length - 1
            buf(i) = CByte(AscW(text(i)) And &HFF)
        Next
        outStream.Write(buf, 0, buf.Length)
        outStream.Flush()
    End Sub

    Sub SendLine(text As String)
        Send(text & vbCrLf)
    End Sub

    Sub Log(text As String)
        Console.WriteLine(text)
        Console.Out.Flush()
    End Sub

#End Region

#Region "Text commands"

    Sub TakeLine(start As String)
        Dim sb As New StringBuilder(start)
        Do
            Dim b As Integer = GetByte(1000)
            If b = -2 Then Return
            If b = -1 Then
                Log("partial line dropped: " & sb.ToString())
                Return
            End If
            If b = 13 OrElse b = 10 Then Exit Do
            sb.Append(ChrW(b))
        Loop
        HandleLine(sb.ToString())
    End Sub

    Sub HandleLine(cmd As String)
        SendLine(cmd)                           ' echo

        If switchedOff Then
            If cmd.StartsWith("AL") Then
                Answer(cmd, "  SLEEP")
            Else
                Log(cmd & " -> (off, no answer)")
            End If
            Return
        End If

        If bootMode Then
            Select Case cmd
                Case "fi"
                    Answer(cmd, "ok")
                    Return
                Case "vr"
                    Answer(cmd, "vr" & dspVer)
                    Return
                Case "fe1"
                    SendLine("ok")
                    For i As Integer = 0 To DSP_SIZE - 1
                        dsp(i) = &HFF
                    Next
                    dspTop = -1
                    Thread.Sleep(300)
                    SendLine("fc")
                    Log(cmd & " -> ok, fc")
                    Return
                Case "sc"
                    SendLine("ok")
                    Dim sum As Long = 0
                    For i As Integer = 0 To DSP_SIZE - 1
                        sum += dsp(i)
                    Next
                    Thread.Sleep(300)
                    Dim r As String = "sc" & (sum Mod 65536).ToString(CultureInfo.InvariantCulture)
                    SendLine(r)
                    Log(cmd & " -> ok, " & r)
                    Return
                Case "gp"
                    Log(cmd & " -> (no answer)")
                    StartDsp()
                    Return
            End Select
        End If

        Select Case cmd
            Case "AL", "AL~DJ-X100", "AL~F3FF00WA5", "AL~COMM1"
                Answer(cmd, "OK")
            Case "AL~VER"
                Answer(cmd, CpuVersion())
            Case "AL~WHO"
                Answer(cmd, If(modelName, FlashModel()))
            Case "AL~DSPTHRUvr"
                Answer(cmd, "vr" & dspVer)
            Case "AL~FLASH", "AL~FLASH2"
                Answer(cmd, "CT")
            Case "AL~THRU0"
                Answer(cmd, "OK")
                thruPending = True
            Case Else
                If cmd.StartsWith("AL~ROM") Then
                    Dim r As String = ReadRom(cmd)
                    SendLine(r)
                    Log(cmd & " -> " & If(r.Length > 16, r.Length & " hex chars", r))
                ElseIf cmd.StartsWith("AL~PSW") AndAlso cmd.Contains(",") Then
                    psKeys(cmd.Substring(6, cmd.IndexOf(","c) - 6)) = cmd.Substring(cmd.IndexOf(","c) + 1)
                    Answer(cmd, "OK")
                ElseIf cmd.StartsWith("AL~PSR") AndAlso psKeys.ContainsKey(cmd.Substring(6)) Then
                    Answer(cmd, psKeys(cmd.Substring(6)))
                Else
                    Answer(cmd, "NG")
                End If
        End Select
    End Sub

    Sub Answer(cmd As String, reply As String)
        SendLine(reply)
        Log(cmd & " -> " & reply)
    End Sub

    ' AL~ROM<8 hex address>R gives 64 bytes, ...L gives 1024, as hex.
    Function ReadRom(cmd As String) As String
        Dim adr As Long
        Dim size As Integer
        If cmd.Length <> 15 Then Return "NG"
        If Not Long.TryParse(cmd.Substring(6, 8), NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, adr) Then Return "NG"
        Select Case cmd(14)
            Case "R"c : size = 64
            Case "L"c : size = 1024
            Case Else : Return "NG"
        End Select
        Dim sb As New StringBuilder(size * 2)
        For i As Integer = 0 To size - 1
            sb.Append(flash(CInt((adr + i) And &HFFFFFF)).ToString("X2"))
        Next
        Return sb.ToString()
    End Function

#End Region

#Region "Binary input"

    ' FF FE, two letters, payload, checksum at 1031 (sum of bytes 2..1030).
    Sub TakeFlashFrame()
        Dim f(FRAME_SIZE - 1) As Byte
        f(0) = &HFF
        If Not GetBytes(f, 1) Then
            Log("short FF frame dropped")
            Return
        End If
        Dim kind As String = ChrW(f(2)) & ChrW(f(3))
        If switchedOff Then
            Log(kind & " frame -> (off, no answer)")
            Return
        End If
        Dim sum As Integer = 0
        For i As Integer = 2 To 1030
            sum += f(i)
        Next
        If f(1) <> &HFE OrElse (sum And &HFF) <> f(1031) Then
            Send("NG" & vbCrLf)
            Log(kind & " frame, bad checksum -> NG")
            Return
        End If

        Select Case kind
            Case "BE"
                Dim ranges As New StringBuilder
                Dim p As Integer = 7
                Do While p + 7 <= 1030
                    Dim s As Long = BigEndian(f, p, 4)
                    If s = &HFFFFFFFFL Then Exit Do
                    Dim e As Long = BigEndian(f, p + 4, 4)
                    Dim a As Integer = CInt(s And &HFFFFFF)
                    Dim z As Integer = CInt(e And &HFFFFFF)
                    For i As Integer = a To z
                        flash(i) = &HFF
                    Next
                    ranges.Append(" " & a.ToString("X6") & "-" & z.ToString("X6"))
                    p += 8
                Loop
                Send("BE" & vbCrLf)
                Log("BE" & ranges.ToString() & " -> BE")
            Case "PG"
                Dim a As Integer = CInt(BigEndian(f, 4, 3))
                If mutePg Then
                    Log("PG " & a.ToString("X6") & " -> (no answer)")
                    Return
                End If
                For i As Integer = 0 To 1023
                    flash((a + i) And &HFFFFFF) = f(7 + i)
                Next
                Send("PG" & vbCrLf)
                Log("PG " & a.ToString("X6") & " -> PG")
            Case "ED"
                Send("ED" & vbCrLf)
                Log("ED -> ED")
                ' restart on the new firmware
                bootMode = False
                thruPending = False
                Log("CPU " & CpuVersion())
            Case Else
                Send("NG" & vbCrLf)
                Log(kind & " frame -> NG")
        End Select
    End Sub

    Function BigEndian(buf() As Byte, start As Integer, count As Integer) As Long
        Dim v As Long = 0
        For i As Integer = 0 To count - 1
            v = (v << 8) Or buf(start + i)
        Next
        Return v
    End Function

    ' "fw", 6 hex address chars, 256 data bytes, CR LF; the answer is "fc" CR LF.
    Sub TakeDspFrame()
        Dim f(FW_SIZE - 1) As Byte
        f(0) = CByte(AscW("f"c))
        f(1) = CByte(AscW("w"c))
        If Not GetBytes(f, 2) Then
            Log("short fw frame dropped")
            Return
        End If
        If switchedOff Then
            Log("fw frame -> (off, no answer)")
            Return
        End If
        Dim hex As String = Encoding.ASCII.GetString(f, 2, 6)
        Dim adr As Integer
        If Not Integer.TryParse(hex, NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, adr) OrElse
           adr + 255 >= DSP_SIZE OrElse f(264) <> 13 OrElse f(265) <> 10 Then
            Send("fb" & vbCrLf)
            Log("fw " & hex & " -> fb")
            Return
        End If
        Array.Copy(f, 8, dsp, adr, 256)
        dspTop = Math.Max(dspTop, adr + 255)
        Send("fc" & vbCrLf)
        Log("fw " & hex & " -> fc")
    End Sub

    ' After AL~THRU0: the DSP boot image, taken until a second of silence.
    Sub TakeBootImage()
        Dim n As Integer = 1
        Do While GetByte(1000) >= 0
            n += 1
        Loop
        thruPending = False
        bootMode = True
        Send("srFlsUrtOK" & vbCr)
        Log("boot image " & n & " bytes -> srFlsUrtOK")
    End Sub

    ' gp: the DSP runs the written image; its version is the first 9 bytes.
    Sub StartDsp()
        Dim sb As New StringBuilder
        For i As Integer = 0 To 8
            If dsp(i) >= 32 AndAlso dsp(i) <= 126 Then sb.Append(ChrW(dsp(i)))
        Next
        dspVer = sb.ToString()
        bootMode = False
        If dumpDir IsNot Nothing Then
            Directory.CreateDirectory(dumpDir)
            Dim img(dspTop) As Byte
            Array.Copy(dsp, img, dspTop + 1)
            File.WriteAllBytes(Path.Combine(dumpDir, "dsp.bin"), img)
        End If
        Log("DSP " & dspVer)
    End Sub

#End Region

#Region "CPU flash"

    ' S1/S2/S3 records over blank (FF) flash; only the low 24 bits of an address are kept.
    Sub LoadMot(file As String)
        For i As Integer = 0 To FLASH_SIZE - 1
            flash(i) = &HFF
        Next
        Dim lineNo As Integer = 0
        For Each line As String In System.IO.File.ReadAllLines(file)
            lineNo += 1
            line = line.Trim()
            If line.Length < 4 OrElse line(0) <> "S"c Then Continue For
            Dim alen As Integer
            Select Case line(1)
                Case "1"c : alen = 2
                Case "2"c : alen = 3
                Case "3"c : alen = 4
                Case Else : Continue For
            End Select
            Dim count As Integer = Convert.ToInt32(line.Substring(2, 2), 16)
            If line.Length < 4 + count * 2 OrElse count < alen + 1 Then
                Log("mot line " & lineNo & ": too short, skipped")
                Continue For
            End If
            Dim rec(count - 1) As Byte
            Dim sum As Integer = count
            For i As Integer = 0 To count - 1
                rec(i) = Convert.ToByte(line.Substring(4 + i * 2, 2), 16)
                sum += rec(i)
            Next
            If (sum And &HFF) <> &HFF Then
                Log("mot line " & lineNo & ": bad checksum, skipped")
                Continue For
            End If
            Dim adr As Long = BigEndian(rec, 0, alen) And &HFFFFFF
            For i As Integer = alen To count - 2
                flash(CInt(adr And &HFFFFFF)) = rec(i)
                adr += 1
            Next
        Next
    End Sub

    ' 16-byte text up to the first 0; bytes outside 32..126 dropped (as the updater reads an image).
    Function FlashText(adr As Integer) As String
        Dim sb As New StringBuilder
        For i As Integer = adr To adr + 15
            If flash(i) = 0 Then Exit For
            If flash(i) >= 32 AndAlso flash(i) <= 126 Then sb.Append(ChrW(flash(i)))
        Next
        Return sb.ToString()
    End Function

    Function FlashModel() As String
        Return FlashText(&HFF0000)
    End Function

    Function CpuVersion() As String
        If flash(&HFB0000) = &H76 AndAlso flash(&HFB0001) = &H65 AndAlso
           flash(&HFB0002) = &H72 AndAlso flash(&HFB0003) = &H20 Then
            Return FlashText(&HFB0000)
        End If
        Return FlashText(&HF80000)
    End Function

#End Region

End Module
