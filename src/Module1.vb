' Shared settings and helper routines live together here: public fields hold ping, retry, email,
' notifier and sound settings read by the helpers. The helpers split strings into tokens that keep
' double-quoted runs whole, send a notification, show queued messages, and play wav files.
' SendEmail picks its route from notify_executable: empty means an SMTP send through MailKit,
' anything else means running that program with a filled-in argument template. Every failure in
' SendEmail is reported through AsyncMsgbox rather than thrown, and notifier output goes to
' Form1.Logg only when notify_log is set.
Imports System.Net.Mail
Imports MimeKit
Imports MailKit.Net.Smtp
Imports MimeKit.Text
Imports MailKit
Imports System.Threading

Module Module1
    Public err_trap As Boolean
    Public suppressing_error_dialog As Boolean = False

    Public pinginterval As Integer
    Public fastpinginterval As Integer
    Public downretries As Integer
    Public upretries As Integer
    Public timeout As Integer
    Public dotnetpad As String
    Public logfile As String
    Public emailaddr As String
    Public fromemailaddr As String
    Public emailserver As String
    Public emailport As Integer
    Public emailusername As String
    Public emailpassword As String
    Public socket_options As Integer
    Public max_emails As Integer
    Public email_time_limit_period As Integer
    Public notify_log As Boolean = False
    Public notify_executable As String
    Public notify_argument As String

    Public sound_enabled As Boolean = True

    Private Declare Function sndPlaySound Lib "WINMM.DLL" Alias "sndPlaySoundA" ( _
            ByVal lpszSoundName As String, ByVal uFlags As Integer) As Integer
    Const SND_SYNC = 0
    Const SND_ASYNC = 1
    Const SND_NODEFAULT = 2
    Const SND_LOOP = 8
    Const SND_NOSTOP = 16
    ''' <summary>
    ''' Module-level flag word that PlayWav rebuilds on every call before passing it to
    ''' sndPlaySound.
    ''' </summary>
    Dim wflags As Long
    Public DownWav As String
    Public UpWav As String
    Public flash_time As Integer
    Public flash_sync As Boolean
    Public state_up As Integer
    Public state_down As Integer
    Public state_transition_up As Integer
    Public state_transition_down As Integer

    ''' <summary>
    ''' Returns the field-th token (1-based), with a quoted token returned with its quotes. For
    ''' example, "a b c" with separator " " and field 2 gives "a" on pass 1, then "b" on pass 2,
    ''' which is returned. Asking for field 3 of "a b" returns "".
    ''' </summary>
    Function SingleArgExtract(ByVal remaining As String, ByVal seperater As String, ByVal field As Integer) As String

        Dim i As Integer

        '... Seperater can be one char, one string, cr               ( & seperater = vbcr )

        'field must be 1, 2, 3 ... n
        i = 0

Startloop:

        remaining = Trim(remaining)
        i = i + 1
        ' An opening quote with no closing quote takes the whole rest of the string as one token.
        If Left(remaining, 1) = Chr(34) Then
            If InStr(2, remaining, Chr(34)) = 0 Then
                SingleArgExtract = remaining
                remaining = ""
                If i <> field Then GoTo Startloop Else GoTo Exitfunction
            Else
                SingleArgExtract = Left(remaining, InStr(2, remaining, Chr(34)))

                If i <> field Then
                    If InStr(2, remaining, Chr(34)) < Len(remaining) Then
                        remaining = Mid(remaining, InStr(2, remaining, Chr(34)) + 1)
                    Else
                        remaining = ""
                    End If
                Else
                    GoTo Exitfunction
                End If
            End If
        Else
            'remaining isn't a quoted string
            If InStr(remaining, seperater) > 0 Then
                SingleArgExtract = Left(remaining, InStr(remaining, seperater) - 1)
                If i <> field Then
                    remaining = Mid(remaining, InStr(remaining, seperater) + Len(seperater))
                Else
                    GoTo Exitfunction
                End If
            Else
                SingleArgExtract = remaining
                If i <> field Then
                    remaining = ""
                Else
                    GoTo Exitfunction
                End If
            End If
        End If
        ' Len is used as a Boolean here, so any non-zero length loops again.
        If Len(remaining) Then GoTo Startloop
        SingleArgExtract = remaining
        If i < field Then
            SingleArgExtract = ""
        End If
Exitfunction:
    End Function

    ''' <summary>
    ''' Fills external_arg from index 1 onward and sets external_argn to the token count. For
    ''' example, "a,b" with separator "," gives arg(1)="a", arg(2)="b" and a count of 2. Errors show
    ''' a MsgBox only when err_trap is set; otherwise they are raised to the caller.
    ''' </summary>
    Sub LocalArgExtract(ByVal remaining As String, ByVal seperater As String, ByRef external_arg() As String, ByRef external_argn As Integer)

        Dim i As Integer
        If err_trap Then On Error GoTo trap

        '... Seperater can be one char, one string, cr               ( & seperater = vbcr )

        external_argn = 1
        i = 1
