<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JungleConnection
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(JungleConnection))
        Me.ToolBar1 = New TD.SandBar.ToolBar()
        Me.ButExecuteAgain = New TD.SandBar.ButtonItem()
        Me.ButStopExecution = New TD.SandBar.ButtonItem()
        Me.ButHighPriority = New TD.SandBar.ButtonItem()
        Me.ButStandardPriority = New TD.SandBar.ButtonItem()
        Me.ButLowPriority = New TD.SandBar.ButtonItem()
        Me.ButOpenDebugWindow = New TD.SandBar.ButtonItem()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.InfoLabel = New System.Windows.Forms.Label()
        Me.ButClose = New System.Windows.Forms.Button()
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.ImageRunning = New System.Windows.Forms.PictureBox()
        Me.ImageStopped = New System.Windows.Forms.PictureBox()
        Me.TxtConnection = New System.Windows.Forms.RichTextBox()
        Me.Panel1.SuspendLayout()
        CType(Me.ImageRunning, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ImageStopped, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ToolBar1
        '
        Me.ToolBar1.AllowHorizontalDock = False
        Me.ToolBar1.Closable = False
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.Left
        Me.ToolBar1.DrawActionsButton = False
        Me.ToolBar1.Flow = TD.SandBar.ToolBarLayout.TopToBottom
        Me.ToolBar1.Guid = New System.Guid("662df134-b983-4b8b-b015-59002e20122e")
        Me.ToolBar1.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.ButExecuteAgain, Me.ButStopExecution, Me.ButHighPriority, Me.ButStandardPriority, Me.ButLowPriority, Me.ButOpenDebugWindow})
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.Overflow = TD.SandBar.ToolBarOverflow.None
        Me.ToolBar1.Renderer = New TD.SandBar.WhidbeyRenderer()
        Me.ToolBar1.Size = New System.Drawing.Size(24, 417)
        Me.ToolBar1.Stretch = True
        Me.ToolBar1.TabIndex = 1
        Me.ToolBar1.Tearable = False
        Me.ToolBar1.Text = "ToolBar1"
        '
        'ButExecuteAgain
        '
        Me.ButExecuteAgain.Enabled = False
        Me.ButExecuteAgain.Image = My.Resources.Resources.PlayHS
        Me.ButExecuteAgain.ToolTipText = "Execute again this connection"
        '
        'ButStopExecution
        '
        Me.ButStopExecution.Enabled = False
        Me.ButStopExecution.Image = My.Resources.Resources._42
        Me.ButStopExecution.ToolTipText = "Stop this connection"
        '
        'ButHighPriority
        '
        Me.ButHighPriority.BeginGroup = True
        Me.ButHighPriority.Image = CType(resources.GetObject("ButHighPriority.Image"), System.Drawing.Image)
        Me.ButHighPriority.ToolTipText = "Sets current connection to high performance priority"
        '
        'ButStandardPriority
        '
        Me.ButStandardPriority.Image = CType(resources.GetObject("ButStandardPriority.Image"), System.Drawing.Image)
        Me.ButStandardPriority.ToolTipText = "Sets current connection to standard performance priority"
        '
        'ButLowPriority
        '
        Me.ButLowPriority.Image = CType(resources.GetObject("ButLowPriority.Image"), System.Drawing.Image)
        Me.ButLowPriority.ToolTipText = "Sets current connection to low performance priority"
        '
        'ButOpenDebugWindow
        '
        Me.ButOpenDebugWindow.BeginGroup = True
        Me.ButOpenDebugWindow.Image = CType(resources.GetObject("ButOpenDebugWindow.Image"), System.Drawing.Image)
        Me.ButOpenDebugWindow.ToolTipText = "Open Debugger for this connection"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.InfoLabel)
        Me.Panel1.Controls.Add(Me.ButClose)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(24, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(589, 18)
        Me.Panel1.TabIndex = 3
        '
        'InfoLabel
        '
        Me.InfoLabel.AutoEllipsis = True
        Me.InfoLabel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.InfoLabel.Location = New System.Drawing.Point(0, 0)
        Me.InfoLabel.Name = "InfoLabel"
        Me.InfoLabel.Size = New System.Drawing.Size(570, 18)
        Me.InfoLabel.TabIndex = 1
        Me.InfoLabel.Text = "Label1"
        '
        'ButClose
        '
        Me.ButClose.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButClose.FlatAppearance.BorderColor = System.Drawing.SystemColors.ActiveBorder
        Me.ButClose.FlatAppearance.BorderSize = 0
        Me.ButClose.FlatAppearance.MouseOverBackColor = System.Drawing.SystemColors.InactiveCaption
        Me.ButClose.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButClose.Image = CType(resources.GetObject("ButClose.Image"), System.Drawing.Image)
        Me.ButClose.Location = New System.Drawing.Point(570, 0)
        Me.ButClose.Name = "ButClose"
        Me.ButClose.Size = New System.Drawing.Size(19, 18)
        Me.ButClose.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.ButClose, "Close this connection window")
        Me.ButClose.UseVisualStyleBackColor = True
        '
        'ImageRunning
        '
        Me.ImageRunning.Image = CType(resources.GetObject("ImageRunning.Image"), System.Drawing.Image)
        Me.ImageRunning.Location = New System.Drawing.Point(27, 348)
        Me.ImageRunning.Name = "ImageRunning"
        Me.ImageRunning.Size = New System.Drawing.Size(41, 25)
        Me.ImageRunning.TabIndex = 4
        Me.ImageRunning.TabStop = False
        Me.ImageRunning.Visible = False
        '
        'ImageStopped
        '
        Me.ImageStopped.Image = CType(resources.GetObject("ImageStopped.Image"), System.Drawing.Image)
        Me.ImageStopped.Location = New System.Drawing.Point(27, 379)
        Me.ImageStopped.Name = "ImageStopped"
        Me.ImageStopped.Size = New System.Drawing.Size(39, 25)
        Me.ImageStopped.TabIndex = 5
        Me.ImageStopped.TabStop = False
        Me.ImageStopped.Visible = False
        '
        'TxtConnection
        '
        Me.TxtConnection.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtConnection.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtConnection.Location = New System.Drawing.Point(24, 18)
        Me.TxtConnection.Name = "TxtConnection"
        Me.TxtConnection.Size = New System.Drawing.Size(589, 399)
        Me.TxtConnection.TabIndex = 7
        Me.TxtConnection.Text = ""
        Me.TxtConnection.WordWrap = False
        '
        'JungleConnection
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.Controls.Add(Me.TxtConnection)
        Me.Controls.Add(Me.ImageStopped)
        Me.Controls.Add(Me.ImageRunning)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.ToolBar1)
        Me.Name = "JungleConnection"
        Me.Size = New System.Drawing.Size(613, 417)
        Me.Panel1.ResumeLayout(False)
        CType(Me.ImageRunning, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ImageStopped, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ToolBar1 As TD.SandBar.ToolBar
    Friend WithEvents ButExecuteAgain As TD.SandBar.ButtonItem
    Friend WithEvents ButStopExecution As TD.SandBar.ButtonItem
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ButClose As System.Windows.Forms.Button
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents InfoLabel As System.Windows.Forms.Label
    Friend WithEvents ButHighPriority As TD.SandBar.ButtonItem
    Friend WithEvents ButStandardPriority As TD.SandBar.ButtonItem
    Friend WithEvents ButLowPriority As TD.SandBar.ButtonItem
    Friend WithEvents ImageRunning As System.Windows.Forms.PictureBox
    Friend WithEvents ImageStopped As System.Windows.Forms.PictureBox
    Friend WithEvents ButOpenDebugWindow As TD.SandBar.ButtonItem
    Friend WithEvents TxtConnection As System.Windows.Forms.RichTextBox

End Class
