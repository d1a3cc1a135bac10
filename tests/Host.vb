Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs Form1 as the program does: made through My.Forms on one thread that runs its message loop,
''' so its timers tick and Module1's calls to Form1 reach it. A test acts on it there through Ui.
''' </summary>
Public Class FormHost
    Implements IDisposable
    Public Form As Form1
    Private ReadOnly loopThread As Thread
    ' Work for the form's thread, taken by a timer there, so that it also runs under a modal dialog.
    Private ReadOnly work As New Concurrent.ConcurrentQueue(Of Action)

    Public Sub New()
        Dim shown As New ManualResetEventSlim()
        loopThread = New Thread(Sub()
                                    Form = NNMonitor.My.MyProject.Forms.Form1
                                    AddHandler Form.Shown, Sub() shown.Set()
                                    Dim pump As New System.Windows.Forms.Timer With {.Interval = 50}
                                    AddHandler pump.Tick, Sub()
                                                              Dim a As Action = Nothing
                                                              While work.TryDequeue(a)
                                                                  a()
                                                              End While
                                                          End Sub
                                    pump.Start()
                                    Application.Run(Form)
                                End Sub)
        loopThread.IsBackground = True
        loopThread.SetApartmentState(ApartmentState.STA)
        loopThread.Start()
        Assert.True(shown.Wait(30000), "Form1 did not open")
    End Sub

    Public Function Ui(Of T)(f As Func(Of T)) As T
        If Thread.CurrentThread Is loopThread Then Return f()
        Dim result As T, failure As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        work.Enqueue(Sub()
                         Try
                             result = f()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             done.Set()
                         End Try
                     End Sub)
        Assert.True(done.Wait(60000), "Form1 did not answer (a message box left open?)")
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Return result
    End Function

    Public Sub Ui(a As Action)
        Ui(Function()
               a()
               Return True
           End Function)
    End Sub

    ''' <summary>Waits for a condition read on the form's thread, while the form runs.</summary>
    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Return Helpers.WaitFor(Function() Ui(condition), seconds)
    End Function

    Public Function Cell(row As Integer, col As Integer) As DataGridViewCell
        Return Ui(Function() Form.DataGridView1.Rows(row).Cells(col))
    End Function

    Public Function CellColour(row As Integer, col As Integer) As Color
        Return Ui(Function() Form.DataGridView1.Rows(row).Cells(col).Style.BackColor)
    End Function

    Public Function Log() As String
        Return Ui(Function() String.Join(vbLf, Form.LoggLst.Items.Cast(Of String)))
    End Function

    ''' <summary>A private field of Form1, such as its node dictionaries.</summary>
    Public Function Field(Of T)(name As String) As T
        Return DirectCast(GetType(Form1).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Form), T)
    End Function

    ''' <summary>A private method of Form1, such as an event handler, called on the form's thread.</summary>
    Public Function Private_(name As String, ParamArray args() As Object) As Object
        Return Ui(Function() GetType(Form1).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Form, args))
    End Function

    ''' <summary>Clicks without waiting, for a click that opens a modal dialog.</summary>
    Public Sub ClickLater(item As Object)
        Ui(Sub()
               Dim once As New System.Windows.Forms.Timer With {.Interval = 1}
               AddHandler once.Tick, Sub()
                                         once.Stop()
                                         If TypeOf item Is Button Then Click(DirectCast(item, Button)) Else item.PerformClick()
                                     End Sub
               once.Start()
           End Sub)
    End Sub

    ''' <summary>Clicks a button of a dialog, as the mouse does, wherever it is on the dialog.</summary>
    Public Sub Press(button As Button)
        Ui(Sub() Click(button))
    End Sub

    Private Sub Click(button As Button)
        GetType(Button).GetMethod("OnClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(button, {EventArgs.Empty})
    End Sub

    ''' <summary>Waits for an open form of this type, such as SetupFrm or a message box.</summary>
    Public Function OpenForm(typeName As String) As Form
        Dim found As Form = Nothing
        Assert.True(WaitFor(Function()
                                found = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = typeName AndAlso f.Visible)
                                Return found IsNot Nothing
                            End Function), typeName & " did not open")
        Return found
    End Function

    ''' <summary>Closes the message box that is open and returns its text.</summary>
    Public Function MessageBoxText() As String
        Dim box As Form = Nothing
        Assert.True(WaitFor(Function()
                                box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name = "MessageBoxForm" AndAlso f.Visible AndAlso Not closedBoxes.Contains(f))
                                Return box IsNot Nothing
                            End Function), "no message box")
        closedBoxes.Add(box)
        Dim text As String = CStr(box.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
        Ui(Sub() box.Close())
        Return text
    End Function
    Private ReadOnly closedBoxes As New HashSet(Of Form)

    ''' <summary>Hands a string to Form1 as the editor's messages reach it: one message 1024 a
    ''' character to WndProc, then a 0.</summary>
    Public Sub FromEditor(text As String)
        Ui(Sub()
               Dim wndProc As MethodInfo = GetType(Form1).GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance)
               For Each ch As Char In text & Chr(0)
                   wndProc.Invoke(Form, {Message.Create(Form.Handle, 1024, IntPtr.Zero, New IntPtr(Asc(ch)))})
               Next
           End Sub)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not Form.IsDisposed Then work.Enqueue(AddressOf Form.Close)
        loopThread.Join(30000)
    End Sub
End Class

''' <summary>
''' A test host that does not answer until Up: 10.200.0.2 in a network namespace of its own, behind
''' a veth pair whose outer end is 10.200.0.1. Needs root and iproute2.
''' </summary>
Public Class NamespaceHost
    Implements IDisposable
    Public Const Address As String = "10.200.0.2"

    Public Sub New()
        Sh("ip netns del nnmontest 2>/dev/null; ip netns add nnmontest && ip link add nnm0 type veth peer name nnm1 && " &
           "ip link set nnm1 netns nnmontest && ip addr add 10.200.0.1/24 dev nnm0 && ip link set nnm0 up")
    End Sub

    Public Sub Up()
        Sh("ip netns exec nnmontest sh -c 'ip addr replace 10.200.0.2/24 dev nnm1 && ip link set nnm1 up && ip link set lo up'")
    End Sub

    Public Sub Down()
        Sh("ip netns exec nnmontest ip link set nnm1 down")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Sh("ip netns del nnmontest")
    End Sub
End Class

''' <summary>The editor stand-in started with no arguments: it prints its handle, then each string it receives.</summary>
Public Class EditorListener
    Implements IDisposable
    Private ReadOnly editor As Process
    Private ReadOnly received As New List(Of String)
    Public ReadOnly Handle As String

    Public Sub New()
        editor = Process.Start(New ProcessStartInfo(Netpad) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        AddHandler editor.OutputDataReceived, Sub(s, e)
                                                  If e.Data IsNot Nothing Then SyncLock received : received.Add(e.Data) : End SyncLock
                                              End Sub
        editor.BeginOutputReadLine()
        Assert.True(WaitFor(Function() Lines().Length > 0), "the editor stand-in printed no handle")
        Handle = Lines()(0)
    End Sub

    Public Function Lines() As String()
        SyncLock received
            Return received.ToArray()
        End SyncLock
    End Function

    Public Function WaitForLine(line As String) As Boolean
        Assert.True(WaitFor(Function() Lines().Contains(line)), line & " not among: " & String.Join(" | ", Lines()))
        Return True
    End Function

    Public Function Ended() As Boolean
        Return editor.WaitForExit(5000)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If Not editor.HasExited Then editor.Kill()
    End Sub
End Class

''' <summary>
''' The SMTP server launcher in stubs/ (Debian's aiosmtpd) on a free port, and NNMonitor's e-mail
''' settings pointed at it.
''' </summary>
Public Class SmtpServer
    Implements IDisposable
    Public ReadOnly Port As Integer
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
    Private ReadOnly server As Process

    Public Sub New()
        Dim free As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        free.Start()
        Port = DirectCast(free.LocalEndpoint, Net.IPEndPoint).Port
        free.Stop()
        server = Process.Start(New ProcessStartInfo("/usr/bin/python3", String.Join(" ", Path.Combine(Root, "stubs", "smtpd.py"), Port, "nnmon", "secret", folder)) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Assert.StartsWith("listening", server.StandardOutput.ReadLine())
        For Each kv In {({"EmailServer", "127.0.0.1"}), ({"EmailPort", CStr(Port)}), ({"EmailUsername", "nnmon"}), ({"EmailPassword", "secret"}),
                        ({"SecureSocketOptions", "0"}), ({"ToEmail", "ops@example.test"}), ({"FromEmail", "nnmon@example.test"})}
            Setting(kv(0), kv(1))
        Next
    End Sub

    ''' <summary>Each message received, oldest first, as its text.</summary>
    Public Function Messages() As String()
        Dim inbox As String = Path.Combine(folder, "new")
        If Not Directory.Exists(inbox) Then Return {}
        Return New DirectoryInfo(inbox).GetFiles().OrderBy(Function(f) f.LastWriteTimeUtc).Select(Function(f) File.ReadAllText(f.FullName)).ToArray()
    End Function

    Public Function WaitForSubject(subject As String) As String
        Dim found As String = Nothing
        Assert.True(WaitFor(Function()
                                found = Messages().LastOrDefault(Function(m) m.Contains("Subject: " & subject & vbCrLf) OrElse m.Contains("Subject: " & subject & vbLf))
                                Return found IsNot Nothing
                            End Function), "no mail """ & subject & """ among " & Messages().Length)
        Return found
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
    End Sub
End Class

Public Module Helpers
    ' The stand-ins read WINMM_LOG and BROWSER_LOG from the native environment, which Mono's
    ' Environment.SetEnvironmentVariable does not change.
    Public Declare Function setenv Lib "libc" (name As String, value As String, overwrite As Integer) As Integer

    Public ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."))
    Public ReadOnly Example As String = Path.Combine(Root, "example.ndg")
    Public ReadOnly Netpad As String = Path.Combine(Root, "stubs", "netpad")

    Public Sub Sh(command As String)
        Using p As Process = Process.Start(New ProcessStartInfo("/bin/sh", "-c """ & command & """") With {.UseShellExecute = False})
            p.WaitForExit()
        End Using
    End Sub

    ''' <summary>A label line laid out as the editor writes it: token 5 the text, 13 the object
    ''' number, 14 the label type, 26 the control bits.</summary>
    Public Function Label(text As String, objectNo As Integer, kind As String, Optional bits As String = "0") As String
        Return "label 100 100 8 " & text & " Arial 8 0 black=0 ! ! ! " & objectNo & " " & kind & " 80 center 0 0 1 ! ! ! ! ! ! " & bits
    End Function

    Public Function WriteDiagram(ParamArray lines() As String) As String
        Dim f As String = Path.GetTempFileName()
        File.WriteAllLines(f, lines)
        Return f
    End Function

    Public Sub Setting(name As String, value As String)
        SaveSetting("nnmon", "User Preferences", name, value)
    End Sub

    ''' <summary>Settings for a quick run: every tick pings, one retry each way, short timeouts, no
    ''' file to reopen, no log file, no mail.</summary>
    Public Sub QuickSettings()
        For Each kv In {({"FastPingInterval", "1000"}), ({"PingInterval", "1000"}), ({"DownRetries", "1"}), ({"UpRetries", "1"}),
                        ({"Timeout", "500"}), ({"File", ""}), ({"LogFile", ""}), ({"ToEmail", ""}), ({"Width", "800"}),
                        ({"Height", "600"}), ({"GridColWidth", "100"}), ({"GridRowHeight", "50"}), ({"NotifyExecutable", ""}),
                        ({"MaxEmails", "10"}), ({"MaxEmailTimePeriod", "60"}), ({"DownWav", "Down.wav"}), ({"UpWav", "Up.wav"}),
                        ({"ShowIP", "True"}), ({"ShowNames", "True"}), ({"ShowReply", "True"}), ({"FlashTime", "20"})}
            Setting(kv(0), kv(1))
        Next
        SaveSetting("netpadpro", "User Preferences", "SoundOn", "True")
    End Sub

    ''' <summary>Starts NNMonitor.exe under Mono with these arguments, as the README's start command does.</summary>
    Public Function StartProgram(arguments As String) As Process
        Dim exe As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "NNMonitor.exe")
        Return Process.Start(New ProcessStartInfo("mono", """" & exe & """ " & arguments) With {.UseShellExecute = False})
    End Function

    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim deadline As Date = Date.Now.AddSeconds(seconds)
        Do
            If condition() Then Return True
            Thread.Sleep(100)
        Loop While Date.Now < deadline
        Return False
    End Function

    Public Function WaitForText(file As String, text As String, Optional seconds As Integer = 30) As Boolean
        Return WaitFor(Function() IO.File.Exists(file) AndAlso IO.File.ReadAllText(file).Contains(text), seconds)
    End Function
End Module
