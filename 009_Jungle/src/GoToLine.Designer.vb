Imports JungleCore
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GoToLine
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.LineNum = New System.Windows.Forms.NumericUpDown()
        Me.ButOk = New System.Windows.Forms.Button()
        CType(Me.LineNum, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 14)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Go to line:"
        '
        'LineNum
        '
        Me.LineNum.Location = New System.Drawing.Point(73, 12)
        Me.LineNum.Name = "LineNum"
        Me.LineNum.Size = New System.Drawing.Size(120, 20)
        Me.LineNum.TabIndex = 0
        '
        'ButOk
        '
        Me.ButOk.Location = New System.Drawing.Point(112, 47)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(81, 23)
        Me.ButOk.TabIndex = 1
        Me.ButOk.Text = "Ok"
        Me.ButOk.UseVisualStyleBackColor = True
        '
        'GoToLine
        '
        Me.AcceptButton = Me.ButOk
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.AutoSize = True
        Me.ClientSize = New System.Drawing.Size(205, 82)
        Me.ControlBox = False
        Me.Controls.Add(Me.ButOk)
        Me.Controls.Add(Me.LineNum)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "GoToLine"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Go to line..."
        CType(Me.LineNum, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LineNum As System.Windows.Forms.NumericUpDown
    Friend WithEvents ButOk As System.Windows.Forms.Button
End Class
