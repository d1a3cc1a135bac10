''' <summary>
''' A settings dialog for the monitor's preferences. Load copies the shared global values into the
''' controls. Validating handlers keep focus in any numeric or address box whose value is out of
''' range. OK writes each control back to its global and saves it with SaveSetting under "User
''' Preferences", while Cancel closes without writing anything. The test buttons for email,
''' launching and sounds use what is in the boxes now, not the saved values, so a setting can be
''' tried before it is accepted.
''' </summary>
Public Class SetupFrm

    Private Sub OKBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OKBtn.Click

        ' Val reads only the leading number, and text that starts with no digits gives 0. The
        ' global gets the parsed number but the raw text is saved, so "5000ms" puts 5000 in the
        ' global and "5000ms" in the stored setting.
        fastpinginterval = Val(FastIntervalTxt.Text)
        SaveSetting("nnmon", "User Preferences", "FastPingInterval", FastIntervalTxt.Text)

        pinginterval = Val(IntervalTxt.Text)
        SaveSetting("nnmon", "User Preferences", "PingInterval", IntervalTxt.Text)

        downretries = Val(DownRetriesTxt.Text)
        SaveSetting("nnmon", "User Preferences", "DownRetries", DownRetriesTxt.Text)

        upretries = Val(UpRetriesTxt.Text)
        SaveSetting("nnmon", "User Preferences", "UpRetries", UpRetriesTxt.Text)

        timeout = Val(TimeoutTxt.Text)
        SaveSetting("nnmon", "User Preferences", "Timeout", TimeoutTxt.Text)
        ' Applying the value to the main form's timer at once makes a new timeout take effect
        ' without a restart. Validation keeps it between 1 and 10000 ms, so the interval is never
        ' set to zero.
        Form1.StatusTimer.Interval = timeout

        dotnetpad = NNTxt.Text
        SaveSetting("nnmon", "User Preferences", "Network Notepad", NNTxt.Text)

        logfile = LogFileTxt.Text
        SaveSetting("nnmon", "User Preferences", "LogFile", LogFileTxt.Text)

        emailaddr = EmailAddrTxt.Text
        SaveSetting("nnmon", "User Preferences", "ToEmail", EmailAddrTxt.Text)

        fromemailaddr = EmailFromTxt.Text
        SaveSetting("nnmon", "User Preferences", "FromEmail", fromemailaddr)

        emailserver = EmailServerTxt.Text
        SaveSetting("nnmon", "User Preferences", "EmailServer", emailserver)

        emailport = Val(EmailServerPortTxt.Text)
        ' Unlike the earlier numeric fields, the port is saved from the parsed number, so "25abc"
        ' is stored as "25".
        SaveSetting("nnmon", "User Preferences", "EmailPort", emailport.ToString)

        emailusername = EmailUsernameTxt.Text
        SaveSetting("nnmon", "User Preferences", "EmailUsername", emailusername)

        emailpassword = EmailPasswordTxt.Text
        SaveSetting("nnmon", "User Preferences", "EmailPassword", emailpassword)

        socket_options = SocketOptionsCombo.SelectedIndex
        ' The combo's position is stored rather than its text, so the meaning of a saved value
        ' depends on the order of the combo's items. It is -1 if nothing is selected.
        SaveSetting("nnmon", "User Preferences", "SecureSocketOptions", socket_options.ToString)

        max_emails = Val(MaxEmailsTxt.Text)
        SaveSetting("nnmon", "User Preferences", "MaxEmails", max_emails)

        email_time_limit_period = Val(EmailLimitMinutesTxt.Text)
        SaveSetting("nnmon", "User Preferences", "MaxEmailTimePeriod", email_time_limit_period)

        DownWav = DownWavTxt.Text
        SaveSetting("nnmon", "User Preferences", "DownWav", DownWav)
        UpWav = UpWavTxt.Text
        SaveSetting("nnmon", "User Preferences", "UpWav", UpWav)

        flash_time = Val(FlashTimeTxt.Text)
        SaveSetting("nnmon", "User Preferences", "FlashTime", flash_time)

        ' The dialog closes only after every setting has been assigned and saved.
        Me.Close()

    End Sub

    Private Sub CancelBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CancelBtn.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' The boxes are filled from the in-memory globals, which OK keeps in step with the saved
    ''' settings.
    ''' </summary>
    Private Sub SetupFrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        FastIntervalTxt.Text = fastpinginterval.ToString
        IntervalTxt.Text = pinginterval.ToString
        DownRetriesTxt.Text = downretries.ToString
        UpRetriesTxt.Text = upretries.ToString
        TimeoutTxt.Text = timeout.ToString
        NNTxt.Text = dotnetpad
        LogFileTxt.Text = logfile
        EmailAddrTxt.Text = emailaddr
        EmailFromTxt.Text = fromemailaddr
        EmailServerTxt.Text = emailserver
        ' These numeric globals are assigned without ToString and rely on implicit conversion to
        ' text.
        EmailServerPortTxt.Text = emailport
        EmailUsernameTxt.Text = emailusername
        EmailPasswordTxt.Text = emailpassword
        ' A stored index below -1 or not less than the item count makes SelectedIndex throw
        ' ArgumentOutOfRangeException.
        SocketOptionsCombo.SelectedIndex = socket_options
        MaxEmailsTxt.Text = max_emails
        EmailLimitMinutesTxt.Text = email_time_limit_period
        DownWavTxt.Text = DownWav
        UpWavTxt.Text = UpWav
        FlashTimeTxt.Text = flash_time.ToString

    End Sub

    ''' <summary>
    ''' The test reads the boxes directly, so unsaved edits to the server, port, credentials or
    ''' socket option are what get tried.
    ''' </summary>
    Private Sub EmailTestBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EmailTestBtn.Click

        Dim test_subject As String
        Dim test_body As String
        Dim to_addr As String
        Dim result As Integer

        'First make email message and then send to recipients.

        to_addr = EmailAddrTxt.Text

        ' Checking for an empty address first gives a different message from a non-empty address
        ' that lacks '@'.
        If Len(to_addr) > 0 Then
            If InStr(to_addr, "@") > 0 Then
                test_subject = "Test Email"
                test_body = "Test Email From NNMonitor"
                result = SendEmail(test_subject, test_body, EmailAddrTxt.Text, EmailFromTxt.Text, EmailServerTxt.Text, Val(EmailServerPortTxt.Text), EmailUsernameTxt.Text, EmailPasswordTxt.Text, SocketOptionsCombo.SelectedIndex)
                ' Only a result of 0 shows the confirmation, and any other result produces no
                ' message from this handler.
                If result = 0 Then
                    MsgBox("Test email sent.")
                End If
            Else
                MsgBox("Invalid to-Email address.")
            End If
        Else
            MsgBox("No to-email address set.")
        End If

    End Sub

    Private Sub IntervalTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles IntervalTxt.Validating
        ' Cancelling the event keeps focus in the box until its value is in range.
        If ValidateIntervalTxt() = False Then e.Cancel = True
    End Sub

    Function ValidateIntervalTxt() As Boolean
        ' The allowed range is 1000 to 300000. An empty box reads as 0 and is rejected, and "500"
        ' is rejected too.
        If Val(IntervalTxt.Text) > 300000 Or Val(IntervalTxt.Text) < 1000 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub FastIntervalTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles FastIntervalTxt.Validating
        If ValidateFastIntervalTxt() = False Then e.Cancel = True
    End Sub

    Function ValidateFastIntervalTxt() As Boolean
        ' The same 1000 to 300000 range applies as for the normal interval.
        If Val(FastIntervalTxt.Text) > 300000 Or Val(FastIntervalTxt.Text) < 1000 Then
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub DownRetriesTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles DownRetriesTxt.Validating
        If ValidateDownRetriesTxt() = False Then e.Cancel = True
    End Sub

    Function ValidateDownRetriesTxt() As Boolean
        ' The allowed range is 0 to 10 retries. An empty box reads as 0 and is accepted.
        If Val(DownRetriesTxt.Text) > 10 Or Val(DownRetriesTxt.Text) < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub UpRetriesTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles UpRetriesTxt.Validating
        If ValidateUpRetriesTxt() = False Then e.Cancel = True
    End Sub

    Function ValidateUpRetriesTxt() As Boolean
        ' The same 0 to 10 range applies as for down retries, and an empty box is accepted as 0.
        If Val(UpRetriesTxt.Text) > 10 Or Val(UpRetriesTxt.Text) < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub TimeoutTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TimeoutTxt.Validating
        If ValidateTimeoutTxt() = False Then e.Cancel = True
    End Sub

    ''' <summary>
    ''' Allowed range is 1 to 10000 ms (StatusTimer's interval). An empty box reads as 0 and is rejected.
    ''' </summary>
    Function ValidateTimeoutTxt() As Boolean
        If Val(TimeoutTxt.Text) > 10000 Or Val(TimeoutTxt.Text) < 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub MaxEmailsTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles MaxEmailsTxt.Validating
        If ValidateMaxEmailsTxt() = False Then e.Cancel = True
    End Sub

    Function ValidateMaxEmailsTxt() As Boolean
        ' The allowed range is 0 to 10000000, and an empty box is accepted as 0.
        If Val(MaxEmailsTxt.Text) > 10000000 Or Val(MaxEmailsTxt.Text) < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub EmailLimitMinutesTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles EmailLimitMinutesTxt.Validating
        If ValidateEmailLimitMinutesTxt() = False Then e.Cancel = True
    End Sub

    Function ValidateEmailLimitMinutesTxt() As Boolean
        ' The allowed range is 0 to 65535 minutes, and an empty box is accepted as 0.
        If Val(EmailLimitMinutesTxt.Text) > 65535 Or Val(EmailLimitMinutesTxt.Text) < 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub TestLaunchBtn_Click(sender As System.Object, e As System.EventArgs) Handles TestLaunchBtn.Click
        ' File.Exists returns False for an empty path, so a blank box shows the message instead of
        ' launching.
        If System.IO.File.Exists(NNTxt.Text) Then
            Shell(NNTxt.Text, AppWinStyle.NormalFocus)
        Else
            MsgBox("Cannot find Network Notepad (" & NNTxt.Text & ")")
        End If
    End Sub

    Private Sub EmailAddrTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles EmailAddrTxt.Validating
        If ValidateEmailAddrTxt() = False Then e.Cancel = True
    End Sub

    Function ValidateEmailAddrTxt() As Boolean
        ' Only non-empty text without '@' is rejected. An empty box passes, so email can be left
        ' unset, which the test button then reports as no address.
        If InStr(EmailAddrTxt.Text, "@") = 0 And EmailAddrTxt.Text.Length > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Private Sub TestWavDownBtn_Click(sender As System.Object, e As System.EventArgs) Handles TestWavDownBtn.Click
        ' A missing or empty path does nothing, with no message, unlike the launch test.
        If System.IO.File.Exists(DownWavTxt.Text) Then PlayWav(DownWavTxt.Text)
    End Sub

    Private Sub TestWavUpBtn_Click(sender As System.Object, e As System.EventArgs) Handles TestWavUpBtn.Click
        If System.IO.File.Exists(UpWavTxt.Text) Then PlayWav(UpWavTxt.Text)
    End Sub

    Private Sub HelpBtn_Click(sender As System.Object, e As System.EventArgs) Handles HelpBtn.Click
        ' Process.Start passes the URL to the system's default handler.
        System.Diagnostics.Process.Start("http://help.example/NNMonitor/Help.html#Setup")
    End Sub

End Class
