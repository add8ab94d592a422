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
