Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' TReader.SyncControl is shared: the main form sets it, so these run with the others that do.
<Collection("TReader.SyncControl")>
Public Class DebuggerTests

    ''' <summary>
    ''' F5 in the debug configuration on a program with a DebugStop in a function Main calls: the
    ''' stand-in SDK's run mode stops there, and its dump reaches the connection's debugger, which
    ''' shows the stop's line, each frame with its locals, innermost first, and moves the editor to
    ''' the line; Continue then runs the program to its end.
    ''' </summary>
    <Fact>
    Public Sub RunningInDebugStopsAtDebugStopAndShowsTheCallStackWithItsLocals()
        Dim sdk = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(sdk, "stubs", "monkey", "bin"))
            sdk = IO.Path.GetDirectoryName(sdk.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "debugger22", "stop.monkey")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, "Function Main:Int()" & vbLf & "  Local total:Int = 5" & vbLf & "  Print ""Sum "" + Add(total, 2)" & vbLf & "  Return 0" & vbLf & "End" & vbLf &
                                   "Function Add:Int(a:Int, b:Int)" & vbLf & "  DebugStop" & vbLf & "  Return a + b" & vbLf & "End" & vbLf)
        Dim form = Global.Jungle.My.MyProject.Forms.MainForm
        Dim handle = form.Handle
        Preferences.LoadAllPreferences()
        Preferences.Prefs.Page("Monkey").Value("MONKEYFOLDER", "") = IO.Path.Combine(sdk, "stubs", "monkey")
        LanguagesManager.InitAndRegisterLanguages()
        MonkeyLoader.FirstLoadAttempted = True
        Dim doc = DirectCast(DocCollection.LoadAFile(file, True), MonkeyLanguageDocument)
        doc.EditorOpen = True
        form.CurrentEditor = doc.EditorControl
        Try
            doc.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration("C++_Tool", "Debug", "run")
            doc.CompileAndRun()
            Dim conn = doc.Connections.Single(), ended = False
            AddHandler conn.EndOutput, Sub(c) ended = True
            Dim dbg = doc.Debuggers.GetDebugger(conn)
            Dim deadline = Now.AddSeconds(60)
            While dbg.DebugTree.GetMainNode.Nodes.Count = 0 AndAlso Not ended AndAlso Now < deadline
                Application.DoEvents()
                Threading.Thread.Sleep(5)
            End While

            Dim stopAt = dbg.DebugTree.GetMainNode.Nodes.Single()
            Assert.EndsWith("stop.monkey [line: 7]", stopAt.DisplayName)
            Assert.Equal({"Add", "a=5", "b=2", "Main", "total=5"}, stopAt.Nodes.Select(Function(n) n.DisplayName))
            Assert.Equal(6, doc.EditorControl.View1.Position.Y)

            dbg.Resume()
            While Not ended AndAlso Now < deadline
                Application.DoEvents()
                Threading.Thread.Sleep(5)
            End While
            conn.FlipText()
            Assert.Contains("Sum 7", conn.TxtConnection.Lines)
        Finally
            StartUp.Padre.Dispose()
        End Try
    End Sub

End Class
