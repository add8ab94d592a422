' Keeps a dockable outline tree of open source files: one top-level node per file, with Monkey
' documents split into group nodes for functions, classes, interfaces, constants, globals and
' notes. NotifyChanges finds or creates a file's node and hands it to ModifyFile, which rebuilds
' the groups from the document's parsed keywords. Each node's ClickLink is either a bare file name
' or "file?line". NodeAction uses that form to open the file or jump to the declaration.
' RefreshTreeMode hides every file node except the current document's, unless the show-all button
' is checked. RemoveDocument drops a file's node when its document goes away.
Imports JungleCore
Imports JungleSuperTree

Friend Class DCSuperTree
    Inherits TD.SandDock.UserDockableWindow

    ''' <summary>
    ''' Its DocChanged event re-runs RefreshTreeMode, so the tree follows the active document only
    ''' once this field has been assigned.
    ''' </summary>
    Friend WithEvents MForm As MainForm

    ''' <summary>
    ''' Top-level nodes are matched on ClickLink, which holds the full file name. An existing node
    ''' is refreshed in place and the method returns early, skipping the sort and ShowChanges below;
    ''' ModifyMonkeyfile's own Invalidate does the repaint.
    ''' </summary>
    Friend Sub NotifyChanges(ByVal File As BaseLanguage)
        For Each sn As SuperTreeNode In SuperTreeViewer1.GetMainNode.Nodes
            If sn.ClickLink = File.FileName Then
                ModifyFile(sn, File)
                Return
            End If
        Next

        ' A file seen for the first time gets a node labelled with its short name, while the full
        ' name is kept in ClickLink as the key for later updates and removal.
        Dim NewNode As New SuperTreeNode
        NewNode.DisplayName = JungleCore.ultraStrings.GetShortFileName(File.FileName)
        NewNode.ClickLink = File.FileName
        SuperTreeViewer1.GetMainNode.Nodes.Add(NewNode)

        ModifyFile(NewNode, File)

        ' The file list is re-sorted only when a stand-alone file is added; other new nodes stay
        ' at the end in insertion order.
        If File.IsStandAlone Then
            SuperTreeViewer1.GetMainNode.Sort()
        End If

        SuperTreeViewer1.ShowChanges()
    End Sub

    ''' <summary>
    ''' Only Monkey documents get outline content; any other BaseLanguage leaves the node as a
    ''' childless file entry.
    ''' </summary>
    Friend Sub ModifyFile(ByVal node As SuperTreeNode, ByVal File As BaseLanguage)
        Dim MonkeyFile As MonkeyLanguage.MonkeyLanguageDocument = TryCast(File, MonkeyLanguage.MonkeyLanguageDocument)
        If MonkeyFile IsNot Nothing Then
            Me.ModifyMonkeyfile(node, MonkeyFile)
        End If
    End Sub

    ''' <summary>
    ''' The outline is rebuilt on every call, but the group nodes are reused so that their expanded
    ''' state survives. Classes and interfaces are expected to keep their expanded state across
    ''' rebuilds through name lookup.
    ''' </summary>
    Private Sub ModifyMonkeyfile(ByVal node As SuperTreeNode, ByVal file As MonkeyLanguage.MonkeyLanguageDocument)
        Dim functions As SuperTreeNode, classes As SuperTreeNode, constants As SuperTreeNode, globals As SuperTreeNode, interfaces As SuperTreeNode, notes As SuperTreeNode

        'Create main nodes if not present
        If node.Nodes.Count = 0 Then
            Dim snNew As SuperTreeNode

            snNew = New SuperTreeNode
            snNew.DisplayName = "Functions"
            node.Nodes.Add(snNew)
            snNew.Visible = False

            snNew = New SuperTreeNode
            snNew.DisplayName = "Classes"
            node.Nodes.Add(snNew)
            snNew.Visible = False

            snNew = New SuperTreeNode
            snNew.DisplayName = "Interfaces"
            node.Nodes.Add(snNew)
            snNew.Visible = False

            snNew = New SuperTreeNode
            snNew.DisplayName = "Constants"
            node.Nodes.Add(snNew)
            snNew.Visible = False

            snNew = New SuperTreeNode
            snNew.DisplayName = "Globals"
            node.Nodes.Add(snNew)
            snNew.Visible = False

            snNew = New SuperTreeNode
            snNew.DisplayName = "Notes"
            node.Nodes.Add(snNew)
            snNew.Visible = False

            node.Sort()
        End If

        functions = Nothing
        classes = Nothing
        constants = Nothing
        globals = Nothing
        interfaces = Nothing
        notes = Nothing
        ' The groups are found again by display name on every call, and their icons are reassigned
        ' each time. This lookup depends on the names used when the groups were created.
        For Each sn As SuperTreeNode In node.Nodes
            If sn.DisplayName = "Functions" Then
                functions = sn
                functions.ImageIndex = AutolistImageIndex.Function
            ElseIf sn.DisplayName = "Classes" Then
                classes = sn
                classes.ImageIndex = AutolistImageIndex.Class
            ElseIf sn.DisplayName = "Constants" Then
                constants = sn
                constants.ImageIndex = AutolistImageIndex.Const
            ElseIf sn.DisplayName = "Globals" Then
                globals = sn
                globals.ImageIndex = AutolistImageIndex.Global
            ElseIf sn.DisplayName = "Interfaces" Then
                interfaces = sn
                interfaces.ImageIndex = AutolistImageIndex.Interface
            ElseIf sn.DisplayName = "Notes" Then
                notes = sn
                notes.ImageIndex = AutolistImageIndex.Mark
            End If
        Next

        'Clear the nodes for now, and add subnodes based on names.
        functions.Nodes.Clear()
        globals.Nodes.Clear()
        constants.Nodes.Clear()
        notes.Nodes.Clear()

        'Need to preserve the "Expanded' state of the class and interface nodes:
        Dim ClassTable As New Dictionary(Of String, SuperTreeNode)
        For Each sn As SuperTreeNode In classes.Nodes
            If Not ClassTable.ContainsKey(sn.DisplayName) Then
                ClassTable.Add(sn.DisplayName, sn)
            End If
        Next
        Dim InterfaceTable As New Dictionary(Of String, SuperTreeNode)
        For Each sn As SuperTreeNode In interfaces.Nodes
            If Not InterfaceTable.ContainsKey(sn.DisplayName) Then
                InterfaceTable.Add(sn.DisplayName, sn)
            End If
        Next
        classes.Nodes.Clear()
        interfaces.Nodes.Clear()

        ' Nothing is rebuilt or shown when the document has no keyword data, or has neither
        ' children nor notes. In either case the groups just emptied stay empty until the next
        ' call.
        If file.DocKeywords IsNot Nothing Then

            If file.DocKeywords.Children IsNot Nothing Or file.DocKeywords.DocumentNotes.Count > 0 Then
                If file.DocKeywords.Children IsNot Nothing Then
                    For Each mKeyword In file.DocKeywords.Children

                        Dim NewNode As SuperTreeNode
                        Select Case mKeyword.Kind
                            Case MonkeyLanguage.eKeywordType.Function
                                NewNode = New SuperTreeNode
                                ' Mid with start 10 keeps everything from the tenth character
                                ' onward, dropping a fixed nine-character prefix. For example,
                                ' Mid("abcdefghijkl", 10) returns "jkl". The other cases do the
                                ' same with starts of 7 or 8.
                                NewNode.DisplayName = Mid(mKeyword.Declaration, 10)
                                ' The link appends the declaration's line after "?", which
                                ' NodeAction splits on the last "?" to jump there.
                                NewNode.ClickLink = file.FileName & "?" & mKeyword.DefinitionLine
                                functions.Nodes.Add(NewNode)
                                NewNode.ImageIndex = AutolistImageIndex.Function
                            Case MonkeyLanguage.eKeywordType.Const
                                NewNode = New SuperTreeNode
                                NewNode.DisplayName = Mid(mKeyword.Declaration, 7)
                                NewNode.ClickLink = file.FileName & "?" & mKeyword.DefinitionLine
                                NewNode.ImageIndex = AutolistImageIndex.Const
                                constants.Nodes.Add(NewNode)
                            Case MonkeyLanguage.eKeywordType.Global
                                NewNode = New SuperTreeNode
                                NewNode.DisplayName = Mid(mKeyword.Declaration, 8)
                                NewNode.ClickLink = file.FileName & "?" & mKeyword.DefinitionLine
                                globals.Nodes.Add(NewNode)
                                NewNode.ImageIndex = AutolistImageIndex.Global
                            Case MonkeyLanguage.eKeywordType.Class
                                Dim newclass As New SuperTreeNode
                                newclass.DisplayName = Mid(mKeyword.Declaration, 7)
                                newclass.ClickLink = file.FileName & "?" & mKeyword.DefinitionLine
                                classes.Nodes.Add(newclass)
                                newclass.ImageIndex = AutolistImageIndex.Class

                                ' Members named "super" or "self" are skipped. Each remaining
                                ' member is labelled and given an icon by
                                ' SetIconAndShortenDisplayName.
                                If mKeyword.Children IsNot Nothing Then
                                    For Each mSubKeyword In mKeyword.Children

                                        If Not ultraStrings.StrEquals(mSubKeyword.Shortname, "super") AndAlso Not ultraStrings.StrEquals(mSubKeyword.Shortname, "self") Then
                                            Dim SubNode As New SuperTreeNode
                                            SubNode.DisplayName = mSubKeyword.Declaration
                                            SubNode.ClickLink = file.FileName & "?" & mSubKeyword.DefinitionLine
                                            newclass.Nodes.Add(SubNode)
                                            SetIconAndShortenDisplayName(mSubKeyword, SubNode)
                                        End If

                                    Next
                                    ' The LocalsSorted preference defaults to True when unset.
                                    ' When it is off, members keep the order in which the parser
                                    ' listed them.
                                    If CBool(Prefs.Page("General").Value("LocalsSorted", True)) Then
                                        newclass.Sort()
                                    End If
                                End If
                                ' The expanded state is copied from the old node with the same
                                ' trimmed name, so a renamed class starts collapsed.
                                If ClassTable.ContainsKey(newclass.DisplayName) Then
                                    newclass.Expanded = ClassTable(newclass.DisplayName).Expanded
                                End If
                            Case MonkeyLanguage.eKeywordType.Interface
                                Dim newinterface As New SuperTreeNode
                                ' Unlike classes, the interface label keeps the full declaration
                                ' text, with no prefix trimmed.
                                newinterface.DisplayName = mKeyword.Declaration
                                newinterface.ClickLink = file.FileName & "?" & mKeyword.DefinitionLine
                                interfaces.Nodes.Add(newinterface)
                                newinterface.ImageIndex = AutolistImageIndex.Interface
                                If mKeyword.Children IsNot Nothing Then
                                    For Each mSubKeyword In mKeyword.Children
                                        If Not ultraStrings.StrEquals(mSubKeyword.Shortname, "super") AndAlso Not ultraStrings.StrEquals(mSubKeyword.Shortname, "self") Then
                                            Dim SubNode As New SuperTreeNode
                                            SubNode.DisplayName = mSubKeyword.Declaration
                                            SubNode.ClickLink = file.FileName & "?" & mSubKeyword.DefinitionLine
                                            newinterface.Nodes.Add(SubNode)
                                            SetIconAndShortenDisplayName(mSubKeyword, SubNode)
                                        End If
                                    Next
                                    If CBool(Prefs.Page("General").Value("LocalsSorted", True)) Then
                                        newinterface.Sort()
                                    End If
                                End If
                                If InterfaceTable.ContainsKey(newinterface.DisplayName) Then
                                    newinterface.Expanded = InterfaceTable(newinterface.DisplayName).Expanded
                                End If
                            ' Top-level fields, methods and locals are deliberately ignored. Any
                            ' kind not listed here also falls through without adding a node.
                            Case MonkeyLanguage.eKeywordType.Field
                            Case MonkeyLanguage.eKeywordType.Method
                            Case MonkeyLanguage.eKeywordType.Local

                        End Select
                    Next
                End If

                ' Document notes are listed only when StartUp.Registered is set; otherwise the
                ' Notes group stays empty and hidden.
                If StartUp.Registered Then
                    For Each Note In file.DocKeywords.DocumentNotes
                        Dim SubNode As New SuperTreeNode
                        SubNode.DisplayName = Note.Declaration
                        SubNode.ClickLink = file.FileName & "?" & Note.DefinitionLine
                        SubNode.ImageIndex = 6
                        notes.Nodes.Add(SubNode)
                    Next
                End If

                functions.Sort()
                globals.Sort()
                constants.Sort()
                classes.Sort()
                interfaces.Sort()
                notes.Sort()


                ' A group is shown only if it has at least one entry. A group whose Nodes
                ' collection is Nothing keeps whatever visibility it had.
                For Each sn As SuperTreeNode In node.Nodes
                    If sn.Nodes IsNot Nothing Then
                        If sn.Nodes.Count = 0 Then
                            sn.Visible = False
                        Else
                            sn.Visible = True
                        End If
                    End If
                Next

                SuperTreeViewer1.Invalidate()

            End If
        End If
    End Sub

    ''' <summary>
    ''' The declaration prefix removed depends on the member kind: 9 characters for functions, 7 for
    ''' globals and methods, and 6 for classes, constants and fields. Module, local, parameter and
    ''' the other listed kinds keep their full text and share the Local icon.
    ''' </summary>
    Private Sub SetIconAndShortenDisplayName(ByVal SubNode As MonkeyLanguage.KeyWord, ByVal NewNode2 As SuperTreeNode)
        Select Case SubNode.Kind
            Case MonkeyLanguage.eKeywordType.Class
                NewNode2.ImageIndex = AutolistImageIndex.Class
                NewNode2.DisplayName = Mid(NewNode2.DisplayName, 7)
            Case MonkeyLanguage.eKeywordType.Const
                NewNode2.ImageIndex = AutolistImageIndex.Const
                NewNode2.DisplayName = Mid(NewNode2.DisplayName, 7)
            Case MonkeyLanguage.eKeywordType.Field
                NewNode2.ImageIndex = AutolistImageIndex.Field
                NewNode2.DisplayName = Mid(NewNode2.DisplayName, 7)
            Case MonkeyLanguage.eKeywordType.Function
                NewNode2.ImageIndex = AutolistImageIndex.Function
                NewNode2.DisplayName = Mid(NewNode2.DisplayName, 10)
            Case MonkeyLanguage.eKeywordType.Global
                NewNode2.ImageIndex = AutolistImageIndex.Global
                NewNode2.DisplayName = Mid(NewNode2.DisplayName, 8)
            Case MonkeyLanguage.eKeywordType.Method
                NewNode2.ImageIndex = AutolistImageIndex.Method
                NewNode2.DisplayName = Mid(NewNode2.DisplayName, 8)
            Case MonkeyLanguage.eKeywordType.Module, MonkeyLanguage.eKeywordType.Local, MonkeyLanguage.eKeywordType.Parameter, MonkeyLanguage.eKeywordType.Framework, MonkeyLanguage.eKeywordType.LocalScope, MonkeyLanguage.eKeywordType.ResWord
                NewNode2.ImageIndex = AutolistImageIndex.Local
        End Select
    End Sub

    ''' <summary>
    ''' Only the first node whose ClickLink equals the file name is removed. ShowChanges runs only
    ''' when a node was actually removed.
    ''' </summary>
    Friend Sub RemoveDocument(ByVal Editor As BaseLanguage)
        Dim snFound As SuperTreeNode = Nothing
        For Each sn As SuperTreeNode In SuperTreeViewer1.GetMainNode.Nodes
            If sn.ClickLink = Editor.FileName Then
                snFound = sn
                Exit For
            End If
        Next

        If snFound IsNot Nothing Then
            SuperTreeViewer1.GetMainNode.Nodes.Remove(snFound)
            SuperTreeViewer1.ShowChanges()
        End If
    End Sub

    ''' <summary>
    ''' Docking changes and auto-hide popups can reset the window's colours, so the dark-layout
    ''' preference (default "False") is reapplied each time. This is skipped while StartUp.Padre is
    ''' unset.
    ''' </summary>
    Private Sub FixAutoColors(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.AutoHidePopupOpened, MyBase.DockSituationChanged
        If StartUp.Padre IsNot Nothing Then
            StartUp.Padre.SetDarkColors(CBool(Prefs.Page("General").Value("DarkLayout", "False")), Me)
        End If
    End Sub

    Private Sub DCSuperTree_FontChanged(sender As Object, e As System.EventArgs) Handles Me.FontChanged
        ' Row height follows the font: measured text height plus 4, with a floor of 14. A 13-pixel
        ' text gives 17; an 8-pixel text gives 12, which is raised to 14.
        Dim h As Integer = TextRenderer.MeasureText("Hello!", Font).Height + 4
        If h < 14 Then
            h = 14
        End If
        SuperTreeViewer1.NodeHeight = h
    End Sub

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        Me.SuperTreeViewer1.SelectedBackgroundColor = Color.FromArgb(255, 255, 242, 176)
        Me.SuperTreeViewer1.SelectedForeColor = SystemColors.WindowText

    End Sub


    Private Sub DebugLog(ByVal Text As String) Handles SuperTreeViewer1.DebugLog
        StartUp.WriteInConsole(Text, True)
    End Sub

    ''' <summary>
    ''' A link without "?" opens the file's editor. A link with "?" is split on its last "?" into a
    ''' path and a 1-based line number, so "game.monkey?12" opens "game.monkey" at Lines(11).
    ''' </summary>
    Private Sub SuperTreeViewer1_NodeAction(ByVal Sender As SuperTreeNode, ByVal e As System.Windows.Forms.MouseEventArgs) Handles SuperTreeViewer1.NodeAction
        If Sender.ClickLink IsNot Nothing AndAlso Sender.ClickLink <> "" Then
            If InStr(Sender.ClickLink, "?") = 0 Then
                Dim fileTemp As BaseLanguage = DocCollection.GetFileLoaded(Sender.ClickLink)
                If fileTemp IsNot Nothing Then
                    If Not fileTemp.EditorOpen Then
                        fileTemp.EditorOpen = True
                    End If
                    fileTemp.EditorControl.Open()
                End If
            Else
                Dim EntirePath As String, LineNo As Integer, LineText As String
                Dim doc As BaseLanguage
                Dim i As Integer

                EntirePath = Sender.ClickLink.Substring(0, Sender.ClickLink.LastIndexOf("?", System.StringComparison.OrdinalIgnoreCase))
                ' Val reads the leading digits and returns 0 when there are none. A line of 0
                ' fails the range check below, so no jump is made, but the combos are still
                ' updated.
                LineNo = CInt(Val(Sender.ClickLink.Substring(Sender.ClickLink.LastIndexOf("?", System.StringComparison.OrdinalIgnoreCase) + 1)))

                doc = DocCollection.GetFileLoaded(EntirePath)
                If doc IsNot Nothing Then
                    If LineNo >= 1 AndAlso LineNo <= doc.TextSource.Lines.Count Then
                        LineText = doc.TextSource.Lines(LineNo - 1)
                        ' The column i starts at 0 and advances past leading spaces and tabs,
                        ' stopping at the last character. For a line holding two tabs then "Foo",
                        ' i ends at 2, so the caret lands on the first non-blank character.
                        Dim crChar As Char = If(LineText.Length > 0, LineText(i), " "c)
                        Do While i < LineText.Length - 1 AndAlso (crChar = " "c OrElse crChar = vbTab)
                            i += 1
                            crChar = LineText(i)
                        Loop

                        StartUp.Padre.Jumps.JumpTo(doc.FileName, New Point(i, LineNo - 1), JumpManager.JumpPosition.Centered, True)
                    End If
                    ' Failures while refreshing the language tool combos, activating the window or
                    ' reselecting the node are swallowed, so a click never raises an error from
                    ' here.
                    Try
                        doc.UpdateLangToolCombos()
                    Catch
                    End Try
                End If
                Try
                    Me.Activate()
                    SuperTreeViewer1.SelectedNode = Sender
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' The first file node matching the name is always expanded. The view scrolls to it only when
    ''' nothing is selected, or when the current selection lies outside that file's subtree, so
    ''' selecting a declaration inside the file does not jump the view.
    ''' </summary>
    Friend Sub ShowNodeForFileName(filename As String)
        Dim selitem As SuperTreeNode = SuperTreeViewer1.SelectedNode
        Dim ShouldScroll As Boolean = False
        For Each Item As SuperTreeNode In SuperTreeViewer1.GetMainNode.Nodes
            If Item.ClickLink = filename Then
                If selitem Is Nothing Then
                    ShouldScroll = True
                Else
                    If IsSubNode(Item, selitem) Then
                        ShouldScroll = False
                    Else
                        ShouldScroll = True
                    End If
                End If
                If ShouldScroll Then
                    SuperTreeViewer1.EnsureVisible(Item, True)
                End If
                Item.Expanded = True
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True when possibleNode is targetNode itself or any descendant at any depth. Matching
    ''' is by reference, so an equal-looking node from another file does not count.
    ''' </summary>
    Private Function IsSubNode(ByVal targetNode As SuperTreeNode, ByVal possibleNode As SuperTreeNode) As Boolean
        If System.Object.ReferenceEquals(targetNode, possibleNode) Then
            Return True
        End If

        'Search children recursively.
        If targetNode.Nodes Is Nothing OrElse targetNode.Nodes.Count = 0 Then
            Return False
        Else
            Return targetNode.Nodes.Any(Function(node As SuperTreeNode) Me.IsSubNode(node, possibleNode))
        End If
    End Function

    Private Sub MForm_DocChanged() Handles MForm.DocChanged
        RefreshTreeMode()
    End Sub

    ''' <summary>
    ''' Each activation flips the checked state, saves it as the AllFilesShortcuts preference, and
    ''' reapplies visibility.
    ''' </summary>
    Private Sub ButShowAllFiles_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButShowAllFiles.Activate
        ButShowAllFiles.Checked = Not ButShowAllFiles.Checked
        Prefs.Page("General").Value("AllFilesShortcuts", "True") = ButShowAllFiles.Checked
        RefreshTreeMode()
    End Sub

    ''' <summary>
    ''' With no active code editor, every file node is shown. Otherwise, when the button is
    ''' unchecked, only the node whose ClickLink matches the active document's file name stays
    ''' visible. RefreshButton then resyncs the button's icon and caption with the stored
    ''' preference.
    ''' </summary>
    Public Sub RefreshTreeMode()
        Dim code As EditorControl
        code = StartUp.Padre.GetCodeControl

        If code Is Nothing Then
            For Each snItem As SuperTreeNode In SuperTreeViewer1.GetMainNode.Nodes
                snItem.Visible = True
            Next
            SuperTreeViewer1.Invalidate()
        Else
            If ButShowAllFiles.Checked Then
                For Each snItem As SuperTreeNode In SuperTreeViewer1.GetMainNode.Nodes
                    snItem.Visible = True
                Next
            Else
                For Each snItem As SuperTreeNode In SuperTreeViewer1.GetMainNode.Nodes
                    If snItem.ClickLink <> code.Document.FileName Then
                        snItem.Visible = False
                    Else
                        snItem.Visible = True
                    End If
                Next
            End If
            SuperTreeViewer1.Invalidate()
        End If
        RefreshButton()
    End Sub

    ''' <summary>
    ''' Shortcut is fixed at True, so the first case matches when the stored AllFilesShortcuts
    ''' preference (default "True") is True. That case shows the OpenFolder icon and "Show all
    ''' files"; any other value shows "Show current file".
    ''' </summary>
    Public Sub RefreshButton()
        Dim Shortcut As Boolean = True
        Select Case CBool(Prefs.Page("General").Value("AllFilesShortcuts", "True"))
            Case Shortcut
                ButShowAllFiles.Image = My.Resources.Resources.OpenFolder
                ButShowAllFiles.Text = "Show all files"
            Case Else
                ButShowAllFiles.Image = My.Resources.Resources.DocumentHS
                ButShowAllFiles.Text = "Show current file"
        End Select
    End Sub

    Private Sub DCSuperTree_StyleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.StyleChanged
    End Sub

    Private Sub SuperTreeViewer1_Load(sender As Object, e As EventArgs) Handles SuperTreeViewer1.Load

    End Sub
End Class
