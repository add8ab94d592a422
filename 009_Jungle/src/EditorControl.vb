' Hosts a tabbed editor document with two QWhale SyntaxEdit panes, View1 and View2, that share one
' text source and lexer; nearly every setting made on View1 is copied to View2 so the split view
' looks the same. A BaseLanguage object assigned through Document supplies the text, and key
' presses, custom drawing, hover text, completion requests and source state changes are all
' forwarded to it. Text changes set NewTextSinceLastInternal; when the caret leaves a line, or
' focus leaves the control, DoInternal reparses and then notifies the background compiler on a
' separate task. Compiler results in TDBackgroundCompiler.ErrorFiles, keyed by file name and
' 1-based line, drive wavy underlines and hover tooltips. Codigo2 holds the pane that last got
' focus and is the target of bookmark, folding, comment and completion commands.
Imports QWhale.Editor
Imports QWhale.Editor.CodeCompletion
Imports QWhale.Syntax
Imports QWhale.Syntax.CodeCompletion
Imports QWhale.Editor.TextSource
Imports QWhale.Syntax.Lexer
Imports QWhale.Common
Imports QWhale.Common.Forms


Partial Class EditorControl
    Inherits TD.SandDock.UserTabbedDocument

    ''' <summary>
    ''' Column offset taken from intelligentoffset when a member list opens; UpdateStatusPos closes
    ''' the completion box once the caret moves left of the box start plus this offset.
    ''' </summary>
    Private LastOffset As Integer

    ''' <summary>
    ''' When True, hovering over a word on a line listed in the compiler results shows that error or
    ''' warning as a tooltip; SetCorrectSettings loads it from the "BugsHoover" preference.
    ''' </summary>
    Friend Property BugsHoover As Boolean = False

    ''' <summary>
    ''' One-shot flag set by ShowInfo: the next parameter-info request asks the document to build a
    ''' fresh list instead of reusing the open hint's provider, and the flag is then cleared.
    ''' </summary>
    Friend AllowQuickInfo As Boolean = False

    Public Property HighlitCurrentwordColor() As System.Drawing.Color

    ''' <summary>
    ''' Raised after each text change in either pane, once the reparse flag and the document's
    ''' RedirectModified have been set.
    ''' </summary>
    Public Event TextModified(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Both panes get the same lexer so split views highlight identically; the getter reads View1
    ''' only and yields Nothing if its lexer is not a QWhale.Syntax.Lexer.Lexer.
    ''' </summary>
    Public Property Lexer() As QWhale.Syntax.Lexer.Lexer
        Get
            Return TryCast(View1.Lexer, QWhale.Syntax.Lexer.Lexer)
        End Get
        Set(ByVal value As QWhale.Syntax.Lexer.Lexer)
            View1.Lexer = value
            View2.Lexer = value
        End Set
    End Property


    ''' <summary>
    ''' Returning True marks Escape as handled so the host never acts on it while this control is
    ''' docked as a document; in any other dock situation the key takes the normal path.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As System.Windows.Forms.Message, ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Normally the escape button closes the form
        If keyData = Keys.Escape And DockSituation = TD.SandDock.DockSituation.Document Then
            Return True
        Else
            Return MyBase.ProcessCmdKey(msg, keyData)
        End If
    End Function

    ''' <summary>
    ''' Standalone documents get their own tab background colour; nothing changes while no document
    ''' is attached.
    ''' </summary>
    Friend Sub SetCorrectTabColor()
        If Document IsNot Nothing Then
            If Document.IsStandAlone Then
                Me.BackColor = JungleIdeSkin.SkinStandaloneColor
            Else
                Me.BackColor = JungleIdeSkin.SkinDarkYellow
            End If
        End If
    End Sub
    ''' <summary>
    ''' Reapplies the "DarkLayout" general preference to this control whenever it opens as an
    ''' auto-hide popup or its dock situation changes.
    ''' </summary>
    Private Sub FixAutoColors(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.AutoHidePopupOpened, Me.DockSituationChanged
        If StartUp.Padre IsNot Nothing Then
            StartUp.Padre.SetDarkColors(Preferences.Prefs.Page("General").Value("DarkLayout", False), Me)
        End If
    End Sub

    ''' <summary>
    ''' Both panes share one text source, which is what lets the split view show and edit the same
    ''' text; the getter reads View1 only.
    ''' </summary>
    Public Property TextSource() As QWhale.Editor.TextSource.TextSource
        Get
            Return TryCast(View1.Source, QWhale.Editor.TextSource.TextSource)
        End Get
        Set(ByVal value As QWhale.Editor.TextSource.TextSource)
            View1.Source = value
            View2.Source = value
        End Set
    End Property

    'Returns the document for this file
    Private _Document As BaseLanguage
    ''' <summary>
    ''' Assigning a document wires the whole control to it; assigning Nothing only clears the field
    ''' and leaves the panes showing whatever source they had.
    ''' </summary>
    Public Property Document() As BaseLanguage
        Get
            Return _Document
        End Get
        Set(ByVal value As BaseLanguage)
            _Document = value
            If Not value Is Nothing Then
                ' The control is moved under the main docking manager if it belongs to a different
                ' one.
                If Me.Manager IsNot StartUp.Padre.DockingEngine Then
                    Me.Manager = StartUp.Padre.DockingEngine
                End If
                ' The document's lexer is put on its text source before the source reaches the
                ' panes, so highlighting follows the document's language from the start.
                value.TextSource.Lexer = value.Lexer
                Me.TextSource = value.TextSource
                UpdateEditorCaption()
                Me.AllowOutlining = value.AllowOutlining

                ' Standalone documents show image 0 of MoreImages on their tab; others show no
                ' image.
                If Document.IsStandAlone Then
                    Me.TabImage = StartUp.Padre.MoreImages.Images(0)
                Else
                    Me.TabImage = Nothing
                End If
                Document.CheckLangTools()
                Document.CheckEqualNameIdentifier()
            End If
        End Set
    End Property

    Private _IgnoreCompletion As Boolean
    Public Property IgnoreCompletion() As Boolean
        Get
            Return _IgnoreCompletion
        End Get
        Set(ByVal value As Boolean)
            _IgnoreCompletion = value
        End Set
    End Property

    Private _ClosingEditor As Boolean = False
    Public Property ClosingEditor() As Boolean
        Get
            Return _ClosingEditor
        End Get
        Set(ByVal value As Boolean)
            _ClosingEditor = value
        End Set
    End Property
    ''' <summary>
    ''' The static InMe flag stops re-entry: if RequestClose causes this event to fire again, the
    ''' inner call does nothing. Cancel takes RequestClose's result, so True keeps the tab open; an
    ''' exception leaves Cancel unchanged.
    ''' </summary>
    Private Sub EditorControl_Closing(ByVal sender As Object, ByVal e As TD.SandDock.DockControlClosingEventArgs) Handles Me.Closing
        Static InMe As Boolean = False
        If Not InMe Then
            InMe = True
            Try
                e.Cancel = Document.RequestClose
            Catch ex As Exception

            End Try
            InMe = False
        End If
    End Sub

    ''' <summary>
    ''' Each disposal sits in its own Try so one failing pane or tool control does not stop the rest
    ''' from being released.
    ''' </summary>
    Private Sub EditorControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            View1.Dispose()
        Catch ex As Exception

        End Try
        Try
            View2.Dispose()
        Catch ex As Exception

        End Try

        Dim ctrl As Control

        For Each ctrl In LangToolsNT.Controls
            Try
                ctrl.Dispose()
                ctrl = Nothing
            Catch ex As Exception

            End Try
        Next
        StartUp.DebugLog("Disposed editor!")
    End Sub

    ''' <summary>
    ''' Runs for every drawing stage of both panes. The display position is converted to a text
    ''' point first, so the document and the error lookup work in source line and column.
    ''' </summary>
    Private Sub View1_CustomDraw(ByVal sender As Object, ByVal e As QWhale.Editor.CustomDrawEventArgs) Handles View1.CustomDraw, View2.CustomDraw
        Dim iSender As EditSyntaxPaint
        iSender = TryCast(sender, EditSyntaxPaint)
        If iSender Is Nothing Then
            Exit Sub
        End If
        Dim SyntaxEdit1 As SyntaxEdit
        SyntaxEdit1 = TryCast(iSender.Owner, SyntaxEdit)
        Dim iPoint As Point
        iPoint = SyntaxEdit1.DisplayLines.DisplayPointToPoint(e.DrawInfo.Char, e.DrawInfo.Line)

        If Document IsNot Nothing Then
            ' Passes the custom drawing of each line to the document, in case
            ' they need to do something extra.
            Try
                ' A document exception is written to the console instead of stopping the paint.
                Document.EV_CustomDraw(iSender, e, iPoint)
            Catch ex As Exception
                StartUp.WriteInConsole(ex.Message, True)
            End Try

            ' Errors are always drawn red; warnings use the foreground colour of scheme style 2
            ' when the scheme has that style.
            If e.DrawStage = QWhale.Editor.DrawStage.After AndAlso _
             e.DrawState = QWhale.Editor.DrawState.Text AndAlso TDBackgroundCompiler.ErrorFiles.ContainsKey(Document.FileName) Then
                Dim ErrFiles As Dictionary(Of Integer, ErrorDetails) = TDBackgroundCompiler.ErrorFiles(Document.FileName)
                If SyntaxEdit1 Is Nothing Then
                    StartUp.WriteInConsole("Something is wrong!", True)
                    Exit Sub
                End If
                Dim currLine As Integer = iPoint.Y

                Dim errdet As ErrorDetails = New ErrorDetails
                ' TryGetValue sets errdet to Nothing when the line has no entry, so the object
                ' created above never survives a miss and lines without errors are skipped.
                ErrFiles.TryGetValue(currLine + 1, errdet)
                If errdet IsNot Nothing Then
                    If errdet.isWarning Then
                        ' Warnings fall back to red when the scheme has fewer than three styles
                        ' and index 2 does not exist.
                        If View1.Lexer.Scheme.Styles.Count > 2 Then
                            e.Painter.DrawWave(e.Rect, View1.Lexer.Scheme.Styles(2).ForeColor)
                        Else
                            e.Painter.DrawWave(e.Rect, Color.Red)
                        End If
                    Else
                        e.Painter.DrawWave(e.Rect, Color.Red)
                    End If
                End If
            End If

        End If
    End Sub

    ''' <summary>
    ''' Entering a pane refreshes its caret and drops the Ctrl link-cursor state, since the Ctrl key
    ''' release may have gone to another control.
    ''' </summary>
    Private Sub View1_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles View1.Enter, View2.Enter
        Dim iSender As SyntaxEdit
        iSender = TryCast(sender, SyntaxEdit)
        If Not iSender Is Nothing Then
            Try
                iSender.UpdateCaret()
            Catch
            End Try
            ControlDown = False
        End If
    End Sub

    Public Sub SelectFullRow()

        Dim startPoint As Point = Me.Codigo2.Source.AbsolutePositionToTextPoint(Codigo2.Selection.SelectionStart)
        Dim endPoint As Point = Me.Codigo2.Source.AbsolutePositionToTextPoint(Codigo2.Selection.SelectionStart + Codigo2.Selection.SelectionLength)
        startPoint.X = 0
        endPoint.X = Codigo2.Source.Lines(endPoint.Y).Length
        Dim SelStart As Integer = Me.Codigo2.Source.TextPointToAbsolutePosition(startPoint)
        Dim SelEnd As Integer = Me.Codigo2.Source.TextPointToAbsolutePosition(endPoint)

        Me.Codigo2.Selection.SelectionStart = SelStart
        Me.Codigo2.Selection.SelectionLength = SelEnd - SelStart
    End Sub

    ''' <summary>
    ''' Handles the checkable button that New adds to View1's vertical scrollbar; the splitter and
    ''' View2 are flipped together on each click.
    ''' </summary>
    Friend Sub ToggleSplitWindow() Handles View1.ScrollButtonClick
        Splitter1NT.Visible = Not Splitter1NT.Visible
        View2.Visible = Not View2.Visible
    End Sub
    Public Sub InitializeMe()

    End Sub
    Public Sub New()
        Me.Font = StartUp.Padre.Font

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Codigo2 = View1 ' the pane that commands act on until a view gets focus
        SetCorrectFont()
        ' View2 uses the same image list as View1 for its completion box.
        Me.View1.CodeCompletionBox.Images = StartUp.Padre.AutolistImages
        Me.View2.CodeCompletionBox.Images = Me.View1.CodeCompletionBox.Images

        StartUp.Padre.MainMenu.SetSandBarMenu(Me.View1, StartUp.Padre.MnuEdit)
        StartUp.Padre.MainMenu.SetSandBarMenu(Me.View2, StartUp.Padre.MnuEdit)
        ' Builds the scrollbar button whose click runs ToggleSplitWindow; it shows image 0 of
        ' EditorImages.
        Dim TpBtn As ScrollingButton = New ScrollingButton
        TpBtn.AllowCheck = True
        TpBtn.Description = "Toggle split view on/off"
        TpBtn.Images = StartUp.Padre.EditorImages
        TpBtn.ImageIndex = 0
        TpBtn.BorderStyle = EditBorderStyle.None
        Me.View1.Scrolling.VertButtons.Add(TpBtn)

        ' Initial matching for (), {} and []; LoadBraceOptions, run from SetCorrectSettings, later
        ' replaces options, style and colours from preferences and copies them to View2.
        View1.Braces.BracesOptions = BracesOptions.InArea Or BracesOptions.Closed Or BracesOptions.Highlight
        View1.Braces.FontStyle = Drawing.FontStyle.Bold
        View1.Braces.OpenBraces = New Char() {"("c, "{"c, "["c}
        View1.Braces.ClosingBraces = New Char() {")"c, "}"c, "]"c}

        ' Removes the D1, W and Y entries from each pane's key list, so the editor's own key map
        ' no longer handles those keys.
        View1.KeyList.Remove(Keys.D1)
        View1.KeyList.Remove(Keys.W)
        View1.KeyList.Remove(Keys.Y)

        View2.KeyList.Remove(Keys.D1)
        View2.KeyList.Remove(Keys.W)
        View2.KeyList.Remove(Keys.Y)
    End Sub

    ''' <summary>
    ''' View1 only gets a new font when it does not already hold the main editor font object; View2
    ''' always follows View1.
    ''' </summary>
    Private Sub SetCorrectFont()
        If Not View1.Font Is StartUp.Padre.EditorFont Then
            View1.Font = StartUp.Padre.EditorFont
            View2.Font = View1.Font
        End If
        ' Collapsed-outline image width is font size times horizontal DPI scale, reduced to an
        ' even number: size 9 at scale 1.0 gives 9 − 1 = 8, size 10 gives 10 − 0 = 10.
        EditConsts.DefaultCollasedImageWidth = CInt(StartUp.Padre.EditorFont.Size * StartUp.Padre.DPIScaling.Width) - CInt(StartUp.Padre.EditorFont.Size * StartUp.Padre.DPIScaling.Width Mod 2)
    End Sub

    Private _controlDown As Boolean = False
    Private Property ControlDown() As Boolean
        'When ControlDown is True, it modifies the cursor to show that links are
        '  active (providing the feature is on).  It changes it back when it becomes
        '  False
        Get
            Return _controlDown
        End Get
        Set(ByVal value As Boolean)
            _controlDown = value
            If _controlDown AndAlso Preferences.Prefs.Page("Editor").Value("ClickToJump", True) Then
                View1.Cursor = Cursors.Hand
                View2.Cursor = Cursors.Hand
            Else
                View1.Cursor = Cursors.IBeam
                View2.Cursor = Cursors.IBeam
            End If
        End Set
    End Property

    ''' <summary>
    ''' A click may move the caret to another line, so it reruns the KeyUp logic with a bare Shift
    ''' key: not Control, so the link cursor is reset, and not a navigation key, so the parameter
    ''' hint is queried.
    ''' </summary>
    Private Sub View1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles View1.Click, View2.Click
        Document.UpdateLangToolCombos()
        Editor_KeyUp(sender, New KeyEventArgs(Keys.Shift))
    End Sub

    Private _NeedInternal As Boolean
    ''' <summary>
    ''' Set before each DoInternal call; DoInternal clears it only when it actually runs, so while a
    ''' reparse is in progress the flag stays set and CheckActions retries it.
    ''' </summary>
    Private Property NeedInternal() As Boolean
        Get
            Return _NeedInternal
        End Get
        Set(ByVal value As Boolean)
            _NeedInternal = value
        End Set
    End Property

    Private _NewTextSinceLastInternal As Boolean
    ''' <summary>
    ''' Set on every text change and cleared by DoInternal; KeyUp and Leave read it to decide
    ''' whether the line being left needs a reparse.
    ''' </summary>
    Friend Property NewTextSinceLastInternal() As Boolean
        Get
            Return _NewTextSinceLastInternal
        End Get
        Set(ByVal value As Boolean)
            _NewTextSinceLastInternal = value
        End Set
    End Property

    Private _AvoidReparse As Boolean = False
    ''' <summary>
    ''' When True, the next line change skips Document.ArrangeLine for the line being left; KeyUp
    ''' sets it back to False after each use.
    ''' </summary>
    Friend Property AvoidReparse() As Boolean
        Get
            Return _AvoidReparse
        End Get
        Set(ByVal value As Boolean)
            _AvoidReparse = value
        End Set
    End Property
    ''' <summary>
    ''' The pane that just took focus becomes Codigo2, so menu commands, bookmarks and the status
    ''' bar act on it.
    ''' </summary>
    Private Sub View1_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles View1.GotFocus, View2.GotFocus

        Codigo2 = TryCast(sender, SyntaxEdit)
        Try
            Codigo2.CreateCaret()
        Catch

        End Try

        If Not Document Is Nothing AndAlso Document.IsStandAlone Then
            If (StartUp.Padre.DCSolutionExplorer.SolutionLoaded) Then
            End If
        End If
    End Sub
    Private Sub View1_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles View1.KeyPress, View2.KeyPress

        If e.KeyChar = " " Then
        End If

        ' Every key press in either pane goes to the document.
        Document.Ev_ProcessKeyPress(sender, e)
    End Sub

    ''' <summary>
    ''' Static CurrentLine and LineNews remember the caret line and that line's text as of the last
    ''' line change, one pair per control. Moving down exactly one line runs the document's
    ''' completion check on the line just left; any line change with new text reparses and
    ''' re-arranges the line left.
    ''' </summary>
    Private Sub Editor_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles View1.KeyUp, View2.KeyUp
        Static CurrentLine As Integer = -1
        Static LineNews As String = "!!"
        If Not e.Control Then ControlDown = False

        Dim ThisEditor As QWhale.Editor.SyntaxEdit
        ThisEditor = TryCast(sender, QWhale.Editor.SyntaxEdit)
        Dim NewCurrentLine As Integer
        NewCurrentLine = ThisEditor.Position.Y
        If CurrentLine <> NewCurrentLine Then
            Document.UpdateLangToolCombos()
        End If
        'Reparse if there has been new text since the last time we checked and 
        '  We have moved on to a new line.
        If (CurrentLine = NewCurrentLine - 1) Then
            Dim EnteredNewLine As String = ThisEditor.Source.Lines(CurrentLine)
            On Error GoTo 0
            If NewTextSinceLastInternal Then
                If e.KeyCode = Keys.Return AndAlso Document.PerformCompletionCheck(LineNews, EnteredNewLine) Then
                    ThisEditor.Outlining.OutlineText()
                End If
                NewTextSinceLastInternal = False
                NeedInternal = True
                DoInternal()
                If Not AvoidReparse Then
                    Document.ArrangeLine(CurrentLine)
                End If
                AvoidReparse = False
            End If
            CurrentLine = NewCurrentLine
            LineNews = ThisEditor.Source.Lines(CurrentLine)
        ElseIf CurrentLine <> NewCurrentLine Then
            If NewTextSinceLastInternal Then
                If Not AvoidReparse Then
                    Document.ArrangeLine(CurrentLine)
                End If
                AvoidReparse = False
                NeedInternal = True
                DoInternal()
                NewTextSinceLastInternal = False
            End If
            ' Re-reads the caret line so the next key release compares against where the caret is
            ' now.
            CurrentLine = ThisEditor.Position.Y
            LineNews = ThisEditor.Source.Lines(CurrentLine)
        End If

        ' Backspace, Escape and navigation keys only refresh the parameter hint while it is
        ' visible; every other key queries the document for one.
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Escape Or e.KeyCode = Keys.Up Or _
        e.KeyCode = Keys.Down Or e.KeyCode = Keys.Left Or _
        e.KeyCode = Keys.Right Or e.KeyCode = Keys.PageUp Or _
        e.KeyCode = Keys.PageDown Then
            If Codigo2.CodeCompletionHint.Visible Then
                Document.ShowParamHint()
            End If
        Else
            'Query for possibilities
            Document.ShowParamHint()
        End If

        ' The "UseAltEnter" preference picks the list shortcut: Alt+Enter when "True", otherwise
        ' Ctrl+Space. The list is not opened here; RequestList is consumed by CheckActions, and
        ' View1's KeyDown has already kept the key out of the text.
        If e.Alt AndAlso e.KeyCode = Keys.Enter AndAlso Preferences.Prefs.Page("Editor").Value("UseAltEnter", "True") = "True" Then
            RequestList = True
            e.Handled = True
        ElseIf e.Control And e.KeyCode = Keys.Space AndAlso Preferences.Prefs.Page("Editor").Value("UseAltEnter", "True") <> "True" Then
            RequestList = True
            e.Handled = True
        End If

        If e.KeyCode = Keys.Escape Then
            e.Handled = True
        End If

    End Sub

    Private Sub View1_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles View1.LostFocus, View2.LostFocus
        IgnoreCompletion = True
    End Sub

    Private Sub SourceTextModifiedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles View1.ModifiedChanged, View2.ModifiedChanged
        UpdateEditorCaption()
    End Sub 'SourceTextModifiedChanged

    ''' <summary>
    ''' The caption is DisplayName with "*" appended while View1 reports unsaved changes, so "Main"
    ''' becomes "Main*"; the tooltip carries the file name. Without a document the caption reads
    ''' "&lt;??&gt;".
    ''' </summary>
    Friend Sub UpdateEditorCaption()
        If Document IsNot Nothing Then
            If View1.Modified Then
                Me.Text = Document.DisplayName & "*"
            Else
                Me.Text = Document.DisplayName
            End If
            Me.ToolTipText = Document.FileName
        Else
            Me.Text = "<??>"
            Me.ToolTipText = ""
        End If
    End Sub


    ''' <summary>
    ''' View2 always copies View1's outlining switch.
    ''' </summary>
    Public Property AllowOutlining() As Boolean
        Get
            Return View1.Outlining.AllowOutlining
        End Get
        Set(ByVal value As Boolean)
            View1.Outlining.AllowOutlining = value
            View2.Outlining.AllowOutlining = View1.Outlining.AllowOutlining
        End Set
    End Property

    ''' <summary>
    ''' Performs work that event handlers deferred: a reparse left pending because another was
    ''' running, then a member list requested by the KeyUp shortcut, passed an empty prefix.
    ''' RequestList is cleared before the call, so each request fires once.
    ''' </summary>
    Public Sub CheckActions()
        If NeedInternal Then
            DoInternal()
        End If

        If RequestList Then
            RequestList = False
            Document.EV_RequestIntelligentList("")
        End If
    End Sub

    Public ReadOnly Property DoingInternal() As Boolean
        Get
            Return Document.DoingInternal
        End Get
    End Property


    ''' <summary>
    ''' The reparse itself runs on the calling thread through InternalDefs; only the background
    ''' compiler notice goes to a separate task, so the caller does not wait for it. While the
    ''' document reports a reparse in progress nothing happens and both flags keep their values.
    ''' </summary>
    Public Sub DoInternal()
        If Not DoingInternal Then
            Document.InternalDefs()
            NewTextSinceLastInternal = False
            NeedInternal = False

            Dim o As New System.Threading.Tasks.Task(Sub() Document.EV_NotifyBackgroundCompiler())
            o.Start()

        End If
    End Sub
    ''' <summary>
    ''' Set by KeyUp for the list shortcut and consumed once by CheckActions.
    ''' </summary>
    Friend RequestList As Boolean = False
    Friend offset As Integer = 1
    Friend intelligentoffset As Integer

    'This does code completion checking
    Private Sub Editor_NeedCodeCompletion(ByVal sender As Object, ByVal e As QWhale.Syntax.CodeCompletionArgs) Handles View1.NeedCodeCompletion, View2.NeedCodeCompletion

        If Not StartUp.Registered Then
            e.Handled = True
            Exit Sub
        End If
        GC.Collect(0)
        If Not CBool(Preferences.Prefs.Page("Editor").Value("USEAUTOLISTS", "true")) Then
            e.Handled = True
            Exit Sub
        Else
            Dim HintCode As CodeCompletionHint = TryCast(Codigo2.CodeCompletionHint, CodeCompletionHint)
            ' Fonts are only assigned when they differ from the system message-box font; the box's
            ' form becomes a sizable tool window at that same moment.
            If Preferences.Prefs.Page("Editor").Value("SystemFontAutolists", True) Then
                If Not Codigo2 Is Nothing AndAlso Not HintCode Is Nothing AndAlso HintCode.Font IsNot SystemFonts.MessageBoxFont Then
                    HintCode.Font = SystemFonts.MessageBoxFont
                End If
                If Not Codigo2 Is Nothing AndAlso Not Codigo2.CodeCompletionBox Is Nothing AndAlso Codigo2.CodeCompletionBox.Font IsNot SystemFonts.MessageBoxFont Then
                    Codigo2.CodeCompletionBox.Font = SystemFonts.MessageBoxFont
                    DirectCast(Codigo2.CodeCompletionBox.FindForm, System.Windows.Forms.Form).FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow

                    Dim C As CodeCompletionHint = TryCast(Codigo2.CodeCompletionBox.CompletionHint, CodeCompletionHint)
                    If Not C Is Nothing Then
                        C.Font = SystemFonts.MessageBoxFont
                    End If
                End If
            End If
            ' While a parameter hint is open, the new popup is anchored at the hint's start
            ' position.
            If Codigo2.CodeCompletionHint.Visible Then
                e.StartPosition = Codigo2.CodeCompletionHint.StartPos
            End If
            If (Document.AutomateIntellisense = False) Then
                'No auto-list mode
                If Document.CompletionList Is Nothing Then
                    Document.CompletionList = New LinkedList(Of BaseLanguage.AutoListITem)
                End If
                Select Case e.CompletionType
                    ' Member lists: the box is emptied, any open parameter hint is closed, a
                    ' ListMembers provider is created if the pane gave none, and the document
                    ' fills it; the display options below are set after that call, so they
                    ' override whatever the document set.
                    Case CodeCompletionType.ListMembers
                        Dim BX As CodeCompletionBox
                        BX = New CodeCompletionBox(Codigo2)
                        BX.BackColor = Color.AliceBlue
                        Codigo2.CodeCompletionBox.ResetContent()

                        Codigo2.CodeCompletionBox.AutoSize = True
                        If Codigo2.CodeCompletionHint.Visible Then
                            Codigo2.CodeCompletionHint.Close(False)
                        End If
                        If e.Provider Is Nothing Then
                            e.Provider = New ListMembers()
                        End If
                        Dim lMems As ListMembers = TryCast(e.Provider, ListMembers)

                        ' Saved so UpdateStatusPos can close the box when the caret backs past its
                        ' start.
                        LastOffset = intelligentoffset


                        Document.Ev_DisplayListMembers(e)

                        e.ToolTip = False
                        e.CompletionType = CodeCompletionType.ListMembers
                        lMems.ShowDescriptions = True
                        lMems.ShowQualifiers = True
                        lMems.UseIndent = False
                        e.NeedShow = True
                        Codigo2.CodeCompletionBox.Filtered = False

                    Case CodeCompletionType.ParameterInfo

                        ' UseBox is True when the hint already has a provider with zero entries,
                        ' leaving nothing to reuse; in that case, or after ShowInfo, the document
                        ' builds the list, otherwise the open hint's provider is shown again at
                        ' its start position.
                        Dim UseBox As Boolean = False
                        If Codigo2.CodeCompletionHint.Provider IsNot Nothing AndAlso Codigo2.CodeCompletionHint.Provider.Count = 0 Then
                            UseBox = True
                        End If

                        If AllowQuickInfo Or UseBox Then

                            e.Provider = Codigo2.CodeCompletionHint.Provider
                            Try
                                Document.Ev_DisplayParametersList(e)
                                If Not e.Provider Is Nothing Then e.Provider.UseHtmlFormatting = True
                            Catch
                            End Try

                            AllowQuickInfo = False
                        Else
                            e.StartPosition = Codigo2.CodeCompletionHint.StartPos
                            e.Provider = Codigo2.CodeCompletionHint.Provider
                            e.Provider.UseHtmlFormatting = True
                            e.NeedShow = True
                        End If
                        ' Each parameter-info request subscribes DestroyPreviousProvider to the
                        ' hint's ClosePopup event, so the provider is reset when the hint closes.
                        AddHandler Me.Codigo2.CodeCompletionHint.ClosePopup, AddressOf DestroyPreviousProvider
                End Select
            End If
        End If


    End Sub
    ''' <summary>
    ''' Runs when the parameter hint closes: unsubscribes itself, clears the old provider's entries
    ''' and installs a new provider with HTML formatting, so the next request finds an empty
    ''' provider and asks the document for a fresh list.
    ''' </summary>
    Private Sub DestroyPreviousProvider(ByVal sender As Object, ByVal e As ClosingEventArgs)
        Try
            RemoveHandler Codigo2.CodeCompletionHint.ClosePopup, AddressOf DestroyPreviousProvider
        Catch
        End Try
        If Codigo2 IsNot Nothing AndAlso Codigo2.CodeCompletionHint IsNot Nothing AndAlso Codigo2.CodeCompletionHint.Provider IsNot Nothing Then
            Codigo2.CodeCompletionHint.Provider.Clear()
        End If
        Codigo2.CodeCompletionHint.Provider = New CodeCompletionProvider
        Codigo2.CodeCompletionHint.Provider.UseHtmlFormatting = True

    End Sub


    ''' <summary>
    ''' Caret and state changes update the status bar and are then passed on to the document.
    ''' </summary>
    Private Sub View1_SourceStateChanged(ByVal sender As Object, ByVal e As QWhale.Editor.NotifyEventArgs) Handles View1.SourceStateChanged, View2.SourceStateChanged
        UpdateStatusPos()

        If Not Document Is Nothing Then
            Document.EV_SourceStateChanged(sender, e)

        End If


    End Sub

    ''' <summary>
    ''' Shows the caret as 1-based line and column, so Position (0,0) reads "Lin:1 Char:1". The
    ''' completion box closes once the caret goes left of StartPos.X + LastOffset: with StartPos.X
    ''' 10 and LastOffset 1, column 10 closes it and column 11 keeps it. Any error is swallowed.
    ''' </summary>
    Friend Sub UpdateStatusPos()
        Try
            Dim control As QWhale.Editor.SyntaxEdit
            control = Codigo2
            If Codigo2 Is Nothing Then Exit Sub
            StartUp.Padre.PositionBar.Text = "Lin:" & control.Position.Y + 1 & " Char:" & control.Position.X + 1
            If control.CodeCompletionBox.Visible Then
                If control.Position.X < control.CodeCompletionBox.StartPos.X + LastOffset Then
                    control.CodeCompletionBox.Close(False)
                End If
            End If
        Catch
        End Try
    End Sub

    Private Sub Editor_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles View1.TextChanged, View2.TextChanged
        ' Marks the text as changed since the last reparse, resets the find-and-replace search
        ' state and flags the document as modified before notifying listeners.
        NewTextSinceLastInternal = True
        StartUp.Padre.DCFindAndReplace.SRManager.SearchPerformed = False
        If Document IsNot Nothing Then
            Document.RedirectModified = True
        End If
        RaiseEvent TextModified(Me, e)
    End Sub

    ''' <summary>
    ''' Entering the control makes it the main form's current editor, lets the document check its
    ''' time stamp, and reapplies every editor preference so changes made elsewhere take effect the
    ''' next time the tab is entered.
    ''' </summary>
    Private Sub EditorControl_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        StartUp.Padre.CurrentEditor = Me
        If Document IsNot Nothing Then
            Document.CheckTimeStamp()
        End If
        SetCorrectSettings()
    End Sub

    ''' <summary>
    ''' method that sets properties for the editorcontrol [setting gutters, tab guide, word wrap, wich settings are saved]
    ''' </summary>

    Friend Sub SetCorrectSettings()
        ' Expects Document to be set, since it is used below without a check. HandleGutters ORs
        ' one flag into View1's gutter options, and preference strings such as "true" convert
        ' implicitly to Boolean in the tests.
        Dim HandleGutters = Sub(NewOption As GutterOptions)
                                Try
                                    View1.Gutter.Options = View1.Gutter.Options Or NewOption
                                Catch
                                End Try

                            End Sub
        View1.Outlining.AllowOutlining = Preferences.Prefs.Page("Editor").Value("USEFOLDING", "true")
        View2.Outlining.AllowOutlining = View1.Outlining.AllowOutlining
        Try

            ' Gutter options are cleared first so flags turned off in preferences disappear; each
            ' enabled flag is then added back and View2 copies the result.
            View1.Gutter.Options = 0

        Catch
        End Try
        If Preferences.Prefs.Page("Editor").Value("DRAWLINENUMS", "true") Then
            HandleGutters(GutterOptions.ShowLineNumbers)
        End If

        If Preferences.Prefs.Page("Editor").Value("DRAWBOOKMARKS", "true") Then
            HandleGutters(GutterOptions.ShowBookmarks)
        End If

        If Preferences.Prefs.Page("Editor").Value("DRAWLINEMODS", "true") Then
            HandleGutters(GutterOptions.ShowChangeBars)
        End If

        If Preferences.Prefs.Page("Editor").Value("SELECTONCLICK", "true") Then
            HandleGutters(GutterOptions.LineSelect)
        End If

        View2.Gutter.Options = View1.Gutter.Options

        If Preferences.Prefs.Page("Editor").Value("RenderSpecial", "false") Then
            View1.WhiteSpace.Visible = True
            View2.WhiteSpace.Visible = True
        Else
            View1.WhiteSpace.Visible = False
            View2.WhiteSpace.Visible = False
        End If

        If Preferences.Prefs.Page("Editor").Value("DRAWTABGUIDE", "true") Then
            View1.SyntaxPaint.DrawColumnsIndent = True
            View2.SyntaxPaint.DrawColumnsIndent = View1.SyntaxPaint.DrawColumnsIndent
        Else
            View1.SyntaxPaint.DrawColumnsIndent = False
            View2.SyntaxPaint.DrawColumnsIndent = View1.SyntaxPaint.DrawColumnsIndent
        End If


        SetCorrectFont()

        ' With virtual whitespace on, the navigate options are reset to Default; with it off, only
        ' the VirtualWs bit is cleared and the other bits stay.
        If Preferences.Prefs.Page("Editor").Value("VIRTUALWS", "False") Then
            View1.NavigateOptions = NavigateOptions.Default
        Else
            View1.NavigateOptions = View1.NavigateOptions And Not NavigateOptions.VirtualWs
        End If
        View2.NavigateOptions = View1.NavigateOptions

        ' When "TabAreSapaces" is on, every tab stop of both panes is set to "TabSpacesSize" (4 by
        ' default) with UseSpaces off, and UseSpaces is turned on afterwards; when it is off,
        ' UseSpaces is left as it was.
        If Preferences.Prefs.Page("Editor").Value("TabAreSapaces", True) Then
            Document.TextSource.Lines.UseSpaces = False
            For i As Integer = View1.Lines.TabStops.GetLowerBound(0) To View1.Lines.TabStops.GetUpperBound(0)
                View1.Lines.TabStops(i) = Preferences.Prefs.Page("Editor").Value("TabSpacesSize", "4")
            Next
            For i As Integer = View2.Lines.TabStops.GetLowerBound(0) To View2.Lines.TabStops.GetUpperBound(0)
                View2.Lines.TabStops(i) = Preferences.Prefs.Page("Editor").Value("TabSpacesSize", "4")
            Next
            Document.TextSource.Lines.UseSpaces = True
        End If
        If Preferences.Prefs.Page("Editor").Value("WordWrap", False) Then
            View1.WordWrap = True
            View2.WordWrap = View1.WordWrap
        Else
            View1.WordWrap = False
            View2.WordWrap = View1.WordWrap
        End If

        ' Only the content-divider bit is switched; other separator options are kept and View2
        ' copies them.
        If Preferences.Prefs.Page("Editor").Value("DrawContentSeparator", True) Then
            View1.LineSeparator.Options = View1.LineSeparator.Options Or SeparatorOptions.ContentDivider
        Else
            View1.LineSeparator.Options = View1.LineSeparator.Options And Not SeparatorOptions.ContentDivider
        End If

        View2.LineSeparator.Options = View1.LineSeparator.Options
        LoadBraceOptions()
        ' Extra spacing between lines from the "LineSeparation" preference, for both panes.
        View1.LineSpace = Preferences.Prefs.Page("Editor").Value("LineSeparation", "0")
        View2.LineSpace = View1.LineSpace
        BugsHoover = Preferences.Prefs.Page("Editor").Value("BugsHoover", True)
        ' The document applies its language-specific settings after the generic ones above.
        Document.SetCorrectLanguageSettings()

        DockingRules.AllowFloat = Preferences.Prefs.Page("General").Value("AutomaticFloatingWindows", True)
        SetHighlightBlockAreaColor()
    End Sub

    ''' <summary>
    ''' The separator's highlight colour becomes the library-wide default for block, back and
    ''' outline-area highlights, and both gutters get a variant 20 steps lighter or darker so the
    ''' outline area stands apart.
    ''' </summary>
    Friend Sub SetHighlightBlockAreaColor()
        'Changes the default color for current block hightligting, and if the color is dark it attempts to make it more bright 
        Dim S As System.Drawing.Color = View1.LineSeparator.HighlightBackColor
        EditConsts.DefaultHighlightBlockAreaColor = S
        EditConsts.DefaultHighlightBackColor = S
        EditConsts.DefaultHighlightOutlineAreaColor = S
        View1.Gutter.HighlightOutlineAreaColor = BrighterColor(S, 20)
        View2.Gutter.HighlightOutlineAreaColor = View1.Gutter.HighlightOutlineAreaColor
        View1.HighlightCurrentBlock = Preferences.Prefs.Page("Editor").Value("HighlightCurrentBlock", True)
        View2.HighlightCurrentBlock = View1.HighlightCurrentBlock

    End Sub

    ''' <summary>
    ''' Example: (240,240,240) passes the test (240 &gt; 200) and each channel drops by 20 to
    ''' (220,220,220); (30,30,30) fails it and rises to (50,50,50). Channels clamp to 0–255 and the
    ''' result is fully opaque, as FromArgb with three values sets no alpha.
    ''' </summary>
    Private Shared Function BrighterColor(ByVal OriginalColor As Color, ByVal Margin As Integer) As Color
        'Small utility to lighten or darken a color with a given margin
        If (CInt(OriginalColor.R) + OriginalColor.R + OriginalColor.G) / 3 > 200 Then
            Dim R = Math.Max(0, OriginalColor.R - Margin)
            Dim G = Math.Max(0, OriginalColor.G - Margin)
            Dim B = Math.Max(0, OriginalColor.B - Margin)
            Return Color.FromArgb(R, G, B)
        Else
            Dim R = Math.Min(255, OriginalColor.R + Margin)
            Dim G = Math.Min(255, OriginalColor.G + Margin)
            Dim B = Math.Min(255, OriginalColor.B + Margin)
            Return Color.FromArgb(R, G, B)
        End If

    End Function

    ''' <summary>
    ''' Sets View1's brace-match style from the "BracesMode" preference and copies it to View2.
    ''' "Box" draws a rounded box with style 0's colours swapped, "Bold" uses style 0's colours in
    ''' bold, "Nothing" turns matching off, and "Custom color" uses the stored colour; each falls
    ''' back to the pane colours when the scheme has no styles.
    ''' </summary>
    Friend Sub LoadBraceOptions()
        Try
            View1.Braces.ForeColor = View1.Lexer.Scheme.Styles(0).ForeColor
        Catch
        End Try
        Try
            ' An unrecognised mode matches no case, so View1 keeps its current settings and View2
            ' still copies them; an exception anywhere skips the copy.
            Select Case Preferences.Prefs.Page("Editor").Value("BracesMode", "Box")
                Case "Box"
                    View1.Braces.BracesOptions = QWhale.Editor.TextSource.BracesOptions.InArea
                    View1.Braces.FontStyle = Drawing.FontStyle.Regular
                    View1.Braces.UseRoundRect = True
                    If Not View1.Lexer Is Nothing AndAlso Not View1.Lexer.Scheme Is Nothing AndAlso Not View1.Lexer.Scheme.Styles Is Nothing Then
                        If View1.Lexer.Scheme.Styles.Count > 0 Then
                            View1.Braces.ForeColor = View1.Lexer.Scheme.Styles(0).BackColor
                            View1.Braces.BackColor = View1.Lexer.Scheme.Styles(0).ForeColor
                        Else
                            View1.Braces.ForeColor = View1.BackColor
                            View1.Braces.BackColor = View1.ForeColor
                        End If
                    Else
                        View1.Braces.ForeColor = View1.BackColor
                        View1.Braces.BackColor = View1.ForeColor
                    End If
                Case "Bold"
                    View1.Braces.BracesOptions = QWhale.Editor.TextSource.BracesOptions.InArea
                    View1.Braces.UseRoundRect = False
                    View1.Braces.FontStyle = Drawing.FontStyle.Bold
                    If Not View1.Lexer Is Nothing AndAlso Not View1.Lexer.Scheme Is Nothing AndAlso Not View1.Lexer.Scheme.Styles Is Nothing Then
                        If View1.Lexer.Scheme.Styles.Count > 0 Then
                            View1.Braces.ForeColor = View1.Lexer.Scheme.Styles(0).ForeColor
                            View1.Braces.BackColor = View1.Lexer.Scheme.Styles(0).BackColor
                        Else
                            View1.Braces.ForeColor = View1.ForeColor
                            View1.Braces.BackColor = View1.BackColor
                        End If
                    Else
                        View1.Braces.ForeColor = View1.ForeColor
                        View1.Braces.BackColor = View1.BackColor
                    End If
                Case "Nothing"
                    View1.Braces.BracesOptions = Nothing
                    View1.Braces.FontStyle = Drawing.FontStyle.Regular
                    View1.Braces.UseRoundRect = False
                    If Not View1.Lexer Is Nothing AndAlso Not View1.Lexer.Scheme Is Nothing AndAlso Not View1.Lexer.Scheme.Styles Is Nothing Then
                        If View1.Lexer.Scheme.Styles.Count > 0 Then
                            View1.Braces.ForeColor = View1.Lexer.Scheme.Styles(0).ForeColor
                            View1.Braces.BackColor = View1.Lexer.Scheme.Styles(0).BackColor
                        Else
                            View1.Braces.ForeColor = View1.ForeColor
                            View1.Braces.BackColor = View1.BackColor
                        End If
                    Else
                        View1.Braces.ForeColor = View1.ForeColor
                        View1.Braces.BackColor = View1.BackColor
                    End If
                Case "Custom color"
                    View1.Braces.BracesOptions = QWhale.Editor.TextSource.BracesOptions.InArea
                    View1.Braces.FontStyle = Drawing.FontStyle.Regular
                    View1.Braces.UseRoundRect = False
                    Try
                        ' The stored value is parsed by ColorTranslator.FromHtml, which takes
                        ' forms such as "#RRGGBB" or named colours like "Red"; a value it cannot
                        ' parse falls back to red.
                        View1.Braces.ForeColor = Drawing.ColorTranslator.FromHtml(Preferences.Prefs.Page("Editor").Value("BracesColor", "Red"))
                    Catch
                        View1.Braces.ForeColor = Drawing.ColorTranslator.FromHtml("Red")
                    End Try

                    If Not View1.Lexer Is Nothing AndAlso Not View1.Lexer.Scheme Is Nothing AndAlso Not View1.Lexer.Scheme.Styles Is Nothing Then
                        If View1.Lexer.Scheme.Styles.Count > 0 Then
                            View1.Braces.BackColor = View1.Lexer.Scheme.Styles(0).BackColor
                        Else
                            View1.Braces.BackColor = View1.BackColor
                        End If
                    Else
                        View1.Braces.BackColor = View1.BackColor
                    End If

            End Select
            View2.Braces.BracesOptions = View1.Braces.BracesOptions
            View2.Braces.FontStyle = View1.Braces.FontStyle
            View2.Braces.UseRoundRect = View1.Braces.UseRoundRect
            View2.Braces.ForeColor = View1.Braces.ForeColor
            View2.Braces.BackColor = View1.Braces.BackColor
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Unparsed edits are reparsed as soon as focus leaves the control, without waiting for a line
    ''' change.
    ''' </summary>
    Private Sub EditorControl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        If NewTextSinceLastInternal Then
            DoInternal()
        End If
    End Sub

    Public Sub ShowCompletion(ByVal control As QWhale.Editor.SyntaxEdit)
        control.ListMembers()
    End Sub

    ''' <summary>
    ''' AllowQuickInfo is set before ParameterInfo so the parameter-info request in
    ''' Editor_NeedCodeCompletion asks the document for a fresh list rather than reusing the open
    ''' hint.
    ''' </summary>
    Public Sub ShowInfo(ByVal control As QWhale.Editor.SyntaxEdit)

        AllowQuickInfo = True
        control.ParameterInfo()
    End Sub

    ''' <summary>
    ''' The view that last got focus (GotFocus sets it); View1 until then.
    ''' </summary>
    Public WithEvents Codigo2 As QWhale.Editor.SyntaxEdit

    ''' <summary>
    ''' Toggles a bookmark at the focused pane's caret; for documents that are not standalone the
    ''' text source is also marked modified. Errors are swallowed.
    ''' </summary>
    Public Sub ToggleBookmark()
        Try
            Codigo2.Source.BookMarks.ToggleBookMark()
            If Not Document.IsStandAlone Then
                Document.TextSource.Modified = True
            End If
        Catch
        End Try
    End Sub

    Private Sub GotoBookMarkIndex(ByVal direction As Boolean)
        Dim found As Integer = -1
        If direction Then
            For i As Integer = 0 To TextSource.BookMarks.Count - 1
                Dim bm As QWhale.Editor.TextSource.IBookMark = TextSource.BookMarks(i)
                If bm.Index = Integer.MaxValue Then
                    If bm.Line > TextSource.Position.Y Then
                        found = i
                        Exit For
                    End If
                End If
            Next
            If found = -1 Then
                For i As Integer = 0 To TextSource.BookMarks.Count - 1
                    If TextSource.BookMarks(i).Index = Integer.MaxValue Then
                        found = i
                        Exit For
                    End If
                Next
            End If
        Else
            For i As Integer = TextSource.BookMarks.Count - 1 To 0 Step -1
                Dim bm As QWhale.Editor.TextSource.IBookMark = TextSource.BookMarks(i)
                If bm.Index = Integer.MaxValue Then
                    If bm.Line < TextSource.Position.Y Then
                        found = i
                        Exit For
                    End If
                End If
            Next
            If found = -1 Then
                For i As Integer = TextSource.BookMarks.Count - 1 To 0 Step -1
                    If TextSource.BookMarks(i).Index = Integer.MaxValue Then
                        found = i
                        Exit For
                    End If
                Next
            End If
        End If

        If found >= 0 AndAlso found < TextSource.BookMarks.Count Then
            Dim bm As QWhale.Editor.TextSource.IBookMark = TextSource.BookMarks(found)
            ' The update block asks for the target line to be centred while keeping the origin;
            ' Finally ends the update even if the jump throws.
            TextSource.BeginUpdate(QWhale.Editor.TextSource.UpdateReason.Other)
            Try
                TextSource.State = TextSource.State Or (QWhale.Editor.TextSource.NotifyState.CenterLine Or QWhale.Editor.TextSource.NotifyState.KeepOrigin)
                StartUp.Padre.Jumps.JumpTo(Document.FileName, New Point(bm.Pos, bm.Line), JumpManager.JumpPosition.Centered, True)

            Finally
                TextSource.EndUpdate()
            End Try

        End If
    End Sub

    Public Sub GotoNextBookmark()
        Try
            GotoBookMarkIndex(True)
        Catch
        End Try
    End Sub

    Public Sub GotoPreviousBookmark()
        Try
            GotoBookMarkIndex(False)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Looks up to four columns left of the caret for a word, skipping results that are empty or
    ''' "."; for example, if the caret column and the one before it give "" or ".", the word two
    ''' columns back is returned, trimmed. Each step needs the caret far enough right, so at column
    ''' 0 only the caret position is tried.
    ''' </summary>
    Public Function getPrevWord() As String
        Dim aux As String = ""
        aux = WordAtPos()
        If (aux = "" Or aux = ".") And Codigo2.Position.X > 0 Then
            aux = Trim(WordAtPos(Codigo2.Position.X - 1, Codigo2.Position.Y))
            If (aux = "" Or aux = ".") And Codigo2.Position.X > 1 Then
                aux = Trim(WordAtPos(Codigo2.Position.X - 2, Codigo2.Position.Y))
                If (aux = "" Or aux = ".") And Codigo2.Position.X > 2 Then
                    aux = Trim(WordAtPos(Codigo2.Position.X - 3, Codigo2.Position.Y))
                    If (aux = "" Or aux = ".") And Codigo2.Position.X > 3 Then
                        aux = Trim(WordAtPos(Codigo2.Position.X - 4, Codigo2.Position.Y))
                    End If
                End If
            End If
        End If
        Return aux
    End Function

    Public Function WordAtPos(ByVal X As Integer, ByVal Y As Integer) As String
        ' Passes Nothing for the ByRef style, so the style found is discarded.
        Return WordAtPos(X, Y, Nothing)
    End Function

    ''' <summary>
    ''' Hit-tests the focused pane at text column X, line Y; Style is written only when a word is
    ''' found, otherwise "" is returned and Style keeps its value.
    ''' </summary>
    Public Function WordAtPos(ByVal X As Integer, ByVal Y As Integer, ByRef Style As Integer) As String
        If Codigo2 Is Nothing Then
            Return ""
        End If

        Dim hit As QWhale.Editor.HitTestInfo
        hit = New QWhale.Editor.HitTestInfo

        Codigo2.GetHitTestAtTextPoint(X, Y, hit)
        If hit.Word IsNot Nothing Then
            Style = hit.Style

            Return hit.Word

        Else
            Return ""
        End If
    End Function

    Public Function WordAtPos() As String
        If Codigo2 Is Nothing Then
            Return ""
        End If

        Return WordAtPos(Codigo2.Position.X, Codigo2.Position.Y)
    End Function

    ''' <summary>
    ''' True expands all outlining; False collapses all and, when "ENSUREVISIBLEFOLDING" is on,
    ''' jumps back to the saved caret position and expands the block holding the caret line so it
    ''' stays visible.
    ''' </summary>
    Public Sub Folding(Optional ByVal Expand As Boolean = True)
        If Expand Then
            Codigo2.Outlining.FullExpand()
        Else
            If Codigo2 Is Nothing Then
                Codigo2 = View1
            End If
            Dim Position As Point = Codigo2.Position
            If Not Codigo2.Outlining Is Nothing Then
                Codigo2.Outlining.FullCollapse()
                If Preferences.Prefs.Page("Editor").Value("ENSUREVISIBLEFOLDING", "True") Then
                    StartUp.Padre.Jumps.JumpTo(Document.FileName, Position, JumpManager.JumpPosition.Default, True)
                    Codigo2.Outlining.EnsureExpanded(Codigo2.Position.Y)
                End If
            End If
        End If
    End Sub

    Private Sub Splitter1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Splitter1NT.Paint
        ' Fills the splitter with a vertical gradient from control to window colour and draws dark
        ' lines along its top and bottom edges; brush and pen are disposed after use.
        Dim rect As New Rectangle(0, 0, Splitter1NT.Width, Splitter1NT.Height)
        Dim brush As New Drawing2D.LinearGradientBrush( _
        New Point(0, 0), New Point(0, Splitter1NT.Height), _
        SystemColors.Control, SystemColors.Window)
        e.Graphics.FillRectangle(brush, rect)
        Dim P As New Pen(SystemBrushes.ControlDark)
        e.Graphics.DrawLine(P, New Point(0, 0), New Point(Splitter1NT.Width, 0))
        e.Graphics.DrawLine(P, New Point(0, Splitter1NT.Height - 1), New Point(Splitter1NT.Width, Splitter1NT.Height - 1))
        brush.Dispose()
        P.Dispose()
    End Sub
    Public Sub CommentSelection()
        Try
            Codigo2.Selection.CommentSelection()
        Catch
        End Try
    End Sub
    Public Sub UncommentSelection()
        Try
            Codigo2.Selection.UncommentSelection()
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Shared, so a single flag covers every editor instance; any pane's selection change sets it.
    ''' </summary>
    Public Shared Property SelectionChanged() As Boolean

    ''' <summary>
    ''' The static HasSelection remembers whether the last selection was non-empty; when a selection
    ''' goes from non-empty to empty, the pane is repainted.
    ''' </summary>
    Private Sub View1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles View1.SelectionChanged, View2.SelectionChanged
        SelectionChanged = True
        Static HasSelection As Boolean = False

        If Codigo2 Is Nothing Then
            Codigo2 = View1
        End If
        'Force a repaint so that selection is rendered correctly
        If Codigo2.Selection.SelectedText.Length = 0 And HasSelection Then
            Codigo2.Invalidate()
        End If
        HasSelection = (Codigo2.Selection.SelectedText.Length > 0)
    End Sub

    ''' <summary>
    ''' A right click with no selection moves the caret to the clicked character, so context-menu
    ''' commands act there; an existing selection is kept.
    ''' </summary>
    Private Sub View1_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View1.MouseDown, View2.MouseDown

        Dim hit As QWhale.Editor.HitTestInfo
        hit = New QWhale.Editor.HitTestInfo
        If e.Button = Windows.Forms.MouseButtons.Right And Codigo2.Selection.SelectionLength = 0 Then
            Codigo2.GetHitTest(e.X, e.Y, hit)
            If hit IsNot Nothing Then
                Codigo2.Position = New Point(hit.Pos, hit.Line)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hover handling: lines with compiler errors show the error tooltip, other positions ask the
    ''' document for hover text, and otherwise the tooltip is cleared and deactivated.
    ''' </summary>
    Private Sub View1_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View1.MouseMove, View2.MouseMove

        Dim hit As QWhale.Editor.HitTestInfo
        hit = New QWhale.Editor.HitTestInfo
        If Codigo2 Is Nothing Then Exit Sub
        Dim pt As Point
        pt = Codigo2.ScreenToText(e.X, e.Y)
        Static mptLast As Point = pt
        Static HintInfo As String = ""


        If TDBackgroundCompiler.ErrorFiles IsNot Nothing AndAlso BugsHoover Then
            Dim hostArray As Dictionary(Of Integer, ErrorDetails)
            Dim errdet As ErrorDetails = Nothing
            hostArray = Nothing
            If TDBackgroundCompiler.ErrorFiles.ContainsKey(Document.FileName) Then

                hostArray = TDBackgroundCompiler.ErrorFiles(Document.FileName)
            End If
            ' On an error line the tooltip only appears while the mouse is over a word, and the
            ' method returns either way, so error lines never show the document's hover text.
            If Not hostArray Is Nothing AndAlso hostArray.ContainsKey(pt.Y + 1) Then
                HintInfo = ""
                mptLast.Y = -100
                Codigo2.GetHitTestAtTextPoint(pt, hit)

                Dim HasText As Boolean = False
                If hit.Word IsNot Nothing AndAlso hit.Word <> "" Then
                    HasText = True
                End If

                If HasText Then

                    errdet = hostArray(pt.Y + 1)
                    ' The tip is only replaced when its text differs or it is inactive, so it is
                    ' not reset on every mouse move over the same message.
                    If ErrorTip.GetToolTip(Codigo2) <> errdet.Description Or Not ErrorTip.Active Then
                        ErrorTip.SetToolTip(Codigo2, "")
                        ErrorTip.SetToolTip(Codigo2, errdet.Description)
                        If errdet.isWarning Then
                            ErrorTip.ToolTipTitle = "Warning"
                            ErrorTip.ToolTipIcon = ToolTipIcon.Warning
                        Else
                            ErrorTip.ToolTipTitle = "Error"
                            ErrorTip.ToolTipIcon = ToolTipIcon.Error
                        End If
                        ErrorTip.Active = True
                    End If
                End If
                Exit Sub
            End If
        End If
        ' Hover text is only requested when the mouse is over an existing character of the line.
        If pt.X < Document.TextSource.Lines(pt.Y).Length Then
            Dim Aux As String = Document.GetHooverInfo(pt)
            If Aux <> String.Empty Then
                SetToolTip(Aux, ToolTipIcon.None, "")
                Exit Sub
            End If

        End If

        ErrorTip.SetToolTip(Codigo2, "")
        ErrorTip.Active = False
    End Sub 'View1_MouseMove


    ''' <summary>
    ''' Same guard as the error tip: the text, icon and title change only when the text differs or
    ''' the tip is inactive.
    ''' </summary>
    Private Sub SetToolTip(ByVal aux As String, ByVal icon As ToolTipIcon, ByVal header As String)
        If ErrorTip.GetToolTip(Codigo2) <> aux Or Not ErrorTip.Active Then
            ErrorTip.SetToolTip(Codigo2, "")
            ErrorTip.SetToolTip(Codigo2, aux)
            ErrorTip.ToolTipIcon = icon
            ErrorTip.ToolTipTitle = header
            ErrorTip.Active = True
        End If
    End Sub

    Private Sub View1_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles View1.DragDrop
        StartUp.Padre.MainForm_DragDrop(sender, e)
    End Sub

    ''' <summary>
    ''' File drops on View1 are accepted and passed to the main form's handler; Effect is set to All
    ''' again afterwards so that handler cannot narrow it.
    ''' </summary>
    Private Sub View1_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles View1.DragEnter

        View1.AllowDrop = True
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
            StartUp.Padre.MainForm_DragEnter(sender, e)
            e.Effect = DragDropEffects.All
        End If
    End Sub

    Private Sub View1_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles View1.DragOver


        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.All
        End If
    End Sub

    Private Sub View1_PaintBackground(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles View1.PaintBackground
    End Sub

    ''' <summary>
    ''' Escape is swallowed here, and the list shortcut chosen by "UseAltEnter" is suppressed so it
    ''' does not insert a newline or space; KeyUp then sets RequestList. Holding Ctrl switches on
    ''' the link cursor.
    ''' </summary>
    Private Sub View1_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles View1.KeyDown
        If e.KeyCode = Keys.Escape Then
            e.SuppressKeyPress = True
        End If
        If e.Alt AndAlso e.KeyCode = Keys.Enter AndAlso Preferences.Prefs.Page("Editor").Value("UseAltEnter", "True") = "True" Then
            e.Handled = True
            e.SuppressKeyPress = True
        ElseIf e.Control And e.KeyCode = Keys.Space AndAlso Preferences.Prefs.Page("Editor").Value("UseAltEnter", "True") <> "True" Then
            e.Handled = True
            e.SuppressKeyPress = True
        End If
        If e.Control Then
            ControlDown = True
        End If

    End Sub

    Private Sub View1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles View1.MouseUp, View2.MouseUp
        ' Ctrl plus a left click jumps to the definition under the caret when "ClickToJump" is
        ' enabled.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso My.Computer.Keyboard.CtrlKeyDown AndAlso Preferences.Prefs.Page("Editor").Value("ClickToJump", True) Then
            Document.JumpToDefinition()
        End If
    End Sub

End Class
