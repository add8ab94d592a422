Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure Is required by the Windows Form Designer
    'It can be modified Using the Windows Form Designer.  
    'Do Not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.ToolbarEngine = New TD.SandBar.SandBarManager(Me.components)
        Me.leftSandBarDock = New TD.SandBar.ToolBarContainer()
        Me.rightSandBarDock = New TD.SandBar.ToolBarContainer()
        Me.bottomSandBarDock = New TD.SandBar.ToolBarContainer()
        Me.topSandBarDock = New TD.SandBar.ToolBarContainer()
        Me.MainMenu = New TD.SandBar.MenuBar()
        Me.MnuFile = New TD.SandBar.MenuBarItem()
        Me.MnuNewFile = New TD.SandBar.MenuButtonItem()
        Me.MnuLoadAFile = New TD.SandBar.MenuButtonItem()
        Me.MnuCloseDoc = New TD.SandBar.MenuButtonItem()
        Me.MnuSaveDocAsTemplate = New TD.SandBar.MenuButtonItem()
        Me.MnuNewTemporaryMonkey = New TD.SandBar.MenuButtonItem()
        Me.MnuSaveChanges = New TD.SandBar.MenuButtonItem()
        Me.MnuSaveAs = New TD.SandBar.MenuButtonItem()
        Me.MnuNewsolution = New TD.SandBar.MenuButtonItem()
        Me.MnuLoadsolution = New TD.SandBar.MenuButtonItem()
        Me.MnuCloseSolution = New TD.SandBar.MenuButtonItem()
        Me.MnuSaveSolutionAsTemplate = New TD.SandBar.MenuButtonItem()
        Me.MnuPrint = New TD.SandBar.MenuButtonItem()
        Me.MnuPrintPageSetUp = New TD.SandBar.MenuButtonItem()
        Me.MnuPrintOptions = New TD.SandBar.MenuButtonItem()
        Me.MnuPrintPreview = New TD.SandBar.MenuButtonItem()
        Me.MnuPrintDocument = New TD.SandBar.MenuButtonItem()
        Me.MnuRecentSolutions = New TD.SandBar.MenuButtonItem()
        Me.MnuRecentDocuments = New TD.SandBar.MenuButtonItem()
        Me.Mnu_Close_IDE = New TD.SandBar.MenuButtonItem()
        Me.MnuEdit = New TD.SandBar.MenuBarItem()
        Me.MnuUndo = New TD.SandBar.MenuButtonItem()
        Me.MnuRedo = New TD.SandBar.MenuButtonItem()
        Me.MnuCut = New TD.SandBar.MenuButtonItem()
        Me.MnuCopy = New TD.SandBar.MenuButtonItem()
        Me.MnuPaste = New TD.SandBar.MenuButtonItem()
        Me.MnuDelete = New TD.SandBar.MenuButtonItem()
        Me.MnuRenameToken = New TD.SandBar.MenuButtonItem()
        Me.MnuSelectAll = New TD.SandBar.MenuButtonItem()
        Me.MnuDuplicate = New TD.SandBar.MenuButtonItem()
        Me.MnuFindAndReplace = New TD.SandBar.MenuButtonItem()
        Me.MnuFind = New TD.SandBar.MenuButtonItem()
        Me.MnuReplace = New TD.SandBar.MenuButtonItem()
        Me.MnuFindNext = New TD.SandBar.MenuButtonItem()
        Me.MnuFindPrevious = New TD.SandBar.MenuButtonItem()
        Me.MnuGotoAnywhere = New TD.SandBar.MenuButtonItem()
        Me.MnuJump = New TD.SandBar.MenuButtonItem()
        Me.MnuNavigation = New TD.SandBar.MenuButtonItem()
        Me.MnuNavigateBackwards = New TD.SandBar.MenuButtonItem()
        Me.MnuNavigateForward = New TD.SandBar.MenuButtonItem()
        Me.MnuGotoLine = New TD.SandBar.MenuButtonItem()
        Me.MnuBookmarks = New TD.SandBar.MenuButtonItem()
        Me.MnuToggleBookmark = New TD.SandBar.MenuButtonItem()
        Me.MnuNextBookmark = New TD.SandBar.MenuButtonItem()
        Me.MnuPreviousBookmark = New TD.SandBar.MenuButtonItem()
        Me.MnuClearBookmarks = New TD.SandBar.MenuButtonItem()
        Me.MnuAddNavigableMark = New TD.SandBar.MenuButtonItem()
        Me.MnuLoadDocTemplate = New TD.SandBar.MenuButtonItem()
        Me.MnuMaximizeEditor = New TD.SandBar.MenuButtonItem()
        Me.MnuCommentSelection = New TD.SandBar.MenuButtonItem()
        Me.MnuUncommentSelection = New TD.SandBar.MenuButtonItem()
        Me.MnuFolding = New TD.SandBar.MenuButtonItem()
        Me.MnuCreateRegion = New TD.SandBar.MenuButtonItem()
        Me.MnuFoldAll = New TD.SandBar.MenuButtonItem()
        Me.MnuUnfoldAll = New TD.SandBar.MenuButtonItem()
        Me.MnuFoldAtDefinitionLevel = New TD.SandBar.MenuButtonItem()
        Me.MnuFormatIndent = New TD.SandBar.MenuButtonItem()
        Me.MnuView = New TD.SandBar.MenuBarItem()
        Me.MnuOutputConsole = New TD.SandBar.MenuButtonItem()
        Me.MnuViewCompilerConfiguration = New TD.SandBar.MenuButtonItem()
        Me.MnuSoluionExplorer = New TD.SandBar.MenuButtonItem()
        Me.MnuViewLocalShortcuts = New TD.SandBar.MenuButtonItem()
        Me.MnuViewbackgroundCompiler = New TD.SandBar.MenuButtonItem()
        Me.MnuViewMarksList = New TD.SandBar.MenuButtonItem()
        Me.MnuViewFilesToolbar = New TD.SandBar.MenuButtonItem()
        Me.MnuViewEditToolbar = New TD.SandBar.MenuButtonItem()
        Me.MnuRestoreLayout = New TD.SandBar.MenuButtonItem()
        Me.MnuTools = New TD.SandBar.MenuBarItem()
        Me.MnuPreferences = New TD.SandBar.MenuButtonItem()
        Me.MnuDefineEditorColors = New TD.SandBar.MenuButtonItem()
        Me.MnuManageRepairModules = New TD.SandBar.MenuButtonItem()
        Me.MnuExploreCurrentFileFolder = New TD.SandBar.MenuButtonItem()
        Me.MnuOpenConsoleHere = New TD.SandBar.MenuButtonItem()
        Me.MnuCalc = New TD.SandBar.MenuButtonItem()
        Me.MnuBulkDebugNavHistory = New TD.SandBar.MenuButtonItem()
        Me.MnuBuild = New TD.SandBar.MenuBarItem()
        Me.MnuCompileAndRun = New TD.SandBar.MenuButtonItem()
        Me.MnuCompileCurrent = New TD.SandBar.MenuButtonItem()
        Me.MnuDebug = New TD.SandBar.MenuBarItem()
        Me.MnuDebugContinue = New TD.SandBar.MenuButtonItem()
        Me.MnuDebugStep = New TD.SandBar.MenuButtonItem()
        Me.MnuDebugStepInto = New TD.SandBar.MenuButtonItem()
        Me.MnuDebugStepOutside = New TD.SandBar.MenuButtonItem()
        Me.MnuDebugKillApp = New TD.SandBar.MenuButtonItem()
        Me.MnuDebugOpenWindow = New TD.SandBar.MenuButtonItem()
        Me.MnuWindows = New TD.SandBar.MenuBarItem()
        Me.MnuHelp = New TD.SandBar.MenuBarItem()
        Me.MnuShowMonkeyDocs = New TD.SandBar.MenuButtonItem()
        Me.MnuShowJungleDocs = New TD.SandBar.MenuButtonItem()
        Me.MnuContextualHelp = New TD.SandBar.MenuButtonItem()
        Me.MnuCheckUpdates = New TD.SandBar.MenuButtonItem()
        Me.MnuJungleIdeWebsite = New TD.SandBar.MenuButtonItem()
        Me.MnuJungleIdeCommunity = New TD.SandBar.MenuButtonItem()
        Me.MnuYourLicenses = New TD.SandBar.MenuButtonItem()
        Me.MnuAbout = New TD.SandBar.MenuButtonItem()
        Me.MnuJungleChangelog = New TD.SandBar.MenuButtonItem()
        Me.MnuConvertToJungleIde = New TD.SandBar.MenuButtonItem()
        Me.MnuBuyJunglePro = New TD.SandBar.MenuButtonItem()
        Me.MnuHiddenMenuForPanels = New TD.SandBar.MenuBarItem()
        Me.MnuFloatPanel = New TD.SandBar.MenuButtonItem()
        Me.MnuDockPanel = New TD.SandBar.MenuButtonItem()
        Me.MnuAutoHidePanel = New TD.SandBar.MenuButtonItem()
        Me.MnuHidePanel = New TD.SandBar.MenuButtonItem()
        Me.MnuTabContextMenu = New TD.SandBar.ContextMenuBarItem()
        Me.MnuContextCloseTab = New TD.SandBar.MenuButtonItem()
        Me.MnuContextCloseOtherTabs = New TD.SandBar.MenuButtonItem()
        Me.MnuContextCloseAllTabs = New TD.SandBar.MenuButtonItem()
        Me.MnuMaximizeContextual = New TD.SandBar.MenuButtonItem()
        Me.CompilerToolbar = New TD.SandBar.ToolBar()
        Me.ButBuildAndRun = New TD.SandBar.ButtonItem()
        Me.CmbTarget = New TD.SandBar.ComboBoxItem()
        Me.CmbBuildMode = New TD.SandBar.ComboBoxItem()
        Me.CmbConfiguration = New TD.SandBar.ComboBoxItem()
        Me.ButRefreshTargets = New TD.SandBar.ButtonItem()
        Me.ButtonItem1 = New TD.SandBar.ButtonItem()
        Me.FilesToolbar = New TD.SandBar.ToolBar()
        Me.ButNavigateBack = New TD.SandBar.ButtonItem()
        Me.ButNavigateForward = New TD.SandBar.ButtonItem()
        Me.TBNewDoc = New TD.SandBar.ButtonItem()
        Me.TBOpenDocument = New TD.SandBar.ButtonItem()
        Me.TBNewTemporaryFile = New TD.SandBar.ButtonItem()
        Me.TBSaveChanges = New TD.SandBar.ButtonItem()
        Me.TBNewSolution = New TD.SandBar.ButtonItem()
        Me.TBOpenSolution = New TD.SandBar.ButtonItem()
        Me.EditToolbar = New TD.SandBar.ToolBar()
        Me.ETB_Undo = New TD.SandBar.ButtonItem()
        Me.ETB_Redo = New TD.SandBar.ButtonItem()
        Me.ETB_Cut = New TD.SandBar.ButtonItem()
        Me.ETB_Copy = New TD.SandBar.ButtonItem()
        Me.ETB_Paste = New TD.SandBar.ButtonItem()
        Me.ETB_Delete = New TD.SandBar.ButtonItem()
        Me.ETB_CommentSelection = New TD.SandBar.ButtonItem()
        Me.ETB_UncommentSelection = New TD.SandBar.ButtonItem()
        Me.ETB_Find = New TD.SandBar.ButtonItem()
        Me.ETB_Replace = New TD.SandBar.ButtonItem()
        Me.ETB_ToggleBookmark = New TD.SandBar.ButtonItem()
        Me.ETB_JumpToPreviousBookmark = New TD.SandBar.ButtonItem()
        Me.ETB_JumpToNextBookmark = New TD.SandBar.ButtonItem()
        Me.ETB_ClearAllBookmarks = New TD.SandBar.ButtonItem()
        Me.ETB_FoldAll = New TD.SandBar.ButtonItem()
        Me.EB_UnfoldAll = New TD.SandBar.ButtonItem()
        Me.ETB_FoldAtDefinition = New TD.SandBar.ButtonItem()
        Me.ToolBarBuyJungle = New TD.SandBar.ToolBar()
        Me.ButBuyJungleIdePro = New TD.SandBar.ButtonItem()
        Me.DockingEngine = New TD.SandDock.SandDockManager()
        Me.LanguageParser1 = New QWhale.Syntax.Schemes.LanguageParser()
        Me.ToolTipProvider = New System.Windows.Forms.ToolTip(Me.components)
        Me.AutolistImages = New System.Windows.Forms.ImageList(Me.components)
        Me.MoreImages = New System.Windows.Forms.ImageList(Me.components)
        Me.UpdatesTimes = New System.Windows.Forms.Timer(Me.components)
        Me.CheckEditorActions = New System.Windows.Forms.Timer(Me.components)
        Me.WindowsExplorerTimer = New System.Windows.Forms.Timer(Me.components)
        Me.StatusBar1 = New TD.SandBar.StatusBar()
        Me.Status = New TD.SandBar.StatusBarItem()
        Me.BackgroundCompilerStatusIcon = New TD.SandBar.StatusBarItem()
        Me.PositionBar = New TD.SandBar.StatusBarItem()
        Me.BackgroundCompilerImages = New System.Windows.Forms.ImageList(Me.components)
        Me.EditorImages = New System.Windows.Forms.ImageList(Me.components)
        Me.DockContainer2 = New TD.SandDock.DockContainer()
        Me.DCSolutionExplorer = New JungleSolutionExplorer.Explorer()
        Me.DCFindAndReplace = New Jungle.FindReplace.FindReplacePanel()
        Me.DockContainer3 = New TD.SandDock.DockContainer()
        Me.DcSuperTree1 = New Jungle.DCSuperTree()
        Me.DockContainer1 = New TD.SandDock.DockContainer()
        Me.DCConsole = New Jungle.TXTConsole()
        Me.DCBackgroundCompiler = New Jungle.TDBackgroundCompiler()
        Me.DCSearchList = New Jungle.Search_Result_List()
        Me.DCMarksList = New Jungle.MarksList()
        Me.topSandBarDock.SuspendLayout()
        Me.DockContainer2.SuspendLayout()
        Me.DockContainer3.SuspendLayout()
        Me.DockContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'ToolbarEngine
        '
        Me.ToolbarEngine.OwnerForm = Me
        Me.ToolbarEngine.Renderer = New TD.SandBar.Office2002Renderer()
        '
        'leftSandBarDock
        '
        Me.leftSandBarDock.Dock = System.Windows.Forms.DockStyle.Left
        Me.leftSandBarDock.Guid = New System.Guid("2aaf4749-3a99-4b96-a55c-6ec09aaca60a")
        Me.leftSandBarDock.Location = New System.Drawing.Point(0, 75)
        Me.leftSandBarDock.Manager = Me.ToolbarEngine
        Me.leftSandBarDock.Name = "leftSandBarDock"
        Me.leftSandBarDock.Size = New System.Drawing.Size(0, 504)
        Me.leftSandBarDock.TabIndex = 0
        '
        'rightSandBarDock
        '
        Me.rightSandBarDock.Dock = System.Windows.Forms.DockStyle.Right
        Me.rightSandBarDock.Guid = New System.Guid("65f12a88-8796-4d4c-a8ea-159a98dd6293")
        Me.rightSandBarDock.Location = New System.Drawing.Point(882, 75)
        Me.rightSandBarDock.Manager = Me.ToolbarEngine
        Me.rightSandBarDock.Name = "rightSandBarDock"
        Me.rightSandBarDock.Size = New System.Drawing.Size(0, 504)
        Me.rightSandBarDock.TabIndex = 1
        '
        'bottomSandBarDock
        '
        Me.bottomSandBarDock.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.bottomSandBarDock.Guid = New System.Guid("62865055-dae9-4f1c-a6b5-f9e4be7137e1")
        Me.bottomSandBarDock.Location = New System.Drawing.Point(0, 579)
        Me.bottomSandBarDock.Manager = Me.ToolbarEngine
        Me.bottomSandBarDock.Name = "bottomSandBarDock"
        Me.bottomSandBarDock.Size = New System.Drawing.Size(882, 0)
        Me.bottomSandBarDock.TabIndex = 2
        '
        'topSandBarDock
        '
        Me.topSandBarDock.Controls.Add(Me.MainMenu)
        Me.topSandBarDock.Controls.Add(Me.CompilerToolbar)
        Me.topSandBarDock.Controls.Add(Me.FilesToolbar)
        Me.topSandBarDock.Controls.Add(Me.EditToolbar)
        Me.topSandBarDock.Controls.Add(Me.ToolBarBuyJungle)
        Me.topSandBarDock.Dock = System.Windows.Forms.DockStyle.Top
        Me.topSandBarDock.Guid = New System.Guid("14d63946-e878-43aa-846d-2bd57dd548b7")
        Me.topSandBarDock.Location = New System.Drawing.Point(0, 0)
        Me.topSandBarDock.Manager = Me.ToolbarEngine
        Me.topSandBarDock.Name = "topSandBarDock"
        Me.topSandBarDock.Size = New System.Drawing.Size(882, 75)
        Me.topSandBarDock.TabIndex = 3
        '
        'MainMenu
        '
        Me.MainMenu.Guid = New System.Guid("1846daf6-54e9-4217-8280-0b08ae3cf5b2")
        Me.MainMenu.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuFile, Me.MnuEdit, Me.MnuView, Me.MnuTools, Me.MnuBuild, Me.MnuDebug, Me.MnuWindows, Me.MnuHelp, Me.MnuHiddenMenuForPanels, Me.MnuTabContextMenu})
        Me.MainMenu.Location = New System.Drawing.Point(2, 0)
        Me.MainMenu.Name = "MainMenu"
        Me.MainMenu.OwnerForm = Me
        Me.MainMenu.Size = New System.Drawing.Size(518, 23)
        Me.MainMenu.Stretch = False
        Me.MainMenu.TabIndex = 0
        Me.MainMenu.Text = "Main menu"
        '
        'MnuFile
        '
        Me.MnuFile.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuNewFile, Me.MnuLoadAFile, Me.MnuCloseDoc, Me.MnuSaveDocAsTemplate, Me.MnuNewTemporaryMonkey, Me.MnuSaveChanges, Me.MnuSaveAs, Me.MnuNewsolution, Me.MnuLoadsolution, Me.MnuCloseSolution, Me.MnuSaveSolutionAsTemplate, Me.MnuPrint, Me.MnuRecentSolutions, Me.MnuRecentDocuments, Me.Mnu_Close_IDE})
        Me.MnuFile.Text = "&File"
        '
        'MnuNewFile
        '
        Me.MnuNewFile.Image = My.Resources.Resources.NewDocumentHS
        Me.MnuNewFile.Text = "New document"
        '
        'MnuLoadAFile
        '
        Me.MnuLoadAFile.Image = My.Resources.Resources.OpenFile
        Me.MnuLoadAFile.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftO
        Me.MnuLoadAFile.Text = "Open document..."
        '
        'MnuCloseDoc
        '
        Me.MnuCloseDoc.Shortcut = System.Windows.Forms.Shortcut.CtrlW
        Me.MnuCloseDoc.Text = "Close document"
        '
        'MnuSaveDocAsTemplate
        '
        Me.MnuSaveDocAsTemplate.Image = My.Resources.Resources.CopyHS
        Me.MnuSaveDocAsTemplate.Text = "Save document as template"
        '
        'MnuNewTemporaryMonkey
        '
        Me.MnuNewTemporaryMonkey.BeginGroup = True
        Me.MnuNewTemporaryMonkey.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftN
        Me.MnuNewTemporaryMonkey.Text = "New temporary file"
        '
        'MnuSaveChanges
        '
        Me.MnuSaveChanges.BeginGroup = True
        Me.MnuSaveChanges.Image = My.Resources.Resources.saveHS
        Me.MnuSaveChanges.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.MnuSaveChanges.Text = "Save changes"
        '
        'MnuSaveAs
        '
        Me.MnuSaveAs.Image = My.Resources.Resources.saveHS
        Me.MnuSaveAs.Text = "Save as..."
        '
        'MnuNewsolution
        '
        Me.MnuNewsolution.BeginGroup = True
        Me.MnuNewsolution.Image = My.Resources.Resources.NewFolderHS
        Me.MnuNewsolution.Text = "New solution"
        '
        'MnuLoadsolution
        '
        Me.MnuLoadsolution.Image = My.Resources.Resources.openfolderHS
        Me.MnuLoadsolution.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.MnuLoadsolution.Text = "Open solution..."
        '
        'MnuCloseSolution
        '
        Me.MnuCloseSolution.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftC
        Me.MnuCloseSolution.Text = "Close solution"
        '
        'MnuSaveSolutionAsTemplate
        '
        Me.MnuSaveSolutionAsTemplate.Image = My.Resources.Resources.CopyHS
        Me.MnuSaveSolutionAsTemplate.Text = "Save solution as template"
        '
        'MnuPrint
        '
        Me.MnuPrint.BeginGroup = True
        Me.MnuPrint.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuPrintPageSetUp, Me.MnuPrintOptions, Me.MnuPrintPreview, Me.MnuPrintDocument})
        Me.MnuPrint.Text = "Print"
        '
        'MnuPrintPageSetUp
        '
        Me.MnuPrintPageSetUp.Text = "Page Setup"
        '
        'MnuPrintOptions
        '
        Me.MnuPrintOptions.Text = "Print Options"
        '
        'MnuPrintPreview
        '
        Me.MnuPrintPreview.Text = "Print preview"
        '
        'MnuPrintDocument
        '
        Me.MnuPrintDocument.Text = "Print document"
        '
        'MnuRecentSolutions
        '
        Me.MnuRecentSolutions.BeginGroup = True
        Me.MnuRecentSolutions.Text = "Recent solutions"
        '
        'MnuRecentDocuments
        '
        Me.MnuRecentDocuments.Text = "Recent documents"
        '
        'Mnu_Close_IDE
        '
        Me.Mnu_Close_IDE.BeginGroup = True
        Me.Mnu_Close_IDE.Image = CType(resources.GetObject("Mnu_Close_IDE.Image"), System.Drawing.Image)
        Me.Mnu_Close_IDE.Text = "Quit"
        '
        'MnuEdit
        '
        Me.MnuEdit.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuUndo, Me.MnuRedo, Me.MnuCut, Me.MnuCopy, Me.MnuPaste, Me.MnuDelete, Me.MnuRenameToken, Me.MnuSelectAll, Me.MnuDuplicate, Me.MnuFindAndReplace, Me.MnuGotoAnywhere, Me.MnuJump, Me.MnuNavigation, Me.MnuBookmarks, Me.MnuAddNavigableMark, Me.MnuLoadDocTemplate, Me.MnuMaximizeEditor, Me.MnuCommentSelection, Me.MnuUncommentSelection, Me.MnuFolding, Me.MnuFormatIndent})
        Me.MnuEdit.Text = "&Edit"
        '
        'MnuUndo
        '
        Me.MnuUndo.BeginGroup = True
        Me.MnuUndo.Image = My.Resources.Resources.Edit_UndoHS
        Me.MnuUndo.Shortcut = System.Windows.Forms.Shortcut.CtrlZ
        Me.MnuUndo.Text = "Undo"
        '
        'MnuRedo
        '
        Me.MnuRedo.Image = My.Resources.Resources.Edit_RedoHS
        Me.MnuRedo.Shortcut = System.Windows.Forms.Shortcut.CtrlY
        Me.MnuRedo.Text = "Redo"
        '
        'MnuCut
        '
        Me.MnuCut.BeginGroup = True
        Me.MnuCut.Image = My.Resources.Resources.CutHS
        Me.MnuCut.Shortcut = System.Windows.Forms.Shortcut.CtrlX
        Me.MnuCut.Text = "Cut"
        '
        'MnuCopy
        '
        Me.MnuCopy.Image = My.Resources.Resources.CopyHS
        Me.MnuCopy.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.MnuCopy.Text = "Copy"
        '
        'MnuPaste
        '
        Me.MnuPaste.Image = My.Resources.Resources.PasteHS
        Me.MnuPaste.Shortcut = System.Windows.Forms.Shortcut.CtrlV
        Me.MnuPaste.Text = "Paste"
        '
        'MnuDelete
        '
        Me.MnuDelete.Image = My.Resources.Resources.DeleteHS
        Me.MnuDelete.Text = "Delete"
        '
        'MnuRenameToken
        '
        Me.MnuRenameToken.BeginGroup = True
        Me.MnuRenameToken.Image = My.Resources.Resources.Refactoring
        Me.MnuRenameToken.Text = "Rename ..."
        '
        'MnuSelectAll
        '
        Me.MnuSelectAll.BeginGroup = True
        Me.MnuSelectAll.Shortcut = System.Windows.Forms.Shortcut.CtrlA
        Me.MnuSelectAll.Text = "Select all"
        '
        'MnuDuplicate
        '
        Me.MnuDuplicate.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.MnuDuplicate.Text = "Duplicate current line"
        '
        'MnuFindAndReplace
        '
        Me.MnuFindAndReplace.BeginGroup = True
        Me.MnuFindAndReplace.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuFind, Me.MnuReplace, Me.MnuFindNext, Me.MnuFindPrevious})
        Me.MnuFindAndReplace.Text = "Find and replace"
        '
        'MnuFind
        '
        Me.MnuFind.BeginGroup = True
        Me.MnuFind.Image = My.Resources.Resources.Find_VS
        Me.MnuFind.Shortcut = System.Windows.Forms.Shortcut.CtrlF
        Me.MnuFind.Text = "Find"
        '
        'MnuReplace
        '
        Me.MnuReplace.Image = My.Resources.Resources.EntityDataModel_association_16x16
        Me.MnuReplace.Shortcut = System.Windows.Forms.Shortcut.CtrlH
        Me.MnuReplace.Text = "Replace"
        '
        'MnuFindNext
        '
        Me.MnuFindNext.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.MnuFindNext.Text = "Find Next"
        '
        'MnuFindPrevious
        '
        Me.MnuFindPrevious.Shortcut = System.Windows.Forms.Shortcut.CtrlF3
        Me.MnuFindPrevious.Text = "Find Previous"
        '
        'MnuGotoAnywhere
        '
        Me.MnuGotoAnywhere.Image = My.Resources.Resources.icon_search_filters
        Me.MnuGotoAnywhere.Shortcut = System.Windows.Forms.Shortcut.ShiftF1
        Me.MnuGotoAnywhere.Text = "Go to everything..."
        '
        'MnuJump
        '
        Me.MnuJump.Image = My.Resources.Resources.jump
        Me.MnuJump.Shortcut = System.Windows.Forms.Shortcut.ShiftF2
        Me.MnuJump.Text = "Jump to definition"
        Me.MnuJump.Visible = False
        '
        'MnuNavigation
        '
        Me.MnuNavigation.Image = My.Resources.Resources.Navigate
        Me.MnuNavigation.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuNavigateBackwards, Me.MnuNavigateForward, Me.MnuGotoLine})
        Me.MnuNavigation.Text = "Navigation"
        '
        'MnuNavigateBackwards
        '
        Me.MnuNavigateBackwards.Image = My.Resources.Resources.Navigate_Backwards
        Me.MnuNavigateBackwards.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF2
        Me.MnuNavigateBackwards.Text = "Navigate backward"
        '
        'MnuNavigateForward
        '
        Me.MnuNavigateForward.Image = My.Resources.Resources.Navigate_Forward
        Me.MnuNavigateForward.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF1
        Me.MnuNavigateForward.Text = "Navigate forward"
        '
        'MnuGotoLine
        '
        Me.MnuGotoLine.BeginGroup = True
        Me.MnuGotoLine.Image = My.Resources.Resources.jump
        Me.MnuGotoLine.Shortcut = System.Windows.Forms.Shortcut.CtrlG
        Me.MnuGotoLine.Text = "Go to line..."
        '
        'MnuBookmarks
        '
        Me.MnuBookmarks.BeginGroup = True
        Me.MnuBookmarks.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuToggleBookmark, Me.MnuNextBookmark, Me.MnuPreviousBookmark, Me.MnuClearBookmarks})
        Me.MnuBookmarks.Text = "Bookmarks"
        '
        'MnuToggleBookmark
        '
        Me.MnuToggleBookmark.BeginGroup = True
        Me.MnuToggleBookmark.Image = My.Resources.Resources._35
        Me.MnuToggleBookmark.Shortcut = System.Windows.Forms.Shortcut.F4
        Me.MnuToggleBookmark.Text = "Toggle Bookmark"
        '
        'MnuNextBookmark
        '
        Me.MnuNextBookmark.Image = My.Resources.Resources.NextBookmark2
        Me.MnuNextBookmark.Shortcut = System.Windows.Forms.Shortcut.ShiftF4
        Me.MnuNextBookmark.Text = "Jump to next bookmark"
        '
        'MnuPreviousBookmark
        '
        Me.MnuPreviousBookmark.Image = My.Resources.Resources.prevBookmark3
        Me.MnuPreviousBookmark.Shortcut = System.Windows.Forms.Shortcut.CtrlF4
        Me.MnuPreviousBookmark.Text = "Jump to previous bookmark"
        '
        'MnuClearBookmarks
        '
        Me.MnuClearBookmarks.Image = My.Resources.Resources.DeleteHS
        Me.MnuClearBookmarks.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF4
        Me.MnuClearBookmarks.Text = "Clear all bookmarks"
        '
        'MnuAddNavigableMark
        '
        Me.MnuAddNavigableMark.Image = My.Resources.Resources._35
        Me.MnuAddNavigableMark.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.MnuAddNavigableMark.Text = "Add note"
        '
        'MnuLoadDocTemplate
        '
        Me.MnuLoadDocTemplate.BeginGroup = True
        Me.MnuLoadDocTemplate.Image = My.Resources.Resources.OpenFile
        Me.MnuLoadDocTemplate.Text = "Insert a document template"
        '
        'MnuMaximizeEditor
        '
        Me.MnuMaximizeEditor.BeginGroup = True
        Me.MnuMaximizeEditor.Image = CType(resources.GetObject("MnuMaximizeEditor.Image"), System.Drawing.Image)
        Me.MnuMaximizeEditor.Shortcut = System.Windows.Forms.Shortcut.CtrlU
        Me.MnuMaximizeEditor.Text = "Detach and maximize document"
        '
        'MnuCommentSelection
        '
        Me.MnuCommentSelection.BeginGroup = True
        Me.MnuCommentSelection.Image = My.Resources.Resources._26
        Me.MnuCommentSelection.Shortcut = System.Windows.Forms.Shortcut.CtrlM
        Me.MnuCommentSelection.Text = "Comment selection"
        '
        'MnuUncommentSelection
        '
        Me.MnuUncommentSelection.Image = My.Resources.Resources._25
        Me.MnuUncommentSelection.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftM
        Me.MnuUncommentSelection.Text = "Uncomment selection"
        '
        'MnuFolding
        '
        Me.MnuFolding.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuCreateRegion, Me.MnuFoldAll, Me.MnuUnfoldAll, Me.MnuFoldAtDefinitionLevel})
        Me.MnuFolding.Text = "Folding"
        '
        'MnuCreateRegion
        '
        Me.MnuCreateRegion.BeginGroup = True
        Me.MnuCreateRegion.Text = "Create foldable region"
        '
        'MnuFoldAll
        '
        Me.MnuFoldAll.BeginGroup = True
        Me.MnuFoldAll.Shortcut = System.Windows.Forms.Shortcut.F11
        Me.MnuFoldAll.Text = "Fold all"
        Me.MnuFoldAll.Visible = False
        '
        'MnuUnfoldAll
        '
        Me.MnuUnfoldAll.Shortcut = System.Windows.Forms.Shortcut.CtrlF11
        Me.MnuUnfoldAll.Text = "Unfold all"
        Me.MnuUnfoldAll.Visible = False
        '
        'MnuFoldAtDefinitionLevel
        '
        Me.MnuFoldAtDefinitionLevel.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF11
        Me.MnuFoldAtDefinitionLevel.Text = "Fold at definition"
        Me.MnuFoldAtDefinitionLevel.Visible = False
        '
        'MnuFormatIndent
        '
        Me.MnuFormatIndent.BeginGroup = True
        Me.MnuFormatIndent.Image = CType(resources.GetObject("MnuFormatIndent.Image"), System.Drawing.Image)
        Me.MnuFormatIndent.Shortcut = System.Windows.Forms.Shortcut.CtrlT
        Me.MnuFormatIndent.Text = "Format indentation"
        '
        'MnuView
        '
        Me.MnuView.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuOutputConsole, Me.MnuViewCompilerConfiguration, Me.MnuSoluionExplorer, Me.MnuViewLocalShortcuts, Me.MnuViewbackgroundCompiler, Me.MnuViewMarksList, Me.MnuViewFilesToolbar, Me.MnuViewEditToolbar, Me.MnuRestoreLayout})
        Me.MnuView.Text = "&View"
        '
        'MnuOutputConsole
        '
        Me.MnuOutputConsole.Image = My.Resources.Resources.FullScreenHS
        Me.MnuOutputConsole.Shortcut = System.Windows.Forms.Shortcut.Ctrl1
        Me.MnuOutputConsole.Text = "Output console"
        '
        'MnuViewCompilerConfiguration
        '
        Me.MnuViewCompilerConfiguration.Image = CType(resources.GetObject("MnuViewCompilerConfiguration.Image"), System.Drawing.Image)
        Me.MnuViewCompilerConfiguration.Shortcut = System.Windows.Forms.Shortcut.Ctrl2
        Me.MnuViewCompilerConfiguration.Text = "Compiler configuration"
        '
        'MnuSoluionExplorer
        '
        Me.MnuSoluionExplorer.Image = My.Resources.Resources.Puzzle
        Me.MnuSoluionExplorer.Shortcut = System.Windows.Forms.Shortcut.Ctrl3
        Me.MnuSoluionExplorer.Text = "Solution explorer"
        '
        'MnuViewLocalShortcuts
        '
        Me.MnuViewLocalShortcuts.Image = My.Resources.Resources.XSDSchema_ImportIcon
        Me.MnuViewLocalShortcuts.Shortcut = System.Windows.Forms.Shortcut.Ctrl4
        Me.MnuViewLocalShortcuts.Text = "Local shortcuts"
        '
        'MnuViewbackgroundCompiler
        '
        Me.MnuViewbackgroundCompiler.BeginGroup = True
        Me.MnuViewbackgroundCompiler.Image = My.Resources.Resources.dialog_warning
        Me.MnuViewbackgroundCompiler.Shortcut = System.Windows.Forms.Shortcut.Ctrl7
        Me.MnuViewbackgroundCompiler.Text = "Errors list"
        '
        'MnuViewMarksList
        '
        Me.MnuViewMarksList.Image = My.Resources.Resources._35
        Me.MnuViewMarksList.Shortcut = System.Windows.Forms.Shortcut.Ctrl8
        Me.MnuViewMarksList.Text = "Notes list"
        '
        'MnuViewFilesToolbar
        '
        Me.MnuViewFilesToolbar.BeginGroup = True
        Me.MnuViewFilesToolbar.Image = My.Resources.Resources.OpenFolder
        Me.MnuViewFilesToolbar.Shortcut = System.Windows.Forms.Shortcut.Ctrl5
        Me.MnuViewFilesToolbar.Text = "Files toolbar"
        '
        'MnuViewEditToolbar
        '
        Me.MnuViewEditToolbar.Image = My.Resources.Resources.CopyHS
        Me.MnuViewEditToolbar.Shortcut = System.Windows.Forms.Shortcut.Ctrl6
        Me.MnuViewEditToolbar.Text = "Edit toolbar"
        '
        'MnuRestoreLayout
        '
        Me.MnuRestoreLayout.BeginGroup = True
        Me.MnuRestoreLayout.Icon = CType(resources.GetObject("MnuRestoreLayout.Icon"), System.Drawing.Icon)
        Me.MnuRestoreLayout.Text = "Restore factory layout"
        '
        'MnuTools
        '
        Me.MnuTools.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuPreferences, Me.MnuDefineEditorColors, Me.MnuManageRepairModules, Me.MnuExploreCurrentFileFolder, Me.MnuOpenConsoleHere, Me.MnuCalc, Me.MnuBulkDebugNavHistory})
        Me.MnuTools.Text = "Tools"
        '
        'MnuPreferences
        '
        Me.MnuPreferences.BeginGroup = True
        Me.MnuPreferences.Image = My.Resources.Resources.Properties1
        Me.MnuPreferences.Text = "Preferences..."
        '
        'MnuDefineEditorColors
        '
        Me.MnuDefineEditorColors.Image = My.Resources.Resources.applications_graphics
        Me.MnuDefineEditorColors.Text = "Define editor colors"
        '
        'MnuManageRepairModules
        '
        Me.MnuManageRepairModules.BeginGroup = True
        Me.MnuManageRepairModules.Image = My.Resources.Resources.AL_ModuleImage
        Me.MnuManageRepairModules.Text = "Update and repair modules"
        '
        'MnuExploreCurrentFileFolder
        '
        Me.MnuExploreCurrentFileFolder.BeginGroup = True
        Me.MnuExploreCurrentFileFolder.Image = My.Resources.Resources.FolderOpen_16x16_72
        Me.MnuExploreCurrentFileFolder.Shortcut = System.Windows.Forms.Shortcut.CtrlE
        Me.MnuExploreCurrentFileFolder.Text = "Explore current file's folder"
        '
        'MnuOpenConsoleHere
        '
        Me.MnuOpenConsoleHere.Image = CType(resources.GetObject("MnuOpenConsoleHere.Image"), System.Drawing.Image)
        Me.MnuOpenConsoleHere.Text = "Open console in current file folder"
        '
        'MnuCalc
        '
        Me.MnuCalc.BeginGroup = True
        Me.MnuCalc.Image = My.Resources.Resources._01
        Me.MnuCalc.Text = "Calculator"
        '
        'MnuBulkDebugNavHistory
        '
        Me.MnuBulkDebugNavHistory.Text = "BDNH"
        Me.MnuBulkDebugNavHistory.Visible = False
        '
        'MnuBuild
        '
        Me.MnuBuild.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuCompileAndRun, Me.MnuCompileCurrent})
        Me.MnuBuild.Text = "Build"
        '
        'MnuCompileAndRun
        '
        Me.MnuCompileAndRun.Image = CType(resources.GetObject("MnuCompileAndRun.Image"), System.Drawing.Image)
        Me.MnuCompileAndRun.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.MnuCompileAndRun.Text = "Compile"
        '
        'MnuCompileCurrent
        '
        Me.MnuCompileCurrent.Image = My.Resources.Resources.PlayHS
        Me.MnuCompileCurrent.Shortcut = System.Windows.Forms.Shortcut.F6
        Me.MnuCompileCurrent.Text = "Compile only current project"
        '
        'MnuDebug
        '
        Me.MnuDebug.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuDebugContinue, Me.MnuDebugStep, Me.MnuDebugStepInto, Me.MnuDebugStepOutside, Me.MnuDebugKillApp, Me.MnuDebugOpenWindow})
        Me.MnuDebug.Text = "Debug"
        Me.MnuDebug.Visible = False
        '
        'MnuDebugContinue
        '
        Me.MnuDebugContinue.Image = My.Resources.Resources.PlayHS
        Me.MnuDebugContinue.Shortcut = System.Windows.Forms.Shortcut.F7
        Me.MnuDebugContinue.Text = "Continue execution"
        '
        'MnuDebugStep
        '
        Me.MnuDebugStep.BeginGroup = True
        Me.MnuDebugStep.Image = CType(resources.GetObject("MnuDebugStep.Image"), System.Drawing.Image)
        Me.MnuDebugStep.Shortcut = System.Windows.Forms.Shortcut.ShiftF8
        Me.MnuDebugStep.Text = "Step"
        '
        'MnuDebugStepInto
        '
        Me.MnuDebugStepInto.Image = CType(resources.GetObject("MnuDebugStepInto.Image"), System.Drawing.Image)
        Me.MnuDebugStepInto.Shortcut = System.Windows.Forms.Shortcut.F8
        Me.MnuDebugStepInto.Text = "Step into"
        '
        'MnuDebugStepOutside
        '
        Me.MnuDebugStepOutside.Image = CType(resources.GetObject("MnuDebugStepOutside.Image"), System.Drawing.Image)
        Me.MnuDebugStepOutside.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftF8
        Me.MnuDebugStepOutside.Text = "Step outside"
        '
        'MnuDebugKillApp
        '
        Me.MnuDebugKillApp.BeginGroup = True
        Me.MnuDebugKillApp.Image = CType(resources.GetObject("MnuDebugKillApp.Image"), System.Drawing.Image)
        Me.MnuDebugKillApp.Shortcut = System.Windows.Forms.Shortcut.CtrlF7
        Me.MnuDebugKillApp.Text = "Kill Application"
        '
        'MnuDebugOpenWindow
        '
        Me.MnuDebugOpenWindow.BeginGroup = True
        Me.MnuDebugOpenWindow.Image = CType(resources.GetObject("MnuDebugOpenWindow.Image"), System.Drawing.Image)
        Me.MnuDebugOpenWindow.Text = "Open debug window..."
        '
        'MnuWindows
        '
        Me.MnuWindows.Text = "&Window"
        Me.MnuWindows.Visible = False
        '
        'MnuHelp
        '
        Me.MnuHelp.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuShowMonkeyDocs, Me.MnuShowJungleDocs, Me.MnuContextualHelp, Me.MnuCheckUpdates, Me.MnuJungleIdeWebsite, Me.MnuJungleIdeCommunity, Me.MnuYourLicenses, Me.MnuAbout, Me.MnuJungleChangelog, Me.MnuConvertToJungleIde, Me.MnuBuyJunglePro})
        Me.MnuHelp.Text = "&Help"
        '
        'MnuShowMonkeyDocs
        '
        Me.MnuShowMonkeyDocs.Image = My.Resources.Resources.face_monkey
        Me.MnuShowMonkeyDocs.Text = "Open Cerberus X manual"
        '
        'MnuShowJungleDocs
        '
        Me.MnuShowJungleDocs.Text = "Jungle Ide Documentation"
        '
        'MnuContextualHelp
        '
        Me.MnuContextualHelp.Enabled = False
        Me.MnuContextualHelp.Image = My.Resources.Resources.Help
        Me.MnuContextualHelp.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.MnuContextualHelp.Text = "Help on current keyword"
        '
        'MnuCheckUpdates
        '
        Me.MnuCheckUpdates.BeginGroup = True
        Me.MnuCheckUpdates.Image = My.Resources.Resources.system_software_update
        Me.MnuCheckUpdates.Text = "Check for Jungle updates"
        '
        'MnuJungleIdeWebsite
        '
        Me.MnuJungleIdeWebsite.BeginGroup = True
        Me.MnuJungleIdeWebsite.Image = CType(resources.GetObject("MnuJungleIdeWebsite.Image"), System.Drawing.Image)
        Me.MnuJungleIdeWebsite.Text = "Jungle Ide Website"
        '
        'MnuJungleIdeCommunity
        '
        Me.MnuJungleIdeCommunity.Image = CType(resources.GetObject("MnuJungleIdeCommunity.Image"), System.Drawing.Image)
        Me.MnuJungleIdeCommunity.Text = "Jungle Ide Community"
        '
        'MnuYourLicenses
        '
        Me.MnuYourLicenses.Image = CType(resources.GetObject("MnuYourLicenses.Image"), System.Drawing.Image)
        Me.MnuYourLicenses.Text = "Your licenses at ide-portal.example"
        '
        'MnuAbout
        '
        Me.MnuAbout.BeginGroup = True
        Me.MnuAbout.Text = "About"
        '
        'MnuJungleChangelog
        '
        Me.MnuJungleChangelog.Text = "See Jungle Changelog"
        '
        'MnuConvertToJungleIde
        '
        Me.MnuConvertToJungleIde.BeginGroup = True
        Me.MnuConvertToJungleIde.Image = CType(resources.GetObject("MnuConvertToJungleIde.Image"), System.Drawing.Image)
        Me.MnuConvertToJungleIde.Text = "Convert Jungle Lite to Jungle Ide ""Pro"""
        Me.MnuConvertToJungleIde.Visible = False
        '
        'MnuBuyJunglePro
        '
        Me.MnuBuyJunglePro.Image = CType(resources.GetObject("MnuBuyJunglePro.Image"), System.Drawing.Image)
        Me.MnuBuyJunglePro.Text = "Buy a Jungle Ide Pro license"
        Me.MnuBuyJunglePro.Visible = False
        '
        'MnuHiddenMenuForPanels
        '
        Me.MnuHiddenMenuForPanels.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuFloatPanel, Me.MnuDockPanel, Me.MnuAutoHidePanel, Me.MnuHidePanel})
        Me.MnuHiddenMenuForPanels.Text = "HiddenPanelMenu"
        Me.MnuHiddenMenuForPanels.Visible = False
        '
        'MnuFloatPanel
        '
        Me.MnuFloatPanel.Text = "Float window"
        '
        'MnuDockPanel
        '
        Me.MnuDockPanel.Text = "Dock window"
        '
        'MnuAutoHidePanel
        '
        Me.MnuAutoHidePanel.Text = "Hide automatically"
        '
        'MnuHidePanel
        '
        Me.MnuHidePanel.Text = "Hide"
        '
        'MnuTabContextMenu
        '
        Me.MnuTabContextMenu.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.MnuContextCloseTab, Me.MnuContextCloseOtherTabs, Me.MnuContextCloseAllTabs, Me.MnuMaximizeContextual})
        '
        'MnuContextCloseTab
        '
        Me.MnuContextCloseTab.Image = My.Resources.Resources.DeleteHS
        Me.MnuContextCloseTab.Text = "Close"
        '
        'MnuContextCloseOtherTabs
        '
        Me.MnuContextCloseOtherTabs.BeginGroup = True
        Me.MnuContextCloseOtherTabs.Text = "Close all but this"
        '
        'MnuContextCloseAllTabs
        '
        Me.MnuContextCloseAllTabs.Text = "Close all tabs"
        '
        'MnuMaximizeContextual
        '
        Me.MnuMaximizeContextual.Image = CType(resources.GetObject("MnuMaximizeContextual.Image"), System.Drawing.Image)
        Me.MnuMaximizeContextual.Text = "Detach and maximize window"
        '
        'CompilerToolbar
        '
        Me.CompilerToolbar.AddRemoveButtonsVisible = False
        Me.CompilerToolbar.AllowVerticalDock = False
        Me.CompilerToolbar.DockLine = 2
        Me.CompilerToolbar.DrawActionsButton = False
        Me.CompilerToolbar.Guid = New System.Guid("7744ce20-d644-484f-883c-664df7de60db")
        Me.CompilerToolbar.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.ButBuildAndRun, Me.CmbTarget, Me.CmbBuildMode, Me.CmbConfiguration, Me.ButRefreshTargets, Me.ButtonItem1})
        Me.CompilerToolbar.Location = New System.Drawing.Point(2, 49)
        Me.CompilerToolbar.Name = "CompilerToolbar"
        Me.CompilerToolbar.Size = New System.Drawing.Size(449, 26)
        Me.CompilerToolbar.TabIndex = 1
        Me.CompilerToolbar.Text = "Compiler Toolbar"
        '
        'ButBuildAndRun
        '
        Me.ButBuildAndRun.Enabled = False
        Me.ButBuildAndRun.Image = My.Resources.Resources.PlayHS
        Me.ButBuildAndRun.ToolTipText = "Compile"
        '
        'CmbTarget
        '
        Me.CmbTarget.ControlHeight = 21
        Me.CmbTarget.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbTarget.Enabled = False
        Me.CmbTarget.MinimumControlWidth = 150
        Me.CmbTarget.ToolTipText = "Target platform"
        '
        'CmbBuildMode
        '
        Me.CmbBuildMode.ControlHeight = 21
        Me.CmbBuildMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbBuildMode.Enabled = False
        Me.CmbBuildMode.MinimumControlWidth = 120
        Me.CmbBuildMode.ToolTipText = "Compilation mode (Build, Update, Run, etc.)"
        '
        'CmbConfiguration
        '
        Me.CmbConfiguration.ControlHeight = 21
        Me.CmbConfiguration.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CmbConfiguration.Enabled = False
        Me.CmbConfiguration.MinimumControlWidth = LOGPIXELSY
        Me.CmbConfiguration.ToolTipText = "Active configuration (Debug / Release)"
        '
        'ButRefreshTargets
        '
        Me.ButRefreshTargets.Image = CType(resources.GetObject("ButRefreshTargets.Image"), System.Drawing.Image)
        Me.ButRefreshTargets.ToolTipText = "Refresh available targets"
        '
        'ButtonItem1
        '
        Me.ButtonItem1.Font = New System.Drawing.Font("Marlett", 9.75!)
        Me.ButtonItem1.ForeColor = System.Drawing.SystemColors.ControlDarkDark
        Me.ButtonItem1.Text = "r"
        Me.ButtonItem1.ToolTipText = "Close this toolbar"
        '
        'FilesToolbar
        '
        Me.FilesToolbar.DockLine = 1
        Me.FilesToolbar.Guid = New System.Guid("b49a093f-0429-412a-87ef-7b440df02e1a")
        Me.FilesToolbar.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.ButNavigateBack, Me.ButNavigateForward, Me.TBNewDoc, Me.TBOpenDocument, Me.TBNewTemporaryFile, Me.TBSaveChanges, Me.TBNewSolution, Me.TBOpenSolution})
        Me.FilesToolbar.Location = New System.Drawing.Point(2, 23)
        Me.FilesToolbar.Name = "FilesToolbar"
        Me.FilesToolbar.Size = New System.Drawing.Size(229, 26)
        Me.FilesToolbar.TabIndex = 2
        Me.FilesToolbar.Text = "Files"
        '
        'ButNavigateBack
        '
        Me.ButNavigateBack.Enabled = False
        Me.ButNavigateBack.Image = My.Resources.Resources.Navigate_Backwards
        Me.ButNavigateBack.ToolTipText = "Navigate Backwards"
        '
        'ButNavigateForward
        '
        Me.ButNavigateForward.Enabled = False
        Me.ButNavigateForward.Image = My.Resources.Resources.Navigate_Forward
        Me.ButNavigateForward.ToolTipText = "Navigate Forward"
        '
        'TBNewDoc
        '
        Me.TBNewDoc.BeginGroup = True
        Me.TBNewDoc.Image = My.Resources.Resources.NewDocumentHS
        Me.TBNewDoc.ToolTipText = "New Document"
        '
        'TBOpenDocument
        '
        Me.TBOpenDocument.Image = My.Resources.Resources.OpenFile
        Me.TBOpenDocument.ToolTipText = "Open Document"
        '
        'TBNewTemporaryFile
        '
        Me.TBNewTemporaryFile.Image = CType(resources.GetObject("TBNewTemporaryFile.Image"), System.Drawing.Image)
        Me.TBNewTemporaryFile.ToolTipText = "Quick new Temporary document"
        '
        'TBSaveChanges
        '
        Me.TBSaveChanges.BeginGroup = True
        Me.TBSaveChanges.Image = My.Resources.Resources.saveHS
        Me.TBSaveChanges.ToolTipText = "Save changes"
        '
        'TBNewSolution
        '
        Me.TBNewSolution.BeginGroup = True
        Me.TBNewSolution.Image = My.Resources.Resources.NewFolderHS
        Me.TBNewSolution.ToolTipText = "Create a new Solution"
        '
        'TBOpenSolution
        '
        Me.TBOpenSolution.Image = My.Resources.Resources.openfolderHS
        Me.TBOpenSolution.ToolTipText = "Open Solution"
        '
        'EditToolbar
        '
        Me.EditToolbar.DockLine = 1
        Me.EditToolbar.DockOffset = 1
        Me.EditToolbar.Guid = New System.Guid("b3791344-3e54-4183-a30e-fa40a25cdbd6")
        Me.EditToolbar.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.ETB_Undo, Me.ETB_Redo, Me.ETB_Cut, Me.ETB_Copy, Me.ETB_Paste, Me.ETB_Delete, Me.ETB_CommentSelection, Me.ETB_UncommentSelection, Me.ETB_Find, Me.ETB_Replace, Me.ETB_ToggleBookmark, Me.ETB_JumpToPreviousBookmark, Me.ETB_JumpToNextBookmark, Me.ETB_ClearAllBookmarks, Me.ETB_FoldAll, Me.EB_UnfoldAll, Me.ETB_FoldAtDefinition})
        Me.EditToolbar.Location = New System.Drawing.Point(233, 23)
        Me.EditToolbar.Name = "EditToolbar"
        Me.EditToolbar.Size = New System.Drawing.Size(457, 26)
        Me.EditToolbar.TabIndex = 3
        Me.EditToolbar.Text = "Edit Toolbar"
        '
        'ETB_Undo
        '
        Me.ETB_Undo.BuddyMenu = Me.MnuUndo
        Me.ETB_Undo.Image = My.Resources.Resources.Edit_UndoHS
        Me.ETB_Undo.ToolTipText = "Undo"
        '
        'ETB_Redo
        '
        Me.ETB_Redo.BuddyMenu = Me.MnuRedo
        Me.ETB_Redo.Image = My.Resources.Resources.Edit_RedoHS
        Me.ETB_Redo.ToolTipText = "Redo"
        '
        'ETB_Cut
        '
        Me.ETB_Cut.BeginGroup = True
        Me.ETB_Cut.BuddyMenu = Me.MnuCut
        Me.ETB_Cut.Image = My.Resources.Resources.CutHS
        Me.ETB_Cut.ToolTipText = "Cut"
        '
        'ETB_Copy
        '
        Me.ETB_Copy.BuddyMenu = Me.MnuCopy
        Me.ETB_Copy.Image = My.Resources.Resources.CopyHS
        Me.ETB_Copy.ToolTipText = "Copy"
        '
        'ETB_Paste
        '
        Me.ETB_Paste.BuddyMenu = Me.MnuPaste
        Me.ETB_Paste.Image = My.Resources.Resources.PasteHS
        Me.ETB_Paste.ToolTipText = "Paste"
        '
        'ETB_Delete
        '
        Me.ETB_Delete.BuddyMenu = Me.MnuDelete
        Me.ETB_Delete.Image = My.Resources.Resources.DeleteHS
        Me.ETB_Delete.ToolTipText = "Delete"
        '
        'ETB_CommentSelection
        '
        Me.ETB_CommentSelection.BeginGroup = True
        Me.ETB_CommentSelection.BuddyMenu = Me.MnuCommentSelection
        Me.ETB_CommentSelection.Image = My.Resources.Resources._26
        Me.ETB_CommentSelection.ToolTipText = "Comment selection"
        '
        'ETB_UncommentSelection
        '
        Me.ETB_UncommentSelection.BuddyMenu = Me.MnuUncommentSelection
        Me.ETB_UncommentSelection.Image = My.Resources.Resources._25
        Me.ETB_UncommentSelection.ToolTipText = "Uncomment selection"
        '
        'ETB_Find
        '
        Me.ETB_Find.BeginGroup = True
        Me.ETB_Find.BuddyMenu = Me.MnuFind
        Me.ETB_Find.Image = My.Resources.Resources.Find_VS
        Me.ETB_Find.ToolTipText = "Find"
        '
        'ETB_Replace
        '
        Me.ETB_Replace.BuddyMenu = Me.MnuReplace
        Me.ETB_Replace.Image = My.Resources.Resources.EntityDataModel_association_16x16
        Me.ETB_Replace.ToolTipText = "Replace"
        '
        'ETB_ToggleBookmark
        '
        Me.ETB_ToggleBookmark.BeginGroup = True
        Me.ETB_ToggleBookmark.BuddyMenu = Me.MnuToggleBookmark
        Me.ETB_ToggleBookmark.Image = My.Resources.Resources._35
        Me.ETB_ToggleBookmark.ToolTipText = "Toggle bookmark"
        '
        'ETB_JumpToPreviousBookmark
        '
        Me.ETB_JumpToPreviousBookmark.BuddyMenu = Me.MnuPreviousBookmark
        Me.ETB_JumpToPreviousBookmark.Image = My.Resources.Resources.prevBookmark3
        Me.ETB_JumpToPreviousBookmark.ToolTipText = "Jump to previous bookmark"
        '
        'ETB_JumpToNextBookmark
        '
        Me.ETB_JumpToNextBookmark.BuddyMenu = Me.MnuNextBookmark
        Me.ETB_JumpToNextBookmark.Image = My.Resources.Resources.NextBookmark2
        Me.ETB_JumpToNextBookmark.ToolTipText = "Jump to next bookmark"
        '
        'ETB_ClearAllBookmarks
        '
        Me.ETB_ClearAllBookmarks.BeginGroup = True
        Me.ETB_ClearAllBookmarks.BuddyMenu = Me.MnuClearBookmarks
        Me.ETB_ClearAllBookmarks.Image = My.Resources.Resources._34
        Me.ETB_ClearAllBookmarks.ToolTipText = "Clear all bookmarks"
        '
        'ETB_FoldAll
        '
        Me.ETB_FoldAll.BeginGroup = True
        Me.ETB_FoldAll.BuddyMenu = Me.MnuFoldAll
        Me.ETB_FoldAll.Image = My.Resources.Resources._30
        Me.ETB_FoldAll.ToolTipText = "Fold All"
        '
        'EB_UnfoldAll
        '
        Me.EB_UnfoldAll.BuddyMenu = Me.MnuUnfoldAll
        Me.EB_UnfoldAll.Image = My.Resources.Resources._29
        Me.EB_UnfoldAll.ToolTipText = "Unfold all"
        '
        'ETB_FoldAtDefinition
        '
        Me.ETB_FoldAtDefinition.BuddyMenu = Me.MnuFoldAtDefinitionLevel
        Me.ETB_FoldAtDefinition.Image = My.Resources.Resources._39
        Me.ETB_FoldAtDefinition.ToolTipText = "Fold at definition level"
        '
        'ToolBarBuyJungle
        '
        Me.ToolBarBuyJungle.Closable = False
        Me.ToolBarBuyJungle.DockLine = 2
        Me.ToolBarBuyJungle.DockOffset = 1
        Me.ToolBarBuyJungle.Guid = New System.Guid("20451fc7-90c7-4fe7-9eca-116a89c0dc04")
        Me.ToolBarBuyJungle.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.ButBuyJungleIdePro})
        Me.ToolBarBuyJungle.Location = New System.Drawing.Point(453, 49)
        Me.ToolBarBuyJungle.Name = "ToolBarBuyJungle"
        Me.ToolBarBuyJungle.Size = New System.Drawing.Size(138, 26)
        Me.ToolBarBuyJungle.TabIndex = 4
        Me.ToolBarBuyJungle.Text = "ToolBar1"
        '
        'ButBuyJungleIdePro
        '
        Me.ButBuyJungleIdePro.Image = CType(resources.GetObject("ButBuyJungleIdePro.Image"), System.Drawing.Image)
        Me.ButBuyJungleIdePro.Text = "Buy Jungle Ide Pro"
        '
        'DockingEngine
        '
        Me.DockingEngine.DockSystemContainer = Me
        Me.DockingEngine.DocumentOverflow = CType(2, TD.SandDock.DocumentOverflowMode)
        Me.DockingEngine.IntegralClose = True
        Me.DockingEngine.OwnerForm = Me
        '
        'LanguageParser1
        '
        Me.LanguageParser1.DefaultState = 0
        Me.LanguageParser1.XmlScheme = "<?xml version=""1.0"" encoding=""utf-16""?>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "<LexScheme x" &
    "mlns:xsi=""http://www.w3.org/2001/XMLSchema-instance"" xmlns:xsd=""http://www.w3.or" &
    "g/2001/XMLSchema"">" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "  <Version>1.5</Version>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "</Le" &
    "xScheme>"
        '
        'AutolistImages
        '
        Me.AutolistImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.AutolistImages.ImageSize = New System.Drawing.Size(16, 16)
        Me.AutolistImages.TransparentColor = System.Drawing.Color.Transparent
        '
        'MoreImages
        '
        Me.MoreImages.ImageStream = CType(resources.GetObject("MoreImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.MoreImages.TransparentColor = System.Drawing.Color.Transparent
        Me.MoreImages.Images.SetKeyName(0, "78.png")
        '
        'UpdatesTimes
        '
        Me.UpdatesTimes.Enabled = True
        Me.UpdatesTimes.Interval = 10
        '
        'CheckEditorActions
        '
        Me.CheckEditorActions.Enabled = True
        '
        'WindowsExplorerTimer
        '
        Me.WindowsExplorerTimer.Interval = 1000
        '
        'StatusBar1
        '
        Me.StatusBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.StatusBar1.Guid = New System.Guid("59c359e0-6e32-4564-ba8f-c8a61389efbb")
        Me.StatusBar1.Items.AddRange(New TD.SandBar.ToolbarItemBase() {Me.Status, Me.BackgroundCompilerStatusIcon, Me.PositionBar})
        Me.StatusBar1.Location = New System.Drawing.Point(0, 579)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.OwnerForm = Me
        Me.StatusBar1.Size = New System.Drawing.Size(882, 19)
        Me.StatusBar1.TabIndex = 9
        Me.StatusBar1.Text = "StatusBar1"
        '
        'Status
        '
        Me.Status.Stretch = True
        Me.Status.Text = ""
        '
        'BackgroundCompilerStatusIcon
        '
        Me.BackgroundCompilerStatusIcon.MinimumSize = 18
        Me.BackgroundCompilerStatusIcon.Text = ""
        '
        'BackgroundCompilerImages
        '
        Me.BackgroundCompilerImages.ImageStream = CType(resources.GetObject("BackgroundCompilerImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.BackgroundCompilerImages.TransparentColor = System.Drawing.Color.Transparent
        Me.BackgroundCompilerImages.Images.SetKeyName(0, "30-B.png")
        Me.BackgroundCompilerImages.Images.SetKeyName(1, "25.png")
        '
        'EditorImages
        '
        Me.EditorImages.ImageStream = CType(resources.GetObject("EditorImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.EditorImages.TransparentColor = System.Drawing.Color.Transparent
        Me.EditorImages.Images.SetKeyName(0, "ExpandSpaceHS.png")
        '
        'DockContainer2
        '
        Me.DockContainer2.ContentSize = 180
        Me.DockContainer2.Controls.Add(Me.DCSolutionExplorer)
        Me.DockContainer2.Controls.Add(Me.DCFindAndReplace)
        Me.DockContainer2.Dock = System.Windows.Forms.DockStyle.Right
        Me.DockContainer2.LayoutSystem = New TD.SandDock.SplitLayoutSystem(New System.Drawing.SizeF(250.0!, 400.0!), System.Windows.Forms.Orientation.Horizontal, New TD.SandDock.LayoutSystemBase() {New TD.SandDock.ControlLayoutSystem(New System.Drawing.SizeF(250.0!, 400.0!), New TD.SandDock.DockControl() {Me.DCSolutionExplorer, Me.DCFindAndReplace}, Me.DCSolutionExplorer)})
        Me.DockContainer2.Location = New System.Drawing.Point(698, 75)
        Me.DockContainer2.Manager = Me.DockingEngine
        Me.DockContainer2.Name = "DockContainer2"
        Me.DockContainer2.Size = New System.Drawing.Size(184, 360)
        Me.DockContainer2.TabIndex = 6
        '
        'DCSolutionExplorer
        '
        Me.DCSolutionExplorer.Guid = New System.Guid("2ca7eeaa-9221-4a30-a47e-f64ec9cfb58f")
        Me.DCSolutionExplorer.Location = New System.Drawing.Point(4, 23)
        Me.DCSolutionExplorer.Name = "DCSolutionExplorer"
        Me.DCSolutionExplorer.Size = New System.Drawing.Size(180, 313)
        Me.DCSolutionExplorer.TabImage = My.Resources.Resources.Puzzle
        Me.DCSolutionExplorer.TabIndex = 0
        Me.DCSolutionExplorer.Text = "Solution Explorer"
        '
        'DCFindAndReplace
        '
        Me.DCFindAndReplace.BackColor = System.Drawing.Color.DimGray
        Me.DCFindAndReplace.Guid = New System.Guid("7ca353e4-664c-4331-bf52-1dcae2ac8a05")
        Me.DCFindAndReplace.IsActiveForm = False
        Me.DCFindAndReplace.Location = New System.Drawing.Point(0, 0)
        Me.DCFindAndReplace.Name = "DCFindAndReplace"
        Me.DCFindAndReplace.Size = New System.Drawing.Size(232, 366)
        Me.DCFindAndReplace.TabImage = CType(resources.GetObject("DCFindAndReplace.TabImage"), System.Drawing.Image)
        Me.DCFindAndReplace.TabIndex = 1
        Me.DCFindAndReplace.Text = "Find and replace"
        Me.DCFindAndReplace.Visible = False
        '
        'DockContainer3
        '
        Me.DockContainer3.ContentSize = 166
        Me.DockContainer3.Controls.Add(Me.DcSuperTree1)
        Me.DockContainer3.Dock = System.Windows.Forms.DockStyle.Left
        Me.DockContainer3.LayoutSystem = New TD.SandDock.SplitLayoutSystem(New System.Drawing.SizeF(250.0!, 400.0!), System.Windows.Forms.Orientation.Horizontal, New TD.SandDock.LayoutSystemBase() {New TD.SandDock.ControlLayoutSystem(New System.Drawing.SizeF(250.0!, 400.0!), New TD.SandDock.DockControl() {Me.DcSuperTree1}, Me.DcSuperTree1)})
        Me.DockContainer3.Location = New System.Drawing.Point(0, 75)
        Me.DockContainer3.Manager = Me.DockingEngine
        Me.DockContainer3.Name = "DockContainer3"
        Me.DockContainer3.Size = New System.Drawing.Size(170, 360)
        Me.DockContainer3.TabIndex = 7
        '
        'DcSuperTree1
        '
        Me.DcSuperTree1.BackColor = System.Drawing.SystemColors.Window
        Me.DcSuperTree1.Guid = New System.Guid("834756c2-fbc5-49fe-866d-50a6f5c7be72")
        Me.DcSuperTree1.Location = New System.Drawing.Point(0, 23)
        Me.DcSuperTree1.Name = "DcSuperTree1"
        Me.DcSuperTree1.Size = New System.Drawing.Size(166, 313)
        Me.DcSuperTree1.TabImage = My.Resources.Resources.XSDSchema_ImportIcon
        Me.DcSuperTree1.TabIndex = 2
        Me.DcSuperTree1.Text = "Local Shortcuts"
        '
        'DockContainer1
        '
        Me.DockContainer1.ContentSize = 140
        Me.DockContainer1.Controls.Add(Me.DCConsole)
        Me.DockContainer1.Controls.Add(Me.DCBackgroundCompiler)
        Me.DockContainer1.Controls.Add(Me.DCSearchList)
        Me.DockContainer1.Controls.Add(Me.DCMarksList)
        Me.DockContainer1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.DockContainer1.LayoutSystem = New TD.SandDock.SplitLayoutSystem(New System.Drawing.SizeF(250.0!, 400.0!), System.Windows.Forms.Orientation.Vertical, New TD.SandDock.LayoutSystemBase() {New TD.SandDock.ControlLayoutSystem(New System.Drawing.SizeF(250.0!, 400.0!), New TD.SandDock.DockControl() {Me.DCConsole}, Me.DCConsole), New TD.SandDock.ControlLayoutSystem(New System.Drawing.SizeF(250.0!, 400.0!), New TD.SandDock.DockControl() {Me.DCBackgroundCompiler, Me.DCSearchList, Me.DCMarksList}, Me.DCBackgroundCompiler)})
        Me.DockContainer1.Location = New System.Drawing.Point(0, 435)
        Me.DockContainer1.Manager = Me.DockingEngine
        Me.DockContainer1.Name = "DockContainer1"
        Me.DockContainer1.Size = New System.Drawing.Size(882, 144)
        Me.DockContainer1.TabIndex = 8
        '
        'DCConsole
        '
        Me.DCConsole.FloatingSize = New System.Drawing.Size(700, 350)
        Me.DCConsole.Guid = New System.Guid("bb0a77ef-8e70-484c-a610-1d5943234b7b")
        Me.DCConsole.Location = New System.Drawing.Point(0, 27)
        Me.DCConsole.Name = "DCConsole"
        Me.DCConsole.Size = New System.Drawing.Size(439, 93)
        Me.DCConsole.TabImage = CType(resources.GetObject("DCConsole.TabImage"), System.Drawing.Image)
        Me.DCConsole.TabIndex = 0
        Me.DCConsole.Text = "Output console"
        '
        'DCBackgroundCompiler
        '
        Me.DCBackgroundCompiler.Guid = New System.Guid("232e87e5-675b-46c7-a1a0-7b5c450935e0")
        Me.DCBackgroundCompiler.Location = New System.Drawing.Point(443, 27)
        Me.DCBackgroundCompiler.Name = "DCBackgroundCompiler"
        Me.DCBackgroundCompiler.Running = True
        Me.DCBackgroundCompiler.Size = New System.Drawing.Size(439, 93)
        Me.DCBackgroundCompiler.TabImage = My.Resources.Resources.dialog_warning
        Me.DCBackgroundCompiler.TabIndex = 2
        Me.DCBackgroundCompiler.Text = "Errors list"
        '
        'DCSearchList
        '
        Me.DCSearchList.Guid = New System.Guid("3cc33e15-4864-40b9-a679-2c7fc040041d")
        Me.DCSearchList.Location = New System.Drawing.Point(0, 0)
        Me.DCSearchList.Name = "DCSearchList"
        Me.DCSearchList.Size = New System.Drawing.Size(439, 93)
        Me.DCSearchList.TabImage = CType(resources.GetObject("DCSearchList.TabImage"), System.Drawing.Image)
        Me.DCSearchList.TabIndex = 2
        Me.DCSearchList.Text = "Search Results"
        '
        'DCMarksList
        '
        Me.DCMarksList.Guid = New System.Guid("0bfe3f93-1ead-4187-b2e1-ce47a87611b7")
        Me.DCMarksList.Location = New System.Drawing.Point(0, 0)
        Me.DCMarksList.Name = "DCMarksList"
        Me.DCMarksList.RefreshRequired = False
        Me.DCMarksList.Size = New System.Drawing.Size(439, 93)
        Me.DCMarksList.TabImage = My.Resources.Resources._35
        Me.DCMarksList.TabIndex = 2
        Me.DCMarksList.Text = "Notes"
        '
        'MainForm
        '
        Me.AllowDrop = True
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(63, Byte), Integer), CType(CType(63, Byte), Integer), CType(CType(63, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(882, 598)
        Me.Controls.Add(Me.DockContainer2)
        Me.Controls.Add(Me.DockContainer3)
        Me.Controls.Add(Me.DockContainer1)
        Me.Controls.Add(Me.leftSandBarDock)
        Me.Controls.Add(Me.rightSandBarDock)
        Me.Controls.Add(Me.bottomSandBarDock)
        Me.Controls.Add(Me.topSandBarDock)
        Me.Controls.Add(Me.StatusBar1)
        Me.KeyPreview = True
        Me.Name = "MainForm"
        Me.Text = " "
        Me.topSandBarDock.ResumeLayout(False)
        Me.DockContainer2.ResumeLayout(False)
        Me.DockContainer3.ResumeLayout(False)
        Me.DockContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
