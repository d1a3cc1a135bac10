Imports System.Threading
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Collections.Concurrent
Public Class Form1
    Private file_name As String
    ''' <summary>
    ''' Node record per address. The key is the address text as read from the diagram, cut at any
    ''' "/". The timers index ping_concurrent_dictionary and polling_dictionary with the same key,
    ''' so a key walked by them must exist in all three.
    ''' </summary>
    Private node_concurrent_dictionary As New ConcurrentDictionary(Of String, NodeInfo)
    ''' <summary>
    ''' Ping results. PingThread writes each entry back whole at the end of a ping, and the status
    ''' and flash timers read them on the UI thread.
    ''' </summary>
    Private ping_concurrent_dictionary As New ConcurrentDictionary(Of String, ping_struct)
    ''' <summary>
    ''' Poll pacing per address. It is only read and written on the UI thread.
    ''' </summary>
    Private polling_dictionary As New ConcurrentDictionary(Of String, poll_struct)
    Private node_count As Integer = 0
    ''' <summary>
    ''' Token buffer shared by every parse, used from index 1. Label lines read up to index 26, so a
    ''' caller must take what it needs before the next parse overwrites it.
    ''' </summary>
    Private local_arg(32) As String
    Private local_argn As Integer
    Private trd As Thread
    ''' <summary>
    ''' PingThread builds its own data and pingbuffer for each send, so a payload carries that
    ''' node's sequence number even when several nodes are pinged at once.
    ''' </summary>
    Private data As String = "Network Notepad Ping Packet 1234"
    Private pingbuffer As Byte() = System.Text.Encoding.ASCII.GetBytes(data)
    ''' <summary>
    ''' One options object is passed to every ping, so DontFragment applies to all of them.
    ''' </summary>
    Private options As New System.Net.NetworkInformation.PingOptions
    Private WithEvents BS As New BuildString

    ''' <summary>
    ''' Zero means no editor is attached. SendWindowsMessage sends nothing while it is zero.
    ''' </summary>
    Private NNHwnd As IntPtr ' handle of the Network Notepad program  (if present)
    ''' <summary>
    ''' True only when the handle came from a hello message. A handle given on the command line
    ''' leaves it False.
    ''' </summary>
    Private Close_nn_on_exit As Boolean ' close nn program on exit of this program
    Private table As DataTable
    Private column_count As Integer
    ''' <summary>
    ''' Counts EmailLimitTimer ticks toward email_time_limit_period.
    ''' </summary>
    Private minute_counter As Integer
    Private was_max_flag As Boolean
    Private RowHeight As Integer
    Private ColWidth As Integer
    Private label2count As Integer
    ''' <summary>
    ''' Eight characters for the activity spinner. label2count cycles 0 to 7, so Substring stays in
    ''' range.
    ''' </summary>
    Private wheel As String = "|/" & Chr(151) & "\" & "|/" & Chr(151) & "\"
    ''' <summary>
    ''' Day of the current log file in CStr(Date) form. PingTimer_Tick compares it with today and
    ''' Logg renames the file using it.
    ''' </summary>
    Private the_date As String
    Private rolloverlogfile As Boolean = False
    Private node_concurrent_dictionary_keys As New SortedSet(Of String)

    ''' <summary>
    ''' Set by RefreshDiagram when it adds a node. The next StatusTimer pass then adds grid rows.
    ''' </summary>
    Private new_nodes_flag As Boolean = False

    ''' <summary>
    ''' While set, StatusTimer repaints cells whose state has not changed. It is cleared at the end
    ''' of the pass that began with it set.
    ''' </summary>
    Private refresh_all_cell_colours = False ' unconditional refresh on next display cycle
    Private do_core_dump As Boolean = True ' write to nnmonCoreDump.csv file on demand
    ''' <summary>
    ''' Position of the node being handled in the current PingTimer tick. PingThread also reads it
    ''' for its start delay.
    ''' </summary>
    Private node_counter ' a count of notes polled during a ping timer cycle
    Private dgvfont As String
    Private dgvfontsize As Single
    Private dgvfontbold As Boolean
    ''' <summary>
    ''' main formload routine
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim runflag As Boolean = False
        Dim minflag As Boolean = False
        err_trap = True
        options.DontFragment = True
        Logg("NNMonitor version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build &
             " beta")
        Logg("NNMonitor handle is " & Handle.ToString)

        ' Settings must be read first. The grid font, ColWidth and the timer intervals below all
        ' come from them.
        ReadSettings()
        If Not sound_enabled Then Text = "NNMonitor [MUTED]"
        Dim fn As FontStyle
        If dgvfontbold Then
            fn = FontStyle.Bold
        Else
            fn = FontStyle.Regular
        End If
        Dim new_font As Font = New Font(dgvfont, dgvfontsize, fn)
        DataGridView1.DefaultCellStyle.Font = new_font
        ' Integer division, as on resize: a 778 pixel grid with ColWidth 100 gives 7 columns.
        column_count = Math.Max(1, DataGridView1.Width \ ColWidth)

        If Command().Length > 0 Then Logg("Command$=" & Command())

        ' Recognised arguments, not case sensitive: nnhwnd:<handle>, file:<path>, run, min and
        ' log:<path>. Quotes are stripped from each one first.
        LocalArgExtract(Command(), " ", local_arg, local_argn)
        For i As Integer = 1 To local_argn
            local_arg(i) = QuoteStrip(local_arg(i))

            If local_arg(i).ToLower.StartsWith("nnhwnd:") Then
                ' save handle of sender if present
                NNHwnd = Val(local_arg(i).Substring(7))
                ' The handle came from the command line, so Close_nn_on_exit stays False and the
                ' editor is not told to end when this program closes.
                NNToolStripButton.Enabled = False
                Close_nn_on_exit = False
                Logg("Received Network Notepad handle:" & NNHwnd.ToString)
                SendWindowsMessage("hello " & Handle.ToString, NNHwnd)
                ' Pending messages are pumped between the hello and the FlashTime sends.
                Application.DoEvents()
                SendWindowsMessage("FlashTime " & flash_time.ToString, NNHwnd)
            End If
            If local_arg(i).ToLower.StartsWith("file:") Then
                file_name = local_arg(i).Substring(5)
                Logg("File_name=" & file_name)
            End If
            If local_arg(i).ToLower = "run" Then runflag = True
            If local_arg(i).ToLower = "min" Then minflag = True
            If local_arg(i).ToLower.StartsWith("log:") Then
                logfile = local_arg(i).Substring(4)
                Logg("logfile=" & logfile)
            End If
        Next

        ' recall last file opened if no command line arguments
        If file_name Is Nothing Then
            ' This is an empty string when nothing is stored. File.Exists then fails and only a
            ' log line is written.
            file_name = GetSetting("nnmon", "User Preferences", "File", "")
        End If

        ' read in the diagram
        If Not file_name Is Nothing Then
            If File.Exists(file_name) Then
                ReadDiagram(file_name)
            Else
                Logg("File does not exist: " & file_name)
            End If
        End If

        ' Seeds the log rollover date that PingTimer_Tick compares with Date.Today.
        the_date = CStr(Date.Today)         ' initial day in the log

        If runflag Then
            ' The run argument starts polling at once. StatusTimer is started by the first ping
            ' tick that launches a thread.
            PingTimer.Enabled = True
            RunToolStripButton1.Image = ImageList1.Images(0)
            RunToolStripButton1.ToolTipText = "Stop"
            Logg("Running.")
        End If

        If minflag Then WindowState = FormWindowState.Minimized

        DataGridView1.ClearSelection()
        DataGridView1.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        DataGridView1.DefaultCellStyle.Alignment = DataGridViewContentAlignment.TopLeft
    End Sub

    Private Sub Form1_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        DataGridView1.CurrentCell = Nothing
    End Sub
    Private Sub Form1_ResizeEnd(sender As Object, e As EventArgs) Handles Me.ResizeEnd
        ' Integer division truncates: 778 \ 100 gives 7 columns, and a grid narrower than one
        ' column still gets one. InitTable builds a new table that holds no values or colours, so
        ' RedrawTable refills it from the stored results.
        column_count = Math.Max(1, DataGridView1.Width \ ColWidth)
        InitTable()
        RedrawTable()
    End Sub
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' The grid is rebuilt here on maximise, and on a return to normal only if the window was
        ' maximised before.
        If WindowState = FormWindowState.Maximized Then
            was_max_flag = True
            column_count = Math.Max(1, DataGridView1.Width \ ColWidth)
            InitTable()
            RedrawTable()
        End If

        If WindowState = FormWindowState.Normal Then
            If was_max_flag Then
                was_max_flag = False
                column_count = Math.Max(1, DataGridView1.Width \ ColWidth)
                InitTable()
                RedrawTable()
            End If
        End If
    End Sub
    Private Sub Form1_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Timers stop before "Clear" is sent, because a later status pass would send node states
        ' to the editor again.
        PingTimer.Enabled = False
        StatusTimer.Enabled = False
        RunToolStripButton1.Image = ImageList1.Images(1)
        RunToolStripButton1.ToolTipText = "Run"
        Label2.Text = "Stopped"
        If NNHwnd <> 0 Then
            SendWindowsMessage("Clear", NNHwnd)
            ' "end" goes only to an editor whose handle came from a hello message.
            If Close_nn_on_exit Then
                SendWindowsMessage("end", NNHwnd)
            End If
        End If
        ' Window bounds are not stored while minimised or maximised.
        SaveSettings()
        Application.DoEvents()
    End Sub
    Private Sub OpenToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles OpenToolStripMenuItem.Click
        OpenFileDialog1.Title = "Open File"
        OpenFileDialog1.FileName = file_name
        OpenFileDialog1.Filter = "Network Notepad Diagram|*.ndg|CSV File|*.csv|All files|*.*"
        OpenFileDialog1.DefaultExt = ".ndg"
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            file_name = OpenFileDialog1.FileName
            ReadDiagram(file_name)
        End If
    End Sub
    ''' <summary>
    ''' Main routine to read the network node file and build the dictionarires
    ''' </summary>
    Public Sub ReadDiagram(ByVal f As String)
        ' Two passes over the file. The first makes node, poll and ping records for each "ip"
        ' label, in place of those of any diagram read before. The second copies names from
        ' "object" labels onto nodes with the same object number and page. A node with no matching
        ' label keeps the name "!".
        Dim page As Integer = 0
        ' FileStream throws if the file is missing. Form1_Load checks File.Exists before calling.
        Dim fs As New FileStream(f, FileMode.Open, FileAccess.Read, FileShare.Read)
        Dim sr As New StreamReader(fs)
        Dim s, ip_address As String
        Dim index As Integer
        node_count = 0
        node_concurrent_dictionary.Clear()
        ping_concurrent_dictionary.Clear()
        polling_dictionary.Clear()

        Dim n As NodeInfo
        Dim p As ping_struct
        Dim polling_stuct As poll_struct
        ' version stays 0 until a "version" line is read. Labels before that line get control bits
        ' 0.
        Dim version As Double
        Dim control_bit As Integer
        ' first pass to add all nodes
        Do Until sr.EndOfStream = True
            s = Trim(sr.ReadLine)
            Select Case LCase(SingleArgExtract(s, " ", 1))
                Case "object" ' object 607 572 ip 192.168.1.108 ! ! ! !
                Case "label"
                    ' Label tokens by index: 5 is the address, 13 the object number, 14 the label
                    ' type and 26 the control bits.
                    LocalArgExtract(s, " ", local_arg, local_argn)
                    ' Label 415 320 20pt MS Sans Serif ip 80 center black=0 ! ! ! 0 50 1
                    If LCase(local_arg(14)) = "ip" Then
                        ip_address = local_arg(5)
                        index = InStr(ip_address, "/")
                        If index > 0 Then
                            ip_address = Strings.Left(ip_address, index - 1)
                        End If
                        ' Skips empty addresses, the "!" placeholder and any text containing ";".
                        If Len(ip_address) > 0 And ip_address <> "!" And InStr(ip_address, ";") = 0 Then
                            ' A repeated address keeps its first record, so its object number,
                            ' page and control bits come from the first label.
                            If Not node_concurrent_dictionary.ContainsKey(ip_address) Then
                                ' need to check that version number of Network Notepad being used is high to prevent the control
                                ' bits field getting intercepted as something else. i.e. if the node is at the end of the page it will
                                ' be mistaken for an email address after I add node control bits to this field
                                ' Note: if I use reversegeocode on a node, the lat/long fields will push out the control bits field.
                                '       This does not matter as I do not need to reverse geocode the IP nodes
                                If version >= 10.2 Then
                                    n.node_control_bits = Val(local_arg(26))
                                Else
                                    n.node_control_bits = 0
                                End If
                                control_bit = n.node_control_bits
                                ' Control bit 1 means not monitored. ackstate 997 here and
                                ' newstate 997 in the ping record show the cell grey, and
                                ' PingTimer never pings the node.
                                If (n.node_control_bits And 1) = 1 Then
                                    ' don't monitor - set state to 997
                                    n.ackstate = 997
                                    n.last_confirmed_state = -1
                                    n.object_number = Val(local_arg(13))
                                    n.page = page
                                    n.name = "!"
                                    n.ip_address = ip_address
                                    n.up_wav = UpWav
                                    n.down_wav = DownWav
                                Else
                                    n.ackstate = -1
                                    n.last_confirmed_state = -1
                                    n.object_number = Val(local_arg(13))
                                    n.page = page
                                    n.name = "!"
                                    n.ip_address = ip_address
                                    n.up_wav = UpWav
                                    n.down_wav = DownWav
                                End If
                                node_concurrent_dictionary(ip_address) = n
                            End If
                            If Not polling_dictionary.ContainsKey(ip_address) Then
                                ' New nodes start in fast poll and are pinged on every PingTimer
                                ' tick until a state is confirmed.
                                polling_stuct.fast_poll = True
                                polling_stuct.slow_poll_count = 0
                                polling_dictionary(ip_address) = polling_stuct
                            End If
                            ' create a ping_struct record
                            If Not ping_concurrent_dictionary.ContainsKey(ip_address) Then
                                If (control_bit And 1) = 1 Then
                                    p.down_retries = downretries
                                    ' Both retry counters start at their limits, so the first
                                    ' result in either direction counts as confirmed, not
                                    ' transitional.
                                    p.down_retry_counter = downretries
                                    p.up_retries = upretries
                                    p.up_retry_counter = upretries
                                    p.newstate = 997
                                    ' "!" means no reply address yet. StatusTimer then shows the
                                    ' node's own address.
                                    p.reply_address = "!"
                                Else
                                    p.down_retries = downretries
                                    p.down_retry_counter = downretries
                                    p.up_retries = upretries
                                    p.up_retry_counter = upretries
                                    p.newstate = -1
                                    p.reply_address = "!"
                                End If
                                p.resolved_address = ip_address ' shown until the first ping resolves it
                                ping_concurrent_dictionary(ip_address) = p
                            End If
                        End If
                    End If
                Case "page"
                    page += 1
                Case "version"
                    LocalArgExtract(s, " ", local_arg, local_argn)
                    version = Val(local_arg(2))
                Case Else

            End Select
        Loop
        sr.Close()
        ' Must run before the second pass, because AddNameToNodeConcurrentDictionary walks this
        ' key set, not the dictionary.
        BuildNodeConcurrentDictionaryKeys()
        ' second pass to add names to nodes
        page = 0
        ' page was reset to 0 so the page numbers match those from the first pass.
        fs = New FileStream(f, FileMode.Open, FileAccess.Read, FileShare.Read)
        sr = New StreamReader(fs)
        Dim node_name As String
        Try
            Do Until sr.EndOfStream = True
                s = Trim(sr.ReadLine)
                Select Case LCase(SingleArgExtract(s, " ", 1))
                    Case "object"
                    Case "label" ' Label 365 278 20pt MS Sans Serif object "AP2" 180 center black=0 ! ! ! 0 0 1
                        LocalArgExtract(s, " ", local_arg, local_argn)
                        If LCase(local_arg(14)) = "object" Then
                            node_name = QuoteStrip(local_arg(5))
                            If Len(node_name) > 0 And node_name <> "!" Then
                                ' CInt throws on a non-numeric object number. The first pass uses Val,
                                ' which gives 0 instead.
                                AddNameToNodeConcurrentDictionary(node_name, CInt(local_arg(13)), page)
                            End If
                        End If
                    Case "page"
                        page += 1
                End Select
            Loop
        Finally
            sr.Close()
        End Try
        ' Remembers the file for the next start that has no file: argument.
        SaveSetting("nnmon", "User Preferences", "File", file_name)
        ' Sizes the grid for the new node count and fills each node cell with blank lines until
        ' the first status pass.
        InitTable()
    End Sub
    ''' <summary>
    ''' Add a name to a node record
    ''' </summary>
    Private Sub AddNameToNodeConcurrentDictionary(ByVal name As Object, ByVal objectno As Object, ByVal page As Object)
        ' Every node with this object number and page gets the name, so one object label can name
        ' several addresses. The arguments are Objects, so the comparison is late bound. The key
        ' set must already hold the current keys.
        Dim n As NodeInfo
        If node_concurrent_dictionary_keys IsNot Nothing Then
            For Each key As String In node_concurrent_dictionary_keys
                n = node_concurrent_dictionary(key)
                If n.object_number = objectno And n.page = page Then
                    n.name = CStr(name)
                    node_concurrent_dictionary(key) = n
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Rebuild the node_concurrent_dictionary_keys SortedSet
    ''' </summary>
    Private Sub BuildNodeConcurrentDictionaryKeys()
        ' Snapshot of the dictionary keys. A node added to the dictionary later is neither polled
        ' nor drawn until this or RebuildKeysSortedSet runs again.
        If node_concurrent_dictionary_keys IsNot Nothing Then
            node_concurrent_dictionary_keys.Clear()
        End If
        For Each kvp As KeyValuePair(Of String, NodeInfo) In node_concurrent_dictionary
            node_concurrent_dictionary_keys.Add(kvp.Key)
        Next
    End Sub

    Private Sub RunToolStripButton1_Click(sender As Object, e As EventArgs) Handles RunToolStripButton1.Click
        ' Starting only enables PingTimer, and StatusTimer follows from the first tick. Stopping
        ' disables both, but ping threads already started still finish and store their results.
        PingTimer.Enabled = Not PingTimer.Enabled
        If PingTimer.Enabled = True Then
            RunToolStripButton1.Image = ImageList1.Images(0)
            RunToolStripButton1.ToolTipText = "Stop"
            DataGridView1.ClearSelection()
            Logg("Running.")
        Else
            StatusTimer.Enabled = False
            RunToolStripButton1.Image = ImageList1.Images(1)
            RunToolStripButton1.ToolTipText = "Run"
            Label2.Text = "Stopped"
            Logg("Stopped.")
        End If
    End Sub
    ''' <summary>
    ''' Main loop ping timer
    ''' </summary>
    Private Sub PingTimer_Tick(sender As Object, e As EventArgs) Handles PingTimer.Tick
        ' Pacing uses one threshold, CInt(pinginterval / fastpinginterval). With 3000 and 1000 it
        ' is 3: a fast-polled node is set to 3 and pinged every 1000 ms tick. A slow one counts 1,
        ' 2, 3 and is pinged on every third tick. CInt rounds half to even, so 2500 / 1000 gives
        ' 2.
        Dim p As ping_struct
        Dim pstruct As poll_struct
        Dim start_status_timer As Boolean = False
        node_counter = 0
        PingTimer.Enabled = False ' mutex a slow network failure might cause multiple pings in flight to the same address, so prevent timer from retriggering

        label2count += 1
        If label2count = 8 Then label2count = 0
        Label2.Text = wheel.Substring(label2count, 1)

        If node_concurrent_dictionary_keys IsNot Nothing Then
            For Each key As String In node_concurrent_dictionary_keys
                node_counter += 1                    ' update counter showing number of nodes polled
                ' determine if node is ready to be polled
                pstruct = polling_dictionary(key)   ' get the polling structure
                ' first check for fast polling
                If pstruct.fast_poll Then
                    pstruct.slow_poll_count = CInt(pinginterval / fastpinginterval)   'always poll if fast polling enabled
                Else
                    pstruct.slow_poll_count += 1        ' increment slow poll counter
                End If

                ' slow_poll_count holds how many more fast cycles to do before we can poll this node again
                If pstruct.slow_poll_count >= CInt(pinginterval / fastpinginterval) Then
                    ' if flag is set, don't check this node - it is disabled
                    If (node_concurrent_dictionary(key).node_control_bits And 1) = 0 Then
                        ' A node with control bit 1 starts no thread, but its counter is still
                        ' reset below.
                        p = ping_concurrent_dictionary(key)
                        ' lock is True while PingThread is working on this node. The node is
                        ' logged and skipped for this round instead of getting a second thread.
                        If Not p.lock Then
                            trd = New Thread(AddressOf PingThread)
                            ' Only the thread for the node at position node_count is a foreground
                            ' thread. The process does not end while it runs, and the background
                            ' ones are abandoned on exit.
                            If node_counter = node_count Then
                                trd.IsBackground = False      ' foreground thread for last node
                            Else
                                trd.IsBackground = True       ' background thread
                            End If
                            trd.Start(key)
                            ' StatusTimer's interval is the ping timeout, so it reads results once
                            ' the pings started here have had their full timeout.
                            start_status_timer = True
                        Else
                            Logg("Node " & key & " is Locked!")
                        End If
                    End If
                    pstruct.slow_poll_count = 0
                End If
                polling_dictionary(key) = pstruct
            Next
        End If

        If start_status_timer Then StatusTimer.Enabled = True

        ' Only flags the day change. Logg renames the file on its next call, still using the old
        ' the_date.
        If (Not rolloverlogfile) Then ' day change not yet flagged
            If Date.Today <> CDate(the_date) Then
                rolloverlogfile = True
            End If
        End If

        ' The tick does not wait for the pings, so the timer is off only while threads are being
        ' started.
        PingTimer.Enabled = True ' restart ping timer
    End Sub
    ''' <summary>
    ''' concurrent ping thread
    ''' </summary>
    ''' <param name="key">index into nn_conccurent_dictionary</param>
    Public Sub PingThread(ByVal key As String)  ' second thread to do the pinging
        ' Runs on its own thread, one per ping. ping_struct is a Structure, so p is a copy taken
        ' at the start and stored back whole at the end. Any change other code makes to this entry
        ' in between is replaced.
        Dim ping As New System.Net.NetworkInformation.Ping
        Dim ipaddr As String
        Dim p As ping_struct

        ' prevent multiple thread execution, if it occurs on a node
        p = ping_concurrent_dictionary(key)
        ' The lock is stored before the delay and the ping so the next PingTimer tick sees the
        ' node as busy. The delay below is node_counter milliseconds, using the value the field
        ' holds when that line runs.
        p.lock = True
        ping_concurrent_dictionary(key) = p
        ' counter starts at 1 but node_counter, which is enumerated starts at 1
        ' sleep a little ehich helps a race condition on slow % networks which causes multiple pings to in flight to the same node
        ' but only for the last node ping (the foreground thread)
        Thread.Sleep(node_counter)


        ' Reset before the ping. It stays "!" unless this ping succeeds.
        p.reply_address = "!"
        p.seq += 1
        Dim data As String = "Network Notepad Ping Packet " & p.seq.ToString
        Dim pingbuffer As Byte() = System.Text.Encoding.ASCII.GetBytes(data)

        ' make sure we use the ip4 address instead of resolving with potential ip6 address
        ipaddr = key
        Try
            ' The first IPv4 address wins. Lookup errors are ignored: the key is then pinged as it
            ' stands and resolved_address keeps its earlier value.
            For Each Address As IPAddress In System.Net.Dns.GetHostAddresses(key)
                If Address.AddressFamily = Sockets.AddressFamily.InterNetwork Then
                    ipaddr = Address.ToString
                    p.resolved_address = ipaddr

                    Exit For
                End If
            Next
        Catch
        End Try

        ' If Send throws, a previous 0 or -1 becomes 999. Any other earlier newstate is kept, and
        ' reply still holds the previous reply.
        Try
            ' newstate is the IPStatus value: 0 for Success, 11010 for TimedOut. reply is kept for
            ' the RoundtripTime shown in the grid.
            p.reply = ping.Send(ipaddr, timeout, pingbuffer, options)
            p.newstate = CInt(p.reply.Status)

            ' A Success with no reply address is stored as 999, which is shown as a timeout.
            If p.reply.Address Is Nothing Then
                If p.newstate = 0 Then p.newstate = 999
            End If

        Catch ex As Exception ' invalid address
            ' if I cancel the program using Network Notepad it calls sendrmessage and if the responder is busy it returns an error
            If p.newstate = 0 Or p.newstate = -1 Then p.newstate = 999
        End Try
        ping.Dispose()
        ' Each success raises up_retry_counter and lowers down_retry_counter by one, and each
        ' failure does the reverse, both within 0 to the limit. With limit 3 and up_retry_counter
        ' at 0, four replies in a row are needed: the first three raise it to 1, 2 and 3 and are
        ' transitional, and the fourth is confirmed.
        If p.newstate = 0 Then
            ' Reached only with newstate 0, which needs a completed Send with a reply address.
            p.reply_address = p.reply.Address.ToString

            If p.up_retry_counter < p.up_retries Then
                p.up_retry_counter += 1
                p.transitioning = True
            Else
                p.transitioning = False
            End If
            If p.down_retry_counter > 0 Then p.down_retry_counter -= 1
        Else    ' down

            If p.down_retry_counter < p.down_retries Then
                p.down_retry_counter += 1
                p.transitioning = True
            Else
                p.transitioning = False
            End If

            If p.up_retry_counter > 0 Then p.up_retry_counter -= 1
        End If
        ' Clearing the lock and storing the result happen in one write, so a reader never sees the
        ' new result with the lock still set.
        p.lock = False
        ping_concurrent_dictionary(key) = p ' update the concurrent dictionary

    End Sub

    ''' <summary>
    ''' Convert ping state code to string
    ''' </summary>
    Public Function LookupState(ByRef state As Integer) As String
        ' Maps IPStatus codes, plus 999 for a failed or addressless reply, 0 for up and -1 for not
        ' yet known. Some texts end with a line break and some do not, so the cell's line count
        ' depends on the code.
        Select Case state

            Case 11010
                Return "Down, Request Timed Out"
            Case 11001
                Return "Down, Buffer Too Small"
            Case 11002
                Return "Down, Destination Net Unreachable"
            Case 11003
                Return "Down, Destination Host Unreachable"
            Case 11004
                Return "Down, Destination Protocol Unreachable"
            Case 11005
                Return "Down, Destination Port Unreachable"
            Case 11006
                Return "Down, No Resources" & vbCrLf
            Case 11007
                Return "Down, Bad Option" & vbCrLf
            Case 11008
                Return "Down, Hardware Error"
            Case 11009
                Return "Down, Packet Too Big"
            Case 11011
                Return "Down, Bad Request" & vbCrLf
            Case 11012
                Return "Down, Bad Route" & vbCrLf
            Case 11013
                Return "Down, TimeToLive Expired Transit"
            Case 11014
                Return "Down, TimeToLive Expired Reassembly"
            Case 11015
                Return "Down, Parameter Problem"
            Case 11016
                Return "Down, Source Quench"
            Case 11017
                Return "Down, Option Too Big"
            Case 11018
                Return "Down, Bad Destination"
            Case 11032
                Return "Down, Negotiating IPSEC"
            Case 11050
                Return "Down, General Failure"
            Case 999
                Return "Down, Request Timed Out"
            Case 0
                Return "Up"
            Case -1
                Return "Refreshing" & vbCrLf
            Case Else
                Return "Error " & state.ToString & vbCrLf
        End Select
    End Function
    ''' <summary>
    ''' load the ndg file into Network Notepad
    ''' </summary>
    Private Sub NNToolStripButton_Click(sender As Object, e As EventArgs) Handles NNToolStripButton.Click
        Dim j As Integer
        ' The wait below ends when WMReceive stores the handle from the editor's hello.
        NNHwnd = 0  ' wait for helllo response from Network Notepad
        Dim IsRunning As Boolean
        ' Polling pauses during the launch and resumes 2 s after it, only if it was running before.
        If PingTimer.Enabled Then
            IsRunning = True
            PingTimer.Enabled = False
            Application.DoEvents()
        End If

        If IO.File.Exists(dotnetpad) Then
            Shell(dotnetpad & " " & AddQuotes(file_name) & " " & "Hwnd:" & Trim(Handle.ToString), AppWinStyle.NormalFocus, False)

            ' Waits up to 200 x 100 ms = 20 s. DoEvents is needed because the hello arrives through
            ' WndProc on this same thread.
            Do
                Application.DoEvents()
                Thread.Sleep(100)
                j += 1
            Loop Until NNHwnd <> 0 Or j = 200

            If j >= 200 Then
                MsgBox("Timeout waiting for hello message from Network Notepad. Have you installed Network Notepad Professional Edition version 1.3.44 or higher?")
            End If
        Else
            MsgBox("Cannot find Network Notepad (" & dotnetpad & "). Check Setup.")
        End If

        If IsRunning Then
            Thread.Sleep(2000)
            PingTimer.Enabled = True
        End If
    End Sub
    ''' <summary>
    ''' Status timer updates the cells from the ping results, sends state changes to Network Notepad and raises alerts
    ''' </summary>
    Private Sub StatusTimer_Tick(sender As Object, e As EventArgs) Handles StatusTimer.Tick

        ' Each pass compares every node's latest result with what was last reported. It colours
        ' the cell, tells the editor and collects sounds and one combined e-mail.
        Dim newstate, col, row As Integer
        Dim flashflag As Boolean
        ' One shot: PingTimer_Tick enables it again each time it starts a ping thread.
        StatusTimer.Enabled = False
        Dim up_wav_file As String = ""
        Dim down_wav_file As String = ""
        Dim body As String = ""
        Dim total_up_count As Integer = 0
        Dim total_down_count As Integer = 0
        Dim node_status_string As String
        Dim reply_text As String
        Dim node_status As NodeInfo
        Dim ping_status As ping_struct
        Dim poll_status As poll_struct
        Dim nodecount As Integer = 0
        Dim new_row As DataRow
        ' Snapshot, so a refresh requested after this line is not cleared at the end of this pass.
        Dim refresh_all_this_pass As Boolean = refresh_all_cell_colours
        ' Adds rows until columns x rows holds every key. 23 keys in 7 columns need 4 rows, 28
        ' cells.
        If new_nodes_flag Then
            new_nodes_flag = False
            RebuildKeysSortedSet()
            While node_concurrent_dictionary_keys.Count > (table.Columns.Count * table.Rows.Count)
                new_row = table.NewRow
                table.Rows.Add(new_row)
            End While
        End If
        If node_concurrent_dictionary_keys IsNot Nothing Then
            For Each ip_address As String In node_concurrent_dictionary_keys
                node_status = node_concurrent_dictionary(ip_address)
                ping_status = ping_concurrent_dictionary(ip_address)
                poll_status = polling_dictionary(ip_address)
                nodecount += 1                                           ' count number of nodes examined
                newstate = ping_status.newstate                             ' return code from ping-thread
                flashflag = ping_status.transitioning                       ' transition - up or down yet to be confirmed
                ' The position comes from the sorted key order. With 7 columns the 15th node goes
                ' to row 2, column 0.
                row = CInt(Int((nodecount - 1) / column_count)) ' row and column of cell to be updated
                col = (nodecount - 1) Mod column_count
                ' reply_text names the node in log lines and e-mails.
                If ping_status.reply_address <> "!" Then
                    reply_text = "Reply from " & ping_status.reply_address
                Else
                    reply_text = node_status.ip_address
                End If
                ' newstate is 0 up, 997 not monitored, -1 unknown, and any other value is a down
                ' code. ackstate holds the last reported newstate, -1 before any report, 998 while
                ' a transition shows, and 2000 after RefreshDiagram disables the node.
                If newstate = 997 Then
                    ' gray = not monitored
                    DataGridView1.Rows(row).Cells(col).Value = FormatTopLines(node_status.name, ping_status.resolved_address, ip_address) & "Not Monitored"
                    DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.DarkGray
                    node_status.ackstate = 997
                    node_status.flash_counter = 0 ' disable flashing
                    ' A not-monitored node is sent a delete for its address on every pass.
                    SendWindowsMessage("delete " & ip_address, NNHwnd)
                ElseIf newstate = 0 Then ' up
                    DataGridView1.Rows(row).Cells(col).Value = FormatTopLines(node_status.name, ping_status.resolved_address, ip_address) & ping_status.reply.RoundtripTime.ToString & " ms" & vbCrLf
                    ' The block below runs only when the result differs from what was last
                    ' reported. Otherwise at most a colour repaint happens.
                    If newstate <> node_status.ackstate Then
                        ' state change
                        If flashflag Then
                            ' A transition goes to the editor once, because ackstate 998 blocks
                            ' repeats until the state is confirmed. The code is transition up if
                            ' the last confirmed state was down, otherwise transition down.
                            If node_status.ackstate <> 998 Then
                                If node_status.last_confirmed_state = 1000 Then
                                    SendWindowsMessage("N " & nodecount.ToString & " " & node_status.ip_address & " " & ping_status.reply_address & " " & state_transition_up.ToString & " " & node_status.node_control_bits, NNHwnd)
                                    DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Yellow
                                Else
                                    SendWindowsMessage("N " & nodecount.ToString & " " & node_status.ip_address & " " & ping_status.reply_address & " " & state_transition_down.ToString & " " & node_status.node_control_bits, NNHwnd)
                                    DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Orange
                                End If
                            End If
                            node_status.ackstate = 998
                            node_status.flash_counter = 0
                            ' Transitional nodes are pinged on every tick until confirmed.
                            poll_status.fast_poll = True
                        Else
                            ' Only a confirmed up after a confirmed down raises sound, e-mail and
                            ' a change log line. Control bit 2 stops the sound, 4 the log lines
                            ' and 8 the e-mail.
                            If node_status.last_confirmed_state = 1000 Then
                                ' down to up

                                ' generate alerts
                                If (node_status.node_control_bits And 2) = 0 Then up_wav_file = node_status.up_wav

                                ' email up alert
                                If (node_status.node_control_bits And 8) = 0 Then
                                    ' The counter is raised before the test. With max_emails 10,
                                    ' changes 1 to 10 go into the mail and the 10th also adds the
                                    ' limit line. From the 11th on only a log line is written
                                    ' until EmailLimitTimer clears the counter. max_emails 0 means
                                    ' no limit, and the limit line then never appears.
                                    node_status.email_counter += 1
                                    ' email user if email counter limit not reached or in unlimited mode
                                    If node_status.email_counter <= max_emails Or max_emails = 0 Then
                                        body += DateTime.Now.ToString & " Node " & node_status.name & " (" & reply_text & ") " & "changed state to up." & vbCrLf
                                        If node_status.email_counter = max_emails Then
                                            body += DateTime.Now.ToString & " Email for limit reached for Node " & node_status.name & " (" & reply_text & ")" & vbCrLf
                                        End If
                                    Else
                                        If (node_status.node_control_bits And 4) = 0 Then Logg("Email limit reached for Node " & node_status.name & " (" & reply_text & ")")
                                    End If
                                Else
                                    If (node_status.node_control_bits And 4) = 0 Then Logg("Email alerts are disabled for Node " & node_status.name & " (" & reply_text & ")")
                                End If


                                ' don't log first state transition if just started monitoring state
                                If node_status.ackstate <> -1 Then
                                    If (node_status.node_control_bits And 4) = 0 Then Logg("Node " & node_status.name & " (" & reply_text & ") " & "changed state to Up.")
                                    ' Bit 15 (32768) marks a change seen while monitoring, as
                                    ' against an initial state. With StateUp 1 the editor receives
                                    ' 32769.
                                    node_status_string = Trim(Str(state_up Or 32768))
                                Else
                                    node_status_string = Trim((state_up).ToString)
                                End If
                                total_up_count += 1
                                ' With defaults, 20 x (1000 / 500) = 40 FlashTimer ticks, 20 s of
                                ' flashing. One tick is added when flash_sync is True at this
                                ' moment.
                                node_status.flash_counter = flash_time * (1000 / FlashTimer.Interval)
                                If flash_sync Then node_status.flash_counter += 1
                            Else
                                ' second thread to up so always green as always green until up confirmed
                                node_status_string = Trim((state_up).ToString)
                                ' Steady green is painted only when no flash is running.
                                ' FlashTimer paints the final colour when its count ends.
                                If node_status.flash_counter = 0 Then DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.SpringGreen
                            End If
                            ' Message format is "N <position> <address> <reply address> <state
                            ' code> <control bits>". The position is the 1-based place in the
                            ' sorted key set, so it changes when nodes are added or removed.
                            SendWindowsMessage("N " & nodecount.ToString & " " & node_status.ip_address & " " & ping_status.reply_address & " " & node_status_string & " " & node_status.node_control_bits, NNHwnd)
                            If node_status.ackstate = -1 Then       ' log initial state instead of state change
                                If (node_status.node_control_bits And 4) = 0 Then Logg("Node " & node_status.name & " (" & reply_text & ") " & "initial state is Up.")
                            End If
                            ' update our record
                            node_status.ackstate = newstate
                            ' 0 records a confirmed up.
                            node_status.last_confirmed_state = 0
                            ' A confirmed state returns the node to slow polling.
                            poll_status.fast_poll = False
                        End If
                    Else
                        ' Unchanged cells are repainted only after RefreshDiagram asks for it.
                        ' Cells still flashing are left to FlashTimer.
                        If refresh_all_cell_colours And node_status.flash_counter = 0 Then
                            DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.SpringGreen
                        End If
                    End If
                Else ' down
                    DataGridView1.Rows(row).Cells(col).Value = FormatTopLines(node_status.name, ping_status.resolved_address, ip_address) & LookupState(newstate)
                    If newstate <> node_status.ackstate Then
                        ' state change
                        If flashflag Then
                            ' transitional state

                            If node_status.ackstate <> 998 Then
                                If node_status.last_confirmed_state = 1000 Then
                                    ' send Network Notepad a transition up wav message
                                    ' 1000 = up, so if we last confirmed up, this must be an up transition
                                    SendWindowsMessage("N " & nodecount.ToString & " " & node_status.ip_address & " " & ping_status.reply_address & " " & state_transition_up.ToString & " " & node_status.node_control_bits, NNHwnd)
                                    DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Yellow
                                Else
                                    SendWindowsMessage("N " & nodecount.ToString & " " & node_status.ip_address & " " & ping_status.reply_address & " " & state_transition_down.ToString & " " & node_status.node_control_bits, NNHwnd)
                                    DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Orange
                                End If
                            End If
                            node_status.ackstate = 998
                            node_status.flash_counter = 0  'disable for down transitions
                            poll_status.fast_poll = True
                        Else
                            ' transition complete - send to Network Notepad

                            If node_status.ackstate = -1 Or node_status.ackstate = 997 Then
                                ' initial state
                                If (node_status.node_control_bits And 4) = 0 Then Logg("Node " & node_status.name & " (" & reply_text & ") " & "initial state is " & LookupState(newstate) & ".")
                                ' 997 also counts as initial, so a node coming back from not
                                ' monitored reports without bit 15.
                                node_status_string = Trim(state_down.ToString)

                            Else
                                node_status_string = Trim((state_down Or 32768).ToString)
                            End If

                            ' Down alerts follow only a confirmed up. A down after an unknown
                            ' state only logs the initial state.
                            If node_status.last_confirmed_state = 0 Then    ' last state was up
                                ' up to down

                                ' generate alerts
                                If (node_status.node_control_bits And 2) = 0 Then down_wav_file = node_status.down_wav

                                ' email down alert
                                If (node_status.node_control_bits And 8) = 0 Then
                                    node_status.email_counter += 1
                                    ' email user if email counter limit not reached or in unlimited mode
                                    If node_status.email_counter <= max_emails Or max_emails = 0 Then
                                        body += DateTime.Now.ToString & " Node " & node_status.name & " (" & reply_text & ") " & "changed state to " & LookupState(newstate) & "." & vbCrLf
                                        If node_status.email_counter = max_emails Then
                                            body += DateTime.Now.ToString & " Email for limit reached for Node " & node_status.name & " (" & reply_text & ")" & vbCrLf
                                        End If
                                    Else
                                        If (node_status.node_control_bits And 4) = 0 Then Logg("Email limit reached for Node " & node_status.name & " (" & reply_text & ")")
                                    End If
                                Else
                                    If (node_status.node_control_bits And 4) = 0 Then Logg("Email alerts are disabled for Node " & node_status.name & " (" & reply_text & ")")
                                End If

                                ' don't log first state transition
                                If node_status.ackstate <> -1 Then
                                    If (node_status.node_control_bits And 4) = 0 Then Logg("Node " & node_status.name & " (" & reply_text & ") " & "changed state to " & LookupState(newstate) & ".")
                                    node_status_string = Trim((state_down Or 32768).ToString)    ' change node color to red when confirmed state change to down

                                Else
                                    node_status_string = Trim(state_down.ToString)
                                End If
                                total_down_count += 1
                                node_status.flash_counter = flash_time * (1000 / FlashTimer.Interval)
                            Else ' second thread ended
                                If node_status.flash_counter = 0 Then DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Red
                            End If
                            ' A change from one down code to another only updates ackstate and the
                            ' cell. The editor is not told, because ackstate then holds a down
                            ' code.
                            If (node_status.ackstate = 0) Or (node_status.ackstate = 998) Or (node_status.ackstate = -1) Or node_status.ackstate = 997 Then
                                ' l to o transition or initial state or from up to regressing
                                SendWindowsMessage("N " & nodecount.ToString & " " & node_status.ip_address & " " & ping_status.reply_address & " " & node_status_string & " " & node_status.node_control_bits, NNHwnd)
                            End If
                            ' 1000 records a confirmed down.
                            node_status.last_confirmed_state = 1000
                            ' update our node record
                            node_status.ackstate = newstate
                            poll_status.fast_poll = False
                        End If
                    Else
                        If refresh_all_cell_colours And node_status.flash_counter = 0 Then
                            DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Red
                        End If
                    End If
                End If
                ' update our record
                node_concurrent_dictionary(ip_address) = node_status
                polling_dictionary(ip_address) = poll_status
            Next
            If refresh_all_this_pass Then refresh_all_cell_colours = False

            ' if we didn't fill a full row, then blank out the rest
            If col < column_count - 1 Then
                ' col and row still hold the last node's position, so the cells after it in the
                ' last row are blanked.
                For col1 As Integer = col + 1 To column_count - 1
                    DataGridView1.Rows(row).Cells(col1).Value = ""
                    DataGridView1.Rows(row).Cells(col1).Style.BackColor = Color.White
                Next
            End If

            ' delete any extra rows
            Do While (row < (DataGridView1.RowCount - 1))
                ' Keeps exactly row + 1 grid rows, which drops rows left over after nodes were
                ' deleted.
                DataGridView1.Rows.RemoveAt(DataGridView1.Rows.Count - 1)
            Loop

            ' At most one up sound and one down sound play per pass. The last node in key order
            ' that set one wins.
            If up_wav_file <> "" Then
                If IO.File.Exists(up_wav_file) Then
                    PlayWav(up_wav_file)
                Else
                    Logg("File does not exist: " & up_wav_file)
                End If
            End If

            If down_wav_file <> "" Then
                If IO.File.Exists(down_wav_file) Then
                    PlayWav(down_wav_file)
                Else
                    Logg("File does not exist: " & down_wav_file)
                End If
            End If

            ' send email if any changes
            If emailaddr.Length > 0 Then
                ' One e-mail per pass combines all changes. None is sent without a recipient or
                ' when no change was added.
                If body.Length > 0 Then
                    Dim subject_txt As String = "Node Alert"
                    If total_up_count > 0 And total_down_count > 0 Then
                        subject_txt = "Nodes changed state"
                    ElseIf total_up_count > 0 Then
                        If total_up_count > 1 Then
                            subject_txt = "Nodes Up"
                        Else
                            subject_txt = "Node Up"
                        End If
                    ElseIf total_down_count > 0 Then
                        If total_down_count > 1 Then
                            subject_txt = "Nodes Down"
                        Else
                            subject_txt = "Node Down"
                        End If
                    End If
                    SendEmail(subject_txt, body, emailaddr, fromemailaddr, emailserver, emailport, emailusername, emailpassword, socket_options)

                End If
            End If
        End If

        ' Leaves no cell highlighted as selected.
        DataGridView1.CurrentCell = Nothing

    End Sub
    ''' <summary>
    ''' Send a string message to other application
    ''' </summary>
    ''' <param name="a">text to send</param>
    ''' <param name="hwnd">handle of other application</param>
    Private Sub SendWindowsMessage(ByRef a As String, ByVal hwnd As Integer)
        ' Sends nothing without a handle or for empty text, so callers may call it while no editor
        ' is attached. Message number 1024 is also the one WndProc accepts.
        If hwnd <> 0 And a <> "" Then
            BS.SendStringPublic(hwnd, 1024, 0, a)
        End If
    End Sub
    ''' <summary>
    ''' Event raised when a string message is received
    ''' </summary>
    ''' <param name="parameters">parameters sent by other application</param>
    Private Sub WMReceive(ByVal parameters As String) Handles BS.StringOK
        ' Commands: hello <handle>, terminate, end, refresh, soundon and soundoff. Any other
        ' command is ignored. Tokens go into the shared local_arg buffer.
        LocalArgExtract(parameters, " ", local_arg, local_argn)
        Dim n As NodeInfo
        Dim p As ping_struct
        Select Case LCase(local_arg(1))
            Case "hello"
                NNHwnd = Val(local_arg(2))
                ' The editor is told to end when this program closes, since its handle came from
                ' hello.
                Close_nn_on_exit = True
                NNToolStripButton.Enabled = False
                Logg("Received Network Notepad handle:" & NNHwnd.ToString)
                SendWindowsMessage("FlashTime " & flash_time.ToString, NNHwnd)

                ' if Network Notepad handle is invalid or has changed then reset all node responses to force an update
                ' to Network Notepad of current state
                If node_concurrent_dictionary_keys IsNot Nothing Then
                    ' Every monitored node goes back to unknown with both retry counters at their
                    ' limits. The next result for each is then a confirmed initial state and is
                    ' sent to the new handle. A not-monitored node is never pinged, so it keeps
                    ' 997 and is sent its delete again.
                    For Each ip_address As String In node_concurrent_dictionary_keys
                        n = node_concurrent_dictionary(ip_address)
                        p = ping_concurrent_dictionary(ip_address)
                        n.ackstate = -1
                        If p.newstate <> 997 Then p.newstate = -1
                        p.down_retry_counter = downretries
                        p.up_retry_counter = upretries
                        n.last_confirmed_state = -1
                        node_concurrent_dictionary(ip_address) = n
                        ping_concurrent_dictionary(ip_address) = p
                    Next
                End If
            Case "terminate"
                ' With the handle at zero, SendWindowsMessage sends nothing.
                NNHwnd = 0
                NNToolStripButton.Enabled = True
                Logg("Network Notepad handle released.")
            Case "end"
                Close()
            Case "refresh"
                ' RefreshDiagram blocks this thread for 3000 + timeout ms.
                RefreshDiagram()
            Case "soundon"
                sound_enabled = True
                Text = "NNMonitor"
                Logg(" Audible alerts enabled.")
            Case "soundoff"
                sound_enabled = False
                Text = "NNMonitor [MUTED]"
                Logg(" Audible alerts disabled.")
        End Select
    End Sub
    ''' <summary>
    ''' Override windowproc to read incoming string messages (see buildstring.vb)
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Message 1024 (WM_USER) goes to BS with its LParam and is not passed to the base class.
        ' WMReceive handles the StringOK event of BS.
        Select Case m.Msg
            Case 1024
                BS.c(m.LParam)
            Case Else : MyBase.WndProc(m)
        End Select
    End Sub
    ''' <summary>
    ''' Display string in log file
    ''' </summary>
    ''' <param name="s">string to log</param>
    Public Sub Logg(ByVal s As String)
        ' The list is emptied after 30000 lines. The file, if set, keeps every line.
        If LoggLst.Items.Count > 30000 Then LoggLst.Items.Clear()
        LoggLst.SelectedIndex = -1
        s = DateTime.Now.ToString & " " & s
        LoggLst.Items.Add(s)
        LoggLst.SelectedIndex = LoggLst.Items.Count - 1
        If Len(Module1.logfile) > 0 Then
            ' Rollover happens on the first log line after PingTimer flags a new day. log.txt
            ' becomes log-<old date>.txt in the same folder, with "/" replaced by "-", replacing
            ' any file of that name. the_date moves to today even if the move fails.
            If rolloverlogfile Then
                rolloverlogfile = False
                Dim old_logfile As String = IO.Path.Combine(IO.Path.GetDirectoryName(Module1.logfile), Path.GetFileNameWithoutExtension(logfile) & "-" & the_date.Replace("/", "-") & IO.Path.GetExtension(logfile))
                the_date = CStr(Date.Today)         ' roll over to new day
                Try ' rollover old logile
                    My.Computer.FileSystem.MoveFile(logfile, old_logfile, True)
                Catch
                    AsyncMsgbox("Failed to rollover log file to " & old_logfile, FormStartPosition.CenterScreen, True)
                End Try
            End If
            Try
                ' The file is opened in append mode and closed for each line. On failure the line
                ' stays only in the list and a message box is shown.
                Dim fs As New FileStream(Module1.logfile, FileMode.Append)
                Dim swrite As New StreamWriter(fs)
                swrite.WriteLine(s)
                swrite.Close()
            Catch
                AsyncMsgbox("Failed to write to log file " & logfile, FormStartPosition.CenterScreen, True)
            End Try
        End If
    End Sub
    Private Sub ExitToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExitToolStripMenuItem.Click
        Close()
    End Sub
    ''' <summary>
    ''' Save our location and size in preference record
    ''' </summary>
    Public Sub SaveSettings()

        ' A maximised or minimised window keeps the last normal bounds for the next start.
        If WindowState <> FormWindowState.Minimized AndAlso WindowState <> FormWindowState.Maximized Then
            SaveSetting("nnmon", "User Preferences", "Width", CStr(Width))
            SaveSetting("nnmon", "User Preferences", "Height", CStr(Height))
            SaveSetting("nnmon", "User Preferences", "Top", CStr(Top))
            SaveSetting("nnmon", "User Preferences", "Left", CStr(Left))
        End If
    End Sub
    ''' <summary>
    ''' Read user and Network Notepad email and server user preferences.
    ''' </summary>
    Public Sub ReadSettings()

        ' Missing values take the defaults shown. Val reads a leading number and gives 0 for text.
        ' Settings read with CInt alone, such as SecureSocketOptions, MaxEmails and
        ' MaxEmailTimePeriod, throw on non-numeric text.
        Me.Width = Val(GetSetting("nnmon", "User Preferences", "Width", "800"))
        Me.Height = Val(GetSetting("nnmon", "User Preferences", "Height", "600"))
        Me.Top = Val(GetSetting("nnmon", "User Preferences", "Top", "20"))
        Me.Left = Val(GetSetting("nnmon", "User Preferences", "Left", "20"))

        fastpinginterval = CInt(Val(GetSetting("nnmon", "User Preferences", "FastPingInterval", "1000")))
        pinginterval = CInt(Val(GetSetting("nnmon", "User Preferences", "PingInterval", "3000")))
        downretries = CInt(Val(GetSetting("nnmon", "User Preferences", "DownRetries", "3")))
        upretries = CInt(Val(GetSetting("nnmon", "User Preferences", "UpRetries", "3")))
        timeout = CInt(Val(GetSetting("nnmon", "User Preferences", "Timeout", "2000")))
        ' The status pass fires timeout ms after a ping tick, once the pings it started have had
        ' their full timeout.
        StatusTimer.Interval = timeout

        Dim df As String = "c:\Program Files (x86)\Network Notepad Professional\dotnetpad.exe"
        If IO.File.Exists("c:\Program Files (x86)\Network Notepad Enterprise\NNEnterprise.exe") Then df = "c:\Program Files (x86)\Network Notepad Enterprise\NNEnterprise.exe"
        dotnetpad = GetSetting("nnmon", "User Preferences", "Network Notepad", df)
        logfile = GetSetting("nnmon", "User Preferences", "LogFile", "")
        emailaddr = GetSetting("nnmon", "User Preferences", "ToEmail", "")
        fromemailaddr = GetSetting("nnmon", "User Preferences", "FromEmail", "")
        emailserver = GetSetting("nnmon", "User Preferences", "EmailServer", "")
        emailport = CInt(Val(GetSetting("nnmon", "User Preferences", "EmailPort", "")))
        emailusername = GetSetting("nnmon", "User Preferences", "EmailUsername", "")
        emailpassword = GetSetting("nnmon", "User Preferences", "EmailPassword", "")
        socket_options = CInt(GetSetting("nnmon", "User Preferences", "SecureSocketOptions", "1"))
        max_emails = CInt(GetSetting("nnmon", "User Preferences", "MaxEmails", "10"))
        email_time_limit_period = CInt(GetSetting("nnmon", "User Preferences", "MaxEmailTimePeriod", "60"))
        DownWav = GetSetting("nnmon", "User Preferences", "DownWav", "Down.wav")
        UpWav = GetSetting("nnmon", "User Preferences", "UpWav", "Up.wav")
        RowHeight = CInt(Val(GetSetting("nnmon", "User Preferences", "GridRowHeight", "50")))
        ColWidth = CInt(Val(GetSetting("nnmon", "User Preferences", "GridColWidth", "100")))
        ShowIPAddressToolStripBtn.Checked = GetSetting("nnmon", "User Preferences", "ShowIP", "True") = "True"
        ShowNameToolStripBtn.Checked = GetSetting("nnmon", "User Preferences", "ShowNames", "True") = "True"
        ShowResolvedAddressToolStripBtn.Checked = GetSetting("nnmon", "User Preferences", "ShowReply", "True") = "True"
        SetShowIpAddressButtonIcon()
        SetShowNameButtonIcon()
        flash_time = CInt(Val(GetSetting("nnmon", "User Preferences", "FlashTime", "20")))
        state_down = CInt(Val(GetSetting("nnmon", "User Preferences", "StateDown", "34")))
        state_transition_down = CInt(Val(GetSetting("nnmon", "User Preferences", "StateTransitionDown", "4")))
        state_transition_up = CInt(Val(GetSetting("nnmon", "User Preferences", "StateTransitionUp", "3")))
        state_up = CInt(Val(GetSetting("nnmon", "User Preferences", "StateUp", "1")))
        dgvfont = GetSetting("nnmon", "User Preferences", "Font", "MS Sans Serif")
        dgvfontsize = CSng(Val(GetSetting("nnmon", "User Preferences", "FontSize", "8.25")))
        dgvfontbold = GetSetting("nnmon", "User Preferences", "FontBold", "False") = "True"

        ' following variables are read by nnmon but do not need to be visible in setup form
        notify_executable = GetSetting("nnmon", "User Preferences", "NotifyExecutable", "")
        notify_argument = GetSetting("nnmon", "User Preferences", "NotifyArgument", "")
        notify_log = LCase(GetSetting("nnmon", "User Preferences", "NotifyLog", "False")) = "true"

        ' Read from the "netpadpro" key, not "nnmon".
        sound_enabled = GetSetting("netpadpro", "User Preferences", "SoundOn", "True") = "True"
        ' PingTimer runs at the fast rate. Slow polling is counted in these ticks.
        PingTimer.Interval = fastpinginterval
    End Sub
    Private Sub SetupToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SetupToolStripMenuItem.Click
        SetupFrm.ShowDialog()
        PingTimer.Interval = fastpinginterval
    End Sub

    Private Sub LogFileToolStripButton_Click(sender As Object, e As EventArgs) Handles LogFileToolStripButton.Click
        If IO.File.Exists(logfile) Then
            Shell("notepad " & AddQuotes(logfile), AppWinStyle.NormalFocus)
        Else
            MsgBox("Log File does not exist.")
        End If
    End Sub
    ''' <summary>
    ''' Reset email limit counter (if set) to 0 on elapse of timer
    ''' </summary>
    Private Sub EmailLimitTimer_Tick(sender As Object, e As EventArgs) Handles EmailLimitTimer.Tick
        Dim n As NodeInfo
        ' The timer ticks every 60000 ms, so with MaxEmailTimePeriod 60 all counters clear
        ' together once every 60 minutes, whenever each node last sent mail.
        minute_counter += 1
        If minute_counter >= Module1.email_time_limit_period Then
            minute_counter = 0
            If node_concurrent_dictionary_keys IsNot Nothing Then
                For Each key As String In node_concurrent_dictionary_keys
                    n = node_concurrent_dictionary(key)
                    n.email_counter = 0
                    node_concurrent_dictionary(key) = n
                Next
            End If
        End If
    End Sub

    Private Sub ExitToolStripButton1_Click(sender As Object, e As EventArgs) Handles ExitToolStripButton1.Click
        Close()
    End Sub

    ''' <summary>
    ''' Replaces the data source, which drops every cell value and colour. Callers either follow
    ''' with RedrawTable or leave the cells to the next status pass.
    ''' </summary>
    Private Sub InitTable()
        Dim col, row As Integer
        table = New DataTable

        node_count = node_concurrent_dictionary.Count

        For i As Integer = 1 To column_count    ' add # of columns
            Dim dc As DataColumn = New DataColumn
            dc.DataType = System.Type.GetType("System.String")
            table.Columns.Add(dc)
        Next

        ' Rows = node_count \ column_count, plus one for any remainder: 23 nodes in 7 columns give
        ' 3 + 1 rows.
        For i As Integer = 1 To node_count \ column_count   ' add # of rows (this # is calculated from the # of table columns not the # of DGVs columns)
            Dim dr As DataRow = table.NewRow
            table.Rows.Add(dr)
        Next

        If node_count Mod column_count > 0 Then         ' add next row if remainder <> 0
            Dim dr As DataRow = table.NewRow
            table.Rows.Add(dr)
        End If

        DataGridView1.DataSource = table
        DataGridView1.DefaultCellStyle.WrapMode = DataGridViewTriState.True
        DataGridView1.AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.None
        col = 0
        row = 0
        For i As Integer = 1 To node_count
            DataGridView1.Rows(row).Cells(col).Value = vbCrLf & vbCrLf & vbCrLf
            col += 1
            If col = column_count Then col = 0 : row += 1   ' increment column and row # and wrap round
        Next
        For Each grid_row As DataGridViewRow In DataGridView1.Rows
            ' CellPainting applies RowHeight again on every paint.
            grid_row.Height = RowHeight
        Next grid_row
    End Sub

    ''' <summary>
    ''' Rebuilds text and colours from the stored results without pinging. Transitional cells get
    ''' flash_counter 1, so the next FlashTimer tick paints their state colour once.
    ''' </summary>
    Private Sub RedrawTable()
        Dim col, row, newstate As Integer
        Dim nodecount = 0
        Dim n As NodeInfo
        Dim p As ping_struct

        If node_concurrent_dictionary_keys IsNot Nothing Then
            For Each key As String In node_concurrent_dictionary_keys
                nodecount += 1
                n = node_concurrent_dictionary(key)
                p = ping_concurrent_dictionary(key)
                newstate = p.newstate
                row = CInt(Int((nodecount - 1) / column_count))
                col = (nodecount - 1) Mod column_count
                If newstate = 997 Then
                    ' gray = not monitored
                    DataGridView1.Rows(row).Cells(col).Value = FormatTopLines(n.name, p.resolved_address, key) & "Not Monitored"
                    DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.DarkGray
                ElseIf newstate = 0 Then ' Up
                    ' Up shows green only once the up counter has reached its limit.
                    If p.up_retry_counter >= p.up_retries Then
                        DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.SpringGreen
                        DataGridView1.Rows(row).Cells(col).Value = FormatTopLines(n.name, p.resolved_address, key) & p.reply.RoundtripTime.ToString & " ms" & vbCrLf
                    Else
                        DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Yellow ' transition state up
                        DataGridView1.Rows(row).Cells(col).Value = FormatTopLines(n.name, p.resolved_address, key) & p.reply.RoundtripTime.ToString & " ms" & vbCrLf
                        n.flash_counter = 1 ' enable flashing
                        node_concurrent_dictionary(key) = n
                    End If
                ElseIf newstate = -1 Then ' Refreshing
                    DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.White
                    DataGridView1.Rows(row).Cells(col).Value = FormatTopLines(n.name, p.resolved_address, key) & "Unknown." & vbCrLf
                Else ' down
                    If p.down_retry_counter >= p.down_retries Then
                        DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Red
                        DataGridView1.Rows(row).Cells(col).Value = FormatTopLines(n.name, p.resolved_address, key) & LookupState(p.newstate)
                    Else
                        DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Orange ' transition state down
                        DataGridView1.Rows(row).Cells(col).Value = FormatTopLines(n.name, p.resolved_address, key) & LookupState(p.newstate)
                        n.flash_counter = 1 ' enable flashing
                        node_concurrent_dictionary(key) = n

                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Runs on every cell paint, so any other row height or column width is replaced by RowHeight
    ''' and ColWidth. A user drag changes them first through the Changed handlers below.
    ''' </summary>
    Private Sub DataGridView1_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DataGridView1.CellPainting
        ' http :// www.codeproject.com /Tips/506671/Setting-Row-Height-and Column-Width-at-Run-Time
        ' trap to force rowheight in gridview if user or win10 resets it

        If (e.RowIndex <> -1 And RowHeight <> 0) Then DataGridView1.Rows(e.RowIndex).Height = RowHeight
        If (e.ColumnIndex <> -1 And ColWidth <> 0) Then DataGridView1.Columns(e.ColumnIndex).Width = ColWidth

    End Sub

    Private Sub DataGridView1_RowHeightChanged(sender As Object, e As DataGridViewRowEventArgs) Handles DataGridView1.RowHeightChanged
        ' Saved on every change, including those CellPainting makes.
        RowHeight = e.Row.Height
        SaveSetting("nnmon", "User Preferences", "GridRowHeight", RowHeight.ToString)

        ' following not necessary as row heights are deterministic and controlled by Network Notepad
        ' if I tried to alkllow variable line length and different line heights. 
        ' there would be complex code required in the DGV to e consistent and force refresh
        DataGridView1.Invalidate()

    End Sub

    Private Sub DataGridView1_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged
        ColWidth = e.Column.Width
        SaveSetting("nnmon", "User Preferences", "GridColWidth", CStr(ColWidth))

        ' not req'd as handled in Form1_Resize
        DataGridView1.Invalidate()
    End Sub

    ''' <summary>
    ''' Returns up to two lines, the name and then the address. The resolved IPv4 address is used
    ''' when that option is on and it is not "!". Each line ends in a line break so the state text
    ''' follows on its own line.
    ''' </summary>
    Private Function FormatTopLines(ByRef name As String, ByRef resolved_address As String, ByRef ip_address As String) As String
        Dim s As New System.Text.StringBuilder
        If ShowNameToolStripBtn.Checked Then s.AppendLine(name)
        If ShowIPAddressToolStripBtn.Checked Then
            If ShowResolvedAddressToolStripBtn.Checked Then
                If resolved_address <> "!" Then
                    s.AppendLine(resolved_address)
                Else
                    s.AppendLine(ip_address)
                End If
            Else
                s.AppendLine(ip_address)
            End If
        End If
        Return s.ToString
    End Function

    Private Sub ShowIPAddressToolStripBtn_Click(sender As Object, e As EventArgs) Handles ShowIPAddressToolStripBtn.Click
        SetShowIpAddressButtonIcon()
        SaveSetting("nnmon", "User Preferences", "ShowIP", CStr(ShowIPAddressToolStripBtn.Checked))
        RedrawTable()
    End Sub

    Private Sub ShowNameToolStripBtn_Click(sender As Object, e As EventArgs) Handles ShowNameToolStripBtn.Click
        SetShowNameButtonIcon()
        SaveSetting("nnmon", "User Preferences", "ShowNames", CStr(ShowNameToolStripBtn.Checked))
        RedrawTable()
    End Sub

    Private Sub ShowResolvedAddressToolStripBtn_Click(sender As Object, e As EventArgs) Handles ShowResolvedAddressToolStripBtn.Click
        SaveSetting("nnmon", "User Preferences", "ShowReply", CStr(ShowResolvedAddressToolStripBtn.Checked))
        RedrawTable()
    End Sub

    Public Sub SetShowIpAddressButtonIcon()
        If ShowIPAddressToolStripBtn.Checked Then
            ShowIPAddressToolStripBtn.Image = ImageList1.Images(3)
        Else
            ShowIPAddressToolStripBtn.Image = ImageList1.Images(2)
        End If
    End Sub
    Public Sub SetShowNameButtonIcon()
        If ShowNameToolStripBtn.Checked Then
            ShowNameToolStripBtn.Image = ImageList1.Images(4)
        Else
            ShowNameToolStripBtn.Image = ImageList1.Images(5)
        End If
    End Sub
    Private Sub AboutToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles AboutToolStripMenuItem.Click
        MessageBox.Show(("NNMonitor version " & My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Build & vbCrLf & vbCrLf & "Copyright Example Author" & vbCrLf & "www.vendor.example" & vbCrLf & vbCrLf & "(.Net Framework " & Environment.Version.ToString & ")"), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub DataGridView1_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellContentClick

    End Sub

    Private Sub DataGridView1_Resize(sender As Object, e As EventArgs) Handles DataGridView1.Resize
    End Sub
    Private Sub FlashTimer_Tick(sender As Object, e As EventArgs) Handles FlashTimer.Tick
        ' flash_sync flips every 500 ms. A cell with flash_counter above 0 shows its state colour
        ' when True and white when False. When the counter reaches 0 the state colour is painted
        ' in either phase, so a flash never ends on white.
        flash_sync = Not flash_sync ' flipflop
        Dim newstate, col, row As Integer
        Dim n As NodeInfo
        Dim p As ping_struct

        ' flag set in node record to indicate that for a period up or down node state should be flashing
        Dim nodecount = 0
        If node_concurrent_dictionary_keys IsNot Nothing Then
            For Each ip_address As String In node_concurrent_dictionary_keys
                n = node_concurrent_dictionary(ip_address)
                p = ping_concurrent_dictionary(ip_address)
                nodecount = nodecount + 1
                row = CInt(Int((nodecount - 1) / column_count))
                col = (nodecount - 1) Mod column_count

                If n.flash_counter > 0 Then ' flash state is enabled
                    n.flash_counter -= 1 'decrement flash repeat counter
                    If flash_sync Or n.flash_counter = 0 Then
                        newstate = p.newstate
                        If newstate = 0 Then ' up
                            If p.up_retry_counter >= p.up_retries Then
                                DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.SpringGreen
                            Else
                                DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Yellow
                            End If
                        ElseIf newstate = -1 Then ' unknown
                            DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.White
                        Else ' down
                            If p.down_retry_counter >= p.down_retries Then
                                DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Red
                            Else
                                DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.Orange
                            End If
                        End If
                    Else
                        ' cell flash clear state
                        DataGridView1.Rows(row).Cells(col).Style.BackColor = Color.White
                    End If
                    DataGridView1.InvalidateCell(col, row) ' Mono repaints no cell for a colour change alone

                End If
                ' Written back for every node, flashing or not.
                node_concurrent_dictionary(ip_address) = n
            Next
        End If

    End Sub

    ''' <summary>
    ''' Manually triggered diagram refresh from Network Notepad or from refresh menu or mouse right-click
    ''' </summary>
    Public Sub RefreshDiagram()
        ' Blocks the UI thread for 3000 + timeout ms below, 5 s with the default 2000 ms timeout.
        ' That wait is longer than one ping's timeout.
        Dim page As Integer = 0
        Dim node_status As NodeInfo
        Dim ping_status As ping_struct
        Dim poll_status As poll_struct
        Dim s, ip_address As String
        Dim index As Integer
        Dim IsRunning As Boolean = PingTimer.Enabled
        PingTimer.Enabled = False ' Mutex pinginterval might be larger than user refresh interval, so the pingtimer could trigger before refresh is complete
        StatusTimer.Enabled = False
        Dim version As Double

        ' wait for at least two ping timeout cycles to ensure no ping threads still in flght
        ' this was triggering an exception if Windows machine was under load and a previuous ping thread
        ' was preempted by Windows (e.g. playing a wav file) and then started again before a node state change delete

        Thread.Sleep(3000 + timeout)

        ' Every node is first marked for deletion. The pass below clears the mark for each address
        ' still in the file.
        For Each ip_address In node_concurrent_dictionary_keys
            node_status = node_concurrent_dictionary(ip_address)
            node_status.delete_flag = True 'set all nodes to be pruned in case some old ones no longer exist
            node_concurrent_dictionary(ip_address) = node_status
        Next
        ' first pass to update all nodes - change the ip address in any existing nodes
        Dim fs As New FileStream(file_name, FileMode.Open, FileAccess.Read, FileShare.Read)
        Dim sr As New StreamReader(fs)
        node_count = 0
        Do Until sr.EndOfStream = True
            s = Trim(sr.ReadLine)
            Select Case LCase(SingleArgExtract(s, " ", 1))
                Case "object" ' object 607 572 ip 192.168.1.108 ! ! ! !
                Case "label"
                    LocalArgExtract(s, " ", local_arg, local_argn)
                    ' Label 415 320 20pt MS Sans Serif ip 80 center black=0 ! ! ! 0 50 1
                    If LCase(local_arg(14)) = "ip" Then
                        ip_address = local_arg(5)
                        index = InStr(ip_address, "/")
                        If index > 0 Then
                            ip_address = Strings.Left(ip_address, index - 1)
                        End If
                        If Len(ip_address) > 0 And ip_address <> "!" And InStr(ip_address, ";") = 0 Then
                            ' if version = 10.2 or higher, read node control bits
                            If Not node_concurrent_dictionary.ContainsKey(ip_address) Then
                                ' A new address gets fresh records with fast polling.
                                ' new_nodes_flag makes the next status pass add grid rows.
                                node_status = New NodeInfo
                                ping_status = New ping_struct
                                poll_status = New poll_struct
                                If version >= 10.2 Then
                                    node_status.node_control_bits = Val(local_arg(26))
                                Else
                                    node_status.node_control_bits = 0
                                End If
                                If (node_status.node_control_bits And 1) = 1 Then
                                    ping_status.newstate = 997
                                Else
                                    ping_status.newstate = -1
                                End If
                                ping_status.resolved_address = ip_address           ' In case nn.ndg not resolved as yet
                                ping_status.down_retries = downretries
                                ping_status.down_retry_counter = downretries
                                ping_status.up_retries = upretries
                                ping_status.up_retry_counter = upretries
                                ping_status.reply_address = "!" ' not known yet
                                node_status.ip_address = ip_address
                                node_status.ackstate = -1
                                node_status.last_confirmed_state = -1
                                node_status.object_number = local_arg(13)
                                node_status.page = page
                                node_status.name = "!"
                                node_status.delete_flag = False
                                node_status.up_wav = UpWav
                                node_status.down_wav = DownWav

                                new_nodes_flag = True
                                poll_status.fast_poll = True ' so it does not take up to 30 seconds to come up given vital nodes will always be polled first in new sequence
                                poll_status.slow_poll_count = 0

                            Else    ' node already exists
                                ' An existing address keeps its state, counters and name. Only the
                                ' delete mark and control bits change here.
                                node_status = node_concurrent_dictionary(ip_address)
                                ping_status = ping_concurrent_dictionary(ip_address)
                                poll_status = polling_dictionary(ip_address)
                                node_status.delete_flag = False
                                If version >= 10.2 Then
                                    node_status.node_control_bits = Val(local_arg(26))
                                Else
                                    node_status.node_control_bits = 0
                                End If
                                ' Setting bit 1 now makes the node not monitored. Clearing it
                                ' leaves newstate as it is until the next ping result replaces it.
                                If (node_status.node_control_bits And 1) = 1 Then
                                    node_status.ackstate = 2000
                                    ping_status.newstate = 997
                                End If
                            End If
                            ' update the concurrent dictionaries with the new or modified entry
                            node_concurrent_dictionary(ip_address) = node_status
                            ping_concurrent_dictionary(ip_address) = ping_status
                            polling_dictionary(ip_address) = poll_status
                        End If
                    End If
                Case "page"
                    page += 1
                Case "version"
                    LocalArgExtract(s, " ", local_arg, local_argn)
                    version = Val(local_arg(2))
                Case Else

            End Select
        Loop
        sr.Close()

        ' forley purge any nodes flagged as delete
        For Each ip_address In node_concurrent_dictionary_keys
            ' Removal is from the node and ping dictionaries only, and polling_dictionary keeps
            ' the entry. The loop walks the old key set, which TryRemove does not change.
            node_status = node_concurrent_dictionary(ip_address)
            If node_status.delete_flag Then
                node_concurrent_dictionary.TryRemove(ip_address, node_status)
                ping_status = ping_concurrent_dictionary(ip_address)
                ping_concurrent_dictionary.TryRemove(ip_address, ping_status)
                Logg("Delete " & ip_address)
            End If
        Next

        ' The next status pass repaints unchanged cells as well.
        refresh_all_cell_colours = True ' force all cells to a proper state and repaint
        ' Rebuilt after the purge, so the timers no longer walk deleted addresses.
        BuildNodeConcurrentDictionaryKeys() ' rebuild the name index

        ' second pass to update node names
        page = 0
        fs = New FileStream(file_name, FileMode.Open, FileAccess.Read, FileShare.Read)
        sr = New StreamReader(fs)
        Dim node_name As String
        Try
            Do Until sr.EndOfStream = True
                s = Trim(sr.ReadLine)
                Select Case LCase(SingleArgExtract(s, " ", 1))
                    Case "object"
                    Case "label" ' Label 365 278 20pt MS Sans Serif object "AP2" 180 center black=0 ! ! ! 0 0 1
                        LocalArgExtract(s, " ", local_arg, local_argn)
                        If LCase(local_arg(14)) = "object" Then
                            node_name = QuoteStrip(local_arg(5))
                            If Len(node_name) > 0 And node_name <> "!" Then
                                AddNameToNodeConcurrentDictionary(node_name, CInt(local_arg(13)), page)
                            End If
                        End If
                    Case "page"
                        page += 1
                End Select
            Loop
        Finally
            sr.Close()
        End Try
        Logg("File Read OK")
        ' Polling starts again only if it was running before the refresh. The status pass runs
        ' either way, to show the refreshed diagram.
        PingTimer.Enabled = IsRunning
        StatusTimer.Enabled = True
    End Sub
    ''' <summary>
    ''' Same work as BuildNodeConcurrentDictionaryKeys.
    ''' </summary>
    Public Sub RebuildKeysSortedSet()
        If node_concurrent_dictionary_keys IsNot Nothing Then
            node_concurrent_dictionary_keys.Clear()
        End If
        For Each kvp As KeyValuePair(Of String, NodeInfo) In node_concurrent_dictionary
            node_concurrent_dictionary_keys.Add(kvp.Key)
        Next
    End Sub
    ''' <summary>
    ''' Dump contents of the dictionary structures
    ''' </summary>
    ''' <param name="file">Name of file to write</param>
    ''' <param name="title">Title, usually the date of the writer</param>
    Public Sub CoreDump(ByVal [file] As String, ByVal title As String)
        ' Appends to the named file in the user's Documents folder. The header's column order must
        ' match the writes below. Errors are logged, not raised.
        Try
            Dim n As NodeInfo
            Dim p As ping_struct
            Dim poll_rec As poll_struct
            Dim dump_file As String = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) + "\" + [file]

            Using fs As New FileStream(dump_file, FileMode.Append, FileAccess.Write),
                sw As New StreamWriter(fs, Encoding.Default)

                sw.WriteLine(title)
                sw.WriteLine("key,.reply_address,.up_retries,.up_retry_counter,.up_wav,.down_retries,.down_retry_counter,.down_wav,.reply.status,.newstate,.lock,.ackstate,.slow_poll_count,.fast_poll,.last_confirmed_state,.seq,.transitioning,.email_counter,.object_number,.page,.name,.flash_counter,.resolved_address,.delete_flag,.node_control_bits")

                For Each ip_address As String In node_concurrent_dictionary_keys
                    n = node_concurrent_dictionary(ip_address)
                    p = ping_concurrent_dictionary(ip_address)
                    poll_rec = polling_dictionary(ip_address)
                    sw.Write(ip_address & ",")
                    sw.Write(p.reply_address & ",")
                    sw.Write(p.up_retries.ToString & ",")
                    sw.Write(p.up_retry_counter & ",")
                    sw.Write(n.up_wav & ",")
                    sw.Write(p.down_retries.ToString & ",")
                    sw.Write(p.down_retry_counter.ToString & ",")
                    sw.Write(n.down_wav & ",")

                    If p.reply Is Nothing Then
                        sw.Write("!" & ",")
                    Else
                        sw.Write(p.reply.Status.ToString & ",")
                    End If
                    sw.Write(p.newstate & ",")
                    sw.Write(p.lock & ",")
                    sw.Write(n.ackstate & ",")
                    sw.Write(poll_rec.slow_poll_count & ",")
                    sw.Write(poll_rec.fast_poll & ",")
                    sw.Write(n.last_confirmed_state & ",")
                    sw.Write(p.seq & ",")
                    sw.Write(p.transitioning & ",")
                    sw.Write(n.email_counter & ",")
                    sw.Write(n.object_number & ",")
                    sw.Write(n.page & ",")
                    sw.Write(n.name & ",")
                    sw.Write(n.flash_counter & ",")
                    sw.Write(p.resolved_address & ",")
                    sw.Write(n.delete_flag & ",")
                    sw.WriteLine(n.node_control_bits)
                Next
            End Using

            Logg("Dump complete")
        Catch ex As Exception
            Logg("CoreDump Failed: " & ex.ToString)
        End Try
    End Sub
    Private Sub RefreshToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RefreshToolStripMenuItem.Click
        ' Nothing happens if the current file no longer exists.
        If File.Exists(file_name) Then
            RefreshDiagram()
        End If
    End Sub
#Region "node definitions"
    ''' <summary>
    ''' Node record. A Structure, so each read from the dictionary is a copy, and a change counts
    ''' only once the copy is stored back under its key.
    ''' </summary>
    Public Structure NodeInfo
        ' permanent record array containing current state of each node and changes in progress
        Dim ip_address As String
        Dim up_wav As String
        Dim down_wav As String
        ''' <summary>
        ''' Last newstate reported, or -1, 997, 998 or 2000 as described in StatusTimer_Tick.
        ''' </summary>
        Dim ackstate As Integer
        ''' <summary>
        ''' 0 after a confirmed up, 1000 after a confirmed down, -1 before either.
        ''' </summary>
        Dim last_confirmed_state As Integer
        Dim email_counter As Integer
        Dim object_number As Integer
        Dim page As Integer
        Dim name As String
        Dim flash_counter As Integer
        Dim delete_flag As Boolean
        ''' <summary>
        ''' Bit values: 1 not monitored, 2 no sound, 4 no log lines, 8 no e-mail.
        ''' </summary>
        Dim node_control_bits As Integer
    End Structure
    ''' <summary>
    ''' High speed event driven data structure to handle threading and up /down state changes
    ''' </summary>
    Public Structure ping_struct
        ''' <summary>
        ''' Both counters stay between 0 and their retries value. The retries values are copied from
        ''' the settings when the record is made.
        ''' </summary>
        Dim up_retries As Integer
        Dim up_retry_counter As Integer
        Dim down_retries As Integer
        Dim down_retry_counter As Integer
        Dim reply As System.Net.NetworkInformation.PingReply
        Dim reply_address As String
        Dim newstate As Integer
        Dim transitioning As Boolean
        Dim resolved_address As String
        Dim seq As Integer
        ''' <summary>
        ''' True while PingThread is working on the node. PingTimer_Tick starts no new thread for it
        ''' while set.
        ''' </summary>
        Dim lock As Boolean
    End Structure
    Public Structure poll_struct
        Dim slow_poll_count As Integer 'current number of fast timer cycles to wait before next ping
        ''' <summary>
        ''' True for new and transitional nodes, which are pinged every tick. False after a
        ''' confirmed state.
        ''' </summary>
        Dim fast_poll As Boolean
    End Structure
#End Region

End Class
