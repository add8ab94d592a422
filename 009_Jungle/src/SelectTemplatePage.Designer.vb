<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectTemplatePage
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectTemplatePage))
        Me.TemplateSelectorImages = New System.Windows.Forms.ImageList(Me.components)
        Me.SuperTreeViewer1 = New JungleSuperTree.SuperTreeViewer()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'TemplateSelectorImages
        '
        Me.TemplateSelectorImages.ImageStream = CType(resources.GetObject("TemplateSelectorImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.TemplateSelectorImages.TransparentColor = System.Drawing.Color.Transparent
        Me.TemplateSelectorImages.Images.SetKeyName(0, "40.png")
        Me.TemplateSelectorImages.Images.SetKeyName(1, "24.png")
        '
        'SuperTreeViewer1
        '
        Me.SuperTreeViewer1.AutoSize = True
        Me.SuperTreeViewer1.BackColor = System.Drawing.SystemColors.Window
        Me.SuperTreeViewer1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.SuperTreeViewer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SuperTreeViewer1.EmptyText = "This tree control has no data."
        Me.SuperTreeViewer1.HooverColor = System.Drawing.SystemColors.HotTrack
        Me.SuperTreeViewer1.ImageList = Me.TemplateSelectorImages
        Me.SuperTreeViewer1.IndentSize = 15
        Me.SuperTreeViewer1.Location = New System.Drawing.Point(0, 21)
        Me.SuperTreeViewer1.Name = "SuperTreeViewer1"
        Me.SuperTreeViewer1.NodeHeight = 21
        Me.SuperTreeViewer1.SelectedBackgroundColor = System.Drawing.SystemColors.ControlDark
        Me.SuperTreeViewer1.SelectedForeColor = System.Drawing.SystemColors.HighlightText
        Me.SuperTreeViewer1.SelectedNode = Nothing
        Me.SuperTreeViewer1.Size = New System.Drawing.Size(477, 332)
        Me.SuperTreeViewer1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(477, 21)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Select the template for your new Solution"
        '
        'SelectTemplatePage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.Controls.Add(Me.SuperTreeViewer1)
        Me.Controls.Add(Me.Label1)
        Me.Name = "SelectTemplatePage"
        Me.Size = New System.Drawing.Size(477, 353)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents SuperTreeViewer1 As JungleSuperTree.SuperTreeViewer
    Friend WithEvents TemplateSelectorImages As System.Windows.Forms.ImageList
    Friend WithEvents Label1 As System.Windows.Forms.Label

End Class
