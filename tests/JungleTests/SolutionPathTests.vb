Imports System.IO
Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' The jobs of a solution whose paths the program builds with '\' on one side and '/' on the other.
' TReader.SyncControl is shared: the main form sets it, so these run with the others that do.
<Collection("TReader.SyncControl")>
Public Class SolutionPathTests

    Private Folder As String

    ''' <summary>
    ''' The program's main form with the preferences naming stubs/monkey, and a solution as the
    ''' Console application template makes it (project demo, entry point main.monkey), plus a
    ''' second file and a pre-build command, loaded as File > Open solution does.
    ''' </summary>
    Private Function LoadDemoSolution() As MainForm
        If Environment.GetEnvironmentVariable("JUNGLEIDEFRAMEWORK") Is Nothing Then
            Environment.SetEnvironmentVariable("JUNGLEIDEFRAMEWORK", Path.Combine(Path.GetTempPath(), "sp" & Guid.NewGuid.ToString("N")))
        End If
        Folder = Path.Combine(Path.GetTempPath(), "sp" & Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(Folder)
        File.WriteAllText(Folder & "main.monkey", "Strict" & vbLf & vbLf & "Function Main:Int()" & vbLf & "    Print ""Hi""" & vbLf & "    Return 0" & vbLf & "End" & vbLf)
        File.WriteAllText(Folder & "second.monkey", "Function Helper:Int()" & vbLf & "    Return 1" & vbLf & "End" & vbLf)
        File.WriteAllText(Folder & "demo.jungle", "<JungleSolution><Project>.\demo.jiproj</Project></JungleSolution>")
        File.WriteAllText(Folder & "demo.jiproj", "<JiProj EntryPoint="".\main.monkey"" Name=""demo""><Files>" &
            "<Document Filename="".\main.monkey"" /><Document Filename="".\second.monkey"" /></Files>" &
            "<CompilerConfig Configuration=""debug"" BuildMode=""build"" Target=""C++_Tool"" /><PreBuildCommands>" &
            "<JIProBatch Name=""say"" Command=""/bin/echo"" Parameters=""prebuild-out"" Enabled=""true"" ExecutionMode=""Process"" />" &
            "</PreBuildCommands></JiProj>")
        Dim form = StartForm()
        form.LoadSolution(Folder & "demo.jungle")
        Return form
    End Function

    Private Shared Function Doc(name As String) As BaseLanguage
        Return DocCollection.Files.Single(Function(d) Path.GetFileName(d.FileName) = name)
    End Function

    Private Shared Sub Close(form As MainForm)
        form.CloseSolution()
        form.Dispose()
    End Sub

    ''' <summary>
    ''' Build > Compile only current project (F6) on the second file: the project's pre-build
    ''' command runs first and prints its output, then the project's main file is compiled.
    ''' </summary>
    <Fact>
    Public Sub CompilingTheCurrentProjectRunsItsPreBuildCommandThenItsMainFile()
        Dim form = LoadDemoSolution(), answers = AnswerModals(DialogResult.OK)
        Try
            FileUtils.CompileFile(Doc("second.monkey"), False)
            Dim conn = Doc("main.monkey").Connections.Single(), ended = False
            AddHandler conn.EndOutput, Sub(c) ended = True
            Pump(60000, Function() ended)
            Dim lines = form.DCConsole.ConsoleBox.Lines
            Dim said = Array.FindIndex(lines, Function(l) l.Trim() = "prebuild-out")
            Assert.InRange(said, 0, Array.IndexOf(lines, "Compiling: " & Doc("main.monkey").FileName))
        Finally
            answers.Dispose()
            Close(form)
        End Try
    End Sub

    ''' <summary>The compiler combos of a project's second file work on the project's main file.</summary>
    <Fact>
    Public Sub TheCompilerTargetOfASecondFileIsItsProjectsMainFile()
        Dim form = LoadDemoSolution()
        Try
            Assert.Same(Doc("main.monkey"), Doc("second.monkey").GetCompilerTarget())
        Finally
            Close(form)
        End Try
    End Sub

    ''' <summary>Save changes, close the solution and open it again: the open file and its caret come back.</summary>
    <Fact>
    Public Sub AReopenedSolutionRestoresItsOpenDocumentAndCaret()
        Dim form = LoadDemoSolution()
        Try
            Doc("main.monkey").EditorOpen = True
            Doc("main.monkey").EditorControl.View1.Position = New Drawing.Point(4, 2)
            form.SaveSolution()
            form.CloseSolution()
            form.LoadSolution(Folder & "demo.jungle")
            Assert.True(Doc("main.monkey").EditorOpen)
            Assert.Equal(New Drawing.Point(4, 2), Doc("main.monkey").EditorControl.View1.Position)
        Finally
            Close(form)
        End Try
    End Sub

    ''' <summary>A project file double-clicked in the Solution Explorer opens in the editor.</summary>
    <Fact>
    Public Sub AProjectFileDoubleClickedInTheExplorerOpensInTheEditor()
        Dim form = LoadDemoSolution(), answers = AnswerModals(DialogResult.OK)
        Try
            Dim node = form.DCSolutionExplorer.SolutionTree.Nodes(0).Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "second.monkey")
            form.DCSolutionExplorer.NodeDoubleClick(node)
            Assert.True(Doc("second.monkey").EditorOpen)
        Finally
            answers.Dispose()
            Close(form)
        End Try
    End Sub

    ''' <summary>Entering a project file's tab selects the file in the Solution Explorer.</summary>
    <Fact>
    Public Sub EnteringAFilesTabSelectsItInTheExplorer()
        Dim form = LoadDemoSolution()
        Try
            Doc("second.monkey").EditorOpen = True
            form.CurrentEditor = Doc("second.monkey").EditorControl
            Assert.Equal("second.monkey", form.DCSolutionExplorer.SolutionTree.SelectedNode?.Text)
        Finally
            Close(form)
        End Try
    End Sub

    ''' <summary>The layout the program is closed with (console closed) is the one the next start shows.</summary>
    <Fact>
    Public Sub ARestartedProgramShowsTheLayoutItWasLeftWith()
        Dim form = LoadDemoSolution()
        form.DCConsole.Close()
        form.PerformCloseActions()
        Close(form)
        form = Global.Jungle.My.MyProject.Forms.MainForm
        Try
            Dim handle = form.Handle
            GetType(MainForm).GetMethod("LoadLayout", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(form, Nothing)
            Assert.False(form.DCConsole.IsOpen)
        Finally
            form.Dispose()
        End Try
    End Sub

End Class
