' Routes UI events from the docking engine, the menus and the solution explorer into editor
' documents and window state. Activation events keep the last activated document control in
' _activeDockControl. They send leave and enter notifications to the editor documents and update
' CurrentEditor, whose setter selects the file in the solution explorer. Most editor commands act
' on GetCodeControl, so they follow the last activated editor rather than keyboard focus. Solution
' explorer events rebuild definitions, apply a saved layout while keeping the open document tabs,
' pass compilation clusters to the background compiler, and queue files changed on disk for
' reloading.
Imports JungleSolutionExplorer.ExplorerItemWrapper
Imports QWhale.Editor
Imports QWhale.Common
Imports JungleCore
Imports Jungle.Compilers.NewCompilers.Common

Partial Class MainForm
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Last dock control accepted as an activated document, or Nothing when the activated document
    ''' is not an editor. It is used to send the leave notification to the previous editor and to
    ''' tell whether activation really changed.
    ''' </summary>
    Dim _activeDockControl As TD.SandDock.DockControl

    ''' <summary>
    ''' A Nothing argument means nothing is active: the previous editor gets its leave notification,
    ''' but _activeDockControl is kept. Only editor controls and controls docked as documents update
    ''' the tracked state. Other panels just set the find panel's IsActiveForm flag and leave the
    ''' current editor as it was.
    ''' </summary>
    Friend Sub Ev_ActivateNewDockControl(ByVal sender As Object, ByVal e As TD.SandDock.DockControlEventArgs) Handles DockingEngine.DockControlActivated
        If e Is Nothing Then
            If _activeDockControl IsNot Nothing Then
                Dim ActiveEditor = TryCast(_activeDockControl, EditorControl)
                If ActiveEditor IsNot Nothing AndAlso ActiveEditor.Document IsNot Nothing AndAlso ActiveEditor.Document.EditorOpen Then
                    ActiveEditor.Document.ev_TabbedDocumentLeave()
                End If
            End If
            Exit Sub
        End If

        ' Edit_Actions reads IsActiveForm to send clipboard commands to the find panel's combo
        ' boxes, so the flag has to be cleared whenever any other control activates.
        If e.DockControl Is StartUp.Padre.DCFindAndReplace Then
            StartUp.Padre.DCFindAndReplace.IsActiveForm = True
        Else
            StartUp.Padre.DCFindAndReplace.IsActiveForm = False
        End If

        Dim c = TryCast(e.DockControl, EditorControl)
        ' A document tab that is not an editor still enters this block with c as Nothing, which
        ' sets CurrentEditor to Nothing below.
        If c IsNot Nothing Or e.DockControl.DockSituation = TD.SandDock.DockSituation.Document Then
            If _activeDockControl IsNot Nothing Then
                Dim ActiveEditor = TryCast(_activeDockControl, EditorControl)
                If ActiveEditor IsNot Nothing AndAlso ActiveEditor.Document IsNot Nothing AndAlso ActiveEditor.Document.EditorOpen Then
                    ActiveEditor.Document.ev_TabbedDocumentLeave()
                End If

            End If
            ' Compared before the field is overwritten. Reactivating the same editor tab leaves
            ' changed False and skips NotifyDocChange, while switching from an editor to a
            ' non-editor tab sets it True.
            Dim changed = _activeDockControl IsNot c
            _activeDockControl = c

            Dim cc = TryCast(_activeDockControl, EditorControl)
            If cc IsNot Nothing Then
                ' Enter runs after the previous editor's leave call above, so documents always see
                ' leave and then enter.
                cc.Document.ev_TabbedDocumentEnter()

                RaiseEvent DocChanged()
                ' Assigning CurrentEditor also makes the solution explorer select this document's
                ' file (see the property setter).
                StartUp.Padre.CurrentEditor = c
            Else
                StartUp.Padre.CurrentEditor = Nothing
            End If

            If changed Then
                DCFindAndReplace.NotifyDocChange()
            End If
        End If


    End Sub
    ''' <summary>
    ''' Shows the window list at the position the docking engine supplies; MnuWindows_BeforePopup
    ''' fills the list before it appears.
    ''' </summary>
    Private Sub DockingEngine_ShowActiveFilesList(ByVal sender As Object, _
                                                  ByVal e As TD.SandDock.ActiveFilesListEventArgs) Handles DockingEngine.ShowActiveFilesList

        MnuWindows.Show(e.Control, e.Position)
    End Sub
    Private Sub DockingEngine_ShowControlContextMenu(ByVal sender As Object, ByVal e As TD.SandDock.ShowControlContextMenuEventArgs) Handles DockingEngine.ShowControlContextMenu
        ' The Tag is set before the branch, so it holds these arguments even when the tab context
        ' menu is the one shown.
        StartUp.Padre.MnuHiddenMenuForPanels.Tag = e
        If TypeOf e.DockControl Is TD.SandDock.TabbedDocument Then
            MnuTabContextMenu.Show(e.DockControl, e.Position)
        Else
            MnuHiddenMenuForPanels.Show(e.DockControl, e.Position)
        End If
    End Sub

    ''' <summary>
    ''' One handler serves three menu items. Only MnuCompileCurrent passes False as the second
    ''' argument to CompileFile; both build-and-run items pass True. The target is CurrentEditor,
    ''' not the focused control.
    ''' </summary>
    Private Sub BuildAndRun(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuCompileAndRun.Activate, ButBuildAndRun.Activate, _
                                                                                               MnuCompileCurrent.Activate

        Dim tmpEditor As EditorControl = GetCodeControl()

        If tmpEditor IsNot Nothing Then
            If sender Is MnuCompileCurrent Then
                FileUtils.CompileFile(tmpEditor.Document, False)
            Else
                FileUtils.CompileFile(tmpEditor.Document, True)
            End If
        Else
            IOUtils.Msg("No document selected to compile")
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the window list on every popup. Existing items are first copied into a separate
    ''' collection, because removing them from MnuWindows.Items while enumerating it would break the
    ''' For Each. Each old item is unhooked and disposed. Then one item is added per document dock
    ''' control, sorted by CompareSandDocks, with the active tabbed document checked.
    ''' </summary>
    Private Sub MnuWindows_BeforePopup() Handles MnuWindows.Activate, MnuWindows.BeforePopup
        Dim col As New Collection

        For Each val As TD.SandBar.MenuButtonItem In MnuWindows.Items
            Try
                RemoveHandler val.Activate, AddressOf MnuWindowSelected
            Catch ex As Exception

            End Try
            col.Add(val)
        Next

        For Each val As TD.SandBar.MenuButtonItem In col
            MnuWindows.Items.Remove(val)
            val.Dispose()
        Next

        Dim DockControls As List(Of TD.SandDock.DockControl) = _
                             StartUp.Padre.DockingEngine.GetDockControls(TD.SandDock.DockSituation.Document).ToList

        DockControls.Sort(New CompareSandDocks)

        For Each v As TD.SandDock.DockControl In DockControls
            Dim mn As New TD.SandBar.MenuButtonItem

            mn.Text = v.Text
            ' The Tag carries the dock control, which MnuWindowSelected reads back to open the
            ' window.
            mn.Tag = v
            mn.Image = v.TabImage

            MnuWindows.Items.Add(mn)
            If StartUp.Padre.DockingEngine.ActiveTabbedDocument Is v Then
                mn.Checked = True
            End If
            AddHandler mn.Activate, AddressOf MnuWindowSelected
        Next

    End Sub

    ''' <summary>
    ''' Opens and activates the dock control stored in the clicked item's Tag. A sender that is not
    ''' a menu item is ignored. Any exception from the open is swallowed, including one caused by a
    ''' Tag that is not a dock control.
    ''' </summary>
    Public Sub MnuWindowSelected(ByVal sender As Object, ByVal e As EventArgs)
        Dim tmpButt = TryCast(sender, TD.SandBar.MenuButtonItem)
        If tmpButt Is Nothing Then Exit Sub
        Try
            TryCast(tmpButt.Tag, TD.SandDock.DockControl).Open(TD.SandDock.WindowOpenMethod.OnScreenActivate)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' A closable editor is closed by clearing its document's EditorOpen flag rather than by
    ''' closing the tab. When there is no current editor, or it can't close, the active tabbed
    ''' document is closed if it allows it.
    ''' </summary>
    Private Sub CloseCurrentTab(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuContextCloseTab.Activate, MnuCloseDoc.Activate
        Dim v As EditorControl = GetCodeControl()
        If v IsNot Nothing AndAlso v.AllowClose Then

            v.Document.EditorOpen = False
        Else
            If StartUp.Padre.DockingEngine.ActiveTabbedDocument IsNot Nothing AndAlso _
                StartUp.Padre.DockingEngine.ActiveTabbedDocument.AllowClose Then
                StartUp.Padre.DockingEngine.ActiveTabbedDocument.Close()
            End If

        End If
    End Sub


    Private Sub DockingEngine_ActiveTabbedDocumentChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DockingEngine.ActiveTabbedDocumentChanged

    End Sub
    ''' <summary>
    ''' Commands are routed in a fixed order. The find panel's combo box comes first when
    ''' IsActiveForm is set. Next is the code editor, when one is current and the document container
    ''' holds focus. Last is the innermost focused text box or combo box. Each branch ends the
    ''' handler, so only one target receives a command.
    ''' </summary>
    Private Sub Edit_Actions(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuCopy.Activate, MnuCut.Activate, _
                                                                                                MnuPaste.Activate, MnuUndo.Activate, _
                                                                                                MnuSelectAll.Activate, MnuDelete.Activate, _
                                                                                                MnuRedo.Activate

        If DCFindAndReplace.IsActiveForm Then

            ' The find panel is cast to ContainerControl to reach its focused child; only a combo
            ' box found there is handled.
            Dim cmbDest As ComboBox = TryCast(CType(DCFindAndReplace, ContainerControl).ActiveControl, ComboBox)
            If Not cmbDest Is Nothing Then
                If sender Is MnuCut Then
                    If cmbDest.SelectedText <> "" Then Clipboard.SetText(cmbDest.SelectedText)
                    cmbDest.SelectedText = ""
                ElseIf sender Is MnuCopy Then
                    If cmbDest.SelectedText <> "" Then Clipboard.SetText(cmbDest.SelectedText)
                ElseIf sender Is MnuPaste Then
                    ' Setting SelectedText replaces the selection with the clipboard text, or
                    ' inserts it at the caret when nothing is selected.
                    cmbDest.SelectedText = Clipboard.GetText
                ElseIf sender Is MnuDelete Then
                    cmbDest.SelectedText = ""
                ElseIf sender Is MnuSelectAll Then

                ElseIf sender Is MnuUndo Then

                ElseIf sender Is MnuRedo Then

                End If
            End If
            Exit Sub
        End If
        Dim v As EditorControl = GetCodeControl()
        ' The document container itself must be the form's active control. A focused tool window
        ' therefore falls through to the generic branch even while an editor is current.
        If v IsNot Nothing And StartUp.Padre.ActiveControl Is DockingEngine.DocumentContainer Then
            If sender Is MnuCut Then
                v.Codigo2.Selection.Cut()
            ElseIf sender Is MnuCopy Then
                If v.Codigo2.Selection.SelectedText <> "" Then v.Codigo2.Selection.Copy()
            ElseIf sender Is MnuPaste Then
                ' Paste goes through the document, while cut, copy, delete and select all act on
                ' the editor's selection.
                If v.Document IsNot Nothing Then v.Document.ev_Paste()

            ElseIf sender Is MnuDelete Then
                Try
                    v.Codigo2.Selection.SelectedText = ""
                Catch
                End Try

            ElseIf sender Is MnuSelectAll Then
                v.Codigo2.Selection.SelectAll()

            ElseIf sender Is MnuUndo Then
                v.Document.Undo()

            ElseIf sender Is MnuRedo Then
                v.Document.Redo()
            End If
            Exit Sub
        Else
            Dim ActiveControl As Control = StartUp.Padre.ActiveControl

            ' Descends through nested containers, such as a docking panel that holds a user
            ' control that holds a text box, down to the control that really has focus.
            While TypeOf ActiveControl Is ContainerControl
                ActiveControl = DirectCast(ActiveControl, ContainerControl).ActiveControl
            End While


            ' TextBoxBase covers both TextBox and RichTextBox. Redo exists only on RichTextBox, so
            ' plain text boxes do nothing for it.
            Dim txtDest As TextBoxBase = TryCast(ActiveControl, TextBoxBase)
            If txtDest IsNot Nothing Then

                If sender Is MnuCut Then
                    txtDest.Cut()
                ElseIf sender Is MnuCopy Then
                    txtDest.Copy()
                ElseIf sender Is MnuPaste Then
                    txtDest.Paste()
                ElseIf sender Is MnuDelete Then
                    If txtDest.ReadOnly Then Exit Sub
                    Try
                        txtDest.SelectedText = ""
                    Catch

                    End Try

                ElseIf sender Is MnuSelectAll Then
                    txtDest.SelectAll()

                ElseIf sender Is MnuUndo Then
                    txtDest.Undo()

                ElseIf sender Is MnuRedo Then
                    If TypeOf txtDest Is RichTextBox Then DirectCast(txtDest, RichTextBox).Redo()
                End If
            ElseIf TypeOf ActiveControl Is ComboBox Then
                Dim CmbActiveControl = DirectCast(ActiveControl, ComboBox)
                If sender Is MnuCut Then
                    Try
                        If CmbActiveControl.SelectedText <> "" Then
                            Clipboard.SetText(CmbActiveControl.SelectedText)
                            CmbActiveControl.SelectedText = ""
                        End If
                    Catch ex As Exception

                    End Try
                ElseIf sender Is MnuCopy Then
                    If CmbActiveControl.SelectedText <> "" Then
                        Clipboard.SetText(CmbActiveControl.SelectedText)
                    End If
                ElseIf sender Is MnuPaste Then
                    Try
                        CmbActiveControl.SelectedText = Clipboard.GetText
                    Catch ex As Exception

                    End Try
                ElseIf sender Is MnuDelete Then
                    Try
                        CmbActiveControl.SelectedText = ""
                    Catch ex As Exception

                    End Try
                ElseIf sender Is MnuSelectAll Then
                    Try
                        ' Selects the whole text: for "abc" this gives SelectionStart 0 and
                        ' SelectionLength 3.
                        CmbActiveControl.SelectionStart = 0
                        CmbActiveControl.SelectionLength = CmbActiveControl.Text.Length
                    Catch

                    End Try

                ElseIf sender Is MnuUndo Then

                ElseIf sender Is MnuRedo Then

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The setter acts only when the value actually changes. A non-null editor makes the solution
    ''' explorer select its file; a failure there is ignored, so the field is already updated.
    ''' Assigning Nothing only clears the field.
    ''' </summary>
    Friend Property CurrentEditor() As EditorControl
        Get
            Return _CurrentEditor
        End Get
        Set(ByVal value As EditorControl)
            If _CurrentEditor IsNot value Then
                _CurrentEditor = value
                Try
                    If value IsNot Nothing Then
                        StartUp.Padre.DCSolutionExplorer.Solution.SelectFileName(value.Document.FileName)
                    End If
                Catch
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Every editor command in this class gets its target here, so commands follow the last
    ''' activated editor rather than keyboard focus.
    ''' </summary>
    Friend Function GetCodeControl() As EditorControl
        Return CurrentEditor
    End Function

    Private Sub MnuJump_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuJump.Activate
        Dim CurEditor = GetCodeControl()
        If CurEditor IsNot Nothing Then
            CurEditor.Document.JumpToDefinition()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the panel: it closes when open and opens otherwise. MnuView_BeforePopup copies the
    ''' state into the menu check marks.
    ''' </summary>
    Private Sub MnuSoluionExplorer_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuSoluionExplorer.Activate
        If StartUp.Padre.DCSolutionExplorer.IsOpen Then
            StartUp.Padre.DCSolutionExplorer.Close()
        Else
            StartUp.Padre.DCSolutionExplorer.Open()
        End If
    End Sub

    Private Sub MnuOutputConsole_Activate() Handles MnuOutputConsole.Activate
        If StartUp.Padre.DCConsole.IsOpen Then
            StartUp.Padre.DCConsole.Close()
        Else
            StartUp.Padre.DCConsole.Open()
        End If
    End Sub

    ''' <summary>
    ''' Docking and toolbar layouts are reset in separate Try blocks, so a failure in one does not
    ''' stop the other.
    ''' </summary>
    Private Sub RestoreLayout() Handles MnuRestoreLayout.Activate
        Try
            StartUp.Padre.DockingEngine.SetLayout(FactoryDockingLayout)
        Catch
        End Try

        Try
            StartUp.Padre.ToolbarEngine.SetLayout(FactoryBarLayout)
        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Check marks are refreshed each time the View menu opens, so they also reflect panels that
    ''' were closed or opened some other way.
    ''' </summary>
    Private Sub MnuView_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles MnuView.BeforePopup
        StartUp.Padre.MnuOutputConsole.Checked = StartUp.Padre.DCConsole.IsOpen
        StartUp.Padre.MnuSoluionExplorer.Checked = StartUp.Padre.DCSolutionExplorer.IsOpen
        StartUp.Padre.MnuViewCompilerConfiguration.Checked = StartUp.Padre.CompilerToolbar.IsOpen
        StartUp.Padre.MnuViewLocalShortcuts.Checked = StartUp.Padre.DcSuperTree1.IsOpen

        StartUp.Padre.MnuViewFilesToolbar.Checked = StartUp.Padre.FilesToolbar.IsOpen
        StartUp.Padre.MnuViewEditToolbar.Checked = StartUp.Padre.EditToolbar.IsOpen
        StartUp.Padre.MnuViewbackgroundCompiler.Checked = StartUp.Padre.DCBackgroundCompiler.IsOpen
        StartUp.Padre.MnuViewMarksList.Checked = StartUp.Padre.DCMarksList.IsOpen

    End Sub

    ''' <summary>
    ''' When the chosen path is not yet loaded, an empty file is created on disk, loaded as a
    ''' document, opened in an editor, and the template menu item is fired. When the path is already
    ''' loaded, that document is opened or its tab brought forward, and the file on disk is left as
    ''' it is. A cancelled dialog leaves FileName empty, so nothing happens.
    ''' </summary>
    Private Sub MnuNewFile_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuNewFile.Activate, TBNewDoc.Activate
        Dim dlg As New SaveFileDialog
        dlg.Filter = FileUtils.GetSFDFilter()
        dlg.ShowDialog()
        If dlg.FileName IsNot Nothing AndAlso dlg.FileName <> "" Then
            If DocCollection.IsFileLoaded(dlg.FileName) = False Then
                ' FileMode.Create truncates an existing file to zero length. The stream is closed
                ' at once, since only the empty file is needed before LoadAFile.
                Dim fs = JungleCore.Persistence.SecureFileStream(dlg.FileName, IO.FileMode.Create, IO.FileAccess.Write)
                If Not fs Is Nothing Then
                    fs.Close()
                    Dim tmpF = DocCollection.LoadAFile(dlg.FileName, True)
                    If tmpF IsNot Nothing Then
                        tmpF.EditorOpen = True
                    End If
                    ' Fires the template item as if the user had clicked it, after the new
                    ' document's editor has been opened.
                    MnuLoadDocTemplate.PerformActivate()

                    ' The tip is offered only while a solution is loaded, because only then does a
                    ' new file stand outside that solution.
                    If StartUp.Padre.DCSolutionExplorer.SolutionLoaded Then

                        JungleTip.ShowTipMaybe("Creating stand-alone file", _
                                     "You're creating a new file but you're not attaching this file to your current solution. In order to attach this file to your solution, you have to create it using the context menu (right click) on the desired location in the Solution Explorer.", _
                                     Prefs.Page("Tips").GetSetting("NotifyCreatingStandAlone"))
                    End If

                End If
            Else

                Dim fl = DocCollection.GetFileLoaded(dlg.FileName)
                If fl IsNot Nothing Then
                    If Not fl.EditorOpen Then
                        fl.EditorOpen = True
                    Else

                        ' The document is already open in an editor, so opening its tabbed
                        ' document brings that tab forward.
                        CType(fl.EditorControl, TD.SandDock.TabbedDocument).Open()
                    End If


                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Refuses while a solution is loading. Pending changes prompt a save: Yes saves, No discards,
    ''' and Cancel aborts. The current solution is then closed before the template dialog is shown.
    ''' </summary>
    Private Sub MnuNewSolution_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuNewsolution.Activate, TBNewSolution.Activate


        If DCSolutionExplorer.Solution.LoadingSolution Then
            MsgBox("Can't create or load solution while a solution is being loaded...")
            Exit Sub
        End If
        If SolutionHasChanges() Then
            Select Case MsgBox("Save current solution before creating a new one?", MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Question, "Jungle Ide")
                Case MsgBoxResult.Yes
                    SaveSolution()
                Case MsgBoxResult.Cancel
                    Exit Sub
            End Select
        End If
        CloseSolution()

        Dim dlg As New NewSolutionFromTemplate
        dlg.ShowDialog()

    End Sub
    Private Sub DCSolutionExplorer_BeforeAddNewFile(ByVal e As JungleSolutionExplorer.Explorer.CancelableEvent) Handles DCSolutionExplorer.BeforeAddNewFile
        ' Setting e.Cancel stops the explorer from adding the file. The test is >=, so with a
        ' limit of 10 and 10 files loaded, the eleventh file is refused.
        If Not StartUp.Registered AndAlso DocCollection.Files.Count >= StartUp.MaxFreeFiles Then
            IOUtils.Msg("Jungle IDE LITE version does not allow you to add more than " & _
                        StartUp.MaxFreeFiles & " files to a solution. Please remove some files first, or upgrade to Jungle Ide Full version")
            e.Cancel = True
        End If
    End Sub
    ''' <summary>
    ''' Compilation clusters removed in the explorer are removed from the background compiler by the
    ''' same identifier.
    ''' </summary>
    Private Sub DCSolutionExplorer_DeleteCompilationCluster(ByVal Identifier As String) Handles DCSolutionExplorer.DeleteCompilationCluster
        DCBackgroundCompiler.RemoveCompilationCluster(Identifier)
    End Sub
    Private Sub DCSolutionExplorer_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles DCSolutionExplorer.Disposed

    End Sub
    ''' <summary>
    ''' Only files that still exist and are loaded as documents are considered; deleted files are
    ''' ignored. A write time different from LastFileCheck queues the file on a single FileReloader.
    ''' The reloader is created on first use with the main form as owner and then reused, so
    ''' repeated changes collect in the same reloader.
    ''' </summary>
    Private Sub DCSolutionExplorer_FileChangedOnDisk(ByVal sender As JungleSolutionExplorer.ProjectManagement, ByVal e As System.IO.FileSystemEventArgs) Handles DCSolutionExplorer.FileChangedOnDisk

        Dim file = e.FullPath
        If IO.File.Exists(file) Then
            Dim fl = DocCollection.GetFileLoaded(file)
            If fl IsNot Nothing Then
                If fl.LastFileCheck <> IO.File.GetLastWriteTime(file) Then
                    If _fileReloader Is Nothing Then
                        _fileReloader = New FileReloader
                        _fileReloader.Owner = StartUp.Padre
                    End If
                    _fileReloader.AddFile(file)

                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first loop builds definitions for files that are not stand-alone, and the handler then
    ''' refreshes language tools, records the solution among recent ones and sorts the tree. Each
    ''' open document dock control is then saved with DocControlRestorer and set to hide-only. A
    ''' layout load that closes it therefore only hides it, and Restore can bring it back.
    ''' </summary>
    Private Sub DCSolutionExplorer_LoadSolution() Handles DCSolutionExplorer.LoadSolution

        StartUp.WriteInConsole("Generating intelliprompt...", True)
        Dim changedt As Boolean = False
        Dim LayoutDbg As Integer = 0
        For Each v In DocCollection.Files
            If Not v.IsStandAlone Then
                v.InternalDefs()
            End If
            ' PerformLayout runs only once, for the first file that has an open editor.
            If v.EditorOpen AndAlso Not changedt Then

                StartUp.Padre.PerformLayout()
                changedt = True
            End If

        Next
        StartUp.WriteInConsole("Ready!", True)
        Dim tmpEd As EditorControl = GetCodeControl()
        If tmpEd IsNot Nothing Then
            tmpEd.Document.CheckLangTools()
        End If
        DocCollection.RecentSolutions.AddItem(StartUp.Padre.DCSolutionExplorer.Solution.SolutionFilename)
        DcSuperTree1.SuperTreeViewer1.GetMainNode.Sort()

        Dim HasDocuments = False

        ' HasDocuments is True when at least one open editor persists its state. Only then may the
        ' layout load serialize tabbed documents.
        For Each v In DocCollection.Files
            If v.EditorOpen AndAlso v.EditorControl.PersistState Then
                HasDocuments = True
                Exit For
            End If
        Next

        Dim previousState As New List(Of Jungle.DocControlRestorer)

        For Each d As TD.SandDock.DockControl In StartUp.Padre.DockingEngine.GetDockControls(TD.SandDock.DockSituation.Document)
            Dim st As New Jungle.DocControlRestorer
            st.Save(d)
            d.CloseAction = TD.SandDock.DockControlCloseAction.HideOnly
            previousState.Add(st)
        Next

        Try
            If CBool(Prefs.Page("General").Value("SolutionLayouts", True)) Then
                If HasDocuments Then
                    StartUp.Padre.DockingEngine.SerializeTabbedDocuments = True
                End If

                SolutionLayout.LoadLayout(StartUp.Padre.DCSolutionExplorer.Solution.SolutionFilename)
                StartUp.Padre.PerformLayout()

                ' Each SuspendLayout is counted in LayoutDbg so the loop at the end calls
                ' ResumeLayout exactly as often. The count stays 0 when layouts are disabled or
                ' loading throws before the increment.
                StartUp.Padre.SuspendLayout()
                LayoutDbg += 1

                ' Serialization of tabbed documents is switched off again on both the success path
                ' and the failure path.
                StartUp.Padre.DockingEngine.SerializeTabbedDocuments = False
            End If
        Catch
            StartUp.WriteInConsole("Could not reload the solution layout.", True)
            StartUp.Padre.DockingEngine.SerializeTabbedDocuments = False
        End Try


        ' Restoration runs whether or not the saved layout loaded, so documents open before the
        ' load come back either way.
        For Each res As DocControlRestorer In previousState
            res.Restore()


            Dim ed = TryCast(res.Control, EditorControl)
            If ed IsNot Nothing Then
                If ed.Document IsNot Nothing Then
                    ed.SetCorrectTabColor()
                End If
            End If
        Next


        ' Each document dock control gets its floating size set after the restore step.
        For Each super As TD.SandDock.DockControl In StartUp.Padre.DockingEngine.GetDockControls(TD.SandDock.DockSituation.Document)
            super.SetJungleFloatingSize()
        Next
        While LayoutDbg > 0
            StartUp.Padre.ResumeLayout()
            LayoutDbg -= 1
        End While

        ' Repaints the form and all its children after layout has resumed.
        StartUp.Padre.Invalidate(True)
        StartUp.Padre.Refresh()

    End Sub

    ''' <summary>
    ''' Restores the default cursor, replacing the wait cursor set in LoadSolutionStarts; this
    ''' happens whatever HasError is.
    ''' </summary>
    Private Sub DCSolutionExplorer_LoadSolutionEnd(ByVal HasError As Boolean) Handles DCSolutionExplorer.LoadSolutionEnd


        GC.Collect()

        StartUp.Padre.Cursor = Cursors.Default
    End Sub

    Private Sub DCSolutionExplorer_LoadSolutionStarts() Handles DCSolutionExplorer.LoadSolutionStarts
        ' The loaded-documents counter is reset at the start of every solution load.
        SolutionLoadedDocs = 0


        StartUp.Padre.Cursor = Cursors.WaitCursor

    End Sub

    ''' <summary>
    ''' New compilation clusters from the explorer are registered with the background compiler under
    ''' the same identifier.
    ''' </summary>
    Private Sub DCSolutionExplorer_NewCompilationCluster(ByVal Identifier As String) Handles DCSolutionExplorer.NewCompilationCluster
        DCBackgroundCompiler.AddCompilationCluster(Identifier)
    End Sub

    ''' <summary>
    ''' Missing files are reported in two places: a count in a message box, and the full list in the
    ''' console. In the console each name is indented, and the list ends with a total and a blank
    ''' line.
    ''' </summary>
    Private Sub DCSolutionExplorer_NotifyFilesNotFound(ByVal ProjectName As String, ByVal Files As System.Collections.Generic.List(Of String)) Handles DCSolutionExplorer.NotifyFilesNotFound
        IOUtils.Msg("The project " & ProjectName & " has references to " & _
                    CStr(Files.Count) & _
                    " file(s) that can't be found in the system. Those files have been skipped during the project loading process. See the output console for a complete list of missing files.")

        StartUp.WriteInConsole("The project " & ProjectName & " has references to the following missing files:", True)
        For Each fn As String In Files
            StartUp.WriteInConsole("   " & fn, True)
        Next
        StartUp.WriteInConsole("Total: " & CStr(Files.Count) & " file(s)", True)
        StartUp.WriteInConsole("", True)
    End Sub


End Class