Startloop:
        ' Trimming happens only for a space separator, so with other separators the spaces around
        ' a token stay part of it.
        If seperater = Chr(32) Then remaining = Trim(remaining)
        If Left(remaining, 1) = Chr(34) Then
            If InStr(2, remaining, Chr(34)) = 0 Then
                external_arg(i) = remaining
                remaining = ""
                i = i + 1
            Else
                external_arg(i) = Left(remaining, InStr(2, remaining, Chr(34)))
                i = i + 1
                If InStr(2, remaining, Chr(34)) < Len(remaining) Then
                    remaining = Mid(remaining, InStr(2, remaining, Chr(34)) + 1)
                Else
                    remaining = ""
                End If
            End If
        Else
            'remaining isn't a quoted string
            If InStr(remaining, seperater) > 0 Then
                external_arg(i) = Left(remaining, InStr(remaining, seperater) - 1)
                i = i + 1
                remaining = Mid(remaining, InStr(remaining, seperater) + Len(seperater))
            Else
                external_arg(i) = remaining
                remaining = ""
                i = i + 1
            End If
        End If
        ' Writes up to index 32 happen without resizing, so the caller's array must already reach
        ' index 32. Past that, the array grows one slot per token.
        If i > 32 Then
            ReDim Preserve external_arg(i)
        End If
        If Len(remaining) Then GoTo Startloop
        ' The loop exits only when remaining is empty, so this clears the slot after the last
        ' token and the count becomes i - 1.
        external_arg(i) = remaining

        If remaining = "" Then external_argn = i - 1 Else external_argn = i
        ' Blanks every slot after the count, so leftovers from an earlier, longer call are not
        ' read as tokens.
        For i = external_argn + 1 To UBound(external_arg)
            external_arg(i) = ""
        Next i
        Exit Sub
