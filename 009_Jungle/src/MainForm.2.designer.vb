Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents ToolbarEngine As TD.SandBar.SandBarManager
    Friend WithEvents DockingEngine As TD.SandDock.SandDockManager
    Friend WithEvents leftSandBarDock As TD.SandBar.ToolBarContainer
    Friend WithEvents rightSandBarDock As TD.SandBar.ToolBarContainer
    Friend WithEvents bottomSandBarDock As TD.SandBar.ToolBarContainer
    Friend WithEvents topSandBarDock As TD.SandBar.ToolBarContainer
    Friend WithEvents MainMenu As TD.SandBar.MenuBar
    Friend WithEvents MnuFile As TD.SandBar.MenuBarItem
    Friend WithEvents MnuEdit As TD.SandBar.MenuBarItem
    Friend WithEvents MnuView As TD.SandBar.MenuBarItem
    Friend WithEvents MnuWindows As TD.SandBar.MenuBarItem
    Friend WithEvents MnuHelp As TD.SandBar.MenuBarItem
    Friend WithEvents LanguageParser1 As QWhale.Syntax.Schemes.LanguageParser
    Friend WithEvents DCConsole As TXTConsole
    Friend WithEvents ToolTipProvider As System.Windows.Forms.ToolTip
    Friend WithEvents MnuLoadAFile As TD.SandBar.MenuButtonItem
    Friend WithEvents Mnu_Close_IDE As TD.SandBar.MenuButtonItem
    Friend WithEvents AutolistImages As System.Windows.Forms.ImageList
    Friend WithEvents MnuSaveChanges As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuAbout As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuBuild As TD.SandBar.MenuBarItem
    Friend WithEvents MnuCompileAndRun As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuCloseDoc As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuUndo As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuRedo As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuCut As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuCopy As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuPaste As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuDelete As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuSelectAll As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuJump As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuSoluionExplorer As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuOutputConsole As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuRestoreLayout As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuNewFile As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuNewsolution As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuLoadsolution As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuCloseSolution As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuTools As TD.SandBar.MenuBarItem
    Friend WithEvents MnuPreferences As TD.SandBar.MenuButtonItem
    Friend WithEvents DockContainer2 As TD.SandDock.DockContainer
End Class
