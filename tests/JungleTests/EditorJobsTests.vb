Imports System.Drawing
Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' The main form sets shared state (StartUp.Padre, TReader.SyncControl): run with the others that do.
<Collection("TReader.SyncControl")>
Public Class EditorJobsTests

    ''' <summary>A Monkey file opened in an editor of the program's main form, as File > Open does.</summary>
    Private Shared Function OpenMonkey(form As MainForm, text As String) As MonkeyLanguageDocument
        Dim file = IO.Path.Combine(IO.Path.GetTempPath(), "editorjobs", Guid.NewGuid().ToString("N") & ".monkey")
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(file))
        IO.File.WriteAllText(file, text)
        Dim handle = form.Handle
        Dim sdk = AppDomain.CurrentDomain.BaseDirectory
        While Not IO.Directory.Exists(IO.Path.Combine(sdk, "stubs", "monkey", "bin"))
            sdk = IO.Path.GetDirectoryName(sdk.TrimEnd(IO.Path.DirectorySeparatorChar))
        End While
        Preferences.LoadAllPreferences()
        Preferences.Prefs.Page("Monkey").Value("MONKEYFOLDER", "") = IO.Path.Combine(sdk, "stubs", "monkey")
        LanguagesManager.InitAndRegisterLanguages()
        MonkeyLoader.FirstLoadAttempted = True ' as when the background load at start has ended
        Dim doc = DirectCast(DocCollection.LoadAFile(file, True), MonkeyLanguageDocument)
        doc.EditorOpen = True
        form.CurrentEditor = doc.EditorControl ' as when its tab is entered
        Return doc
    End Function

    ''' <summary>Edit > Bookmarks: Jump to next goes to the marked line below the caret, Jump to previous to the one above.</summary>
    <Fact>
    Public Sub JumpToNextAndPreviousBookmarkGoDownAndUpFromTheCaret()
        Dim form = Global.Jungle.My.MyProject.Forms.MainForm
        Try
            Dim ed = OpenMonkey(form, "Strict" & vbLf & "Global a:Int" & vbLf & vbLf & vbLf & "Global b:Int" & vbLf & "Global c:Int" & vbLf).EditorControl
            For Each line In {1, 4}
                ed.View1.Position = New Point(0, line)
                ed.ToggleBookmark()
            Next
            ed.View1.Position = New Point(0, 2)
            ed.GotoNextBookmark()
            Assert.Equal(4, ed.View1.Position.Y)
            ed.GotoPreviousBookmark()
            Assert.Equal(1, ed.View1.Position.Y)
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>Enter after a "#Rem" line closes the comment block with "#End" below it ('#' is no digit wildcard here).</summary>
    <Fact>
    Public Sub EnterAfterARemLineClosesTheCommentBlock()
        Dim form = Global.Jungle.My.MyProject.Forms.MainForm
        Try
            Dim doc = OpenMonkey(form, "#Rem notes" & vbLf & vbLf)
            doc.EditorControl.View1.Position = New Point(0, 1) ' where Enter left the caret
            Assert.True(doc.PerformCompletionCheck("", "#Rem notes"))
            Assert.Equal("#END", doc.TextSource.Lines(2))
        Finally
            form.Dispose()
        End Try
    End Sub

End Class
