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
            ' Saved after another document opened, it comes first among the recent documents again.
            OpenMonkey(form, "other.monkey", "")
            doc.SaveMe()
            Assert.Equal(doc.FileName, DocCollection.RecentDocuments.FirstItem)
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

    ''' <summary>File > Print > Print preview, Print document, Print preview (with the README's PDF printer): each preview
    ''' lays the page out for the preview and the print sends it to the printer, a PDF, whatever came before.</summary>
    <Fact>
    Public Sub PreviewAndPrintEachDoTheirJobInAnyOrder()
        Dim form = StartForm()
        Dim T As New Timer With {.Interval = 50}
        Try
            Dim printing = OpenMonkey(form, "print.monkey", "Function Main:Int()" & vbLf & "    Return 0" & vbLf & "End" & vbLf).EditorControl.Codigo2.Printing
            Dim pages As New List(Of Boolean), seen = 0, ticks = 0 ' each page laid out: for the preview (True) or the printer
            AddHandler printing.PrintDocument.PrintPage, Sub(s, e) pages.Add(printing.PrintDocument.PrintController.IsPreview)
            AddHandler T.Tick, Sub()
                                   Dim F = Application.OpenForms.OfType(Of Form).LastOrDefault(Function(x) x.Modal) ' the topmost
                                   If TypeOf F Is PrintPreviewDialog Then
                                       ticks += 1
                                       If pages.Count > seen OrElse ticks > 100 Then F.Close() : ticks = 0 ' once it has its page (none in 5 s: no printer)
                                   ElseIf F IsNot Nothing Then
                                       F.AcceptButton.PerformClick() ' OK on the print dialog (or a message)
                                   End If
                               End Sub
            T.Start()
            Dim pdfs = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF") ' where the PDF printer puts its jobs
            Dim before = If(IO.Directory.Exists(pdfs), IO.Directory.GetFiles(pdfs).Length, 0)
            form.MnuPrintPreview.PerformActivate() : seen = pages.Count
            form.MnuPrintDocument.PerformActivate() : seen = pages.Count
            form.MnuPrintPreview.PerformActivate()
            Assert.Equal({True, False, True}, pages)
            Pump(30000, Function() IO.Directory.Exists(pdfs) AndAlso IO.Directory.GetFiles(pdfs).Length > before)
            Assert.Equal(before + 1, IO.Directory.GetFiles(pdfs).Length)
        Finally
            T.Dispose()
            form.Dispose()
        End Try
    End Sub

End Class
