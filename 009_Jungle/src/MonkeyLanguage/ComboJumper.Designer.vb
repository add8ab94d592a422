Namespace MonkeyLanguage
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class ComboJumper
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
        Me.CmbClass = New System.Windows.Forms.ComboBox
        Me.CmbMember = New System.Windows.Forms.ComboBox
        Me.SuspendLayout()
        '
        'CmbClass
        '
        Me.CmbClass.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CmbClass.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbClass.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmbClass.FormattingEnabled = True
        Me.CmbClass.Location = New System.Drawing.Point(3, 0)
        Me.CmbClass.MaxDropDownItems = 24
        Me.CmbClass.Name = "CmbClass"
        Me.CmbClass.Size = New System.Drawing.Size(121, 21)
        Me.CmbClass.TabIndex = 0
        '
        'CmbMember
        '
        Me.CmbMember.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.CmbMember.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbMember.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.CmbMember.FormattingEnabled = True
        Me.CmbMember.Location = New System.Drawing.Point(130, 0)
        Me.CmbMember.MaxDropDownItems = 24
        Me.CmbMember.Name = "CmbMember"
        Me.CmbMember.Size = New System.Drawing.Size(121, 21)
        Me.CmbMember.TabIndex = 1
        '
        'ComboJumper
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.ButtonFace
        Me.Controls.Add(Me.CmbMember)
        Me.Controls.Add(Me.CmbClass)
        Me.Name = "ComboJumper"
        Me.Size = New System.Drawing.Size(536, 21)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CmbClass As System.Windows.Forms.ComboBox
    Friend WithEvents CmbMember As System.Windows.Forms.ComboBox

End Class
End Namespace
