Imports System.Diagnostics
Imports System.IO
Imports System.Reflection
Imports System.Threading
Imports RX113_Flash_win7

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' A radio stand-in (stubs/radio) on a pty pair whose near end is linked as port; with no .mot, the
' port is there and nobody answers.
Friend Class RadioOnPort
    Implements IDisposable

    Public Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    Public Shared ReadOnly OldMot As String = Path.Combine(Root, "stubs/radio/firmware/X100_old.mot")
    Public Shared ReadOnly NewMot As String = Path.Combine(Root, "src/firmware/X100.mot")
    Public ReadOnly DumpDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "rt_" & Guid.NewGuid.ToString("N"))).FullName
    Private ReadOnly lines As New List(Of String)
    Private ReadOnly procs As New List(Of Process)
    Private ReadOnly port As String

    Public Sub New(port As String, Optional mot As String = Nothing, Optional dsp As String = "DigRxx101", Optional opts As String = "")
        Me.port = port
        Dim far As String = DumpDir & "/pty"
        Start("socat", "pty,raw,echo=0,link=" & far & " pty,raw,echo=0,link=" & port)
        WaitFor(Function() File.Exists(port) AndAlso File.Exists(far), 5)
        If mot Is Nothing Then Return
        Start("mono", String.Join(" ", Path.Combine(Root, "stubs/radio/bin/Release/Radio.exe"), far, mot, dsp, "--dump", DumpDir, opts))
        WaitFor(Function() Log.Count > 0, 10)
    End Sub

    ' What the stand-in printed: one line an exchange.
    Public ReadOnly Property Log As List(Of String)
        Get
            SyncLock lines
                Return New List(Of String)(lines)
            End SyncLock
        End Get
    End Property

    Private Sub Start(file As String, args As String)
        Dim p As New Process With {.StartInfo = New ProcessStartInfo(file, args) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}}
        AddHandler p.OutputDataReceived, Sub(s, e)
                                             If e.Data IsNot Nothing Then SyncLock lines : lines.Add(e.Data) : End SyncLock
                                         End Sub
        p.Start()
        p.BeginOutputReadLine()
        procs.Add(p)
    End Sub

    Public Shared Sub WaitFor(cond As Func(Of Boolean), seconds As Integer)
        Dim sw = Stopwatch.StartNew()
        Do Until cond()
            If sw.Elapsed.TotalSeconds > seconds Then Throw New TimeoutException()
            Thread.Sleep(50)
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each p In Enumerable.Reverse(procs)
            Try
                p.Kill()
                p.WaitForExit()
            Catch
            End Try
        Next
        File.Delete(port)
    End Sub
End Class

