Imports System.Drawing
Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' The main form sets shared state (StartUp.Padre, TReader.SyncControl): run with the others that do.
<Collection("TReader.SyncControl")>
Public Class EditorJobsTests

    ''' <summary>Edit > Bookmarks: Jump to next goes to the marked line below the caret, Jump to previous to the one above.</summary>
    <Fact>
    Public Sub JumpToNextAndPreviousBookmarkGoDownAndUpFromTheCaret()
        Dim form = StartForm()
        Try
            Dim ed = OpenMonkey(form, "jobs.monkey", "Strict" & vbLf & "Global a:Int" & vbLf & vbLf & vbLf & "Global b:Int" & vbLf & "Global c:Int" & vbLf).EditorControl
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

    ''' <summary>Edit > Find: Find previous after two Find next goes back to the first match; a regex search keeps its case and its spaces.</summary>
    <Fact>
    Public Sub FindPreviousGoesBackAndARegexKeepsItsCaseAndSpaces()
        Dim form = StartForm()
        Try
            Dim doc = OpenMonkey(form, "find.monkey", "foo" & vbLf & "foo" & vbLf & "ab Foo" & vbLf & "a b foo" & vbLf)
            Dim panel = form.DCFindAndReplace
            panel.CmbTextToFind.Text = "foo"
            panel.PerformSearch(True)
            panel.PerformSearch(True)
            panel.PerformSearch(False)
            Assert.Equal(0, doc.EditorControl.Codigo2.Selection.SelectionStart)
            Dim lines = Function(pattern As String, options As QWhale.Editor.TextSource.SearchOptions) SearchManager.GetRanges(doc, pattern, options Or QWhale.Editor.TextSource.SearchOptions.UseRegex).Select(Function(r) r.StartPoint.Y)
            Assert.Equal({2}, lines("Foo", QWhale.Editor.TextSource.SearchOptions.MatchCase))
            Assert.Equal({3}, lines("a b", QWhale.Editor.TextSource.SearchOptions.None))
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>Enter after a "#Rem" line closes the comment block with "#End" below it ('#' is no digit wildcard here).</summary>
    <Fact>
    Public Sub EnterAfterARemLineClosesTheCommentBlock()
        Dim form = StartForm()
        Try
            Dim doc = OpenMonkey(form, "jobs.monkey", "#Rem notes" & vbLf & vbLf)
            doc.EditorControl.View1.Position = New Point(0, 1) ' where Enter left the caret
            Assert.True(doc.PerformCompletionCheck("", "#Rem notes"))
            Assert.Equal("#END", doc.TextSource.Lines(2))
        Finally
            form.Dispose()
        End Try
    End Sub

End Class
