<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FileReloader
    Inherits System.Windows.Forms.Form

    'Form remplace la méthode Dispose pour nettoyer la liste des composants.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requise par le Concepteur Windows Form
    Private components As System.ComponentModel.IContainer

    'REMARQUE : la procédure suivante est requise par le Concepteur Windows Form
    'Elle peut être modifiée à l'aide du Concepteur Windows Form.  
    'Ne la modifiez pas à l'aide de l'éditeur de code.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ButOk = New System.Windows.Forms.Button()
        Me.ChkListBox = New System.Windows.Forms.CheckedListBox()
        Me.Panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Label1.Location = New System.Drawing.Point(6, 6)
        Me.Label1.Name = "Label1"
        Me.Label1.Padding = New System.Windows.Forms.Padding(0, 0, 0, 10)
        Me.Label1.Size = New System.Drawing.Size(475, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "The following documents have been modified from outside Jungle Ide. Do you want t" &
    "o reload them?"
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.ButCancel)
        Me.Panel1.Controls.Add(Me.Label2)
        Me.Panel1.Controls.Add(Me.ButOk)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel1.Location = New System.Drawing.Point(6, 286)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Padding = New System.Windows.Forms.Padding(10, 10, 5, 5)
        Me.Panel1.Size = New System.Drawing.Size(488, 47)
        Me.Panel1.TabIndex = 1
        '
        'ButCancel
        '
        Me.ButCancel.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButCancel.Location = New System.Drawing.Point(251, 10)
        Me.ButCancel.Margin = New System.Windows.Forms.Padding(3, 3, 13, 3)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(110, 32)
        Me.ButCancel.TabIndex = 1
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Label2.Location = New System.Drawing.Point(361, 10)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(12, 32)
        Me.Label2.TabIndex = 2
        '
        'ButOk
        '
        Me.ButOk.Dock = System.Windows.Forms.DockStyle.Right
        Me.ButOk.Location = New System.Drawing.Point(373, 10)
        Me.ButOk.Margin = New System.Windows.Forms.Padding(13, 3, 3, 3)
        Me.ButOk.Name = "ButOk"
        Me.ButOk.Size = New System.Drawing.Size(110, 32)
        Me.ButOk.TabIndex = 0
        Me.ButOk.Text = "Reload selected"
        Me.ButOk.UseVisualStyleBackColor = True
        '
        'ChkListBox
        '
        Me.ChkListBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChkListBox.FormattingEnabled = True
        Me.ChkListBox.IntegralHeight = False
        Me.ChkListBox.Location = New System.Drawing.Point(6, 29)
        Me.ChkListBox.Name = "ChkListBox"
        Me.ChkListBox.ScrollAlwaysVisible = True
        Me.ChkListBox.Size = New System.Drawing.Size(488, 257)
        Me.ChkListBox.TabIndex = 2
        '
        'FileReloader
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 339)
        Me.ControlBox = False
        Me.Controls.Add(Me.ChkListBox)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FileReloader"
        Me.Padding = New System.Windows.Forms.Padding(6)
        Me.Text = "Files modified"
        Me.Panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As Label
    Friend WithEvents Panel1 As Panel
    Friend WithEvents ButCancel As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents ButOk As Button
    Friend WithEvents ChkListBox As CheckedListBox
End Class