trap:
        MsgBox("Error in LocalArgExtract(): " & Err.Number & " " & Err.Description)
    End Sub

    Function AddQuotes(ByVal a As String) As String
        ' Only a space triggers quoting, and any quotes already in the value are left as they are.
        If InStr(a, " ") > 0 Then
            AddQuotes = Chr(34) & a & Chr(34)
        Else
            AddQuotes = a
        End If
    End Function

    ''' <summary>
    ''' Returns 0 on success and 99 on any failure. On the notifier route, 0 is the default result,
    ''' and the program's exit code is not examined.
    ''' </summary>
    Function SendEmail(subject As String, body As String, recipients As String, fromaddr As String, server As String, port As Integer, username As String, password As String, so As Integer) As Integer

        If (Len(notify_executable) = 0) Then
            Dim message As MimeKit.MimeMessage = New MimeKit.MimeMessage()

            Try
                message.From().Add(MimeKit.MailboxAddress.Parse(fromaddr))
                Dim r() As String

                ' Recipients are comma-separated, and each one is parsed separately, so one bad
                ' address fails the whole send before any connection is made.
                r = Split(recipients, ",")
                Dim j As Integer
                For j = 0 To UBound(r)
                    message.To().Add(MimeKit.MailboxAddress.Parse(r(j)))
                Next
                message.Subject = subject
            Catch ex As Exception
                Module1.AsyncMsgbox("SendEmail() error: " & ex.Message)
                SendEmail = 99
                Exit Function
            End Try

            Dim builder As BodyBuilder = New BodyBuilder()
            builder.TextBody = body
            message.Body = builder.ToMessageBody

            Dim client As New MailKit.Net.Smtp.SmtpClient()
            Try
                ' so selects the transport: 0 means plain, 1 means STARTTLS and 2 means TLS from
                ' the start. Any other value leaves the client unconnected, so Authenticate throws
                ' into the Catch and the result is 99.
                Select Case so
                    Case 0
                        client.Connect(server, port, MailKit.Security.SecureSocketOptions.None)
                    Case 1
                        client.Connect(server, port, MailKit.Security.SecureSocketOptions.StartTls)
                    Case 2
                        client.Connect(server, port, MailKit.Security.SecureSocketOptions.SslOnConnect)
                End Select
                client.Authenticate(username, password)
                client.Send(message)
                client.Disconnect(True)
                SendEmail = 0
            Catch ex As Exception
                Module1.AsyncMsgbox("SendEmail() error: " & ex.ToString())
                SendEmail = 99
                Exit Function
            Finally
                ' Runs on both success and failure, so the client is disposed even after the early
                ' Exit Function in the Catch.
                client.Dispose()
            End Try
        Else
            Try
                Dim cmd As New Process()
                cmd.StartInfo.FileName = notify_executable
                ' Each $placeholder in the template is replaced by the escaped value, with $port
                ' taking the number as text. ArgEscape does not add surrounding quotes, so the
                ' template must put quotes around placeholders that can contain spaces.
                cmd.StartInfo.Arguments = notify_argument.Replace("$body", ArgEscape(body)).Replace("$subject", ArgEscape(subject)).Replace("$recipients", ArgEscape(recipients)).Replace("$fromaddr", ArgEscape(fromaddr)).Replace("$server", ArgEscape(server)).Replace("$port", port)
                cmd.StartInfo.UseShellExecute = False
                cmd.StartInfo.RedirectStandardOutput = True
                cmd.StartInfo.RedirectStandardError = True
                cmd.StartInfo.CreateNoWindow = True
                cmd.Start()

                ' Errors are read alongside the output, both before WaitForExit, so the child
                ' cannot block on a full pipe while this waits.
                Dim error_task = cmd.StandardError.ReadToEndAsync()
                Dim output As String = cmd.StandardOutput.ReadToEnd()
                Dim error_ As String = error_task.Result

                cmd.WaitForExit()
                cmd.Dispose()

                If (Module1.notify_log) Then
                    If (Len(output) > 0) Then Form1.Logg(output)
                    If (Len(error_) > 0) Then Form1.Logg(error_)
                End If
            Catch ex As Exception
                Module1.AsyncMsgbox("Error using external notifier: notify_executable=" + notify_executable + " notify_argument=" + notify_argument + ": " + ex.ToString())
                SendEmail = 99
                Exit Function
            End Try
        End If
    End Function

    ''' <summary>
    ''' For example, a"b becomes a\"b, x\ becomes x\\, and a\"b becomes a\\\"b. Trailing backslashes
    ''' are doubled first, and since no quote follows them, the second pass does not touch them
    ''' again.
    ''' </summary>
    Private Function ArgEscape(ByVal value As String) As String
        '... keep embedded quotes from splitting the notifier's arguments
        If value Is Nothing Then Return value
        ' A quote becomes \", and backslashes before a quote or at the end are doubled, so the
        ' notifier receives the value whole, as part of one argument.
        value = System.Text.RegularExpressions.Regex.Replace(value, "(\\+)\z", "$1$1")
        Return System.Text.RegularExpressions.Regex.Replace(value, "(\\*)""", "$1$1\""")
    End Function

    ''' <summary>
    ''' Every message is added to the list, even when the window is not shown because errors are
    ''' being suppressed. Once the list passes 10000 entries it is cleared, which caps its growth.
    ''' </summary>
    Sub AsyncMsgbox(ByVal message As String, Optional ByVal startposition As FormStartPosition = FormStartPosition.CenterScreen, Optional ByVal topmost As Boolean = True)
        AsyncMsgFrm.StartPosition = startposition
        If Module1.suppressing_error_dialog = False Then
            AsyncMsgFrm.TopMost = topmost
            AsyncMsgFrm.Show()
        End If
        If AsyncMsgFrm.AsyncMsgLst.Items.Count > 10000 Then
            AsyncMsgFrm.AsyncMsgLst.Items.Clear()
        End If
        AsyncMsgFrm.AsyncMsgLst.Items.Add(message)
        ' Lets the form repaint so the new message appears at once.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' The flags make playback asynchronous, play no default sound when the file cannot be played,
    ''' and leave a sound that is already playing uninterrupted. The result is sndPlaySound's return
    ''' value, 1 when the file is missing, or 0 when sound is disabled.
    ''' </summary>
    Function PlayWav(ByVal soundname As String) As Long
        Dim newsound As String
        wflags = SND_ASYNC Or SND_NODEFAULT Or SND_NOSTOP
        If Module1.sound_enabled = True Then
            ' A drive letter ("C:") or a leading backslash counts as an absolute path; any other
            ' name is resolved against the application's base directory.
            If Mid$(soundname, 2, 1) = ":" Or Left$(soundname, 1) = "\" Then
                newsound = soundname
            Else
                newsound = AppDomain.CurrentDomain.BaseDirectory & soundname
            End If
            If My.Computer.FileSystem.FileExists(newsound) Then
                PlayWav = sndPlaySound(newsound, wflags)
            Else
                PlayWav = 1
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the text between the first pair of quotes, so "ab"cd (with its quotes) gives ab and
    ''' drops the rest. With no closing quote, only the opening quote is removed.
    ''' </summary>
    Function QuoteStrip(ByVal thestring As String) As String
        '... if a string begins with a quote, strip the quotes.
        If Left(thestring, 1) = Chr(34) Then
            If InStr(Mid(thestring, 2), Chr(34)) > 0 Then
                QuoteStrip = Mid(thestring, 2, InStr(2, thestring, Chr(34)) - 2)
            Else
                QuoteStrip = Mid(thestring, 2)
            End If
        Else
            QuoteStrip = thestring
        End If
    End Function

End Module
