Namespace MonkeyLanguage
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DebugFrontEnd
    Inherits TD.SandDock.UserDockableWindow

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DebugFrontEnd))
        Me.ToolBar1 = New TD.SandBar.ToolBar()
        Me.ButContinue = New TD.SandBar.ButtonItem()
        Me.ButStep = New TD.SandBar.ButtonItem()
        Me.ButStepInto = New TD.SandBar.ButtonItem()
        Me.ButStepOut = New TD.SandBar.ButtonItem()
        Me.ButKillApp = New TD.SandBar.ButtonItem()
        Me.DebugTree = New JungleSuperTree.SuperTreeViewer()
        Me.SupreTreeImages = New System.Windows.Forms.ImageList(Me.components)
        Me.StatusBar1 = New TD.SandBar.StatusBar()
        Me.StatusBar = New TD.SandBar.StatusBarItem()
        Me.TxtDocName = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'ToolBar1
        '
        Me.ToolBar1.Guid = New System.Guid("a63b3e99-6744-4683-9133-1f100f044d1d")
        Me.ToolBar1.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.ButContinue, Me.ButStep, Me.ButStepInto, Me.ButStepOut, Me.ButKillApp})
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.Size = New System.Drawing.Size(499, 24)
        Me.ToolBar1.TabIndex = 0
        Me.ToolBar1.Text = "ToolBar1"
        '
        'ButContinue
        '
        Me.ButContinue.Image = My.Resources.Resources.PlayHS
        Me.ButContinue.ToolTipText = "Continue execution"
        '
        'ButStep
        '
        Me.ButStep.BeginGroup = True
        Me.ButStep.Image = CType(resources.GetObject("ButStep.Image"), System.Drawing.Image)
        Me.ButStep.ToolTipText = "Step"
        '
        'ButStepInto
        '
        Me.ButStepInto.Image = CType(resources.GetObject("ButStepInto.Image"), System.Drawing.Image)
        Me.ButStepInto.ToolTipText = "Step into"
        '
        'ButStepOut
        '
        Me.ButStepOut.Image = My.Resources.Resources._15
        Me.ButStepOut.ToolTipText = "Step out"
        '
        'ButKillApp
        '
        Me.ButKillApp.BeginGroup = True
        Me.ButKillApp.Image = CType(resources.GetObject("ButKillApp.Image"), System.Drawing.Image)
        Me.ButKillApp.ToolTipText = "Kill application"
        '
        'DebugTree
        '
        Me.DebugTree.BackColor = System.Drawing.SystemColors.Control
        Me.DebugTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DebugTree.EmptyText = "No debug data present"
        Me.DebugTree.HooverColor = System.Drawing.SystemColors.ControlText
        Me.DebugTree.ImageList = Me.SupreTreeImages
        Me.DebugTree.IndentSize = 15
        Me.DebugTree.Location = New System.Drawing.Point(0, 37)
        Me.DebugTree.Name = "DebugTree"
        Me.DebugTree.NodeHeight = 21
        Me.DebugTree.SelectedBackgroundColor = System.Drawing.SystemColors.Control
        Me.DebugTree.SelectedForeColor = System.Drawing.SystemColors.ControlText
        Me.DebugTree.SelectedNode = Nothing
        Me.DebugTree.Size = New System.Drawing.Size(499, 403)
        Me.DebugTree.TabIndex = 1
        '
        'SupreTreeImages
        '
        Me.SupreTreeImages.ImageStream = CType(resources.GetObject("SupreTreeImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.SupreTreeImages.TransparentColor = System.Drawing.Color.Transparent
        Me.SupreTreeImages.Images.SetKeyName(0, "30-B.png")
        Me.SupreTreeImages.Images.SetKeyName(1, "41.png")
        Me.SupreTreeImages.Images.SetKeyName(2, "39.png")
        '
        'StatusBar1
        '
        Me.StatusBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusBar1.Guid = New System.Guid("9fc6a36a-65d2-47e0-b602-eb1ae129be11")
        Me.StatusBar1.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.StatusBar})
        Me.StatusBar1.Location = New System.Drawing.Point(0, 440)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.OwnerForm = Nothing
        Me.StatusBar1.Size = New System.Drawing.Size(499, 19)
        Me.StatusBar1.TabIndex = 2
        Me.StatusBar1.Text = "StatusBar1"
        '
        'StatusBar
        '
        Me.StatusBar.Stretch = True
        Me.StatusBar.Text = "Stopped"
        '
        'TxtDocName
        '
        Me.TxtDocName.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.TxtDocName.Dock = System.Windows.Forms.DockStyle.Top
        Me.TxtDocName.Location = New System.Drawing.Point(0, 24)
        Me.TxtDocName.Name = "TxtDocName"
        Me.TxtDocName.ReadOnly = True
        Me.TxtDocName.Size = New System.Drawing.Size(499, 13)
        Me.TxtDocName.TabIndex = 3
        '
        'DebugFrontEnd
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.DebugTree)
        Me.Controls.Add(Me.TxtDocName)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.ToolBar1)
        Me.FloatingSize = New System.Drawing.Size(550, 450)
        Me.Name = "DebugFrontEnd"
        Me.Size = New System.Drawing.Size(499, 459)
        Me.TabImage = CType(resources.GetObject("$this.TabImage"), System.Drawing.Image)
        Me.Text = "Debug window"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents ToolBar1 As TD.SandBar.ToolBar
    Friend WithEvents DebugTree As JungleSuperTree.SuperTreeViewer
    Friend WithEvents StatusBar1 As TD.SandBar.StatusBar
    Friend WithEvents StatusBar As TD.SandBar.StatusBarItem
    Friend WithEvents ButContinue As TD.SandBar.ButtonItem
    Friend WithEvents ButStep As TD.SandBar.ButtonItem
    Friend WithEvents ButStepInto As TD.SandBar.ButtonItem
    Friend WithEvents ButStepOut As TD.SandBar.ButtonItem
    Friend WithEvents ButKillApp As TD.SandBar.ButtonItem
    Friend WithEvents SupreTreeImages As System.Windows.Forms.ImageList
    Friend WithEvents TxtDocName As System.Windows.Forms.TextBox
End Class
End Namespace
