' Supplies the editing services for a Monkey source document: word completion, function folding,
' the navigation combo toolbar, parameter hints and the closing of completion popups.
' EV_RequestIntelligentList reads the word before the caret. After a dot it offers the result of
' GetMemeberKeyword; otherwise it gathers matches from the local scope, the other modules and the
' reserved words, and passes them to IntellipromptShowItem. ShowParamHint finds the open bracket
' and the argument index before the caret and calls ShowMonkeyParamHint; Ev_DisplayParametersList
' then builds the hint rows from OverLoading. Both popup handlers hook CloseautoList to
' ClosePopup, which resumes the thread parser, handles the Enter and Space keys and empties the
' completion box.
Imports QWhale.Editor
Imports QWhale.Common
Imports QWhale.Editor.CodeCompletion
Imports Jungle.Web.Html
Imports QWhale.Syntax.CodeCompletion
Imports QWhale.Syntax
Imports QWhale.Syntax.Parsers
Imports QWhale.Syntax.Lexer
Imports Jungle.CodeModel
Imports QWhale.Editor.TextSource
Imports Jungle.FileSystem
Imports Jungle.Web
Imports System.Web
Imports JungleCore

Namespace MonkeyLanguage
Partial Friend Class MonkeyLanguageDocument
    Inherits BaseLanguage

    ''' <summary>
    ''' Candidates are kept when their Shortname begins with the typed word plus AddString, as
    ''' tested by UltraStrings.Begins; the base handler runs first.
    ''' </summary>
    Public Overrides Sub EV_RequestIntelligentList(ByVal AddString As String)
        MyBase.EV_RequestIntelligentList(AddString)
        Dim lex As QWhale.Syntax.Lexer.Lexer = Lexer
        Dim linea As String = Me.EditorControl.Codigo2.Source.Lines(DirectCast(Me.EditorControl.Codigo2.Source, QWhale.Editor.TextSource.INavigate).Position.Y)


        Dim acum As String = ""
        Dim chr As Char
        ' Position.X is the 0-based caret column, so Mid at index X gives the character just left
        ' of the caret; the loop walks left and prepends identifier characters. Non-identifier
        ' characters are skipped until a word starts, and the first one after the word ends the
        ' scan and stays in chr. Example: line "foo.ba" with X=6 reads 'a', 'b', then '.', so
        ' acum="ba" and chr='.'.
        For i As Integer = Me.EditorControl.Codigo2.Position.X To 1 Step -1
            chr = CChar(Mid(linea, i, 1))
            Select Case chr
                Case "A"c To "Z"c, "a"c To "z"c, "0"c To "9"c, "_"c
                    acum = chr & acum
                Case Else
                    If acum <> "" Then
                        Exit For
                    End If
            End Select
        Next

        ' With no word before the caret, no list is shown.
        If acum = "" Then Exit Sub

        Dim Emisor As String = acum
        Static CachedLine As Integer = -1
        Static CachedIndex As Integer = -1
        CachedLine = Me.EditorControl.Codigo2.Position.Y
        ' chr is the character that stopped the scan, so a dot right before the word selects
        ' member completion.
        If chr = "." Then

            ' X - Len(Emisor) - 1 is the 0-based column of the dot; in the "foo.ba" example it is
            ' 6-2-1=3.
            Dim res2 As LinkedList(Of ElementRequest) = Me.GetMemeberKeyword(linea, New Point(Me.EditorControl.Codigo2.Position.X - Len(Emisor) - 1, Me.EditorControl.Codigo2.Position.Y), False, True)
            Dim elementaproponer As ElementRequest = Nothing
            If Not res2 Is Nothing AndAlso res2.Count > 0 Then
                ' Only the first element found is offered.
                elementaproponer = res2.First.Value
            End If
            If Not elementaproponer Is Nothing Then
                Me.IntellipromptShowItem(elementaproponer, Len(Emisor) + 1)
            End If
            Exit Sub
        Else

            Static LocalScope() As KeyWord
            Static FilledProvider As KeyWord
            ' The scope for the caret line is fetched anew on each call, even though the variable
            ' is Static.
            LocalScope = Intellisenser.GetLocalScope(Me.DocKeywords, Me.EditorControl.Codigo2.Position.Y)
            Dim ed3 As ElementRequest = New ElementRequest
            ed3.ArrayPresent = False
            ed3.TemplateProvider = New KeyWord
            ed3.TemplateProvider.Children = New List(Of KeyWord)
            ed3.RequestedItem = New KeyWord
            ed3.RequestedItem.Children = New List(Of KeyWord)
            ed3.TemplateProvider.Kind = eKeywordType.Function
            ed3.RequestedItem.Kind = eKeywordType.ResWord
            Dim AddString2 As String = Emisor & AddString
            ' The Length > 1 check guards the read of index 1 that follows.
            If Not LocalScope Is Nothing AndAlso LocalScope.Length > 1 Then

                Dim method As KeyWord = LocalScope(1)
                If Not method Is Nothing AndAlso method.Kind = eKeywordType.Class AndAlso Not method.GenericsTemplate Is Nothing Then
                    For Each p As KeyWord In method.GenericsTemplate
                        ' Generic template parameters of a class at scope index 1 are offered when
                        ' they match the prefix.
                        If UltraStrings.Begins(p.Shortname, AddString2) Then ed3.RequestedItem.Children.Add(p)
                    Next

                End If
            End If
            For Each x As KeyWord In LocalScope

                Dim actual As KeyWord = x
                ' Classes are replaced by the provider that FullFillDataProvider returns; when
                ' that result is Nothing, the original keyword is used.
                If x.Kind = eKeywordType.Class Then
                    FilledProvider = Intellisenser.FullFillDataProvider(x, Me.DocKeywords)
                    actual = FilledProvider
                End If

                If actual Is Nothing Then actual = x

                If Not actual.Children Is Nothing Then
                    For Each kw As KeyWord In actual.Children
                        ' Unnamed keywords are skipped before the prefix test.
                        If kw.Shortname Is Nothing Then Continue For
                        If UltraStrings.Begins(kw.Shortname, AddString2) Then
                            ed3.RequestedItem.Children.Add(kw)
                        End If
                    Next
                End If

            Next



            'modulos
            Dim modules As Dictionary(Of String, KeyWord) = Nothing
            ' modules is always Nothing here, so the module scope is fetched on every call.
            If modules Is Nothing Then modules = Intellisenser.GetModulesScope(DocKeywords, Nothing)
            For Each key As KeyWord In modules.Values
                If key Is Nothing Then Continue For
                If key.Children Is Nothing Then Continue For
                ' The document's own keyword root is skipped, so only other modules add entries in
                ' this loop.
                If key Is DocKeywords = True Then Continue For
                For Each darg As KeyWord In key.Children
                    If UltraStrings.Begins(darg.Shortname, AddString2) Then ed3.RequestedItem.Children.Add(darg)
                Next

            Next

            ' The Monkey preference "CompleteKeywords" (default "True") adds each matching
            ' reserved word as a new ResWord keyword.
            If CBool(Preferences.Prefs.Page("Monkey").Value("CompleteKeywords", "True")) Then
                For Each p As String In MonkeyLanguageDocument.AutoListLanguageResWords
                    If UltraStrings.Begins(p, AddString2) Then
                        Dim argument As New KeyWord
                        argument.Shortname = p
                        argument.Kind = eKeywordType.ResWord
                        ed3.RequestedItem.Children.Add(argument)
                    End If
                Next
            End If

            ' Both items now share the same list object, so any later change to one list shows in
            ' the other.
            ed3.TemplateProvider.Children = ed3.RequestedItem.Children
            Me.SelectedItem = Emisor & AddString

            Me.IntellipromptShowItem(ed3, Len(Emisor) + 1)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the outline, expands each top-level node whose NodeType is 8 and collapses
    ''' InterfaceStyle nodes, both at top level and directly inside those expanded nodes.
    ''' </summary>
    Public Overrides Sub FoldFunctions()
        If EditorOpen Then

            ' Removing and then rebuilding the outline resets every region before the expand and
            ' collapse steps below.
            Me.EditorControl.Codigo2.Outlining.UnOutlineText()
            Me.EditorControl.Codigo2.Outlining.OutlineText()

            Dim Coleccion() As ISyntaxNode = TryCast(Me.Lexer, QWhale.Syntax.Parsers.MonkeyParser).SyntaxTree.Root.Childs
            For Each nodo As SyntaxNode In Coleccion
                If nodo.NodeType = 8 Then
                    ' Each expand or collapse is skipped when the region is already in that state.
                    If Not Me.EditorControl.Codigo2.Outlining.IsExpanded(nodo.Range.StartPoint.Y) Then
                        Me.EditorControl.Codigo2.Outlining.Expand(nodo.Range.StartPoint.Y)
                    End If
                    For Each nd3 As SyntaxNode In nodo.Childs
                        If nd3.NodeType = MonkeyLanguageDocument.InterfaceStyle Then
                            If Not Me.EditorControl.Codigo2.Outlining.IsCollapsed(nd3.Range.StartPoint.Y) Then
                                Me.EditorControl.Codigo2.Outlining.Collapse(nd3.Range.StartPoint.Y)
                            End If

                        End If
                    Next
                Else
                    If nodo.NodeType = MonkeyLanguageDocument.InterfaceStyle Then
                        If Not Me.EditorControl.Codigo2.Outlining.IsCollapsed(nodo.Range.StartPoint.Y) Then
                            Me.EditorControl.Codigo2.Outlining.Collapse(nodo.Range.StartPoint.Y)
                        End If
                    End If


                End If


            Next
            ' The caret line is expanded last, so the collapses above cannot hide the caret.
            Me.EditorControl.Codigo2.Outlining.EnsureExpanded(Me.EditorControl.Codigo2.Position.Y)
        End If

    End Sub

    ''' <summary>
    ''' The current LangTool is kept only if it validates against this document; otherwise a new
    ''' ComboJumper replaces it. Layout is suspended while this happens.
    ''' </summary>
    Public Overrides Sub ValidateLangTool()

        Me.EditorControl.SuspendLayout()

        If Not Me.LangTool Is Nothing Then


            If Not Me.LangTool.ValidateLangTool(Me) Then

                Me.LangTool = Nothing
            End If

        End If

        If LangTool Is Nothing Then
            Dim tool As New ComboJumper
            tool.Name = "ComboJumperNT"
            tool.EditorParent = Me.EditorControl
            Me.LangTool = tool


        End If
        Me.EditorControl.ResumeLayout()

    End Sub
    ''' <summary>
    ''' Fills the combos on first use, then finds the top-level keyword and its child whose line
    ''' span contains the caret. The top-level match goes into CurFunc and the child into curclass,
    ''' and both go to SetCurrentWords in that order.
    ''' </summary>
    Public Overrides Sub UpdateLangToolCombos()
        Dim lan As ComboJumper = Me.GetComboJumper
        If Not lan Is Nothing Then

            ' An empty class combo is taken to mean the combos were never filled.
            If lan.CmbClass.Items.Count = 0 Then
                Me.LangToolsFillCombosFirstTime()
            End If
        End If

        Dim CurFunc As KeyWord = Nothing

        Dim curclass As KeyWord = Nothing

        If Not Me.DocKeywords Is Nothing AndAlso Not Me.DocKeywords.Children Is Nothing Then

            For Each key As KeyWord In Me.DocKeywords.Children
                ' A keyword matches when DefinitionLine <= Y+1 and ClosureLine > Y. For caret Y=9,
                ' a keyword spanning 5 to 20 matches. The loop does not stop at a match, so the
                ' last match in the list wins.
                If key.DefinitionLine <= Me.TextSource.Position.Y + 1 And key.ClosureLine > Me.TextSource.Position.Y Then
                    CurFunc = key
                End If
            Next

            If Not CurFunc Is Nothing AndAlso Not CurFunc.Children Is Nothing Then

                For Each key As KeyWord In CurFunc.Children
                    If key.DefinitionLine <= Me.TextSource.Position.Y + 1 And key.ClosureLine > Me.TextSource.Position.Y Then
                        curclass = key
                    End If
                Next
            End If
        End If

        If Not lan Is Nothing Then
            lan.SetCurrentWords(CurFunc, curclass)
        End If
    End Sub

    ''' <summary>
    ''' Runs only while the Monkey preference "PARAMERTERHINTS" (default "True") is on. It adds one
    ''' hint row for each overload in OverLoading.List, each with its Parameter-kind children, and
    ''' places the popup at OverLoading.DisplayPos.
    ''' </summary>
    Public Overrides Sub Ev_DisplayParametersList(ByVal e As CodeCompletionArgs)


        If CBool(Preferences.Prefs.Page("Monkey").Value("PARAMERTERHINTS", "True")) = True Then
            Dim hint As MonkeyParameterInfo
            ' The hint provider already attached is cleared and reused when it is a
            ' MonkeyParameterInfo; otherwise a new one is made.
            If Not TypeOf (Me.EditorControl.Codigo2.CodeCompletionHint.Provider) Is MonkeyParameterInfo Then
                hint = New MonkeyParameterInfo

            Else

                hint = TryCast(Me.EditorControl.Codigo2.CodeCompletionHint.Provider, MonkeyParameterInfo)
                hint.Clear()
            End If


            hint.ShowDescriptions = True

            hint.ShowParams = True
            hint.ShowQualifiers = True
            e.DisplayPosition = Me.OverLoading.DisplayPos
            e.StartPosition = Me.OverLoading.DisplayPos
            If Me.EditorControl.Codigo2.CodeCompletionHint.Visible Then
                ' Copying SelIndex keeps the overload chosen in the visible hint from being reset.
                hint.SelIndex = Me.EditorControl.Codigo2.CodeCompletionHint.Provider.SelIndex
            End If


            If (Not Me.OverLoading.List Is Nothing AndAlso Me.OverLoading.List.Count >= 1) Then
                For Each key As KeyWord In Me.OverLoading.List
                    Dim pp As New MonkeyListMemberParameter
                    hint.Add(pp)
                    pp.DataType = key.UnlexedReturns
                    pp.Qualifier = ""
                    pp.MonkeyDesc = key.Docs
                    pp.Name = key.Shortname

                    ' This value is replaced by latestParam below whenever the overload has a
                    ' Children list.
                    pp.CurrentParamIndex = Me.OverLoading.SelectedParameter
                    pp.Parameters = New ParameterMembers
                    If Not key.Children Is Nothing Then
                        For Each param As KeyWord In key.Children

                            If param.Kind = eKeywordType.Parameter Then
                                Dim p1 As New ParameterMember
                                p1.DataType = param.UnlexedReturns
                                p1.Description = ""
                                p1.Name = param.Declaration
                                ' Only optional parameters get a qualifier; the other parameters
                                ' keep the default.
                                If param.Optional Then p1.Qualifier = "Optional"

                                pp.Parameters.Add(p1)
                            End If
                        Next
                        pp.CurrentParamIndex = Me.latestParam
                    End If
                Next

                e.NeedShow = True
                ' RetainProvider makes one call reuse the provider already on the hint, then the
                ' flag is reset so later calls use the new hint.
                If Not Me.RetainProvider Then
                    e.Provider = hint
                    e.Provider.UseHtmlFormatting = True
                Else

                    e.Provider = Me.EditorControl.Codigo2.CodeCompletionHint.Provider
                    e.UseFormat = True
                    e.Provider.UseHtmlFormatting = True


                    Me.RetainProvider = False
                End If
                e.ToolTip = True
                If TypeOf TryCast(Me.EditorControl.Codigo2.CodeCompletionHint, CodeCompletionHint).PopupControl Is CompletionHint Then

                    If Me.EditorControl.Codigo2.CodeCompletionHint.Visible Then
                    End If
                End If

                If Not e.Provider Is Nothing Then
                    ' CloseautoList is hooked here so the parameter popup's close is handled.
                    AddHandler e.Provider.ClosePopup, AddressOf Me.CloseautoList
                End If
                e.UseFormat = True
                e.Provider.UseHtmlFormatting = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Builds a ListMembers provider from CompletionList. The start column is the caret X plus
    ''' offset minus intelligentoffset, clamped at 0; for example X=10, offset 0 and
    ''' intelligentoffset 3 give 7.
    ''' </summary>
    Public Overrides Sub Ev_DisplayListMembers(ByVal e As QWhale.Syntax.CodeCompletionArgs)

        Dim Provider As New ListMembers
        AddHandler Provider.ClosePopup, AddressOf Me.CloseautoList
        Provider.ShowDescriptions = True

        Provider.ShowResults = False
        Provider.ShowQualifiers = False
        For Each key As BaseLanguage.AutoListITem In Me.CompletionList
            Dim lm As IListMember = Provider.AddListMember
            lm.DisplayText = key.Text
            lm.Name = key.Text
            lm.ImageIndex = CInt(key.Image)
            lm.Description = key.Description
            If lm.Description Is Nothing Then lm.Description = ""
        Next
        e.Provider = Provider
        Dim LexerCopy As SyntaxEdit = Me.EditorControl.Codigo2
        ' The start column can go negative when intelligentoffset is large, so it is clamped to 0
        ' on the next line.
        e.StartPosition = New Point(LexerCopy.Position.X + Me.EditorControl.offset - Me.EditorControl.intelligentoffset, LexerCopy.Position.Y)
        If e.StartPosition.X < 0 Then e.StartPosition = New Point(0, e.StartPosition.Y)
        e.DisplayPosition = New Point(LexerCopy.Position.X + Me.EditorControl.offset - Me.EditorControl.intelligentoffset, LexerCopy.Position.Y)
        e.UseFormat = True
        Try
            ' This reads the character right after the caret. When it is an identifier character
            ' and the "CompletionOverwrite" preference is off, EndPosition is set one column left
            ' of StartPosition. Any exception here is ignored, and the list is still shown.
            Dim argument As Char = CChar(Mid(LexerCopy.Source.Lines(LexerCopy.Position.Y), LexerCopy.Position.X + 1, 1))
            Select Case argument
                Case "a"c To "z"c, "0"c To "9"c, "A"c To "Z"c, "_"c
                    If Not CBool(Preferences.Prefs.Page("Editor").Value("CompletionOverwrite", "False")) Then e.EndPosition = New Point(e.StartPosition.X - 1, e.StartPosition.Y)
            End Select
        Catch ex As Exception

        End Try
        ' intelligentoffset is reset so it applies to one popup only.
        Me.EditorControl.intelligentoffset = 0
        e.NeedShow = True
        e.ToolTip = False
        Provider.UseIndent = False
    End Sub

    ''' <summary>
    ''' Handles the close of both popups. A parameter hint is rejected and unhooked. For a member
    ''' list, Enter (when "EnterCompletesNewLine" is on) inserts the choice plus a new indented
    ''' line, or only the new line if nothing was chosen, and Space is sent on again. The completion
    ''' box is emptied afterwards.
    ''' </summary>
    Private Sub CloseautoList(ByVal sender As Object, ByVal e As QWhale.Syntax.ClosingEventArgs)

        If EditorOpen Then
            ' The thread parser is resumed before any other step, on both the parameter-hint path
            ' and the list path.
            Me.ResumeThreadParser()

            If TypeOf (e.Provider) Is MonkeyParameterInfo Then
                Dim hint As MonkeyParameterInfo = TryCast(e.Provider, MonkeyParameterInfo)
                ' The parameter hint is closed without inserting any text.
                e.Accepted = False

                RemoveHandler hint.ClosePopup, AddressOf Me.CloseautoList
                Exit Sub
            End If

            Me.EditorControl.IgnoreCompletion = False


            If e.KeyChar = ChrW(Keys.Enter) AndAlso CBool(Preferences.Prefs.Page("Editor").Value("EnterCompletesNewLine", "True")) Then

                If e.Text <> "" Then
                    ' Chosen text goes through InsertStringAsPartOfCompletion, which inserts it
                    ' itself and leaves e.Accepted false.
                    Me.InsertStringAsPartOfCompletion(e, vbCr, True)

                Else
                    e.Accepted = True
                    Dim Linea As String = Me.EditorControl.Codigo2.Source.Lines(Me.EditorControl.Codigo2.Position.Y)
                    Dim TabsLynea As String = ""
                    Dim cp As Boolean = False
                    ' This copies the leading spaces and tabs up to the first other character, so
                    ' the new line keeps the indentation; for a line "\t  x = 1" it copies "\t  ".
                    For i As Integer = 1 To Linea.Length
                        Dim Caracteractual As String = Mid(Linea, i, 1)
                        If Caracteractual <> " " And Not Asc(Caracteractual) = 9 Then
                            cp = True
                        End If
                        If cp = False Then

                            TabsLynea &= Caracteractual
                        End If
                    Next

                    Me.EditorControl.Codigo2.InsertBlock(vbCr & TabsLynea)

                End If
            Else
                ' Space closes the popup, so SendKeys sends the space again to place it in the
                ' text.
                If e.KeyChar = Chr(Keys.Space) Then System.Windows.Forms.SendKeys.Send(" ")
            End If


            Me.EditorControl.IgnoreCompletion = False
            Try
                ' Failures while emptying the box are ignored here, but Clear is called again
                ' below without a guard.
                Me.EditorControl.Codigo2.CodeCompletionBox.ClearColumns()
                Me.EditorControl.Codigo2.CodeCompletionBox.Provider.Clear()
            Catch ex As Exception
            End Try
            Me.EditorControl.Codigo2.CodeCompletionBox.Provider.Clear()
            StartUp.Padre.RequireCollect = True
            ' The handler is removed only when the popup accepted the text; the Try ignores a
            ' failed removal.
            If e.Accepted Then
                Try
                    RemoveHandler e.Provider.ClosePopup, AddressOf Me.CloseautoList
                Catch
                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' Sets e.Accepted to False and does the insertion itself. It selects the text from
    ''' e.StartPosition that already matches the start of e.Text (compared with
    ''' UltraStrings.StrEquals), replaces it with e.Text, then inserts ToInsert plus the line's
    ''' indentation when addTabs is set.
    ''' </summary>
    Private Sub InsertStringAsPartOfCompletion(ByVal e As ClosingEventArgs, ByVal ToInsert As String, ByVal addTabs As Boolean)
        e.Accepted = False
        Me.EditorControl.Codigo2.BeginUpdate()
        Me.EditorControl.Codigo2.Selection.SelectionStart = Me.EditorControl.Codigo2.Source.GetCharIndexFromPosition(e.StartPosition)
        Dim Linea As String = Me.EditorControl.Codigo2.Source.Lines(Me.EditorControl.Codigo2.Position.Y)

        Dim lens As Integer = 1
        ' lens counts matched characters plus one. Example: line "Pri", StartPosition.X=0 and
        ' e.Text "Print" match 3 characters, so lens ends at 4 and the selection is 3 long.
        For i As Integer = e.StartPosition.X + 1 To Linea.Length
            Dim Caracteractual As Char = CChar(Mid(Linea, i, 1))

            If lens <= e.Text.Length AndAlso UltraStrings.StrEquals(CStr(Caracteractual), Mid(e.Text, lens, 1), -1) Then

            Else
                Exit For
            End If
            lens += 1
        Next
        Me.EditorControl.Codigo2.Selection.SelectionLength = lens - 1
        Dim TabsLynea As String = ""
        Dim cp As Boolean = False
        If addTabs Then
            For i As Integer = 1 To Linea.Length
                Dim Caracteractual As String = Mid(Linea, i, 1)
                If Caracteractual <> " " And Not Asc(Caracteractual) = 9 Then
                    cp = True
                End If
                If cp = False Then

                    TabsLynea &= Caracteractual
                End If
            Next

        End If

        Me.EditorControl.Codigo2.Selection.SelectedText = e.Text
        ' The caret is moved past the inserted text, so ToInsert goes after it.
        Me.EditorControl.Codigo2.Selection.SelectionStart = Me.EditorControl.Codigo2.Selection.SelectionStart + e.Text.Length

        Me.EditorControl.Codigo2.InsertBlock(ToInsert & TabsLynea)
        Dim sel As ISelection = Me.EditorControl.Codigo2.Selection
        sel.SelectionStart += 0

        ' EndUpdate closes the BeginUpdate bracket above, so the edits redraw as one update.
        Me.EditorControl.Codigo2.EndUpdate()
    End Sub

    ''' <summary>
    ''' Any runtime error jumps to ErrHandler and is cleared. Nothing runs while the completion box
    ''' is open or text is selected.
    ''' </summary>
    Public Overrides Sub ShowParamHint()
        On Error GoTo ErrHandler
        If Not EditorOpen Then Exit Sub
        If Me.EditorControl.Codigo2.CodeCompletionBox.Visible Then Exit Sub
        If Me.EditorControl.Codigo2.Selection.SelectedText.Length > 0 Then Exit Sub
        Dim col As Integer = 0
        Dim Linea As String = Me.EditorControl.Codigo2.Source.Lines(Me.EditorControl.Codigo2.Position.Y)
        ' Each tab is replaced by one space, so the character indexes still match the caret
        ' columns.
        Linea = Linea.Replace(vbTab, " ")
        Dim cx As Integer = 0
        Dim chr As String = ""
        Dim encomillas As Boolean = False
        Dim PCont As Integer = 1
        Dim foundit As Boolean = False
        Dim StartX As Integer = 0
        Dim cp2 As Boolean = False
        While True
            ' This scans left from the caret and tracks bracket depth in col. Commas at depth 0
            ' count arguments, and the first point where col reaches -1 is the open bracket.
            ' Example: "Foo(a, b" with X=8 counts a comma at 5 and finds '(' at 3, so PCont=2 and
            ' StartX=3.
            For cx = (Me.EditorControl.Codigo2.Position.X) - 1 To 0 Step -1
                chr = Mid(Linea, cx + 1, 1)

                ' A quote toggles encomillas, so brackets and commas inside string literals are
                ' ignored.
                If chr = """" Then encomillas = Not encomillas

                If Not encomillas Then


                    Select Case chr
                        Case "(", "["
                            col -= 1
                        Case ")", "]"
                            col += 1
                        Case ","
                            If col = 0 Then
                                PCont += 1
                            End If
                    End Select

                    If col = -1 Then
                        StartX = cx
                        ' When a space comes just before the bracket, StartX moves one column
                        ' left; "Foo (" gives 3 instead of 4.
                        If cx > 0 AndAlso Mid(Linea, StartX, 1) = " " Then StartX -= 1
                        foundit = True
                        Exit For
                    End If
                End If
            Next
            ' If the scan ends inside quotes, the caret is inside a string, and the loop runs once
            ' more starting in string mode; cp2 stops a third pass.
            If Not encomillas OrElse cp2 Then Exit While
            cx = 0
            col = 0
            chr = ""
            encomillas = True
            PCont = 1
            foundit = False
            StartX = 0
            cp2 = True
        End While


        If foundit Then
            ' PCont - 1 gives a 0-based argument index; the example above passes 1.
            ShowMonkeyParamHint(StartX, Me.EditorControl.Codigo2.Position.Y, PCont - 1)
        Else


            If Me.EditorControl.Codigo2.CodeCompletionHint.Visible Then
                ' With no enclosing bracket, an open hint is closed through QuickInfo("").
                Me.QuickInfo("")
            End If
        End If
' Normal flow also reaches this label; Err.Clear has no effect then.
ErrHandler:
        Err.Clear()
    End Sub
    Public Sub QuickInfo(ByVal Text As String)


        MyBase.QuickInfo(Text)
        ' Empty text resets LatestParamHintPos to (-1,-1), closes the hint and clears its
        ' provider, so the next Ev_DisplayParametersList creates a new MonkeyParameterInfo.
        If Text = "" Then
            LatestParamHintPos = New Point(-1, -1)
            Me.EditorControl.Codigo2.CodeCompletionHint.Close(False)

            Me.EditorControl.Codigo2.CodeCompletionHint.Provider = Nothing
        End If

    End Sub


End Class
End Namespace
