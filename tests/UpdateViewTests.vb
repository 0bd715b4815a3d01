Imports System.IO
Imports RX113_Flash_win7

' The jobs of the update view, through the program's own Form1 against the radio stand-in.
Public Class UpdateViewTests

    <Fact>
    Public Sub StartShowsEmbeddedVersionsAndListsPorts()
        Using New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot)
            Dim app As New RunningApp()
            Assert.Equal("DJ-X100 Ver. 1.01 (CPU 1.02 と DSP 1.02)", app.Ui(Function() app.Form.Text))
            Assert.Contains("/dev/ttyUSB0", app.Ui(Function() app.Form.cmbComm1.Items.Cast(Of String).ToList()))
            app.Close()
        End Using
    End Sub

    <Fact>
    Public Sub UpdateOpensThePortPickedInTheList()
        Using idle As New RadioOnPort("/dev/ttyUSB0"), radio As New RadioOnPort("/dev/ttyUSB1", RadioOnPort.NewMot, "DigRxx102")
            Dim app As New RunningApp()
            Assert.Equal("CPUもDSPも既に指定バージョンになっているため書き換え不要です", app.Update("/dev/ttyUSB1"))
            Assert.Contains("AL~VER -> ver 1.02", radio.Log)
            Assert.DoesNotContain(radio.Log, Function(l) l.StartsWith("PG") OrElse l.StartsWith("fw"))
            app.Close()
        End Using
    End Sub

    <Fact>
    Public Sub UpdateRewritesAnOlderRadio()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot)
            Dim app As New RunningApp()
            Assert.Equal("CPUを書き換えました" & vbCrLf & vbCrLf & "DSPも書き換えました", app.Update("/dev/ttyUSB0"))
            app.Close()
            Dim image As New RX113_CPU()
            For Each record In Module_MOT.arMOT
                image.SetMotData(record)
            Next
            Dim sio As New serial_io With {.COMM = "/dev/ttyUSB0", .ECHO = True}
            Assert.Equal("ver 1.02", sio.SioSendData("AL~VER", 1000))
            Assert.Equal("vrDigRxx102", sio.SioSendData("AL~DSPTHRUvr", 1000))
            For Each page In {&HE00000, &HF00000, &HF80000}
                Dim expected = String.Concat(Enumerable.Range(0, 1024).Select(Function(k) image(page + k).ToString("X2")))
                Assert.Equal(expected, sio.SioSendData("AL~ROMFF" & Hex(page) & "L", 3000))
            Next
            sio.SioClose()
            Dim dsp = File.ReadAllBytes(Path.Combine(radio.DumpDir, "dsp.bin"))
            Dim embedded = File.ReadAllBytes(Path.Combine(RadioOnPort.Root, "src/firmware/DigRxx102.bin"))
            Assert.Equal(embedded, dsp.Take(embedded.Length).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub UpdateStopsAtARadioSwitchedOff()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot, opts:="--off")
            Dim app As New RunningApp()
            Assert.Equal("本体の電源が入っているか確認してください", app.Update("/dev/ttyUSB0"))
            app.Close()
            Assert.Equal({"AL~DSPTHRUvr ->   SLEEP"}, radio.Log.Skip(1).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ClosingSavesThePortAndTheNextStartSelectsIt()
        Using idle As New RadioOnPort("/dev/ttyUSB0"), other As New RadioOnPort("/dev/ttyUSB1")
            Dim app As New RunningApp()
            app.Ui(Function() app.Form.cmbComm1.SelectedItem = "/dev/ttyUSB1")
            app.Close()
            Assert.Contains("comm:/dev/ttyUSB1", File.ReadAllLines(Path.Combine(app.Folder, "dj-x100_updater.ini")))
            Dim again As New RunningApp(app.Folder)
            Assert.Equal("/dev/ttyUSB1", again.Ui(Function() again.Form.cmbComm1.SelectedItem))
            again.Close()
        End Using
    End Sub

End Class
