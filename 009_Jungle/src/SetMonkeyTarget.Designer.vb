<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SetMonkeyTarget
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
        Me.Label1 = New System.Windows.Forms.Label
        Me.TargetsList = New System.Windows.Forms.ListBox
        Me.ButClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Available targets:"
        '
        'TargetsList
        '
        Me.TargetsList.FormattingEnabled = True
        Me.TargetsList.Location = New System.Drawing.Point(106, 12)
        Me.TargetsList.Name = "TargetsList"
        Me.TargetsList.Size = New System.Drawing.Size(208, 95)
        Me.TargetsList.TabIndex = 1
        '
        'ButClose
        '
        Me.ButClose.Location = New System.Drawing.Point(230, 113)
        Me.ButClose.Name = "ButClose"
        Me.ButClose.Size = New System.Drawing.Size(84, 23)
        Me.ButClose.TabIndex = 2
        Me.ButClose.Text = "Done"
        Me.ButClose.UseVisualStyleBackColor = True
        '
        'SetMonkeyTarget
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(326, 147)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButClose)
        Me.Controls.Add(Me.TargetsList)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SetMonkeyTarget"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Set Cerberus X Target"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TargetsList As System.Windows.Forms.ListBox
    Friend WithEvents ButClose As System.Windows.Forms.Button
End Class
