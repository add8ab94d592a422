' Menu, toolbar and form-event handlers for the main window. Most handlers fetch the active editor
' through GetCodeControl, stop (often with a message) when there is none, and then pass the work
' to the BaseLanguage document behind that editor. Recent documents and solutions come from
' DocCollection lists: their submenu items carry the file path as their Text, and
' MnuLoadDocumentHandler or MnuLoadSolutionHandler reads that path back when an item is clicked.
' Loading a solution is guarded by the explorer's LoadingSolution flag and brackets layout and
' dock-container updates so both are always ended. Colour theming walks the control tree
' recursively through SetColorsChain, and the resize and move events keep the last normal-state
' window bounds.
Imports TD.SandDock
Imports TD.SandBar
Imports JungleCore
Imports System.IO
Imports QWhale.Editor
Imports QWhale

Partial Friend Class MainForm
    Inherits Form



#Region "Menus & handlers"

    ''' <summary>
    ''' Rebuilds the recent documents submenu each time it opens, so it always shows the current
    ''' list. The history file is read only on the first popup, when the list reports it is not yet
    ''' loaded.
    ''' </summary>
    Private Sub MnuRecentDocuments_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles MnuRecentDocuments.BeforePopup

        ' Items from the previous popup are removed first; otherwise each opening would append
        ' another full copy of the list.
        MnuRecentDocuments.Items.Clear()

        If DocCollection.RecentDocuments.Loaded = False Then
            DocCollection.RecentDocuments.Load(DocCollection.DocumentsHistoryFile)
        End If

        Dim MyItem As MenuButtonItem
        ' Each path becomes a menu item whose Text is the full path, and MnuLoadDocumentHandler
        ' later uses that Text as the file name to open.
        For Each SingleFilename As String In DocCollection.RecentDocuments.GetList
            MyItem = New MenuButtonItem(SingleFilename)
            MnuRecentDocuments.Items.Add(MyItem)
            AddHandler MyItem.Activate, AddressOf MnuLoadDocumentHandler
        Next

    End Sub

    ''' <summary>
    ''' Click handler attached to recent-solution items, whose Text is the solution path. A path
    ''' that no longer exists is dropped from the recent list. Otherwise the handler refuses to
    ''' overlap with a running load, closes any open solution, and then loads the chosen one.
    ''' </summary>
    Sub MnuLoadSolutionHandler(ByVal sender As Object, ByVal e As EventArgs)

        ' TryCast yields Nothing for any sender that is not a MenuButtonItem, and in that case the
        ' handler does nothing.
        Dim amu As MenuButtonItem = TryCast(sender, MenuButtonItem)

        If amu IsNot Nothing Then

            If Not IO.File.Exists(amu.Text) Then
                MsgBox("This solution was not found on the system. It's been removed from the recent solutions list.")
                DocCollection.RecentSolutions.RemoveItem(amu.Text, True)
            Else

                ' Only one solution load may run at a time, so a second request during a load is
                ' rejected with a message.
                If DCSolutionExplorer.Solution.LoadingSolution Then
                    MsgBox("Can't load a solution while another solution is being loaded.")
                    Exit Sub
                End If

                ' If a solution is still loaded after the close call, the close did not go
                ' through, so loading stops here instead of opening a second solution on top of
                ' the first.
                If Padre.DCSolutionExplorer.SolutionLoaded Then
                    MnuCloseSolution_click()
                    If Padre.DCSolutionExplorer.SolutionLoaded Then Exit Sub
                End If

                Try
                    LoadSolution(amu.Text)
                Catch ex As Exception
                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' Opens a solution file
    ''' </summary>
    ''' <param name="Filename"></param>
    ''' <remarks></remarks>
    Public Sub LoadSolution(ByVal Filename As String)
        ' The same in-progress guard is repeated here because LoadSolution is Public and can be
        ' reached without going through the menu handler.
        If Me.DCSolutionExplorer.Solution.LoadingSolution Then
            IOUtils.Msg("Solution is already being loaded.")
            Exit Sub
        End If

        Try
            ' Suspending layout and calling BeginUpdateLowLevel batches the many dock changes made
            ' while documents open. The Finally block ends both even when loading throws, which
            ' keeps every begin paired with an end.
            Padre.SuspendLayout()
            Dim DocumentContainer = Padre.DockingEngine.DocumentContainer
            If DocumentContainer IsNot Nothing Then DocumentContainer.BeginUpdateLowLevel()
            ' The solution object in the explorer does the actual reading of the file; this method
            ' only wraps it with UI batching and error handling.
            Padre.DCSolutionExplorer.Solution.LoadSolution(Filename)
        Catch ex As Exception
            ' On failure the half-loaded solution is closed and the cursor reset, then the
            ' exception is rethrown. MnuLoadSolutionHandler catches it.
            IOUtils.Msg("Error loading solution [" & Filename & "]" & vbCr & ex.Message)
            CloseSolution()
            Padre.Cursor = Cursors.Default
            Throw
        Finally
            ' The container is looked up again here because a variable declared inside the Try
            ' block is out of scope in Finally.
            Dim DocumentContainer = Padre.DockingEngine.DocumentContainer
            If DocumentContainer IsNot Nothing Then DocumentContainer.EndUpdateLowLevel()
            Padre.ResumeLayout()

        End Try

    End Sub

    ''' <summary>
    ''' Click handler for recent-document items, using the item Text as the path. A missing file is
    ''' removed from the recent list. A file that is already loaded is either brought back in its
    ''' existing editor or flagged open again, and any other file is opened through DocCollection.
    ''' </summary>
    Sub MnuLoadDocumentHandler(ByVal sender As Object, ByVal e As EventArgs)

        Dim amu As MenuButtonItem = TryCast(sender, MenuButtonItem)

        If amu IsNot Nothing Then
            Dim fname As String = amu.Text

            If Not File.Exists(fname) Then
                IOUtils.Msg("File can't be found in the system. The file has been removed from the recent documents list.")
                DocCollection.RecentDocuments.RemoveItem(fname, True)

            Else
                ' GetFileLoaded returns the document object already held for this path, or Nothing
                ' when the file is not loaded.
                Dim fil As BaseLanguage = DocCollection.GetFileLoaded(fname)

                If fil IsNot Nothing Then
                    ' When the editor is already open, its control is opened again and the path is
                    ' added back to the recent list. When it is closed, only the EditorOpen flag
                    ' is set to True.
                    If fil.EditorOpen Then
                        fil.EditorControl.Open()
                        DocCollection.RecentDocuments.AddItem(fil.FileName)
                    Else
                        fil.EditorOpen = True
                    End If
                Else

                    Try
                        ' Open failures are caught and shown as a message, so a bad file does not
                        ' break the menu.
                        DocCollection.OpenAndShowFile(fname, True)
                    Catch ex As Exception
                        IOUtils.Msg("Error loading file. " & ex.Message)
                    End Try
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' The General page's ExternalBrowser value decides where the changelog opens. The stored value
    ''' is converted implicitly to Boolean, so the default "False" keeps the built-in NetBrowser,
    ''' shown floating on screen under the form's docking engine.
    ''' </summary>
    Private Sub MnuJungleChangelog_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuJungleChangelog.Activate
        If Preferences.Prefs.Page("General").Value("ExternalBrowser", "False") Then
            Dim e_proc As New System.Diagnostics.Process
            ' In external mode the program returned by NetBrowser.GetDefaultBrowser is started
            ' with the page address as its only argument.
            e_proc.StartInfo.FileName = NetBrowser.GetDefaultBrowser()
            e_proc.StartInfo.Arguments = "http://www.ide-vendor.example/historic/longchangelog.html"
            e_proc.Start()
        Else
            Dim MyNetBrowser As New NetBrowser
            MyNetBrowser.Manager = Me.DockingEngine
            MyNetBrowser.OpenDocument(WindowOpenMethod.OnScreenFloating)
            MyNetBrowser.NavigateTo("http://www.ide-vendor.example/historic/longchangelog.html")
        End If
    End Sub

    ''' <summary>
    ''' Opens Windows Explorer with the active document's file selected. The path is wrapped in
    ''' quotes so folders containing spaces still work.
    ''' </summary>
    Private Sub MnuExploreCurrentFileFolder_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuExploreCurrentFileFolder.Activate

        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing Then
            IOUtils.Msg("There's no valid file selected to explore.")
            Exit Sub
        End If

        Shell("Explorer /select,""" & codo.Document.FileName & """", AppWinStyle.NormalFocus)

    End Sub

    ''' <summary>
    ''' Shared by the comment and uncomment menu items. The sender's identity chooses the editor
    ''' operation, and any other sender does nothing.
    ''' </summary>
    Private Sub MnuCommentSelection_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuCommentSelection.Activate, MnuUncommentSelection.Activate

        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing Then
            IOUtils.Msg("No file selected. Can't comment/uncomment selection")
            Exit Sub
        End If

        If sender Is MnuCommentSelection Then
            codo.CommentSelection()
        ElseIf sender Is MnuUncommentSelection Then
            codo.UncommentSelection()
        End If

    End Sub

    Private Sub DCConsole_Enter(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Asks the active document for context help. With no editor it exits silently, and errors are
    ''' written to the console instead of being shown in a dialog.
    ''' </summary>
    Private Sub MnuContextualHelp_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuContextualHelp.Activate

        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing Then
            Exit Sub
        End If

        Try
            codo.Document.Ev_ContextHelp()
        Catch ex As Exception
            StartUp.WriteInConsole(ex.Message, True)
        End Try

    End Sub

    ''' <summary>
    ''' Shared by the menu item and the toolbar button. It creates a temporary file with the first
    ''' extension returned by GetMonkeyExtensions, so that list must hold at least one entry.
    ''' </summary>
    Private Sub MnuNewTemporaryMonkey_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuNewTemporaryMonkey.Activate, TBNewTemporaryFile.Activate

        DocCollection.CreateATempFile(MonkeyLanguage.Intellisenser.GetMonkeyExtensions()(0))

        ' The ShowTemplatesMenuOnTempFiles preference defaults to True. PerformActivate then runs
        ' MnuLoadDocTemplate_Activate, which works on whatever GetCodeControl returns at that
        ' moment.
        If Preferences.Prefs.Page("Monkey").Value("ShowTemplatesMenuOnTempFiles", True) Then
            Me.MnuLoadDocTemplate.PerformActivate()
        End If

    End Sub

    ''' <summary>
    ''' Colour schemes are kept per document language, so the editor dialog is built from the active
    ''' document and cannot open without one.
    ''' </summary>
    Private Sub MnuDefineEditorColors_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuDefineEditorColors.Activate

        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing Then
            IOUtils.Msg("Jungle Ide can define several color schemes for several document kinds. Please, select a document first to define the editor colors for the specific language")
            Exit Sub
        End If

        Dim mcse As New ColorSchemaEditor(codo.Document)
        mcse.ShowDialog()

    End Sub

#Region "toolbars"

    ''' <summary>
    ''' Toggles the DcSuperTree1 panel: it closes when open and opens when closed.
    ''' </summary>
    Private Sub MnuViewLocalShortcuts_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuViewLocalShortcuts.Activate
        If Padre.DcSuperTree1.IsOpen Then
            Padre.DcSuperTree1.Close()
        Else
            Padre.DcSuperTree1.Open()
        End If

    End Sub

    ''' <summary>
    ''' Closes every closable document tab except the active editor. Editor tabs are closed by
    ''' clearing their document's EditorOpen flag, and any other dock control is closed directly.
    ''' When there is no current editor, currentDocked stays Nothing and the condition keeps every
    ''' tab open.
    ''' </summary>
    Private Sub MnuContextCloseOtherTabs_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuContextCloseOtherTabs.Activate

        Dim currentDocked As DockControl = Nothing
        If Not CurrentEditor Is Nothing Then currentDocked = CurrentEditor

        For Each Doc2Close As DockControl In DockingEngine.GetDockControls(DockSituation.Documenting)
            If Doc2Close.AllowClose AndAlso Not currentDocked Is Nothing AndAlso Not Doc2Close Is currentDocked Then
                Dim f = TryCast(Doc2Close, EditorControl)
                If Not f Is Nothing Then
                    f.Document.EditorOpen = False
                Else
                    Doc2Close.Close()
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Closes every closable document tab, calling Close directly on editors as well as on other
    ''' dock controls, unlike the close-others handler.
    ''' </summary>
    Private Sub MnuContextCloseAllTabs_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuContextCloseAllTabs.Activate

        For Each Doc2Close As DockControl In Me.DockingEngine.GetDockControls(DockSituation.Documenting)
            If Doc2Close.AllowClose Then
                Doc2Close.Close()
            End If
        Next

    End Sub

    Friend Sub MainForm_DragEnter(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) Handles _
        Me.DragEnter

        ' Only file drops are accepted, and they show the copy cursor; anything else is refused.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy

        Else
            ' No files were dragged, disable drop
            e.Effect = DragDropEffects.None
        End If
    End Sub

    Friend Sub MainForm_DragDrop(ByVal sender As Object, _
        ByVal e As System.Windows.Forms.DragEventArgs) Handles _
        Me.DragDrop
        ' Process all the dropped files.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' FileDrop data is an array of full paths, one for each dragged item.
            Dim files As String() = CType(e.Data.GetData(DataFormats.FileDrop), String())
            Dim file As String
            For Each file In files
                ' If the file exists.
                If System.IO.File.Exists(file) Then
                    ' OpenAndShowFile can return Nothing, and the EditorOpen flag is set only when
                    ' a document object comes back.
                    Dim f2l = DocCollection.OpenAndShowFile(file, True)
                    If Not f2l Is Nothing Then
                        f2l.EditorOpen = True
                    End If
                End If
            Next file
        End If

    End Sub

    Private Sub ToolBar1_ButtonClick(ByVal sender As Object, _
        ByVal e As ToolBarItemEventArgs) Handles FilesToolbar.ButtonClick

    End Sub

    ''' <summary>
    ''' Flips the files toolbar's visibility, and any exception raised while doing so is discarded.
    ''' </summary>
    Private Sub MnuViewFilesToolbar_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuViewFilesToolbar.Activate
        Try
            Padre.FilesToolbar.Visible = Not Padre.FilesToolbar.Visible
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Flips the edit toolbar's visibility in the same way, discarding any exception.
    ''' </summary>
    Private Sub MnuViewEditToolbar_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuViewEditToolbar.Activate
        Try
            Padre.EditToolbar.Visible = Not Padre.EditToolbar.Visible
        Catch ex As Exception

        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Passes folding-region creation to the active document, or shows a message when no editor is
    ''' selected.
    ''' </summary>
    Private Sub MnuCreateRegion_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuCreateRegion.Activate

        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing Then
            IOUtils.Msg("No file selected. Can't create a folding region.")
            Exit Sub
        End If
        codo.Document.EV_CreateFoldingRegion()

    End Sub

    ''' <summary>
    ''' Shared by the Go To Line menu item and the position bar. The dialog's range runs from 1 to
    ''' the line count and is preset to the caret line; TextSource positions are zero-based, hence
    ''' the +1 here and the -1 below. Example: with the caret at Y=4 the dialog shows 5, and
    ''' entering 12 moves the caret to Y=11 in the same column.
    ''' </summary>
    Private Sub PositionBar_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuGotoLine.Activate, PositionBar.Activate

        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing Then
            Exit Sub
        End If

        Dim MyGotoLineForm As New GoToLine
        ' Maximum is set before Value so the preset is not rejected. If the caret line is still
        ' above the maximum, the exception is caught and the last line is preset instead.
        MyGotoLineForm.LineNum.Maximum = codo.Document.TextSource.Lines.Count
        Try
            MyGotoLineForm.LineNum.Value = codo.Document.TextSource.Position.Y + 1
        Catch
            MyGotoLineForm.LineNum.Value = MyGotoLineForm.LineNum.Maximum
        End Try
        MyGotoLineForm.LineNum.Minimum = 1
        MyGotoLineForm.Owner = Padre
        MyGotoLineForm.ShowDialog()

        ' The column (X) is kept from the current position, and only the line changes to the
        ' dialog's Result.
        Dim MyCp As Point = codo.Document.TextSource.Position
        codo.Document.TextSource.Position = New Point(MyCp.X, MyGotoLineForm.Result - 1)

    End Sub

    ''' <summary>
    ''' Duplicates the current line through the document, and returns early when there is no editor
    ''' or no document behind it.
    ''' </summary>
    Private Sub DuplicateLine_click() Handles MnuDuplicate.Activate
        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing Then Exit Sub

        Dim src As BaseLanguage = codo.Document
        If src Is Nothing Then Exit Sub
        src.EV_DuplicateLine()
    End Sub
