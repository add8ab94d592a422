' Adds helpers and editor hooks to the Monkey language document: a pre-scan that swaps the "e-" of
' a line for one of two marker characters, lazily cached preference switches, and hit-testing and
' custom painting handlers. EV_SourceStateChanged records the word under the caret in HilitedWord,
' and EV_CustomDraw later reads it to shade matching tokens. The same drawing handler colors
' identifiers by the kind of keyword resolved through RendererCache, PrevRendererCache and
' GetMemeberKeyword. The remaining handlers start a documentation rebuild, forward analyzer errors
' to the owning compilation cluster, and build or reuse a zip package of the compiler folder for
' the user to save.
Imports Jungle.CodeDom.CSharp
Imports Jungle.CodeDom
Imports Jungle.CodeDom.Translation
Imports Jungle.CodeDom.SyntaxNodes
Imports QWhale.Syntax
Imports System.Linq
Imports QWhale.Syntax.Lexer
Imports QWhale.Common
Imports QWhale.Editor
Imports HarplParser
Imports JungleCore

Namespace MonkeyLanguage

''' <summary>
''' Result item produced by GetMemeberKeyword; EV_CustomDraw uses only the RequestedItem of the
''' first item in the returned list.
''' </summary>
Friend Class ElementRequest
    Property RequestedItem As KeyWord
    Property TemplateProvider As KeyWord
    Property ArrayPresent As Boolean = False
End Class

