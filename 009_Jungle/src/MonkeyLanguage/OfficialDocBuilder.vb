' Runs the external MakeDocs program on a BackgroundWorker and relays its output to the console.
' BeginBuildDocs starts the worker. DoWork may first need the module framework, which it gets by
' asking the UI thread to build it through CallLoadMonkey, and then it waits for the framework to
' appear. The framework's root module folders reach the tool through the MODPATH environment
' variable, which the child process inherits. DocsBuildCounter is shared and reflects builds in
' progress.
Imports JungleCore

Namespace MonkeyLanguage
Public Class OfficialDocBuilder
    Friend WithEvents Background As New System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Incremented once the tool is found, and decremented on the normal finish and on the
    ''' framework timeout.
    ''' </summary>
    Public Shared DocsBuildCounter As Integer = 0
    Sub BeginBuildDocs()
        ' Only one build can run at a time; a second call while busy throws.
        If Background.IsBusy = True Then Throw New Exception("Background worker still running")
        Background.RunWorkerAsync()
    End Sub
    Private Sub Background_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles Background.DoWork
        Dim buildFile As String = Preferences.MonkeyMakeDocsFile
        If Not IO.File.Exists(buildFile) Then
            WriteInConsole("The MakeDocs utility was not found at " & buildFile, True)
            Exit Sub
        End If
        ' Cleared first so that a run without a module folder does not pass on a MODPATH left by
        ' an earlier run.
        System.Environment.SetEnvironmentVariable("MODPATH", "")
        DocsBuildCounter += 1
        Dim moduleFolder As String = Preferences.Prefs.Page("Monkey").Value("AdditionalModFolder", "")
        ' The stored text, "False" by default, is converted implicitly to Boolean.
        Dim VerboseDocMods As Boolean = Preferences.Prefs.Page("Monkey").Value("VerboseDocMods", "False")
        If moduleFolder <> "" Then
            SelectConsole()
            ' The UI thread builds the framework, and this loop spins for up to 15 seconds until
            ' it appears. If it never appears, the build is abandoned and the counter is rolled
            ' back.
            If MonkeyLanguageDocument.MonkModsFramework Is Nothing Then
                WriteInConsole("Generating Cerberus X database...", True)
                CallLoadMonkey()
                Dim waitTill As Date = Now.AddSeconds(15)
                Do While Now < waitTill And MonkeyLanguageDocument.MonkModsFramework Is Nothing
                Loop
                If MonkeyLanguageDocument.MonkModsFramework Is Nothing Then
                    DocsBuildCounter -= 1
                    Exit Sub
                End If
            End If
            ' Each root folder is followed by ";", so folders a and b give "a;b;".
            Dim modPaths As New Text.StringBuilder
            For Each Item In MonkeyLanguageDocument.MonkModsFramework.RootModuleFolders
                modPaths.Append(Item)
                modPaths.Append(";")
            Next
            System.Environment.SetEnvironmentVariable("MODPATH", modPaths.ToString)
        End If
        Dim docsBuilder As New System.Diagnostics.Process
        docsBuilder.StartInfo.FileName = buildFile
        docsBuilder.StartInfo.WorkingDirectory = UltraStrings.GetFolder(buildFile).Replace("\"c, IO.Path.DirectorySeparatorChar) ' a folder joined with backslashes is none under Mono
        docsBuilder.StartInfo.CreateNoWindow = True
        ' Standard input is redirected but nothing is written to it. Standard error is read
        ' asynchronously so that it is drained independently of standard output.
        docsBuilder.StartInfo.RedirectStandardError = True
        docsBuilder.StartInfo.RedirectStandardInput = True
        docsBuilder.StartInfo.RedirectStandardOutput = True
        docsBuilder.StartInfo.UseShellExecute = False
        docsBuilder.Start()
        docsBuilder.BeginErrorReadLine()
        WriteInConsole("Running MakeDocs...", True)
        Dim allText As New System.Text.StringBuilder
        ' Output lines are batched and flushed roughly every 5 ms. When VerboseDocMods is off, the
        ' batch is simply dropped.
        Dim statusCheck As Date = Now.AddMilliseconds(5)
        While docsBuilder.HasExited = False
            Dim line As String = docsBuilder.StandardOutput.ReadLine
            allText.Append(line)
            allText.Append(vbCrLf)
            If Now > statusCheck Then
                If VerboseDocMods = True Then WriteInConsole(allText.ToString, False)
                allText.Clear()
                statusCheck = Now.AddMilliseconds(5)
            End If
        End While
        ' Whatever the tool wrote before exiting, but that the loop has not read yet, is collected
        ' here so the tail of the output is kept.
        allText.Append(docsBuilder.StandardOutput.ReadToEnd)
        docsBuilder.Dispose()
        If VerboseDocMods = True Then WriteInConsole(allText.ToString, False)
        WriteInConsole("DocMods process done.", True)
        DocsBuildCounter -= 1
    End Sub
    Delegate Sub EmptyDelegate()
    ''' <summary>
    ''' When called from the worker thread, it re-enters itself synchronously on StartUp.Padre's
    ''' thread, so BuildFramework always runs on the UI thread.
    ''' </summary>
    Sub CallLoadMonkey()
        If StartUp.Padre.InvokeRequired Then
            Dim d As New EmptyDelegate(AddressOf CallLoadMonkey)
            StartUp.Padre.Invoke(d)
        Else

            MonkeyLoader.BuildFramework()
        End If
    End Sub

End Class
End Namespace