#End Region

#Region "Background compiler"
    ''' <summary>
    ''' Toggles the background compiler panel: it closes when open and opens when closed.
    ''' </summary>
    Private Sub MnuViewBackgroundCompiler_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuViewbackgroundCompiler.Activate
        If Padre.DCBackgroundCompiler.IsOpen Then
            Padre.DCBackgroundCompiler.Close()
        Else
            Padre.DCBackgroundCompiler.Open()
        End If
    End Sub

    ''' <summary>
    ''' Toggles the marks list panel in the same way.
    ''' </summary>
    Private Sub MnuViewMarksList_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuViewMarksList.Activate
        If Padre.DCMarksList.IsOpen Then
            Padre.DCMarksList.Close()
        Else
            Padre.DCMarksList.Open()
        End If

    End Sub

    ''' <summary>
    ''' Updates the status icon: image index 1 with the "running" tooltip when value is True, and
    ''' image index 0 with the "stopped" tooltip when it is False.
    ''' </summary>
    Public Sub BackgroundCompilerCompiling(ByVal value As Boolean)
        Select Case value
            Case True
                Me.BackgroundCompilerStatusIcon.Image = Me.BackgroundCompilerImages.Images(1)
                Padre.BackgroundCompilerStatusIcon.ToolTipText = "Background compiler is running..."
            Case False
                Me.BackgroundCompilerStatusIcon.Image = Me.BackgroundCompilerImages.Images(0)
                Padre.BackgroundCompilerStatusIcon.ToolTipText = "Background compiler is stopped"
        End Select
    End Sub
