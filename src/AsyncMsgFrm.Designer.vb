<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AsyncMsgFrm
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AsyncMsgFrm))
        Me.CopyAllBtn = New System.Windows.Forms.Button()
        Me.OkBtn = New System.Windows.Forms.Button()
        Me.AsyncMsgLst = New System.Windows.Forms.ListBox()
        Me.SuspendLayout()
        '
        'CopyAllBtn
        '
        Me.CopyAllBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.CopyAllBtn.Location = New System.Drawing.Point(160, 402)
        Me.CopyAllBtn.Name = "CopyAllBtn"
        Me.CopyAllBtn.Size = New System.Drawing.Size(75, 31)
        Me.CopyAllBtn.TabIndex = 5
        Me.CopyAllBtn.Text = "Copy All"
        Me.CopyAllBtn.UseVisualStyleBackColor = True
        '
        'OkBtn
        '
        Me.OkBtn.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.OkBtn.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.OkBtn.Location = New System.Drawing.Point(250, 402)
        Me.OkBtn.Name = "OkBtn"
        Me.OkBtn.Size = New System.Drawing.Size(75, 31)
        Me.OkBtn.TabIndex = 4
        Me.OkBtn.Text = "Close"
        Me.OkBtn.UseVisualStyleBackColor = True
        '
        'AsyncMsgLst
        '
        Me.AsyncMsgLst.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.AsyncMsgLst.FormattingEnabled = True
        Me.AsyncMsgLst.HorizontalScrollbar = True
        Me.AsyncMsgLst.Location = New System.Drawing.Point(0, 2)
        Me.AsyncMsgLst.Name = "AsyncMsgLst"
        Me.AsyncMsgLst.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.AsyncMsgLst.Size = New System.Drawing.Size(468, 394)
        Me.AsyncMsgLst.TabIndex = 3
        '
        'AsyncMsgFrm
        '
        Me.AcceptButton = Me.OkBtn
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.CancelButton = Me.OkBtn
        Me.ClientSize = New System.Drawing.Size(468, 434)
        Me.Controls.Add(Me.CopyAllBtn)
        Me.Controls.Add(Me.OkBtn)
        Me.Controls.Add(Me.AsyncMsgLst)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "AsyncMsgFrm"
        Me.Text = "NNMon Errors"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents CopyAllBtn As System.Windows.Forms.Button
    Friend WithEvents OkBtn As System.Windows.Forms.Button
    Friend WithEvents AsyncMsgLst As System.Windows.Forms.ListBox
End Class
