<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SettingsExplorer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SettingsExplorer))
        Me.SettingsTree = New System.Windows.Forms.TreeView()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ButCancel = New System.Windows.Forms.Button()
        Me.SettingsPageDisplay = New JungleSystemPersistence.PageShower()
        Me.LblPageName = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'SettingsTree
        '
        Me.SettingsTree.HideSelection = False
        Me.SettingsTree.Location = New System.Drawing.Point(12, 12)
        Me.SettingsTree.Name = "SettingsTree"
        Me.SettingsTree.Size = New System.Drawing.Size(166, 361)
        Me.SettingsTree.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Label1.Location = New System.Drawing.Point(12, 386)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(631, 3)
        Me.Label1.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(487, 392)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Ok"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ButCancel
        '
        Me.ButCancel.Location = New System.Drawing.Point(568, 392)
        Me.ButCancel.Name = "ButCancel"
        Me.ButCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButCancel.TabIndex = 3
        Me.ButCancel.Text = "Cancel"
        Me.ButCancel.UseVisualStyleBackColor = True
        '
        'SettingsPageDisplay
        '
        Me.SettingsPageDisplay.AutoScroll = True
        Me.SettingsPageDisplay.Location = New System.Drawing.Point(184, 28)
        Me.SettingsPageDisplay.Name = "SettingsPageDisplay"
        Me.SettingsPageDisplay.Padding = New System.Windows.Forms.Padding(10, 0, 5, 0)
        Me.SettingsPageDisplay.Size = New System.Drawing.Size(459, 345)
        Me.SettingsPageDisplay.TabIndex = 4
        '
        'LblPageName
        '
        Me.LblPageName.Location = New System.Drawing.Point(184, 12)
        Me.LblPageName.Name = "LblPageName"
        Me.LblPageName.Size = New System.Drawing.Size(459, 13)
        Me.LblPageName.TabIndex = 5
        '
        'SettingsExplorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(655, 427)
        Me.Controls.Add(Me.LblPageName)
        Me.Controls.Add(Me.SettingsPageDisplay)
        Me.Controls.Add(Me.ButCancel)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.SettingsTree)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SettingsExplorer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Settings"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents SettingsTree As System.Windows.Forms.TreeView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents ButCancel As System.Windows.Forms.Button
    Friend WithEvents SettingsPageDisplay As JungleSystemPersistence.PageShower
    Friend WithEvents LblPageName As System.Windows.Forms.Label
End Class
