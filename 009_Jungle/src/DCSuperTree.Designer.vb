<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DCSuperTree
    Inherits TD.SandDock.UserDockableWindow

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
        Me.SuperTreeViewer1 = New JungleSuperTree.SuperTreeViewer()
        Me.ToolBar1 = New TD.SandBar.ToolBar()
        Me.ButShowAllFiles = New TD.SandBar.ButtonItem()
        Me.SuspendLayout()
        '
        'SuperTreeViewer1
        '
        Me.SuperTreeViewer1.BackColor = System.Drawing.SystemColors.Window
        Me.SuperTreeViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTreeViewer1.EmptyText = "Jungle Ide has no documents to show. Documents will appear here as you open them." & _
            ""
        Me.SuperTreeViewer1.HooverColor = System.Drawing.SystemColors.HotTrack
        Me.SuperTreeViewer1.ImageList = Nothing
        Me.SuperTreeViewer1.IndentSize = 8
        Me.SuperTreeViewer1.Location = New System.Drawing.Point(0, 24)
        Me.SuperTreeViewer1.Name = "SuperTreeViewer1"
        Me.SuperTreeViewer1.NodeHeight = 21
        Me.SuperTreeViewer1.SelectedBackgroundColor = System.Drawing.SystemColors.ControlDark
        Me.SuperTreeViewer1.SelectedForeColor = System.Drawing.SystemColors.HighlightText
        Me.SuperTreeViewer1.SelectedNode = Nothing
        Me.SuperTreeViewer1.Size = New System.Drawing.Size(313, 462)
        Me.SuperTreeViewer1.TabIndex = 0
        '
        'ToolBar1
        '
        Me.ToolBar1.Guid = New System.Guid("56f6b889-72e1-46e5-a78f-2ed3a90459e1")
        Me.ToolBar1.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.ButShowAllFiles})
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.Size = New System.Drawing.Size(313, 24)
        Me.ToolBar1.TabIndex = 1
        Me.ToolBar1.Text = "ToolBar1"
        '
        'ButShowAllFiles
        '
        Me.ButShowAllFiles.Checked = True
        Me.ButShowAllFiles.Image = Global.Jungle.My.Resources.Resources.DocumentHS
        Me.ButShowAllFiles.Stretch = True
        Me.ButShowAllFiles.Text = "Show all files"
        '
        'DCSuperTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.SuperTreeViewer1)
        Me.Controls.Add(Me.ToolBar1)
        Me.Name = "DCSuperTree"
        Me.Size = New System.Drawing.Size(313, 486)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SuperTreeViewer1 As JungleSuperTree.SuperTreeViewer
    Friend WithEvents ToolBar1 As TD.SandBar.ToolBar
    Friend WithEvents ButShowAllFiles As TD.SandBar.ButtonItem
End Class
