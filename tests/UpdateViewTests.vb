Imports System.IO
Imports System.Reflection
Imports RX113_Flash_win7

' The jobs of the update view, through the program's own Form1 against the radio stand-in.
Public Class UpdateViewTests

    <Fact>
    Public Sub StartShowsEmbeddedVersionsAndListsPorts()
        Using New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot)
            Using app As New RunningApp()
                ' The title is built from the versions in the embedded image. Without the PD488
                ' argument the CVC button stays hidden.
                Assert.Equal("DJ-X100 Ver. 1.01 (CPU 1.02 と DSP 1.02)", app.Ui(Function() app.Form.Text))
                Assert.Contains("/dev/ttyUSB0", app.Ui(Function() app.Form.cmbComm1.Items.Cast(Of String).ToList()))
                Assert.False(app.Ui(Function() app.Form.CvcButton.Visible))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub UpdateOpensThePortPickedInTheList()
        ' Both radios already report CPU 1.02 and DSP DigRxx102, so the update only checks
        ' versions and writes nothing.
        Using radio0 As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.NewMot, "DigRxx102"), radio1 As New RadioOnPort("/dev/ttyUSB1", RadioOnPort.NewMot, "DigRxx102")
            Dim picked As String
            Using app As New RunningApp()
                picked = OtherPort(app)
                ' The update goes to the port that was not selected at start, so a run that
                ' ignored the list would talk to the other radio.
                Assert.Equal("CPUもDSPも既に指定バージョンになっているため書き換え不要です", app.Update(picked))
            End Using
            Dim pickedRadio = If(picked = "/dev/ttyUSB0", radio0, radio1), defaultRadio = If(picked = "/dev/ttyUSB0", radio1, radio0)
            Assert.Contains("AL~VER -> ver 1.02", pickedRadio.Log)
            Assert.DoesNotContain(pickedRadio.Log, Function(l) l.StartsWith("PG") OrElse l.StartsWith("fw"))
            ' The radio on the unused port gets nothing past its single logged line.
            Assert.Equal(1, defaultRadio.Log.Count)
        End Using
    End Sub

    ' The one of /dev/ttyUSB0 and /dev/ttyUSB1 that the list did not select at start.
    Private Shared Function OtherPort(app As RunningApp) As String
        ' With /dev/ttyUSB0 or nothing selected, this gives /dev/ttyUSB1.
        Return app.Ui(Function() If(CStr(app.Form.cmbComm1.SelectedItem) = "/dev/ttyUSB1", "/dev/ttyUSB0", "/dev/ttyUSB1"))
    End Function

    <Fact>
    Public Sub UpdateRewritesAnOlderRadio()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot)
            Using app As New RunningApp()
                Assert.Equal("CPUを書き換えました" & vbCrLf & vbCrLf & "DSPも書き換えました", app.Update("/dev/ttyUSB0"))
            End Using
            ' The expected contents come from feeding every embedded record through the same
            ' parser.
            Dim image As New RX113_CPU()
            For Each record In Module_MOT.arMOT
                image.SetMotData(record)
            Next
            Dim sio As New serial_io With {.COMM = "/dev/ttyUSB0", .ECHO = True}
            Assert.Equal("ver 1.02", sio.SioSendData("AL~VER", 1000))
            Assert.Equal("vrDigRxx102", sio.SioSendData("AL~DSPTHRUvr", 1000))
            ' Each of the three pages is read back as 1024 bytes in hex, e.g. AL~ROMFFE00000L for
            ' E00000. Bytes that no record wrote compare as FF.
            For Each page In {&HE00000, &HF00000, &HF80000}
                Dim expected = String.Concat(Enumerable.Range(0, 1024).Select(Function(k) image(page + k).ToString("X2")))
                Assert.Equal(expected, sio.SioSendData("AL~ROMFF" & Hex(page) & "L", 3000))
            Next
            sio.SioClose()
            Dim dsp = File.ReadAllBytes(Path.Combine(radio.DumpDir, "dsp.bin"))
            Dim embedded = File.ReadAllBytes(Path.Combine(RadioOnPort.Root, "src/firmware/DigRxx102.bin"))
            ' Only the leading part of the dumped DSP data is compared, up to the embedded file's
            ' length.
            Assert.Equal(embedded, dsp.Take(embedded.Length).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub UpdateRewritesOnlyTheDspOfARadioWithCurrentCpu()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.NewMot)
            Using app As New RunningApp()
                Assert.Equal("DSPのみ書き換えました" & vbCrLf & vbCrLf & "CPUは既に指定バージョンになっているため書き換え不要です", app.Update("/dev/ttyUSB0"))
            End Using
            ' A radio with the current CPU gets no PG frames but still gets the DSP file.
            Assert.DoesNotContain(radio.Log, Function(l) l.StartsWith("PG"))
            Assert.Contains("DSP DigRxx102", radio.Log)
        End Using
    End Sub

    <Fact>
    Public Sub UpdateStopsAtARadioOfAnotherModel()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot, opts:="--model DJ-X999")
            Using app As New RunningApp()
                Assert.Equal("DJ-X100を接続してください", app.Update("/dev/ttyUSB0"))
            End Using
            ' The model check comes before any flash or pass-through command.
            Assert.DoesNotContain(radio.Log, Function(l) l.StartsWith("AL~FLASH") OrElse l.StartsWith("AL~THRU0"))
        End Using
    End Sub

    <Fact>
    Public Sub UpdateStopsAtARadioSwitchedOff()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot, opts:="--off")
            Using app As New RunningApp()
                Assert.Equal("本体の電源が入っているか確認してください", app.Update("/dev/ttyUSB0"))
            End Using
            ' Past the first log line, only the DSP query is sent, and its SLEEP reply ends the
            ' update.
            Assert.Equal({"AL~DSPTHRUvr ->   SLEEP"}, radio.Log.Skip(1).ToArray())
        End Using
    End Sub

    ' A page the radio does not answer stops the update as failed, not as rewritten.
    <Fact>
    Public Sub UpdateFailsWhenAFlashPageIsNotAnswered()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot, opts:="--mute-pg")
            Using app As New RunningApp()
                Assert.Equal("CPUの書き換えに失敗しました", app.Update("/dev/ttyUSB0"))
            End Using
            ' Exactly one PG frame is sent, and the unanswered page ends the write before any ED
            ' frame.
            Assert.Equal(1, radio.Log.Where(Function(l) l.StartsWith("PG")).Count())
            Assert.DoesNotContain("ED -> ED", radio.Log)
        End Using
    End Sub

    ' An image whose model name runs past the radio's reply is the wrong file.
    <Fact>
    Public Sub UpdateRefusesAnImageWithALongerModelName()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot)
            Using app As New RunningApp()
                ' Form1's private image is reached by reflection and changed on the UI thread
                ' through app.Ui, before the update reads it.
                Dim cpu = CType(GetType(Form1).GetField("cpu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(app.Form), RX113_CPU)
                app.Ui(Sub() cpu(&HFFFF07) = Asc("0"))
                Assert.Equal("DJ-X100のファイルを選択してください", app.Update("/dev/ttyUSB0"))
            End Using
            Assert.DoesNotContain(radio.Log, Function(l) l.StartsWith("AL~FLASH"))
        End Using
    End Sub

    ' On PD488 the CVC button writes PS key 62 over the headset port that the settings file's commBT: line picks.
    <Fact>
    Public Sub CvcButtonWritesTheHeadsetKeyOnPD488()
        ' This runs once with the radio on and once with it switched off.
        For Each off In {False, True}
            Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot, opts:=If(off, "--off", ""))
                Dim folder = Directory.CreateDirectory(Path.Combine(radio.DumpDir, "app")).FullName
                ' The settings file in the app folder points commBT: at the radio's port.
                File.WriteAllText(Path.Combine(folder, "dj-x100_updater.ini"), "commBT:/dev/ttyUSB0" & vbCrLf)
                Using app As New RunningApp(folder, "PD488")
                    ' BeginInvoke queues the click on the UI thread without blocking the test.
                    ' NextMessage then waits for the message the click raises.
                    app.Form.BeginInvoke(Sub() app.Form.CvcButton.PerformClick())
                    Assert.Equal(If(off, "失敗", "CVC書込完了"), app.NextMessage(30))
                End Using
                If off Then
                    ' Switched off, the key write is tried three times, each answered with SLEEP,
                    ' and is never read back.
                    Assert.Equal(Enumerable.Repeat("AL~PSW62,CB9AA971BC11ECCA01FF ->   SLEEP", 3), radio.Log.Skip(1))
                Else
                    ' Switched on, the write is answered OK and then read back with the same
                    ' value.
                    Assert.Equal({"AL~PSW62,CB9AA971BC11ECCA01FF -> OK", "AL~PSR62 -> CB9AA971BC11ECCA01FF"}, radio.Log.Skip(1))
                End If
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ClosingSavesThePortAndTheNextStartSelectsIt()
        Using idle As New RadioOnPort("/dev/ttyUSB0"), other As New RadioOnPort("/dev/ttyUSB1")
            Dim folder, picked As String
            Using app As New RunningApp()
                picked = OtherPort(app)
                ' The selection is changed on the UI thread so that closing the app saves it.
                app.Ui(Sub() app.Form.cmbComm1.SelectedItem = picked)
                folder = app.Folder
            End Using
            ' Closing writes a comm: line for the picked port into the settings file in the app's
            ' folder.
            Assert.Contains("comm:" & picked, File.ReadAllLines(Path.Combine(folder, "dj-x100_updater.ini")))
            Using again As New RunningApp(folder)
                ' A second start from the same folder reads that line and selects the port again.
                Assert.Equal(picked, again.Ui(Function() again.Form.cmbComm1.SelectedItem))
            End Using
        End Using
    End Sub

End Class
