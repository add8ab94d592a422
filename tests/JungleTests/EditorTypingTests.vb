Imports System.Drawing
Imports System.Reflection
Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' The main form sets shared state (StartUp.Padre, TReader.SyncControl): run with the others that do.
<Collection("TReader.SyncControl")>
Public Class EditorTypingTests

    ''' <summary>Typing "Import " keeps the space: the module list that Space opens is not accepted by that Space.</summary>
    <Fact>
    Public Sub TypingImportAndSpaceKeepsTheTextAsTyped()
        Dim form = StartForm()
        Try
            Dim ed = OpenMonkey(form, "typing.monkey", "").EditorControl
            Assert.True(MonkeyLoader.EnsureMonkeyIsLoaded()) ' the modules the import list offers
            ed.DoInternal() ' the document's scope read again with them
            Dim view = ed.View1
            Dim keyPress = GetType(Control).GetMethod("OnKeyPress", BindingFlags.NonPublic Or BindingFlags.Instance)
            For Each c In "Import "
                keyPress.Invoke(view, {New KeyPressEventArgs(c)}) ' as a typed key reaches the editor
            Next
            Assert.Equal("Import ", view.Lines(0))
            Assert.True(view.CodeCompletionBox.Visible)
            ' A second module extension in the preferences is looked for as written there.
            Preferences.Prefs("Monkey").Value("Extensions", "") = ".monkey" & vbCrLf & ".mx" & vbCrLf
            Assert.Contains(".mx", Intellisenser.GetMonkeyExtensions())
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>An unused Local of a stand-alone document reaches the Errors list's entries as a warning.</summary>
    <Fact>
    Public Sub AnUnusedLocalOfAStandAloneDocumentReachesTheErrorsList()
        Dim form = StartForm()
        Try
            Dim doc = OpenMonkey(form, "warn.monkey", "Function Main:Int()" & vbLf & "  Local unused:Int" & vbLf & "  Return 0" & vbLf & "End" & vbLf)
            form.FinishedLoadingJungleIde = True ' as when the start has ended
            doc.EditorControl.DoInternal() ' as after a line change
            Dim found = Function() If(form.DCBackgroundCompiler.GetClusterByName(doc.FileName)?.AnaliticsList.Any(Function(d) d.isWarning AndAlso d.Description.Contains("""unused""")), False)
            Pump(10000, found)
            Assert.True(found())
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>An unused Local of a solution's document reaches the Errors list's entries of its project (the cluster the solution names with '\').</summary>
    <Fact>
    Public Sub AnUnusedLocalOfASolutionDocumentReachesTheErrorsList()
        If Environment.GetEnvironmentVariable("JUNGLEIDEFRAMEWORK") Is Nothing Then Environment.SetEnvironmentVariable("JUNGLEIDEFRAMEWORK", IO.Path.Combine(IO.Path.GetTempPath(), "jungletests", Guid.NewGuid().ToString("N")))
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "jungletests", Guid.NewGuid().ToString("N")) & "/"
        IO.Directory.CreateDirectory(folder)
        IO.File.WriteAllText(folder & "main.monkey", "Function Main:Int()" & vbLf & "  Local unused:Int" & vbLf & "  Return 0" & vbLf & "End" & vbLf)
        IO.File.WriteAllText(folder & "demo.jungle", "<JungleSolution><Project>.\demo.jiproj</Project></JungleSolution>")
        IO.File.WriteAllText(folder & "demo.jiproj", "<JiProj EntryPoint=""main.monkey"" Name=""demo""><Files><Document Filename=""main.monkey"" Open=""true"" /></Files>" &
            "<CompilerConfig Configuration=""debug"" BuildMode=""build"" Target=""C++_Tool"" /></JiProj>")
        Dim form = StartForm()
        Try
            form.LoadSolution(folder & "demo.jungle")
            form.FinishedLoadingJungleIde = True ' as when the start has ended
            DocCollection.Files.Single(Function(d) d.FileName = folder & "main.monkey").EditorControl.DoInternal() ' as after a line change
            Dim found = Function() If(form.DCBackgroundCompiler.GetClusterByName(form.DCSolutionExplorer.ListMainFiles.Single().TrimEnd("\"c))?.AnaliticsList.Any(Function(d) d.isWarning AndAlso d.Description.Contains("""unused""")), False)
            Pump(10000, found)
            Assert.True(found())
        Finally
            form.CloseSolution()
            form.Dispose()
        End Try
    End Sub

    ''' <summary>Two Monkey files opened together: a layout of their headers leaves the class/member bars as they are.</summary>
    <Fact>
    Public Sub TwoMonkeyFilesOpenedTogetherKeepTheirHeadersSettled()
        Dim form = StartForm()
        Try
            Dim docs = {OpenMonkey(form, "one.monkey", "Strict" & vbLf), OpenMonkey(form, "two.monkey", "Strict" & vbLf)}
            Dim resizes = 0
            For Each d In docs
                AddHandler DirectCast(d.LangTool, Control).Resize, Sub() resizes += 1
                d.EditorControl.HeaderContainerNT.PerformLayout()
            Next
            Pump(300, Function() False)
            Assert.Equal(0, resizes)
        Finally
            form.Dispose()
        End Try
    End Sub

End Class
