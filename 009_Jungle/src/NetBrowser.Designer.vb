<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NetBrowser
    Inherits TD.SandDock.UserTabbedDocument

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
        Me.TxtPage = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TxtPage
        '
        Me.TxtPage.BackColor = System.Drawing.SystemColors.Window
        Me.TxtPage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxtPage.Multiline = True
        Me.TxtPage.Name = "TxtPage"
        Me.TxtPage.ReadOnly = True
        Me.TxtPage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TxtPage.TabIndex = 0
        '
        'NetBrowser
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TxtPage)
        Me.Name = "NetBrowser"
        Me.PrimaryControl = Me.TxtPage
        Me.Size = New System.Drawing.Size(600, 400)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxtPage As System.Windows.Forms.TextBox

End Class
