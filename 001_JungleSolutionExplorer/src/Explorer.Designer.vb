<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Explorer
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Explorer))
        Me.ToolBar1 = New TD.SandBar.ToolBar()
        Me.ButAddProject = New TD.SandBar.ButtonItem()
        Me.ButAddExistingProject = New TD.SandBar.ButtonItem()
        Me.ButRemoveProject = New TD.SandBar.ButtonItem()
        Me.ButRefreshSolution = New TD.SandBar.ButtonItem()
        Me.ButSolutionBuildOrder = New TD.SandBar.ButtonItem()
        Me.ButShowAllFiles = New TD.SandBar.ButtonItem()
        Me.TreeContextMenu = New TD.SandBar.DropDownMenuItem()
        Me.MnuMainProj = New TD.SandBar.MenuButtonItem()
        Me.MnuEntryPoint = New TD.SandBar.MenuButtonItem()
        Me.MnuSetTarget = New TD.SandBar.MenuButtonItem()
        Me.MnuProjectOptions = New TD.SandBar.MenuButtonItem()
        Me.MnuRename = New TD.SandBar.MenuButtonItem()
        Me.MnuNewFile = New TD.SandBar.MenuButtonItem()
        Me.MnuCreateNewFile = New TD.SandBar.MenuButtonItem()
        Me.MnuAddFile = New TD.SandBar.MenuButtonItem()
        Me.MnuExcludeFile = New TD.SandBar.MenuButtonItem()
        Me.MnuAddThisFile = New TD.SandBar.MenuButtonItem()
        Me.MnuExcludeAndDelete = New TD.SandBar.MenuButtonItem()
        Me.MnuCreateFolder = New TD.SandBar.MenuButtonItem()
        Me.MnuDeleteFolder = New TD.SandBar.MenuButtonItem()
        Me.SolutionTree = New JungleCore.JungleTreeView()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.Splitter1 = New System.Windows.Forms.Splitter()
        Me.ImagePreview1 = New MediaPreview.ImagePreview()
        Me.SuspendLayout()
        '
        'ToolBar1
        '
        Me.ToolBar1.Guid = New System.Guid("ddc6f6f7-023a-48d0-bc67-8a38d1b67a82")
        Me.ToolBar1.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.ButAddProject, Me.ButAddExistingProject, Me.ButRemoveProject, Me.ButRefreshSolution, Me.ButSolutionBuildOrder, Me.ButShowAllFiles, Me.TreeContextMenu})
        Me.ToolBar1.Location = New System.Drawing.Point(0, 0)
        Me.ToolBar1.Name = "ToolBar1"
        Me.ToolBar1.Size = New System.Drawing.Size(266, 24)
        Me.ToolBar1.TabIndex = 0
        Me.ToolBar1.Text = "ToolBar1"
        '
        'ButAddProject
        '
        Me.ButAddProject.BeginGroup = True
        Me.ButAddProject.Image = My.Resources.Resources.NewFolderHS
        Me.ButAddProject.ToolTipText = "Add a new project to this solution"
        '
        'ButAddExistingProject
        '
        Me.ButAddExistingProject.Image = My.Resources.Resources.OpenSelectedItemHS
        Me.ButAddExistingProject.ToolTipText = "Add an existing project to this solution"
        '
        'ButRemoveProject
        '
        Me.ButRemoveProject.Enabled = False
        Me.ButRemoveProject.Image = My.Resources.Resources.DeleteFolderHS
        Me.ButRemoveProject.ToolTipText = "Remove selected project from the solution"
        '
        'ButRefreshSolution
        '
        Me.ButRefreshSolution.Image = CType(resources.GetObject("ButRefreshSolution.Image"), System.Drawing.Image)
        Me.ButRefreshSolution.ToolTipText = "Save and Reload current solution to refresh changes on the folders structure"
        '
        'ButSolutionBuildOrder
        '
        Me.ButSolutionBuildOrder.BeginGroup = True
        Me.ButSolutionBuildOrder.Image = My.Resources.Resources.XSDSchema_SequenceIcon
        Me.ButSolutionBuildOrder.ToolTipText = "Solution build order"
        '
        'ButShowAllFiles
        '
        Me.ButShowAllFiles.AutoToggle = TD.SandBar.AutoToggleType.Standard
        Me.ButShowAllFiles.BeginGroup = True
        Me.ButShowAllFiles.Image = My.Resources.Resources.search_glyph
        Me.ButShowAllFiles.ToolTipText = "Toggle show all files on/off"
        '
        'TreeContextMenu
        '
        Me.TreeContextMenu.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuMainProj, Me.MnuEntryPoint, Me.MnuSetTarget, Me.MnuProjectOptions, Me.MnuRename, Me.MnuNewFile, Me.MnuCreateNewFile, Me.MnuAddFile, Me.MnuExcludeFile, Me.MnuAddThisFile, Me.MnuExcludeAndDelete, Me.MnuCreateFolder, Me.MnuDeleteFolder})
        Me.TreeContextMenu.Text = "Menu"
        Me.TreeContextMenu.Visible = False
        '
        'MnuMainProj
        '
        Me.MnuMainProj.Image = CType(resources.GetObject("MnuMainProj.Image"), System.Drawing.Image)
        Me.MnuMainProj.Text = "Make this project the main one"
        '
        'MnuEntryPoint
        '
        Me.MnuEntryPoint.Image = My.Resources.Resources.RightArrow
        Me.MnuEntryPoint.Text = "Make this file the entry point of this project"
        '
        'MnuSetTarget
        '
        Me.MnuSetTarget.Image = CType(resources.GetObject("MnuSetTarget.Image"), System.Drawing.Image)
        Me.MnuSetTarget.Text = "Set compilation target"
        '
        'MnuProjectOptions
        '
        Me.MnuProjectOptions.Image = My.Resources.Resources.Properties
        Me.MnuProjectOptions.Text = "Open project options"
        '
        'MnuRename
        '
        Me.MnuRename.BeginGroup = True
        Me.MnuRename.Image = My.Resources.Resources.RenameFolderHS
        Me.MnuRename.Text = "Rename Item"
        '
        'MnuNewFile
        '
        Me.MnuNewFile.BeginGroup = True
        Me.MnuNewFile.Image = My.Resources.Resources.NewDocumentHS
        Me.MnuNewFile.Text = "Create a new blank file here"
        '
        'MnuCreateNewFile
        '
        Me.MnuCreateNewFile.Text = "Create new file"
        '
        'MnuAddFile
        '
        Me.MnuAddFile.Image = My.Resources.Resources.OpenFile
        Me.MnuAddFile.Text = "Add an existing file to project here"
        '
        'MnuExcludeFile
        '
        Me.MnuExcludeFile.BeginGroup = True
        Me.MnuExcludeFile.Text = "Exlude this file from the project"
        '
        'MnuAddThisFile
        '
        Me.MnuAddThisFile.Text = "Include this file into the project"
        '
        'MnuExcludeAndDelete
        '
        Me.MnuExcludeAndDelete.Text = "Exclude this file and delete it from disk"
        '
        'MnuCreateFolder
        '
        Me.MnuCreateFolder.BeginGroup = True
        Me.MnuCreateFolder.Image = My.Resources.Resources.NewFolderHS1
        Me.MnuCreateFolder.Text = "Create a subfolder"
        '
        'MnuDeleteFolder
        '
        Me.MnuDeleteFolder.Image = My.Resources.Resources.DeleteFolderHS1
        Me.MnuDeleteFolder.Text = "Delete folder"
        '
        'SolutionTree
        '
        Me.SolutionTree.AllowDrop = True
        Me.SolutionTree.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SolutionTree.FullRowSelect = True
        Me.SolutionTree.HideSelection = False
        Me.SolutionTree.ImageIndex = 0
        Me.SolutionTree.ImageList = Me.ImageList1
        Me.SolutionTree.Indent = 14
        Me.SolutionTree.LabelEdit = True
        Me.SolutionTree.Location = New System.Drawing.Point(0, 24)
        Me.SolutionTree.Name = "SolutionTree"
        Me.SolutionTree.SelectedImageIndex = 0
        Me.SolutionTree.ShowLines = False
        Me.SolutionTree.ShowNodeToolTips = True
        Me.SolutionTree.Size = New System.Drawing.Size(266, 318)
        Me.SolutionTree.TabIndex = 1
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "Folder_16x16.png")
        Me.ImageList1.Images.SetKeyName(1, "DocumentHS.png")
        Me.ImageList1.Images.SetKeyName(2, "05.png")
        Me.ImageList1.Images.SetKeyName(3, "112_RightArrowLong_Orange_16x16_72.png")
        Me.ImageList1.Images.SetKeyName(4, "PlayHS.png")
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Splitter1.Location = New System.Drawing.Point(0, 342)
        Me.Splitter1.Name = "Splitter1"
        Me.Splitter1.Size = New System.Drawing.Size(266, 3)
        Me.Splitter1.TabIndex = 3
        Me.Splitter1.TabStop = False
        Me.Splitter1.Visible = False
        '
        'ImagePreview1
        '
        Me.ImagePreview1.AdditionalText = "Double click to open"
        Me.ImagePreview1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ImagePreview1.DrawRullers = False
        Me.ImagePreview1.Filename = Nothing
        Me.ImagePreview1.Image = My.Resources.Resources.NewDocumentHS
        Me.ImagePreview1.Location = New System.Drawing.Point(0, 345)
        Me.ImagePreview1.Name = "ImagePreview1"
        Me.ImagePreview1.Offset = New System.Drawing.Point(0, 0)
        Me.ImagePreview1.SelectionPosition = New System.Drawing.Point(0, 0)
        Me.ImagePreview1.SelectionSize = New System.Drawing.Size(0, 0)
        Me.ImagePreview1.Size = New System.Drawing.Size(266, 182)
        Me.ImagePreview1.TabIndex = 2
        Me.ImagePreview1.Visible = False
        Me.ImagePreview1.Zoom = CType(resources.GetObject("ImagePreview1.Zoom"), System.Drawing.PointF)
        '
        'Explorer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SolutionTree)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.ImagePreview1)
        Me.Controls.Add(Me.ToolBar1)
        Me.Name = "Explorer"
        Me.Size = New System.Drawing.Size(266, 527)
        Me.Text = "Explorer"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ToolBar1 As TD.SandBar.ToolBar
    Friend WithEvents SolutionTree As JungleCore.JungleTreeView
    Friend WithEvents ButSolutionBuildOrder As TD.SandBar.ButtonItem
    Friend WithEvents ButAddProject As TD.SandBar.ButtonItem
    Friend WithEvents ButAddExistingProject As TD.SandBar.ButtonItem
    Friend WithEvents ButRemoveProject As TD.SandBar.ButtonItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents ButShowAllFiles As TD.SandBar.ButtonItem
    Friend WithEvents TreeContextMenu As TD.SandBar.DropDownMenuItem
    Friend WithEvents MnuMainProj As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuEntryPoint As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuRename As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuNewFile As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuAddFile As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuExcludeFile As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuExcludeAndDelete As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuCreateFolder As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuDeleteFolder As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuAddThisFile As TD.SandBar.MenuButtonItem
    Friend WithEvents ButRefreshSolution As TD.SandBar.ButtonItem
    Friend WithEvents MnuSetTarget As TD.SandBar.MenuButtonItem
    Friend WithEvents ImagePreview1 As MediaPreview.ImagePreview
    Friend WithEvents Splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents MnuCreateNewFile As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuProjectOptions As TD.SandBar.MenuButtonItem
End Class
