Imports System.IO
Imports System.Reflection
Imports System.Text
Imports System.Threading.Tasks
Imports RX113_Flash_win7

' The hidden factory tabs' code, reached through Form1's own methods in the running program.
Public Class FactoryCodeTests

    ' Runs one of Form1's own methods on the program's thread; what it throws is returned.
    Private Shared Function Run(app As RunningApp, name As String, ParamArray args() As Object) As Object
        Return app.Ui(Function()
                          Try
                              Return GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(app.Form, args)
                          Catch ex As TargetInvocationException
                              Return ex.InnerException
                          End Try
                      End Function)
    End Function

    ' Starts one of Form1's handlers, as a click would, without waiting for it.
    Private Shared Sub Start(app As RunningApp, name As String)
        Dim handler = GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance)
        app.Form.BeginInvoke(Sub() handler.Invoke(app.Form, New Object() {app.Form, EventArgs.Empty}))
    End Sub

    ' Starts a handler that ends in a message box and returns that box's text.
    Private Shared Function Press(app As RunningApp, name As String) As String
        Start(app, name)
        Return app.NextMessage(30)
    End Function

    <Fact>
    Public Sub FileConversionsWriteBesideTheirInput()
        Using app As New RunningApp()
            ' A font list whose name ends in upper-case .TXT keeps its lines; the glyph goes to font_new.txt.
            Dim font = Path.Combine(app.Folder, "font.TXT")
            Dim glyph = {String.Join(",", Enumerable.Repeat("0xFF", 16)), String.Join(",", Enumerable.Repeat("0x00", 16))}
            File.WriteAllLines(font, glyph)
            Assert.Equal(0, Run(app, "FontConvertProc", font))
            Assert.Equal(glyph, File.ReadAllLines(font))
            Assert.Equal(1, File.ReadAllLines(Path.Combine(app.Folder, "font_new.txt")).Length)

            ' A 24-bit bitmap 10 wide pads each 30-byte row to 32; the bottom row comes first.
            Dim bmp(54 + 64 - 1) As Byte
            Encoding.ASCII.GetBytes("BM").CopyTo(bmp, 0)
            BitConverter.GetBytes(bmp.Length).CopyTo(bmp, 2)
            BitConverter.GetBytes(54).CopyTo(bmp, 10)
            BitConverter.GetBytes(10).CopyTo(bmp, 18)
            BitConverter.GetBytes(2).CopyTo(bmp, 22)
            bmp(28) = 24
            For k = 0 To 29
                bmp(54 + k) = &HFF
            Next
            bmp(84) = &H77 : bmp(85) = &H77
            Dim image = Path.Combine(app.Folder, "lcd.bmp")
            File.WriteAllBytes(image, bmp)
            Assert.Equal(False, Run(app, "ConvertBMPtoBin", image))
            Assert.Equal({"0000000000", "1110111011"}, File.ReadAllLines(Path.Combine(app.Folder, "lcd.h")))
        End Using
    End Sub

    ' The MOT and DSP histories keep the new file and at most 64 others.
    <Fact>
    Public Sub HistoriesKeepAtMost65Entries()
        Using idle As New RadioOnPort("/dev/ttyUSB0")
            Dim folder = Directory.CreateDirectory(Path.Combine(idle.DumpDir, "app")).FullName
            Dim ini = Enumerable.Range(0, 64).SelectMany(Function(k) {"dspHistory:d" & k & ".bin", "mot113history:m" & k & ".mot"}).ToList()
            ini.Add("dspHistory:d64.bin")
            ini.Add("mot113history:" & RadioOnPort.NewMot)
            File.WriteAllLines(Path.Combine(folder, "dj-x100_updater.ini"), ini)
            Using app As New RunningApp(folder)
                ' The start selects the first DSP entry; it and the 63 after it are kept.
                Assert.Equal(64, app.Ui(Function() app.Form.cmbDSP.Items.Count))
                Assert.Null(app.Ui(Function()
                                       Try
                                           app.Form.cmbMOT113.SelectedIndex = 64
                                           Return Nothing
                                       Catch ex As Exception
                                           Return ex
                                       End Try
                                   End Function))
                Assert.Equal(65, app.Ui(Function() app.Form.cmbMOT113.Items.Count))
                Assert.Equal(RadioOnPort.NewMot, app.Ui(Function() app.Form.cmbMOT113.Items(0)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub TextInputsAreCheckedBeforeUse()
        Using idle As New RadioOnPort("/dev/ttyUSB0")
            Using app As New RunningApp()
                ' Whitening takes hex digits only and says so.
                app.Ui(Sub() app.Form.txtSMS.Text = "12-34")
                Assert.Equal("フォーマットエラー", Press(app, "btnWhitening_Click"))
                ' An empty voice number counts as 0 and steps to 1, by button and by Enter.
                app.Ui(Sub() app.Form.txtBtVoiceNumber.Text = "")
                Assert.Null(Run(app, "btnBtVoice_Click", app.Form, EventArgs.Empty))
                Assert.Equal("1", app.Ui(Function() app.Form.txtBtVoiceNumber.Text))
                app.Ui(Sub() app.Form.txtBtVoiceNumber.Text = "x")
                Assert.Null(Run(app, "txtBtVoiceNumber_KeyDown", app.Form, New KeyEventArgs(Keys.Enter)))
                Assert.Equal("1", app.Ui(Function() app.Form.txtBtVoiceNumber.Text))
                ' A headset list row named with the nine-character prefix is a headset row.
                Dim list = Path.Combine(app.Folder, "hs.csv")
                File.WriteAllLines(list, {"name,version,serial,address,date", "DRARALIN-001,1,S1,A1,d"})
                Assert.Equal(0, Run(app, "CheckCsvFile", list, "S2", "A2"))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub DisplaysShowWhatWasSet()
        Using app As New RunningApp()
            ' The sound code keeps its leading zero, as the radio reads it back.
            GetType(Form1).GetField("SoundSetCode", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(app.Form, CLng(&HABCDEF1))
            Run(app, "ProgMemoryBarState", 0)
            Assert.Equal("0ABCDEF1", app.Ui(Function() app.Form.txtSoundCode.Text))
            ' STJRT puts Freq RX on the Batt row, beside its field.
            app.Ui(Sub() app.Form.rdoModelSTJRT.Checked = True)
            Run(app, "PutControlS70")
            Assert.Equal(app.Ui(Function() app.Form.txtTestFreq2.Top + 2), app.Ui(Function() app.Form.chkTestFreq2.Top))
        End Using
    End Sub

    ' An S2 record of text at addr.
    Private Shared Function Record(addr As Integer, text As String) As String
        Dim bytes = {CByte(text.Length + 4), CByte(addr >> 16), CByte((addr >> 8) And &HFF), CByte(addr And &HFF)}.Concat(Encoding.ASCII.GetBytes(text)).ToArray()
        Return "S2" & String.Concat(bytes.Select(Function(b) b.ToString("X2"))) & (255 - (bytes.Sum(Function(b) CInt(b)) And &HFF)).ToString("X2")
    End Function

    ' The flash buttons' model check: an image named longer than the radio's reply is another model.
    <Fact>
    Public Sub FlashButtonsRefuseAnImageWithALongerModelName()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot)
            Using app As New RunningApp()
                Dim cpuMot = Path.Combine(app.Folder, "cpu.mot"), r8cMot = Path.Combine(app.Folder, "r8c.mot")
                Dim lines = File.ReadAllLines(RadioOnPort.NewMot).ToList()
                lines.Insert(lines.Count - 1, Record(&HFFFF00, "DJ-X1000"))
                File.WriteAllLines(cpuMot, lines)
                File.WriteAllLines(r8cMot, {Record(&HFFC0, "DJ-X1000"), "S804000000FB"})
                app.Ui(Sub()
                           app.Form.cmbComm1.SelectedItem = "/dev/ttyUSB0"
                           app.Form.cmbMOT113.Items.Add(cpuMot)
                           app.Form.cmbMOT113.SelectedIndex = 0
                           app.Form.txtMOTx1.Text = r8cMot
                       End Sub)
                Assert.Equal("MODEL NG", Press(app, "btnFlash_Click"))
                Assert.Equal("MODEL NG", Press(app, "btnFlashX1_Click"))
            End Using
            Assert.DoesNotContain(radio.Log, Function(l) l.StartsWith("AL~FLASH"))
        End Using
    End Sub

    ' The data test's 1100-byte mode sends the whole 1150-byte packet it builds.
    <Fact>
    Public Sub DataTestSendsTheWhole1100BytePacket()
        Using link As New RadioOnPort("/dev/ttyUSB1")
            Using far As New FileStream(link.DumpDir & "/pty", FileMode.Open, FileAccess.Read)
                Using app As New RunningApp()
                    GetType(Form1).GetField("intTestMode", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(app.Form, 1)
                    app.Ui(Sub()
                               app.Form.sio2.COMM = "/dev/ttyUSB1"
                               app.Form.txtMaxDelay.Text = "3"
                               app.Form.chk1100byte.Checked = True
                               app.Form.chkSameCharacter.Checked = True
                           End Sub)
                    Assert.Null(Run(app, "Timer3_Tick", app.Form, EventArgs.Empty))
                End Using
                Dim got(2047) As Byte, n = 0
                Dim reading = Task.Run(Sub()
                                           Do While n < 1150
                                               n += far.Read(got, n, got.Length - n)
                                           Loop
                                       End Sub)
                Assert.True(reading.Wait(5000), n & " bytes came")
                Assert.Equal(1150, n)
            End Using
        End Using
    End Sub

    ' Register exports read their values in order, whatever lines come before them.
    <Fact>
    Public Sub RegisterFilesTakeTheirValuesInOrder()
        Using idle As New RadioOnPort("/dev/ttyUSB0")
            Using app As New RunningApp()
                Dim regs = Path.Combine(app.Folder, "regs.txt"), regs8 = Path.Combine(app.Folder, "regs8.txt")
                File.WriteAllLines(regs, {"header"}.Concat(Enumerable.Range(0, 44).Select(Function(k) "R" & k & vbTab & "0x" & (k * &H10000 + 1).ToString("X6"))))
                File.WriteAllLines(regs8, {"header"}.Concat(Enumerable.Range(0, 8).Select(Function(k) "R" & k & vbTab & "0x" & (k + &HAB0000).ToString("X6"))))
                app.Ui(Sub() app.Form.cmbComm1.SelectedItem = "/dev/ttyUSB0")
                Start(app, "btn2571txt2mac_Click")
                app.ChooseFile(regs)
                Assert.Equal("変換成功", app.NextMessage(30))
                Dim mac = File.ReadAllLines(Directory.GetFiles(app.Folder, "regs_*.mac").Single())
                Assert.Contains("VALUE00=1", mac)
                Assert.Contains("NAME43=R43", mac)
                Start(app, "btnLoadWrite2571_Click")
                app.ChooseFile(regs)
                Assert.Equal("書込み失敗(AL~2571H000001)", app.NextMessage(30))
                Start(app, "btnLoadWrite2485_Click")
                app.ChooseFile(regs8)
                Assert.Equal("書込み失敗(AL~2485AB0000)", app.NextMessage(30))
            End Using
        End Using
    End Sub

    ' Saving the EEPROM dump over an existing file replaces it.
    <Fact>
    Public Sub EepromDumpReplacesTheFileItIsSavedOver()
        Using app As New RunningApp()
            Dim dump = Path.Combine(app.Folder, "eeprom.txt")
            File.WriteAllText(dump, "old" & vbCrLf)
            Start(app, "btnSaveAllEEPROMtoPC_Click")
            app.ChooseFile(dump, confirm:=True)
            Assert.Equal("保存成功", app.NextMessage(30))
            Dim lines = File.ReadAllLines(dump)
            Assert.DoesNotContain("old", lines)
            Assert.Equal(1 + 4096, lines.Length)
            Assert.StartsWith("[00000] ", lines(1))
        End Using
    End Sub

    ' A headset named with the nine-character prefix is saved to the serial list.
    <Fact>
    Public Sub HeadsetSerialSaveTakesTheLongPrefix()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot)
            Dim folder = Directory.CreateDirectory(Path.Combine(radio.DumpDir, "app")).FullName
            File.WriteAllText(Path.Combine(folder, "dj-x100_updater.ini"), "commBT:/dev/ttyUSB0" & vbCrLf)
            Dim sio As New serial_io With {.COMM = "/dev/ttyUSB0", .ECHO = True}
            Assert.Equal("OK", sio.SioSendData("AL~PSW2D," & String.Concat(Encoding.ASCII.GetBytes("DRARALIN-001").Select(Function(b) b.ToString("X2"))), 1000))
            sio.SioClose()
            Dim list = Path.Combine(folder, "hs.csv")
            Using app As New RunningApp(folder)
                app.Ui(Sub()
                           app.Form.txtBTserialSaveFile.Text = list
                           app.Form.txtBTserial.Text = "001"
                           app.Form.chkIgnore2442BC.Checked = True
                       End Sub)
                Assert.StartsWith("保存成功", Press(app, "btnBTserialSave_Click"))
            End Using
            Assert.StartsWith("DRARALIN-001,,001,", File.ReadAllLines(list)(1))
        End Using
    End Sub

    ' EME83B writes the EME83B name to the headset port that commBT: picks.
    <Fact>
    Public Sub EME83BButtonWritesItsOwnName()
        Using radio As New RadioOnPort("/dev/ttyUSB0", RadioOnPort.OldMot)
            Dim folder = Directory.CreateDirectory(Path.Combine(radio.DumpDir, "app")).FullName
            File.WriteAllText(Path.Combine(folder, "dj-x100_updater.ini"), "commBT:/dev/ttyUSB0" & vbCrLf)
            Using app As New RunningApp(folder)
                Press(app, "btnEME83B_Click")
            End Using
            Assert.Contains("AL~PSW2D,414C494E434F2D656D6538336200 -> OK", radio.Log)
        End Using
    End Sub

End Class
