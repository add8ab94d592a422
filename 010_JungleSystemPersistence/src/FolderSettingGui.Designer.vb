<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FolderSettingGui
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.SelectedFolder = New System.Windows.Forms.TextBox
        Me.ButSelectFolder = New System.Windows.Forms.Button
        Me.ButReset = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 22)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label:"
        '
        'SelectedFolder
        '
        Me.SelectedFolder.BackColor = System.Drawing.SystemColors.Window
        Me.SelectedFolder.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SelectedFolder.Location = New System.Drawing.Point(123, 0)
        Me.SelectedFolder.Name = "SelectedFolder"
        Me.SelectedFolder.Size = New System.Drawing.Size(315, 20)
        Me.SelectedFolder.TabIndex = 1
        '
        'ButSelectFolder
        '
        Me.ButSelectFolder.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButSelectFolder.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButSelectFolder.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButSelectFolder.Location = New System.Drawing.Point(438, 0)
        Me.ButSelectFolder.Name = "ButSelectFolder"
        Me.ButSelectFolder.Size = New System.Drawing.Size(24, 22)
        Me.ButSelectFolder.TabIndex = 2
        Me.ButSelectFolder.Text = "..."
        Me.ButSelectFolder.UseVisualStyleBackColor = True
        '
        'ButReset
        '
        Me.ButReset.Cursor = System.Windows.Forms.Cursors.Hand
        Me.ButReset.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButReset.FlatAppearance.BorderColor = System.Drawing.Color.Silver
        Me.ButReset.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ButReset.Image = My.Resources.Resources._01
        Me.ButReset.Location = New System.Drawing.Point(414, 0)
        Me.ButReset.Name = "ButReset"
        Me.ButReset.Size = New System.Drawing.Size(24, 22)
        Me.ButReset.TabIndex = 3
        Me.ButReset.UseVisualStyleBackColor = True
        Me.ButReset.Visible = False
        '
        'FolderSettingGui
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ButReset)
        Me.Controls.Add(Me.SelectedFolder)
        Me.Controls.Add(Me.ButSelectFolder)
        Me.Controls.Add(Me.Label1)
        Me.Name = "FolderSettingGui"
        Me.Padding = New System.Windows.Forms.Padding(0, 0, 0, 3)
        Me.Size = New System.Drawing.Size(462, 25)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents SelectedFolder As System.Windows.Forms.TextBox
    Friend WithEvents ButSelectFolder As System.Windows.Forms.Button
    Friend WithEvents ButReset As System.Windows.Forms.Button

End Class
