' Runs find, replace, replace-all, bookmark-all and result-list actions over editor documents. The
' matching itself is done by a SearchManager, which holds one list of match ranges per file plus a
' current file key and index. MakeFirstSearch turns the scope combo into a SearchScope and
' rebuilds those results. PerformSearch then steps forward through them, or back through a stack
' of matches already shown. The SearchPerformed flag is the shared state: any change to the text,
' scope, options or document clears it, so the next action first reruns MakeFirstSearch.
Imports System.Windows.Forms
Imports System.Drawing
Imports TD.SandDock
Imports System.Collections.Generic
Imports System.Linq
Imports Jungle.Docs
Imports Jungle.Search
Imports QWhale.Common
Imports QWhale.Editor
Imports Jungle.Search.SearchManager
Imports JungleCore
Imports System.IO
Namespace FindReplace
Public Class FindReplacePanel
    Inherits UserDockableWindow
    ''' <summary>
    ''' Search state read by every action here: the per-file results, the current and first
    ''' positions, the search text and options, and the SearchPerformed flag.
    ''' </summary>
    Friend SRManager As New SearchManager
    ''' <summary>
    ''' History of the matches shown, newest on top. The top entry is the match currently selected.
    ''' Forward hits are pushed and Find Previous pops. MakeFirstSearch recreates it, and Replace
    ''' clears it because stored offsets may no longer hold.
    ''' </summary>
    Dim SearchCue As Stack(Of KeyValuePair(Of String, IRange)) 'Search results should be added to the top
    ''' <summary>
    ''' Reapplies the colour scheme when the window pops out of auto-hide or changes dock state. It
    ''' reads "DarkLayout" from the General preferences page, defaulting to "False".
    ''' </summary>
    Private Sub FixAutoColors(sender As Object, e As System.EventArgs) Handles Me.AutoHidePopupOpened, Me.DockSituationChanged
        If Padre Is Nothing = False Then
            Padre.SetDarkColors(CBool(Preferences.Prefs.Page("General").Value("DarkLayout", "False")), Me)
        End If
    End Sub
    Public Sub NotifyDocChange()
        ' Only scope 0 (this file) and scope 3 (selected text) depend on the active document, so
        ' only they drop cached results here. Results for open tabs or all files are kept.
        If CmbScope.SelectedIndex = 0 Or CmbScope.SelectedIndex = 3 Then
            SRManager.SearchPerformed = False
        End If
    End Sub


    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean

        ' Escape closes the panel only while it floats. When docked, keys go to the base handler.
        If keyData = Keys.Escape And DockSituation = TD.SandDock.DockSituation.Floating Then
            Me.Close()
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
    End Function
    ''' <summary>
    ''' When True, PerformSearch skips its no-files and end-of-search message boxes. The "No
    ''' previous text" message is shown regardless.
    ''' </summary>
    Dim NoPrompt As Boolean = False

    ''' <summary>
    ''' Opens the panel, floating the first time and reopening otherwise. It seeds the find text
    ''' from the current editor selection, picks the Find or Replace tab and sets the focused combo.
    ''' </summary>
    Public Sub ShowMe(ByVal IsReplace As Boolean)
        Dim TxtHighlithed As Boolean = False
        Dim CData As EditorControl = Padre.GetCodeControl
        If Padre.DCFindAndReplace.IsOpen = False Then
            Padre.DCFindAndReplace.Manager = Padre.DockingEngine
            Padre.DCFindAndReplace.OpenFloating(WindowOpenMethod.OnScreenActivate)
            ' In the first-open branch this test only sets the flag. The selected text itself is
            ' copied below, for both branches.
            If CData Is Nothing = False AndAlso CData.Codigo2 Is Nothing = False AndAlso _
                CData.Codigo2.Selection Is Nothing = False AndAlso CData.Codigo2.Selection.SelectedText Is Nothing = False AndAlso _
                CData.Codigo2.Selection.SelectedText <> "" Then
                Try
                    TxtHighlithed = True

                Catch : End Try
            End If
            ' A floating window shorter than 420 pixels is grown to 420, keeping its width, and
            ' then laid out again.
            If Padre.DCFindAndReplace.FloatingSize.Height < 420 Then
                Padre.DCFindAndReplace.FloatingSize = New Size(Padre.DCFindAndReplace.FloatingSize.Width, 420)
                Padre.DCFindAndReplace.PerformLayout()
            End If

        Else
            Padre.DCFindAndReplace.Open(WindowOpenMethod.OnScreenActivate)
        End If
        ' A non-empty selection becomes the find text. This lets Replace mode put the focus
        ' straight into the replace box, since the find box is already filled.
        If CData Is Nothing = False AndAlso CData.Codigo2 Is Nothing = False AndAlso _
                CData.Codigo2.Selection Is Nothing = False AndAlso CData.Codigo2.Selection.SelectedText Is Nothing = False AndAlso _
                CData.Codigo2.Selection.SelectedText <> "" Then
            Try
                Padre.DCFindAndReplace.CmbTextToFind.Text = CData.Codigo2.Selection.SelectedText
                TxtHighlithed = True
            Catch : End Try
        End If


        If IsReplace Then
            Padre.DCFindAndReplace.SearchTabControl.SelectedPage = Padre.DCFindAndReplace.TabReplace
            If TxtHighlithed Then
                Padre.DCFindAndReplace.ActiveControl = Padre.DCFindAndReplace.CmbReplace
            Else
                Padre.DCFindAndReplace.ActiveControl = Padre.DCFindAndReplace.CmbTextToFind
            End If

        Else
            Padre.DCFindAndReplace.SearchTabControl.SelectedPage = Padre.DCFindAndReplace.TabFind
            Padre.DCFindAndReplace.ActiveControl = Padre.DCFindAndReplace.CmbTextToFind
        End If

        ' Any failure while making the window visible is ignored, so showing the panel never
        ' throws.
        If Padre.DCFindAndReplace.IsOpen Then
            Try
                JungleCore.IOUtils.EnsureFormIsVisible(Padre.DCFindAndReplace)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Both tabs share the single PnlContents panel, which is moved into whichever tab is selected.
    ''' The replace label, spacer and combo are shown only on the Replace tab.
    ''' </summary>
    Private Sub SearchTabControl_SelectedPageChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles SearchTabControl.SelectedPageChanged
        If SearchTabControl.SelectedPage Is TabFind Then
            PnlContents.Parent = TabFind
            LblReplace.Visible = False
            LblReplaceSpace.Visible = False
            CmbReplace.Visible = False
            PnlContents.BringToFront()
        Else
            PnlContents.Parent = TabReplace
            PnlContents.BringToFront()
            CmbReplace.Visible = True
            LblReplace.Visible = True
            LblReplaceSpace.Visible = True
        End If
    End Sub

    Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
    End Sub

    ''' <summary>
    ''' Copies the docking engine's renderer onto the tab control each time visibility changes.
    ''' Errors are ignored.
    ''' </summary>
    Private Sub SuperFindAndReplace_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        Try
            If Padre Is Nothing = False Then
                SearchTabControl.Renderer = Padre.DockingEngine.Renderer()
            End If
        Catch : End Try
    End Sub

    Private Sub ClickFindNext(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButFindNext.Click

        PerformSearch(True)

    End Sub
    Private _IsActiveForm As Boolean
    ''' <summary>
    ''' Adds the find text to the dropdown history only when no existing item equals it, so repeated
    ''' searches add no duplicates.
    ''' </summary>
    Public Sub AddSearchToCombo()
        'Add search text to combo box
        For Each cItem As Object In CmbTextToFind.Items
            If CStr(cItem) = CmbTextToFind.Text Then
                Return
            End If
        Next
        CmbTextToFind.Items.Add(CmbTextToFind.Text)
    End Sub
    ''' <summary>
    ''' Rebuilds the search results from the current text, scope and options, and resets the
    ''' history. PerformSearch, Replace All, bookmarking and list generation all call this first.
    ''' </summary>
    Public Sub MakeFirstSearch()

        'Get searching scope
        If CmbScope.SelectedIndex < 0 Then
            CmbScope.SelectedIndex = 0
        End If

        Dim scope As SearchScope
        Select Case CmbScope.SelectedIndex
            Case 0 'This file
                scope = SearchScope.ThisFile
            Case 1 'All tabbed documents
                scope = SearchScope.AllTabbedDocuments
            Case 2 'All files
                scope = SearchScope.AllFiles
            Case 3
                scope = SearchScope.SelectedText
        End Select

        ' Options are generated from this panel's check boxes by
        ' SearchScopes.GenerateSearchOptions.
        SRManager.RefreshSearch(CmbTextToFind.Text, scope, SearchScopes.GenerateSearchOptions(Me))
        ' The current index is stepped back one place before PerformSearch makes its first
        ' GetNextRange call. A fresh stack follows, so Find Previous cannot return to hits from an
        ' earlier search.
        SRManager.CurrentPosIndex -= 1
        SearchCue = New Stack(Of KeyValuePair(Of String, IRange))
    End Sub
    Public Property IsActiveForm As Boolean
        Get
            Return _IsActiveForm
        End Get
        Set(ByVal value As Boolean)
            _IsActiveForm = value
        End Set
    End Property


    ''' <summary>
    ''' Shows the next match (IsNext True) or the previous one (False). It reruns the search first
    ''' whenever the results are stale.
    ''' </summary>
    Public Sub PerformSearch(ByVal IsNext As Boolean)

        Dim FirstSearch As Boolean = False


        ' Results are stale when the typed text differs from the manager's text, or when the
        ' editor selection changed since the last programmatic selection.
        If Me.CmbTextToFind.Text <> SRManager.SearchText Or EditorControl.SelectionChanged Then
            SRManager.SearchPerformed = False

        End If

        AddSearchToCombo()

        'Search for text
        If SRManager.SearchPerformed = False Then
            MakeFirstSearch()
            FirstSearch = True
        End If

        ' With no files in the results, the flag is cleared so the next call searches again rather
        ' than reporting the same empty state.
        If SRManager.Files.Count = 0 Then
            If NoPrompt = False Then
                MsgBox("No files to search.")
                Try
                    Padre.DCFindAndReplace.Activate()
                Catch : End Try
            End If
            SRManager.SearchPerformed = False
            Return
        End If

        ' A missing current key means the results have no position to continue from, so the search
        ' ends and restarts on the next call.
        If SRManager.CurrentPosKey Is Nothing Then
            If NoPrompt = False Then
                IOUtils.Msg("Text search reached the end")
                Try
                    Padre.DCFindAndReplace.Activate()
                Catch : End Try
            End If
            SRManager.SearchPerformed = False
            Return
        End If

        Dim Range As IRange
        If IsNext = False Then
            ' The top of the stack is the match on screen, so going back needs at least two
            ' entries. For example, after hits A, B and C, Previous pops C and shows B, leaving A
            ' and B. Nothing new is pushed on this path.
            If SearchCue.Count <= 1 Then
                IOUtils.Msg("No previous text to find.")
                Try
                    Padre.DCFindAndReplace.Activate()
                Catch : End Try
                Return
            Else
                SearchCue.Pop()
                With SearchCue.Peek
                    Range = .Value
                    SRManager.CurrentPosKey = .Key
                End With

            End If
        Else
            ' Fetches ranges until one is acceptable, or until the end or a wrap-around is found.
            ' Matches inside collapsed outlining are skipped unless the SearchHiddenText option is
            ' set.
            Do
                Range = SRManager.GetNextRange
                If Range Is Nothing Then
                    If NoPrompt = False Then
                        IOUtils.Msg("Search reached the end of document(s).")
                        Try
                            Padre.DCFindAndReplace.Activate()
                        Catch : End Try
                    End If
                    SRManager.SearchPerformed = False
                    Return
                ElseIf FirstSearch = False Then
                    ' After the first fetch, returning to the first recorded key and index means
                    ' every match has been visited once.
                    If SRManager.CurrentPosKey = SRManager.FirstPosKey And SRManager.CurrentPosIndex = SRManager.FirstPosIndex Then
                        If NoPrompt = False Then
                            IOUtils.Msg("Search reached end of document(s).")
                            Try
                                Padre.DCFindAndReplace.Activate()
                            Catch : End Try
                        End If
                        SRManager.SearchPerformed = False
                        Return
                    End If


                ElseIf SRManager.CurrentPosKey = "" Then
                    SRManager.SearchPerformed = False
                    If NoPrompt = False Then
                        IOUtils.Msg("Search reached end of documents(s).")
                        Try
                            Padre.DCFindAndReplace.Activate()
                        Catch : End Try
                    End If
                End If

                ' When hidden text may be searched, any non-null range is accepted as is.
                If (SRManager.Options And TextSource.SearchOptions.SearchHiddenText) <> 0 OrElse Range Is Nothing Then
                    Exit Do
                End If
                ' A range is accepted when its file is not loaded, its editor is closed, or its
                ' start point is visible. Otherwise FirstSearch is cleared, so the wrap check
                ' applies to every later fetch.
                Dim CDoc As BaseLanguage = DocCollection.GetFileLoaded(SRManager.CurrentPosKey)
                If CDoc Is Nothing OrElse Not CDoc.EditorOpen OrElse CDoc.EditorControl.Codigo2.Outlining.IsVisible(Range.StartPoint) Then
                    Exit Do
                Else
                    FirstSearch = False
                End If
            Loop
        End If

        'Was anything found?
        If Not (Range Is Nothing) Then
            Dim CData As EditorControl
            ' Records whether the find window was active before the editor is opened, so it can be
            ' brought back in front afterwards.
            Dim oldactive As Boolean = Padre.DCFindAndReplace.IsActiveForm
            Dim currentDoc As BaseLanguage = DocCollection.GetFileLoaded(SRManager.CurrentPosKey)
            ' The file may have been unloaded since the search ran. In that case the results are
            ' invalidated and nothing is selected.
            If currentDoc Is Nothing Then
                SRManager.SearchPerformed = False
                Return
            End If

            If currentDoc.EditorOpen = False Then
                currentDoc.EditorOpen = True
            End If
            currentDoc.EditorControl.Open()
            CData = currentDoc.EditorControl
            ' The flag is captured before the editor opens and the panel is reactivated, and
            ' written back afterwards. Whatever those steps do to it therefore does not discard
            ' the current results.
            Dim oldsearch As Boolean = SRManager.SearchPerformed
            If oldactive Then
                Padre.DCFindAndReplace.Open(WindowOpenMethod.OnScreenActivate)
            End If

            SRManager.SearchPerformed = oldsearch

            Try
                CData.Codigo2.MakeVisible(Range.StartPoint, True)
                ' Start and end points are converted to character indexes, and the length is their
                ' difference. For example, indexes 120 and 125 select 5 characters.
                CData.Codigo2.Selection.SelectionStart = CData.Codigo2.Source.GetCharIndexFromPosition(New Point(Range.StartPoint.X, Range.StartPoint.Y))
                CData.Codigo2.Selection.SelectionLength = CData.Codigo2.Source.GetCharIndexFromPosition(New Point(Range.EndPoint.X, Range.EndPoint.Y)) - CData.Codigo2.Selection.SelectionStart
                CData.Codigo2.Refresh()
                ' The SelectionChanged flag is cleared only while results are live. The selection
                ' made here is then not mistaken for a user change on the next search.
                If oldsearch Then
                    EditorControl.SelectionChanged = False
                End If
            Catch : End Try
            ' Only forward hits are recorded. Going back reuses entries already on the stack.
            If IsNext Then
                Dim current As New KeyValuePair(Of String, IRange)(SRManager.CurrentPosKey, Range)
                SearchCue.Push(current)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Dropped string data replaces the selected text of whichever combo received it. Failures are
    ''' ignored.
    ''' </summary>
    Private Sub CmbTextToFind_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles CmbReplace.DragDrop, CmbTextToFind.DragDrop
        Try
            Dim text As String = TryCast(e.Data.GetData(DataFormats.StringFormat), String)
            If sender Is CmbTextToFind Then
                CmbTextToFind.SelectedText = text
            ElseIf sender Is CmbReplace Then
                CmbReplace.SelectedText = text
            End If

        Catch : End Try


    End Sub

    Private Sub CmbTextToFind_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles CmbReplace.DragEnter, CmbTextToFind.DragEnter

        ' Only string data is accepted, and it is offered as a copy.
        If e.Data.GetDataPresent(DataFormats.StringFormat) Then
            e.Effect = DragDropEffects.Copy
        End If

    End Sub

    Private Sub HandleESC_Beep(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles CmbReplace.KeyDown, CmbTextToFind.KeyDown, CmbReplace.KeyUp, CmbTextToFind.KeyUp
        ' Escape is marked handled on both key down and key up in the combos.
        If e.KeyCode = Keys.Escape Then
            e.Handled = True
        End If
    End Sub

    Private Sub FindCombos_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles CmbReplace.KeyPress, CmbTextToFind.KeyPress
        ' Enter in the find box runs Find Next. Enter in the replace box passes through, and
        ' Escape (27) is swallowed.
        If e.KeyChar = vbCr And sender Is CmbTextToFind Then
            e.Handled = True
            Me.ButFindNext.PerformClick()
        ElseIf e.KeyChar = ChrW(27) Then
            e.Handled = True
        End If
    End Sub

    Private Sub ButReplaceFindNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButReplaceFindNext.Click
        ClickFindNext(sender, e)
    End Sub

    ''' <summary>
    ''' Replaces the selected match and moves to the next one. With no editor, no selection, stale
    ''' results or a user-changed selection, it only runs Find Next. The first click then selects a
    ''' match and the second click replaces it.
    ''' </summary>
    Private Sub ButReplace_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButReplace.Click
        Dim CData As EditorControl = Padre.GetCodeControl

        If CData Is Nothing Then
            Me.ButReplaceFindNext.PerformClick()
            Return
        ElseIf CData.Codigo2 Is Nothing Then
            ' When Codigo2 is unset, View1 is used as the view to edit.
            CData.Codigo2 = CData.View1
        End If
        If SearchCue Is Nothing Then
            SearchCue = New Stack(Of KeyValuePair(Of String, IRange))
        End If

        If CData.Codigo2.Selection.SelectedText = "" Or Not SRManager.SearchPerformed Or EditorControl.SelectionChanged Then
            ButReplaceFindNext.PerformClick()
            Return
        Else
            Dim OS As Boolean = SRManager.SearchPerformed

            ' CStart becomes the line length before the edit minus the length after it. Replacing
            ' "foo" with "barbaz" on a 40-character line gives 40 - 43 = -3. Later ranges on that
            ' line then move right by 3.
            Dim CStart As Integer = CData.Codigo2.Lines(CData.Codigo2.Position.Y).Length
            CData.Codigo2.Selection.SelectedText = CmbReplace.Text
            CData.Codigo2.Selection.SelectionLength = 0
            CStart -= CData.Codigo2.Lines(CData.Codigo2.Position.Y).Length
            ' Earlier history entries may now hold outdated offsets, so the history is dropped.
            SearchCue.Clear()

            Dim fileRanges As LinkedList(Of IRange)
            If SRManager.Files.ContainsKey(CData.Document.FileName) Then
                fileRanges = SRManager.Files(CData.Document.FileName)
                If fileRanges Is Nothing = False Then
                    ' Only ranges on the caret's line that start after the caret are shifted.
                    ' Ranges before it or on other lines keep their points.
                    For Each current As IRange In fileRanges
                        If current.StartPoint.Y = CData.Codigo2.Position.Y Then
                            If current.StartPoint.X > CData.Codigo2.Position.X Then
                                current.StartPoint = New Point(current.StartPoint.X - CStart, current.StartPoint.Y)
                                current.EndPoint = New Point(current.EndPoint.X - CStart, current.EndPoint.Y)
                            End If
                        End If
                    Next
                End If

            End If
            ' The flag is restored and the selection flag cleared, so the follow-up Find Next
            ' continues the existing results instead of searching again.
            EditorControl.SelectionChanged = False
            SRManager.SearchPerformed = OS
            ButReplaceFindNext.PerformClick()

            Return
        End If
    End Sub

    ''' <summary>
    ''' Reruns the search, then replaces every match in each loaded file. Files not loaded are
    ''' skipped, and the count is reported.
    ''' </summary>
    Private Sub ButReplacAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButReplacAll.Click

        Dim total As Integer = 0

        SRManager.SearchPerformed = False
        MakeFirstSearch()
        For Each current As KeyValuePair(Of String, LinkedList(Of IRange)) In SRManager.Files
            Dim CFile As BaseLanguage = DocCollection.GetFileLoaded(current.Key)
            If CFile Is Nothing = False Then
                ' The array gets Count + 1 slots because VB array bounds are upper indexes. Slots
                ' left Nothing are skipped in the loop.
                Dim sortedRanges As Range() = New Range(current.Value.Count) {}
                current.Value.CopyTo(sortedRanges, 0)
                ' Sorting and then reversing applies edits from the last range backwards. Each
                ' edit then leaves the offsets of ranges not yet handled unchanged.
                Array.Sort(sortedRanges, New RangeComparer)
                Array.Reverse(sortedRanges)
                ' The whole batch is wrapped in one update, and each replacement is its own undo
                ' step. For example, start 200 and end 206 delete 6 characters at the start point,
                ' then the replacement is inserted there.
                CFile.TextSource.BeginUpdate()
                For i As Integer = 0 To UBound(sortedRanges)
                    Dim CRange As Range = sortedRanges(i)
                    If CRange Is Nothing = False AndAlso CFile Is Nothing = False Then
                        CFile.TextSource.BeginUndoUpdate()
                        Dim SPos As Integer = CFile.TextSource.TextPointToAbsolutePosition(CRange.StartPoint)
                        Dim EPos As Integer = CFile.TextSource.TextPointToAbsolutePosition(CRange.EndPoint)
                        CFile.TextSource.Position = CRange.StartPoint
                        CFile.TextSource.DeleteRight(EPos - SPos)
                        CFile.TextSource.InsertBlock(Me.CmbReplace.Text)
                        CFile.TextSource.EndUndoUpdate()
                        total += 1
                    End If
                Next
                CFile.TextSource.EndUpdate()
                ' Only an open editor needs repainting after the text source changes.
                If CFile.EditorOpen Then
                    CFile.EditorControl.Codigo2.Refresh()
                End If
            End If
        Next
        ' The edits make the stored ranges outdated, so the next action searches again.
        SRManager.SearchPerformed = False
        IOUtils.Msg("Replaced " & total & " items")
    End Sub

    ''' <summary>
    ''' Reruns the search and sets a bookmark on the start line of each match in loaded files.
    ''' Several matches on one line each add to the reported total.
    ''' </summary>
    Private Sub AddBoockmarksClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BlideBut12.Click
        'First search text then continue
        Dim total As Integer = 0

        SRManager.SearchPerformed = False
        MakeFirstSearch()
        For Each current As KeyValuePair(Of String, LinkedList(Of IRange)) In SRManager.Files
            Dim CFile As BaseLanguage = DocCollection.GetFileLoaded(current.Key)
            For Each CRange As IRange In current.Value
                If CFile Is Nothing = False Then
                    'Standard cant have more than 255 marks
                    CFile.TextSource.BookMarks.SetBookMark(CRange.StartPoint.Y, Integer.MaxValue)
                    total += 1
                End If
            Next
        Next
        SRManager.SearchPerformed = False
        IOUtils.Msg("Added " & total & " bookmarks")
    End Sub


    Private Sub CmbTextToFind_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbTextToFind.SelectedIndexChanged

    End Sub

    Private Sub TableLayoutPanel2_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles TableLayoutPanel2.Paint

    End Sub

    ''' <summary>
    ''' Fills the search list with one node per file that has matches, and one child node per match.
    ''' Unregistered builds get a message and an emptied list instead.
    ''' </summary>
    Private Sub ButGenerateList_Click(sender As System.Object, e As System.EventArgs) Handles ButGenerateList.Click
        If StartUp.Registered = False Then
            JungleCore.IOUtils.Msg("This feature is not available on Jungle Lite. Please, upgrade to the full comercial version of Jungle Ide in order to use it.")
            MainForm.DCSearchList.SearchList.GetMainNode().Nodes.Clear()
            MainForm.DCSearchList.SearchList.EmptyText = "This feature requires a full comercial version of Jungle Ide."
            Return
        End If
        AddSearchToCombo()
        MakeFirstSearch()
        Padre.DCSearchList.TxtListText.Text = "Results for: " & CmbTextToFind.Text

        Padre.DCSearchList.SearchList.GetMainNode.Nodes.Clear()
        For Each File As KeyValuePair(Of String, LinkedList(Of IRange)) In SRManager.Files
            ' Files with no matches get no node.
            If File.Value.Count = 0 Then
                Continue For
            End If
            Dim FilItem As New JungleSuperTree.SuperTreeNode
            FilItem.DisplayName = File.Key
            Padre.DCSearchList.SearchList.GetMainNode().Nodes.Add(FilItem)
            FilItem.ImageIndex = 0
            FilItem.BeginGroup = True

            For Each CRange As IRange In File.Value
                Dim Item As New JungleSuperTree.SuperTreeNode
                Dim CDoc As BaseLanguage = DocCollection.GetFileLoaded(File.Key)
                Dim MemC As String = File.Key

                ' Line text is read only from loaded files. Otherwise the file key is shown in its
                ' place.
                If CDoc Is Nothing = False Then
                    MemC = UltraStrings.MTrim(CDoc.TextSource.Lines(CRange.StartPoint.Y))
                End If
                ' Line numbers shown are 1-based, while the link keeps 0-based points. A match at
                ' X=4, Y=9 displays "<10> …", links to "key<4, 9>" and hints "Line:10, Char:5".
                Item.DisplayName = "<" & CStr(CRange.StartPoint.Y + 1) & "> " & MemC
                Item.ClickLink = File.Key & "<" & CRange.StartPoint.X & ", " & CRange.StartPoint.Y & ">"
                Item.HintName = MemC & vbCr & File.Key & _
                    vbCr & "Line:" & CRange.StartPoint.Y + 1 & ", Char:" & CRange.StartPoint.X + 1
                Item.ImageIndex = 1


                FilItem.Nodes.Add(Item)
                FilItem.Expanded = True
            Next

        Next
        ' Set after filling, this text appears only when the list ended up with no nodes.
        Padre.DCSearchList.SearchList.EmptyText = "Latest search did not generate results."
        Padre.DCSearchList.Open(WindowOpenMethod.OnScreenActivate)
        Padre.DCSearchList.SearchList.ResetVerticalScroll()
    End Sub

    Private Sub CmbScope_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbScope.SelectedIndexChanged
        ' A new scope makes the cached results stale.
        SRManager.SearchPerformed = False
    End Sub


    Private Sub CmbTextToFind_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CmbTextToFind.TextChanged
        ' Any edit to the find text forces a fresh search on the next action.
        SRManager.SearchPerformed = False
    End Sub

    Private Sub ChkMatchCase_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChkUseRegex.CheckedChanged, ChkHiddenText.CheckedChanged, ChkWholeWord.CheckedChanged, ChkMatchCase.CheckedChanged
        ' Each option check box changes the search options, so any toggle invalidates the results.
        SRManager.SearchPerformed = False
    End Sub

End Class
End Namespace
