Imports System.IO
Imports System.Reflection
Imports JungleSolutionExplorer
Imports Xunit

' TReader.SyncControl is shared: tests that set it run one at a time in this collection.
<Collection("TReader.SyncControl")>
Public Class SolutionExplorerTests

    ' A new folder, written with backslashes as the explorer writes paths (MONO_IOMAP maps them).
    Private Shared Function NewFolder() As String
        Dim Folder = Path.Combine(Path.GetTempPath(), "jse" & Guid.NewGuid.ToString("N").Substring(0, 8))
        Directory.CreateDirectory(Folder)
        Return Folder.Replace("/", "\") & "\"
    End Function

    ' A solution "game.jungle" with the project Game (entry point game.monkey) saved and loaded back.
    Private Shared Function NewSolution(Folder As String) As Explorer
        Dim Ex As New Explorer
        Directory.CreateDirectory(Folder & "Game")
        File.WriteAllText(Folder & "Game\game.monkey", "")
        Dim Game As New JiProj With {.ProjectName = "Game", .MainFile = "game.monkey", .OriginalDiskLocation = Folder & "Game\"}
        Game.Files.Add(New Document With {.Filename = "game.monkey"})
        Ex.Solution.SolutionFilename = Folder & "game.jungle"
        Ex.Solution.GenerateProjectNode(Game)
        Ex.ProjectsList = {Folder & "Game\Game.jiproj"}
        Return Ex
    End Function

    <Fact>
    Public Sub SolutionWithTwoProjectsIsSavedLoadedBackAndShown()
        Dim Folder = NewFolder()
        Dim Ex = NewSolution(Folder)
        Ex.Solution.CreateNewProject("Tools", Folder & "Tools\")
        Ex.Solution.SaveSolution()
        Ex.Solution.ClearAll()
        Ex.Solution.LoadSolution(Folder & "game.jungle")

        Dim Roots = Ex.SolutionTree.Nodes
        Assert.Equal({"Game", "Tools"}, Roots.Cast(Of TreeNode).Select(Function(N) N.Text))
        Assert.Equal(CustomImageList.ImageType.MainProject, CType(Roots(0).ImageIndex, CustomImageList.ImageType))
        Assert.Equal(CustomImageList.ImageType.Project, CType(Roots(1).ImageIndex, CustomImageList.ImageType))
        Assert.Equal("game.monkey", Roots(0).Nodes(0).Text)
        Assert.Equal("tools.cxs", Roots(1).Nodes(0).Text)
        Assert.Equal(CustomImageList.ImageType.MainSourceFile, CType(Roots(1).Nodes(0).ImageIndex, CustomImageList.ImageType))

        ' A project that lists one document twice loads with one node for it.
        Dim Twice As New JiProj With {.ProjectName = "Twice", .MainFile = "game.monkey", .OriginalDiskLocation = Folder & "Game\"}
        Twice.Files.AddRange({New Document With {.Filename = "game.monkey"}, New Document With {.Filename = "game.monkey"}})
        Ex.Solution.GenerateProjectNode(Twice)
        Assert.Equal(1, Roots(2).Nodes.Count)
    End Sub

    <Fact>
    Public Sub ChangeInAProjectFolderReachesTheExplorer()
        Dim Folder = NewFolder()
        Dim Ex = NewSolution(Folder)
        Dim Changed As String = Nothing
        AddHandler Ex.FileChangedOnDisk, Sub(Sender, E) Changed = E.Name
        File.WriteAllText(Folder & "Game\game.monkey", "Print 1")
        Dim Until = Now.AddSeconds(10)
        While Changed Is Nothing And Now < Until
            Application.DoEvents()
        End While
        Assert.Equal("game.monkey", Changed)
    End Sub

    <Fact>
    Public Sub FileIsAddedRenamedExcludedAndDeletedWithTheDisk()
        Dim Folder = NewFolder()
        Dim Ex = NewSolution(Folder)
        Dim Project = Folder & "Game\Game.jiproj"
        ' The host renames the file on disk when told, as MainForm does.
        AddHandler Ex.NotifyRenameFile, Sub(OldName, NewName, StandAlone) File.Move(OldName, NewName)

        Ex.SolutionTree.SelectedNode = Ex.SolutionTree.Nodes(0)
        Ex.CreateNewFile("")
        Assert.True(File.Exists(Folder & "Game\newfile.cxs"))
        Dim Node = Ex.SolutionTree.SelectedNode
        GetType(Explorer).GetMethod("SolutionTree_AfterLabelEdit", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(Ex, {Ex.SolutionTree, New NodeLabelEditEventArgs(Node, "util")})
        Assert.Equal("util.cxs", Node.Text)
        Assert.False(File.Exists(Folder & "Game\newfile.cxs"))
        Assert.Contains("util.cxs", File.ReadAllText(Project))

        Ex.ExcludeFile(Node, False)
        Ex.Solution.SaveSolution()
        Assert.True(File.Exists(Folder & "Game\util.cxs"))
        Assert.DoesNotContain("util.cxs", File.ReadAllText(Project))

        Ex.SolutionTree.SelectedNode = Ex.SolutionTree.Nodes(0)
        Ex.CreateNewFile("")
        AnswerModals(DialogResult.OK, True)
        Ex.ExcludeFile(Ex.SolutionTree.SelectedNode, True)
        Assert.False(File.Exists(Folder & "Game\newfile.cxs"))
        Assert.Equal(1, Ex.SolutionTree.Nodes(0).Nodes.Count)
    End Sub

    <Fact>
    Public Sub PreBuildCommandRunsThroughCmdWithTheProjectVariables()
        ' stubs/cmd stands in for Windows' cmd, which BatchRunner starts for Shell commands.
        Dim Stubs = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/cmd"))
        Environment.SetEnvironmentVariable("PATH", Stubs & ":" & Environment.GetEnvironmentVariable("PATH"))
        Dim Folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(Folder)
        Dim Game As New JiProj With {.ProjectName = "Game", .MainFile = "game.monkey", .OriginalDiskLocation = Folder,
            .CompilerConfig = New CompilerConfiguration("Html5_Game", "Debug", "Run")}
        Game.PreBuildCommands.Add(New JiProj.JIProBatch With {.Command = "echo", .Mode = BatchRunMode.Shell,
            .Parameters = "%TRANS_TARGET% %PROJECT_NAME% %ENTRY_POINT% > " & Folder & "out.txt"})
        Dim Sync As New Control
        Sync.CreateControl()
        JungleCore.TReader.SyncControl = Sync
        Dim Runner As New BatchRunner
        Dim Done As Boolean = False
        AddHandler Runner.ListProcessed, Sub() Done = True
        Runner.AsyncExecute(Game)
        Dim Until = Now.AddSeconds(20)
        While Not Done And Now < Until
            Application.DoEvents()
        End While
        Assert.Equal("Html5_Game Game " & Folder & "game.monkey", File.ReadAllText(Folder & "out.txt").Trim)
    End Sub

End Class
