Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' TReader.SyncControl is shared: the form below sets it, so this runs with the others that do.
<Collection("TReader.SyncControl")>
Public Class StartTests

    ''' <summary>
    ''' F5 on a Monkey file: the document compiles itself through a JungleConnection with the
    ''' compiler of the folder the preferences name (stubs/monkey), and the error the compiler
    ''' reports comes back as the file and line the editor jumps to, with its message.
    ''' </summary>
    <Fact>
    Public Sub CompilingAFileWithAnErrorThroughItsConnectionReadsBackTheErrorAtItsLine()
        Dim sdk = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(sdk, "stubs", "monkey", "bin"))
            sdk = IO.Path.GetDirectoryName(sdk.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        sdk = IO.Path.Combine(sdk, "stubs", "monkey")
        Dim folder = IO.Path.Combine(IO.Path.GetTempPath(), "start13")
        IO.Directory.CreateDirectory(folder)
        Dim file = IO.Path.Combine(folder, "bad.monkey")
        IO.File.WriteAllText(file, "Function Main()" & vbLf & "  Print ""Hi""" & vbLf & "  Prnt ""x""" & vbLf & "End" & vbLf)
        ' The program's own main form, the one AppPath reads its folder from.
        Dim form = Global.Jungle.My.MyProject.Forms.MainForm
        ' Output is handed to the window's thread, as in the running program.
        Dim handle = form.Handle
        Try
            Preferences.LoadAllPreferences()
            Preferences.Prefs.Page("Monkey").Value("MONKEYFOLDER", "") = sdk
            Preferences.Prefs.Page("Monkey").Value("PopUpCompileErrors", True) = "False"
            LanguagesManager.InitAndRegisterLanguages()
            Dim doc = DirectCast(DocCollection.LoadAFile(file, True), MonkeyLanguageDocument)
            doc.EditorOpen = True
            form.CurrentEditor = doc.EditorControl ' as when its tab is entered
            doc.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration("C++_Tool", "Debug", "build")
            doc.CompileAndRun()
            Dim conn = doc.Connections.Single(), ended = False
            AddHandler conn.EndOutput, Sub(c) ended = True
            Dim deadline = Now.AddSeconds(60)
            While Not ended AndAlso Now < deadline
                Application.DoEvents()
                Threading.Thread.Sleep(5)
            End While
            conn.FlipText() ' as the console's timer does for the connection on show

            Assert.Contains("Compilation error reported by Trans: Identifier 'Prnt' not found.", conn.TxtConnection.Text)
            Assert.Equal(2, doc.EditorControl.View1.Position.Y)
        Finally
            form.Dispose()
        End Try
    End Sub

End Class
