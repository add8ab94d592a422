<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MarksList
    Inherits TD.SandDock.UserDockableWindow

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
        Me.MarksTree = New JungleSuperTree.SuperTreeViewer()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.SuspendLayout()
        '
        'MarksTree
        '
        Me.MarksTree.BackColor = System.Drawing.SystemColors.Window
        Me.MarksTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.MarksTree.EmptyText = "Notes will appear here as you add them to source code"
        Me.MarksTree.HooverColor = System.Drawing.SystemColors.HotTrack
        Me.MarksTree.ImageList = Nothing
        Me.MarksTree.IndentSize = 0
        Me.MarksTree.Location = New System.Drawing.Point(0, 0)
        Me.MarksTree.Name = "MarksTree"
        Me.MarksTree.NodeHeight = 21
        Me.MarksTree.SelectedBackgroundColor = System.Drawing.SystemColors.ControlDark
        Me.MarksTree.SelectedForeColor = System.Drawing.SystemColors.HighlightText
        Me.MarksTree.SelectedNode = Nothing
        Me.MarksTree.Size = New System.Drawing.Size(316, 168)
        Me.MarksTree.TabIndex = 0
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        Me.Timer1.Interval = 1000
        '
        'MarksList
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.MarksTree)
        Me.Name = "MarksList"
        Me.Size = New System.Drawing.Size(316, 168)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MarksTree As JungleSuperTree.SuperTreeViewer
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

End Class
