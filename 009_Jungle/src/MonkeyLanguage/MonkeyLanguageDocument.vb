' A document type for the Monkey language in the IDE. It builds its syntax lexer lazily and
' configures it from preferences, and it offers renaming of the token under the caret when an open
' Monkey document defines it. It re-indents lines from the scope chain that intellisense derives
' from DocKeywords, including lines just pasted. It resolves context help through several sources,
' each able to override the last, and shows the result in an external or docked browser. The lexer
' is shared state: the Lexer getter creates it, applies ResetLexer and then loads extra keywords,
' and KillLexer drops it so the next access rebuilds it with current preferences.
#Region " Imports "

Imports System.IO
Imports System.Text

Imports Jungle.Forms.Interop
Imports Jungle.MonkeyLanguage.DocGenerator
Imports Jungle.Forms

Imports JungleCore
Imports QWhale.Editor
Imports QWhale.Syntax
Imports QWhale.Assertions
Imports TD.SandBar
Imports TD.SandDock
Imports Jungle.QWhaleUtils

#End Region

Namespace MonkeyLanguage
#Region " MonkeyLanguageDocument "

    ''' <summary>
    ''' Document Respresentation for the Monkey Language
    ''' </summary>
    Partial Friend Class MonkeyLanguageDocument
        Inherits BaseLanguage

#Region " Declarations "
        Private Shared lastdoc As String = ""

        Private Const ClassStyle As Integer = 12
        Private Const FuncStyle As Integer = 13
        Private Const MethodStyle As Integer = 14
        Private Const LocalStyle As Integer = 15

        Private Const ConstStyle As Integer = 16
        Private Const GlobalStyle As Integer = 17
        Private Const InterfaceStyle As Integer = 18

        Private Const fieldStyle As Integer = 19

        ''' <summary>
        ''' Created on first read of Lexer and cleared by KillLexer; code that needs it calls Lexer
        ''' first rather than reading this field while it may be Nothing.
        ''' </summary>
        Private _mnkLexer As QWhale.Syntax.Parsers.MonkeyParser
        Private _DocKeywords As KeyWord
#End Region

#Region " Properties "
        ''' <summary>
        ''' Root keyword tree of this document; ev_FormatIndentation passes it to
        ''' Intellisenser.GetLocalScope to find the scopes enclosing each line.
        ''' </summary>
        Public Property DocKeywords() As KeyWord
            Get
                Return Me._DocKeywords
            End Get
            Set(ByVal value As KeyWord)
                Me._DocKeywords = value
            End Set
        End Property

        Public WithEvents AdvancedAnalitics As New MonkeyAdvancedAnalyzer
        Public Shared Instanceless As MonkeyLanguageDocument
        Friend Debuggers As New DebugManager
        Public Property GuID As New Guid

#End Region

#Region " Menu Options "

        Private Shared WithEvents MnuMonkeyLanguage As MenuBarItem
        Private Shared WithEvents MnuRefreshMonkeyDatabase As MenuButtonItem
        Private Shared WithEvents MnuRefreshAvailableTargets As MenuButtonItem
        Private Shared WithEvents MnuMonkeyconfigFile As MenuButtonItem
        Private Shared WithEvents MnuGenerateDocs As MenuButtonItem
        Private Shared WithEvents MnuGenerateSolutionDocs As MenuButtonItem
        Private Shared WithEvents MnuRebuildMonkeyDocs As MenuButtonItem
        Private Shared WithEvents MnuExtractMacAndLinuxMonkeyPackage As MenuButtonItem

        ''' <summary>
        ''' Language reserved words; Ev_ContextHelp scans them to map a bare word to a keyword help
        ''' page when no keyword item is found under the caret.
        ''' </summary>
        Friend Shared AutoListLanguageResWords As List(Of String)

        Public Shared MonkModsFramework As MonkeyFramework

        Friend GetMemberCache As Boolean = False

#End Region

#Region " Overload properties (Functions) "

        Private PreviouslybBlocked As Boolean = True
        Friend EraseIntelligentListCache As Boolean = False
        Dim SelectedItem As String = ""
        Dim LatestParamHintPos As New Point(-1, -1)
        Dim latestParam As Integer = -1
        Dim RetainProvider As Boolean = False
        Friend RendererCache As New RendererTokenCache(0)
        Dim PrevRendererCache As New RendererTokenCache(0)

        Private Const CommentStyle As Integer = 4
        Private Const StringStyle As Integer = 8
        Private Const indents As Integer = 1

        Private Const LangKeywordsStyle As Integer = 3
        ''' <summary>
        ''' Null marks a cached setting as unset; ResetLexer returns the four lexer-related flags to
        ''' Null, and ValidateFontCompatibility does the same for _FontIsCompatible.
        ''' </summary>
        Private _SyncAdvancedColoring As NullableBool = NullableBool.Null
        Private _FontIsCompatible As NullableBool = NullableBool.Null
        Private _AdvancedColoring As NullableBool = NullableBool.Null
        Private _ShowHiddenKeywords As NullableBool = NullableBool.Null
        Private _HiliteCurrentWord As NullableBool = NullableBool.Null
        Public NewAnaliticsErrors As Boolean = False
#End Region

#Region " Functions "
        Public Overrides Sub ValidateFontCompatibility()
            MyBase.ValidateFontCompatibility()
            ' Runs after the base check so the cached compatibility flag is cleared rather than
            ' kept from before the check.
            Me._FontIsCompatible = NullableBool.Null
        End Sub
#End Region

#Region " Rename service "


        ''' <summary>
        ''' Returns the short name to show on the rename menu entry, or an empty string to disable
        ''' it. Functions and methods are never offered. Other items are offered only if at least
        ''' one open Monkey document reports, through EnableRenameCurrentToken, that it defines the
        ''' item. Any exception, such as a null RequestedItem, also yields an empty string.
        ''' </summary>
        Public Overrides Function RenameCurrentTokenMnuText() As String
            Try
                Dim val As ElementRequest = Me.GetCurrentWordKW(True)
                If val Is Nothing Then Return String.Empty
                Dim item As KeyWord = val.RequestedItem
                If (item.Kind = eKeywordType.Function) Or (item.Kind = eKeywordType.Method) Then Return ""
                If DocCollection.Files.Where(Function(doc As BaseLanguage) TypeOf (doc) Is MonkeyLanguageDocument).Any(Function(doc As BaseLanguage) DirectCast(doc, MonkeyLanguageDocument).EnableRenameCurrentToken(val)) Then
                    Return val.RequestedItem.Shortname
                Else
                    Return ""
                End If
            Catch
                Return ""
            End Try
        End Function

        ' A document takes a rename of the elements it defines itself.
        Friend Function EnableRenameCurrentToken(Request As ElementRequest) As Boolean
            ' A null requested item gives False; paths compare case-insensitively, so a definition
            ' path that differs only in letter case still matches.
            Return Request.RequestedItem IsNot Nothing AndAlso String.Equals(Request.RequestedItem.DefinitionFile, FileName, StringComparison.OrdinalIgnoreCase)
        End Function

        ''' <summary>
        ''' Proceeds only when RenameCurrentTokenMnuText allows it. The input box is prefilled with
        ''' the current name, and an empty answer (including Cancel) changes nothing. The new name
        ''' is checked with UltraStrings.IsValidFileName before RefactoringRenameToken rewrites the
        ''' references.
        ''' </summary>
        Public Overrides Sub RenameCurrentToken()
            If Me.RenameCurrentTokenMnuText() <> "" Then
                Dim item As KeyWord = Me.GetCurrentWordKW(True).RequestedItem
                Dim strName As String = InputBox(String.Format("Rename {0} {1}", item.Kind.ToString, item.Shortname), "Rename", item.Shortname)
                If strName <> String.Empty Then
                    If Not UltraStrings.IsValidFileName(strName, False) Then
                        MsgBox(String.Format("""{0}"" is not a valid identifier name", strName))
                        Exit Sub
                    End If
                    ' Caret line and scroll origin are saved before the rename because the rewrite
                    ' changes text and would otherwise leave the view at an arbitrary place.
                    Dim Pos As Point = Me.TextSource.Position
                    Dim cursorline As Integer
                    Dim cursorcol As Integer
                    If Me.EditorOpen Then
                        cursorline = Me.EditorControl.Codigo2.Scrolling.WindowOriginY
                        cursorcol = Me.EditorControl.Codigo2.Scrolling.WindowOriginX
                    End If
                    Dim RT As New RefactoringRenameToken(item, strName)
                    RT.RenameToken()
                    ' The caret goes to the end of its original line, since the old column may no
                    ' longer exist once the renamed text changes the line's length.
                    Me.TextSource.Position = New Point(Me.TextSource.Lines(Pos.Y).Length, Pos.Y)
                    If Me.EditorOpen Then
                        Me.EditorControl.Codigo2.Scrolling.WindowOriginY = cursorline
                        Me.EditorControl.Codigo2.Scrolling.WindowOriginX = cursorcol
                        Me.EditorControl.Codigo2.ShowCaret(Me.EditorControl.Codigo2.Position.X, Me.EditorControl.Codigo2.Position.Y)
                        Me.EditorControl.Codigo2.HideCaret = False
                    End If
                    StartUp.Padre.ActiveControl = Me.EditorControl.Codigo2
                End If
            End If
        End Sub

#End Region

#Region " Lexer "

        Public Overrides Sub ResetLexer()
            If Me.Lexer Is Nothing Then Me.Lexer.Update()
            ' Base options are always default plus highlighting. When UseCores is true, scope
            ' analysis is switched off and the reparse option is never added, even if
            ' ReparseOnLineChange is set. Both preferences default to "true", so the default
            ' result is NoScopeAnalisys.
            Me._mnkLexer.Options = SyntaxOptions.Default Or SyntaxOptions.Hilite
            Me._mnkLexer.CodeCompletionChars = Nothing
            If CBool(Preferences.Prefs.Page("Monkey").Value("UseCores", "true")) Then
                Me._mnkLexer.Options = Me._mnkLexer.Options Or SyntaxOptions.NoScopeAnalisys
            ElseIf CBool(Preferences.Prefs.Page("Monkey").Value("ReparseOnLineChange", "true")) Then
                Me._mnkLexer.Options = Me._mnkLexer.Options Or SyntaxOptions.ParseBodiesAndReparseOnLineChange
            End If
            Me._AdvancedColoring = NullableBool.Null
            Me._SyncAdvancedColoring = NullableBool.Null
            Me._HiliteCurrentWord = NullableBool.Null
            Me._ShowHiddenKeywords = NullableBool.Null
        End Sub

        Public Overrides Sub Ev_FileHasBeenRenamed()
            MyBase.Ev_FileHasBeenRenamed()
            ' Intellisenser's module scope cache is cleared after the base rename handling, so
            ' scope data built under the old file name is not reused.
            Intellisenser.DeleteModulesScopeCache()
        End Sub

        Public Overrides Sub KillLexer()
            Me._mnkLexer = Nothing
        End Sub

        Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
            Get
                ' Creation order matters: ResetLexer must set options before
                ' LoadAdditionalKeywords adds reserved words. When StartUp.Registered is false,
                ' the Parser flag is then removed from those options.
                If Me._mnkLexer Is Nothing Then
                    Me._mnkLexer = New QWhale.Syntax.Parsers.MonkeyParser
                    Me.ResetLexer()
                    Me.LoadAdditionalKeywords()
                    If Not StartUp.Registered Then
                        Me._mnkLexer.Options = Me._mnkLexer.Options And Not SyntaxOptions.Parser
                    End If
                End If
                Return Me._mnkLexer
            End Get
        End Property

        ''' <summary>
        ''' Both the install directory and the compiler file must exist. On failure the user is told
        ''' why and the preferences dialog is opened, then the check runs again. The method
        ''' therefore keeps prompting until both paths exist and only ever returns True.
        ''' </summary>
        Public Overrides Function CheckCorrectConfig() As Boolean
            Try
                If Not Directory.Exists(MonkeyLoader.MonkeyLocation()) Then Throw New System.Exception("Cerberus X directory was not found.")
                If Not File.Exists(Preferences.MonkeyTransFile()) Then Throw New System.Exception("Cerberus X compiler was not found at the given path.")
                Return True
            Catch ex As System.Exception
                MsgBox("Could not load the Cerberus X compiler tools" + vbCr + ex.Message + vbCr + "Please set a correct compiler location in the preferences dialog.", MsgBoxStyle.Critical, "Jungle Ide misconfigured")
                StartUp.Padre.MnuPreferences.PerformActivate()
                Return Me.CheckCorrectConfig()
            End Try
        End Function

        Public Overrides Property TextSource() As QWhale.Editor.TextSource.TextSource
            Get
                Return MyBase.TextSource
            End Get
            Set(ByVal value As QWhale.Editor.TextSource.TextSource)
                MyBase.TextSource = value
            End Set
        End Property

        ''' <summary>
        ''' Adds each non-null, non-empty entry of MonkeyLoader.additionalKW that the lexer does not
        ''' already hold, so calling this again adds no duplicates. A missing list adds nothing.
        ''' </summary>
        Private Sub LoadAdditionalKeywords()
            If Me._mnkLexer Is Nothing Then Me.Lexer.Update()
            If MonkeyLoader.additionalKW IsNot Nothing Then
                For Each item As String In MonkeyLoader.additionalKW
                    If Not item Is Nothing Then
                        If item <> "" Then
                            If Not Me._mnkLexer.dynamicReswords.ContainsKey(item) Then
                                Me._mnkLexer.AddResword(item)
                            End If
                        End If
                    End If
                Next
            End If
        End Sub

