' Handlers and helpers for the main window. They restore and save the docking and toolbar layouts
' and the window bounds, run the menu commands for bookmarks, folding, find, printing, save-as and
' panels, and open documentation either in a browser or in a docked NetBrowser. Three timers do
' background work: one offers program and module updates, one refreshes the title bar and delivers
' pending messages, and one opens files requested through *.jiof drop files. Update results pass
' between the update-check menu handler and the updates timer through
' Updater.UpdateModulesDialog.ModUpdates, where Nothing means there is nothing to offer.
Imports System.Xml.Serialization
Imports System.IO
Imports JungleCore
Imports GalmeRex

Partial Friend Class MainForm
    Inherits System.Windows.Forms.Form

    Private Sub LoadLayout()
        ' A Static local keeps its value between calls on the same form, so layouts are restored
        ' at most once per form.
        Static Done As Boolean

        ' Done is not set on this path, so a later call can still restore the layouts once Prefs
        ' exists.
        If Prefs Is Nothing Then
            WriteInConsole("Aborted!", True)
            Return
        End If

        If Not Done Then
            Done = True


            Me.DCFindAndReplace.Close()
            Me.DcSuperTree1.Collapsed = True
            With Prefs.Page("General")
                If .Value("SAVELAYOUT", True) Then


                    ' The factory layouts are captured before any saved layout is applied, so they
                    ' always hold the designer defaults rather than the user's arrangement.
                    FactoryDockingLayout = Me.DockingEngine.GetLayout

                    If System.IO.File.Exists(Persistence.Folders.Settings() + "\junglelayout.xml") Then
                        Try
                            Dim fr As New FileStream(Persistence.Folders.Settings() & "\junglelayout.xml", FileMode.Open, FileAccess.Read)
                            Dim ls As New StreamReader(fr)


                            ' A layout that cannot be applied is ignored, and the engine keeps the
                            ' factory layout captured above.
                            Try
                                Padre.DockingEngine.SetLayout(ls.ReadToEnd)
                            Catch
                            End Try

                            ls.Close()
                            fr.Close()
                        Catch
                        End Try

                    End If

                    ' Toolbars follow the same pattern as docking: capture the factory layout
                    ' first, then apply the saved one if its file exists.
                    FactoryBarLayout = Me.ToolbarEngine.GetLayout
                    If System.IO.File.Exists(Persistence.Folders.Settings() & "\junglebarlayout.xml") Then
                        Try
                            Dim bfr As New FileStream(Persistence.Folders.Settings() & "\junglebarlayout.xml", FileMode.Open, FileAccess.Read)
                            Dim bls As New StreamReader(bfr)

                            Try
                                Padre.ToolbarEngine.SetLayout(bls.ReadToEnd)
                            Catch
                            End Try

                            bls.Close()
                            bfr.Close()
                        Catch
                        End Try
                    End If


                Else
                    ' With SAVELAYOUT off, the saved files are not read, but the factory layouts
                    ' are still captured.
                    FactoryDockingLayout = Me.DockingEngine.GetLayout
                    FactoryBarLayout = Me.ToolbarEngine.GetLayout
                End If
            End With
        End If


    End Sub 'LoadLayout

    Private Sub MnuCheckUpdates_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuCheckUpdates.Activate


        Dim newpack As Integer
        Dim downloaded As Boolean
        ' The module check runs only when CheckUpdates returns an empty string.
        If Updater.CheckUpdates(downloaded, True, newpack) = "" Then
            WriteInConsole("Checking for mod updates", True)
            Dim m As New RunTimeMessage(Padre)
            m.Info.Text = "Analyzing module updates..."
            m.Text = "Module updater..."
            ' Refresh paints the progress window before the blocking module check starts, which
            ' would otherwise leave it blank.
            m.Show()
            m.Refresh()
            Updater.UpdateModulesDialog.ModUpdates = Updater.CheckForModuleUpdates(False)
            m.Close()

            If Updater.UpdateModulesDialog.ModUpdates IsNot Nothing Then
                ' An empty list is turned into Nothing, so that Nothing is the one state meaning
                ' there is nothing to offer. The updates timer and the message below both test for
                ' Nothing.
                If Updater.UpdateModulesDialog.ModUpdates.Count = 0 Then

                    Updater.UpdateModulesDialog.ModUpdates = Nothing
                Else

                    ' If the list doesn't contain updates
                    If Not Updater.UpdateModulesDialog.ModUpdates.Any(Function(upd) upd.UpdateRequired) Then

                        ' Forget about updates
                        Updater.UpdateModulesDialog.ModUpdates = Nothing
                    End If
                End If
            End If
            WriteInConsole("Done", True)

            ' This message also appears when the list held only entries with UpdateRequired False,
            ' because those lists were set to Nothing above.
            If Updater.UpdateModulesDialog.ModUpdates Is Nothing Then IOUtils.Msg("No module updates where found.")
        End If


    End Sub

    Friend Sub LoadFormConfig()
        Dim configFile As String = Persistence.Folders.Settings() & "\JungleMetrics.xml"
        If System.IO.File.Exists(configFile) Then
            ' The window bounds and state are read back as a JungleMetrics object written by
            ' SaveFormConfig.
            Dim serializer As New XmlSerializer(GetType(JungleMetrics))
            Dim stream As FileStream = Nothing
            Try
                stream = Persistence.SecureFileStream(configFile, FileMode.Open, FileAccess.Read)
            Catch
                ' If the file cannot be opened, the method returns before EnsureFormIsVisible, and
                ' the window keeps its current bounds.
                Return
            End Try
            If stream Is Nothing Then Return
            Try
                ' A failed deserialization, or a result that is not a JungleMetrics, ends in the
                ' empty Catch, and the bounds stay unchanged. The Finally block still closes the
                ' stream.
                Dim metrics As JungleMetrics = TryCast(serializer.Deserialize(stream), JungleMetrics)
                DesktopBounds = metrics.Rectangle
                WindowState = metrics.WindowStatus
            Catch ex As Exception
            Finally
                If stream IsNot Nothing Then stream.Close()
            End Try
        Else
            ' With no saved metrics, the window fills the working area of the first screen and
            ' starts maximized.
            DesktopBounds = Screen.AllScreens(0).WorkingArea
            WindowState = FormWindowState.Maximized
        End If
        IOUtils.EnsureFormIsVisible(Me)
    End Sub

    Public Sub SaveFormConfig()
        ' A minimized window is restored first, so the saved WindowStatus is never Minimized and
        ' the next launch does not start hidden in the taskbar.
        If WindowState = FormWindowState.Minimized Then
            WindowState = FormWindowState.Normal
        End If
        Dim configFile As String = Persistence.Folders.Settings() & "\JungleMetrics.xml"
        Dim metrics As New JungleMetrics
        metrics.Rectangle = serializableWinPosition
        metrics.WindowStatus = WindowState
        Dim serializer As New XmlSerializer(metrics.GetType)
        ' If SecureFileStream gives back Nothing, no metrics are written and the previous file is
        ' not overwritten.
        Dim stream As FileStream = Persistence.SecureFileStream(configFile, FileMode.Create, FileAccess.Write)
        If stream IsNot Nothing Then
            serializer.Serialize(stream, metrics)
            stream.Close()
        End If
    End Sub

    Private Sub MnuToggleBookmark_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuToggleBookmark.Activate
        Dim editor As EditorControl = GetCodeControl()
        ' Each bookmark command acts only on the editor returned by GetCodeControl and does
        ' nothing when there is none.
        If editor IsNot Nothing Then editor.ToggleBookmark()
    End Sub

    Private Sub MnuNextBookmark_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuNextBookmark.Activate
        Dim editor As EditorControl = GetCodeControl()
        If editor IsNot Nothing Then editor.GotoNextBookmark()
    End Sub

    Private Sub MnuPreviousBookmark_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuPreviousBookmark.Activate
        Dim editor As EditorControl = GetCodeControl()
        If editor IsNot Nothing Then editor.GotoPreviousBookmark()
    End Sub

    Private Sub MnuClearBookmarks_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuClearBookmarks.Activate

        ' Clearing bookmarks covers every loaded document, not just the active one. A failure in
        ' one document is swallowed so the rest are still cleared.
        For Each db As BaseLanguage In DocCollection.Files
            If Not db Is Nothing Then
                Try
                    db.ClearAllBookmarks()
                Catch
                End Try
            End If
        Next

    End Sub


    Private Sub MnuFoldAtDefinitionLevel_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFoldAtDefinitionLevel.Activate
        Dim editor As EditorControl = GetCodeControl()
        If editor Is Nothing Then Return
        editor.Document.FoldFunctions()
    End Sub

    Private Sub MnuFoldAll_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFoldAll.Activate
        Dim editor As EditorControl = GetCodeControl()
        If editor Is Nothing Then Return
        ' Folding(False) collapses every fold and Folding(True), in the next handler, expands them
        ' again.
        editor.Folding(False)
    End Sub


    Private Sub MnuUnfoldAll_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuUnfoldAll.Activate
        Dim editor As EditorControl = GetCodeControl()
        If editor Is Nothing Then Return
        editor.Folding(True)
    End Sub

    Private Sub MnuFindAndReplace_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFind.Activate

        DCFindAndReplace.ShowMe(False)

    End Sub

    Private Sub MnuPrintPageSetUp_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuPrintPageSetUp.Activate

        Dim prin As EditorControl = GetCodeControl()
        If prin Is Nothing Then IOUtils.Msg("There's no active document to print.") : Exit Sub

        ' The page setup dialog is bound to the editor's PrintDocument, so the settings chosen
        ' there apply to the next preview or print.
        prin.Codigo2.Printing.PageSetupDialog.Document = prin.Codigo2.Printing.PrintDocument
        prin.Codigo2.Printing.PageSetupDialog.ShowDialog()

    End Sub

    Private Sub MnuPrintOptions_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuPrintOptions.Activate

        Dim prin As EditorControl = GetCodeControl()
        If prin Is Nothing Then IOUtils.Msg("There's no active document to print.") : Exit Sub

        ' The options are copied into the dialog and read back after it runs, so the editor's
        ' print options take whatever the dialog holds on return.
        prin.Codigo2.Printing.PrintOptionsDialog.Options = prin.Codigo2.Printing.Options
        prin.Codigo2.Printing.ExecutePrintOptionsDialog()
        prin.Codigo2.Printing.Options = prin.Codigo2.Printing.PrintOptionsDialog.Options

    End Sub

    Private Sub MnuPrintPreview_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuPrintPreview.Activate
        Dim prin As EditorControl = GetCodeControl()
        If prin Is Nothing Then IOUtils.Msg("There's no active file to print.") : Exit Sub

        prin.Codigo2.Printing.PrintPreviewDialog.ShowIcon = False
        prin.Codigo2.Printing.ExecutePrintPreviewDialog()

    End Sub

    Private Sub MnuPrintDocument_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuPrintDocument.Activate

        ' With On Error Resume Next, a statement that raises an error is skipped and execution
        ' continues at the next one.
        On Error Resume Next

        Dim prin As EditorControl = GetCodeControl()
        If prin Is Nothing Then IOUtils.Msg("There's no active document to print.") : Exit Sub

        Dim printResult As Windows.Forms.DialogResult = prin.Codigo2.Printing.ExecutePrintDialog
        ' Printing starts only after the print dialog returns OK.
        If printResult = Windows.Forms.DialogResult.OK Then
            prin.Codigo2.Printing.Print()
        End If

    End Sub

    Private Sub MnuFile_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles MnuFile.BeforePopup

        ' Print is enabled only while an editor is active.
        If GetCodeControl() Is Nothing Then
            MnuPrint.Enabled = False
        Else
            MnuPrint.Enabled = True
        End If

        Me.MnuRecentSolutions.Items.Clear()
        ' Each recent list is left with one empty item. MnuRecentSolutions_BeforePopup rebuilds
        ' the solutions list when that submenu opens.
        MnuRecentSolutions.Items.Add("")
        Me.MnuRecentDocuments.Items.Clear()
        MnuRecentDocuments.Items.Add("")
    End Sub

    Private Sub UpdatesTimes_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles UpdatesTimes.Tick

        ' Nothing is offered while a solution is loading. The next tick tries again.
        If DCSolutionExplorer.Solution.LoadingSolution Then Exit Sub

        ' The timer is stopped while this handler runs, so ticks during the modal dialogs below
        ' cannot start a second round. It is re-enabled at the end.
        Me.UpdatesTimes.Enabled = False


        ' OfficialVersion is compared with the version string built into this form. After the
        ' prompt it is set to that string, so the program update is offered once, and only when
        ' OfficialVersion is non-empty.
        If OfficialVersion <> "16.06.22-A" And OfficialVersion <> "" Then
            If UpdateNowForm.AskUpdate(False) = MsgBoxResult.Yes Then
                Updater.UpdateJungle(False)
            End If
            OfficialVersion = "16.06.22-A"

        ElseIf Updater.UpdateModulesDialog.ModUpdates IsNot Nothing Then
            Dim updV As New FrmModUpdater(AddressOf StartUp.DownloadFile, AddressOf IOUtils.UnzipFile)
            updV.Owner = Me
            updV.PreloadedList = Updater.UpdateModulesDialog.ModUpdates
            updV.OnlyUpdates = False
            ' The shared list is cleared before any dialog opens, so each batch of module updates
            ' is offered once. The updater window keeps its own copy in PreloadedList.
            Updater.UpdateModulesDialog.ModUpdates = Nothing
            ' When ShowDialog is False, the updater opens without asking. Otherwise the user is
            ' asked first. In both cases ShowDialog is True afterwards.
            If Not Updater.UpdateModulesDialog.ShowDialog OrElse MsgBox("There are some module updates available." + vbCr + "Do you want to see the updates list now?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Module updates available") = MsgBoxResult.Yes Then
                updV.ShowDialog(Persistence.Folders.Temp, Persistence.Folders.BackUps)
                If updV.UpdatedModules > 0 Then
                    ' The database is refreshed only when at least one module was actually
                    ' updated.
                    MonkeyLanguage.MonkeyLanguageDocument.RefreshMonkeyDatabase()
                End If
            End If
            Updater.UpdateModulesDialog.ShowDialog = True
        End If

        Me.UpdatesTimes.Enabled = True
    End Sub

    Private Sub CheckEditorActions_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles CheckEditorActions.Tick
        Dim editor As EditorControl = GetCodeControl()
        If editor IsNot Nothing Then editor.CheckActions()


        ' The title is rebuilt on every tick, so it follows solution loads and unloads without an
        ' explicit notification.
        Dim TitleVersion As String = AppName & " 16.06.22-A"

        If SDK_Mode Then TitleVersion &= " (SDK MODE)"


        If DCSolutionExplorer.SolutionLoaded Then
            Me.Text = UltraStrings.GetShortFileName(DCSolutionExplorer.Solution.SolutionFilename) & " - " & TitleVersion
        Else
            Me.Text = TitleVersion
        End If

        If JungleLiteMessage IsNot Nothing Then
            If JungleLiteMessage <> "" Then
                Dim msgjl As String = JungleLiteMessage
                ' The message is cleared before Msg shows it. A tick that fires while the message
                ' box is open then finds an empty string and does not show the same text again.
                JungleLiteMessage = ""
                IOUtils.Msg(msgjl)
            End If
        End If

        ' The Static counter makes the connection check run once every 100 ticks. For example,
        ' ticks 1 to 99 only increment j, and tick 100 runs the check and resets j to 0.
        Static j As Integer = 0
        j += 1
        If j = 100 Then
            DCConsole.CheckConnectionsProtection()
            j = 0
        End If

        If ToolBarBuyJungle.Visible Then ToolBarBuyJungle.Visible = False
        If RequireCollect Then RequireCollect = False
    End Sub

    Private Sub WindowsExplorerTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WindowsExplorerTimer.Tick
        ' End terminates the whole process at once, without the normal form closing sequence.
        If NeedsToClose Then End
        ' The FileReloader is created lazily on the first tick and then reused on every tick.
        If fileReloader Is Nothing Then fileReloader = New FileReloader
        fileReloader.Check()

        ' The Dir test is a quick way to leave when no *.jiof request files are waiting.
        If Dir(Persistence.Folders.StaticTemporaryFolder & "\*.jiof") = "" Then Exit Sub
        Dim files() As String = IO.Directory.GetFiles(Persistence.Folders.StaticTemporaryFolder, "*.jiof")
        Try
            If files.Length > 0 Then

                ' The timer is stopped while files are opened, so a slow load cannot overlap the
                ' next tick. The Finally block re-enables it on every exit path.
                WindowsExplorerTimer.Enabled = False
                For Each f As String In files
                    Dim ff As Integer = FreeFile()
                    Try
                        ' If the request file cannot be opened, for example while its writer still
                        ' holds it, it is skipped and not deleted, so a later tick retries it.
                        FileOpen(ff, f, OpenMode.Input, OpenAccess.Read, OpenShare.LockRead, -1)
                    Catch
                        Continue For
                    End Try
                    Dim file As String = ""
                    Try
                        ' The first line of the request file is the path to open. If it cannot be
                        ' read, the path stays empty and the request is dropped after the file is
                        ' deleted.
                        file = LineInput(ff)
                    Catch
                    End Try

                    ' Surrounding quotes are removed, so a line reading "main.monkey" with quotes
                    ' becomes main.monkey.
                    If file.StartsWith("""") Then file = Mid(file, 2)
                    If file.EndsWith("""") Then file = Strings.Left(file, Len(file) - 1)
                    FileClose(ff)

                    Try
                        ' The request file is deleted after it is read, so the same request is not
                        ' handled again on the next tick.
                        Kill(f)
                    Catch ex As Exception

                    End Try
                    If file = "" Then Continue For

                    Dim bf As BaseLanguage

                    ' A file that is not loaded yet is loaded and given an open editor. A file
                    ' that is already loaded either has its existing editor brought up or gets an
                    ' editor opened.
                    If DocCollection.GetFileLoaded(file) Is Nothing Then


                        bf = DocCollection.LoadAFile(file, True)

                        If bf IsNot Nothing AndAlso Not bf.EditorOpen Then
                            bf.EditorOpen = True

                        End If

                        If WindowState = FormWindowState.Minimized Then
                            WindowState = FormWindowState.Maximized
                        End If

                    Else

                        bf = DocCollection.GetFileLoaded(file)
                        If bf.EditorOpen Then
                            bf.EditorControl.Open()
                            If WindowState = FormWindowState.Minimized Then
                                WindowState = FormWindowState.Maximized
                            End If
                        Else
                            bf.EditorOpen = True
                        End If


                    End If
                    ' The main window is brought to the foreground after each requested file, so
                    ' it comes in front of the window the request came from.
                    JungleWindowsExplorerIntegration.JungleRunner.Win32Helper.SetForegroundWindow(Handle)


                Next
                WindowsExplorerTimer.Enabled = True
            End If
        Catch
        Finally
            WindowsExplorerTimer.Enabled = True
        End Try
    End Sub

    Private Sub MnuReplace_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuReplace.Activate
        DCFindAndReplace.ShowMe(True)
    End Sub

    Private Sub MnuFindNext_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFindNext.Activate
        DCFindAndReplace.ButFindNext.PerformClick()
    End Sub

    Private Sub MnuFindPrevious_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFindPrevious.Activate
        DCFindAndReplace.PerformSearch(False)
    End Sub

    Private Sub MnuSaveAs_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuSaveAs.Activate
        Dim db As EditorControl = GetCodeControl()
        If db Is Nothing Then IOUtils.Msg("No document selected.") : Exit Sub

        Dim sav As New SaveFileDialog
        sav.AutoUpgradeEnabled = True

        Dim ext As String = ""
        Try
            ' The extension is the text after the last dot of the file name. For example, main.monkey gives
            ' ".monkey" and the filter ".monkey filename|*.monkey".
            ext = Path.GetExtension(UltraStrings.GetShortFileName(db.Document.FileName))
        Catch

        End Try
        ' A bare extension without a dot gets one added, so the filter pattern stays of the form
        ' *.ext.
        If ext <> "" Then
            If ext.StartsWith(".") = False Then ext = "." & ext
        End If
        sav.Filter = ext & " filename|*" & ext
        sav.CheckPathExists = True
        sav.InitialDirectory = UltraStrings.GetFolder(db.Document.FileName)

        sav.ShowDialog()

        If sav.FileName <> "" Then
            ' Choosing the document's own path is treated as a plain save.
            If sav.FileName = db.Document.FileName Then
                db.Document.SaveMe("")
            ElseIf DocCollection.GetFileLoaded(sav.FileName) Is Nothing Then
                Dim cod As BaseLanguage
                ' A standalone document is renamed in place. A document that is not standalone
                ' keeps its path, and only a copy is written under the new name.
                If db.Document.IsStandAlone Then
                    cod = db.Document

                    Dim st As Boolean = cod.TextSource.Modified

                    ' Modified is cleared before the document leaves the collection and its
                    ' connections are dropped.
                    cod.TextSource.Modified = False
                    DocCollection.Files.Remove(db.Document)
                    cod.ClearConnections()
                    Try
                        ' The compilation cluster is removed while FileName still holds the old
                        ' path. After the rename below, the old cluster could no longer be found
                        ' by name.
                        Padre.DCBackgroundCompiler.RemoveCompilationCluster(db.Document.FileName)
                    Catch

                    End Try
                    cod.FileName = sav.FileName
                    cod.SaveMe("")
                    ' The renamed document goes back into the collection, and the tree and the
                    ' document's internal definitions are refreshed for the new name.
                    DocCollection.Files.Add(cod)
                    Padre.DcSuperTree1.NotifyChanges(cod)
                    cod.InternalDefs()
                Else
                    Dim copyfile As String = db.Document.FileName
                    ' FileName is switched to the new path only for SaveMe and then set back, so
                    ' the open document keeps its original path.
                    db.Document.FileName = sav.FileName
                    db.Document.SaveMe("")
                    db.Document.FileName = copyfile
                    IOUtils.Msg("A copy of this document has been saved.")
                End If

            Else
                IOUtils.Msg("The document could not be saved because there's another document with the same name already opened.")

            End If
        End If
    End Sub

    Private Sub MnuFloatPanel_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuFloatPanel.Activate
        ' The panel context menu keeps its event arguments in Tag. Each panel command takes them
        ' and clears Tag at once, so a later command cannot act on a stale panel.
        Dim p As TD.SandDock.ShowControlContextMenuEventArgs = TryCast(Padre.MnuHiddenMenuForPanels.Tag, TD.SandDock.ShowControlContextMenuEventArgs)
        Padre.MnuHiddenMenuForPanels.Tag = Nothing

        If p IsNot Nothing Then
            ' Float is applied only when the panel's rules allow floating and it is not already
            ' floating. Either way, the panel is then kept on screen.
            If p.DockControl.DockingRules.AllowFloat AndAlso p.DockControl.DockSituation <> TD.SandDock.DockSituation.Floating Then
                p.DockControl.OpenFloating()
            End If

            IOUtils.EnsureFormIsVisible(p.DockControl)
        End If

    End Sub

    Private Sub MnuDockPanel_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuDockPanel.Activate
        Dim p As TD.SandDock.ShowControlContextMenuEventArgs = TryCast(Padre.MnuHiddenMenuForPanels.Tag, TD.SandDock.ShowControlContextMenuEventArgs)

        Padre.MnuHiddenMenuForPanels.Tag = Nothing
        If p IsNot Nothing Then
            ' Docking requires AllowDockRight. The panel is then expanded even if it was already
            ' docked.
            If p.DockControl.DockingRules.AllowDockRight AndAlso p.DockControl.DockSituation <> TD.SandDock.DockSituation.Docked Then
                p.DockControl.OpenDocked()
            End If
            p.DockControl.Collapsed = False

        End If
    End Sub

    Private Sub MnuAutoHidePanel_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuAutoHidePanel.Activate
        Dim p As TD.SandDock.ShowControlContextMenuEventArgs = TryCast(Padre.MnuHiddenMenuForPanels.Tag, TD.SandDock.ShowControlContextMenuEventArgs)
        Padre.MnuHiddenMenuForPanels.Tag = Nothing
        If p IsNot Nothing Then
            ' Auto-hide only collapses a panel that is docked and currently expanded.
            If p.DockControl.DockSituation = TD.SandDock.DockSituation.Docked Then
                If p.DockControl.Collapsed = False Then
                    p.DockControl.Collapsed = True
                End If
            End If
        End If
    End Sub

    Private Sub MnuHidePanel_Activate(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MnuHidePanel.Activate
        Dim p As TD.SandDock.ShowControlContextMenuEventArgs = TryCast(Padre.MnuHiddenMenuForPanels.Tag, TD.SandDock.ShowControlContextMenuEventArgs)
        Padre.MnuHiddenMenuForPanels.Tag = Nothing
        If p IsNot Nothing Then
            ' A panel is closed only when it allows closing. Otherwise the command does nothing.
            If p.DockControl.AllowClose Then
                p.DockControl.Close()
            End If

        End If
    End Sub

    Private Sub MnuEdit_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles MnuEdit.BeforePopup
        ' The rename item is reset on every popup and stays hidden unless the active document
        ' offers a token to rename.
        Me.MnuRenameToken.Text = String.Empty
        MnuUndo.Text = "Undo"
        Dim prin As EditorControl = GetCodeControl()
        If prin IsNot Nothing Then
            ' The label follows the editor's state: a window docked as a document offers
            ' detaching, and any other state offers docking back.
            If prin.DockSituation = TD.SandDock.DockSituation.Document Then
                MnuMaximizeEditor.Text = "Detach and maximize document window"
            Else
                MnuMaximizeEditor.Text = "Dock document window"
            End If
            Dim rename As String = prin.Document.RenameCurrentTokenMnuText()
            If rename IsNot Nothing AndAlso rename <> String.Empty Then
                MnuRenameToken.Text = String.Format("Rename {0}...", prin.Document.RenameCurrentTokenMnuText)
            End If
        End If

        MnuRenameToken.Visible = (MnuRenameToken.Text <> String.Empty)
    End Sub

    Private Sub ShowMonkeyDocs() Handles MnuShowMonkeyDocs.Activate
        ' With ExternalBrowser set, the location is handed to the user's default browser.
        ' Otherwise a docked NetBrowser shows it.
        If CBool(Prefs.Page("General").Value("ExternalBrowser", False)) Then
            Dim Browser As New Process
            Browser.StartInfo.FileName = NetBrowser.GetDefaultBrowser()
            ' The location is wrapped in quotes so a path with spaces reaches the browser as one
            ' argument.
            Browser.StartInfo.Arguments = """" & NetBrowser.MonkeyDocsLocation & """"
            Browser.Start()
        Else
            Dim overview As New NetBrowser

            overview.Manager = DockingEngine
            overview.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate)
            overview.ShowMonkeydocs()
        End If
    End Sub

    Private Sub ShowJungleIdeDocs() Handles MnuShowJungleDocs.Activate
        ' The manual goes through NavigateTo, so the ExternalBrowser preference applies to it as
        ' well.
        NavigateTo("http://manual.example/")
    End Sub

    ''' <summary>
    ''' Opens url in the user's default browser when ExternalBrowser is set. Otherwise it opens a
    ''' new docked NetBrowser managed by the main docking engine and navigates there.
    ''' </summary>
    Sub NavigateTo(url As String)
        If CBool(Prefs.Page("General").Value("ExternalBrowser", False)) Then
            Dim Browser As New Process
            Browser.StartInfo.FileName = NetBrowser.GetDefaultBrowser()
            Browser.StartInfo.Arguments = """" & url & """"
            Browser.Start()
        Else
            Dim overview As New NetBrowser

            overview.Manager = Padre.DockingEngine
            overview.OpenDocument(TD.SandDock.WindowOpenMethod.OnScreenActivate)
            overview.NavigateTo(url)

        End If
    End Sub

    Private Sub MnuRecentSolutions_BeforePopup(ByVal sender As Object, ByVal e As TD.SandBar.MenuPopupEventArgs) Handles MnuRecentSolutions.BeforePopup
        ' The list is rebuilt each time the submenu opens, so it always reflects the current
        ' history.
        Me.MnuRecentSolutions.Items.Clear()
        ' The history file is loaded lazily, on the first popup that finds the list not yet
        ' loaded.
        If Not DocCollection.RecentSolutions.Loaded Then
            DocCollection.RecentSolutions.Load(DocCollection.SolutionsHistoryFile)
        End If

        For Each it As String In DocCollection.RecentSolutions.GetList
            Dim menu As New TD.SandBar.MenuButtonItem(it)

            Me.MnuRecentSolutions.Items.Add(menu)
            ' Every entry uses the same MnuLoadSolutionHandler, which receives the clicked item as
            ' its sender.
            AddHandler menu.Activate, AddressOf MnuLoadSolutionHandler

        Next

    End Sub
End Class
