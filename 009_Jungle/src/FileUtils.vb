''' <summary>
''' Connects file dialogs and builds to the language registry and the solution explorer. The open
''' and save dialog filter strings are built from the extensions of each entry in
''' LanguagesManager.Languages, and RequestLoadAFile uses the open filter to load several files
''' through DocCollection. CompileFile either compiles a stand-alone document directly, or saves the
''' solution, resolves a project's main file, runs that project's pre-build commands and then
''' compiles it. Pre-build commands run through a BatchRunner whose events are echoed to the
''' console, and the call waits, pumping UI messages, until the runner reports that its list has
''' been processed.
''' </summary>
Friend Class FileUtils

    ''' <summary>
    ''' These texts are compared with the "BuildMode" preference in CompileFile, and BuilMainProject
    ''' is passed as the fallback argument, so a differing stored value means a main-project-only
    ''' build.
    ''' </summary>
    Public Const BuilAllsoltion As String = "Build all solution projects"
    Public Const BuilMainProject As String = "Build only main project"

    Public Shared Sub RequestLoadAFile()
        Dim ofd1 As New OpenFileDialog
        ofd1.Filter = GetOFDFilter()
        ofd1.Multiselect = True
        ofd1.ShowDialog()

        ' The ShowDialog result is not checked; an empty FileName is the only test for a cancelled
        ' dialog, and FileNames then holds every selected path.
        If ofd1.FileName = "" Then Exit Sub
        Dim cnt As Integer = 0
        Dim doc As BaseLanguage = Nothing
        For Each f As String In ofd1.FileNames
            cnt += 1
            ' A Nothing result means that file failed to load; its reason is read from
            ' DocCollection.LoadError and the loop goes on with the next file.
            doc = DocCollection.OpenAndShowFile(f, True)
            If doc Is Nothing Then
                MsgBox("Error loading file [" & f & "]" & vbCr & DocCollection.LoadError, MsgBoxStyle.Critical)
            Else
                doc.EditorOpen = True
            End If
            If (cnt Mod 10) = 0 Then '...to avoid a "out of memory" exception, 
                GC.WaitForFullGCApproach() '...i'm explicily calling a full GC and waiting for it to end, 
                GC.WaitForFullGCComplete() '...a lot of time, when using this line of code, we will run
                GC.WaitForPendingFinalizers() '...out of memory creating other objects like TextBlock  or Syntax Highlighter
            End If
        Next
        ' The tip is only considered when a solution is open, because files opened here are not
        ' attached to any project; the last argument is the preference that decides whether the
        ' tip shows.
        If StartUp.Padre.DCSolutionExplorer.SolutionLoaded Then
            JungleTip.ShowTipMaybe("New files loaded", "You've loaded files but those files haven't been included in any project. Be sure to be using the Solution Explorer window and its context menus to add files to a project. Otherwise files are stand-alone and not part of your current Jungle Ide Solution.", Preferences.Prefs.Page("Tips").GetSetting("InformOnStandAloneLoadedFiles"))
        End If
    End Sub

    ''' <summary>
    ''' Builds "description|patterns" pairs per language while collecting every pattern in all. For
    ''' example, a language "VB" with extensions {"vb", ".bas"} gives "VB|*.vb;*.bas;|", and the
    ''' result becomes "All known source code files|*.vb;*.bas;|VB|*.vb;*.bas;".
    ''' </summary>
    Public Shared Function GetOFDFilter() As String
        Dim ret As String = ""
        Dim all As String = ""

        For Each d As LanguagesManager.LanguageData In LanguagesManager.Languages
            ' Languages without extensions add no entry at all, which keeps the description and
            ' pattern fields paired.
            If d.Extensions.Count > 0 Then
                If d.ParserName = "" Then
                    ret = ret & "unknown document type"
                Else
                    ret = ret & d.ParserName
                End If
                ret = ret & "|"
                For Each e As String In d.Extensions
                    If Not e.StartsWith(".") Then
                        ret = ret & "*." & e & ";"
                        all = all & "*." & e & ";"
                    Else
                        ret = ret & "*" & e & ";"
                        all = all & "*" & e & ";"
                    End If
                Next
                ret = ret & "|"
            End If
        Next
        ' The trailing separator is removed so the string does not end with an empty filter field
        ' after the last pattern list.
        If ret.EndsWith("|") Then ret = Left(ret, Len(ret) - 1)
        ret = "All known source code files|" & all & "|" & ret
        If ret <> "" Then Return ret Else Return "All files|*.*;"
    End Function

    ''' <summary>
    ''' Unlike the open filter, each extension becomes its own entry, so a language "VB" with {"vb",
    ''' "bas"} yields "VB|*.vb|VB|*.bas". This lets the chosen save type map to one extension.
    ''' </summary>
    Public Shared Function GetSFDFilter() As String
        Dim ret As String = ""

        For Each d As LanguagesManager.LanguageData In LanguagesManager.Languages
            Dim kind As String = d.ParserName
            If kind = "" Then kind = "Unknown document kind"
            If d.Extensions.Count > 0 Then
                For Each e As String In d.Extensions
                    If Not e.StartsWith(".") Then e = "." & e
                    ret = ret & kind & "|" & "*" & e & "|"
                Next
            End If
        Next

        If ret.EndsWith("|") Then ret = Left(ret, Len(ret) - 1)
        If ret <> "" Then Return ret Else Return "Any file|*.*;"
    End Function

    ''' <summary>
    ''' Stand-alone documents save only themselves and compile directly. Project documents save the
    ''' whole solution first and always compile a project main file, not necessarily Doc. With
    ''' FullSolution set, the BuildMode preference picks between every project's main file and only
    ''' the main project's.
    ''' </summary>
    Friend Shared Sub CompileFile(ByVal Doc As BaseLanguage, ByVal FullSolution As Boolean)
        If Doc.IsStandAlone Then
            Doc.SaveMe()
            WriteInConsole("Compiling: " & Doc.FileName, True)
            Doc.CompileAndRun()
        Else 'try to compile the project
            StartUp.Padre.SaveSolution()
            Dim main As String

            If FullSolution Then
                If Preferences.Prefs.Page("General").Value("BuildMode", BuilMainProject) = BuilAllsoltion Then
                    'build all projects
                    Dim mainfiles As List(Of String) = StartUp.Padre.DCSolutionExplorer.ListMainFiles
                    If mainfiles IsNot Nothing Then
                        Dim fn As String
                        For Each f As String In mainfiles
                            ' Each listed file is mapped to its project's main file. An empty
                            ' result is skipped silently, and a main file not loaded in
                            ' DocCollection is reported in the console while the remaining
                            ' projects still build.
                            fn = StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(f)
                            If fn <> "" Then
                                Dim l As BaseLanguage = DocCollection.GetFileLoaded(fn)
                                If l IsNot Nothing Then
                                    ' Pre-build commands run to completion before each project's
                                    ' compile starts.
                                    ProcessProjectPreBuildCommands(l.FileName)
                                    WriteInConsole("Compiling: " & l.FileName, True)
                                    l.CompileAndRun()
                                Else
                                    WriteInConsole("The file [" & fn & "] can't be found! Compilation caceled.", True)
                                End If
                            End If
                        Next
                    End If
                Else 'build only main project
                    'find main module of the whole solution
                    main = StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileOfMainProject()

                    ' An empty result means the main project has no entry point, which is reported
                    ' in a message box rather than in the console.
                    If main <> "" Then
                        Dim l As BaseLanguage = DocCollection.GetFileLoaded(main)
                        If l IsNot Nothing Then
                            ProcessProjectPreBuildCommands(l.FileName)
                            WriteInConsole("Compiling: " & l.FileName, True)
                            l.CompileAndRun()
                        Else
                            WriteInConsole("The file [" & main & "] can't be found! Compilation caceled.", True)
                        End If
                    Else
                        MsgBox("The main project of this solution does not have any document entry point. " & _
                        "Select a source code document of this project in the solution explorer, and set it as the project entry point.")
                    End If
                End If
            Else 'only compile the file
                ' Even in single-file mode, the main file of Doc's project is compiled, so
                ' building any file of a project builds that whole project entry.
                main = StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(Doc.FileName)

                If main <> "" Then
                    Dim l As BaseLanguage = DocCollection.GetFileLoaded(main)
                    If l IsNot Nothing Then
                        ProcessProjectPreBuildCommands(l.FileName)
                        WriteInConsole("Compiling: " & l.FileName, True)
                        l.CompileAndRun()
                    Else
                        WriteInConsole("The file [" & main & "] can't be found! Compilation caceled.", True)
                    End If
                Else
                    MsgBox("The selected project does not have a valid entry point. Select a file in the solution explorer " & _
                    "and set it as the project entry point.")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves the project that owns the file; when no project is found, no commands run.
    ''' </summary>
    Public Shared Sub ProcessProjectPreBuildCommands(ByVal FileName As String)
        Dim pr As JungleSolutionExplorer.JiProj = StartUp.Padre.DCSolutionExplorer.Solution.GetJiProj(FileName)
        If pr IsNot Nothing Then ProcessProjectPreBuildCommands(pr)
    End Sub

    Public Shared Sub ProcessProjectPreBuildCommands(ByVal project As JungleSolutionExplorer.JiProj)
        ' The lambdas below capture this flag, and only the ListProcessed handler clears it, which
        ' ends the wait loop.
        Dim running As Boolean
        Dim b As New JungleSolutionExplorer.BatchRunner
        running = True
        ' Standard output and error text from the commands both go to the console unchanged.
        AddHandler b.NewOutput, Sub(ByVal sender As JungleSolutionExplorer.BatchRunner, ByVal e As JungleSolutionExplorer.BatchRunner.BatchEventWithText)
                                    WriteInConsole(e.text, True)
                                End Sub
        AddHandler b.NewError, Sub(ByVal sender As JungleSolutionExplorer.BatchRunner, ByVal e As JungleSolutionExplorer.BatchRunner.BatchEventWithText)
                                   WriteInConsole(e.text, True)
                               End Sub
        AddHandler b.BatchStarted, Sub(ByVal sender As JungleSolutionExplorer.BatchRunner, ByVal e As JungleSolutionExplorer.BatchRunner.BatchEvent)
                                       WriteInConsole("Executing prebuild command: " & e.command.Command & " " & e.command.Parameters, True)
                                   End Sub
        ' An ErrorLevel of 0 is reported as success; any other value is printed, for example
        ' "ERRORLEVEL=1".
        AddHandler b.BatchEnded, Sub(ByVal sender As JungleSolutionExplorer.BatchRunner, ByVal e As JungleSolutionExplorer.BatchRunner.BatchExectionEnded)
                                     If e.ErrorLevel = 0 Then
                                         WriteInConsole("Command execution ended.", True)
                                     Else
                                         WriteInConsole("Error executing command (ERRORLEVEL=" & CStr(e.ErrorLevel) & ")", True)
                                     End If
                                 End Sub
        AddHandler b.ListProcessed, Sub(ByVal sender As JungleSolutionExplorer.BatchRunner, ByVal e As EventArgs)
                                        running = False
                                    End Sub
        AddHandler b.BatchNotStarted, Sub(ByVal sender As JungleSolutionExplorer.BatchRunner, ByVal e As JungleSolutionExplorer.BatchRunner.BatchEventWithText)
                                          WriteInConsole("The command " & e.command.Command & " could not be started. Error: " & e.text, True)
                                      End Sub
        ' AsyncExecute returns before the commands finish; the loop below makes this method block
        ' until ListProcessed fires.
        b.AsyncExecute(project)

        ' DoEvents keeps the UI processing messages while waiting, and the 1 ms sleep keeps the
        ' loop from spinning at full speed.
        While running
            Application.DoEvents()
            Threading.Thread.Sleep(1)
        End While

        'doing this for getting sure the command start or error event could end execution
        WriteInConsole("Pre-build commands where processed", True)
    End Sub

End Class
