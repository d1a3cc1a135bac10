Imports System.Collections.Concurrent

''' <summary>Start, command line, opening a diagram, Run / Stop and Exit, and the rules under them.</summary>
Public Class DiagramTests

    <Fact>
    Public Sub StartReadsSettingsAndExitFromMenuOrToolbarSavesBounds()
        QuickSettings()
        Setting("FastPingInterval", "1500")
        Using host As New FormHost()
            Assert.Equal(1500, host.Ui(Function() host.Form.PingTimer.Interval))
            ' The status interval stays 500 ms whatever the ping setting is.
            Assert.Equal(500, host.Ui(Function() host.Form.StatusTimer.Interval))
            host.Ui(Sub() host.Form.Width = 640)
            ' Exit saves the bounds. The setting is read only after Using has closed the host.
            host.Ui(Sub() host.Form.ExitToolStripMenuItem.PerformClick())
        End Using
        Assert.Equal("640", GetSetting("nnmon", "User Preferences", "Width"))
        ' Resetting Width to 800 keeps the next check from passing on the 640 saved above.
        QuickSettings()
        Using host As New FormHost()
            host.Ui(Sub() host.Form.Width = 720)
            host.Ui(Sub() host.Form.ExitToolStripButton1.PerformClick())
        End Using
        Assert.Equal("720", GetSetting("nnmon", "User Preferences", "Width"))
    End Sub

    <Fact>
    Public Sub CommandLineOpensRunsAndLogsThenReopensTheLastFile()
        QuickSettings()
        Dim log1 As String = Path.GetTempFileName(), log2 As String = Path.GetTempFileName()
        ' A separate program run: "file:" opens the diagram, "run" starts pinging and "log:" names
        ' the log file.
        Using p As Process = StartProgram("file:" & Example & " run log:" & log1)
            Try
                Assert.True(WaitForText(log1, "Node Loopback Two (Reply from 127.0.0.2) initial state is Up."))
            Finally
                ' The program keeps running, so it is killed whether or not the text arrived.
                p.Kill()
            End Try
        End Using
        ' No "file:" is given and QuickSettings cleared File before the first run, so this passes
        ' only if that run stored the diagram it opened.
        Using p As Process = StartProgram("run min log:" & log2)
            Try
                Assert.True(WaitForText(log2, "Node Loopback One (Reply from 127.0.0.1) initial state is Up."))
            Finally
                p.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub OpenDiagramGivesOneNamedCellPerAddressInColumnsThatFit()
        QuickSettings()
        Using host As New FormHost()
            host.Ui(Sub() host.Form.ReadDiagram(Example))
            Dim nodes = host.Field(Of ConcurrentDictionary(Of String, Form1.NodeInfo))("node_concurrent_dictionary")
            ' One node per address, keyed by address, with the name taken from the object label
            ' that shares its object number.
            Assert.Equal({"127.0.0.1", "127.0.0.2", "127.0.0.3"}, nodes.Keys.OrderBy(Function(k) k))
            Assert.Equal("Loopback One", nodes("127.0.0.1").name)
            Assert.Equal("Spare", nodes("127.0.0.3").name)
            Assert.Equal(1, host.Ui(Function() host.Form.DataGridView1.RowCount))
            Dim columns As Integer = host.Ui(Function() host.Form.DataGridView1.ColumnCount)
            ' At GridColWidth 100 from QuickSettings, the column count must fit the grid's width.
            Assert.True(columns >= 3 AndAlso columns * 100 <= host.Ui(Function() host.Form.DataGridView1.Width))
        End Using
    End Sub

    <Fact>
    Public Sub RunColoursLoopbackGreenAndNotMonitoredGreyThenStops()
        QuickSettings()
        Using host As New FormHost()
            host.Ui(Sub() host.Form.ReadDiagram(Example))
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            ' Cell 1 turning green shows a status pass has run, after which cells 0 and 2 can be
            ' read.
            Assert.True(host.WaitFor(Function() host.Form.DataGridView1.Rows(0).Cells(1).Style.BackColor = Color.SpringGreen))
            Assert.Equal(Color.SpringGreen, host.CellColour(0, 0))
            Assert.Equal(Color.DarkGray, host.CellColour(0, 2))
            ' With ShowNames and ShowIP set, a cell shows the name, the address and the status on
            ' three lines.
            Assert.Equal("Spare" & Environment.NewLine & "127.0.0.3" & Environment.NewLine & "Not Monitored", CStr(host.Cell(0, 2).Value))
            Assert.Contains("Node Loopback One (Reply from 127.0.0.1) initial state is Up.", host.Log())
            ' A second click on the same button stops the run.
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            Assert.False(host.Ui(Function() host.Form.PingTimer.Enabled))
            Assert.Equal("Stopped", host.Ui(Function() host.Form.Label2.Text))
        End Using
    End Sub

    <Fact>
    Public Sub HostThatStartsAnsweringGoesRedThenTransitionThenGreen()
        QuickSettings()
        Dim log As String = Path.GetTempFileName()
        Setting("LogFile", log)
        Dim diagram As String = WriteDiagram("version 10.2", Label(NamespaceHost.Address, 1, "ip"), Label("Far", 1, "object"))
        Using ns As New NamespaceHost(), host As New FormHost()
            host.Ui(Sub() host.Form.ReadDiagram(diagram))
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            ' The namespace host has no address yet, so the first state is Down.
            Assert.True(host.WaitFor(Function() host.Form.DataGridView1.Rows(0).Cells(0).Style.BackColor = Color.Red))
            Assert.Contains("initial state is Down, Request Timed Out.", host.Log())
            ns.Up()
            ' Yellow appears while the up retry is counted, and green follows once it is
            ' confirmed.
            Assert.True(host.WaitFor(Function() host.Form.DataGridView1.Rows(0).Cells(0).Style.BackColor = Color.Yellow))
            Assert.True(host.WaitFor(Function() host.Form.DataGridView1.Rows(0).Cells(0).Style.BackColor = Color.SpringGreen))
            ' The same line reaches both the log file and the log list.
            Assert.True(WaitForText(log, "Node Far (Reply from 10.200.0.2) changed state to Up."))
            Assert.Contains("Node Far (Reply from 10.200.0.2) changed state to Up.", host.Log())
        End Using
    End Sub

    <Fact>
    Public Sub LabelRules()
        QuickSettings()
        ' The "page" line resets object numbering, so object 1 on each page pairs with its own
        ' object label.
        Dim paged As String = WriteDiagram(
            "version 10.2",
            Label("127.0.0.5/8", 1, "ip"),
            Label("127.0.0.5", 9, "ip"),
            Label("!", 2, "ip"),
            Label("a;b", 3, "ip"),
            Label("127.0.0.6", 4, "ip", "1"),
            Label("""First Page""", 1, "object"),
            "page",
            Label("127.0.0.7", 1, "ip"),
            Label("Second", 1, "object"),
            Label("127.0.0.8", 5, "ip", "0 51.5 -0.1 ! !"))
        ' No version line, so control bits are not read from this diagram.
        Dim old As String = WriteDiagram(Label("127.0.0.9", 1, "ip", "1"))
        Using host As New FormHost()
            host.Ui(Sub() host.Form.ReadDiagram(paged))
            Dim nodes = host.Field(Of ConcurrentDictionary(Of String, Form1.NodeInfo))("node_concurrent_dictionary")
            Dim pings = host.Field(Of ConcurrentDictionary(Of String, Form1.ping_struct))("ping_concurrent_dictionary")
            ' the "/" cut, "!" and ";" skipped, and a 30-token label line read whole
            Assert.Equal({"127.0.0.5", "127.0.0.6", "127.0.0.7", "127.0.0.8"}, nodes.Keys.OrderBy(Function(k) k))
            ' a repeated address keeps its first record, named by object number and page
            Assert.Equal(1, nodes("127.0.0.5").object_number)
            Assert.Equal("First Page", nodes("127.0.0.5").name)
            Assert.Equal("Second", nodes("127.0.0.7").name)
            ' Object 5 has no object label, so its name stays "!".
            Assert.Equal("!", nodes("127.0.0.8").name)
            ' control bit 1: not monitored, but only from version 10.2
            Assert.Equal(997, nodes("127.0.0.6").ackstate)
            Assert.Equal(997, pings("127.0.0.6").newstate)
            ' another diagram opened takes the place of the first
            host.Ui(Sub() host.Form.ReadDiagram(old))
            ' The dictionaries fetched earlier are the same instances, emptied and refilled by the
            ' second open.
            Assert.Equal({"127.0.0.9"}, nodes.Keys)
            Assert.Equal({"127.0.0.9"}, pings.Keys)
            Assert.Equal(0, nodes("127.0.0.9").node_control_bits)
            ' Bit 1 is ignored here, so the node starts from the same initial newstate as any
            ' monitored node.
            Assert.Equal(-1, pings("127.0.0.9").newstate)
        End Using
    End Sub

    <Fact>
    Public Sub ArgExtractKeepsQuotedTokensWhole()
        ' args holds 33 items, but args(40) is read after the 40-token call, so LocalArgExtract
        ' must grow the array. Tokens start at index 1.
        Dim args(32) As String, n As Integer
        ' Quoted tokens keep their quotes, and an unclosed quote runs to the end of the line.
        Module1.LocalArgExtract("label ""a b"" c ""open end", " ", args, n)
        Assert.Equal(4, n)
        Assert.Equal({"label", """a b""", "c", """open end"}, args.Skip(1).Take(4))
        Module1.LocalArgExtract(String.Join(" ", Enumerable.Range(1, 40)), " ", args, n)
        Assert.Equal(40, n)
        Assert.Equal("40", args(40))
        Assert.Equal("""x y""", Module1.SingleArgExtract("""x y"" z", " ", 1))
        Assert.Equal("z", Module1.SingleArgExtract("""x y"" z", " ", 2))
        ' SingleArgExtract counts from 1 and gives "" past the last field.
        Assert.Equal("", Module1.SingleArgExtract("a,b,c", ",", 4))
    End Sub

    <Fact>
    Public Sub PingThreadCountsRetriesTowardTheLimitBothWays()
        QuickSettings()
        Setting("UpRetries", "3")
        Setting("DownRetries", "3")
        Dim diagram As String = WriteDiagram(Label("127.0.0.1", 1, "ip"), Label(NamespaceHost.Address, 2, "ip"), Label("nosuchhost.invalid", 3, "ip"))
        Using ns As New NamespaceHost(), host As New FormHost()
            host.Ui(Sub() host.Form.ReadDiagram(diagram))
            Dim pings = host.Field(Of ConcurrentDictionary(Of String, Form1.ping_struct))("ping_concurrent_dictionary")
            ' PingTimer_Tick sets the count of nodes polled before it starts a thread
            GetType(Form1).GetField("node_counter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(host.Form, 1)
            Dim p As Form1.ping_struct = pings("127.0.0.1")
            p.up_retry_counter = 0
            p.down_retry_counter = 2
            pings("127.0.0.1") = p
            host.Form.PingThread("127.0.0.1")
            p = pings("127.0.0.1")
            ' A reply sets newstate to 0, raises the up counter from 0 to 1 and lowers the down
            ' counter from 2 to 1. At 1 of 3 the node is still transitioning.
            Assert.Equal({0, 1, 1}, {p.newstate, p.up_retry_counter, p.down_retry_counter})
            Assert.True(p.transitioning)
            Assert.False(p.lock)
            Assert.Equal("127.0.0.1", p.reply_address)
            ' at the limit a reply is confirmed, and the down counter stops at 0
            p.up_retry_counter = 3
            p.down_retry_counter = 0
            pings("127.0.0.1") = p
            host.Form.PingThread("127.0.0.1")
            p = pings("127.0.0.1")
            ' The up counter stays at its limit of 3, and the down counter does not go below 0.
            Assert.Equal({3, 0}, {p.up_retry_counter, p.down_retry_counter})
            Assert.False(p.transitioning)
            ' a host that does not answer counts the other way
            p = pings(NamespaceHost.Address)
            p.down_retry_counter = 0
            p.up_retry_counter = 0
            pings(NamespaceHost.Address) = p
            host.Form.PingThread(NamespaceHost.Address)
            p = pings(NamespaceHost.Address)
            Assert.NotEqual(0, p.newstate)
            ' No answer raises the down counter to 1, leaves the up counter at 0 and records "!"
            ' as the reply address.
            Assert.Equal({1, 0}, {p.down_retry_counter, p.up_retry_counter})
            Assert.True(p.transitioning)
            Assert.Equal("!", p.reply_address)
            ' a name that does not resolve fails its first ping as a timeout
            host.Form.PingThread("nosuchhost.invalid")
            ' The failed name lookup still produces a state, 999, instead of leaving the record
            ' unchanged.
            Assert.Equal(999, pings("nosuchhost.invalid").newstate)
        End Using
    End Sub
End Class