#End Region


    ''' <summary>
    ''' Shows the license entry dialog modally, owned by this form.
    ''' </summary>
    Private Sub MnuConvertToJungleIde_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuConvertToJungleIde.Activate
        Dim MyEnterLicense As New EnterLicense
        MyEnterLicense.Owner = Me
        MyEnterLicense.ShowDialog()
    End Sub

    Private Sub MnuCalc_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuCalc.Activate
        Shell("calc.exe", AppWinStyle.NormalFocus)
    End Sub

    ''' <summary>
    ''' Stores the result of CheckForModuleUpdates(True) on the update dialog. An empty result is
    ''' cleared back to Nothing and explained to the user. Any other result, Nothing included,
    ''' leaves the list in place and sets the dialog's ShowDialog property to False.
    ''' </summary>
    Private Sub MnuManageRepairModules_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuManageRepairModules.Activate

        Updater.UpdateModulesDialog.ModUpdates = Updater.CheckForModuleUpdates(True)
        If Updater.UpdateModulesDialog.ModUpdates IsNot Nothing AndAlso Updater.UpdateModulesDialog.ModUpdates.Count = 0 Then
            Updater.UpdateModulesDialog.ModUpdates = Nothing
            MsgBox("None of your currently installed modules support Jungle Ide automatic update/repair process." & vbCr & _
                   "You may contact the module developers in order for them to adopt this technology")
        Else
            Updater.UpdateModulesDialog.ShowDialog = False
        End If

    End Sub

    ''' <summary>
    ''' One handler for all debugger menu items. It needs an active console connection, a debugger
    ''' obtained for that connection from its ParentLangauge, and a connection that is running. The
    ''' sender then picks the command, and the open-window item simply triggers the connection's own
    ''' button.
    ''' </summary>
    Private Sub MnuDebugContinue_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuDebugContinue.Activate, MnuDebugStep.Activate, MnuDebugStepInto.Activate, MnuDebugStepOutside.Activate, MnuDebugKillApp.Activate, MnuDebugOpenWindow.Activate

        Dim conn As JungleConnection = Me.DCConsole.GetActiveConnection
        If conn Is Nothing Then Exit Sub

        Dim conne As LanguageDebugger = conn.ParentLangauge.GetDebuggerForConnection(conn)
        If conne Is Nothing Then Exit Sub

        If Not conn.IsRunning Then
            MsgBox("Current connection is not active.")
            Exit Sub
        End If

        If sender Is MnuDebugContinue Then
            conne.Resume()
        ElseIf sender Is MnuDebugKillApp Then
            conne.KillApp()
        ElseIf sender Is MnuDebugStep Then
            conne.Step()
        ElseIf sender Is MnuDebugStepInto Then
            conne.StepInto()
        ElseIf sender Is MnuDebugStepOutside Then
            conne.StepOut()
        ElseIf sender Is MnuDebugOpenWindow Then
            conn.ButOpenDebugWindow.PerformActivate()
        End If

    End Sub

    Private Sub MnuDarkColors_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs)

    End Sub

    ''' <summary>
    ''' Reads the DarkLayout preference from the General page, defaulting to "False", converts it
    ''' with CBool, and passes it to the Boolean overload.
    ''' </summary>
    Public Sub SetDarkColors(Optional ByVal MyControl As Control = Nothing)
        SetDarkColors(CBool(Preferences.Prefs.Page("General").Value("DarkLayout", "False")), MyControl)
    End Sub

    ''' <summary>
    ''' Sets the shared Schema_BackColor and Schema_ForeColor fields before any recolouring, because
    ''' SetColorsChain reads them. Light mode uses the system window colours. Dark mode uses fixed
    ''' RGB greys: back 60,60,60 and fore 200,200,190. With no control given, the form's own
    ''' controls are walked and then every dock control from the docking engine as well.
    ''' </summary>
    Public Sub SetDarkColors(ByVal enable As Boolean, Optional ByVal MyControl As Control = Nothing)
        Schema_BackColor = SystemColors.Window
        Schema_ForeColor = SystemColors.ControlText

        Select Case enable
            Case True
                Schema_BackColor = Color.FromArgb(60, 60, 60)
                Schema_ForeColor = Color.FromArgb(200, 200, 190)
        End Select
        If MyControl Is Nothing Then
            For Each obb As Control In Padre.Controls
                SetColorsChain(obb)
            Next

            For Each dock As DockControl In Padre.DockingEngine.GetDockControls
                SetColorsChain(dock)
            Next
        Else
            SetColorsChain(MyControl)

        End If

    End Sub

    ''' <summary>
    ''' Recursive recolouring. A SyntaxEdit or NetBrowser stops the walk, so nothing inside it is
    ''' touched. A control whose name ends with "NT" keeps its colours, and so does an
    ''' EditorControl, but their children are still visited. Example: a panel named "ToolsNT" keeps
    ''' its colours while a label inside it is recoloured. A control with a Nothing name is
    ''' recoloured.
    ''' </summary>
    Sub SetColorsChain(ByVal control As Control)
        If TypeOf control Is QWhale.Editor.SyntaxEdit OrElse TypeOf control Is NetBrowser Then Exit Sub
        If control.Name Is Nothing OrElse Not control.Name.EndsWith("NT", StringComparison.InvariantCulture) Then
            If Not TypeOf control Is EditorControl Then
                control.BackColor = Schema_BackColor
                control.ForeColor = Schema_ForeColor
            End If
        End If
        If control.Controls.Count > 0 Then
            For Each inner As Control In control.Controls
                SetColorsChain(inner)
            Next
        End If
    End Sub

    Private Sub CmbTarget_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles CmbTarget.Activate

    End Sub

    ''' <summary>
    ''' Shared by the main and tab-context maximize items. A floating editor is reopened floating on
    ''' screen, and any other editor is detached with OpenFloating. The inner control that had focus
    ''' is then restored, and any failure in that step is ignored.
    ''' </summary>
    Private Sub MnuMaximizeEditor_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuMaximizeEditor.Activate, MnuMaximizeContextual.Activate

        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing Then
            Exit Sub
        End If

        Dim act As Control = codo.ActiveControl
        If codo.DockSituation = DockSituation.Floating Then
            codo.OpenDocument(WindowOpenMethod.OnScreenFloating)

        Else
            codo.OpenFloating()

        End If

        Try
            codo.ActiveControl = act
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Sets up the tab context menu before it shows. The maximize item is hidden when there is no
    ''' editor, and its text reads "detach" while the editor is docked as a document and "dock" in
    ''' any other situation.
    ''' </summary>
    Private Sub MnuTabContextMenu_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles MnuTabContextMenu.BeforePopup

        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing Then
            MnuMaximizeContextual.Visible = False
            Exit Sub
        End If

        MnuMaximizeContextual.Visible = True
        If codo.DockSituation = DockSituation.Documenting Then
            MnuMaximizeContextual.Text = "Detach and maximize document window"
        Else
            MnuMaximizeContextual.Text = "Dock document window"

        End If

    End Sub

    ' history of navigated files
    Private Sub ButNavigateBack_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButNavigateBack.Activate, MnuNavigateBackwards.Activate
        ' Backward navigation runs only when StartUp.Registered is True; otherwise a message is
        ' shown.
        If StartUp.Registered Then
            Jumps.NavigateBack()
        Else
            IOUtils.Msg("This feature is available on Jungle Ide Pro.")
        End If
    End Sub

    Private Sub ButNavigateForward_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButNavigateForward.Activate, MnuNavigateForward.Activate
        ' Forward navigation uses the same registration check before calling
        ' Jumps.NavigateForward.
        If StartUp.Registered Then
            Jumps.NavigateForward()
        Else
            IOUtils.Msg("This feature is available on Jungle Ide Pro.")
        End If
    End Sub

    ''' <summary>
    ''' Raised by Jumps whenever back navigation becomes possible or impossible. Only the toolbar
    ''' button is enabled or disabled, not the menu item.
    ''' </summary>
    Private Sub Jumps_CanNavigateBack(ByVal enabled As Boolean) Handles Jumps.CanNavigateBack
        ButNavigateBack.Enabled = enabled
    End Sub

    Private Sub Jumps_CanNavigateForward(ByVal enabled As Boolean) Handles Jumps.CanNavigateForward
        ButNavigateForward.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Opens the navigation history viewer for Jumps without blocking (Show rather than
    ''' ShowDialog), owned by this form.
    ''' </summary>
    Private Sub MnuBulkDebugNavHistory_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuBulkDebugNavHistory.Activate
        Dim MyDebug As New historydebug
        MyDebug.Target = Me.Jumps
        MyDebug.Owner = Me
        MyDebug.Show()
    End Sub

    Private Sub ButBuyJungleIde_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButBuyJungleIdePro.Activate, MnuBuyJunglePro.Activate
        ' Starts a process with a web address as its file name, and shows a message if the launch
        ' fails.
        Try
            Dim e_proc As New System.Diagnostics.Process
            e_proc.StartInfo.FileName = "Http://www.ide-vendor.example/store/"
            e_proc.Start()
        Catch ex As Exception
            IOUtils.Msg("Can't launch Jungle Ide show. Please visit ide-vendor.example to get Jungle Ide Pro")
        End Try
    End Sub

    Private Sub MnuAddNavigableMark_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles MnuAddNavigableMark.Activate

        ' Adds a navigable mark at the active document, and does nothing when no editor is
        ' selected.
        If GetCodeControl() Is Nothing Then Exit Sub
        GetCodeControl.Document.Ev_CreateNavigableMark()

    End Sub



#Region "NetMenus"
    ''' <summary>
    ''' Shared by three web menu items. The sender selects the page, and an unknown sender exits
    ''' before anything is opened. The page opens in the built-in NetBrowser managed by the form's
    ''' docking engine.
    ''' </summary>
    Private Sub MnuJungleIdeWebsite_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuJungleIdeWebsite.Activate, MnuJungleIdeCommunity.Activate, MnuYourLicenses.Activate

        Dim browser As New NetBrowser

        Dim uri As String = ""
        If sender Is MnuJungleIdeWebsite Then
            uri = "http://www.ide-vendor.example"

        ElseIf sender Is MnuJungleIdeCommunity Then
            uri = "http://www.ide-vendor.example/?page_id=33"

        ElseIf sender Is MnuYourLicenses Then
            uri = "http://www.ide-vendor.example/?page_id=175"

        Else
            Exit Sub
        End If

        browser.Manager = Padre.DockingEngine
        browser.Open()
        browser.NavigateTo(uri)

    End Sub
