<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SliderSettingGui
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Slider = New System.Windows.Forms.TrackBar()
        Me.LblValue = New System.Windows.Forms.Label()
        CType(Me.Slider, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(123, 20)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Label:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Slider
        '
        Me.Slider.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Slider.Location = New System.Drawing.Point(123, 0)
        Me.Slider.Name = "Slider"
        Me.Slider.Size = New System.Drawing.Size(305, 20)
        Me.Slider.TabIndex = 1
        Me.Slider.TickStyle = System.Windows.Forms.TickStyle.None
        '
        'LblValue
        '
        Me.LblValue.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblValue.Dock = System.Windows.Forms.DockStyle.Right
        Me.LblValue.Location = New System.Drawing.Point(428, 0)
        Me.LblValue.Name = "LblValue"
        Me.LblValue.Size = New System.Drawing.Size(35, 20)
        Me.LblValue.TabIndex = 2
        Me.LblValue.Text = "0"
        Me.LblValue.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'SliderSettingGui
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Slider)
        Me.Controls.Add(Me.LblValue)
        Me.Controls.Add(Me.Label1)
        Me.Name = "SliderSettingGui"
        Me.Size = New System.Drawing.Size(463, 20)
        CType(Me.Slider, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Slider As System.Windows.Forms.TrackBar
    Friend WithEvents LblValue As System.Windows.Forms.Label

End Class
