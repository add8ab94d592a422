Imports TD.SandBar
Imports Jungle.FindReplace

Partial Class MainForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents DCSolutionExplorer As JungleSolutionExplorer.Explorer
    Friend WithEvents CompilerToolbar As TD.SandBar.ToolBar
    Friend WithEvents ButBuildAndRun As TD.SandBar.ButtonItem
    Friend WithEvents CmbTarget As TD.SandBar.ComboBoxItem
    Friend WithEvents CmbBuildMode As TD.SandBar.ComboBoxItem
    Friend WithEvents CmbConfiguration As TD.SandBar.ComboBoxItem
    Friend WithEvents MnuViewCompilerConfiguration As TD.SandBar.MenuButtonItem
    Friend WithEvents ButtonItem1 As TD.SandBar.ButtonItem
    Friend WithEvents MoreImages As System.Windows.Forms.ImageList
    Friend WithEvents MnuCheckUpdates As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuToggleBookmark As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuNextBookmark As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuPreviousBookmark As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuClearBookmarks As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuBookmarks As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuFoldAll As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuUnfoldAll As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuFoldAtDefinitionLevel As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuFind As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuPrint As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuPrintPageSetUp As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuPrintOptions As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuPrintPreview As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuPrintDocument As TD.SandBar.MenuButtonItem
    Friend WithEvents UpdatesTimes As System.Windows.Forms.Timer
    Friend WithEvents CheckEditorActions As System.Windows.Forms.Timer
    Friend WithEvents WindowsExplorerTimer As System.Windows.Forms.Timer
    Friend WithEvents DCFindAndReplace As FindReplacePanel
    Friend WithEvents MnuReplace As TD.SandBar.MenuButtonItem
    Friend WithEvents MnuFindAndReplace As TD.SandBar.MenuButtonItem

End Class
