Imports TD.SandBar

Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents MnuFindNext As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuFindPrevious As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuFolding As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuSaveAs As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuHiddenMenuForPanels As TD.SandBar.MenuBarItem
    Friend WithEvents MnuFloatPanel As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuDockPanel As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuAutoHidePanel As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuHidePanel As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuShowMonkeyDocs As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuRecentSolutions As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuJungleChangelog As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuExploreCurrentFileFolder As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuCommentSelection As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuUncommentSelection As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuRecentDocuments As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuContextualHelp As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuNewTemporaryMonkey As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuDefineEditorColors As TD.SandBar.MenuButtonItem
    Friend WithEvents DcSuperTree1 As Jungle.DCSuperTree
    Friend WithEvents DockContainer3 As TD.SandDock.DockContainer
    Friend WithEvents DockContainer1 As TD.SandDock.DockContainer
    Friend WithEvents MnuViewLocalShortcuts As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuTabContextMenu As TD.SandBar.ContextMenuBarItem
    Friend WithEvents MnuContextCloseTab As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuContextCloseOtherTabs As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuContextCloseAllTabs As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuShowJungleDocs As TD.SandBar.MenuButtonItem
    Friend WithEvents FilesToolbar As TD.SandBar.ToolBar
    Friend WithEvents TBNewDoc As TD.SandBar.ButtonItem
    Friend WithEvents TBOpenDocument As TD.SandBar.ButtonItem
    Friend WithEvents TBNewTemporaryFile As TD.SandBar.ButtonItem
    Friend WithEvents TBSaveChanges As TD.SandBar.ButtonItem
    Friend WithEvents TBNewSolution As TD.SandBar.ButtonItem
    Friend WithEvents TBOpenSolution As TD.SandBar.ButtonItem
    Friend WithEvents MnuViewFilesToolbar As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuViewEditToolbar As TD.SandBar.MenuButtonItem
    Friend WithEvents EditToolbar As TD.SandBar.ToolBar
    Friend WithEvents ETB_Undo As TD.SandBar.ButtonItem
End Class
