Imports System.Collections.Concurrent

''' <summary>E-mail, the e-mail limit, the external notifier, sounds and the errors window.</summary>
Public Class AlertTests
    Private Shared ReadOnly Reply As Net.NetworkInformation.PingReply = New Net.NetworkInformation.Ping().Send("127.0.0.1")

    ''' <summary>Gives a node a confirmed change, up after down or down after up, as PingThread
    ''' leaves it, and runs one status pass.</summary>
    Private Sub Change(host As FormHost, key As String, up As Boolean)
        ' The form's private dictionaries are reached by reflection through FormHost.Field, on the
        ' test thread, while the form's timers may be running.
        Dim nodes = host.Field(Of ConcurrentDictionary(Of String, Form1.NodeInfo))("node_concurrent_dictionary")
        Dim pings = host.Field(Of ConcurrentDictionary(Of String, Form1.ping_struct))("ping_concurrent_dictionary")
        ' The records are edited as locals and written back at the end, so the dictionaries hold
        ' the edits even when the entries are value types.
        Dim n As Form1.NodeInfo = nodes(key), p As Form1.ping_struct = pings(key)
        ' The up and down cases set mirrored values on the node and ping records, so each call
        ' reads as a change from the state the previous call left.
        n.ackstate = If(up, 11010, 0)
        n.last_confirmed_state = If(up, 1000, 0)
        p.newstate = If(up, 0, 11010)
        ' False means confirmed rather than still counting retries, which matches what PingThread
        ' leaves once a retry counter reaches its limit.
        p.transitioning = False
        p.reply = Reply
        ' The key for an answer and "!" for no answer, which is what PingThread stores in
        ' reply_address in the PingThread test.
        p.reply_address = If(up, key, "!")
        nodes(key) = n
        pings(key) = p
    End Sub

    Private Sub StatusPass(host As FormHost)
        ' The private tick handler is called directly with no sender and empty arguments, so one
        ' pass runs at once instead of waiting up to the 500 ms StatusTimer interval.
        host.Private_("StatusTimer_Tick", Nothing, EventArgs.Empty)
    End Sub

    Private Function Nodes(ParamArray labels() As String) As String
        ' Every diagram here starts with "version 10.2", so the control bits on the labels are
        ' read.
        Return WriteDiagram({"version 10.2"}.Concat(labels).ToArray())
    End Function

    <Fact>
    Public Sub EmailAlertOnConfirmedDownAndUp()
        QuickSettings()
        ' SmtpServer writes the e-mail settings after QuickSettings cleared ToEmail, and both come
        ' before FormHost because the form reads its settings when it opens.
        Using smtp As New SmtpServer(), ns As New NamespaceHost()
            ' Both labels use object number 1, so the object label names the ip node "Far" in the
            ' mail text.
            Setting("File", Nodes(Label(NamespaceHost.Address, 1, "ip"), Label("Far", 1, "object")))
            ns.Up()
            Using host As New FormHost()
                host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
                ' Waiting for the initial Up before taking the host down makes Down a change,
                ' which is what sends mail.
                Assert.True(host.WaitFor(Function() host.Log().Contains("initial state is Up.")))
                ns.Down()
                ' The Down body shows the bare address, while the Up body below shows "Reply
                ' from".
                Assert.Contains("Node Far (10.200.0.2) changed state to Down, Request Timed Out.", smtp.WaitForSubject("Node Down"))
                ns.Up()
                Assert.Contains("Node Far (Reply from 10.200.0.2) changed state to up.", smtp.WaitForSubject("Node Up"))
                ' Two mails only, so the initial state sent none.
                Assert.Equal(2, smtp.Messages().Length)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MailRulesSubjectLimitAndControlBits()
        QuickSettings()
        Setting("MaxEmails", "2")
        ' With MaxEmails 2, a third mail in the period is held back, and the period is the count
        ' of EmailLimitTimer ticks noted below.
        Setting("MaxEmailTimePeriod", "1")
        ' No object labels, so every node is named "!". The bits "8" and "12" (8 plus 4) drive the
        ' last block.
        Setting("File", Nodes(Label("127.0.0.11", 1, "ip"), Label("127.0.0.12", 2, "ip"), Label("127.0.0.13", 3, "ip", "8"),
                              Label("127.0.0.14", 4, "ip", "12")))
        ' Run is never pressed, so only Change and StatusPass move these nodes.
        Using smtp As New SmtpServer(), host As New FormHost()
            Change(host, "127.0.0.11", False)
            Change(host, "127.0.0.12", False)
            ' Two downs in one pass make a single mail with the plural subject.
            StatusPass(host)
            Assert.Contains("Node ! (127.0.0.12) changed state to Down", smtp.WaitForSubject("Nodes Down"))
            Change(host, "127.0.0.11", True)
            Change(host, "127.0.0.12", False)
            StatusPass(host)
            ' An up and a down in one pass make the mixed subject. This second mail reaches the
            ' limit of 2, and its body marks .11 as the one at the limit.
            Dim mail As String = smtp.WaitForSubject("Nodes changed state")
            Assert.Contains("Email for limit reached for Node ! (Reply from 127.0.0.11)", mail)
            Change(host, "127.0.0.11", True)
            StatusPass(host)
            ' Over the limit, the change is only logged.
            Assert.Contains("Email limit reached for Node ! (Reply from 127.0.0.11)", host.Log())
            Assert.Equal(2, smtp.Messages().Length)
            ' EmailLimitTimer clears the counters once MaxEmailTimePeriod minutes have ticked
            host.Ui(Sub() host.Form.EmailLimitTimer.Interval = 100)
            ' After the interval drops to 100 ms, the one-second sleep leaves room for several
            ' ticks, enough to clear a period of 1, so the next change mails again.
            Change(host, "127.0.0.11", True)
            Thread.Sleep(1000)
            StatusPass(host)
            Assert.Contains("Node ! (Reply from 127.0.0.11) changed state to up.", smtp.WaitForSubject("Node Up"))
            ' bit 8: no mail, with a log line; with bit 4 as well, no log line either
            Change(host, "127.0.0.13", False)
            Change(host, "127.0.0.14", False)
            StatusPass(host)
            Assert.Contains("Email alerts are disabled for Node ! (127.0.0.13)", host.Log())
            Assert.DoesNotContain("127.0.0.14", host.Log())
            ' Still three, so neither .13 nor .14 sent mail.
            Assert.Equal(3, smtp.Messages().Length)
        End Using
    End Sub

    <Fact>
    Public Sub SetupTestEmailReportsEachCase()
        QuickSettings()
        Using smtp As New SmtpServer(), host As New FormHost()
            host.ClickLater(host.Form.SetupToolStripMenuItem)
            Dim setup As SetupFrm = DirectCast(host.OpenForm("SetupFrm"), SetupFrm)
            ' The send path answers with a modal box, so the click is queued. MessageBoxText then
            ' reads the box and closes it before the next step.
            host.ClickLater(setup.EmailTestBtn)
            Assert.Equal("Test email sent.", host.MessageBoxText())
            Assert.Contains("Test Email From NNMonitor", smtp.WaitForSubject("Test Email"))
            host.Ui(Sub() setup.EmailAddrTxt.Text = "")
            host.ClickLater(setup.EmailTestBtn)
            Assert.Equal("No to-email address set.", host.MessageBoxText())
            host.Ui(Sub() setup.EmailAddrTxt.Text = "ops.example.test")
            host.ClickLater(setup.EmailTestBtn)
            Assert.Equal("Invalid to-Email address.", host.MessageBoxText())
            host.Ui(Sub() setup.EmailAddrTxt.Text = "ops@example.test")
            host.Ui(Sub() setup.EmailServerPortTxt.Text = "1")
            ' Nothing listens on port 1. The failure shows no modal box here, so Press can wait on
            ' it, and the error goes to the errors window list instead.
            host.Press(setup.EmailTestBtn)
            Assert.Contains("SendEmail() error", host.Ui(Function() NNMonitor.My.MyProject.Forms.AsyncMsgFrm.AsyncMsgLst.Items(0).ToString))
            ' Closing the dialog leaves only Form1 open for the host to close on Dispose.
            host.Press(setup.CancelBtn)
        End Using
    End Sub

    <Fact>
    Public Sub SendEmailFailsWith99OnABadAddressOrAnUnknownSocketOption()
        QuickSettings()
        Using smtp As New SmtpServer(), host As New FormHost()
            ' The comma separates recipients, and one bad address fails the whole call with 99.
            ' The same 99 comes from the socket option 3 on the next line.
            Assert.Equal(99, host.Ui(Function() Module1.SendEmail("s", "b", "ops@example.test,ops@@example", "nnmon@example.test", "127.0.0.1", smtp.Port, "nnmon", "secret", 0)))
            Assert.Equal(99, host.Ui(Function() Module1.SendEmail("s", "b", "ops@example.test", "nnmon@example.test", "127.0.0.1", smtp.Port, "nnmon", "secret", 3)))
            Assert.Equal(0, host.Ui(Function() Module1.SendEmail("s", "b", "ops@example.test", "nnmon@example.test", "127.0.0.1", smtp.Port, "nnmon", "secret", 0)))
            ' One entry for each failed call and none for the success.
            Assert.Equal(2, host.Ui(Function() NNMonitor.My.MyProject.Forms.AsyncMsgFrm.AsyncMsgLst.Items.Count))
        End Using
    End Sub

    <Fact>
    Public Sub ExternalNotifierRunsInsteadOfSmtpWithItsValuesFilledIn()
        QuickSettings()
        Setting("NotifyExecutable", "/bin/echo")
        ' The quotes keep the subject and body as single arguments to echo, and the other
        ' placeholders are filled from the settings.
        Setting("NotifyArgument", """$subject"" ""$body"" $recipients $fromaddr $server $port")
        Setting("NotifyLog", "True")
        Setting("ToEmail", "ops@example.test")
        Setting("FromEmail", "nnmon@example.test")
        Setting("EmailServer", "127.0.0.1")
        ' Port 1 has no server, so mail can only succeed here through the notifier.
        Setting("EmailPort", "1")
        ' In VB this is the name Far"s, which checks that a quote inside a value survives the
        ' notifier's command line.
        Setting("File", Nodes(Label("127.0.0.21", 1, "ip"), Label("Far""s", 1, "object")))
        Using host As New FormHost()
            Change(host, "127.0.0.21", False)
            StatusPass(host)
            Dim log As String = host.Log()
            Assert.Contains("Node Down ", log)
            Assert.Contains(" Node Far""s (127.0.0.21) changed state to Down, Request Timed Out.", log)
            Assert.Contains("ops@example.test nnmon@example.test 127.0.0.1 1", log)
            ' An empty errors list shows the notifier run counted as success.
            Assert.Equal(0, host.Ui(Function() NNMonitor.My.MyProject.Forms.AsyncMsgFrm.AsyncMsgLst.Items.Count))
            ' a notifier that writes more errors than a pipe holds before its output
            Dim noisy As String = Path.GetTempFileName()
            ' The script writes 100000 bytes to standard error before it writes its one line of
            ' standard output.
            File.WriteAllText(noisy, "yes | head -c 100000 >&2; echo ""sent $1""")
            Module1.notify_executable = "/bin/sh"
            ' The fields are set directly, bypassing settings. The script's $1 receives the
            ' filled-in subject.
            Module1.notify_argument = noisy & " $subject"
            Assert.Equal(0, host.Ui(Function() Module1.SendEmail("Loud", "b", "ops@example.test", "nnmon@example.test", "127.0.0.1", 1, "", "", 0)))
            ' The call returns and the later stdout line reaches the log, so the error output did
            ' not hold up the run.
            Assert.Contains("sent Loud", host.Log())
        End Using
    End Sub

    <Fact>
    Public Sub SoundPlaysOnAChangeUnlessBitTwoMutedOrMissing()
        QuickSettings()
        Dim played As String = Path.GetTempFileName()
        ' The player writes each path it plays to this file, one per line.
        setenv("WINMM_LOG", played, 1)
        Setting("File", Nodes(Label("127.0.0.31", 1, "ip"), Label("127.0.0.32", 2, "ip", "2")))
        ' Absolute, as on Windows: with a backslash first (MONO_IOMAP=all finds it)
        Dim wav As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Down.wav").Replace("/", "\")
        Setting("DownWav", wav)
        Try
            Using host As New FormHost()
                Change(host, "127.0.0.31", False)
                StatusPass(host)
                ' The path is played exactly as configured, and only once.
                Assert.Equal({wav}, File.ReadAllLines(played))
                Change(host, "127.0.0.32", False)
                StatusPass(host)
                ' "soundoff" arrives as editor messages and clears Module1.sound_enabled, which
                ' the next change obeys.
                host.FromEditor("soundoff")
                Assert.True(host.WaitFor(Function() Not Module1.sound_enabled))
                Change(host, "127.0.0.31", False)
                StatusPass(host)
                Assert.Equal(1, File.ReadAllLines(played).Length)
                host.FromEditor("soundon")
                Assert.True(host.WaitFor(Function() Module1.sound_enabled))
                Dim n = host.Field(Of ConcurrentDictionary(Of String, Form1.NodeInfo))("node_concurrent_dictionary")
                Dim node As Form1.NodeInfo = n("127.0.0.31")
                ' A node's own down_wav overrides the setting. A missing file is logged, not
                ' played.
                node.down_wav = "/nowhere/Down.wav"
                n("127.0.0.31") = node
                Change(host, "127.0.0.31", False)
                StatusPass(host)
                Assert.Contains("File does not exist: /nowhere/Down.wav", host.Log())
                ' Setup's Test buttons play the files named in their boxes
                host.ClickLater(host.Form.SetupToolStripMenuItem)
                Dim setup As SetupFrm = DirectCast(host.OpenForm("SetupFrm"), SetupFrm)
                ' This replaces every "Down" in the full path, so it names Up.wav only when "Down"
                ' appears just in the file name.
                host.Ui(Sub() setup.UpWavTxt.Text = wav.Replace("Down", "Up"))
                host.Press(setup.TestWavUpBtn)
                host.Press(setup.CancelBtn)
                Assert.Equal(wav.Replace("Down", "Up"), File.ReadAllLines(played).Last())
            End Using
        Finally
            ' Resetting in Finally keeps later tests from appending to this temporary file.
            setenv("WINMM_LOG", "/dev/null", 1)
        End Try
    End Sub

    <Fact>
    Public Sub ErrorsWindowListsCopiesAndCloses()
        QuickSettings()
        Using host As New FormHost()
            ' Each message adds a list line and shows the window.
            host.Ui(Sub() Module1.AsyncMsgbox("first error"))
            host.Ui(Sub() Module1.AsyncMsgbox("second error"))
            Dim errors As AsyncMsgFrm = host.Ui(Function() NNMonitor.My.MyProject.Forms.AsyncMsgFrm)
            Assert.True(host.Ui(Function() errors.Visible))
            host.Ui(Sub() errors.CopyAllBtn.PerformClick())
            ' Copy All ends every item with a newline, the last one included.
            Assert.Equal("first error" & Environment.NewLine & "second error" & Environment.NewLine, host.Ui(Function() Clipboard.GetText()))
            host.Ui(Sub() errors.AsyncMsgLst.SelectedIndex = 1)
            ' The private KeyPress handler is called with Chr(3), the Ctrl+C character, and it
            ' copies only the selected item.
            host.Ui(Sub() GetType(AsyncMsgFrm).GetMethod("AsyncMsgLst_KeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(errors, {errors.AsyncMsgLst, New KeyPressEventArgs(Chr(3))}))
            Assert.Equal("second error" & Environment.NewLine, host.Ui(Function() Clipboard.GetText()))
            host.Ui(Sub() errors.OkBtn.PerformClick())
            Assert.False(host.Ui(Function() errors.Visible))
            ' OK hides the window and clears its list, so later messages start from empty.
            Assert.Equal(0, host.Ui(Function() errors.AsyncMsgLst.Items.Count))
        End Using
    End Sub
End Class
