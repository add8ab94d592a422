<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class UpdateNowForm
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
        Me.LblQuestion = New System.Windows.Forms.Label()
        Me.ButYes = New System.Windows.Forms.Button()
        Me.ButNo = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblQuestion
        '
        Me.LblQuestion.Location = New System.Drawing.Point(12, 12)
        Me.LblQuestion.Name = "LblQuestion"
        Me.LblQuestion.Size = New System.Drawing.Size(360, 50)
        Me.LblQuestion.TabIndex = 2
        '
        'ButYes
        '
        Me.ButYes.DialogResult = System.Windows.Forms.DialogResult.Yes
        Me.ButYes.Location = New System.Drawing.Point(216, 70)
        Me.ButYes.Name = "ButYes"
        Me.ButYes.Size = New System.Drawing.Size(75, 23)
        Me.ButYes.TabIndex = 0
        Me.ButYes.Text = "Yes"
        '
        'ButNo
        '
        Me.ButNo.DialogResult = System.Windows.Forms.DialogResult.No
        Me.ButNo.Location = New System.Drawing.Point(297, 70)
        Me.ButNo.Name = "ButNo"
        Me.ButNo.Size = New System.Drawing.Size(75, 23)
        Me.ButNo.TabIndex = 1
        Me.ButNo.Text = "No"
        '
        'UpdateNowForm
        '
        Me.AcceptButton = Me.ButYes
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButNo
        Me.ClientSize = New System.Drawing.Size(384, 105)
        Me.Controls.Add(Me.LblQuestion)
        Me.Controls.Add(Me.ButYes)
        Me.Controls.Add(Me.ButNo)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "UpdateNowForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LblQuestion As System.Windows.Forms.Label
    Friend WithEvents ButYes As System.Windows.Forms.Button
    Friend WithEvents ButNo As System.Windows.Forms.Button

End Class
