' Connects the solution explorer's events to the documents loaded in the IDE, keeping
' DocCollection, the document tree and any open editor in step with files that are renamed, moved,
' deleted, shown or detached. Renames and moves follow one pattern: take the document out of the
' collection or tree, change its FileName, save it under the new path, delete the old file only
' once the new one exists, then reload or rebuild its definitions. Closing a solution marks its
' documents stand-alone, closes their editors, frees them and then clears the solution. The three
' compiler combos each rebuild a CompilerConfiguration with one field changed, on the solution's
' main file or on the stand-alone document.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports JungleCore.UltraStrings
Imports JungleSolutionExplorer
Imports JungleIde.TemplatingSystem

Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#Region "     Localizable "


#End Region


#End Region

    ''' <summary>
    ''' Handles a file rename in four cases, chosen by whether the new extension has a language
    ''' manager (NewDoc) and whether the old file is loaded (oldhandle). An unloaded file is copied
    ''' and the old copy deleted. A loaded file is detached, renamed and saved. Where a language
    ''' exists it is reloaded, and an open editor is handed over to the new document. Every path
    ''' except the first early Return ends with the tree sort and the rename notifications.
    ''' </summary>
    Private Sub DCSolutionExplorer_NotifyRenameFile(ByVal OldName As String, ByVal NewName As String, ByVal StandAlone As Boolean) Handles DCSolutionExplorer.NotifyRenameFile
        Dim ext As String

        ' Keeps only the text after the last dot. For example "C:\src\game.monkey" becomes
        ' "monkey", and "a.b.c" goes "b.c" then "c". A name with no dot is left whole.
        ext = NewName
        Do While InStr(ext, ".") > 0
            ext = Mid(ext, InStr(ext, ".") + 1)
        Loop

        Dim NewDoc As BaseLanguage = LanguagesManager.CreateDocManagerForExtension(ext)
        Dim oldhandle As BaseLanguage = DocCollection.GetFileLoaded(OldName)
        If oldhandle IsNot Nothing Then
            ' The old document's resources are cleared before any branch, so every later branch
            ' works with a document that has already released them.
            oldhandle.ClearResources()
        End If
        If NewDoc Is Nothing Then
            If oldhandle Is Nothing Then
                ' file was not loaded inside the Ide, so no document instances are present.
                If IO.File.Exists(OldName) Then
                    ' The copy comes first and the delete second, so the file's contents exist
                    ' under one of the two names at every step.
                    IO.File.Copy(OldName, NewName)
                End If


                Try
                    ' When StrEquals reports the names as equal, the file is not deleted. This
                    ' keeps a rename to the same name from destroying the only copy. Delete errors
                    ' are ignored.
                    If Not StrEquals(OldName, NewName, -1) AndAlso
                      IO.File.Exists(OldName) Then
                        Kill(OldName)
                    End If
                Catch : End Try
                Return
            Else
                'apago portes...

                DocCollection.Files.Remove(oldhandle)
                ' The new extension has no language, so the document leaves the collection and
                ' tree, takes the new name and is written there.
                DcSuperTree1.RemoveDocument(oldhandle)
                oldhandle.FileName = NewName
                oldhandle.SaveMe("")
                If oldhandle.EditorOpen Then
                    ' The document is flagged stand-alone before its editor is closed, because it
                    ' is no longer in DocCollection.Files.
                    oldhandle.IsStandAlone = True
                    oldhandle.EditorControl.Close()
                End If
                Try
                    ' Here the old file is deleted only if the save produced NewName, so a failed
                    ' save keeps the original.
                    If Not StrEquals(OldName, NewName, -1) AndAlso IO.File.Exists(NewName) Then
                        Kill(OldName)
                    End If
                Catch
                End Try
                oldhandle.SaveMe("")
            End If
        Else
            If oldhandle Is Nothing Then
                If IO.File.Exists(OldName) Then
                    IO.File.Copy(OldName, NewName)
                End If
                Try
                    If Not StrEquals(OldName, NewName, -1) And IO.File.Exists(OldName) Then
                        Kill(OldName)
                    End If
                Catch : End Try
                If Not StandAlone Then
                    NewDoc = DocCollection.LoadAFile(NewName, StandAlone)
                End If
                If NewDoc IsNot Nothing Then
                    StartUp.Padre.DcSuperTree1.NotifyChanges(NewDoc)
                    NewDoc.InternalDefs()
                End If
            Else

                ' With an open editor, the old document is saved under both names, reloaded as
                ' NewDoc, and the live editor and text buffer are moved across. The open tab
                ' therefore keeps its text and cursor while now belonging to the reloaded
                ' document.
                If oldhandle.EditorOpen Then
                    oldhandle.SaveMe("")
                    ' Resets the check marker to BaseLanguage.BaseCheck before the document's name
                    ' changes.
                    oldhandle.LastFileCheck = BaseLanguage.BaseCheck
                    'portem els ninots..
                    DocCollection.Files.Remove(oldhandle)
                    DcSuperTree1.RemoveDocument(oldhandle)

                    oldhandle.FileName = NewName
                    oldhandle.SaveMe("")
                    Try
                        If Not StrEquals(OldName, NewName, -1) And IO.File.Exists(OldName) AndAlso IO.File.Exists(NewName) Then
                            Kill(OldName)
                        End If
                    Catch : End Try
                    NewDoc = DocCollection.LoadAFile(NewName, StandAlone)
                    If NewDoc IsNot Nothing Then
                        NewDoc.SaveMe("")
                        ' The editor control and its document must point at each other. Both
                        ' assignments are needed so edits reach NewDoc's TextSource.
                        NewDoc.EditorControl = oldhandle.EditorControl
                        NewDoc.TextSource = oldhandle.TextSource
                        NewDoc.EditorControl.Document = NewDoc
                        NewDoc.InternalDefs()
                        ' Compiler settings carry over only when both documents use the same
                        ' parser name. Otherwise NewDoc keeps what LoadAFile gave it.
                        If oldhandle.ParserName = NewDoc.ParserName Then

                            NewDoc.CompilerConfiguration = oldhandle.CompilerConfiguration

                        End If

                        ColorSchemaEditor.ApplyColors(NewDoc)
                    End If
                    ' Drops the old document's link to the editor now owned by NewDoc.
                    oldhandle.EditorControl = Nothing
                Else
                    ' Same sequence as the open-editor branch, without the editor handover.
                    oldhandle.SaveMe("")
                    DocCollection.Files.Remove(oldhandle)
                    DcSuperTree1.RemoveDocument(oldhandle)

                    oldhandle.FileName = NewName
                    oldhandle.SaveMe("")
                    Try
                        If Not StrEquals(OldName, NewName, -1) And IO.File.Exists(OldName) AndAlso IO.File.Exists(NewName) Then
                            Kill(OldName)
                        End If
                    Catch : End Try
                    NewDoc = DocCollection.LoadAFile(NewName, StandAlone)
                    If NewDoc IsNot Nothing Then
                        NewDoc.SaveMe("")
                        If oldhandle.ParserName = NewDoc.ParserName Then
                            NewDoc.CompilerConfiguration = oldhandle.CompilerConfiguration
                        End If
                        NewDoc.InternalDefs()
                    End If
                End If
            End If
        End If

        ' Re-sorts the tree so the renamed entry moves to its sorted position.
        StartUp.Padre.DcSuperTree1.SuperTreeViewer1.GetMainNode.Sort()
        ' Looks the document up again by NewName, so the rename event reaches whichever document
        ' ended up loaded under that path, in any branch.
        Dim NewDoc2 As BaseLanguage = DocCollection.GetFileLoaded(NewName)
        If NewDoc2 IsNot Nothing Then
            NewDoc2.Ev_FileHasBeenRenamed()
        End If
        ' Updates Jumps entries from the old path to the new one.
        Jumps.FileRenamed(OldName, NewName)
    End Sub

#Region "Documents loading"

#End Region


    Private Sub DCSolutionExplorer_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles DCSolutionExplorer.PreviewKeyDown
    End Sub

    Private Sub DCSolutionExplorer_ProjectSaved(ByVal Filename As String) Handles DCSolutionExplorer.ProjectSaved
        StartUp.WriteInConsole("[" & GetShortFileName(Filename) & "] has been saved to disk.", True)
    End Sub

    ''' <summary>
    ''' Uses the active code editor's compiler target and reorganizes its compiler. It does nothing
    ''' when no editor is active or no target is found.
    ''' </summary>
    Friend Sub RefreshCompilerToolbar() Handles DCSolutionExplorer.RefreshCompiler

        Dim Handle As EditorControl = GetCodeControl()
        If Handle IsNot Nothing Then
            Dim C As BaseLanguage = Handle.Document.GetCompilerTarget()
            If C IsNot Nothing Then
                C.OrganizeCompiler()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Overload for a known document. A Nothing argument is ignored.
    ''' </summary>
    Friend Sub RefreshCompilerToolbar(ByVal BL As BaseLanguage)
        If BL Is Nothing = False Then
            BL.OrganizeCompiler()
        End If
    End Sub

    ''' <summary>
    ''' Before the explorer deletes a file, the loaded document is detached. Modified is cleared so
    ''' its pending changes are discarded, and its editor is closed before FreeDocument releases it.
    ''' </summary>
    Private Sub DCSolutionExplorer_RequestBeforeDeleteFile(ByVal Filename As String) Handles DCSolutionExplorer.RequestBeforeDeleteFile
        Dim Handle As BaseLanguage = DocCollection.GetFileLoaded(Filename)
        If Handle IsNot Nothing Then
            Handle.IsStandAlone = True
            Handle.TextSource.Modified = False
            If Handle.EditorOpen Then
                Handle.EditorOpen = False
            End If
            DocCollection.FreeDocument(Handle)
        End If
    End Sub

    Private Sub DCSolutionExplorer_RequestCreateNewFileFillMenu(ByVal treenode As JungleSuperTree.SuperTreeNode) Handles DCSolutionExplorer.RequestCreateNewFileFillMenu
        ' The submenu is cleared and refilled from the templates on every request, so it never
        ' shows stale or duplicated entries.
        treenode.Nodes.Clear()
        treenode.Nodes.AddRange(TemplatesAPI.GetDocumentsTemplateNodeList(True).Nodes)
    End Sub

    Private Sub DCSolutionExplorer_RequestDirectCloseSolutionFiles() Handles DCSolutionExplorer.RequestDirectCloseSolutionFiles
        Me.CloseSolution()
    End Sub

    Private Sub DCSolutionExplorer_RequestFillCompilerOptions(ByVal Ev As JungleSolutionExplorer.CompilerOptionsRequester) Handles DCSolutionExplorer.RequestFillCompilerOptions
        ' Ev.CompilerOptions is left untouched when the file is not loaded.
        Dim handle As BaseLanguage = DocCollection.GetFileLoaded(Ev.Filename)
        If handle IsNot Nothing Then
            Ev.CompilerOptions = handle.CompilerConfiguration

        End If
    End Sub

    Private Sub DCSolutionExplorer_RequestFillDoc(ByVal Doc As JungleSolutionExplorer.Document) Handles DCSolutionExplorer.RequestFillDoc
        DocCollection.FillDocObject(Doc)
    End Sub

    Private Sub DCSolutionExplorer_RequestFolderNameChanged(ByVal OldName As String, ByVal NewName As String) Handles DCSolutionExplorer.RequestFolderNameChanged
        For Each file As BaseLanguage In DocCollection.Files
            ' Prefix replacement on each loaded path. For example, renaming "C:\p\src" to
            ' "C:\p\lib" turns "C:\p\src\a.monkey" into "C:\p\lib" & Mid(path, 9) =
            ' "C:\p\lib\a.monkey".
            If Begins(file.FileName, OldName) Then
                file.FileName = NewName & Mid(file.FileName, Len(OldName) + 1)
            End If
        Next
    End Sub

    Private Sub DCSolutionExplorer_RequestInternalDefs(ByVal doc As JungleSolutionExplorer.Document) Handles DCSolutionExplorer.RequestInternalDefs
        Dim handle As BaseLanguage = DocCollection.GetFileLoaded(doc.Filename)
        If handle IsNot Nothing Then
            handle.InternalDefs()
        End If
    End Sub


    Private Sub DCSolutionExplorer_RequestLoadFile(ByVal Doc As JungleSolutionExplorer.Document, ByRef CancelLoad As Boolean) Handles DCSolutionExplorer.RequestLoadFile
        ' Tries to load the file as a solution member first. The warning branch below runs only
        ' when that returned Nothing for an existing file.
        Dim handle As BaseLanguage = DocCollection.LoadAFile(Doc.Filename, False)
        If handle Is Nothing And IO.File.Exists(Doc.Filename) Then
            Dim ext As String

            ext = GetShortFileName(Doc.Filename)
            Do While InStr(ext, ".") <> 0
                ext = Mid(ext, InStr(ext, ".") + 1)
            Loop

            ' A file with a known language that still failed to load is reported when it is
            ' already loaded as a solution member. The warning is skipped when the existing copy
            ' is stand-alone.
            If LanguagesManager.CreateDocManagerForExtension(ext) IsNot Nothing Then
                handle = DocCollection.GetFileLoaded(Doc.Filename)
                If handle IsNot Nothing Then
                    If handle.IsStandAlone = False Then
                        StartUp.WriteInConsole("WARNING: Document " & Doc.Filename _
                                       & " was already loaded. Can't load the same document twice!", True)
                    End If
                End If
            End If
        End If


        ' Whatever document is now loaded under this path becomes a solution member, including a
        ' copy that was opened stand-alone earlier.
        handle = DocCollection.GetFileLoaded(Doc.Filename)
        If handle IsNot Nothing Then
            If handle.IsStandAlone Then
                handle.IsStandAlone = False
            End If
        End If

        DocCollection.SetDocumentProperties(Doc)
        If Doc.DocumentOpen Then
            SolutionLoadedDocs += 1
            ' On every 25th opened document (25, 50, 75…) loading pauses on the GC wait calls
            ' before continuing.
            If (SolutionLoadedDocs Mod 25 = 0) Then
                System.GC.WaitForFullGCApproach()
                System.GC.WaitForFullGCComplete()
                System.GC.WaitForPendingFinalizers()
            End If
        End If
    End Sub

    Private Sub DCSolutionExplorer_RequestMakeStandAlone(ByVal Filename As String) Handles DCSolutionExplorer.RequestMakeStandAlone
        Dim handle As BaseLanguage = DocCollection.GetFileLoaded(Filename)
        If handle IsNot Nothing Then
            If handle.IsStandAlone = False Then
                ' A document with an open editor only loses its solution membership and stays
                ' open. Otherwise the user may save pending changes, and the document is then
                ' released and removed from the collection.
                If handle.EditorOpen = True Then
                    handle.IsStandAlone = True
                Else
                    If handle.TextSource.Modified Then
                        If MsgBox("Save the changes to " + Filename + " before removing it from the solution?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.Yes Then
                            handle.SaveMe("")
                        End If
                    End If
                    handle.ClearResources()
                    DocCollection.Files.Remove(handle)
                End If
            End If
        End If
    End Sub

    Private Sub DCSolutionExplorer_RequestSaveDocMoved(ByVal oldfilename As String, ByVal newfilename As String) Handles DCSolutionExplorer.RequestSaveDocMoved
        Dim handle As BaseLanguage = DocCollection.GetFileLoaded(oldfilename)

        ' An unloaded file is copied, then the new file is opened for input before the old one is
        ' deleted. The delete shares that Try, so it happens only if the copy can be opened. Every
        ' failure leaves the files as they are.
        If handle Is Nothing Then
            Try
                File.Copy(oldfilename, newfilename)

                If oldfilename.ToLowerInvariant() <> newfilename Then
                    Dim handle2 As Integer = FreeFile()
                    Try
                        FileOpen(handle2, newfilename, OpenMode.Input, OpenAccess.[Default], OpenShare.Default, -1)
                        Kill(oldfilename)
                    Catch
                    End Try
                    Try
                        ' Runs in its own Try so the file number is released even when the open or
                        ' delete failed.
                        FileClose(handle2)
                    Catch
                    End Try
                End If
            Catch
            End Try
            Return

        End If


        ' A loaded document is taken out of the tree, renamed and saved at the new path. The old
        ' file is removed only after the new one exists.
        DcSuperTree1.RemoveDocument(handle)
        handle.FileName = newfilename
        Try
            handle.SaveMe("")
        Catch
        End Try
        If File.Exists(newfilename) AndAlso Not StrEquals(oldfilename, newfilename, -1) Then
            Try
                Kill(oldfilename)
            Catch ex As Exception
            End Try
        End If

        ' A second save is tried when the first left no file at the new path.
        If Not File.Exists(newfilename) Then
            Try
                handle.SaveMe("")
            Catch
            End Try
        End If

        handle.InternalDefs()

        ' When the moved file was its solution's main file, every Monkey document in the solution
        ' rebuilds its definitions. Stand-alone ones are skipped.
        If DCSolutionExplorer.Solution.GetMainFileFromFileName(oldfilename) = oldfilename Then
            For Each l As BaseLanguage In DocCollection.Files
                Dim monkeydoc As Jungle.MonkeyLanguage.MonkeyLanguageDocument = TryCast(l, Jungle.MonkeyLanguage.MonkeyLanguageDocument)
                If monkeydoc IsNot Nothing AndAlso Not monkeydoc.IsStandAlone Then
                    monkeydoc.InternalDefs()
                End If
            Next
        End If


    End Sub

    ''' <summary>
    ''' Request To save the solution.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DCSolutionExplorer_RequestSaveSolution() Handles DCSolutionExplorer.RequestSaveSolution
        SaveSolution()
    End Sub

    Private Sub DCSolutionExplorer_RequestSetCompilerConfiguration(ByVal Doc As JungleSolutionExplorer.Document, ByVal CompilerConfig As JungleSolutionExplorer.CompilerConfiguration) Handles DCSolutionExplorer.RequestSetCompilerConfiguration
        Dim handle As BaseLanguage = DocCollection.GetFileLoaded(Doc.Filename)
        If handle IsNot Nothing Then
            handle.CompilerConfiguration = CompilerConfig
        End If
    End Sub


    ''' <summary>
    ''' Shows a file. The first loaded match has its editor opened, or brought up again with Open if
    ''' it is already open. An unloaded stand-alone file is loaded stand-alone. Anything else,
    ''' including a failed stand-alone load, is launched through the shell's default program.
    ''' </summary>
    Private Sub DCSolutionExplorer_RequestShowFile(ByVal Filename As String, ByVal IsStandAlone As Boolean) Handles DCSolutionExplorer.RequestShowFile
        For Each l As BaseLanguage In DocCollection.Files
            ' Case-sensitive match, whichever separator each name has; the first loaded document with this name is shown.
            If ProcessFileModifiers(l.FileName) = ProcessFileModifiers(Filename) Then
                If Not l.EditorOpen Then
                    Try
                        l.EditorOpen = True

                    Catch
                    End Try
                Else
                    Try
                        l.EditorControl.Open()
                    Catch
                    End Try
                End If
                Return
            End If
        Next

        If IsStandAlone Then
            Dim l As BaseLanguage = DocCollection.LoadAFile(Filename, True)
            If l IsNot Nothing Then
                Try
                    l.EditorOpen = True
                Catch
                    GoTo carregapredeterminada
                End Try
            Else
                GoTo carregapredeterminada
            End If
        Else
carregapredeterminada:
            ' Starting a Process on the file name hands it to the shell's associated program. Only
            ' Win32Exception, such as a file with no associated program, is reported to the user;
            ' any other error propagates.
            Dim Proc As New Process()
            Proc.StartInfo.FileName = Filename
            Try
                Proc.Start()
            Catch ex As System.ComponentModel.Win32Exception
                MsgBox("File could not be opened." + vbCr + ex.Message)
            Catch ex As Exception
                Throw
            End Try
        End If

    End Sub

    Private Sub DCSolutionExplorer_RequestToolbarSkin(ByVal Barra As TD.SandBar.ToolBar) Handles DCSolutionExplorer.RequestToolbarSkin
        Barra.Renderer = StartUp.Padre.ToolbarEngine.Renderer
    End Sub

    Private Sub MnuCloseSolution_click() Handles MnuCloseSolution.Activate
        ' Closing is refused while a solution is loading. After that, Yes saves then closes, No
        ' closes without saving, and Cancel keeps the solution open.
        If DCSolutionExplorer.Solution.LoadingSolution Then
            JungleCore.IOUtils.Msg("can't close a solution while it's being loaded.")
            Return
        End If
        If SolutionHasChanges() Then
            Dim resp As MsgBoxResult = MsgBox("Save changes to " & GetShortFileName(StartUp.Padre.DCSolutionExplorer.Solution.SolutionFilename) & " before closing it?", MsgBoxStyle.YesNoCancel)

            If resp = MsgBoxResult.Yes Then
                SaveSolution()
            ElseIf resp = MsgBoxResult.Cancel Then
                Return
            End If

            CloseSolution()

        Else
            CloseSolution()
        End If
    End Sub

    Sub SaveSolution()
        ' Saves only the modified documents, then writes the solution file itself.
        For Each Doc As BaseLanguage In DocCollection.Files
            If Doc.TextSource.Modified Then
                Doc.SaveMe("")
            End If
        Next
        DCSolutionExplorer.Solution.SaveSolution()
    End Sub

    ''' <summary>
    ''' Frees all the resources of the current Solution
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub CloseSolution()
        ' Set everything to stand alone
        Dim EditorClose As New List(Of BaseLanguage)
        ' First pass: solution members are flagged stand-alone and their Modified flag is cleared,
        ' which discards unsaved edits. Callers wanting them kept call SaveSolution first.
        ' Stand-alone documents are left loaded.
        For Each FileHandle As BaseLanguage In DocCollection.Files
            If FileHandle.IsStandAlone = False Then
                FileHandle.IsStandAlone = True
                FileHandle.TextSource.Modified = False
                EditorClose.Add(FileHandle)
            End If
        Next
        'Close the editor control of the files that have a code editor opened.
        For Each FileHandle As BaseLanguage In EditorClose
            If FileHandle.EditorOpen Then
                FileHandle.EditorOpen = False
            End If

            ' Closing an editor may already have removed the document, so it is cleared and
            ' removed only if the collection still holds it.
            If DocCollection.Files.Contains(FileHandle) Then
                FileHandle.ClearResources()

                DocCollection.Files.Remove(FileHandle)
                DcSuperTree1.RemoveDocument(FileHandle)
            End If

        Next
        For Each DC As TD.SandDock.DockControl In DockingEngine.GetDockControls()
            ' Project settings panels are set to dispose on close, so none survive into the next
            ' solution.
            If DC.Controls.Count = 1 AndAlso TypeOf DC.Controls(0) Is ProjectSettings Then
                DC.CloseAction = TD.SandDock.DockControlCloseAction.Dispose
                DC.Close()
            End If
        Next

        StartUp.Padre.DCSolutionExplorer.Solution.ClearAll()
    End Sub


    Private Sub RequestLoadASolution() Handles MnuLoadsolution.Activate, TBOpenSolution.Activate
        If DCSolutionExplorer.Solution.LoadingSolution Then
            MsgBox("Can't load a solution while another solution is being loaded.")
            Return
        End If

        ' Runs the close flow first. If a solution is still loaded afterwards, the user cancelled
        ' and nothing is opened.
        MnuCloseSolution_click()
        If StartUp.Padre.DCSolutionExplorer.SolutionLoaded Then
            Return
        End If

        Dim Dialog As New OpenFileDialog
        Dialog.Title = "Open a Jungle Ide solution"
        Dialog.Filter = "Jungle solution|*.jungle"
        Dialog.AutoUpgradeEnabled = True
        Dialog.ShowDialog()


        ' An empty FileName means the dialog was dismissed. Errors from LoadSolution are
        ' swallowed.
        If Dialog.FileName = "" Then
            Return
        End If
        Try
            LoadSolution(Dialog.FileName)
        Catch ex As Exception
        End Try

    End Sub


    Private Sub DCSolutionExplorer_ShowSetTargetDialog(ByVal mainfilename As String) Handles DCSolutionExplorer.ShowSetTargetDialog
        Dim handle As BaseLanguage = DocCollection.GetFileLoaded(mainfilename)
        If handle IsNot Nothing Then
            handle.ShowSetTarget()
        End If
    End Sub


    Private Sub DCSolutionExplorer_SolutionSaved() Handles DCSolutionExplorer.SolutionSaved
        StartUp.WriteInConsole("[" & GetShortFileName(DCSolutionExplorer.Solution.SolutionFilename) & "] has been saved to disk.", True)
        ' After a save, the layout is stored with the solution file and the path is added to the
        ' recent solutions list.
        SolutionLayout.SaveLayout(DCSolutionExplorer.Solution.SolutionFilename)
        DocCollection.RecentSolutions().AddItem(DCSolutionExplorer.Solution.SolutionFilename)
    End Sub


    Private Sub MnuViewCompilerConfiguration_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuViewCompilerConfiguration.Activate
        If StartUp.Padre.CompilerToolbar.IsOpen Then
            StartUp.Padre.CompilerToolbar.Hide()
        Else
            StartUp.Padre.CompilerToolbar.Show()
        End If
    End Sub


#Region "Compiler toolbar"

    Private WithEvents IntTargetCombo As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Finds who owns the compiler settings: for a solution member, the document of its solution's
    ''' main file; for a stand-alone document, the document itself. If the main file is not loaded,
    ''' nothing changes. The configuration is replaced only when the target text differs, keeping
    ''' Configuration and BuildMode.
    ''' </summary>
    Public Sub CompilerTargetChanged() Handles IntTargetCombo.SelectedIndexChanged
        Dim edit As EditorControl = GetCodeControl()
        If edit IsNot Nothing Then
            If edit.Document.IsStandAlone = False Then  'If it's not standalone it belongs to a solution
                Dim handle As BaseLanguage = DocCollection.GetFileLoaded(DCSolutionExplorer.Solution.GetMainFileFromFileName(edit.Document.FileName))
                If handle Is Nothing Then
                    Return
                End If
                If handle.CompilerConfiguration.TargetName <> IntTargetCombo.Text Then
                    handle.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(IntTargetCombo.Text, handle.CompilerConfiguration.Configuration, handle.CompilerConfiguration.BuildMode)
                End If

            Else
                Dim handle As BaseLanguage = edit.Document
                If handle.CompilerConfiguration.TargetName <> IntTargetCombo.Text Then
                    handle.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(IntTargetCombo.Text, handle.CompilerConfiguration.Configuration, handle.CompilerConfiguration.BuildMode)
                End If
            End If
        End If
        Try
            ' Moves focus from the toolbar container back to CompilerToolbar; failures are
            ' ignored.
            If TypeOf Me.ActiveControl Is TD.SandBar.ToolBarContainer Then
                Me.ActiveControl = CompilerToolbar
            End If
        Catch
        End Try

    End Sub

    Private WithEvents IntConfigCombo As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Same owner lookup as CompilerTargetChanged, but the configuration is always rebuilt with the
    ''' combo's text, keeping TargetName and BuildMode.
    ''' </summary>
    Public Sub CompilerConfigChanged() Handles IntConfigCombo.SelectedIndexChanged
        Dim edit As EditorControl = GetCodeControl()

        If edit IsNot Nothing Then
            If edit.Document.IsStandAlone = False Then  'If it's not standalone it belongs to a solution
                Dim handle As BaseLanguage = DocCollection.GetFileLoaded(DCSolutionExplorer.Solution.GetMainFileFromFileName(edit.Document.FileName))
                If handle Is Nothing Then
                    Return
                End If

                handle.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(handle.CompilerConfiguration.TargetName, IntConfigCombo.Text, handle.CompilerConfiguration.BuildMode)


            Else
                Dim handle As BaseLanguage = edit.Document
                handle.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(handle.CompilerConfiguration.TargetName, IntConfigCombo.Text, handle.CompilerConfiguration.BuildMode)
            End If
        End If
        Try
            If TypeOf Me.ActiveControl Is TD.SandBar.ToolBarContainer Then
                Me.ActiveControl = CompilerToolbar
            End If
        Catch
        End Try

    End Sub


    Private WithEvents IntBuildCombo As System.Windows.Forms.ComboBox
    ''' <summary>
    ''' Same owner lookup again; it always rebuilds the configuration with the combo's build mode,
    ''' keeping TargetName and Configuration.
    ''' </summary>
    Public Sub CompilerBuildChanged() Handles IntBuildCombo.SelectedIndexChanged
        Dim edit As EditorControl = GetCodeControl()

        If edit IsNot Nothing Then
            If edit.Document.IsStandAlone = False Then  'If it's not standalone it belongs to a solution
                Dim handle As BaseLanguage = DocCollection.GetFileLoaded(DCSolutionExplorer.Solution.GetMainFileFromFileName(edit.Document.FileName))
                If handle Is Nothing Then
                    Return

                End If
                handle.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(handle.CompilerConfiguration.TargetName, handle.CompilerConfiguration.Configuration, IntBuildCombo.Text)


            Else
                Dim handle As BaseLanguage = edit.Document
                handle.CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(handle.CompilerConfiguration.TargetName, handle.CompilerConfiguration.Configuration, IntBuildCombo.Text)
            End If
        End If
        Try
            If TypeOf Me.ActiveControl Is TD.SandBar.ToolBarContainer Then
                Me.ActiveControl = CompilerToolbar
            End If
        Catch
        End Try

    End Sub

#End Region 'Toolbar


    Private Sub ButtonItem1_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonItem1.Activate
        Me.CompilerToolbar.Hide()
    End Sub


#Region "Toolbox"

#End Region


    Private Sub MnuPreferences_Activate( _
      ByVal sender As Object, _
      ByVal e As System.EventArgs) _
      Handles MnuPreferences.Activate

        ' The preferences dialog is modal and blocks the main form until it closes.
        Preferences.ShowDialog()
    End Sub


End Class
