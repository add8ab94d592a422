Imports System.Drawing
Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' The main form sets shared state (StartUp.Padre, TReader.SyncControl): run with the others that do.
<Collection("TReader.SyncControl")>
Public Class EditorHintTests

    ''' <summary>Edit > Go to everything: the dialog opens with no Runtime Error (its cue box makes no user32 call that fails here).</summary>
    <Fact>
    Public Sub GoToEverythingOpensWithoutARuntimeError()
        Dim form = Global.Jungle.My.MyProject.Forms.MainForm
        Dim errorShown = False
        Try
            Dim handle = form.Handle
            Preferences.LoadAllPreferences()
            Using dialog As New Tools.GoToAnywhere, watch As New Timer With {.Interval = 20, .Enabled = True}
                ' The program's Runtime Error dialog is modal: the watch notes it and presses Continue.
                AddHandler watch.Tick, Sub()
                                           For Each shown In Application.OpenForms.OfType(Of JungleCore.ExceptionForm)().ToList()
                                               errorShown = True
                                               shown.HasToContinue = True
                                               shown.Close()
                                           Next
                                       End Sub
                dialog.Show()
            End Using
            Assert.False(errorShown)
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>Edit > Folding > Create foldable region: the '#Region ... '#EndRegion lines it writes fold.</summary>
    <Fact>
    Public Sub CreateFoldableRegionFoldsTheSelectedLines()
        Dim form = StartForm()
        Try
            Dim doc = OpenMonkey(form, "hint.monkey", "Strict" & vbLf & "Global a:Int" & vbLf & "Global b:Int" & vbLf)
            Dim ed = doc.EditorControl.Codigo2
            ed.Position = New Point(0, 1) ' on "Global a:Int": the job takes the caret's whole line
            doc.EV_CreateFoldingRegion()
            ed.Outlining.OutlineText()
            Assert.StartsWith("'#Region", ed.Lines(1))
            ed.Outlining.Collapse(1)
            Assert.False(ed.Outlining.IsVisible(New Point(0, 2))) ' the region's body is folded away
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>Typing "Add(" after a function of the document shows the parameter hint of Add.</summary>
    <Fact>
    Public Sub TypingANameAndBracketShowsItsParameterHint()
        Dim form = StartForm()
        Try
            Dim doc = OpenMonkey(form, "hint.monkey", "Function Add:Int(a:Int, b:Int)" & vbLf & "  Return a + b" & vbLf & "End" & vbLf &
                                 "Function Main:Int()" & vbLf & "  Add(" & vbLf & "  Return 0" & vbLf & "End" & vbLf)
            doc.InternalDefs() ' the parse that follows an edit
            Dim ed = doc.EditorControl.Codigo2
            ed.Position = New Point(6, 4) ' after "Add(", where the key left the caret
            doc.ShowParamHint()
            Assert.True(ed.CodeCompletionHint.IsVisible)
            Assert.Equal("Add", ed.CodeCompletionHint.Provider.GetColumnText(0, 0))
            ' A bracket inside a string before the caret: the hint is still that of Add.
            ed.CodeCompletionHint.Close(False)
            doc.TextSource.Text = doc.TextSource.Text.Replace("  Add(", "  Add(1, ""x)")
            ed.Position = New Point(12, 4)
            doc.ShowParamHint()
            Assert.True(ed.CodeCompletionHint.IsVisible)
        Finally
            form.Dispose()
        End Try
    End Sub

End Class
