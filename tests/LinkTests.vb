''' <summary>The Network Notepad link: launching the editor, its hello, what is sent to it and its commands.</summary>
Public Class LinkTests

    ''' <summary>The editor as Setup names it: the stand-in, with what it prints kept in a file.</summary>
    Private Function EditorScript(output As String) As String
        ' Builds an executable shell script that runs Netpad with every argument passed through
        ' unchanged ("$@") and sends its standard output into the given file. The test then reads
        ' that file to see what the launched program printed. The paths are single-quoted so that
        ' spaces in them survive the shell.
        Dim script As String = Path.GetTempFileName()
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "exec '" & Netpad & "' ""$@"" > '" & output & "'" & vbLf)
        Sh("chmod +x " & script)
        Return script
    End Function

    <Fact>
    Public Sub NetworkNotepadButtonLaunchesTheEditorAndTakesItsHello()
        QuickSettings()
        Dim output As String = Path.GetTempFileName()
        ' The editor path is set to one that does not exist, so the first click has to fail with a
        ' message box before Module1.dotnetpad is pointed at a working script.
        Setting("Network Notepad", "/nowhere/netpad")
        Setting("File", Example)
        Using host As New FormHost()
            ' ClickLater is used because this click is expected to show a message box, and
            ' MessageBoxText then reads that box's text.
            host.ClickLater(host.Form.NNToolStripButton)
            Assert.Equal("Cannot find Network Notepad (/nowhere/netpad). Check Setup.", host.MessageBoxText())
            Module1.dotnetpad = EditorScript(output)
            host.Ui(Sub() host.Form.NNToolStripButton.PerformClick())
            ' Once the program holds an editor handle, the button stays disabled, so a second
            ' editor cannot be linked.
            Assert.False(host.Ui(Function() host.Form.NNToolStripButton.Enabled))
            Assert.Contains("Received Network Notepad handle:", host.Log())
            Assert.True(WaitForText(output, "FlashTime 20"))
        End Using
        ' This check sits outside the Using block because Clear and end only reach the editor when
        ' the form is disposed.
        Assert.True(WaitForText(output, "Clear" & vbLf & "end" & vbLf))
    End Sub

    <Fact>
    Public Sub StateChangesReachTheEditorAgainAfterHelloAndExitSaysClearAndEnd()
        QuickSettings()
        Setting("File", Example)
        Using editor As New EditorListener(), host As New FormHost()
            ' FromEditor makes the form act as if the editor had sent a hello carrying the
            ' listener's handle, which links the two.
            host.FromEditor("hello " & editor.Handle)
            Assert.True(editor.WaitForLine("FlashTime 20"))
            host.Ui(Sub() host.Form.RunToolStripButton1.PerformClick())
            ' Each N line reports one node of the Example diagram. The failure message lists every
            ' line the listener has received.
            Assert.True(editor.WaitForLine("N 1 127.0.0.1 127.0.0.1 1 0"), String.Join("|", editor.Lines()))
            Assert.True(editor.WaitForLine("N 2 127.0.0.2 127.0.0.2 1 0"))
            Assert.True(editor.WaitForLine("delete 127.0.0.3"))
            host.FromEditor("hello " & editor.Handle)
            ' A second hello makes the program send the node states again, so this exact line must
            ' now appear twice, not once.
            Assert.True(WaitFor(Function() editor.Lines().Count(Function(l) l = "N 2 127.0.0.2 127.0.0.2 1 0") = 2))
            host.Ui(Sub() host.Form.ExitToolStripMenuItem.PerformClick())
            Assert.True(editor.WaitForLine("Clear"))
            Assert.True(editor.WaitForLine("end"))
            Assert.True(editor.Ended())
        End Using
    End Sub

    <Fact>
    Public Sub CommandLineHandleGetsHelloAndFlashTimeButNoEnd()
        QuickSettings()
        ' Here the editor's handle comes from the command line as nnhwnd:<handle> instead of from
        ' a hello message.
        Using editor As New EditorListener(), program As Process = StartProgram("nnhwnd:" & editor.Handle)
            Assert.True(editor.WaitForLine("FlashTime 20"))
            Dim hello As String = editor.Lines().First(Function(l) l.StartsWith("hello "))
            ' The program's own hello puts its handle after the six characters "hello ", so this
            ' sends end to the program itself.
            Sh(Netpad & " send " & hello.Substring(6) & " end")
            Assert.True(program.WaitForExit(30000))
            Assert.True(editor.WaitForLine("Clear"))
            ' When the link comes from the command line, exiting still sends Clear but must not
            ' send end.
            Assert.DoesNotContain("end", editor.Lines())
        End Using
    End Sub

    <Fact>
    Public Sub EditorCommandsTerminateSoundRefreshAndEnd()
        QuickSettings()
        Setting("File", Example)
        Using editor As New EditorListener(), host As New FormHost()
            host.FromEditor("hello " & editor.Handle)
            ' Editor commands are handled on the form's own thread, so each effect is polled with
            ' WaitFor and not checked at once.
            Assert.True(host.WaitFor(Function() Not host.Form.NNToolStripButton.Enabled))
            host.FromEditor("terminate")
            Assert.True(host.WaitFor(Function() host.Form.NNToolStripButton.Enabled))
            Assert.Contains("Network Notepad handle released.", host.Log())
            host.FromEditor("soundoff")
            Assert.True(host.WaitFor(Function() host.Form.Text = "NNMonitor [MUTED]"))
            Assert.Contains("Audible alerts disabled.", host.Log())
            host.FromEditor("soundon")
            Assert.True(host.WaitFor(Function() host.Form.Text = "NNMonitor"))
            host.FromEditor("refresh")
            Assert.True(host.WaitFor(Function() host.Log().Contains("File Read OK")))
            host.FromEditor("end")
            Assert.True(WaitFor(Function() host.Form.IsDisposed))
        End Using
    End Sub

    <Fact>
    Public Sub SetupTestLaunchStartsTheEditorOrSaysItIsMissing()
        QuickSettings()
        Dim output As String = Path.GetTempFileName()
        Using host As New FormHost()
            host.ClickLater(host.Form.SetupToolStripMenuItem)
            Dim setup As SetupFrm = DirectCast(host.OpenForm("SetupFrm"), SetupFrm)
            host.Ui(Sub() setup.NNTxt.Text = EditorScript(output))
            host.Press(setup.TestLaunchBtn)
            ' The script's output file ends in a newline once the launched program has printed;
            ' that trimmed output is then the target of send ... end, which closes the program.
            Assert.True(WaitFor(Function() File.ReadAllText(output).EndsWith(vbLf)), "no launch: " & host.Log())
            Sh(Netpad & " send " & File.ReadAllText(output).Trim() & " end")
            host.Ui(Sub() setup.NNTxt.Text = "/nowhere/netpad")
            host.ClickLater(setup.TestLaunchBtn)
            ' This message from Setup has no " Check Setup." ending, unlike the one from the
            ' toolbar button.
            Assert.Equal("Cannot find Network Notepad (/nowhere/netpad)", host.MessageBoxText())
            host.Press(setup.CancelBtn)
        End Using
    End Sub
End Class
