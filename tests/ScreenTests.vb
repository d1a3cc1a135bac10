Imports System.Collections.Concurrent

''' <summary>Setup, the log file, the display buttons, the grid layout, Refresh, About, Help and CoreDump.</summary>
Public Class ScreenTests
    ' FormatTopLines ends each line with AppendLine
    Private Shared ReadOnly NL As String = Environment.NewLine

    ''' <summary>
    ''' The Setup menu item opens its form modally, so the click is queued and the open SetupFrm is
    ''' then found by name.
    ''' </summary>
    Private Function OpenSetup(host As FormHost) As SetupFrm
        host.ClickLater(host.Form.SetupToolStripMenuItem)
        Return DirectCast(host.OpenForm("SetupFrm"), SetupFrm)
    End Function

    <Fact>
    Public Sub SetupLoadsEveryValueOkStoresThemAndCancelChangesNothing()
        QuickSettings()
        Setting("MaxEmails", "7")
        Using host As New FormHost()
            Dim setup As SetupFrm = OpenSetup(host)
            ' The eight texts are compared in the order the boxes are listed. The 7 is the
            ' MaxEmails value set just above.
            Assert.Equal({"1000", "1000", "1", "1", "500", "7", "60", "Down.wav"},
                         host.Ui(Function() {setup.FastIntervalTxt.Text, setup.IntervalTxt.Text, setup.DownRetriesTxt.Text, setup.UpRetriesTxt.Text,
                                             setup.TimeoutTxt.Text, setup.MaxEmailsTxt.Text, setup.EmailLimitMinutesTxt.Text, setup.DownWavTxt.Text}))
            host.Ui(Sub()
                        setup.FastIntervalTxt.Text = "2000"
                        setup.TimeoutTxt.Text = "700"
                        setup.EmailAddrTxt.Text = "ops@example.test"
                    End Sub)
            host.Press(setup.OKBtn)
            ' The menu item sets PingTimer once ShowDialog has returned, after OK.
            Assert.True(host.WaitFor(Function() host.Form.PingTimer.Interval = 2000), "PingTimer.Interval not set after OK")
            ' The timeout box feeds StatusTimer.Interval, so 700 typed into it becomes a 700 ms
            ' interval.
            Assert.Equal(700, host.Ui(Function() host.Form.StatusTimer.Interval))
            Assert.Equal("ops@example.test", Module1.emailaddr)
            ' Cancel must discard the 3000 typed here and leave the interval at the 2000 saved by
            ' OK.
            setup = OpenSetup(host)
            host.Ui(Sub() setup.FastIntervalTxt.Text = "3000")
            host.Press(setup.CancelBtn)
            Assert.Equal(2000, host.Ui(Function() host.Form.PingTimer.Interval))
        End Using
        ' The value must still be in the nnmon "User Preferences" settings after the form is
        ' disposed, stored as the text "2000".
        Assert.Equal("2000", GetSetting("nnmon", "User Preferences", "FastPingInterval"))
        ' A fresh form has to load the saved interval and email address from the settings without
        ' Setup being opened again.
        Using host As New FormHost()
            Assert.Equal(2000, host.Ui(Function() host.Form.PingTimer.Interval))
            Assert.Equal("ops@example.test", Module1.emailaddr)
        End Using
    End Sub

    <Fact>
    Public Sub SetupRangeChecksAtTheirBounds()
        QuickSettings()
        Using host As New FormHost()
            Dim setup As SetupFrm = OpenSetup(host)
            ' check sets a box's text and runs its validator on the form's thread, then returns
            ' whether the value was accepted.
            Dim check = Function(box As TextBox, value As String, validate As Func(Of Boolean)) host.Ui(Function()
                                                                                                        box.Text = value
                                                                                                        Return validate()
                                                                                                    End Function)
            ' Each row holds a box, its validator, the lowest and highest accepted values, and the
            ' two values just outside them, which must be rejected. For example, IntervalTxt takes
            ' 1000 and 300000 but refuses 999 and 300001. For EmailAddrTxt an empty text and "a@b"
            ' pass, while "ab" fails; it fills both rejected slots.
            For Each t In {(setup.IntervalTxt, CType(AddressOf setup.ValidateIntervalTxt, Func(Of Boolean)), "1000", "300000", "999", "300001"),
                           (setup.FastIntervalTxt, AddressOf setup.ValidateFastIntervalTxt, "1000", "300000", "999", "300001"),
                           (setup.DownRetriesTxt, AddressOf setup.ValidateDownRetriesTxt, "0", "10", "-1", "11"),
                           (setup.UpRetriesTxt, AddressOf setup.ValidateUpRetriesTxt, "0", "10", "-1", "11"),
                           (setup.TimeoutTxt, AddressOf setup.ValidateTimeoutTxt, "1", "10000", "0", "10001"),
                           (setup.MaxEmailsTxt, AddressOf setup.ValidateMaxEmailsTxt, "0", "10000000", "-1", "10000001"),
                           (setup.EmailLimitMinutesTxt, AddressOf setup.ValidateEmailLimitMinutesTxt, "0", "65535", "-1", "65536"),
                           (setup.EmailAddrTxt, AddressOf setup.ValidateEmailAddrTxt, "", "a@b", "ab", "ab")}
                Assert.True(check(t.Item1, t.Item3, t.Item2), t.Item1.Name & " " & t.Item3)
                Assert.True(check(t.Item1, t.Item4, t.Item2), t.Item1.Name & " " & t.Item4)
                Assert.False(check(t.Item1, t.Item5, t.Item2), t.Item1.Name & " " & t.Item5)
                Assert.False(check(t.Item1, t.Item6, t.Item2), t.Item1.Name & " " & t.Item6)
            Next
            host.Press(setup.CancelBtn)
        End Using
    End Sub

    <Fact>
    Public Sub LogGoesToTabAndFileRollsOverOnANewDayAndOpensInNotepad()
        QuickSettings()
        ' A new GUID folder keeps the rolled-over file names apart from any other log in the temp
        ' folder.
        Dim folder As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString())
        Directory.CreateDirectory(folder)
        Dim log As String = Path.Combine(folder, "nnmon.log")
        Setting("LogFile", log)
        Using host As New FormHost()
            host.Ui(Sub() host.Form.Logg("first line"))
            ' Logg writes each line both to the log file and to the log tab, and both must end
            ' with the same text.
            Assert.EndsWith("first line", File.ReadAllLines(log).Last())
            Assert.EndsWith("first line", host.Log())
            ' the day changes: PingTimer_Tick flags it, the next line moves the old file aside
            Dim yesterday As String = CStr(Date.Today.AddDays(-1))
            Dim newDay = Sub(line As String)
                             ' Reflection puts yesterday's date into the private the_date field,
                             ' so PingTimer_Tick sees that the day has changed without any
                             ' waiting.
                             GetType(Form1).GetField("the_date", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(host.Form, yesterday)
                             host.Private_("PingTimer_Tick", Nothing, EventArgs.Empty)
                             host.Ui(Sub() host.Form.Logg(line))
                         End Sub
            newDay("next day")
            ' The old file gets the date added to its name, with slashes replaced by dashes so the
            ' name is valid. It is written next to the log file.
            Dim old As String = Path.Combine(folder, "nnmon-" & yesterday.Replace("/", "-") & ".log")
            Assert.EndsWith("first line", File.ReadAllLines(old).Last())
            ' After the rollover, the live log holds only the line written on the new day.
            Assert.Single(File.ReadAllLines(log))
            ' With the file present the button opens it and shows no message box. After the file
            ' is deleted, the click below must report that it is missing.
            host.Ui(Sub() host.Form.LogFileToolStripButton.PerformClick())
            File.Delete(log)
            host.ClickLater(host.Form.LogFileToolStripButton)
            Assert.Equal("Log File does not exist.", host.MessageBoxText())
            ' a log named without a folder rolls over beside itself, in the current folder
            Dim current As String = Directory.GetCurrentDirectory()
            Try
                Directory.SetCurrentDirectory(folder)
                ' A log name without a folder is resolved against the working directory, which is
                ' why the directory is switched to the temp folder first.
                Module1.logfile = "bare.log"
                host.Ui(Sub() host.Form.Logg("bare first"))
                newDay("bare next day")
                Assert.EndsWith("bare first", File.ReadAllLines(Path.Combine(folder, "bare-" & yesterday.Replace("/", "-") & ".log")).Last())
            Finally
                ' The working directory is restored in Finally so that later tests are not
                ' affected even if an assert fails.
                Directory.SetCurrentDirectory(current)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DisplayButtonsChangeTheCellsAndAreRemembered()
        QuickSettings()
        Setting("File", Example)
        Using host As New FormHost()
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            ' The first cell ends with a " ms" reply line once a ping pass has filled it, so the
            ' later checks have real text to work on.
            Assert.True(host.WaitFor(Function() CStr(host.Form.DataGridView1.Rows(0).Cells(0).Value).EndsWith(" ms" & vbCrLf)))
            Assert.StartsWith("Loopback One" & NL & "127.0.0.1" & NL, CStr(host.Cell(0, 0).Value))
            host.Ui(Sub() host.Form.ShowNameToolStripBtn.PerformClick())
            ' With names hidden, the first line of the cell becomes the IP address.
            Assert.StartsWith("127.0.0.1" & NL, CStr(host.Cell(0, 0).Value))
            host.Ui(Sub() host.Form.ShowIPAddressToolStripBtn.PerformClick())
            Assert.EndsWith("Not Monitored", CStr(host.Cell(0, 2).Value))
            ' With names and IP hidden, the unmonitored third node shows nothing but its "Not
            ' Monitored" line.
            Assert.StartsWith("Not Monitored", CStr(host.Cell(0, 2).Value))
            host.Ui(Sub() host.Form.ShowResolvedAddressToolStripBtn.PerformClick())
            ' Each button's checked state is saved as "False" once it is switched off.
            Assert.Equal({"False", "False", "False"}, {GetSetting("nnmon", "User Preferences", "ShowNames"),
                         GetSetting("nnmon", "User Preferences", "ShowIP"), GetSetting("nnmon", "User Preferences", "ShowReply")})
        End Using
        Using host As New FormHost()
            ' A new form restores the saved unchecked buttons.
            Assert.False(host.Ui(Function() host.Form.ShowNameToolStripBtn.Checked OrElse host.Form.ShowIPAddressToolStripBtn.Checked))
        End Using
    End Sub

    <Fact>
    Public Sub ACellThatComesUpFlashesWhiteAndGreenAndEndsGreenAfterStop()
        QuickSettings()
        ' A FlashTime of 3 keeps the flashing short enough to observe within the four-second sleep
        ' below.
        Setting("FlashTime", "3")
        Dim diagram As String = WriteDiagram("version 10.2", Label(NamespaceHost.Address, 1, "ip"), Label("Far", 1, "object"))
        Using ns As New NamespaceHost(), host As New FormHost()
            host.Ui(Sub() host.Form.ReadDiagram(diagram))
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            ' The cell is red while the address does not answer; ns.Up then makes it answer so
            ' that the node changes state.
            Assert.True(host.WaitFor(Function() host.Form.DataGridView1.Rows(0).Cells(0).Style.BackColor = Color.Red))
            ns.Up()
            Assert.True(host.WaitFor(Function() host.Log().Contains("changed state to Up.")))
            ' Stop: no status pass sets the cell's text any more, so only FlashTimer repaints it
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            Dim painted As New List(Of Color)
            ' The painted list is only touched through host.Ui, so it is only read and written on
            ' the form's thread.
            host.Ui(Sub() AddHandler host.Form.DataGridView1.CellPainting, Sub(s, e)
                                                                              If e.RowIndex = 0 AndAlso e.ColumnIndex = 0 Then painted.Add(e.CellStyle.BackColor)
                                                                          End Sub)
            ' The sleep is longer than the 3 set as FlashTime, so the flashing should be over by
            ' the time the colours are read.
            Thread.Sleep(4000)
            Dim colours As Color() = host.Ui(Function() painted.ToArray())
            Assert.Contains(Color.White, colours)
            ' White must appear at least once during the flashing, and the last colour painted
            ' must be SpringGreen.
            Assert.Equal(Color.SpringGreen, colours.Last())
        End Using
    End Sub

    <Fact>
    Public Sub FormatTopLinesFollowsItsThreeSwitches()
        QuickSettings()
        Using host As New FormHost()
            ' lines sets the three switches and calls FormatTopLines with the name "Far", the
            ' given resolved address and "far.example".
            Dim lines = Function(names As Boolean, ips As Boolean, resolved As Boolean, resolvedAddress As String) host.Ui(Function()
                                                                                                                               host.Form.ShowNameToolStripBtn.Checked = names
                                                                                                                               host.Form.ShowIPAddressToolStripBtn.Checked = ips
                                                                                                                               host.Form.ShowResolvedAddressToolStripBtn.Checked = resolved
                                                                                                                               Return CStr(host.Private_("FormatTopLines", "Far", resolvedAddress, "far.example"))
                                                                                                                           End Function)
            ' With every switch on, the result is the name, then the resolved address, each
            ' followed by a newline.
            Assert.Equal("Far" & NL & "10.0.0.9" & NL, lines(True, True, True, "10.0.0.9"))
            ' A resolved address of "!" gives the same result as switching resolved off: the third
            ' argument is used in place of the address.
            Assert.Equal("far.example" & NL, lines(False, True, True, "!"))
            Assert.Equal("far.example" & NL, lines(False, True, False, "10.0.0.9"))
            Assert.Equal("Far" & NL, lines(True, False, True, "10.0.0.9"))
            ' With names and IP both off, no top lines are produced at all, whatever the resolved
            ' address.
            Assert.Equal("", lines(False, False, True, "10.0.0.9"))
        End Using
    End Sub

    <Fact>
    Public Sub GridRebuildsColumnsAtTheEndOfAResizeAndKeepsADraggedSize()
        QuickSettings()
        Setting("File", Example)
        Using host As New FormHost()
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            ' The wait gives the first pass time to colour the unmonitored third node grey before
            ' the grid is resized.
            Assert.True(host.WaitFor(Function() host.Form.DataGridView1.Rows(0).Cells(2).Style.BackColor = Color.DarkGray))
            Assert.True(host.WaitFor(Function()
                                         host.Form.Width = 300
                                         Return host.Form.DataGridView1.Width < 300
                                     End Function))
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            ' The columns are rebuilt only when Form1_ResizeEnd runs. At a width of 300 the three
            ' Example nodes fit two to a row, giving 2 columns and 2 rows.
            host.Private_("Form1_ResizeEnd", Nothing, EventArgs.Empty)
            Assert.Equal({2, 2}, host.Ui(Function() {host.Form.DataGridView1.ColumnCount, host.Form.DataGridView1.RowCount}))
            ' The third node moves to the second row, first column, and keeps its grey colour and
            ' its "Spare" text.
            Assert.Equal(Color.DarkGray, host.CellColour(1, 0))
            Assert.StartsWith("Spare", CStr(host.Cell(1, 0).Value))
            host.Ui(Sub() host.Form.DataGridView1.Columns(0).Width = 120)
            host.Ui(Sub() host.Form.DataGridView1.Rows(0).Height = 60)
            host.Ui(Sub() host.Form.DataGridView1.Refresh())
            ' A size dragged on the first column and the first row is applied to every column and
            ' row.
            Assert.Equal({120, 60}, host.Ui(Function() {host.Form.DataGridView1.Columns(1).Width, host.Form.DataGridView1.Rows(1).Height}))
            ' narrower than one column: one column, a row a node
            Assert.True(host.WaitFor(Function()
                                         host.Form.Width = 90
                                         Return host.Form.DataGridView1.Width < 120
                                     End Function))
            host.Private_("Form1_ResizeEnd", Nothing, EventArgs.Empty)
            ' Once the grid is narrower than the 120-pixel column, it falls back to one column
            ' with one node per row: 1 column, 3 rows.
            Assert.Equal({1, 3}, host.Ui(Function() {host.Form.DataGridView1.ColumnCount, host.Form.DataGridView1.RowCount}))
        End Using
        ' The dragged width and height are saved under GridColWidth and GridRowHeight.
        Assert.Equal({"120", "60"}, {GetSetting("nnmon", "User Preferences", "GridColWidth"), GetSetting("nnmon", "User Preferences", "GridRowHeight")})
    End Sub

    <Fact>
    Public Sub RefreshAddsDeletesAndStopsMonitoringThenIgnoresAMissingFile()
        QuickSettings()
        Dim diagram As String = WriteDiagram("version 10.2", Label("127.0.0.1", 1, "ip"), Label("127.0.0.2", 2, "ip"))
        Setting("File", diagram)
        Using host As New FormHost()
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            Assert.True(host.WaitFor(Function() host.Form.DataGridView1.Rows(0).Cells(1).Style.BackColor = Color.SpringGreen))
            File.WriteAllLines(diagram, {"version 10.2", Label("127.0.0.1", 1, "ip", "1"), Label("127.0.0.4", 4, "ip"), Label("Four", 4, "object")})
            host.Ui(Sub() host.Form.RefreshToolStripMenuItem.PerformClick())
            Assert.Contains("Delete 127.0.0.2", host.Log())
            Assert.True(host.WaitFor(Function() CStr(host.Form.DataGridView1.Rows(0).Cells(1).Value).StartsWith("Four")))
            Assert.True(host.WaitFor(Function() host.Form.DataGridView1.Rows(0).Cells(1).Style.BackColor = Color.SpringGreen))
            Assert.True(host.WaitFor(Function() host.Form.DataGridView1.Rows(0).Cells(0).Style.BackColor = Color.DarkGray))
            Assert.EndsWith("Not Monitored", CStr(host.Cell(0, 0).Value))
            File.Delete(diagram)
            ' The current count of log lines is recorded so that only the lines added by the
            ' second Refresh are searched.
            Dim lines As Integer = host.Ui(Function() host.Form.LoggLst.Items.Count)
            host.Ui(Sub() host.Form.RefreshToolStripMenuItem.PerformClick())
            ' When the diagram file is missing, Refresh must not report a successful read.
            Assert.DoesNotContain("File Read OK", host.Ui(Function() String.Join(vbLf, host.Form.LoggLst.Items.Cast(Of String).Skip(lines))))
        End Using
    End Sub

    <Fact>
    Public Sub AboutShowsTheVersionAndHelpOpensTheHelpAddress()
        QuickSettings()
        Dim opened As String = Path.GetTempFileName()
        ' The third argument, 1, lets setenv overwrite any existing value. The help address opened
        ' is expected to appear in this file.
        setenv("BROWSER_LOG", opened, 1)
        Using host As New FormHost()
            host.ClickLater(host.Form.AboutToolStripMenuItem)
            Assert.StartsWith("NNMonitor version 1.0.0", host.MessageBoxText())
            Dim setup As SetupFrm = OpenSetup(host)
            host.Press(setup.HelpBtn)
            Assert.True(WaitForText(opened, "http://help.example/NNMonitor/Help.html#Setup" & vbLf))
            host.Press(setup.CancelBtn)
        End Using
    End Sub

    <Fact>
    Public Sub CoreDumpWritesOneLinePerNodeInTheHeadersOrderOrLogsItsFailure()
        QuickSettings()
        Setting("File", Example)
        Dim name As String = "nnmon-test-" & Guid.NewGuid().ToString() & ".csv"
        ' CoreDump is given a bare name and writes the file to the user's Documents folder, where
        ' the test reads it.
        Dim dump As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), name)
        Using host As New FormHost()
            Try
                host.Ui(Sub() host.Form.CoreDump(name, "the title"))
                Dim lines As String() = File.ReadAllLines(dump)
                ' The file has five lines: the title, a header line and one line for each of the
                ' three Example nodes.
                Assert.Equal(5, lines.Length)
                Assert.Equal("the title", lines(0))
                Dim header As String() = lines(1).Split(","c)
                Dim spare As String() = lines(4).Split(","c)
                Assert.Equal(header.Length, spare.Length)
                Assert.Equal("127.0.0.3", spare(0))
                ' Fields are found by their header name rather than by position, so the order of
                ' columns can change without breaking the test.
                Assert.Equal("997", spare(Array.IndexOf(header, ".newstate")))
                Assert.Equal("Spare", spare(Array.IndexOf(header, ".name")))
                Assert.Equal("1", spare(Array.IndexOf(header, ".node_control_bits")))
                Assert.Contains("Dump complete", host.Log())
                ' A name inside a missing folder makes the write fail, and the failure goes to the
                ' log, not to an exception.
                host.Ui(Sub() host.Form.CoreDump("no-such-folder/" & name, "x"))
                Assert.Contains("CoreDump Failed: ", host.Log())
            Finally
                ' The dump is deleted in Finally so that no test file is left in Documents.
                File.Delete(dump)
            End Try
        End Using
    End Sub
End Class