#End Region

#Region " Ultimate Indentation Engine "

        ''' <summary>
        ''' With the editor closed or no selection, the whole document is formatted. Otherwise only
        ''' the lines covered by the selection rectangle, from its top row to top plus height, are
        ''' formatted.
        ''' </summary>
        Public Overrides Sub ev_FormatIndentation()
            If Not Me.EditorOpen Then
                Me.ev_FormatIndentation(0, Me.TextSource.Lines.Count)
            Else
                If Me.EditorControl.Codigo2.Selection.SelectionLength = 0 Then
                    Me.ev_FormatIndentation(0, Me.TextSource.Lines.Count)
                Else
                    Me.ev_FormatIndentation(EditorControl.Codigo2.Selection.SelectionRect.Y, EditorControl.Codigo2.Selection.SelectionRect.Y + EditorControl.Codigo2.Selection.SelectionRect.Height)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Each non-blank line is indented by the depth of its enclosing scopes. BeginUpdate and
        ''' BeginUndoUpdate are paired with the End calls in Finally, so the whole pass is one undo
        ''' step and the updates are closed even if a step throws.
        ''' </summary>
        Public Overrides Sub ev_FormatIndentation(ByVal FromLine As Integer, ByVal ToLine As Integer)
            MyBase.ev_FormatIndentation(FromLine, ToLine)
            InternalDefs()
            Me.TextSource.BeginUpdate()
            Me.TextSource.BeginUndoUpdate()
            Dim pos As Point = Me.TextSource.Position
            ' Static, so one StringBuilder is kept across calls; checkString clears it before each
            ' use.
            Static sb As New StringBuilder
            Try

            ' Returns the trailing run of letters, digits and underscores, or the last character
            ' alone when that character is not one of them. For example, "a.bar" gives "bar" and
            ' "f(" gives "(".
            Dim checkString = Function(param As String) As String
                                  sb.Clear()
                                  For n As Integer = param.Length - 1 To 0 Step -1
                                      Dim c As Char = param(n)
                                      Select Case c
                                          Case "a"c To "z"c, "A"c To "Z"c, "_"c, "0"c To "9"c
                                              sb.Insert(0, c)
                                          Case Else
                                              Return If(sb.Length = 0,
                                                        CStr(c),
                                                        sb.ToString
                                                    )
                                      End Select
                                  Next
                                  Return sb.ToString
                              End Function

            ' True when the upper-cased text starts with "END ", "WEND " or "LOOP ", including the
            ' space; a bare "End" at the end of a line does not match.
            Dim checkDel = Function(param As String) As Boolean
                               param = param.ToUpper()
                               Return Left(param, 4) = "END " Or Left(param, 5) = "WEND " Or Left(param, 5) = "LOOP "

                           End Function

            ' The indent unit is one tab, or TabSpacesSize spaces when tabs are set to spaces. For
            ' example, a size of 4 gives four spaces per level.
            Dim q As String = vbTab
            If CBool(Preferences.Prefs.Page("Editor").Value("TabAreSapaces", True)) Then
                Dim c As Integer = CInt(Preferences.Prefs.Page("Editor").Value("TabSpacesSize", "4"))
                q = ""
                For i As Integer = 1 To c
                    q &= " "
                Next
            End If

            Dim SpaceOnce As Boolean = False
            ' Seeded from the line just above the range, so formatting part of a file applies the
            ' same extra level as a full pass would.
            If FromLine > 0 Then SpaceOnce = checkDel(Me.TextSource.Lines(FromLine - 1))
            ' ToLine is inclusive and clamped to the last line, so callers may pass Lines.Count to
            ' mean the whole text.
            For n As Integer = FromLine To Math.Min(ToLine, Me.TextSource.Lines.Count - 1)
                Dim linea As String = Me.TextSource.Lines(n)
                Dim linea2 As String = UltraStrings.MTrim(linea)
                ' Blank lines are left unchanged and do not reset SpaceOnce, so the extra level
                ' carries over to the next non-blank line.
                If linea2 <> "" Then
                    Dim lineRange As New Rectangle(New Point(0, n), New Size(linea.Length, 0))

                    ' DefinitionLine is one-based while n is zero-based, hence the "- 1". When the
                    ' innermost scopes all start on this line, they are trimmed down to one, so
                    ' several scopes opened on one line add only a single level.
                    Dim NameSpaceParts() As KeyWord = Intellisenser.GetLocalScope(Me.DocKeywords, n)
                    While (NameSpaceParts.Length > 1) AndAlso (NameSpaceParts(UBound(NameSpaceParts)).DefinitionLine - 1 = n) AndAlso (NameSpaceParts(UBound(NameSpaceParts)).DefinitionLine = NameSpaceParts(UBound(NameSpaceParts) - 1).DefinitionLine)
                        ReDim Preserve NameSpaceParts(UBound(NameSpaceParts) - 1)
                    End While
                    ' The outermost entry adds no indent. For example, a body line inside a method
                    ' of a class has the chain document, class, method, which gives two levels.
                    Dim NameSpacingIndent As Integer = NameSpaceParts.GetLength(0) - 1
                    Dim innermostScope As KeyWord = NameSpaceParts(NameSpaceParts.GetUpperBound(0))

                    If innermostScope IsNot Nothing Then
                        ' A line that opens the innermost scope, or that closes it (shifted by
                        ' VisualArrangeCloseLines), is outdented one level to match its parent.
                        If innermostScope.DefinitionLine - 1 = n Then
                            NameSpacingIndent -= 1
                        ElseIf innermostScope.ClosureLine - 1 + innermostScope.VisualArrangeCloseLines = n Then
                            NameSpacingIndent -= 1
                            ' Where a Case or Default block closes on the same line as its Select,
                            ' one more level is removed so the closing line aligns with Select.
                            ' For example, the chain document, class, method, Select, Case gives 4
                            ' − 1 − 1 = 2, the same as the Select line itself (4 entries − 1 − 1).
                            If innermostScope.Shortname = "Case" Or innermostScope.Shortname = "Default" Then
                                ' More than two entries are required so that the outer scope
                                ' checked is never the document root.
                                If NameSpaceParts.GetLength(0) > 2 Then
                                    Dim outerScope As KeyWord = NameSpaceParts(NameSpaceParts.GetLength(0) - 2)
                                    If outerScope.ClosureLine - 1 = n Then
                                        If outerScope.Shortname = "Select" Then
                                            'but a little more
                                            NameSpacingIndent -= 1
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The line after one starting with END, WEND or LOOP plus a space gets one
                    ' extra level.
                    If SpaceOnce Then
                        NameSpacingIndent += 1
                    End If

                    Dim textIndent As String = ""
                    For i As Integer = 1 To NameSpacingIndent
                        textIndent &= q
                    Next
                    linea2 = textIndent & linea2

                    ' Only lines whose text actually changes are deleted and reinserted, which
                    ' keeps untouched lines out of the undo record.
                    If linea2 <> linea Then
                        Me.TextSource.DeleteBlock(lineRange)
                        Me.TextSource.Position = New Point(0, n)
                        Me.TextSource.InsertBlock(linea2)
                    End If
                    ' On the caret line, the column is shifted by the change in leading
                    ' whitespace, with each tab counted as one character. For example, 2 tabs
                    ' replaced by 8 spaces moves the caret 6 columns right.
                    If n = pos.Y Then
                        Dim s1 As Integer = linea.Length - LTrim(linea.Replace(vbTab, " ")).Length
                        Dim s2 As Integer = linea2.Length - LTrim(linea2.Replace(vbTab, " ")).Length
                        Dim diff As Integer = s2 - s1
                        If diff <> 0 Then pos = New Point(pos.X + diff, pos.Y)
                    End If
                    ' Tested on the re-indented text, so the keyword must begin the line after its
                    ' new indent.
                    SpaceOnce = checkDel(linea2)
                End If
            Next

            Me.TextSource.Position = pos
            Finally
            Me.TextSource.EndUpdate()
            Me.TextSource.EndUndoUpdate()
            End Try
        End Sub

        Public Overrides Sub ev_Paste()
            ' The trimmed caret line is read before pasting, so a paste onto an empty line can be
            ' detected.
            Dim currentLine As String = UltraStrings.MTrim(Me.TextSource.Lines(Me.EditorControl.Codigo2.Position.Y))
            MyBase.ev_Paste()
            Dim clipText As String = Clipboard.GetText()
            Dim crParts() As String = clipText.Split(New Char() {CChar(vbCr)})
            Dim lfParts() As String = clipText.Split(New Char() {CChar(vbLf)})
            ' The line count is the larger of the CR split and the LF split, so CRLF, CR-only and
            ' LF-only text all count correctly. For example, "a" CRLF "b" gives 2.
            Dim pastedLines As Integer = Math.Max(crParts.GetLength(0), lfParts.GetLength(0))
            If (pastedLines > 1 Or currentLine = "") AndAlso CBool(Preferences.Prefs.Page("Monkey").Value("FormatTabbing", True)) Then
                Me.ev_FormatIndentation(Me.TextSource.Position.Y - pastedLines + 1, Me.TextSource.Position.Y)
            End If
        End Sub
