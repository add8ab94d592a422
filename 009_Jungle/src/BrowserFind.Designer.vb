<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class BrowserFind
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
        Me.ButSearch = New System.Windows.Forms.Button
        Me.TxtToFind = New System.Windows.Forms.TextBox
        Me.ChkAscending = New System.Windows.Forms.CheckBox
        Me.Button1 = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'ButSearch
        '
        Me.ButSearch.Location = New System.Drawing.Point(264, 40)
        Me.ButSearch.Name = "ButSearch"
        Me.ButSearch.Size = New System.Drawing.Size(75, 23)
        Me.ButSearch.TabIndex = 0
        Me.ButSearch.Text = "Search"
        Me.ButSearch.UseVisualStyleBackColor = True
        '
        'TxtToFind
        '
        Me.TxtToFind.Location = New System.Drawing.Point(12, 12)
        Me.TxtToFind.Name = "TxtToFind"
        Me.TxtToFind.Size = New System.Drawing.Size(327, 20)
        Me.TxtToFind.TabIndex = 1
        '
        'ChkAscending
        '
        Me.ChkAscending.AutoSize = True
        Me.ChkAscending.Location = New System.Drawing.Point(12, 44)
        Me.ChkAscending.Name = "ChkAscending"
        Me.ChkAscending.Size = New System.Drawing.Size(76, 17)
        Me.ChkAscending.TabIndex = 2
        Me.ChkAscending.Text = "Ascending"
        Me.ChkAscending.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(183, 40)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 3
        Me.Button1.Text = "Close"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'BrowserFind
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(351, 71)
        Me.ControlBox = False
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.ChkAscending)
        Me.Controls.Add(Me.TxtToFind)
        Me.Controls.Add(Me.ButSearch)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "BrowserFind"
        Me.Text = "Find in browser"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ButSearch As System.Windows.Forms.Button
    Friend WithEvents TxtToFind As System.Windows.Forms.TextBox
    Friend WithEvents ChkAscending As System.Windows.Forms.CheckBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
End Class
