<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class JungleTip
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
        Me.LblText = New System.Windows.Forms.Label()
        Me.ChkAgain = New System.Windows.Forms.CheckBox()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblText
        '
        Me.LblText.Location = New System.Drawing.Point(12, 12)
        Me.LblText.Name = "LblText"
        Me.LblText.Size = New System.Drawing.Size(400, 100)
        Me.LblText.TabIndex = 2
        '
        'ChkAgain
        '
        Me.ChkAgain.AutoSize = True
        Me.ChkAgain.Location = New System.Drawing.Point(12, 124)
        Me.ChkAgain.Name = "ChkAgain"
        Me.ChkAgain.TabIndex = 1
        Me.ChkAgain.Text = "Show this tip again"
        '
        'ButOk
        '
        Me.ButOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButOk.Location = New System.Drawing.Point(337, 120)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(75, 23)
        Me.ButOk.TabIndex = 0
        Me.ButOk.Text = "Ok"
        '
        'JungleTip
        '
        Me.AcceptButton = Me.ButOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButOk
        Me.ClientSize = New System.Drawing.Size(424, 155)
        Me.Controls.Add(Me.LblText)
        Me.Controls.Add(Me.ChkAgain)
        Me.Controls.Add(Me.ButOk)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "JungleTip"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LblText As System.Windows.Forms.Label
    Friend WithEvents ChkAgain As System.Windows.Forms.CheckBox
    Friend WithEvents ButOk As System.Windows.Forms.Button

End Class
