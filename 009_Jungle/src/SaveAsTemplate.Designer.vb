Namespace Global.JungleIde.TemplatingSystem
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class SaveAsTemplate
        Inherits System.Windows.Forms.Form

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

        Private components As System.ComponentModel.IContainer

        <System.Diagnostics.DebuggerStepThrough()> _
        Private Sub InitializeComponent()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.TxtName = New System.Windows.Forms.TextBox()
            Me.ButSave = New System.Windows.Forms.Button()
            Me.ButCancel = New System.Windows.Forms.Button()
            Me.SuspendLayout()
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Location = New System.Drawing.Point(12, 15)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(82, 13)
            Me.Label1.TabIndex = 3
            Me.Label1.Text = "Template name:"
            '
            'TxtName
            '
            Me.TxtName.Location = New System.Drawing.Point(100, 12)
            Me.TxtName.Name = "TxtName"
            Me.TxtName.Size = New System.Drawing.Size(220, 20)
            Me.TxtName.TabIndex = 0
            '
            'ButSave
            '
            Me.ButSave.Location = New System.Drawing.Point(164, 45)
            Me.ButSave.Name = "ButSave"
            Me.ButSave.Size = New System.Drawing.Size(75, 23)
            Me.ButSave.TabIndex = 1
            Me.ButSave.Text = "Save"
            Me.ButSave.UseVisualStyleBackColor = True
            '
            'ButCancel
            '
            Me.ButCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.ButCancel.Location = New System.Drawing.Point(245, 45)
            Me.ButCancel.Name = "ButCancel"
            Me.ButCancel.Size = New System.Drawing.Size(75, 23)
            Me.ButCancel.TabIndex = 2
            Me.ButCancel.Text = "Cancel"
            Me.ButCancel.UseVisualStyleBackColor = True
            '
            'SaveAsTemplate
            '
            Me.AcceptButton = Me.ButSave
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.CancelButton = Me.ButCancel
            Me.ClientSize = New System.Drawing.Size(332, 80)
            Me.Controls.Add(Me.ButCancel)
            Me.Controls.Add(Me.ButSave)
            Me.Controls.Add(Me.TxtName)
            Me.Controls.Add(Me.Label1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "SaveAsTemplate"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.ResumeLayout(False)
            Me.PerformLayout()

        End Sub
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents TxtName As System.Windows.Forms.TextBox
        Friend WithEvents ButSave As System.Windows.Forms.Button
        Friend WithEvents ButCancel As System.Windows.Forms.Button
    End Class
End Namespace
