<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ColorButtonText
    Inherits System.Windows.Forms.UserControl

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
        Me.LblCaption = New System.Windows.Forms.Label()
        Me.ButColor = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'LblCaption
        '
        Me.LblCaption.Dock = System.Windows.Forms.DockStyle.Fill
        Me.LblCaption.Name = "LblCaption"
        Me.LblCaption.TabIndex = 1
        Me.LblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButColor
        '
        Me.ButColor.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButColor.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.ButColor.Name = "ButColor"
        Me.ButColor.Size = New System.Drawing.Size(60, 22)
        Me.ButColor.TabIndex = 0
        Me.ButColor.UseVisualStyleBackColor = False
        '
        'ColorButtonText
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.LblCaption)
        Me.Controls.Add(Me.ButColor)
        Me.Name = "ColorButtonText"
        Me.Size = New System.Drawing.Size(415, 32)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LblCaption As System.Windows.Forms.Label
    Friend WithEvents ButColor As System.Windows.Forms.Button

End Class
