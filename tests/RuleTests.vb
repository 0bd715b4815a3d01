Imports System.Diagnostics
Imports System.Reflection
Imports RX113_Flash_win7

' The rules the update rests on: S-record parsing, the flash frames and serial_io's replies.
Public Class RuleTests

    ' 3 data bytes 01 02 03 at E00000.
    Const Record As String = "S207E0000001020312"

    ''' <summary>
    ''' Return codes: 0 stored, 1 for a wrong lead character, odd length or a count byte that does
    ''' not fit, 2 for a bad checksum, 3 for the S8 record. The good record's checksum 12 is the
    ''' ones' complement of 07+E0+01+02+03 = ED.
    ''' </summary>
    <Fact>
    Public Sub SetMotDataStoresDataAndRejectsBadRecords()
        Dim cpu As New RX113_CPU()
        Assert.Equal(0, cpu.SetMotData(Record))
        ' Bytes that no record wrote read as 255.
        Assert.Equal({1, 2, 3, 255}, {cpu(&HE00000), cpu(&HE00001), cpu(&HE00002), cpu(&HE00003)})
        Assert.Equal(1, cpu.SetMotData("X207E0000001020312"))
        Assert.Equal(1, cpu.SetMotData("S207E000000102031"))
        Assert.Equal(1, cpu.SetMotData("S208E0000001020312"))
        Assert.Equal(2, cpu.SetMotData("S207E0000001020313"))
        Assert.Equal(3, cpu.SetMotData("S804000000FB"))
        ' An S3 record carries a four-byte address, here 00FFE000.
        Assert.Equal(0, cpu.SetMotData("S30800FFE000AABBCCE7"))
        Assert.Equal(&HAA, cpu(&HFFE000))
        ' Both ends count, so E00000 to E00004 sums 1+2+3+255+255 = 516.
        Assert.Equal(6 + 255 * 2, cpu.GetCS(&HE00000, &HE00004))
    End Sub

    <Fact>
    Public Sub FlashFramesCarryAddressAndChecksumAndSkipBlankPages()
        Dim cpu As New RX113_CPU()
        cpu.SetMotData(Record)
        Dim write = GetType(RX113_CPU).GetMethod("SetFlashWriteCommand", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim frame(1031) As Byte
        ' The private builder is reached by reflection. Its frame is FF FE, then PG, a three-byte
        ' address, 1024 data bytes and the checksum at index 1031.
        Assert.True(write.Invoke(cpu, New Object() {frame, CLng(&HE00000)}))
        Assert.Equal(New Byte() {&HFF, &HFE, Asc("P"), Asc("G"), &HE0, 0, 0, 1, 2, 3, &HFF}, frame.Take(11).ToArray())
        Assert.Equal(Checksum(frame), frame(1031))
        ' The page at E00400 is all 255, so no frame is built and False comes back.
        Assert.False(write.Invoke(cpu, New Object() {New Byte(1031) {}, CLng(&HE00400)}))
        Dim ending(1031) As Byte
        GetType(RX113_CPU).GetMethod("SetFlashModeEndCommand", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(cpu, New Object() {ending})
        Assert.Equal(New Byte() {&HFF, &HFE, Asc("E"), Asc("D")}, ending.Take(4).ToArray())
        Assert.Equal(Checksum(ending), ending(1031))
    End Sub

    ''' <summary>
    ''' Low byte of the sum of indices 2 to 1030, which leaves out the FF FE lead.
    ''' </summary>
    Private Shared Function Checksum(frame() As Byte) As Byte
        Return CByte(frame.Skip(2).Take(1029).Sum(Function(b) CInt(b)) And &HFF)
    End Function

    <Fact>
    Public Sub SerialIoSkipsTheEchoKeepsLateLinesAndTimesOut()
        Using New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot)
            Dim sio As New serial_io With {.COMM = "/dev/ttyUSB0", .ECHO = True}
            Assert.Equal("ver 1.01", sio.SioSendData("AL~VER", 1000))
            sio.ECHO = False
            ' With ECHO off the echo itself comes back. The reply stays queued for the next call,
            ' even one that sends nothing.
            Assert.Equal("AL~WHO", sio.SioSendData("AL~WHO", 1000))
            Assert.Equal("DJ-X100", sio.SioSendData("", 1000))
            sio.TAIL_ONLY = True
            Assert.Equal("ver 1.01", sio.SioSendData("AL~VER", 1000))
            sio.TAIL_ONLY = False
            sio.ECHO = True
            sio.CRLF = True
            Assert.Equal("OK", sio.SioSendData("AL", 1000))
            sio.NO_CR = True
            Dim sw = Stopwatch.StartNew()
            ' With NO_CR set, AL goes unanswered and the call returns an empty string once its 500
            ' ms wait runs out.
            Assert.Equal("", sio.SioSendData("AL", 500))
            Assert.InRange(sw.ElapsedMilliseconds, 400, 3000)
            sio.SioClose()
        End Using
    End Sub

End Class
