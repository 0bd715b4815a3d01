Imports System.IO.Ports

' The program's serial port. Text commands go out with SioSendData and come back as one line;
' SioSendBinData exchanges raw bytes. The port opens on first use (COMM at BAUD_RATE, 8N1, no
' handshake) and stays open until SioClose, so a new COMM or BAUD_RATE applies at the next open.
' If the port cannot be opened or fails, the calls return "" or False instead of throwing.
Public Class serial_io

    Public Property COMM As String = "COM1"
    Public Property BAUD_RATE As Long = 115200
    Public Property ECHO As Boolean = False         ' the device echoes each command as a line
    Public Property CRLF As Boolean = False         ' end commands with CR LF instead of CR
    Public Property TAIL_ONLY As Boolean = False    ' return the last of several reply lines
    Public Property NO_CR As Boolean = False        ' send commands with no line end
    Public ReadOnly Property port As New SerialPort()

    ' A TAIL_ONLY reply is over when nothing more arrives for this long.
    Private Const TAIL_QUIET_MS As Integer = 100
    ' How long the LF of a CR LF may lag behind the CR.
    Private Const LF_WAIT_MS As Integer = 5

    Private rxLine As String = ""       ' start of a line whose end has not come yet
    Private afterCR As Boolean = False  ' the last byte taken was a CR, so a LF next belongs to it

    Public Function SioOpen() As Boolean
        If port.IsOpen Then Return True
        Try
            port.PortName = COMM
            port.BaudRate = CInt(BAUD_RATE)
            port.DataBits = 8
            port.Parity = Parity.None
            port.StopBits = StopBits.One
            port.Handshake = Handshake.None
            port.Open()
            ' Whatever came while the port was closed belongs to no exchange.
            port.DiscardInBuffer()
        Catch
            Return False
        End Try
        rxLine = ""
        afterCR = False
        Return True
    End Function

    Public Sub SioClose()
        Try
            If port.IsOpen Then port.Close()
        Catch
        End Try
        rxLine = ""
        afterCR = False
    End Sub

    ' Sends text with its line end and returns the reply line, or "" when none comes within
    ' timeoutMs. An empty text sends nothing and only waits for the next line. Input left unread
    ' by an earlier call is kept, so a late second answer is still found.
    Public Function SioSendData(ByVal text As String, ByVal timeoutMs As Integer) As String
        Dim sw As Diagnostics.Stopwatch
        Dim line As String
        Dim reply As String

        If text Is Nothing Then text = ""
        If Not SioOpen() Then Return ""
        Try
            If text <> "" Then
                If NO_CR Then
                    port.Write(text)
                ElseIf CRLF Then
                    port.Write(text & vbCrLf)
                Else
                    port.Write(text & vbCr)
                End If
            End If
            If timeoutMs <= 0 Then Return ""

            sw = Diagnostics.Stopwatch.StartNew()
            line = ReadLine(sw, timeoutMs, False)
            If ECHO AndAlso text <> "" Then
                ' Skip up to the echo; lines before it are leftovers of an earlier exchange.
                Do While line IsNot Nothing AndAlso InStr(line, Trim(text)) = 0
                    line = ReadLine(sw, timeoutMs, False)
                Loop
                If line IsNot Nothing Then line = ReadLine(sw, timeoutMs, False)
            End If
            If line Is Nothing Then Return ""
            reply = line

            If TAIL_ONLY Then
                ' Keep the last line until the device goes quiet (or the timeout has passed).
                Do While sw.ElapsedMilliseconds < timeoutMs
                    line = ReadLine(Diagnostics.Stopwatch.StartNew(), TAIL_QUIET_MS, True)
                    If line Is Nothing Then Exit Do
                    reply = line
                Loop
            End If
            Return reply
        Catch
            Return ""
        End Try
    End Function

    ' Writes sendCount bytes of sendBuf, then waits for receiveCount bytes into receiveBuf.
    ' True when they all came within timeoutMs (always, when receiveCount is 0).
    Public Function SioSendBinData(ByVal sendBuf() As Byte, ByVal receiveBuf() As Byte, ByVal sendCount As Integer, ByVal receiveCount As Integer, ByVal timeoutMs As Integer) As Boolean
        Dim sw As Diagnostics.Stopwatch
        Dim got As Integer = 0
        Dim b As Integer

        If Not SioOpen() Then Return False
        Try
            If sendCount > 0 Then port.Write(sendBuf, 0, sendCount)
            sw = Diagnostics.Stopwatch.StartNew()
            Do While got < receiveCount
                b = TakeByte()
                If b >= 0 Then
                    receiveBuf(got) = CByte(b)
                    got += 1
                ElseIf sw.ElapsedMilliseconds >= timeoutMs Then
                    Return False
                Else
                    Sleep(1)
                End If
            Loop
            Return True
        Catch
            Return False
        End Try
    End Function

    ' Waits for the next non-empty line (ended by CR or LF) and returns it without its end, or
    ' Nothing when timeoutMs has passed since sw started (with quiet, since the last byte).
    Private Function ReadLine(ByVal sw As Diagnostics.Stopwatch, ByVal timeoutMs As Integer, ByVal quiet As Boolean) As String
        Dim b As Integer
        Dim line As String

        Do
            b = TakeByte()
            If b >= 0 AndAlso quiet Then sw.Restart()
            If b = 13 OrElse b = 10 Then
                afterCR = (b = 13)
                If rxLine <> "" Then
                    line = rxLine
                    rxLine = ""
                    If afterCR Then TakeLF()
                    Return line
                End If
            ElseIf b >= 0 Then
                rxLine &= ChrW(b)
            ElseIf sw.ElapsedMilliseconds >= timeoutMs Then
                Return Nothing
            Else
                Sleep(1)
            End If
        Loop
    End Function

    ' Waits a moment for the LF of a CR LF line end and takes it, so that it is not left for a
    ' caller that reads the port itself. Any other byte starts the next line.
    Private Sub TakeLF()
        Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
        Dim b As Integer

        Do While port.BytesToRead = 0 AndAlso sw.ElapsedMilliseconds < LF_WAIT_MS
            Sleep(1)
        Loop
        If port.BytesToRead = 0 Then Return
        b = port.ReadByte()
        afterCR = (b = 13)
        If b <> 13 AndAlso b <> 10 Then rxLine = ChrW(b)
    End Sub

    ' Next received byte, or -1 when none is waiting. The LF of a CR LF whose CR ended the last
    ' line is dropped here, so it does not show up in a binary reply that follows.
    Private Function TakeByte() As Integer
        Dim b As Integer
        Dim skip As Boolean

        Do While port.BytesToRead > 0
            b = port.ReadByte()
            skip = (afterCR AndAlso b = 10)
            afterCR = False
            If Not skip Then Return b
        Loop
        Return -1
    End Function

End Class
