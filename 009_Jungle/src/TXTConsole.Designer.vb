<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TXTConsole
    Inherits TD.SandDock.UserDockableWindow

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
        Me.MenuBar1 = New TD.SandBar.MenuBar()
        Me.ContextMenuBarItem1 = New TD.SandBar.ContextMenuBarItem()
        Me.MnuCopy = New TD.SandBar.MenuButtonItem()
        Me.MenuButtonItem1 = New TD.SandBar.MenuButtonItem()
        Me.MnuCloseConnection = New TD.SandBar.MenuButtonItem()
        Me.TabControl1 = New TD.SandDock.TabControl()
        Me.ConsoleTab = New TD.SandDock.TabPage()
        Me.ConsoleBox = New System.Windows.Forms.TextBox()
        Me.ConnectionFlipTimer = New System.Windows.Forms.Timer(Me.components)
        Me.TabControl1.SuspendLayout()
        Me.ConsoleTab.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuBar1
        '
        Me.MenuBar1.Guid = New System.Guid("d255eb58-b180-4878-926a-2ebbbdc9bf55")
        Me.MenuBar1.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.ContextMenuBarItem1})
        Me.MenuBar1.Location = New System.Drawing.Point(0, 0)
        Me.MenuBar1.Name = "MenuBar1"
        Me.MenuBar1.OwnerForm = Nothing
        Me.MenuBar1.Size = New System.Drawing.Size(925, 21)
        Me.MenuBar1.TabIndex = 1
        Me.MenuBar1.Text = "MenuBar1"
        Me.MenuBar1.Visible = False
        '
        'ContextMenuBarItem1
        '
        Me.ContextMenuBarItem1.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuCopy, Me.MenuButtonItem1, Me.MnuCloseConnection})
        '
        'MnuCopy
        '
        Me.MnuCopy.Text = "Copy"
        '
        'MenuButtonItem1
        '
        Me.MenuButtonItem1.Text = "Clear Output"
        '
        'MnuCloseConnection
        '
        Me.MnuCloseConnection.BeginGroup = True
        Me.MnuCloseConnection.Text = "Close current connection tab"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.ConsoleTab)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 21)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.Renderer = New TD.SandDock.Rendering.WhidbeyRenderer()
        Me.MenuBar1.SetSandBarMenu(Me.TabControl1, Me.ContextMenuBarItem1)
        Me.TabControl1.Size = New System.Drawing.Size(925, 302)
        Me.TabControl1.TabIndex = 2
        '
        'ConsoleTab
        '
        Me.ConsoleTab.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.ConsoleTab.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ConsoleTab.Controls.Add(Me.ConsoleBox)
        Me.ConsoleTab.Location = New System.Drawing.Point(4, 25)
        Me.ConsoleTab.Margin = New System.Windows.Forms.Padding(5)
        Me.ConsoleTab.Name = "ConsoleTab"
        Me.ConsoleTab.Size = New System.Drawing.Size(917, 273)
        Me.ConsoleTab.TabIndex = 0
        Me.ConsoleTab.Text = "Jungle Ide"
        '
        'ConsoleBox
        '
        Me.ConsoleBox.BackColor = System.Drawing.SystemColors.Window
        Me.ConsoleBox.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.ConsoleBox.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ConsoleBox.Location = New System.Drawing.Point(0, 0)
        Me.ConsoleBox.Multiline = True
        Me.ConsoleBox.Name = "ConsoleBox"
        Me.ConsoleBox.ReadOnly = True
        Me.MenuBar1.SetSandBarMenu(Me.ConsoleBox, Me.ContextMenuBarItem1)
        Me.ConsoleBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.ConsoleBox.Size = New System.Drawing.Size(915, 271)
        Me.ConsoleBox.TabIndex = 0
        Me.ConsoleBox.WordWrap = False
        '
        'ConnectionFlipTimer
        '
        Me.ConnectionFlipTimer.Enabled = True
        Me.ConnectionFlipTimer.Interval = 300
        '
        'TXTConsole
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.MenuBar1)
        Me.FloatingSize = New System.Drawing.Size(700, 350)
        Me.Name = "TXTConsole"
        Me.Size = New System.Drawing.Size(925, 323)
        Me.TabImage = My.Resources.Resources.FullScreenHS
        Me.Text = "Console Output"
        Me.TabControl1.ResumeLayout(False)
        Me.ConsoleTab.ResumeLayout(False)
        Me.ConsoleTab.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MenuBar1 As TD.SandBar.MenuBar
    Friend WithEvents ContextMenuBarItem1 As TD.SandBar.ContextMenuBarItem
    Friend WithEvents MenuButtonItem1 As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuCopy As TD.SandBar.MenuButtonItem
    Friend WithEvents TabControl1 As TD.SandDock.TabControl
    Friend WithEvents ConsoleTab As TD.SandDock.TabPage
    Friend WithEvents MnuCloseConnection As TD.SandBar.MenuButtonItem
    Private WithEvents ConnectionFlipTimer As System.Windows.Forms.Timer
    Friend WithEvents ConsoleBox As System.Windows.Forms.TextBox
End Class