#End Region

#Region " Construction and Initialization "
        Public Sub New()
            MyBase.New()
            ' Each document starts with its own text source holding a single comment line naming
            ' the application, and gets a fresh GUID.
            Me.TextSource = New QWhale.Editor.TextSource.TextSource
            Me.TextSource.Text = "'This text was edited with " & StartUp.AppName
            Me.GuID = Guid.NewGuid
            Me.MenuOptions.JumpToDefinition = True
            Me.MenuOptions.FoldingAtDefinitionLevel = True
            Me.MenuOptions.ContextualMenuF1 = True
            Me.MenuOptions.CreateRegion = True
            Me.MenuOptions.CreateMark = True
            Me.MenuOptions.FormatIndentation = True
            Me.TextSource.HighlightHyperText = True
            Me.AutomateIntellisense = False
        End Sub

#End Region

#Region " Construct Help "


        ''' <summary>
        ''' The help target is chosen in stages, each able to replace the previous one: the modules
        ''' index with the word as query, else the local home page, else the MonkeyHelpIndex
        ''' preference. After that come a generated page for the keyword under the caret, the module
        ''' page for its definition file, and finally an index.txt match. Local paths are turned
        ''' into file URLs before display.
        ''' </summary>
        Public Overrides Sub Ev_ContextHelp()
            If Me.EditorOpen Then
                Dim LastWord As String
                ' The selected text is used if there is any; otherwise the word before the caret.
                If Me.EditorControl.Codigo2.Selection.SelectedText = "" Then
                    LastWord = Me.EditorControl.getPrevWord()
                Else
                    LastWord = Me.EditorControl.Codigo2.Selection.SelectedText
                End If
                Dim Url As String = MonkeyLoader.MonkeyLocation() + "/docs/modules/index.html"
                If File.Exists(Url) Then
                    Url &= "?" + LastWord + "#?" + LastWord
                Else
                    Url = MonkeyLoader.MonkeyLocation() + "\docs\html\Home.html"
                    If Not File.Exists(Url) Then
                        Url = Preferences.Prefs.Page("Monkey").Value("MonkeyHelpIndex", "http://blitz-wiki.appspot.com/w/index?format=mobile")
                    End If
                End If
                Dim IntelliWord As ElementRequest = Me.GetCurrentWordKW(True)
                If IntelliWord IsNot Nothing Then
                    Dim UserDocument As String = Jungle.MonkeyLanguage.DocGenerator.MonkeyDocGenerator.GetHtmlFile(IntelliWord.RequestedItem)
                    If File.Exists(UserDocument) Then
                        Url = UserDocument + "#" + CStr(IntelliWord.RequestedItem.DefinitionLine) + IntelliWord.RequestedItem.Shortname
                    End If
                End If
                Dim helpWord As ElementRequest = Me.GetCurrentWordKW(True)

                If helpWord IsNot Nothing Then
                    Dim modulePagePath As String = MonkeyLoader.MonkeyLocation() + "\docs\html"
                    ' Strips the install location plus "/modules/" from the definition path, then
                    ' turns separators into dots under a leading underscore. For example,
                    ' location\modules\mojo\graphics.monkey becomes "_mojo.graphics" once the
                    ' extension is removed.
                    Dim modulePageName As String = Mid(helpWord.RequestedItem.DefinitionFile, MonkeyLoader.MonkeyLocation().Length() + "/modules/".Length() + 1)
                    modulePageName = "_" + modulePageName.Replace("/", ".").Replace("\", ".")

                    If modulePageName.EndsWith(".monkey", StringComparison.OrdinalIgnoreCase) Then
                        modulePageName = Left(modulePageName, Len(modulePageName) - Len(".monkey"))
                    End If
                    Dim mainDoc As KeyWord = Intellisenser.GetDocument(helpWord.RequestedItem)
                    If mainDoc IsNot Nothing Then
                        ' Appends the names of enclosing Class, Interface and Null-kind scopes,
                        ' skipping other kinds and index 0. For example, a member of class Image
                        ' in that file gives "_mojo.graphics.Image".
                        Dim MyscopeCache As KeyWord() = Intellisenser.GetLocalScope(mainDoc, helpWord.RequestedItem.DefinitionLine)
                        If MyscopeCache.Length >= 2 Then
                            For i As Integer = 1 To MyscopeCache.Length() - 1
                                If (MyscopeCache(i).Kind <> eKeywordType.Class And MyscopeCache(i).Kind <> eKeywordType.Interface And MyscopeCache(i).Kind <> eKeywordType.Null) Then
                                    Continue For
                                End If
                                modulePageName += "." + MyscopeCache(i).Shortname
                            Next
                        End If
                    End If
                    Dim pageNameParts() As String = modulePageName.Split(CChar("."))
                    If pageNameParts IsNot Nothing Then
                        If pageNameParts.Length >= 2 Then
                            ' Collapses a repeated leading part: "_mojo.mojo.x" has first part
                            ' "_mojo" and second part "mojo", so it becomes "_mojo.x".
                            If pageNameParts(0) = "_" + pageNameParts(1) Then
                                modulePageName = "_" + Mid(modulePageName, InStr(modulePageName, ".") + 1)
                            End If
                        End If
                    End If

                    modulePagePath += "\" + modulePageName + ".html"
                    If File.Exists(modulePagePath) Then
                        modulePagePath += "#" + helpWord.RequestedItem.Shortname
                        Url = modulePagePath
                    End If

                    ' A value with no scheme is a local path and is rewritten as a file URL with
                    ' forward slashes.
                    If Not Url.Contains("://") Then Url = "file:///" + Url.Replace("\", "/")
                Else
                    ' With no keyword item under the caret, a reserved word equal to LastWord (per
                    ' UltraStrings.StrEquals) selects its own page, provided that page exists.
                    For Each resword As String In AutoListLanguageResWords
                        If UltraStrings.StrEquals(LastWord, resword, -1) Then
                            Dim keywordPagePath As String = MonkeyLoader.MonkeyLocation() + "\docs\html\" + resword + ".html"
                            If File.Exists(keywordPagePath) Then
                                Url = keywordPagePath + "#" + resword
                            End If
                        End If
                    Next
                    If Not Url.Contains("://") Then Url = "file:///" + Url.Replace("\", "/")
                End If
                ' An entry found in index.txt replaces every earlier choice, whether the lookup
                ' used the keyword's short name or the bare word.
                If helpWord IsNot Nothing Then
                    Dim indexUrl As String = Me.SolveHelpDocMods(helpWord.RequestedItem.Shortname)
                    If indexUrl <> "" Then
                        Url = indexUrl
                    End If
                Else
                    Dim indexUrl As String = Me.SolveHelpDocMods(LastWord)
                    If indexUrl <> "" Then
                        Url = indexUrl
                    End If
                End If
                ' A result that is still a plain existing path, such as an index.txt hit, is
                ' turned into a file URL here.
                If File.Exists(Url) Then
                    Url = "file:///" + Url.Replace("\", "/")
                End If

                ' The ExternalBrowser preference defaults to False, which selects the docked
                ' browser pane.
                If CBool(Preferences.Prefs.Page("General").Value("ExternalBrowser", "False")) Then

                    Dim sPSI As New ProcessStartInfo()
                    Dim myProcess As New System.Diagnostics.Process
                    sPSI.FileName = NetBrowser.GetDefaultBrowser()
                    ' The URL is quoted so that spaces and special characters
                    ' reach the browser as one argument.
                    sPSI.Arguments = """" + Url.Replace("\", "/") + """"
                    ' The default browser executable is started directly instead of through the
                    ' shell, with the URL as its only argument.
                    sPSI.UseShellExecute = False

                    myProcess.StartInfo = sPSI
                    myProcess.Start()
                Else

                    ' The first docked NetBrowser pane is reused and the method returns. Only when
                    ' none exists is a new pane created under the docking engine.
                    For Each pane As DockControl In StartUp.Padre.DockingEngine.GetDockControls()
                        If pane IsNot Nothing Then
                            If TypeOf pane Is NetBrowser Then
                                Dim nav As NetBrowser = TryCast(pane, NetBrowser)
                                nav.Open()
                                nav.NavigateTo(Url)
                                Exit Sub
                            End If
                        End If
                    Next
                    Dim browser As New NetBrowser
                    browser.Manager = StartUp.Padre.DockingEngine
                    browser.Open(WindowOpenMethod.OnScreenActivate)
                    browser.NavigateTo(Url)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Looks PlainWord up in docs\html\index.txt, where each line has the form word:page. The
        ''' first line whose field before the colon (per UltraStrings.Get_parm, item 1) equals the
        ''' word exactly, with case counted, gives the install path plus docs\html\ plus the text
        ''' after the first colon. A null word, a missing file, a null stream or no match all return
        ''' an empty string.
        ''' </summary>
        Public Function SolveHelpDocMods(ByVal PlainWord As String) As String
            If PlainWord Is Nothing Then Return ""
            Dim hdmUrl As String = MonkeyLoader.MonkeyLocation + "\docs\html\index.txt"
            If Not File.Exists(hdmUrl) Then Return ""
            ' Opened read-only with ReadWrite sharing, so a file another process holds open for
            ' writing can still be read.
            Dim Stream As FileStream = JungleCore.Persistence.SecureFileStream(hdmUrl, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite)
            If Stream Is Nothing Then Return ""
            Dim reader As New StreamReader(Stream)
            Dim res As String = ""
            Dim Linea, result As String
            While (reader.EndOfStream = False)
                Linea = reader.ReadLine
                ' Lines without a colon are ignored.
                If InStr(Linea, ":") <> 0 Then
                    result = UltraStrings.Get_parm(Linea, 1, ":")
                    Dim sufix As String = Mid(Linea, InStr(Linea, ":") + 1)
                    If result = PlainWord Then
                        StartUp.WriteInConsole("Found at " & sufix, True)
                        res = MonkeyLoader.MonkeyLocation() & "\docs\html\" & sufix
                        Exit While
                    End If
                End If
            End While
            reader.Close()
            Stream.Close()
            Return res
        End Function

#End Region

    End Class

#End Region

End Namespace
