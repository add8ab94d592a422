Imports Jungle
Imports Jungle.MonkeyLanguage
Imports Xunit

' The main form sets shared state (StartUp.Padre, TReader.SyncControl): run with the others that do.
<Collection("TReader.SyncControl")>
Public Class DocumentJobsTests

    ''' <summary>File > New temporary file opens the new untitled file as a Monkey document in an editor.</summary>
    <Fact>
    Public Sub NewTemporaryFileOpensAsAMonkeyDocument()
        Dim form = StartForm()
        Try
            Preferences.Prefs.Page("Monkey").Value("ShowTemplatesMenuOnTempFiles", True) = "False" ' the picker is a modal dialog
            Dim before = DocCollection.Files.ToList()
            form.MnuNewTemporaryMonkey.PerformActivate()
            Dim doc = DocCollection.Files.Except(before).Single()
            Assert.IsType(Of MonkeyLanguageDocument)(doc)
            Assert.Matches("untitled_\d+\.cxs$", doc.FileName)
            Assert.True(doc.EditorOpen)
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>File > Close document on a modified stand-alone document, answered Cancel, keeps it open with its edits.</summary>
    <Fact>
    Public Sub CancelOnTheSavePromptKeepsTheDocumentOpen()
        Dim form = StartForm()
        Try
            Dim doc = OpenMonkey(form, "doc.monkey", "Strict" & vbLf)
            doc.TextSource.Text = "Strict" & vbLf & "Global a:Int" & vbLf
            doc.TextSource.Modified = True
            AnswerModals(DialogResult.Cancel, True) ' the user answers Cancel on the save prompt
            form.MnuCloseDoc.PerformActivate()
            Assert.True(doc.EditorOpen)
            Assert.Contains(doc, DocCollection.Files)
            Assert.Equal("Global a:Int", doc.EditorControl.View1.Source.Lines(1))
        Finally
            form.Dispose()
        End Try
    End Sub

    ''' <summary>Monkey > Generate documentation for current file writes the page of a file with #rem header and summary blocks.</summary>
    <Fact>
    Public Sub GenerateDocumentationForCurrentFileWritesItsPage()
        Dim form = StartForm()
        Try
            Dim doc = OpenMonkey(form, "doc.monkey", "#rem" & vbLf & "header: Small helpers." & vbLf & "#end" & vbLf & vbLf &
                                       "#rem" & vbLf & "summary: Returns twice the number." & vbLf & "#end" & vbLf &
                                       "Function Twice:Int(n:Int)" & vbLf & "    Return n * 2" & vbLf & "End" & vbLf)
            ' The runner shadow-copies Jungle.exe (AppPath) away from the build folder, where the build put what it ships beside it.
            For Each shipped In {"style.css", "docs.html"}
                IO.File.Copy(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, shipped), IO.Path.Combine(StartUp.AppPath(), shipped), True)
            Next
            Dim menu = DirectCast(form.MainMenu.Items(4), TD.SandBar.MenuBarItem)
            menu.Items.OfType(Of TD.SandBar.MenuButtonItem).First(Function(i) i.Text = "Generate documentation for current file").PerformActivate()
            Dim page = IO.Path.Combine(IO.Path.GetDirectoryName(doc.FileName), ".docs", "doc.monkey.html")
            Assert.Contains("Returns twice the number.", IO.File.ReadAllText(page))
            Assert.True(IO.File.Exists(IO.Path.Combine(IO.Path.GetDirectoryName(page), "style.css")))
        Finally
            form.Dispose()
        End Try
    End Sub

End Class