Partial Class MonkeyLanguageDocument
    Inherits BaseLanguage


    ''' <summary>
    ''' Looks only at the first "e-" found outside quotes and decides from its neighbours which
    ''' marker replaces it. Example: "x=1.5e-3" finds "e-" at position 6; the backward scan reads
    ''' '5', '.' and '1' and stops at '=', and the forward scan reads '3', so both flags are True
    ''' and Chr(5) is used. For "a=be-c" the backward scan hits 'b', which is neither a digit nor a
    ''' delimiter, so Chr(2) is used.
    ''' </summary>
    Public Function CheckExponentialNotation(ByVal SLin As String) As String
        Dim E_Pos As Integer = 0
        ' The lowered copy makes the search case-insensitive; InStr-style positions are 1-based
        ' and 0 means not found, so a line without "e-" is returned unchanged.
        E_Pos = UltraStrings.InStrOutsideQuotes(SLin.ToLowerInvariant(), "e-")
        If E_Pos = 0 Then
            Return SLin
        Else
            Dim Numbers_Before As Boolean = False
            Dim Number_After As Boolean = False
            ' Digits and dots set the flag; a delimiter ends the scan and keeps the flag as it is;
            ' any other character clears it and ends the scan.
            For n = E_Pos - 1 To 1 Step -1
                Dim ch As String = Mid(SLin, n, 1)
                Select Case ch
                    Case "0" To "9", "."
                        Numbers_Before = True
                    Case Else
                        If InStr("+-*/&|~=()[], ", ch) <> 0 Then Exit For
                        Numbers_Before = False
                        Exit For
                End Select
            Next
            ' Starts after the two characters of "e-" and applies the same rules to the text that
            ' follows.
            For n = E_Pos + 2 To Len(SLin)
                Dim ch As String = Mid(SLin, n, 1)
                Select Case ch
                    Case "0" To "9", "."
                        Number_After = True
                    Case Else
                        If InStr("+-*/&|~=()[], ", ch) <> 0 Then Exit For
                        Number_After = False
                        Exit For
                End Select
            Next
            If Numbers_Before And Number_After Then
                ' The marker must replace the spelling actually present, so both cases are
                ' searched again in the original text. When both occur, the one that appears first
                ' wins.
                Dim E_Case1 As Integer = UltraStrings.InStrOutsideQuotes(SLin, "e-")
                Dim E_Case2 As Integer = UltraStrings.InStrOutsideQuotes(SLin, "E-")
                Dim Correct_Case As String = Nothing
                If E_Case1 = 0 And E_Case2 <> 0 Then
                    Correct_Case = "E-"
                ElseIf E_Case1 <> 0 And E_Case2 = 0 Then
                    Correct_Case = "e-"
                ElseIf E_Case1 < E_Case2 Then
                    Correct_Case = "e-"
                Else
                    Correct_Case = "E-"
                End If
                SLin = UltraStrings.ReplaceB(SLin, Correct_Case, Chr(5))
            Else
                Dim E_Case1 As Integer = UltraStrings.InStrOutsideQuotes(SLin, "e-")
                Dim E_Case2 As Integer = UltraStrings.InStrOutsideQuotes(SLin, "E-")
                Dim Correct_Case As String = Nothing
                If E_Case1 = 0 And E_Case2 <> 0 Then
                    Correct_Case = "E-"
                ElseIf E_Case1 <> 0 And E_Case2 = 0 Then
                    Correct_Case = "e-"
                ElseIf E_Case1 < E_Case2 Then
                    Correct_Case = "e-"
                Else
                    Correct_Case = "E-"
                End If
                SLin = UltraStrings.ReplaceB(SLin, Correct_Case, Chr(2))
            End If
            Return SLin
        End If
    End Function



    Public Function AdvancedColoring() As Boolean
        ' Tri-state cache: the preference is read only while the field is Null and defaults to
        ' True when the setting is absent.
        If _AdvancedColoring = NullableBool.Null Then
            If Preferences.Prefs.Page("Monkey").Value("Advancedcoloring", True) Then
                _AdvancedColoring = NullableBool.True
            Else
                _AdvancedColoring = NullableBool.False
            End If
        End If
        Return _AdvancedColoring = NullableBool.True
    End Function

    Public Function ShowHiddenKeywords() As Boolean
        If _ShowHiddenKeywords = NullableBool.Null Then
            If Preferences.Prefs.Page("Monkey").Value("ShowImplementationDetails", True) Then
                _ShowHiddenKeywords = NullableBool.True
            Else
                _ShowHiddenKeywords = NullableBool.False
            End If
        End If
        Return _ShowHiddenKeywords = NullableBool.True
    End Function

    Public Function IsFontCompatible() As Boolean
        If _FontIsCompatible = NullableBool.Null Then
            ' Returns True without caching while no editor exists, so the real font check runs
            ' once the control has been created.
            If EditorOpen = False Then Return True 'Next time the control will be really created
            If FontCompatibility.IsFontCompatible(EditorControl.View1.Font) Then
                _FontIsCompatible = NullableBool.True
            Else
                _FontIsCompatible = NullableBool.False
            End If
        End If
        Return _FontIsCompatible = NullableBool.True
    End Function

    Public Function HiliteCurrentWord() As Boolean
        If _HiliteCurrentWord = NullableBool.Null Then
            If Preferences.Prefs.Page("Monkey").Value("HiliteCurrentWord", True) Then
                _HiliteCurrentWord = NullableBool.True
            Else
                _HiliteCurrentWord = NullableBool.False
            End If
        End If
        Return _HiliteCurrentWord = NullableBool.True
    End Function

    ''' <summary>
    ''' Updates HilitedWord from a hit test at the caret. It keeps the word only for hit-test styles
    ''' 1 and 3 and clears it for any other text or when the caret is off text. When the editor or
    ''' Codigo2 is Nothing, HilitedWord stays as it was.
    ''' </summary>
    Public Overrides Sub EV_SourceStateChanged(ByVal sender As Object, ByVal e As QWhale.Editor.NotifyEventArgs)
        Dim HitTestInfo As New HitTestInfo
        If Not EditorControl Is Nothing AndAlso Not EditorControl.Codigo2 Is Nothing Then
            EditorControl.Codigo2.GetHitTestAtTextPoint(EditorControl.Codigo2.Position, HitTestInfo)
            If HitTestInfo.Style <> -1 Then 'If on text
                If HitTestInfo.Style = 1 OrElse HitTestInfo.Style = 3 Then
                    HilitedWord = HitTestInfo.Word
                    Exit Sub
                End If
            End If
            HilitedWord = ""
        End If
    End Sub

    Public Overrides ReadOnly Property ParserSettingsPage As String
        Get
            Return "Monkey"
        End Get
    End Property

    Public Overrides Sub EV_CustomDraw(ByVal Control As EditSyntaxPaint,
                                       ByVal e As CustomDrawEventArgs,
                                       PositionInSource As Drawing.Point)
        Static _caretColumn As Integer = 0
        Static _initTime As Date = Now()
        ' Recognised documentation markers inside comments are drawn in the color of scheme style
        ' 2, with a rounded outline in the outlining color. Setting Handled stops the editor from
        ' drawing the same text again.
        If e.DrawInfo.Style.Data = QWhale.Syntax.MonkeyLexerMap.MonkeyLexerStyles.Comment Then
            If e.DrawInfo.Text.Equals("'Note:", StringComparison.OrdinalIgnoreCase) OrElse
            e.DrawInfo.Text.Equals("'Summary:", StringComparison.OrdinalIgnoreCase) OrElse
            e.DrawInfo.Text.Equals("'Hidden:", StringComparison.OrdinalIgnoreCase) OrElse
            e.DrawInfo.Text.Equals("cerberusdoc", StringComparison.OrdinalIgnoreCase) Then
                e.Painter.TextColor = Lexer.Scheme.Styles(2).ForeColor
                e.Painter.ForeColor = e.Painter.TextColor
                e.Painter.DrawText(e.DrawInfo.Text, e.DrawInfo.Text.Length, e.Rect)
                e.Painter.ForeColor = Control.Owner.Outlining.OutlineColor
                e.Painter.DrawRoundRectangle(e.Rect.Left, e.Rect.Top, e.Rect.Right - 1, e.Rect.Bottom - 1, 5, 5)
                e.Handled = True
                Exit Sub
            End If

        End If

        If e.DrawState = QWhale.Editor.DrawState.Text AndAlso e.DrawStage = QWhale.Editor.DrawStage.Before Then
            ' The remaining coloring runs only for text in the Before stage; empty tokens are
            ' skipped, as is everything while advanced coloring is off or the database is still
            ' loading.
            Dim lexema As String = UltraStrings.MTrim(e.DrawInfo.Text)
            If lexema = "" Then Exit Sub
            If Not AdvancedColoring() Or MonkeyLoader.LoadingDatabase > 0 Then Exit Sub 'to check while program first loading database
            If e.DrawInfo.Style.Data = QWhale.Syntax.MonkeyLexerMap.MonkeyLexerStyles.Identifier Then
                ' Cache entries are keyed by the token's end column on its line together with its
                ' text, so a token starting at column 4 with length 3 is stored at X = 7.
                Dim LineCol As New Point(PositionInSource.X + e.DrawInfo.Text.Length, PositionInSource.Y)
                If Not LineCol.X <= Me.TextSource.Lines(PositionInSource.Y).Length Then Exit Sub 'Try to cache only where text is
                Dim RawIdentifier As New RendererTokenCache.Identifier
                RawIdentifier.pos = LineCol
                RawIdentifier.text = e.DrawInfo.Text
                Dim Keyword As KeyWord = Nothing
                RendererCache.EnsureLines(LineCol.Y)
                Dim CurrentLine As RendererTokenCache.IdentifierLine = RendererCache.GetLine(LineCol.Y, False)
                If Not CurrentLine Is Nothing Then
                    ' Only a cached entry whose keyword is not Nothing skips the evaluation below.
                    Dim PresentIdent As RendererTokenCache.Identifier = CurrentLine.Find(LineCol.X, RawIdentifier.text)
                    If Not PresentIdent Is Nothing Then
                        Keyword = PresentIdent.keyword
                        'We already evaluated this keyword. Just pass it.
                    End If
                End If
                If Keyword Is Nothing Then
                    'The keyword was not evaluated. We must calculate it
                    'Try to find the keyword on the old cache
                    CurrentLine = PrevRendererCache.GetLine(LineCol.Y, False) 'Better vacuum recover of old information (than simply ignore)
                    If Not CurrentLine Is Nothing Then
                        Dim OldParsedKey = CurrentLine.Find(LineCol.X, RawIdentifier.text)
                        If Not OldParsedKey Is Nothing Then
                            Keyword = OldParsedKey.keyword
                        End If
                    End If

                    'Old algoritm for members, in case the keyword is not present in the cache
                    Dim members As LinkedList(Of ElementRequest) = GetMemeberKeyword(Me.TextSource.Lines(PositionInSource.Y), LineCol, True, False)
                    Dim Raw As ElementRequest = Nothing

                    If Not members Is Nothing Then
                        If Not members.First Is Nothing Then
                            Raw = members.First.Value
                        End If
                    End If

                    Dim NewParsedKey = New RendererTokenCache.Identifier
                    If Not Raw Is Nothing Then
                        Keyword = Raw.RequestedItem
                    End If
                    NewParsedKey.keyword = Keyword

                    ' Passing True creates the line when it is missing, so the new entry always
                    ' has a line to join.
                    CurrentLine = RendererCache.GetLine(LineCol.Y, True) 'This one always gets a line to look up if the keyword is already on the cache
                    Dim cachedIdentifier = New RendererTokenCache.Identifier
                    cachedIdentifier.pos = LineCol
                    cachedIdentifier.text = RawIdentifier.text
                    cachedIdentifier.keyword = Keyword

                    CurrentLine.AddIdentifier(cachedIdentifier) 'Add always a new mark to the cache, even if the keyword is nothing, this way we prevent to look it up.

                End If

                'Find style from keyword
                Dim paintFunc As Action(Of Integer) =
                    Sub(style As Integer)
                        ' Style indexes beyond the scheme are ignored and nothing is painted. The
                        ' background is filled only when enabled and not fully transparent, and
                        ' the font style is changed only when the editor font supports it.
                        If style <= Me.Lexer.Scheme.Styles.Count - 1 Then
                            e.Painter.TextColor = Me.Lexer.Scheme.Styles(style).ForeColor
                            If Me.Lexer.Scheme.Styles(style).BackColorEnabled Then
                                If Me.Lexer.Scheme.Styles(style).BackColor.A > 0 Then
                                    e.Painter.BackColor = Me.Lexer.Scheme.Styles(style).BackColor
                                    e.Painter.FillRectangle(e.Painter.BackColor, e.Rect)
                                End If
                            End If
                            If Me.IsFontCompatible() Then e.Painter.FontStyle = Me.Lexer.Scheme.Styles(style).FontStyle
                            e.Painter.DrawText(e.DrawInfo.Text, e.DrawInfo.Text.Length, e.Rect)
                        End If
                    End Sub

                If Not Keyword Is Nothing Then
                    ' The keyword must name this exact token, or be the array keyword. Kinds with
                    ' no case below leave the default coloring untouched.
                    If Keyword.Shortname = e.DrawInfo.Text OrElse UltraStrings.StrEquals(Keyword.Shortname, "array", -1) Then
                        Select Case Keyword.Kind
                            Case eKeywordType.Const
                                paintFunc(ConstStyle)
                            Case eKeywordType.Class
                                paintFunc(ClassStyle)
                            Case eKeywordType.Method
                                paintFunc(MethodStyle)
                            Case eKeywordType.Function
                                paintFunc(FuncStyle)
                            Case eKeywordType.Global
                                paintFunc(GlobalStyle)
                            Case eKeywordType.Field
                                paintFunc(fieldStyle)
                            Case eKeywordType.Interface
                                paintFunc(InterfaceStyle)
                            Case eKeywordType.Local, eKeywordType.Parameter
                                paintFunc(LocalStyle)
                        End Select

                    End If
                End If

                ' Only the background color is set here, so the current-word shade builds on
                ' whatever was painted above.
                If HiliteCurrentWord() AndAlso lexema = Me.HilitedWord Then
                    e.Painter.BackColor = Me.EditorControl.HighlitCurrentwordColor
                    Exit Sub
                End If
            ElseIf e.DrawInfo.Style.Data = QWhale.Syntax.MonkeyLexerMap.MonkeyLexerStyles.InternalToken Then
                If HiliteCurrentWord() AndAlso lexema = Me.HilitedWord Then
                    e.Painter.BackColor = Me.EditorControl.HighlitCurrentwordColor
                    Exit Sub
                End If
            End If
        End If

    End Sub

    Public Overrides Function GetDebuggerForConnection(Connection As JungleConnection) As LanguageDebugger
        Return Debuggers.GetDebugger(Connection)
    End Function

    Private Shared Sub MnuRebuildMonkeyDocs_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles MnuRebuildMonkeyDocs.Activate
        ' Without the MakeDocs executable configured there is nothing to run, so the user is told
        ' and no build is started.
        If IO.File.Exists(Preferences.MonkeyMakeDocsFile()) = False Then
            IOUtils.Msg("MakeDocs utility is not properly set on the preferences dialog, or selected Cerberus X version does not have a valid DocMods utility.")
            Exit Sub
        End If
        Dim Bu As OfficialDocBuilder = New OfficialDocBuilder()
        ' The build runs in the background; whether the tip is shown depends on the
        ' NotifyBackgroundDocMods setting on the Tips page.
        Bu.BeginBuildDocs()
        JungleTip.ShowTipMaybe("Rebuilding documentation", "Cerberus X documentation is being rebuilt on the background. You can see when it is finished on the Console window. You can also close this and continue working normaly.", Preferences.Prefs.Page("Tips").GetSetting("NotifyBackgroundDocMods"))
    End Sub

    Private Sub AdvancedAnalitics_NewErrorsFromAnalitics(sender As MonkeyAdvancedAnalyzer, snap As MonkeyAdvancedAnalyzer.Snapshot) Handles AdvancedAnalitics.NewErrorsFromAnalitics
        ' The flag is set even when no cluster is found below.
        NewAnaliticsErrors = True
        ' A project's cluster is named by its main file as the solution spells it (with '\'), not as the document does.
        Dim HostFile As String = If(IsStandAlone, FileName, StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(FileName))
        Dim Host As MonkeyCompilationCluster = StartUp.Padre.DCBackgroundCompiler.GetClusterByName(HostFile)
        ' Errors for a document with no matching background-compiler cluster are dropped.
        If Host Is Nothing Then Exit Sub
        Host.NotifyAnaliticsErrors(sender, snap)
    End Sub

    Private Shared Sub MnuExtractMacAndLinuxMonkeyPackage_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles MnuExtractMacAndLinuxMonkeyPackage.Activate
        ' The package lives beside the compiler folder as that folder's path plus ".zip", so an
        ' earlier run's package can be reused.
        Dim OutputZipFile As String = MonkeyLoader.MonkeyLocation() & ".zip"
        Dim DoCreate As Boolean = True
        If IO.File.Exists(OutputZipFile) Then
            ' Answering Yes reuses the existing package; answering No rebuilds it after a second
            ' confirmation.
            If MsgBox("Creating a new Mac and Linux dev package can take a lot of time and there's a compiler package already created." & vbCr & "Do you want to Use the already existing package instead of creating a new one?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Nothing) = MsgBoxResult.Yes Then
                DoCreate = False
            Else
                DoCreate = True
            End If
        Else
            DoCreate = True
        End If
        If DoCreate Then
            If MsgBox("You're going to create a Zip file with all Mac and Linux dev tools. This process can take up to 45 minutes.  Do you want to proceed?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, "Create a Mac and Linux build tools Zip document") = MsgBoxResult.No Then Exit Sub
        End If
        If DoCreate Then
            ' ZipFolder runs inside the wait dialog and reports its result only to the console;
            ' the check after it then decides whether saving can go on.
            RunTimeMessage.ProcessWaiter(StartUp.Padre, "Crating a Zip file with all Mac Os and Linux building tools." & vbCr & "This process can take up to 45 minutes...", Sub()
                                                                                                                                                                             StartUp.WriteInConsole("Creating a zip package...", True)
                                                                                                                                                                             Dim Success As Boolean = IOUtils.ZipFolder(MonkeyLoader.MonkeyLocation())
                                                                                                                                                                             If Success Then
                                                                                                                                                                                 StartUp.WriteInConsole("Package created", True)
                                                                                                                                                                             Else
                                                                                                                                                                                 StartUp.WriteInConsole("Package was not created due to an internal error", True)
                                                                                                                                                                             End If
                                                                                                                                                                         End Sub, My.Resources.progress_gif)
        End If
        ' This check also covers the reuse path and any zip step that reported success but wrote
        ' no file.
        If Not IO.File.Exists(OutputZipFile) Then
            MsgBox("The package could not be created due to an unexpected error")
            Exit Sub
        End If
        Using SaveWhere As New SaveFileDialog()
            SaveWhere.Filter = "Zip package|*.zip"
            SaveWhere.Title = "Select the package save location"
            SaveWhere.ShowDialog()
            ' Cancelling the dialog leaves FileName empty, so nothing is copied; an existing file
            ' at the chosen path is overwritten.
            If SaveWhere.FileName <> "" Then
                My.Computer.FileSystem.CopyFile(OutputZipFile, SaveWhere.FileName, True)
                MsgBox("Package stored at " & SaveWhere.FileName)
            End If
        End Using
    End Sub

End Class

End Namespace
