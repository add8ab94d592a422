<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CheckSettingGui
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
        Me.ChkSetting = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'ChkSetting
        '
        Me.ChkSetting.AutoSize = True
        Me.ChkSetting.FlatAppearance.BorderColor = System.Drawing.Color.Red
        Me.ChkSetting.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.ChkSetting.Location = New System.Drawing.Point(0, 0)
        Me.ChkSetting.Name = "ChkSetting"
        Me.ChkSetting.Size = New System.Drawing.Size(77, 17)
        Me.ChkSetting.TabIndex = 0
        Me.ChkSetting.Text = "Setting text"
        Me.ChkSetting.UseVisualStyleBackColor = True
        '
        'CheckSettingGui
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.ChkSetting)
        Me.Name = "CheckSettingGui"
        Me.Size = New System.Drawing.Size(462, 20)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ChkSetting As System.Windows.Forms.CheckBox

End Class
