<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip()
        Me.RunToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.NNToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ShowNameToolStripBtn = New System.Windows.Forms.ToolStripButton()
        Me.ShowIPAddressToolStripBtn = New System.Windows.Forms.ToolStripButton()
        Me.ShowResolvedAddressToolStripBtn = New System.Windows.Forms.ToolStripButton()
        Me.LogFileToolStripButton = New System.Windows.Forms.ToolStripButton()
        Me.ExitToolStripButton1 = New System.Windows.Forms.ToolStripButton()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SetupToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.PingTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.DataGridView1 = New System.Windows.Forms.DataGridView()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.LoggLst = New System.Windows.Forms.ListBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.EmailLimitTimer = New System.Windows.Forms.Timer(Me.components)
        Me.FlashTimer = New System.Windows.Forms.Timer(Me.components)
        Me.ToolStrip1.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolStrip1
        '
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RunToolStripButton1, Me.NNToolStripButton, Me.ShowNameToolStripBtn, Me.ShowIPAddressToolStripBtn, Me.ShowResolvedAddressToolStripBtn, Me.LogFileToolStripButton, Me.ExitToolStripButton1})
        Me.ToolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.ToolStrip1.Name = "ToolStrip1"
        Me.ToolStrip1.Size = New System.Drawing.Size(792, 25)
        Me.ToolStrip1.TabIndex = 0
        Me.ToolStrip1.Text = "ToolStrip1"
        '
        'RunToolStripButton1
        '
        Me.RunToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.RunToolStripButton1.Image = CType(resources.GetObject("RunToolStripButton1.Image"), System.Drawing.Image)
        Me.RunToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.RunToolStripButton1.Name = "RunToolStripButton1"
        Me.RunToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.RunToolStripButton1.Text = "ToolStripButton1"
        Me.RunToolStripButton1.ToolTipText = "Run"
        '
        'NNToolStripButton
        '
        Me.NNToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.NNToolStripButton.Image = CType(resources.GetObject("NNToolStripButton.Image"), System.Drawing.Image)
        Me.NNToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.NNToolStripButton.Name = "NNToolStripButton"
        Me.NNToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.NNToolStripButton.Text = "ToolStripButton1"
        Me.NNToolStripButton.ToolTipText = "Network Notepad"
        '
        'ShowNameToolStripBtn
        '
        Me.ShowNameToolStripBtn.CheckOnClick = True
        Me.ShowNameToolStripBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShowNameToolStripBtn.Image = CType(resources.GetObject("ShowNameToolStripBtn.Image"), System.Drawing.Image)
        Me.ShowNameToolStripBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowNameToolStripBtn.Name = "ShowNameToolStripBtn"
        Me.ShowNameToolStripBtn.Size = New System.Drawing.Size(23, 22)
        Me.ShowNameToolStripBtn.Text = "ToolStripButton2"
        Me.ShowNameToolStripBtn.ToolTipText = "Show Names"
        '
        'ShowIPAddressToolStripBtn
        '
        Me.ShowIPAddressToolStripBtn.CheckOnClick = True
        Me.ShowIPAddressToolStripBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShowIPAddressToolStripBtn.Image = CType(resources.GetObject("ShowIPAddressToolStripBtn.Image"), System.Drawing.Image)
        Me.ShowIPAddressToolStripBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowIPAddressToolStripBtn.Name = "ShowIPAddressToolStripBtn"
        Me.ShowIPAddressToolStripBtn.Size = New System.Drawing.Size(23, 22)
        Me.ShowIPAddressToolStripBtn.Text = "ToolStripButton1"
        Me.ShowIPAddressToolStripBtn.ToolTipText = "Show Addresses"
        '
        'ShowResolvedAddressToolStripBtn
        '
        Me.ShowResolvedAddressToolStripBtn.CheckOnClick = True
        Me.ShowResolvedAddressToolStripBtn.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ShowResolvedAddressToolStripBtn.Image = CType(resources.GetObject("ShowResolvedAddressToolStripBtn.Image"), System.Drawing.Image)
        Me.ShowResolvedAddressToolStripBtn.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ShowResolvedAddressToolStripBtn.Name = "ShowResolvedAddressToolStripBtn"
        Me.ShowResolvedAddressToolStripBtn.Size = New System.Drawing.Size(23, 22)
        Me.ShowResolvedAddressToolStripBtn.Text = "Show Resolved Address"
        '
        'LogFileToolStripButton
        '
        Me.LogFileToolStripButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.LogFileToolStripButton.Image = CType(resources.GetObject("LogFileToolStripButton.Image"), System.Drawing.Image)
        Me.LogFileToolStripButton.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.LogFileToolStripButton.Name = "LogFileToolStripButton"
        Me.LogFileToolStripButton.Size = New System.Drawing.Size(23, 22)
        Me.LogFileToolStripButton.Text = "ToolStripButton3"
        Me.LogFileToolStripButton.ToolTipText = "Log File"
        '
        'ExitToolStripButton1
        '
        Me.ExitToolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.ExitToolStripButton1.Image = CType(resources.GetObject("ExitToolStripButton1.Image"), System.Drawing.Image)
        Me.ExitToolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.ExitToolStripButton1.Name = "ExitToolStripButton1"
        Me.ExitToolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.ExitToolStripButton1.Text = "ToolStripButton1"
        Me.ExitToolStripButton1.ToolTipText = "Exit"
        '
        'MenuStrip1
        '
        Me.MenuStrip1.ImageScalingSize = New System.Drawing.Size(24, 24)
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(792, 24)
        Me.MenuStrip1.TabIndex = 1
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenToolStripMenuItem, Me.RefreshToolStripMenuItem, Me.SetupToolStripMenuItem, Me.AboutToolStripMenuItem, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "File"
        '
        'OpenToolStripMenuItem
        '
        Me.OpenToolStripMenuItem.Name = "OpenToolStripMenuItem"
        Me.OpenToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.OpenToolStripMenuItem.Text = "Open"
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        Me.RefreshToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.RefreshToolStripMenuItem.Text = "Refresh"
        '
        'SetupToolStripMenuItem
        '
        Me.SetupToolStripMenuItem.Name = "SetupToolStripMenuItem"
        Me.SetupToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.SetupToolStripMenuItem.Text = "Setup"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.AboutToolStripMenuItem.Text = "About"
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(113, 22)
        Me.ExitToolStripMenuItem.Text = "Exit"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Pause_17x16.png")
        Me.ImageList1.Images.SetKeyName(1, "Run_grey_16x.png")
        Me.ImageList1.Images.SetKeyName(2, "No Address_16x.png")
        Me.ImageList1.Images.SetKeyName(3, "Address_16x.png")
        Me.ImageList1.Images.SetKeyName(4, "Tag_16x.png")
        Me.ImageList1.Images.SetKeyName(5, "No_Tag_16x.png")
        '
        'StatusTimer
        '
        Me.StatusTimer.Interval = 2000
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 49)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(792, 493)
        Me.TabControl1.TabIndex = 5
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.DataGridView1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(784, 467)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Node Table"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'DataGridView1
        '
        Me.DataGridView1.AllowUserToAddRows = False
        Me.DataGridView1.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.DataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGridView1.ColumnHeadersVisible = False
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.DataGridView1.DefaultCellStyle = DataGridViewCellStyle2
        Me.DataGridView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridView1.Location = New System.Drawing.Point(3, 3)
        Me.DataGridView1.MultiSelect = False
        Me.DataGridView1.Name = "DataGridView1"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.DataGridView1.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.DataGridView1.RowHeadersVisible = False
        Me.DataGridView1.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.DataGridView1.ShowCellToolTips = False
        Me.DataGridView1.ShowEditingIcon = False
        Me.DataGridView1.Size = New System.Drawing.Size(778, 461)
        Me.DataGridView1.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.LoggLst)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(784, 467)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Log"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'LoggLst
        '
        Me.LoggLst.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LoggLst.FormattingEnabled = True
        Me.LoggLst.Location = New System.Drawing.Point(3, 3)
        Me.LoggLst.Name = "LoggLst"
        Me.LoggLst.Size = New System.Drawing.Size(778, 461)
        Me.LoggLst.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Courier New", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(730, 33)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(56, 14)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Stopped"
        '
        'EmailLimitTimer
        '
        Me.EmailLimitTimer.Enabled = True
        Me.EmailLimitTimer.Interval = 60000
        '
        'FlashTimer
        '
        Me.FlashTimer.Enabled = True
        Me.FlashTimer.Interval = 500
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(792, 542)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.ToolStrip1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "Form1"
        Me.Text = "NNMonitor"
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        CType(Me.DataGridView1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents RunToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents PingTimer As System.Windows.Forms.Timer
    Friend WithEvents NNToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents StatusTimer As System.Windows.Forms.Timer
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents LoggLst As System.Windows.Forms.ListBox
    Friend WithEvents DataGridView1 As System.Windows.Forms.DataGridView
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SetupToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents LogFileToolStripButton As System.Windows.Forms.ToolStripButton
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents EmailLimitTimer As System.Windows.Forms.Timer
    Friend WithEvents ExitToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowIPAddressToolStripBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents ShowNameToolStripBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ShowResolvedAddressToolStripBtn As System.Windows.Forms.ToolStripButton
    Friend WithEvents FlashTimer As System.Windows.Forms.Timer
    Friend WithEvents RefreshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
