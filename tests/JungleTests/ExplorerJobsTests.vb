Imports System.IO
Imports Jungle
Imports Jungle.MonkeyLanguage
Imports JungleSolutionExplorer
Imports Xunit

' TReader.SyncControl is shared: the main form sets it, so these run with the others that do.
<Collection("TReader.SyncControl")>
Public Class ExplorerJobsTests

    ''' <summary>
    ''' Set compilation target on a solution's main file right after start (no target list known):
    ''' the dialog lists the compiler's targets, and the one chosen is set and shown by the compiler
    ''' toolbar. The explorer writes the project's folder with backslashes, the document's path
    ''' has slashes.
    ''' </summary>
    <Fact>
    Public Sub SetCompilationTargetRightAfterStartShowsTheChosenTargetOnTheToolbar()
        Dim folder = Path.Combine(Path.GetTempPath(), "ejt" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "main.monkey"), "Function Main()" & vbLf & "End" & vbLf)
        Dim form = StartForm()
        Dim loaded = MonkeyLanguageDocument.MonkModsFramework
        Try
            Dim hello As New JiProj With {.ProjectName = "hello", .MainFile = "main.monkey", .OriginalDiskLocation = folder.Replace("/", "\") & "\"}
            hello.Files.Add(New JungleSolutionExplorer.Document With {.Filename = "main.monkey"})
            form.DCSolutionExplorer.Solution.GenerateProjectNode(hello) ' which loads its files
            Dim doc = DocCollection.GetFileLoaded(Path.Combine(folder, "main.monkey"))
            doc.EditorOpen = True
            form.CurrentEditor = doc.EditorControl ' as when its tab is entered
            ' As when the background load at start ends: its framework knows no targets yet.
            MonkeyLanguageDocument.MonkModsFramework = New MonkeyFramework
            ' The user picks Html5_Game in the dialog and clicks Done.
            Dim T As New Timer With {.Interval = 50}
            AddHandler T.Tick, Sub()
                                   For Each F In Application.OpenForms.OfType(Of SetMonkeyTarget)().ToList()
                                       T.Stop() : F.TargetsList.SelectedItem = "Html5_Game" : F.ButClose.PerformClick()
                                   Next
                               End Sub
            T.Start()
            doc.ShowSetTarget()

            Assert.Equal("Html5_Game", form.CmbTarget.ComboBox.Text)
        Finally
            MonkeyLanguageDocument.MonkModsFramework = loaded
            StartUp.Padre.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' A pre-build command added and typed in the project options is saved in the .jiproj.
    ''' </summary>
    <Fact>
    Public Sub PreBuildCommandAddedInProjectOptionsIsSavedInTheProject()
        ' Written with backslashes, as the explorer writes paths (MONO_IOMAP maps them).
        Dim folder = Path.Combine(Path.GetTempPath(), "ejt" & Guid.NewGuid.ToString("N").Substring(0, 8)).Replace("/", "\") & "\"
        Directory.CreateDirectory(folder & "Game")
        File.WriteAllText(folder & "Game\game.monkey", "")
        Dim Ex As New Explorer
        Dim Game As New JiProj With {.ProjectName = "Game", .MainFile = "game.monkey", .OriginalDiskLocation = folder & "Game\"}
        Game.Files.Add(New JungleSolutionExplorer.Document With {.Filename = "game.monkey"})
        Ex.Solution.SolutionFilename = folder & "game.jungle"
        Ex.Solution.GenerateProjectNode(Game)
        Ex.ProjectsList = {folder & "Game\Game.jiproj"}

        Ex.SolutionTree.SelectedNode = Ex.SolutionTree.Nodes(0)
        Ex.MnuProjectOptions.PerformActivate()
        Dim Options = Application.OpenForms.OfType(Of Form).SelectMany(Function(F) F.Controls.OfType(Of ProjectSettings)).Last()
        Options.Controls.OfType(Of Button).Single().PerformClick()
        Dim Grid = Options.Controls.OfType(Of DataGridView).Single()
        Grid.CurrentCell = Grid.Rows(0).Cells("Command")
        Grid.BeginEdit(True)
        Grid.EditingControl.Text = "echo"
        Grid.EndEdit()
        Options.FindForm().Close()
        Ex.Solution.SaveSolution()

        Assert.Contains("Command=""echo""", File.ReadAllText(folder & "Game\Game.jiproj"))
    End Sub

End Class