#End Region

#Region "Treemerge temporal"
    Private Sub DcSuperTree1_Closing(ByVal sender As Object, ByVal e As TD.SandDock.DockControlClosingEventArgs)
    End Sub
#End Region

    ''' <summary>
    ''' Asks the active document to refresh its available targets, and does nothing without an
    ''' editor and its document.
    ''' </summary>
    Private Sub ButRefreshTargets_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButRefreshTargets.Activate
        Dim codo As EditorControl = Me.GetCodeControl()
        If codo Is Nothing OrElse codo.Document Is Nothing Then
            Exit Sub
        End If

        codo.Document.EventRefreshAvailableTargets()

    End Sub

    ''' <summary>
    ''' Limits docked panels to three quarters of the form width. Example: a width of 1000 gives
    ''' 1000/4*3 = 750, with CInt rounding any fraction. Exceptions from the docking engine are
    ''' ignored, and the window state is then tracked.
    ''' </summary>
    Private Sub MainForm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Try
            Me.DockingEngine.MaximumDockContainerSize = CInt((Me.Width / 4) * 3)
        Catch
        End Try
        TrackWindowState()
    End Sub

    ''' <summary>
    ''' Records DesktopBounds only in the Normal state, so minimising or maximising never overwrites
    ''' the restore size kept in serializableWinPosition. It is called from both the Resize and Move
    ''' handlers.
    ''' </summary>
    Public Sub TrackWindowState()
        If Me.WindowState = FormWindowState.Normal Then
            serializableWinPosition = Me.DesktopBounds
        End If
    End Sub


