<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SolutionDetails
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
        Me.LblSolutionFileName = New System.Windows.Forms.Label
        Me.ButSelectFile = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(407, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "To create a new solution we need to select the solution file name and location in" & _
            " disk"
        '
        'LblSolutionFileName
        '
        Me.LblSolutionFileName.AutoSize = True
        Me.LblSolutionFileName.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.LblSolutionFileName.Location = New System.Drawing.Point(0, 223)
        Me.LblSolutionFileName.Name = "LblSolutionFileName"
        Me.LblSolutionFileName.Size = New System.Drawing.Size(80, 13)
        Me.LblSolutionFileName.TabIndex = 1
        Me.LblSolutionFileName.Text = "No file selected"
        '
        'ButSelectFile
        '
        Me.ButSelectFile.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButSelectFile.Location = New System.Drawing.Point(127, 108)
        Me.ButSelectFile.Name = "ButSelectFile"
        Me.ButSelectFile.Size = New System.Drawing.Size(224, 38)
        Me.ButSelectFile.TabIndex = 2
        Me.ButSelectFile.Text = "Solution filename..."
        Me.ButSelectFile.UseVisualStyleBackColor = True
        '
        'SolutionDetails
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Window
        Me.Controls.Add(Me.ButSelectFile)
        Me.Controls.Add(Me.LblSolutionFileName)
        Me.Controls.Add(Me.Label1)
        Me.Name = "SolutionDetails"
        Me.Size = New System.Drawing.Size(456, 236)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents LblSolutionFileName As System.Windows.Forms.Label
    Friend WithEvents ButSelectFile As System.Windows.Forms.Button

End Class
