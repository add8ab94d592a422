<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageShower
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
        Me.components = New System.ComponentModel.Container()
        Me.InfoTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'InfoTip
        '
        Me.InfoTip.AutoPopDelay = 50000
        Me.InfoTip.InitialDelay = 100
        Me.InfoTip.ReshowDelay = 100
        '
        'PageShower
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.Name = "PageShower"
        Me.Padding = New System.Windows.Forms.Padding(10, 0, 0, 0)
        Me.Size = New System.Drawing.Size(561, 358)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents InfoTip As System.Windows.Forms.ToolTip

End Class