#Region "Console"

    ''' <summary>
    ''' Opens a command prompt in the active document's folder. /K keeps the window open after the
    ''' cd, /d lets cd change drive, and the folder is quoted so spaces are handled.
    ''' </summary>
    Private Sub MnuOpenConsoleHere_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuOpenConsoleHere.Activate

        Dim codo As EditorControl = GetCodeControl()
        If codo Is Nothing Then
            IOUtils.Msg("No file selected")
            Exit Sub
        End If

        Dim dir As String = UltraStrings.GetFolder(codo.Document.FileName)
        Shell("cmd /K cd /d """ & dir & """", AppWinStyle.NormalFocus)

    End Sub

#End Region

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub MainForm_ContextMenuStripChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ContextMenuStripChanged

    End Sub

    ''' <summary>
    ''' A solution must be loaded first. The template dialog is built with True here and with False
    ''' in the document version below.
    ''' </summary>
    Private Sub MnuSaveSolutionAsTemplate_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuSaveSolutionAsTemplate.Activate

        If Not DCSolutionExplorer.SolutionLoaded Then
            IOUtils.Msg("There's no solution loaded.")
            Exit Sub
        End If

        Dim mySaveAs As New SaveAsTemplate(True)
        mySaveAs.ShowDialog()


    End Sub

    Private Sub MnuSaveDocAsTemplate_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuSaveDocAsTemplate.Activate

        ' The editor check only gates the dialog; the SaveAsTemplate constructor receives just the
        ' False flag.
        Dim codo As EditorControl = GetCodeControl()
        If codo Is Nothing Then
            IOUtils.Msg("No document selected to save as template")
            Exit Sub
        End If

        Dim mySaveAs As New SaveAsTemplate(False)
        mySaveAs.ShowDialog()

    End Sub

    ''' <summary>
    ''' Template selection is done for the active document, which is passed to the dialog. This
    ''' handler is also triggered after a temporary file is created.
    ''' </summary>
    Private Sub MnuLoadDocTemplate_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuLoadDocTemplate.Activate

        Dim codo As EditorControl = Padre.GetCodeControl()
        If codo Is Nothing Then
            IOUtils.Msg("No code control selected to load the template in.")
            Exit Sub
        End If

        Dim mySelect As New SelectDocumentTemplate(codo.Document)
        mySelect.ShowDialog()

    End Sub

    ''' <summary>
    ''' Formats the indentation of the active document, showing a message when no editor is
    ''' selected.
    ''' </summary>
    Private Sub MnuFormatIndent_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuFormatIndent.Activate
        Dim codo As EditorControl = GetCodeControl()
        If codo Is Nothing Then
            IOUtils.Msg("No code control selected to format indentation")
            Exit Sub
        End If

        If codo.Document IsNot Nothing Then
            codo.Document.ev_FormatIndentation()
        End If

    End Sub

    Private Sub MnuHelp_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles MnuHelp.BeforePopup

    End Sub

    ''' <summary>
    ''' Renames the token at the current position through the active document.
    ''' </summary>
    Private Sub MnuRenameToken_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuRenameToken.Activate

        Dim codo As EditorControl = GetCodeControl()
        If codo Is Nothing Then
            IOUtils.Msg("No code control selected!")
            Exit Sub
        End If

        If codo.Document IsNot Nothing Then
            codo.Document.RenameCurrentToken()
        End If

    End Sub

    ''' <summary>
    ''' The three editor-specific Tools items are shown only when an editor is active, and their
    ''' texts are filled from that document's parser name, folder and short file name just before
    ''' the menu opens.
    ''' </summary>
    Private Sub MnuTools_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles MnuTools.BeforePopup
        Dim cf As Boolean = Me.GetCodeControl IsNot Nothing

        If cf Then
            Dim cod = Me.GetCodeControl
            Me.MnuDefineEditorColors.Text = String.Format("Define editor colors for {0} language", cod.Document.ParserName)
            Me.MnuOpenConsoleHere.Text = String.Format("Open a system console at {0} ", UltraStrings.GetFolder(cod.Document.FileName))
            Me.MnuExploreCurrentFileFolder.Text = String.Format("Explore {0} folder", UltraStrings.GetShortFileName(cod.Document.FileName))
        End If

        Me.MnuDefineEditorColors.Visible = cf
        Me.MnuOpenConsoleHere.Visible = cf
        Me.MnuExploreCurrentFileFolder.Visible = cf
    End Sub

    ''' <summary>
    ''' Moving the window also updates the saved normal-state bounds.
    ''' </summary>
    Private Sub MainForm_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        TrackWindowState()
    End Sub

    ''' <summary>
    ''' Opens the Go To Anywhere tool as a modal dialog.
    ''' </summary>
    Private Sub MnuGotoAnywhere_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuGotoAnywhere.Activate
        Dim goToAnywhere As New Tools.GoToAnywhere
        goToAnywhere.ShowDialog()
    End Sub


    ''' <summary>
    ''' Standard form disposal: the components container is disposed only on an explicit dispose,
    ''' and the base Dispose runs in Finally so it is reached even if that step throws.
    ''' </summary>
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
