<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AcceptLicenseDemo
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
        Me.TxtLicense = New System.Windows.Forms.TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ChkAccept = New System.Windows.Forms.CheckBox()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxtLicense
        '
        Me.TxtLicense.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtLicense.Multiline = True
        Me.TxtLicense.Name = "TxtLicense"
        Me.TxtLicense.ReadOnly = True
        Me.TxtLicense.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtLicense.TabIndex = 2
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ChkAccept)
        Me.Panel1.Controls.Add(Me.ButOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(622, 40)
        '
        'ChkAccept
        '
        Me.ChkAccept.AutoSize = True
        Me.ChkAccept.Location = New System.Drawing.Point(12, 12)
        Me.ChkAccept.Name = "ChkAccept"
        Me.ChkAccept.TabIndex = 0
        Me.ChkAccept.Text = "I understand and accept this license"
        '
        'ButOk
        '
        Me.ButOk.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButOk.Location = New System.Drawing.Point(535, 8)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(75, 23)
        Me.ButOk.TabIndex = 1
        Me.ButOk.Text = "Ok"
        '
        'AcceptLicenseDemo
        '
        Me.AcceptButton = Me.ButOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(622, 422)
        Me.Controls.Add(Me.TxtLicense)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "AcceptLicenseDemo"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Accept license"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtLicense As System.Windows.Forms.TextBox
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ChkAccept As System.Windows.Forms.CheckBox
    Friend WithEvents ButOk As System.Windows.Forms.Button

End Class