' The program as its start runs it (My.MyApplication, whose main form is Form1's default instance),
' on a thread of its own in a fresh working folder; the test reads and closes its message boxes.
Friend Class RunningApp
    Implements IDisposable

    Public ReadOnly Form As Form1
    Public ReadOnly Folder As String
    Private ReadOnly uiThread As Thread
    Private Shared ReadOnly started As New List(Of WeakReference)

    Private Declare Function unshare Lib "libc" (flags As Integer) As Integer
    Private Declare Function sethostname Lib "libc" (name As String, length As IntPtr) As Integer

    ' With machineName, the program's thread alone gets a host name of its own (a new UTS namespace).
    Public Sub New(Optional folder As String = Nothing, Optional machineName As String = Nothing)
        Me.Folder = If(folder, Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "app_" & Guid.NewGuid.ToString("N"))).FullName)
        Environment.CurrentDirectory = Me.Folder
        ' The X display is opened first, under the host name its cookie was made for.
        Dim display = SystemInformation.PrimaryMonitorSize
        uiThread = New Thread(Sub()
                                  If machineName IsNot Nothing AndAlso (unshare(&H4000000) <> 0 OrElse sethostname(machineName, New IntPtr(machineName.Length)) <> 0) Then Return
                                  RX113_Flash_win7.My.MyApplication.Main(New String() {})
                              End Sub)
        uiThread.SetApartmentState(ApartmentState.STA)
        ' A program stuck in a modal box fails its test and does not keep the runner from ending.
        uiThread.IsBackground = True
        uiThread.Start()
        Dim found As Form1 = Nothing
        RadioOnPort.WaitFor(Function()
                                Try
                                    found = Application.OpenForms.OfType(Of Form1).FirstOrDefault(Function(f) Not started.Any(Function(w) w.Target Is f) AndAlso f.Visible AndAlso f.Text.StartsWith("DJ-X100"))
                                Catch ex As InvalidOperationException
                                End Try
                                Return found IsNot Nothing
                            End Function, 60)
        Form = found
        started.Add(New WeakReference(Form))
        Ui(Function() Form.Visible)
    End Sub

    ' Runs f on the program's thread; a program that stops answering fails the test instead of hanging it.
    Public Function Ui(Of T)(f As Func(Of T)) As T
        Dim pending = Form.BeginInvoke(f)
        If Not pending.AsyncWaitHandle.WaitOne(30000) Then Throw New TimeoutException("the program does not answer")
        Return CType(Form.EndInvoke(pending), T)
    End Function

    Public Sub Ui(a As Action)
        Ui(Function()
               a()
               Return True
           End Function)
    End Sub

    ' Presses the update button as a user would and returns the message box that ends it.
    Public Function Update(Optional port As String = Nothing) As String
        Form.BeginInvoke(Sub()
                             If port IsNot Nothing Then Form.cmbComm1.SelectedItem = port
                             Form.btnCPUandDSPupdate.PerformClick()
                         End Sub)
        Return NextMessage(120)
    End Function

    ' Answers the program's open or save dialog with path, as a user typing it and pressing the
    ' dialog's button; confirm also says OK to replacing an existing file.
    Public Sub ChooseFile(path As String, Optional confirm As Boolean = False)
        Dim dialog = WaitForForm("DialogForm", 30)
        ' The click is not waited for: a confirmation box may hold it.
        Form.BeginInvoke(Sub()
                             dialog.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
                             dialog.Controls.OfType(Of Button).First(Function(b) b.Text = "Open" OrElse b.Text = "Save").PerformClick()
                         End Sub)
        If Not confirm Then Return
        Dim box = WaitForForm("MessageBoxForm", 10)
        Form.BeginInvoke(Sub() box.Controls.OfType(Of Button).First(Function(b) b.Text = "OK").PerformClick())
        RadioOnPort.WaitFor(Function() Ui(Function() Not box.Visible), 10)
    End Sub

    ' The first visible form of the program whose class (Mono's own) is named typeName.
    Private Function WaitForForm(typeName As String, seconds As Integer) As Form
        Dim found As Form = Nothing
        RadioOnPort.WaitFor(Function()
                                found = Ui(Function() Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Visible AndAlso f.GetType().Name = typeName))
                                Return found IsNot Nothing
                            End Function, seconds)
        Return found
    End Function

    Public Function NextMessage(seconds As Integer) As String
        Dim box = WaitForForm("MessageBoxForm", seconds)
        Dim text = CStr(box.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
        Ui(Sub() box.Close())
        ' Until its modal loop has ended, the box would keep the program from closing.
        RadioOnPort.WaitFor(Function() Ui(Function() Not box.Visible), 10)
        Return text
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' A close asked for while a message box's modal loop is still ending can be lost, so it is asked again.
        Dim sw = Stopwatch.StartNew()
        Do While uiThread.IsAlive AndAlso sw.Elapsed.TotalSeconds < 30
            Try
                Form.BeginInvoke(Sub() Form.Close())
            Catch ex As InvalidOperationException
            End Try
            uiThread.Join(2000)
        Loop
        If uiThread.IsAlive Then uiThread.Abort()
        ' Its flash images are freed now, not in the middle of the next test's exchanges.
        GC.Collect()
    End Sub
End Class
