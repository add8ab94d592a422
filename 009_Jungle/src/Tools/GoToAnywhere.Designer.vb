Namespace Tools
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class GoToAnywhere
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GoToAnywhere))
        Me.TextBox1 = New Jungle.Tools.CueTextBox()
        Me.SuperTreeViewer1 = New JungleSuperTree.SuperTreeViewer()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.Cue = "Type the identifier to search for"
        Me.TextBox1.Location = New System.Drawing.Point(43, 12)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(394, 20)
        Me.TextBox1.TabIndex = 1
        '
        'SuperTreeViewer1
        '
        Me.SuperTreeViewer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SuperTreeViewer1.BackColor = System.Drawing.SystemColors.Window
        Me.SuperTreeViewer1.EmptyText = ""
        Me.SuperTreeViewer1.HooverColor = System.Drawing.SystemColors.HotTrack
        Me.SuperTreeViewer1.ImageList = Nothing
        Me.SuperTreeViewer1.IndentSize = 15
        Me.SuperTreeViewer1.Location = New System.Drawing.Point(16, 38)
        Me.SuperTreeViewer1.Name = "SuperTreeViewer1"
        Me.SuperTreeViewer1.NodeHeight = 21
        Me.SuperTreeViewer1.SelectedBackgroundColor = System.Drawing.SystemColors.ControlDark
        Me.SuperTreeViewer1.SelectedForeColor = System.Drawing.SystemColors.HighlightText
        Me.SuperTreeViewer1.SelectedNode = Nothing
        Me.SuperTreeViewer1.Size = New System.Drawing.Size(421, 179)
        Me.SuperTreeViewer1.TabIndex = 2
        '
        'ButOk
        '
        Me.ButOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButOk.Location = New System.Drawing.Point(356, 223)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(75, 23)
        Me.ButOk.TabIndex = 3
        Me.ButOk.Text = "Ok"
        Me.ButOk.UseVisualStyleBackColor = True
        '
        'ButCancel
        '
        Me.ButCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButCancel.Location = New System.Drawing.Point(275, 223)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButCancel.TabIndex = 4
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.icon_search_filters
        Me.PictureBox1.Location = New System.Drawing.Point(16, 12)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(21, 20)
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'GoToAnywhere
        '
        Me.AcceptButton = Me.ButOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButCancel
        Me.ClientSize = New System.Drawing.Size(449, 258)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ButCancel)
        Me.Controls.Add(Me.ButOk)
        Me.Controls.Add(Me.SuperTreeViewer1)
        Me.Controls.Add(Me.TextBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GoToAnywhere"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Go to anywhere"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBox1 As Jungle.Tools.CueTextBox
    Friend WithEvents SuperTreeViewer1 As JungleSuperTree.SuperTreeViewer
    Friend WithEvents ButOk As Button
    Friend WithEvents ButCancel As Button
    Friend WithEvents PictureBox1 As PictureBox
End Class
End Namespace
