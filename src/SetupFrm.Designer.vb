<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetupFrm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SetupFrm))
        Me.OKBtn = New System.Windows.Forms.Button()
        Me.CancelBtn = New System.Windows.Forms.Button()
        Me.HelpBtn = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.PingGroupBox = New System.Windows.Forms.GroupBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.FlashTimeTxt = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TimeoutTxt = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.UpRetriesTxt = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.DownRetriesTxt = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FastIntervalTxt = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.IntervalTxt = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TestLaunchBtn = New System.Windows.Forms.Button()
        Me.NNTxt = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.EmailLimitMinutesTxt = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.MaxEmailsTxt = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.EmailPasswordTxt = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.EmailUsernameTxt = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.EmailServerPortTxt = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.EmailServerTxt = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.EmailFromTxt = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.EmailTestBtn = New System.Windows.Forms.Button()
        Me.EmailAddrTxt = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.TestWavUpBtn = New System.Windows.Forms.Button()
        Me.TestWavDownBtn = New System.Windows.Forms.Button()
        Me.UpWavTxt = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.DownWavTxt = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.LogFileTxt = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.SocketOptionsCombo = New System.Windows.Forms.ComboBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.PingGroupBox.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'OKBtn
        '
        Me.OKBtn.Location = New System.Drawing.Point(298, 302)
        Me.OKBtn.Name = "OKBtn"
        Me.OKBtn.Size = New System.Drawing.Size(75, 22)
        Me.OKBtn.TabIndex = 22
        Me.OKBtn.Text = "OK"
        Me.OKBtn.UseVisualStyleBackColor = True
        '
        'CancelBtn
        '
        Me.CancelBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CancelBtn.Location = New System.Drawing.Point(379, 302)
        Me.CancelBtn.Name = "CancelBtn"
        Me.CancelBtn.Size = New System.Drawing.Size(75, 22)
        Me.CancelBtn.TabIndex = 23
        Me.CancelBtn.Text = "Cancel"
        Me.CancelBtn.UseVisualStyleBackColor = True
        '
        'HelpBtn
        '
        Me.HelpBtn.Location = New System.Drawing.Point(13, 302)
        Me.HelpBtn.Name = "HelpBtn"
        Me.HelpBtn.Size = New System.Drawing.Size(75, 22)
        Me.HelpBtn.TabIndex = 21
        Me.HelpBtn.Text = "Help"
        Me.HelpBtn.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage5)
        Me.TabControl1.Location = New System.Drawing.Point(3, 12)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(463, 282)
        Me.TabControl1.TabIndex = 24
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.PingGroupBox)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(455, 256)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Ping"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'PingGroupBox
        '
        Me.PingGroupBox.Controls.Add(Me.Label22)
        Me.PingGroupBox.Controls.Add(Me.Label23)
        Me.PingGroupBox.Controls.Add(Me.FlashTimeTxt)
        Me.PingGroupBox.Controls.Add(Me.Label16)
        Me.PingGroupBox.Controls.Add(Me.Label15)
        Me.PingGroupBox.Controls.Add(Me.TimeoutTxt)
        Me.PingGroupBox.Controls.Add(Me.Label9)
        Me.PingGroupBox.Controls.Add(Me.Label8)
        Me.PingGroupBox.Controls.Add(Me.UpRetriesTxt)
        Me.PingGroupBox.Controls.Add(Me.Label4)
        Me.PingGroupBox.Controls.Add(Me.DownRetriesTxt)
        Me.PingGroupBox.Controls.Add(Me.Label3)
        Me.PingGroupBox.Controls.Add(Me.FastIntervalTxt)
        Me.PingGroupBox.Controls.Add(Me.Label2)
        Me.PingGroupBox.Controls.Add(Me.IntervalTxt)
        Me.PingGroupBox.Controls.Add(Me.Label1)
        Me.PingGroupBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PingGroupBox.Location = New System.Drawing.Point(3, 3)
        Me.PingGroupBox.Name = "PingGroupBox"
        Me.PingGroupBox.Size = New System.Drawing.Size(449, 250)
        Me.PingGroupBox.TabIndex = 1
        Me.PingGroupBox.TabStop = False
        Me.PingGroupBox.Text = "Ping"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(273, 192)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(12, 13)
        Me.Label22.TabIndex = 15
        Me.Label22.Text = "s"
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(151, 192)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(61, 13)
        Me.Label23.TabIndex = 14
        Me.Label23.Text = "Flash Time:"
        '
        'FlashTimeTxt
        '
        Me.FlashTimeTxt.Location = New System.Drawing.Point(212, 188)
        Me.FlashTimeTxt.Name = "FlashTimeTxt"
        Me.FlashTimeTxt.Size = New System.Drawing.Size(55, 20)
        Me.FlashTimeTxt.TabIndex = 13
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(273, 166)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(20, 13)
        Me.Label16.TabIndex = 12
        Me.Label16.Text = "ms"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(164, 166)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(48, 13)
        Me.Label15.TabIndex = 11
        Me.Label15.Text = "Timeout:"
        '
        'TimeoutTxt
        '
        Me.TimeoutTxt.Location = New System.Drawing.Point(212, 162)
        Me.TimeoutTxt.Name = "TimeoutTxt"
        Me.TimeoutTxt.Size = New System.Drawing.Size(55, 20)
        Me.TimeoutTxt.TabIndex = 5
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(273, 87)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(20, 13)
        Me.Label9.TabIndex = 9
        Me.Label9.Text = "ms"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(273, 61)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(20, 13)
        Me.Label8.TabIndex = 8
        Me.Label8.Text = "ms"
        '
        'UpRetriesTxt
        '
        Me.UpRetriesTxt.Location = New System.Drawing.Point(212, 136)
        Me.UpRetriesTxt.Name = "UpRetriesTxt"
        Me.UpRetriesTxt.Size = New System.Drawing.Size(55, 20)
        Me.UpRetriesTxt.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(152, 139)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(60, 13)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "Up Retries:"
        '
        'DownRetriesTxt
        '
        Me.DownRetriesTxt.Location = New System.Drawing.Point(212, 110)
        Me.DownRetriesTxt.Name = "DownRetriesTxt"
        Me.DownRetriesTxt.Size = New System.Drawing.Size(55, 20)
        Me.DownRetriesTxt.TabIndex = 3
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(138, 113)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(74, 13)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "Down Retries:"
        '
        'FastIntervalTxt
        '
        Me.FastIntervalTxt.Location = New System.Drawing.Point(212, 84)
        Me.FastIntervalTxt.Name = "FastIntervalTxt"
        Me.FastIntervalTxt.Size = New System.Drawing.Size(55, 20)
        Me.FastIntervalTxt.TabIndex = 2
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(144, 87)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(68, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Fast Interval:"
        '
        'IntervalTxt
        '
        Me.IntervalTxt.Location = New System.Drawing.Point(212, 58)
        Me.IntervalTxt.Name = "IntervalTxt"
        Me.IntervalTxt.Size = New System.Drawing.Size(55, 20)
        Me.IntervalTxt.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(167, 61)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(45, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Interval:"
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GroupBox1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(455, 256)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Network Notepad"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TestLaunchBtn)
        Me.GroupBox1.Controls.Add(Me.NNTxt)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox1.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(449, 250)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Network Notepad"
        '
        'TestLaunchBtn
        '
        Me.TestLaunchBtn.Location = New System.Drawing.Point(360, 141)
        Me.TestLaunchBtn.Name = "TestLaunchBtn"
        Me.TestLaunchBtn.Size = New System.Drawing.Size(75, 22)
        Me.TestLaunchBtn.TabIndex = 7
        Me.TestLaunchBtn.Text = "Test"
        Me.TestLaunchBtn.UseVisualStyleBackColor = True
        '
        'NNTxt
        '
        Me.NNTxt.Location = New System.Drawing.Point(98, 115)
        Me.NNTxt.Name = "NNTxt"
        Me.NNTxt.Size = New System.Drawing.Size(345, 20)
        Me.NNTxt.TabIndex = 6
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(4, 119)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(96, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Launch Command:"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(455, 256)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Email Alerts"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label24)
        Me.GroupBox2.Controls.Add(Me.SocketOptionsCombo)
        Me.GroupBox2.Controls.Add(Me.Label19)
        Me.GroupBox2.Controls.Add(Me.EmailLimitMinutesTxt)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.MaxEmailsTxt)
        Me.GroupBox2.Controls.Add(Me.Label17)
        Me.GroupBox2.Controls.Add(Me.EmailPasswordTxt)
        Me.GroupBox2.Controls.Add(Me.Label13)
        Me.GroupBox2.Controls.Add(Me.EmailUsernameTxt)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.EmailServerPortTxt)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.EmailServerTxt)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.EmailFromTxt)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.EmailTestBtn)
        Me.GroupBox2.Controls.Add(Me.EmailAddrTxt)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox2.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(449, 250)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Email Alerts"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(282, 188)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(73, 13)
        Me.Label19.TabIndex = 20
        Me.Label19.Text = "minute period."
        '
        'EmailLimitMinutesTxt
        '
        Me.EmailLimitMinutesTxt.Location = New System.Drawing.Point(251, 185)
        Me.EmailLimitMinutesTxt.Name = "EmailLimitMinutesTxt"
        Me.EmailLimitMinutesTxt.Size = New System.Drawing.Size(30, 20)
        Me.EmailLimitMinutesTxt.TabIndex = 17
        Me.EmailLimitMinutesTxt.Text = "60"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(173, 188)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(79, 13)
        Me.Label18.TabIndex = 18
        Me.Label18.Text = "email alerts in a"
        '
        'MaxEmailsTxt
        '
        Me.MaxEmailsTxt.Location = New System.Drawing.Point(143, 185)
        Me.MaxEmailsTxt.Name = "MaxEmailsTxt"
        Me.MaxEmailsTxt.Size = New System.Drawing.Size(30, 20)
        Me.MaxEmailsTxt.TabIndex = 16
        Me.MaxEmailsTxt.Text = "10"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(35, 188)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(112, 13)
        Me.Label17.TabIndex = 16
        Me.Label17.Text = "Set a per-node limit of "
        '
        'EmailPasswordTxt
        '
        Me.EmailPasswordTxt.Location = New System.Drawing.Point(144, 123)
        Me.EmailPasswordTxt.Name = "EmailPasswordTxt"
        Me.EmailPasswordTxt.Size = New System.Drawing.Size(213, 20)
        Me.EmailPasswordTxt.TabIndex = 13
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(87, 126)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(56, 13)
        Me.Label13.TabIndex = 13
        Me.Label13.Text = "Password:"
        '
        'EmailUsernameTxt
        '
        Me.EmailUsernameTxt.Location = New System.Drawing.Point(144, 97)
        Me.EmailUsernameTxt.Name = "EmailUsernameTxt"
        Me.EmailUsernameTxt.Size = New System.Drawing.Size(213, 20)
        Me.EmailUsernameTxt.TabIndex = 12
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(85, 100)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(58, 13)
        Me.Label14.TabIndex = 11
        Me.Label14.Text = "Username:"
        '
        'EmailServerPortTxt
        '
        Me.EmailServerPortTxt.Location = New System.Drawing.Point(397, 71)
        Me.EmailServerPortTxt.Name = "EmailServerPortTxt"
        Me.EmailServerPortTxt.Size = New System.Drawing.Size(38, 20)
        Me.EmailServerPortTxt.TabIndex = 11
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(363, 74)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(29, 13)
        Me.Label12.TabIndex = 9
        Me.Label12.Text = "Port:"
        '
        'EmailServerTxt
        '
        Me.EmailServerTxt.Location = New System.Drawing.Point(144, 71)
        Me.EmailServerTxt.Name = "EmailServerTxt"
        Me.EmailServerTxt.Size = New System.Drawing.Size(213, 20)
        Me.EmailServerTxt.TabIndex = 10
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(61, 74)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(82, 13)
        Me.Label11.TabIndex = 7
        Me.Label11.Text = "Server Address:"
        '
        'EmailFromTxt
        '
        Me.EmailFromTxt.Location = New System.Drawing.Point(144, 45)
        Me.EmailFromTxt.Name = "EmailFromTxt"
        Me.EmailFromTxt.Size = New System.Drawing.Size(291, 20)
        Me.EmailFromTxt.TabIndex = 9
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(41, 48)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(102, 13)
        Me.Label10.TabIndex = 5
        Me.Label10.Text = "From Email Address:"
        '
        'EmailTestBtn
        '
        Me.EmailTestBtn.Location = New System.Drawing.Point(360, 144)
        Me.EmailTestBtn.Name = "EmailTestBtn"
        Me.EmailTestBtn.Size = New System.Drawing.Size(75, 22)
        Me.EmailTestBtn.TabIndex = 15
        Me.EmailTestBtn.Text = "Test"
        Me.EmailTestBtn.UseVisualStyleBackColor = True
        '
        'EmailAddrTxt
        '
        Me.EmailAddrTxt.Location = New System.Drawing.Point(144, 19)
        Me.EmailAddrTxt.Name = "EmailAddrTxt"
        Me.EmailAddrTxt.Size = New System.Drawing.Size(291, 20)
        Me.EmailAddrTxt.TabIndex = 8
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(51, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(92, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "To Email Address:"
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.GroupBox4)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(455, 256)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Sound Effects"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.TestWavUpBtn)
        Me.GroupBox4.Controls.Add(Me.TestWavDownBtn)
        Me.GroupBox4.Controls.Add(Me.UpWavTxt)
        Me.GroupBox4.Controls.Add(Me.Label20)
        Me.GroupBox4.Controls.Add(Me.DownWavTxt)
        Me.GroupBox4.Controls.Add(Me.Label21)
        Me.GroupBox4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox4.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(449, 250)
        Me.GroupBox4.TabIndex = 17
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Sound Effects"
        '
        'TestWavUpBtn
        '
        Me.TestWavUpBtn.Location = New System.Drawing.Point(338, 135)
        Me.TestWavUpBtn.Name = "TestWavUpBtn"
        Me.TestWavUpBtn.Size = New System.Drawing.Size(75, 22)
        Me.TestWavUpBtn.TabIndex = 19
        Me.TestWavUpBtn.Text = "Test"
        Me.TestWavUpBtn.UseVisualStyleBackColor = True
        '
        'TestWavDownBtn
        '
        Me.TestWavDownBtn.Location = New System.Drawing.Point(338, 109)
        Me.TestWavDownBtn.Name = "TestWavDownBtn"
        Me.TestWavDownBtn.Size = New System.Drawing.Size(75, 22)
        Me.TestWavDownBtn.TabIndex = 17
        Me.TestWavDownBtn.Text = "Test"
        Me.TestWavDownBtn.UseVisualStyleBackColor = True
        '
        'UpWavTxt
        '
        Me.UpWavTxt.Location = New System.Drawing.Point(122, 136)
        Me.UpWavTxt.Name = "UpWavTxt"
        Me.UpWavTxt.Size = New System.Drawing.Size(216, 20)
        Me.UpWavTxt.TabIndex = 18
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(52, 139)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(69, 13)
        Me.Label20.TabIndex = 9
        Me.Label20.Text = "Up Wav File:"
        '
        'DownWavTxt
        '
        Me.DownWavTxt.Location = New System.Drawing.Point(122, 110)
        Me.DownWavTxt.Name = "DownWavTxt"
        Me.DownWavTxt.Size = New System.Drawing.Size(216, 20)
        Me.DownWavTxt.TabIndex = 16
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(38, 113)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(83, 13)
        Me.Label21.TabIndex = 7
        Me.Label21.Text = "Down Wav File:"
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.GroupBox3)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(455, 256)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Log File"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.LogFileTxt)
        Me.GroupBox3.Controls.Add(Me.Label7)
        Me.GroupBox3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.GroupBox3.Location = New System.Drawing.Point(3, 3)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(449, 250)
        Me.GroupBox3.TabIndex = 21
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Log File"
        '
        'LogFileTxt
        '
        Me.LogFileTxt.Location = New System.Drawing.Point(50, 117)
        Me.LogFileTxt.Name = "LogFileTxt"
        Me.LogFileTxt.Size = New System.Drawing.Size(393, 20)
        Me.LogFileTxt.TabIndex = 20
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(6, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 13)
        Me.Label7.TabIndex = 2
        Me.Label7.Text = "Log File:"
        '
        'SocketOptionsCombo
        '
        Me.SocketOptionsCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SocketOptionsCombo.FormattingEnabled = True
        Me.SocketOptionsCombo.Items.AddRange(New Object() {"None", "StartTLS", "SSLonConnect"})
        Me.SocketOptionsCombo.Location = New System.Drawing.Point(144, 149)
        Me.SocketOptionsCombo.Name = "SocketOptionsCombo"
        Me.SocketOptionsCombo.Size = New System.Drawing.Size(121, 21)
        Me.SocketOptionsCombo.TabIndex = 21
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(29, 153)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(114, 13)
        Me.Label24.TabIndex = 22
        Me.Label24.Text = "SecureSocketOptions:"
        '
        'SetupFrm
        '
        Me.AcceptButton = Me.OKBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.CancelBtn
        Me.ClientSize = New System.Drawing.Size(469, 341)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.HelpBtn)
        Me.Controls.Add(Me.CancelBtn)
        Me.Controls.Add(Me.OKBtn)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SetupFrm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.PingGroupBox.ResumeLayout(False)
        Me.PingGroupBox.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents OKBtn As System.Windows.Forms.Button
    Friend WithEvents CancelBtn As System.Windows.Forms.Button
    Friend WithEvents HelpBtn As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents PingGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents TimeoutTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents UpRetriesTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents DownRetriesTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FastIntervalTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents IntervalTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents TestLaunchBtn As System.Windows.Forms.Button
    Friend WithEvents NNTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents EmailLimitMinutesTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents MaxEmailsTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents EmailPasswordTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents EmailUsernameTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents EmailServerPortTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents EmailServerTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents EmailFromTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents EmailTestBtn As System.Windows.Forms.Button
    Friend WithEvents EmailAddrTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TabPage4 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents TestWavUpBtn As System.Windows.Forms.Button
    Friend WithEvents TestWavDownBtn As System.Windows.Forms.Button
    Friend WithEvents UpWavTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents DownWavTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents TabPage5 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents LogFileTxt As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label23 As System.Windows.Forms.Label
    Friend WithEvents FlashTimeTxt As System.Windows.Forms.TextBox
    Friend WithEvents SocketOptionsCombo As System.Windows.Forms.ComboBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
End Class
