' Provides Monkey language support: parses text into a KeyWord tree that feeds highlighting,
' completion, parameter hints, help lookup and jump-to-definition, and drives the trans compiler
' and its output. InternalDefs reparses into DocKeywords, rotates the renderer cache and calls
' GetHighLighting only when imports or top-level names change. Key presses flow through
' Ev_ProcessKeyPress into ShowClassList, KeyPressProcessImport or IntellipromptShowItem, which
' fill the shared CompletionList; showing a list suspends the parser and CloseautoList resumes it.
' CompileAndRun hooks the connection events that split output into lines, feed debugger dumps and
' jump to compile errors.
Imports JungleSystemPersistence
Imports JungleCore
Imports System.IO
Imports System.Net
Imports System.Text
Imports TD.SandDock
Imports QWhale.Editor
Imports QWhale.Editor.CodeCompletion
Imports QWhale.Syntax
Imports QWhale.Syntax.CodeCompletion
Imports QWhale.Syntax.Lexer
Imports QWhale.Syntax.Parsers
Imports TD.SandBar

Namespace MonkeyLanguage
    Friend Partial Class MonkeyLanguage
        Inherits BaseLanguage
        ''' <summary>
        ''' Parser instance created lazily by the Lexer property and discarded by KillLexer.
        ''' ResetLexer, SuspendThreadParser and GetHighLighting change its options and dynamic
        ''' reserved words, so a Nothing value means the next Lexer access rebuilds it with current
        ''' preferences and extra keywords.
        ''' </summary>
        Private MnkLexer As MonkeyParser
        Public Shared Instanceless As MonkeyLanguage
        ''' <summary>
        ''' Maps each running JungleConnection to its DebugFrontEnd; the output, error, start and
        ''' end handlers all look the front end up here, and RemoveConnection drops the entry before
        ''' the base class releases the connection.
        ''' </summary>
        Friend Debuggers As DebugManager
        ''' <summary>
        ''' Root KeyWord tree of the last parse. InternalDefs replaces it wholesale, and its
        ''' Children (top-level declarations) and Imports drive highlighting, the class combo,
        ''' completion and scope lookups.
        ''' </summary>
        Public Property DocKeywords As KeyWord

        ''' <summary>
        ''' InternalDefs clears this flag and sets EraseIntelligentListCache on every reparse,
        ''' marking member and list data derived from the old tree as stale.
        ''' </summary>
        Friend GetMemberCache As Boolean
        Friend EraseIntelligentListCache As Boolean

#Region "System"

        ''' <summary>
        ''' Rebuilds the lexer options from preferences: outlining is always set, then either
        ''' multi-core parsing or line-change reparsing is added, never both, since
        ''' ReparseOnLineChange is consulted only when UseCores is off. Clearing the three cached
        ''' NullableBool values makes AdvancedColoring and HiliteCurrentWord read their preferences
        ''' again. ResumeThreadParser relies on this method to restore the options that
        ''' SuspendThreadParser stripped.
        ''' </summary>
        Public Overrides Sub ResetLexer()
            If (Lexer Is Nothing) Then
                Lexer.Update()
            End If
            MnkLexer.Options = SyntaxOptions.Outline

            ' No built-in completion trigger characters; lists here are opened explicitly by
            ' Ev_ProcessKeyPress and EV_RequestIntelligentList.
            MnkLexer.CodeCompletionChars = Nothing

            ' Both preferences default to "true" when unset, so by default only UseCores is added.
            If (CBool(JIS.Prefs.Page("Monkey").Value("UseCores", "true"))) Then
                MnkLexer.Options = MnkLexer.Options Or SyntaxOptions.UseCores
            ElseIf (CBool(JIS.Prefs.Page("Monkey").Value("ReparseOnLineChange", "true"))) Then
                MnkLexer.Options = MnkLexer.Options Or SyntaxOptions.ReparseOnLineChange
            End If
            _AdvancedColoring = NullableBool.Null
            _SyncAdvancedColoring = NullableBool.Null
            _HiliteCurrentWord = NullableBool.Null

        End Sub

        ''' <summary>
        ''' After a rename every loaded document pass drops the shared module scope cache, so scope
        ''' lookups that compare module entries with file names are rebuilt on next use.
        ''' </summary>
        Public Overrides Sub Ev_FileHasBeenRenamed()
            MyBase.Ev_FileHasBeenRenamed()
            For Each otherfile As BaseLanguage In DocCollection.Files
                Dim otherdoc As MonkeyLanguage = TryCast(otherfile, MonkeyLanguage)
                ScopeProvider.DeleteModulesScopeCache()
            Next
        End Sub

        ''' <summary>
        ''' Dropping the parser makes the next Lexer access build a new one with current options and
        ''' keywords.
        ''' </summary>
        Public Overrides Sub KillLexer()
            MnkLexer = Nothing
        End Sub

        Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
            Get

                ' Lazy construction: ResetLexer applies the preference options before
                ' LoadAdditionalKeywords registers extra reserved words, and when
                ' StartUp.Registered is False outlining is removed again afterwards, overriding
                ' what ResetLexer set.
                If (MnkLexer Is Nothing) Then

                    MnkLexer = New MonkeyParser()
                    ResetLexer()

                    LoadAdditionalKeywords()

                    If (Not StartUp.Registered) Then

                        MnkLexer.Options = MnkLexer.Options And Not SyntaxOptions.Outline

                    End If

                End If

                Return MnkLexer
            End Get
        End Property


        ''' <summary>
        ''' Returns True once the configured Monkey folder exists and its bin folder holds
        ''' trans_winnt.exe or transcc_winnt.exe. On a failure it shows the reason, opens the
        ''' preferences dialog and calls itself again, so it keeps asking until the check passes;
        ''' True is the only value it returns.
        ''' </summary>
        Public Overrides Function CheckCorrectConfig() As Boolean
            Try

                Dim monkeyLocation As String = MonkeyLoader.MonkeyLocation()

                If (Not Directory.Exists(monkeyLocation)) Then

                    Throw New Exception("Monkey directory was not found.")

                End If

                ' Both tests are negated and joined by And, so the exception fires only when
                ' neither compiler executable is present; either one is enough.
                If (Not File.Exists(monkeyLocation & "\bin\" & "trans_winnt.exe")) And _
                    (Not File.Exists(monkeyLocation & "\bin\" & "transcc_winnt.exe")) Then

                    Throw New Exception("Monkey compiler was not found.")

                End If
                Return True

            Catch Eff As Exception
                MsgBox("Could not load the monkey compiler tools" & vbCr & Eff.Message & vbCr & "Please set a correct Monkey location in the preferences dialog.", MsgBoxStyle.Critical, "Jungle Ide misconfigured")
                StartUp.Padre.MnuPreferences.PerformActivate()
                Return CheckCorrectConfig()
            End Try


        End Function

        Public Overrides Property TextSource() As QWhale.Editor.TextSource.TextSource
            Get
                Return MyBase.TextSource
            End Get
            Set(value As QWhale.Editor.TextSource.TextSource)
                MyBase.TextSource = value
            End Set
        End Property

        ''' <summary>
        ''' Registers the loader's extra reserved words with the parser, skipping Nothing, empty
        ''' strings and words already in dynamicReswords, so repeated calls add no duplicates.
        ''' GetHighLighting clears dynamicReswords before calling this, so the extra words are put
        ''' back after each rebuild.
        ''' </summary>
        Private Sub LoadAdditionalKeywords()

            If (MnkLexer Is Nothing) Then
                Lexer.Update()
            End If


            If (MonkeyLoader.additionalKW IsNot Nothing) Then
                For Each extraKW As String In MonkeyLoader.additionalKW
                    If (extraKW IsNot Nothing AndAlso extraKW <> "" AndAlso (Not MnkLexer.dynamicReswords.ContainsKey(extraKW))) Then
                        MnkLexer.AddResword(extraKW)
                    End If
                Next
            End If
        End Sub

#End Region

        ''' <summary>
        ''' Per-instance identifier; InternalDefs uses it to give a standalone document the unique
        ''' module name "$" followed by this Guid.
        ''' </summary>
        Public Property GuID() As Guid

        ''' <summary>
        ''' Builds a help address for the selection, or the word before the caret, and opens it in
        ''' the default external browser or a docked NetBrowser. Each stage may overwrite the
        ''' previous choice: the module index page, the generated page for the resolved declaration,
        ''' the official html page derived from the declaration's module path and enclosing types, a
        ''' reserved-word page, and last an index.txt match from SolveHelpDocMods, which wins
        ''' whenever it finds the word.
        ''' </summary>
        Public Overrides Sub Ev_ContextHelp()
            If (Not EditorOpen) Then Exit Sub
            Dim WordAtCaret As String

            If (EditorControl.Codigo2.Selection.SelectedText = "") Then
                WordAtCaret = EditorControl.getPrevWord()
            Else
                WordAtCaret = EditorControl.Codigo2.Selection.SelectedText
            End If
            ' Default target: the module index page with the word as query and anchor; if that
            ' page is missing, Home.html, and if that is missing too, the MonkeyHelpIndex
            ' preference.
            Dim sWhereToSearchHelp As String = MonkeyLoader.MonkeyLocation() & "/docs/modules/index.html"

            If (IO.File.Exists(sWhereToSearchHelp)) Then
                ' For a word Foo the index address ends in index.html?Foo#?Foo.
                sWhereToSearchHelp &= "?" & WordAtCaret & "#?" & WordAtCaret
            Else
                sWhereToSearchHelp = MonkeyLoader.MonkeyLocation() & "\docs\html\Home.html"
                If (Not IO.File.Exists(sWhereToSearchHelp)) Then
                    sWhereToSearchHelp = JIS.Prefs.Page("Monkey").Value("MonkeyHelpIndex", "http://blitz-wiki.appspot.com/w/index?format=mobile")
                End If

            End If

            ' When the word resolves to a declaration, the doc generator's page for it is used if
            ' it exists, anchored by the definition line number followed by the short name.
            Dim hsrCW As ElementRequest = GetCurrentWordKW(True)
            If (hsrCW IsNot Nothing) Then
                Dim tmpFile As String = hsrCW.RequestedItem.DefinitionFile

                tmpFile = DocGenerator.MonkeyDocGenerator.GetHtmlFile(hsrCW.RequestedItem)

                If (IO.File.Exists(tmpFile)) Then
                    sWhereToSearchHelp = tmpFile & "#" & hsrCW.RequestedItem.DefinitionLine & hsrCW.RequestedItem.Shortname
                End If
            End If

            Dim srCW As ElementRequest = GetCurrentWordKW(True)
            If (srCW IsNot Nothing) Then
                Dim tmpFile As String = MonkeyLoader.MonkeyLocation() & "\docs\html"
                ' Derives the official page name from the definition file's path below the modules
                ' folder. With location C:\M and file C:\M\modules\a\b.monkey, Mid skips the 13
                ' characters of "C:\M/modules/" and keeps "a\b.monkey"; separators become dots
                ' behind a leading underscore, giving "_a.b.monkey", and the extension is removed
                ' below, giving "_a.b".
                Dim RelativeDocFile As String = Mid(srCW.RequestedItem.DefinitionFile, Len(MonkeyLoader.MonkeyLocation() & "/modules/") + 1)
                Dim oDoc As KeyWord
                Dim CurrentScope() As KeyWord
                RelativeDocFile = "_" & RelativeDocFile.Replace("/", ".").Replace("\", ".")


                If (RelativeDocFile.EndsWith(".monkey", StringComparison.OrdinalIgnoreCase)) Then
                    RelativeDocFile = Left(RelativeDocFile, Len(RelativeDocFile) - Len(".monkey"))
                End If

                oDoc = ScopeProvider.GetDocument(srCW.RequestedItem)
                If (oDoc IsNot Nothing) Then
                    ' Appends the names of enclosing classes, interfaces and modules from the
                    ' definition's scope, from index 1 onward; a member of class C in that file
                    ' gives "_a.b.C".
                    CurrentScope = ScopeProvider.GetLocalScope(oDoc, srCW.RequestedItem.DefinitionLine)
                    If (CurrentScope.Length >= 2) Then
                        For intScope As Integer = 1 To CurrentScope.Length - 1
                            If (CurrentScope(intScope).Kind = eKeywordType.Class) Or (CurrentScope(intScope).Kind = eKeywordType.Interface) Or (CurrentScope(intScope).Kind = eKeywordType.Module) Then
                                RelativeDocFile &= "." & CurrentScope(intScope).Shortname
                            End If
                        Next
                    End If
                End If

                StartUp.WriteInConsole("Looking for:" & srCW.RequestedItem.Shortname, True)


                ' Collapses a doubled leading part: in "_b.b.C" the first part "_b" equals "_"
                ' plus the second part "b", so the name becomes "_" followed by everything after
                ' the first dot, "_b.C".
                Dim ArrPArt() As String = RelativeDocFile.Split("."c)
                If (ArrPArt IsNot Nothing) AndAlso (ArrPArt.Length >= 2) Then
                    If (ArrPArt(0) = "_" & ArrPArt(1)) Then
                        RelativeDocFile = "_" & Mid(RelativeDocFile, InStr(RelativeDocFile, ".") + 1)
                    End If
                End If


                tmpFile &= "\" & RelativeDocFile & ".html"

                ' Only an existing page replaces the earlier choice, and it gets the short name as
                ' anchor.
                If (File.Exists(tmpFile)) Then
                    tmpFile &= "#" & srCW.RequestedItem.Shortname
                    sWhereToSearchHelp = tmpFile
                End If
                If (Not sWhereToSearchHelp.Contains("://")) Then sWhereToSearchHelp = "file:///" & sWhereToSearchHelp.Replace("\", "/")
            Else


                ' No declaration resolved: the caret word is matched against the language's
                ' reserved words, and an existing docs\html page named after the reserved word is
                ' used with the word as anchor.
                For Each strResWord As String In AutoListLanguageResWords

                    If (UltraStrings.StrEquals(WordAtCaret, strResWord)) Then
                        Dim tmpFile As String = MonkeyLoader.MonkeyLocation() & "\docs\html\" & strResWord & ".html"
                        If (IO.File.Exists(tmpFile)) Then
                            sWhereToSearchHelp = tmpFile & "#" & strResWord

                        End If
                    End If
                Next
                If (Not sWhereToSearchHelp.Contains("://")) Then sWhereToSearchHelp = "file:///" & sWhereToSearchHelp.Replace("\", "/")
            End If

            ' SolveHelpDocMods has the last say: a non-empty result from the index file replaces
            ' every earlier choice, looked up by the resolved short name when there is one and by
            ' the raw caret word otherwise.
            If (srCW IsNot Nothing) Then
                Dim hsrelevant As String = SolveHelpDocMods(srCW.RequestedItem.Shortname)

                If (hsrelevant <> "") Then

                    sWhereToSearchHelp = hsrelevant

                End If

            Else
                Dim hsrelevant As String = SolveHelpDocMods(WordAtCaret)
                If (hsrelevant <> "") Then
                    sWhereToSearchHelp = hsrelevant
                End If
            End If

            ' An index result is a plain path, so it is turned into a file address here when the
            ' file exists.
            If (File.Exists(sWhereToSearchHelp)) Then
                sWhereToSearchHelp = "file:///" & sWhereToSearchHelp.Replace("\", "/")

            End If
            ' With the ExternalBrowser preference the default browser is started directly, without
            ' shell execute; otherwise the first docked NetBrowser is reused, and a new one is
            ' created and docked only when none exists.
            If (CBool(JIS.Prefs.Page("General").Value("ExternalBrowser", "False"))) Then
                Dim Proces As New Process()
                Proces.StartInfo.FileName = NetBrowser.GetDefaultBrowser()
                ' The address is passed quoted, with backslashes turned into forward slashes.
                Proces.StartInfo.Arguments = """" & sWhereToSearchHelp.Replace("\", "/") & """"
                Proces.StartInfo.UseShellExecute = False

                Proces.Start()
            Else
                For Each hsja As DockControl In StartUp.Padre.DockingEngine.GetDockControls()
                    If (hsja IsNot Nothing) AndAlso TypeOf (hsja) Is NetBrowser Then
                        Dim mbr As NetBrowser = TryCast(hsja, NetBrowser)
                        mbr.Open()
                        mbr.NavigateTo(sWhereToSearchHelp)
                        ' Leaving after the first browser found keeps a second one from being
                        ' created below.
                        Exit Sub
                    End If
                Next

                Dim cmch As New NetBrowser()
                cmch.Manager = StartUp.Padre.DockingEngine
                cmch.Open(WindowOpenMethod.OnScreenActivate)
                cmch.NavigateTo(sWhereToSearchHelp)
            End If
        End Sub


        ''' <summary>
        ''' Looks the word up in docs\html\index.txt, whose lines are read as "word:relative path".
        ''' The first line whose first ":"-separated field equals PlainWord wins; a line
        ''' "Foo:x/y.html" for "Foo" returns the install folder followed by \docs\html\x/y.html.
        ''' Returns an empty string for Nothing input, a missing index, a failed open or no match.
        ''' </summary>
        Public Function SolveHelpDocMods(PlainWord As String) As String
            If (PlainWord Is Nothing) Then Return ""
            Dim ModsPath As String = MonkeyLoader.MonkeyLocation() & "\docs\html\index.txt"
            If Not (File.Exists(ModsPath)) Then Return ""
            Dim modindex As System.IO.FileStream
            ' Opened for reading while letting others read and write the file; a Nothing stream
            ' counts as no match.
            modindex = JungleCore.Persistence.SecureFileStream(ModsPath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            If (modindex Is Nothing) Then Return ""
            Dim modinds As New StreamReader(modindex)
            Dim rertr As String = ""
            While (Not (modinds.EndOfStream))
                Dim line As String = modinds.ReadLine()
                ' Lines without a colon are ignored.
                If (InStr(line, ":") <> 0) Then
                    Dim tp As String = UltraStrings.Get_parm(line, 1, ":")
                    ' The path is everything after the first colon, so a path that itself contains
                    ' colons is kept whole.
                    Dim pt As String = Mid(line, InStr(line, ":") + 1)

                    If (tp = PlainWord) Then
                        StartUp.WriteInConsole("Found at " & pt, True)
                        rertr = MonkeyLoader.MonkeyLocation() & "\docs\html\" & pt
                        Exit While
                    End If
                End If
            End While

            modinds.Close()
            modindex.Close()
            Return rertr

        End Function

#Region " Modules List "




        ''' <summary>
        ''' Style indexes into the lexer scheme used by EV_CustomDraw and ArrangeLine; SetStyle
        ''' ignores any index beyond the scheme's last style.
        ''' </summary>
        Private Const CommentStyle As Integer = 4
        Private Const StringStyle As Integer = 8
        Private Const indents As Integer = 1
        Private Const LangKeywordsStyle As Integer = 3
        Private Const ClassStyle As Integer = 12
        Private Const FuncStyle As Integer = 13
        Private Const MethodStyle As Integer = 14
        Private Const LocalStyle As Integer = 15
        ''' <summary>
        ''' Non-constant style indexes for constants, globals, interfaces and fields, read by
        ''' EV_CustomDraw when painting resolved identifiers.
        ''' </summary>
        Private ConstStyle As Integer

        Private GlobalStyle As Integer

        Private InterfaceStyle As Integer
        Private fieldStyle As Integer



        ''' <summary>
        ''' Framework data shared by all Monkey documents: the compiler target list, the root module
        ''' folders passed to the compiler and the framework's module keywords offered as import
        ''' completions.
        ''' </summary>
        Public Shared MonkModsFramework As MonkeyFramework






        ''' <summary>
        ''' Marks which background compilation clusters need rebuilding after this document changes.
        ''' A standalone document owns a cluster named after its file, created on first use, and is
        ''' always marked. In a solution each loaded main file is visited: those without a build
        ''' mode or set to bypass are skipped, this document's own main file gets NeedRecompilation,
        ''' and any other main file whose module scope has a key equal to this file name gets its
        ''' cluster's CompilationNeeded flag set.
        ''' </summary>
        Public Overrides Sub EV_NotifyBackgroundCompiler()
            MyBase.EV_NotifyBackgroundCompiler()

            'If we don't have a solution loaded the whole stuff is quite simple
            If (IsStandAlone) Then
                If (Not StartUp.Padre.DCBackgroundCompiler.HasCluster(FileName)) Then
                    StartUp.Padre.DCBackgroundCompiler.AddCompilationCluster(FileName)
                End If
                StartUp.Padre.DCBackgroundCompiler.NeedRecompilation(FileName)
            Else

                For Each mainfile As String In StartUp.Padre.DCSolutionExplorer.ListMainFiles()

                    ' A trailing backslash is trimmed so the name matches the loaded-document
                    ' lookup.
                    If (mainfile.EndsWith("\") = True) Then
                        mainfile = Left(mainfile, Len(mainfile) - 1)
                    End If
                    Dim tempmonk As BaseLanguage = DocCollection.GetFileLoaded(mainfile)
                    If (tempmonk Is Nothing) Then
                        Continue For
                    End If

                    'The file is bypassed so exclude it even if its related to the currently parsing file.
                    If (tempmonk.CompilerConfiguration.BuildMode Is Nothing) Then
                        Continue For
                    End If
                    If (UltraStrings.StrEquals(tempmonk.CompilerConfiguration.BuildMode, "bypass")) Then
                        Continue For
                    End If

                    'Make recompile? Yes if we're talking about  the main file, the one we're currently parsing.
                    If (UltraStrings.StrEquals(tempmonk.FileName, FileName)) Then
                        StartUp.Padre.DCBackgroundCompiler.NeedRecompilation(mainfile)
                    Else
                        'The remaining is a file which main file is other then the main file.
                        'We must check if its reference the file we are currently compiling.

                        Dim tmplang As MonkeyLanguage = TryCast(tempmonk, MonkeyLanguage)
                        If (tmplang Is Nothing) Then
                            Continue For
                        End If
                        ' Module scope of the other main file; its keys are compared with this
                        ' document's file name.
                        Dim totalmodulecOllectio As Dictionary(Of String, KeyWord) = ScopeProvider.GetModulesScope(tmplang.DocKeywords, Nothing)

                        For Each ModuleName As String In totalmodulecOllectio.Keys
                            If (UltraStrings.StrEquals(ModuleName, FileName)) Then
                                Dim cluster As MonkeyCompilationCluster = StartUp.Padre.DCBackgroundCompiler.GetClusterByName(mainfile)
                                If (cluster IsNot Nothing) Then
                                    cluster.CompilationNeeded = True
                                    ' The loop leaves only when a cluster was found; otherwise the
                                    ' remaining keys are still checked.
                                    Exit For
                                End If
                            End If
                        Next


                    End If

                Next

            End If
        End Sub

        Public Overrides Sub Ev_DocumentEdited()
            MyBase.Ev_DocumentEdited()


        End Sub


#Region "Parse doc"

        ''' <summary>
        ''' Reparses the document and publishes the result. In order: this file is evicted from the
        ''' compilation file cache, member and list caches are flagged stale, the renderer cache is
        ''' rotated, the shared module scope cache is cleared, the module name and dotted context
        ''' path are computed, MonkeyDocParser.ParseDoc runs, and the new tree is stored before the
        ''' combos are refreshed and highlighting is rebuilt only when imports or top-level names
        ''' changed. DoingInternal brackets the parse itself.
        ''' </summary>
        Public Overrides Sub InternalDefs()

            Dim OldId As KeyWord = DocKeywords

            Try
                ' Eviction failures are ignored; the parse goes ahead either way.
                MonkeyCompilationCluster.filesCache.RemoveFileFromCache(FileName)
            Catch
            End Try
            GetMemberCache = False
            EraseIntelligentListCache = True
            ' The old cache moves to PrevRendererCache and a fresh, empty one sized to the current
            ' line count takes its place.
            PrevRendererCache = RendererCache
            RendererCache = New RendererTokenCache(TextSource.Lines.Count)
            If (EditorOpen) Then
                StartUp.Padre.StatusBar1.Text = "Parsing..."
            End If
            DoingInternal = True


            ' Cached module scopes may hold this file's old tree, so all of them are dropped
            ' before parsing.
            ScopeProvider.DeleteModulesScopeCache()
            Dim PD As New MonkeyParserData
            PD.Text = TextSource.Text
            PD.KeywordResult = New KeyWord

            ' Files under the install's modules folder get a module name and dotted package path
            ' from their location. With location C:\M and file C:\M\modules\a\b\c.monkey, the path
            ' below modules is "a\b\c.monkey" (12 characters) and the short name "c.monkey" (8),
            ' so 12 - 8 - 1 = 3 characters remain, "a\b"; the name becomes "c" and the path "a.b".
            ' A file directly in modules gives -1 and an empty path.
            If (IAmModule()) Then
                PD.ContextPath = Mid(FileName, Len(MonkeyLoader.MonkeyLocation() & "\modules\") + 1)
                PD.ModuleName = UltraStrings.GetShortFileName(PD.ContextPath)

                Dim indexofe As Integer = Len(PD.ContextPath) - Len(PD.ModuleName) - 1

                If (indexofe >= 0) Then
                    PD.ContextPath = Left(PD.ContextPath, Len(PD.ContextPath) - Len(PD.ModuleName) - 1)
                Else
                    PD.ContextPath = ""
                End If

                PD.ModuleName = Left(PD.ModuleName, InStr(PD.ModuleName, ".") - 1)

                PD.ContextPath = PD.ContextPath.Replace("\", ".")
                PD.ContextPath = PD.ContextPath.Replace("/", ".")
            Else
                ' A standalone document gets "$" plus its Guid as name, unique per instance;
                ' listings in this class leave out module paths and names that start with "$".
                If (IsStandAlone) Then
                    PD.ModuleName = "$" & GuID.ToString()
                Else
                    ' Solution files use the file name up to its first dot as module name and the
                    ' folders between the project folder and the file, joined by dots, as context
                    ' path.
                    PD.ModuleName = UltraStrings.GetShortFileName(FileName)
                    If (InStr(PD.ModuleName, ".") > 0) Then
                        PD.ModuleName = Left(PD.ModuleName, InStr(PD.ModuleName, ".") - 1)
                    End If


                    PD.ContextPath = FileName

                    ' GetMainFileFromFileName gives the project's main file, whose folder is the
                    ' base cut from the path.
                    Dim NameProject As String = StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(FileName)

                    NameProject = UltraStrings.GetFolder(NameProject)
                    If (NameProject.Length > 0) Then
                        ' Mid starts at the folder's last character, so the remainder still begins
                        ' with it; element 0 of the split below is not used.
                        PD.ContextPath = Mid(PD.ContextPath, (Len(NameProject)))
                    End If
                    ' Keeps split elements 1 through UBound - 1, dropping the first and the file
                    ' name. A remainder of "\src\game\x.monkey" splits into "", "src", "game",
                    ' "x.monkey" and gives "src.game"; with two elements or fewer the path is
                    ' empty.
                    Dim splitted() As String = PD.ContextPath.Split((CChar("\")))
                    If (UBound(splitted) > 1) Then
                        Dim flagged As Boolean = False
                        For g As Integer = 1 To UBound(splitted) - 1
                            If (flagged = False) Then
                                PD.ContextPath = splitted(g)
                                flagged = True
                            Else
                                PD.ContextPath &= "." & splitted(g)
                            End If
                        Next

                    Else
                        PD.ContextPath = ""
                    End If

                End If
            End If


            PD.FileOnDisk = FileName
            ' ParseDoc fills PD.KeywordResult with the document's KeyWord tree.
            MonkeyDocParser.ParseDoc(PD)

            ' The new tree is published before LangToolsFillCombosFirstTime so the combos list the
            ' new declarations.
            DocKeywords = PD.KeywordResult
            LangToolsFillCombosFirstTime()
            DoingInternal = False

            If (EditorOpen) Then
                StartUp.Padre.StatusBar1.Text = "Ready!"
            End If

            ' Highlighting is rebuilt when there was no previous tree, no previous import list, a
            ' different number of imports, or a different signature. The signature joins import
            ' names and the short names of top-level classes, functions, globals, constants and
            ' interfaces with "¿" separators, so renaming one function or swapping one import
            ' forces a rebuild while edits inside bodies do not.
            If (EditorOpen) Then
                If (OldId Is Nothing) Then
                    GetHighLighting()
                ElseIf (OldId.Imports Is Nothing) Then
                    GetHighLighting()
                ElseIf (OldId.Imports.Count <> DocKeywords.Imports.Count) Then
                    GetHighLighting()
                Else
                    Dim sb As New StringBuilder(512)
                    Dim newSB As New StringBuilder(512)
                    If (OldId.Imports IsNot Nothing) Then
                        For Each imp As ImportDef In OldId.Imports
                            sb.Append(imp.Name & "¿")
                        Next

                    End If

                    If (OldId.Children IsNot Nothing) Then
                        For Each imp As KeyWord In OldId.Children
                            If (imp.Kind = eKeywordType.Class) Or (imp.Kind = eKeywordType.Function) Or (imp.Kind = eKeywordType.Global) Or (imp.Kind = eKeywordType.Const) Or (imp.Kind = eKeywordType.Global) Or (imp.Kind = eKeywordType.Interface) Then
                                sb.Append(imp.Shortname & "¿")
                            End If
                        Next
                    End If


                    If (DocKeywords.Imports IsNot Nothing) Then
                        For Each imp As ImportDef In DocKeywords.Imports
                            newSB.Append(imp.Name & "¿")
                        Next
                    End If

                    If (DocKeywords.Children IsNot Nothing) Then
                        For Each imp As KeyWord In DocKeywords.Children
                            If (imp.Kind = eKeywordType.Class) Or (imp.Kind = eKeywordType.Function) Or (imp.Kind = eKeywordType.Global) Or (imp.Kind = eKeywordType.Const) Or (imp.Kind = eKeywordType.Global) Or (imp.Kind = eKeywordType.Interface) Then
                                newSB.Append(imp.Shortname & "¿")
                            End If
                        Next
                    End If
                    If (sb.ToString <> newSB.ToString) Then
                        GetHighLighting()
                    End If
                End If
            End If


            ' The structure tree, the editor repaint and the marks list refresh run after every
            ' parse, whether or not highlighting changed.
            StartUp.Padre.DcSuperTree1.NotifyChanges(Me)
            If (EditorOpen) Then
                EditorControl.Codigo2.Invalidate()
            End If
            StartUp.Padre.DCMarksList.RefreshRequired = True
        End Sub

        ''' <summary>
        ''' True when the file path begins with the install's modules folder.
        ''' </summary>
        Public Function IAmModule() As Boolean
            Return UltraStrings.Begins(FileName, MonkeyLoader.MonkeyLocation() & "\modules\")
        End Function

#End Region

#Region "Language tools"

        ''' <summary>
        ''' Refills the class combo from the top-level declarations; does nothing before the first
        ''' parse or when no ComboJumper is attached.
        ''' </summary>
        Friend Sub LangToolsFillCombosFirstTime()

            If (DocKeywords Is Nothing) OrElse (DocKeywords.Children Is Nothing) Then Exit Sub

            Dim TempLanguageTool As ComboJumper = GetComboJumper()
            If TempLanguageTool Is Nothing Then Exit Sub
            TempLanguageTool.UpdateClasses(DocKeywords.Children)
        End Sub

        Public Function GetComboJumper() As ComboJumper
            If LangTool Is Nothing Then Return Nothing
            Return TryCast(LangTool, ComboJumper)
        End Function

#End Region

#Region "IntelliPrompt"

        ''' <summary>
        ''' Routes a typed character to the completion lists before it enters the text. "[" closes
        ''' an open completion box. With the Predictive preference, a word character typed right
        ''' after another word character opens the general list, except on lines starting a
        ''' declaration or a "#" directive. Then ":" offers types, a space after import, new,
        ''' extends or implements offers modules or a filtered class list, and "." offers import
        ''' path segments or the members of the expression left of the caret.
        ''' </summary>
        Public Overrides Sub Ev_ProcessKeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)

            Dim CF As SyntaxEdit = TryCast(sender, SyntaxEdit)
            ' True for ASCII letters, digits and underscore, the characters that make up an
            ' identifier here.
            Dim CurrentChar = Function(K As Char) As Boolean
                                  Select Case K
                                      Case "A"c To "Z"c, "a"c To "z"c, "0"c To "9"c, "_"c
                                          Return True
                                  End Select
                                  Return False
                              End Function

            Dim PrevWord As String = EditorControl.getPrevWord() & ""
            If (CStr(e.KeyChar) = "[") And EditorControl.Codigo2.CodeCompletionBox.IsVisible Then
                EditorControl.Codigo2.CodeCompletionBox.Close(True)

            End If

            If (CBool(JIS.Prefs.Page("Monkey").Value("Predictive", "True"))) Then

                ' Three conditions: a word exists just before the caret, the typed key is a word
                ' character, and no completion box is visible yet.
                If (EditorControl.WordAtPos(EditorControl.Codigo2.Position.X - 1, EditorControl.Codigo2.Position.Y).Length >= 1) AndAlso (CurrentChar(e.KeyChar)) AndAlso (Not EditorControl.Codigo2.CodeCompletionBox.Visible) Then
                    Dim strg As String = EditorControl.Codigo2.Source.Lines.Item(EditorControl.Codigo2.Position.Y)

                    Dim trimmt As String = UltraStrings.MTrim(strg)

                    ' 1 when the character just before the caret is a word character (Mid is
                    ' 1-based, so position X reads the 0-based character X - 1), else 0.
                    Dim workingswith As Integer = If((EditorControl.Codigo2.Position.X > 0) AndAlso CurrentChar(CChar(Mid(strg, EditorControl.Codigo2.Position.X, 1))), 1, 0)
                    ' 0 when the trimmed line starts a declaration keyword or a "#" directive, 1
                    ' otherwise; the bitwise And below is non-zero only when both values are 1.
                    Dim diableedbychar As Integer = If(UltraStrings.Begins(trimmt, "local ") OrElse
                                                        UltraStrings.Begins(trimmt, "global ") OrElse
                                                        UltraStrings.Begins(trimmt, "field ") OrElse
                                                        UltraStrings.Begins(trimmt, "const ") OrElse
                                                        UltraStrings.Begins(trimmt, "method ") OrElse
                                                        UltraStrings.Begins(trimmt, "function ") OrElse
                                                        UltraStrings.Begins(trimmt, "class ") OrElse
                                                        UltraStrings.Begins(trimmt, "for local ") OrElse
                                                        UltraStrings.Begins(trimmt, "#"), 0, 1)

                    If (workingswith And diableedbychar) <> 0 Then
                        EV_RequestIntelligentList(CStr(e.KeyChar))
                    End If

                End If

            End If
            ' ":" lists every visible class and interface with no filter flags.
            If (CStr(e.KeyChar) = ":") Then
                Dim nc As Integer = ShowClassList(False, False, False, False)
                If (nc > 0) Then
                    EditorControl.ShowCompletion(TryCast(sender, SyntaxEdit))
                End If
            ElseIf (CStr(e.KeyChar) = " ") Then
                ' Tabs become spaces, and pos is the caret column plus one, so Left(linetext, pos
                ' - 1) is the text before the caret.
                Dim linetext As String = TextSource.Lines.Item(CF.Position.Y).Replace(vbTab, " ")

                Dim pos As Integer = CF.Position.X + 1
                prevword = EditorControl.getPrevWord()
                If UltraStrings.CompStr(prevword, "Import", "import", "IMPORT") Then
                    If (KeyPressProcessImport(Left(linetext, pos - 1), e.KeyChar)) > 0 Then
                        EditorControl.ShowCompletion(CF)
                    End If

                ElseIf UltraStrings.CompStr(prevword, "new", "New", "NEW") Then
                    ' After "new" abstract types and interfaces are hidden; after "extends" final
                    ' types are hidden; after "implements" classes and final or abstract types are
                    ' hidden, leaving interfaces.
                    Dim nc As Integer = ShowClassList(False, False, True, True)
                    If (nc > 0) Then
                        EditorControl.ShowCompletion(CF)
                    End If
                ElseIf UltraStrings.CompStr(prevword, "extends", "Extends", "EXTENDS") Then
                    Dim nc As Integer = ShowClassList(False, True, False, False)
                    If (nc > 0) Then
                        EditorControl.ShowCompletion(CF)
                    End If
                ElseIf UltraStrings.CompStr(prevword, "implements", "Implements", "IMPLEMENTS") Then
                    Dim nc As Integer = ShowClassList(True, True, True, False)
                    If (nc > 0) Then
                        EditorControl.ShowCompletion(CF)
                    End If
                End If

            ElseIf CStr(e.KeyChar) = "." Then
                Dim linetext As String = TextSource.Lines.Item(CF.Position.Y).Replace(vbTab, " ")
                Dim pos As Integer = CF.Position.X + 1
                prevword = EditorControl.getPrevWord()
                ' On an import line "." continues a module path; elsewhere the expression before
                ' the caret is resolved with StopOnType False and the first candidate's members
                ' are shown with offset 0.
                If UltraStrings.Begins(LTrim(linetext & " "), "import ") Then


                    If (KeyPressProcessImport(Left(linetext, pos - 1), e.KeyChar)) > 0 Then
                        EditorControl.ShowCompletion(CF)
                    End If
                Else
                    Dim kg As LinkedList(Of ElementRequest) = GetMemeberKeyword(linetext, CF.Position, False, True)

                    Dim Targetkeywordiste As ElementRequest = Nothing

                    If (kg IsNot Nothing) AndAlso (kg.Count > 0) Then

                        Targetkeywordiste = kg.First.Value

                    End If
                    If (Targetkeywordiste IsNot Nothing) Then
                        IntellipromptShowItem(Targetkeywordiste, 0)
                        Exit Sub
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Delegates to ScopeProvider, which returns resolution candidates for the expression
        ''' ending at TextPos; callers in this class use only the first entry.
        ''' </summary>
        Public Function GetMemeberKeyword(ByVal Text As String, ByVal TextPos As System.Drawing.Point, ByVal StopOnType As Boolean, ByVal UpdateStatus As Boolean) As LinkedList(Of ElementRequest)
            Return ScopeProvider.GetMemeberKeyword(Me, Text, TextPos, StopOnType, UpdateStatus)
        End Function

#Region "//Member items"

        ''' <summary>
        ''' Holds the overload list, display position and selected parameter that
        ''' Ev_DisplayParametersList turns into a parameter hint.
        ''' </summary>
        Public Property OverLoading() As OverLoadingProvider

        ''' <summary>
        ''' Fills CompletionList from the children of Provider.DataProvider and shows it when at
        ''' least one item was added; members of the "monkey.lang" module are never listed this way.
        ''' Classes, interfaces and reserved words are always eligible; functions, globals and
        ''' constants need a module, class or reserved-word request (constants also an interface),
        ''' while fields, locals, methods and parameters need a field, function, method, local,
        ''' global, parameter or reserved-word request. EV_RequestIntelligentList passes a
        ''' reserved-word request, which admits every kind.
        ''' </summary>
        Public Sub IntellipromptShowItem(ByVal Provider As ElementRequest, _
                                         Optional ByVal IntelligentOffset As Integer = 0)

            If (Provider.DataProvider Is Nothing) Then
                Exit Sub
            End If
            If Provider.DataProvider.Kind = eKeywordType.Module Then
                If Provider.DataProvider.ModulePath = "monkey.lang" Then
                    Exit Sub

                End If
            End If

            If (Provider Is Nothing) Then Exit Sub

            Dim Request As KeyWord = Provider.RequestedItem
            Dim IsArray As Boolean = Provider.ArrayPresent
            Dim Holder As KeyWord = Provider.DataProvider
            Dim Aa As Integer

            ' A fresh list replaces the shared CompletionList; FieldNames makes a property name
            ' appear once even when several method children carry it.
            CompletionList = New LinkedList(Of AutoListITem)
            Dim FieldNames As New HashSet(Of String)
            If (Holder IsNot Nothing) AndAlso (Holder.Children IsNot Nothing) Then

                For Each Child As KeyWord In Holder.Children
                    Dim NewCompletion As New AutoListITem

                    ' Non-public members are offered only when they are defined in this very file.
                    If (Not Child.Public) AndAlso (Not (Child.DefinitionFile = FileName)) Then
                        Continue For
                    End If
                    Select Case Child.Kind
                        Case eKeywordType.Class

                            NewCompletion.Text = Child.Shortname
                            NewCompletion.Image = AutolistImageIndex.Class

                            ' Module paths beginning with "$" are left out of the qualifier,
                            ' showing just the short name.
                            If Not String.IsNullOrEmpty(Child.ModulePath) AndAlso (Not (Child.ModulePath(0) = "$")) Then
                                NewCompletion.Description = _
                                     "Class " & Child.ModulePath & ".<b>" & Child.Shortname & "</b><br>"
                            Else
                                NewCompletion.Description = _
                                      "Class <b>" & Child.Shortname & "</b><br>"
                            End If


                            If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<font color=green><i>" & Child.Docs & "</i></font><br>"

                            If (Child.Abstract) Then
                                NewCompletion.Description &= "Abstract "
                            End If
                            If (Child.ExtendsClass IsNot Nothing) AndAlso (Child.ExtendsClass.Count > 0) Then
                                NewCompletion.Description &= "Extends " & Child.ExtensionStringList() & " "
                            End If
                            If (Child.Final) Then NewCompletion.Description &= "Final"

                            If (Not NewCompletion.Description = "") Then NewCompletion.Description &= " "

                            CompletionList.AddLast(NewCompletion)
                            Aa += 1
                        Case eKeywordType.Interface
                            NewCompletion.Text = Child.Shortname
                            NewCompletion.Image = AutolistImageIndex.Interface

                            If Not String.IsNullOrEmpty(Child.ModulePath) AndAlso (Not (Child.ModulePath(0) = "$")) Then
                                NewCompletion.Description = _
                                     "Interface " & Child.ModulePath & ".<b>" & Child.Shortname & "</b><br>"
                            Else
                                NewCompletion.Description = _
                                      "Interface <b>" & Child.Shortname & "</b><br>"
                            End If


                            If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<font color=green><i>" & Child.Docs & "</i></font><br>"
                            If (Not NewCompletion.Description = "") Then NewCompletion.Description &= " "

                            If (Child.ExtendsClass IsNot Nothing) AndAlso (Child.ExtendsClass.Count > 0) Then
                                NewCompletion.Description &= "Extends " & Child.ExtensionStringList() & " "
                            End If

                            CompletionList.AddLast(NewCompletion)
                            Aa += 1

                        Case eKeywordType.Function

                            Select Case Request.Kind

                                Case eKeywordType.ResWord, eKeywordType.Module, eKeywordType.Class
                                    NewCompletion.Text = Child.Shortname
                                    NewCompletion.Image = AutolistImageIndex.Function

                                    NewCompletion.Description = "Function <b>" & Child.Shortname & "</b><br>" & Child.Declaration


                                    If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<br><font color=green><i>" & Child.Docs & "</i></font>"


                                    CompletionList.AddLast(NewCompletion)
                                    Aa += 1

                            End Select


                        Case eKeywordType.Const

                            Select Case Request.Kind
                                Case eKeywordType.Module, eKeywordType.Class, eKeywordType.ResWord, eKeywordType.Interface
                                    NewCompletion.Text = Child.Shortname
                                    NewCompletion.Image = AutolistImageIndex.Const

                                    NewCompletion.Description = "Const <b>" & Child.Shortname & "</b><br>"

                                    If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<font color=green><i>" & Child.Docs & "</i></font>"
                                    CompletionList.AddLast(NewCompletion)
                                    Aa += 1

                            End Select

                        Case eKeywordType.Field

                            Select Case Request.Kind
                                Case eKeywordType.Field, eKeywordType.Function, eKeywordType.Method,
                                        eKeywordType.Local, eKeywordType.Global, eKeywordType.Parameter,
                                        eKeywordType.ResWord

                                    NewCompletion.Text = Child.Shortname
                                    NewCompletion.Image = AutolistImageIndex.Field


                                    NewCompletion.Description = "Field <b>" & Child.Shortname & "</b><br>" & Child.Declaration


                                    If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<br><font color=green><i>" & Child.Docs & "</i></font>"
                                    ' "self" and "super" are never offered as fields.
                                    If (Not UltraStrings.StrEquals(NewCompletion.Text, "self")) AndAlso (Not UltraStrings.StrEquals(NewCompletion.Text, "super")) Then
                                        CompletionList.AddLast(NewCompletion)
                                        Aa += 1
                                    End If


                            End Select

                        Case eKeywordType.Global

                            Select Case Request.Kind
                                Case eKeywordType.Module, eKeywordType.Class, eKeywordType.ResWord

                                    NewCompletion.Text = Child.Shortname
                                    NewCompletion.Image = AutolistImageIndex.Global

                                    NewCompletion.Description = "Global <b>" & Child.Shortname & "</b><br>" & Child.Declaration


                                    If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<br><font color=green><i>" & Child.Docs & "</i></font>"


                                    CompletionList.AddLast(NewCompletion)
                                    Aa += 1

                            End Select

                        Case eKeywordType.Local

                            Select Case Request.Kind
                                Case eKeywordType.Field, eKeywordType.Function, eKeywordType.Method,
                                        eKeywordType.Local, eKeywordType.Global, eKeywordType.Parameter,
                                        eKeywordType.ResWord

                                    NewCompletion.Text = Child.Shortname
                                    NewCompletion.Image = AutolistImageIndex.Local


                                    NewCompletion.Description = "Local <b>" & Child.Shortname & "</b><br>" & Child.Declaration

                                    If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<br><font color=green><i>" & Child.Docs & "</i></font>"
                                    CompletionList.AddLast(NewCompletion)
                                    Aa += 1

                            End Select

                        Case eKeywordType.Method

                            Select Case Request.Kind
                                Case eKeywordType.Field, eKeywordType.Function, eKeywordType.Method,
                                        eKeywordType.Local, eKeywordType.Global, eKeywordType.Parameter,
                                        eKeywordType.ResWord

                                    NewCompletion.Text = Child.Shortname

                                    ' The first property child seen with a name supplies the
                                    ' entry; later ones with the same name are skipped.
                                    If Child.Property Then
                                        If (FieldNames.Contains(Child.Shortname)) Then Continue For
                                        NewCompletion.Image = AutolistImageIndex.Property
                                        NewCompletion.Description = "Property <b>" & Child.Shortname & "</b><br>"
                                        FieldNames.Add(Child.Shortname)
                                    Else
                                        NewCompletion.Image = AutolistImageIndex.Method
                                        NewCompletion.Description = "Method <b>" & Child.Shortname & "</b><br>"
                                    End If

                                    NewCompletion.Description &= Child.Declaration

                                    If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<br><font color=green><i>" & Child.Docs & "</i></font>"

                                    CompletionList.AddLast(NewCompletion)
                                    Aa += 1

                            End Select

                        Case eKeywordType.Parameter

                            Select Case Request.Kind
                                Case eKeywordType.Field, eKeywordType.Function, eKeywordType.Method,
                                        eKeywordType.Local, eKeywordType.Global, eKeywordType.Parameter,
                                        eKeywordType.ResWord

                                    NewCompletion.Text = Child.Shortname
                                    NewCompletion.Image = AutolistImageIndex.Local
                                    NewCompletion.Description = "Parameter <b>" & Child.Shortname & "</b><br>" & Child.Declaration


                                    If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<br><font color=green><i>" & Child.Docs & "</i></font>"

                                    CompletionList.AddLast(NewCompletion)
                                    Aa += 1


                            End Select
                        Case eKeywordType.ResWord

                            NewCompletion.Text = Child.Shortname
                            NewCompletion.Image = AutolistImageIndex.Module
                            NewCompletion.Description = "Monkey reserved word"

                            If (Not (Child.Docs = "")) Then NewCompletion.Description &= "<br><font color=green><i>" & Child.Docs & "</i></font>"

                            CompletionList.AddLast(NewCompletion)
                            Aa += 1

                    End Select

                    ' Non-public entries get an italic "Private" prefix, and every description is
                    ' wrapped in a black font tag.
                    If (Not (NewCompletion Is Nothing)) Then

                        If (Not Child.Public) Then NewCompletion.Description = "<i>Private </i>" & NewCompletion.Description
                        NewCompletion.Description = "<font color=black>" & NewCompletion.Description & "</font>"
                    End If


                Next
            End If

            ' The offset (the word length plus one from EV_RequestIntelligentList, 0 after a ".")
            ' goes to the editor control; the background parser is suspended while the list is
            ' open and CloseautoList resumes it.
            If (Aa > 0) Then

                EditorControl.intelligentoffset = IntelligentOffset
                SuspendThreadParser()
                EditorControl.ShowCompletion(EditorControl.Codigo2)
            End If

        End Sub

        ''' <summary>
        ''' Set while the parser is suspended, so ResumeThreadParser restores the options only once
        ''' per suspension.
        ''' </summary>
        Private PreviouslybBlocked As Boolean

        ''' <summary>
        ''' Strips outlining and multi-core parsing from the lexer while a completion list is open;
        ''' ResetLexer later rebuilds both from preferences.
        ''' </summary>
        Public Sub SuspendThreadParser()
            PreviouslybBlocked = True
            MnkLexer.Options = (MnkLexer.Options And (Not SyntaxOptions.Outline) And (Not SyntaxOptions.UseCores))
        End Sub

        Public Sub ResumeThreadParser()
            If (PreviouslybBlocked) Then
                PreviouslybBlocked = False
                ResetLexer()
            End If
        End Sub

#End Region

#Region "Intelliprompt checks (Class, modules, imports, etc)"

        ''' <summary>
        ''' Tri-state caches of preferences, where Null means not yet read; ResetLexer sets them
        ''' back to Null.
        ''' </summary>
        Private _AdvancedColoring As NullableBool


        Private _SyncAdvancedColoring As NullableBool
        Private _HiliteCurrentWord As NullableBool

        ''' <summary>
        ''' Rebuilds CompletionList with type names and returns how many classes and interfaces were
        ''' added. The generic parameters of the class at scope index 1 come first, then each module
        ''' in scope adds its name, unless it starts with "$", and its classes and interfaces
        ''' filtered by the four Ignore flags. The monkey.lang names object, array, string, int,
        ''' float, void and bool, in all-lower or all-upper spelling, are left out. Generics and
        ''' module entries are not counted, so 0 can come back with a non-empty list.
        ''' </summary>
        Private Function ShowClassList(ByVal IgnoreClasses As Boolean,
                                       ByVal IgnoreFinal As Boolean,
                                       ByVal IgnoreAbstract As Boolean,
                                       ByVal IgnoreInterfaces As Boolean) As Integer

            If (CompletionList Is Nothing) Then
                CompletionList = New LinkedList(Of AutoListITem)
            End If
            CompletionList.Clear()


            Dim TotalModulesScope As Dictionary(Of String, KeyWord) = ScopeProvider.GetModulesScope(DocKeywords, Nothing)

            Dim TotalClasss As Integer = 0


            Dim GenricScope As KeyWord() = ScopeProvider.GetLocalScope(Me, TextSource.Position)

            If (GenricScope IsNot Nothing) AndAlso (GenricScope.Length > 1) Then
                Dim Scope As KeyWord = GenricScope(1)
                If (Scope IsNot Nothing) AndAlso (Scope.Kind = eKeywordType.Class) AndAlso (Scope.Generics IsNot Nothing) AndAlso (Scope.Generics.Length > 0) Then

                    For Each generic As String In Scope.Generics
                        Dim NewCompletion As New AutoListITem

                        NewCompletion.Text = generic
                        NewCompletion.Image = AutolistImageIndex.Local
                        NewCompletion.Description = "Generic defined in class <b>" & Scope.Shortname & "</b><br>"
                        CompletionList.AddLast(NewCompletion)

                    Next
                End If
            End If
            If (TotalModulesScope Is Nothing) OrElse (TotalModulesScope.Values Is Nothing) Then
                Return 0
            End If


            For Each TheModule As KeyWord In TotalModulesScope.Values
                If (TheModule.Kind = eKeywordType.Module) Then
                    If (TheModule.Kind = eKeywordType.Module) And (Not (TheModule.Shortname(0) = "$")) Then
                        Dim NewCompletion As New AutoListITem
                        NewCompletion.Text = TheModule.Shortname
                        NewCompletion.Image = AutolistImageIndex.Module
                        NewCompletion.Description = "Module <b>" & TheModule.ModulePath
                        If Not (TheModule.Docs Is Nothing) AndAlso Not (TheModule.Docs = "") Then
                            NewCompletion.Description = "Module <b>" & TheModule.ModulePath & "</b><br>" & "<font color=green><i>" & TheModule.Docs & "</i></font>"
                        End If

                        CompletionList.AddLast(NewCompletion)

                    End If
                End If

                If (TheModule IsNot Nothing) AndAlso ((TheModule.Children IsNot Nothing)) AndAlso ((TheModule.Children IsNot Nothing)) Then
                    Dim NewCompletion As New AutoListITem
                    NewCompletion.Text = TheModule.Shortname
                    If (TheModule.Kind = eKeywordType.Module) Then
                        NewCompletion.Image = AutolistImageIndex.Module
                        NewCompletion.Description = "Module <b>" & TheModule.ModulePath
                        If Not (TheModule.Docs Is Nothing) AndAlso Not (TheModule.Docs = "") Then
                            NewCompletion.Description &= "</b><font color=green><i>" & TheModule.Docs & "</i></font>"
                        End If
                    ElseIf (TheModule.Kind = eKeywordType.Class) Then
                        NewCompletion.Image = AutolistImageIndex.Class
                        NewCompletion.Description = "<font color=green><i>Built-in data type <b>" & TheModule.Shortname & "</b></i></font><br>" & TheModule.Docs
                    End If


                    For Each Child As KeyWord In TheModule.Children
                        If (Child.Kind = eKeywordType.Class) Or (Child.Kind = eKeywordType.Interface) Then
                            Dim CNew As New AutoListITem
                            CNew.Text = Child.Shortname
                            If (Child.Kind = eKeywordType.Class) Then
                                CNew.Image = AutolistImageIndex.Class
                                If Not String.IsNullOrEmpty(Child.ModulePath) AndAlso (Not (Child.ModulePath(0) = "$")) Then

                                    CNew.Description = "Class " & Child.ModulePath & ".<b>" & Child.Shortname & "</b><br>"
                                Else
                                    CNew.Description = "Class <b>" & Child.Shortname & "</b><br>"
                                End If
                            Else
                                CNew.Image = AutolistImageIndex.Interface
                                If Not String.IsNullOrEmpty(Child.ModulePath) AndAlso (Not (Child.ModulePath(0) = "$")) Then

                                    CNew.Description = "Interface " & Child.ModulePath & ".<b>" & Child.Shortname & "</b><br>"
                                Else
                                    CNew.Description = "Interface <b>" & Child.Shortname & "</b><br>"
                                End If
                            End If

                            If (Child.Abstract) Then
                                CNew.Description &= "Abstract "
                            End If

                            If (Child.ExtendsClass IsNot Nothing) AndAlso (Child.ExtendsClass.Count > 0) Then
                                CNew.Description &= "Extends " & Child.ExtensionStringList() & " "
                            End If

                            ' istr marks the built-in monkey.lang types, matched only in all-lower
                            ' or all-upper spelling.
                            Dim istr As Boolean = False
                            If (TheModule.ModulePath = "monkey.lang") Then
                                If (Child.Shortname = "OBJECT") Or (Child.Shortname = "object") Or (Child.Shortname = "ARRAY") Or (Child.Shortname = "array") Or (Child.Shortname = "STRING") Or (Child.Shortname = "string") Then
                                    istr = True
                                End If
                                If (Child.Shortname = "int") Or (Child.Shortname = "INT") Or (Child.Shortname = "float") Or (Child.Shortname = "FLOAT") Or (Child.Shortname = "void") Or (Child.Shortname = "VOID") Or (Child.Shortname = "bool") Or (Child.Shortname = "BOOL") Then
                                    istr = True
                                End If
                            End If

                            If (Child.Final) Then CNew.Description &= "Final "

                            If (Child.Docs <> "") Then CNew.Description &= "<br><font color=green><i>" & Child.Docs & "</i></font>"

                            ' Filters run after the description is built; each matching Ignore
                            ' flag hides the type on its own.
                            If (Child.Final) AndAlso (IgnoreFinal) Then Continue For
                            If (Child.Abstract) AndAlso (IgnoreAbstract) Then Continue For
                            If (Child.Kind = eKeywordType.Interface) AndAlso (IgnoreInterfaces) Then Continue For
                            If (Child.Kind = eKeywordType.Class) AndAlso (IgnoreClasses) Then Continue For


                            If (Not (istr)) AndAlso (Not (CNew Is Nothing)) Then
                                CompletionList.AddLast(CNew)
                                TotalClasss += 1
                            End If


                        End If
                    Next
                End If
            Next
            Return TotalClasss

        End Function

        ''' <summary>
        ''' Lists the next module path segment for an import line and returns how many entries were
        ''' added. Str is the line up to the caret; after trimming, Mid from 8 drops "import " (7
        ''' characters). Candidates are the framework modules plus the trees of other documents in
        ''' the same solution project, and modules already in this document's scope are excluded.
        ''' Typing "." after "import a" gives prefix "a.", and module path "a.b.c" yields "b": Mid
        ''' from position 3 gives "b.c", cut at the next dot.
        ''' </summary>
        Public Function KeyPressProcessImport(ByVal Str As String, ByVal AdditionalChar As Char) As Integer
            If (Str Is Nothing) Then Return 0
            Str = LTrim(Str)
            Dim ShortStr As String = Mid(Str, 8)


            If (CompletionList Is Nothing) Then 'Jamas va a pasar, pero por si aca
                CompletionList = New LinkedList(Of AutoListITem)
            End If
            CompletionList.Clear()

            Dim Ips As Integer = 0

            ' h maps each listed text to its item so modules sharing a segment merge into one
            ' entry; his holds the module paths already in scope.
            Dim h As New Hashtable
            Dim his As Hashtable = New Hashtable

            If DocKeywords Is Nothing Then Return 0
            Dim TotalModulesScope As Dictionary(Of String, KeyWord) = ScopeProvider.GetModulesScope(DocKeywords, Nothing)

            For Each Module1 As KeyWord In TotalModulesScope.Values
                If (Module1.ModulePath IsNot Nothing AndAlso Not his.Contains(Module1.ModulePath)) Then his.Add(Module1.ModulePath, Module1.ModulePath)
            Next

            Dim Parcial As String = ShortStr

            ' With nothing typed after "import" the prefix stays empty and matches every module,
            ' each showing its first segment.
            If Parcial.Length > 0 Then Parcial = Parcial & AdditionalChar

            Dim tempMonkeyKeyWord As New KeyWord
            tempMonkeyKeyWord.Children = New List(Of KeyWord)
            ' Starts from a copy of the framework's module list, so adding project trees below
            ' leaves the framework list untouched.
            If (MonkModsFramework.Framework.Children IsNot Nothing) Then
                For Each daKeyWord As KeyWord In MonkModsFramework.Framework.Children
                    tempMonkeyKeyWord.Children.Add(daKeyWord)
                Next
            End If

            If (DocCollection.Files IsNot Nothing) Then
                For Each daFileLanguage As BaseLanguage In DocCollection.Files


                    Dim daMonkeyLanguage As MonkeyLanguage = TryCast(daFileLanguage, MonkeyLanguage)
                    ' Another document counts only when neither it nor this one is standalone and
                    ' both map to the same main file of the loaded solution.
                    If (daMonkeyLanguage IsNot Nothing) AndAlso (Not daMonkeyLanguage.IsStandAlone And Not IsStandAlone And Not daMonkeyLanguage Is Me) Then
                        If (StartUp.Padre.DCSolutionExplorer.SolutionLoaded) Then
                            If (daMonkeyLanguage.DocKeywords IsNot Nothing) AndAlso StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(daMonkeyLanguage.FileName) = StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(FileName) Then
                                tempMonkeyKeyWord.Children.Add(daMonkeyLanguage.DocKeywords)
                            End If
                        Else
                            IOUtils.Msg("Found data inconsitent jungle status. Solution is not loaded, but some files are marked as part of the current solution. Please, reload jungle ide and report this bug explaining as detailed as possible how you managed to produce it.")
                        End If
                    End If
                Next
            Else
                IOUtils.Msg("Error in internal structure. Documents collection has been destroyed. Please restart Jungle Ide.")
            End If
            For Each Module1 As KeyWord In tempMonkeyKeyWord.Children

                If (Module1.Kind = eKeywordType.Module) AndAlso (UltraStrings.Begins(Module1.ModulePath, Parcial)) Then
                    Dim NewCompletion As New AutoListITem
                    If (ShortStr.Length > 0) Then
                        NewCompletion.Text = Mid(Module1.ModulePath, Len(ShortStr) + 2)
                    Else
                        NewCompletion.Text = Module1.ModulePath
                    End If

                    If (InStr(NewCompletion.Text, ".") > 0) Then


                        NewCompletion.Text = Left(NewCompletion.Text, InStr(NewCompletion.Text, ".") - 1)

                    End If

                    NewCompletion.Image = AutolistImageIndex.Module
                    NewCompletion.Description = "<font color=black>Module " & Module1.ModulePath & "</font>"

                    If Not Module1.Docs Is Nothing AndAlso Not (Module1.Docs = "") Then
                        NewCompletion.Description = "<font color=black>Module " & Module1.ModulePath & "</font><br>" & "<font color=green>" & Module1.Docs & "</font><br>"
                    End If

                    ' A new non-empty segment is added once; a repeated one puts its description
                    ' in front of the existing item's text until that reaches 1024 characters,
                    ' after which a single "and more..." note is appended.
                    If (Not (NewCompletion.Text = "" OrElse h.ContainsKey(NewCompletion.Text))) And Not (his.ContainsKey(Module1.ModulePath)) Then


                        h.Add(NewCompletion.Text, NewCompletion)


                        CompletionList.AddLast(NewCompletion)
                        Ips += 1
                    ElseIf (Not (NewCompletion.Text = "" OrElse Not h.ContainsKey(NewCompletion.Text))) And Not (his.ContainsKey(Module1.ModulePath)) Then
                        Dim OldRef As AutoListITem = TryCast(h(NewCompletion.Text), AutoListITem)
                        If (OldRef Is Nothing) Then Continue For
                        If (OldRef.Description.Length < 1024) Then
                            OldRef.Description = NewCompletion.Description & "<br>" & OldRef.Description
                        Else
                            If Not OldRef.Description.EndsWith("...</i>") Then
                                OldRef.Description &= "<br><br><i>and more...</i>"
                            End If
                        End If
                    End If


                End If


            Next
            Return Ips
        End Function

        ''' <summary>
        ''' Parsing on load makes DocKeywords available before any completion or highlight request.
        ''' </summary>
        Public Overrides Sub Ev_DocumentLoaded()
            MyBase.Ev_DocumentLoaded()
            InternalDefs()
        End Sub

#End Region

#End Region

#Region " Module Build "

        ''' <summary>
        ''' Saves, opens the console and starts the trans compiler on this file through a
        ''' connection. A "clean" build asks for confirmation and falls back to "run" when declined;
        ''' "bypass" only warns and stops. The arguments are "-&lt;mode&gt;
        ''' -config=&lt;configuration&gt; -target=&lt;target&gt;", the space-padded module path
        ''' option, then the quoted file name, e.g. -run -config=debug -target=T followed by two
        ''' spaces and "file" when no module path is set.
        ''' </summary>
        Friend Overrides Sub CompileAndRun()

            SaveMe("")
            StartUp.Padre.DCConsole.Open()

            Dim Configs As JungleSolutionExplorer.CompilerConfiguration = CompilerConfiguration
            If (UltraStrings.StrEquals(Configs.BuildMode, "clean")) Then
                If (MsgBox("Are you sure you want to make a 'clean' compilation?", _
                            MsgBoxStyle.Question + _
                            MsgBoxStyle.YesNo) = MsgBoxResult.No) Then
                    Try
                        CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(CompilerConfiguration.TargetName, CompilerConfiguration.Configuration, "run")
                    Catch
                    End Try

                End If
            ElseIf (UltraStrings.StrEquals(CompilerConfiguration.BuildMode, "bypass")) Then
                JungleTip.ShowTipMaybe("Bypassing compiler", "You've selected the 'ByPass' option on the compiler configuration. That mean compilation is dissabled. Select Build or Run or any other compiler configuration to be able to compile " & UltraStrings.GetShortFileName(FileName) & " again.", JIS.Prefs.Page("Tips").GetSetting("NotifyOnCompilerBypass"))
                StartUp.Padre.DCConsole.AppendConsoleWarining("Project file " & UltraStrings.GetShortFileName(FileName) & " was bypassed due compiler configuration. Set the build mode to something different than Bypass in order to compile this project as a standalone application.")
                Exit Sub
            End If
            Dim Params As String = ""

            Dim myModpathparam As String = GetModPathParameter()
            Params = "-" & CompilerConfiguration.BuildMode & " -config=" & CompilerConfiguration.Configuration & _
                     " -target=" & CompilerConfiguration.TargetName & myModpathparam & " """ & FileName & """"
            ' GetAConnection can return Nothing, in which case nothing is started.
            Dim Connection As JungleConnection = GetAConnection()

            If Connection Is Nothing Then Exit Sub

            ' Handlers are removed before being added so repeated builds on the same connection do
            ' not subscribe twice; removal failures are ignored.
            Try
                RemoveHandler Connection.NewOutputByte, AddressOf Ev_NewOutputByte
                RemoveHandler Connection.NewErrorByte, AddressOf Ev_NewErrorByte
                RemoveHandler Connection.EndOutput, AddressOf Ev_EndOutPut
                RemoveHandler Connection.ConnectionStarted, AddressOf ev_ConnectionStarted
                RemoveHandler Connection.RequestDebuger, AddressOf Ev_RequestDebuger
                RemoveHandler StartUp.Padre.DockingEngine.DockControlActivated, AddressOf Ev_DocControlActivated
            Catch

            End Try

            AddHandler Connection.NewOutputByte, AddressOf Ev_NewOutputByte
            AddHandler Connection.NewErrorByte, AddressOf Ev_NewErrorByte
            AddHandler Connection.EndOutput, AddressOf Ev_EndOutPut
            AddHandler Connection.ConnectionStarted, AddressOf ev_ConnectionStarted
            AddHandler Connection.RequestDebuger, AddressOf Ev_RequestDebuger
            AddHandler StartUp.Padre.DockingEngine.DockControlActivated, AddressOf Ev_DocControlActivated

            ' The third argument is a display string: the executable's short name followed by the
            ' arguments.
            Connection.CompileAndRun(GetTransFilename(), Params, UltraStrings.GetShortFileName(GetTransFilename()) & " " & Params)

        End Sub


        ''' <summary>
        ''' Activating a debugger panel brings its connection's console output to the front.
        ''' </summary>
        Public Sub Ev_DocControlActivated(ByVal sender As Object, ByVal e As DockControlEventArgs)
            Dim Monkeez As DebugFrontEnd = TryCast(e.DockControl, DebugFrontEnd)
            If Monkeez IsNot Nothing Then
                StartUp.Padre.DCConsole.BringConnectionToFront(Monkeez.Connection)

            End If

        End Sub

        ''' <summary>
        ''' Returns ' -modpath="F1;F2" ' (space-padded) when the AdditionalModFolder preference is
        ''' set, joining the framework's root module folders with ";", and just two spaces
        ''' otherwise. The static builder is shared by all calls and cleared each time.
        ''' </summary>
        Public Shared Function GetModPathParameter() As String

            Dim rslt As String = ""
            Dim bbb As String = JIS.Prefs.Page("Monkey").Value("AdditionalModFolder", "")
            If (bbb <> "") Then
                Static MDR As New StringBuilder
                MDR.Clear()
                Dim gotone As Boolean = False
                For Each FolderTi As String In MonkModsFramework.RootModuleFolders
                    If (gotone) Then MDR.Append(";")
                    MDR.Append(FolderTi)
                    gotone = True
                Next
                rslt = " -modpath=""" & MDR.ToString & """"
            End If

            Return " " & UltraStrings.MTrim(rslt) & " "

        End Function

        ''' <summary>
        ''' Prefers transcc_winnt.exe over trans_winnt.exe in the bin folder; returns an empty
        ''' string when neither exists.
        ''' </summary>
        Public Shared Function GetTransFilename() As String
            Dim MLoc As String = MonkeyLoader.MonkeyLocation()

            If IO.File.Exists(MLoc & "\bin\" & "transcc_winnt.exe") Then
                Return MLoc & "\bin\" & "transcc_winnt.exe"
            End If


            If IO.File.Exists(MLoc & "\bin\" & "trans_winnt.exe") Then
                Return MLoc & "\bin\" & "trans_winnt.exe"
            End If

            Return ""

        End Function

        ''' <summary>
        ''' Opens the debugger panel for a connection, or reports that none is associated when its
        ''' front end is not managed by the main docking engine.
        ''' </summary>
        Public Sub Ev_RequestDebuger(ByVal Sender As JungleConnection)
            Dim thedebugger As DebugFrontEnd = Me.Debuggers.GetDebugger(Sender)
            If (thedebugger.Manager IsNot StartUp.Padre.DockingEngine) Then

                MsgBox("There's no debug associated to this running connection")
            Else
                thedebugger.Open()
            End If
        End Sub

        ''' <summary>
        ''' Splits a chunk of standard output into lines ending at carriage return, dropping line
        ''' feeds, and appends each line to the connection's console. "ab" CR LF "cd" yields "ab" CR
        ''' and "cd": the CR stays on the first line and a trailing partial line is emitted as is. A
        ''' line starting with the runtime error prefix also goes to the runtime error display; Mid
        ''' from 23, the prefix length, keeps the prefix's last space before the message.
        ''' </summary>
        Public Sub Ev_NewOutputByte(ByVal Connection As JungleConnection, ByVal OutByte As String)
            Static EveryLine As New StringBuilder(1024)
            EveryLine.Clear()
            Dim linesread As New System.IO.StringReader(OutByte)


            While linesread.Peek <> -1

                Dim lineread As Boolean = False
                While (linesread.Peek <> -1) And (Not lineread)
                    Dim asci As Integer = linesread.Read
                    If (asci <> 10) Then EveryLine.Append(ChrW(asci))
                    If (asci = 13) Then lineread = True

                End While
                Dim LineText As String = EveryLine.ToString
                EveryLine.Clear()
                Connection.AddText(LineText, False)

                If (LineText.StartsWith("Monkey Runtime Error : ")) Then
                    Dim ThePart As String = Mid(LineText, ("Monkey Runtime Error : ").Length)
                    RuntimeError.RuntimeError(ThePart, "runtime error: " & UltraStrings.GetShortFileName(FileName))
                End If

            End While

        End Sub

        ''' <summary>
        ''' The debugger for the connection is dropped before the base class releases the
        ''' connection.
        ''' </summary>
        Public Overrides Sub RemoveConnection(ByVal Connection As JungleConnection)
            Debuggers.RemoveDebugger(Connection)
            MyBase.RemoveConnection(Connection)
        End Sub

        ''' <summary>
        ''' Each new run starts with a cleared debugger set to Running.
        ''' </summary>
        Public Sub ev_ConnectionStarted(ByVal connection As JungleConnection)
            Dim thedebugger As DebugFrontEnd = Me.Debuggers.GetDebugger(connection)
            thedebugger.Clear()
            thedebugger.GuiStatus = DebugFrontEnd.DebuggerGuiStatus.Running

        End Sub

        ''' <summary>
        ''' Handles standard error, which carries both warnings and debugger dumps. While a dump is
        ''' partial the chunk goes to NotifyDump, which returns the text left after it. Only an Idle
        ''' debugger splits text into CR-ended lines: a line starting with "{{~~" hands itself and
        ''' all remaining text to NotifyDump, and if the dump is still incomplete the method stops
        ''' so later chunks continue it; otherwise the returned remainder is scanned again. Other
        ''' non-empty lines become console warnings.
        ''' </summary>
        Public Sub Ev_NewErrorByte(ByVal Connection As JungleConnection, ByVal OutByte As String)
            Dim thedebugger As DebugFrontEnd = Me.Debuggers.GetDebugger(Connection)

            If (thedebugger.Status = MonkeyDebugStatus.PartialDump) Then

                OutByte = thedebugger.NotifyDump(OutByte)
            End If

            Dim EveryLine As New StringBuilder(1024)
            Dim linesread As New System.IO.StringReader(OutByte)
            If (thedebugger.Status = MonkeyDebugStatus.Idle) Then
                'Do not triguer output if debugger is receiving a dump.
                While linesread.Peek <> -1

                    Dim lineread As Boolean = False
                    While (linesread.Peek <> -1) And (Not lineread)
                        Dim asci As Integer = linesread.Read
                        If (asci <> 10) Then EveryLine.Append(ChrW(asci))
                        If (asci = 13) Then lineread = True

                    End While
                    Dim LineText As String = EveryLine.ToString
                    EveryLine.Clear()
                    If LineText.StartsWith("{{~~") Then

                        OutByte = thedebugger.NotifyDump(LineText & linesread.ReadToEnd)
                        linesread = New StringReader(OutByte)
                        If (thedebugger.Status = MonkeyDebugStatus.PartialDump) Then
                            Exit Sub
                        End If

                    Else
                        If LineText <> "" Then
                            Connection.AddWarning(LineText, False)
                        End If

                    End If

                End While
            End If
        End Sub

        ''' <summary>
        ''' Runs when the process ends: the debugger goes OffLine, and a non-zero exit code is
        ''' reported before the last output line is parsed as a compile error. A parsable error
        ''' moves the editor to its file and line and is shown in a popup or, with
        ''' PopUpCompileErrors off, in the console. Exit code 0 gets a completion note with the
        ''' current time.
        ''' </summary>
        Public Sub Ev_EndOutPut(ByVal Connection As JungleConnection)

            Dim thedebugger As DebugFrontEnd = Me.Debuggers.GetDebugger(Connection)
            thedebugger.GuiStatus = DebugFrontEnd.DebuggerGuiStatus.OffLine

            Dim Reader As TReader = Connection.Reader

            ' Without a reader there is no process to inspect, so only the debugger state changes.
            If (Reader Is Nothing) Then Exit Sub

            If (Reader.Process.ExitCode <> 0) Then

                Connection.AddError("Abnormal program termination.", False)
                Connection.AddText(" Exit code: " & CStr(Reader.Process.ExitCode))
                Dim ResultClear As String
                Dim LastLine As String
                Dim ColOfText As String

                ' Only the final line of the collected output is parsed for an error.
                ColOfText = Connection.OutputStringBuilder.ToString()

                Dim SR As StringReader = New StringReader(ColOfText)
                LastLine = ""
                While SR.Peek <> -1
                    LastLine = SR.ReadLine
                End While

                ResultClear = JumpToCompilationError(LastLine)
                If Not ResultClear = "" Then
                    If (CBool(JIS.Prefs.Page("Monkey").Value("PopUpCompileErrors", True))) Then
                        RuntimeError.RuntimeError(ResultClear, "Compilation error")
                    Else
                        Connection.AddError("ATTENTION: Compilation error reported by Trans: " & ResultClear)
                    End If
                End If

            Else
                Connection.AddWarning("Process ended with return code 0 at " & Now.ToString)
            End If


        End Sub

        ''' <summary>
        ''' Parses a compiler line shaped "path&lt;line&gt; : Error : message". For
        ''' "C:/p/f.monkey&lt;12&gt; : Error : bad" the 11-character marker "&gt; : Error :" is
        ''' found, the text before it is cut at its last "&lt;" giving C:\p\f.monkey once slashes
        ''' are flipped, Val reads 12 starting right after "&lt;", and the message is the trimmed
        ''' rest, "bad". Without the marker an empty ErrorDetails comes back.
        ''' </summary>
        Public Shared Function GetCompilationErrorDetails(ByVal Line As String) As ErrorDetails
            Dim DeclPos As Integer = InStr(Line, "> : Error :")
            Dim GetDetails As New ErrorDetails
            If (DeclPos > 0) Then
                Dim File As String
                Dim Temp As String = Left$(Line, DeclPos - 1)
                Dim IchPos As Integer
                Dim LastIResp As Integer = Temp.LastIndexOf("<")
                Temp = Left$(Temp, LastIResp)
                Dim Message As String = UltraStrings.MTrim(Mid$(Line, DeclPos + 11))
                File = Temp.Replace("/", "\")
                IchPos = CInt(Val(Mid$(Line, LastIResp + 2)))
                GetDetails.Description = Message
                GetDetails.Document = File
                GetDetails.Line = IchPos
            End If
            Return GetDetails
        End Function

        ''' <summary>
        ''' Jumps to the error's file at the reported line minus one (zero-based) and returns the
        ''' message; an empty document means nothing to jump to and an empty string is returned.
        ''' </summary>
        Public Shared Function JumpToCompilationError(ByVal Details As ErrorDetails) As String
            If Not Details.Document = "" Then
                StartUp.Padre.Jumps.JumpTo(Details.Document, New Point(0, Details.Line - 1), JumpManager.JumpPosition.Default, True)
                Return Details.Description

            End If
            Return ""
        End Function

        ''' <summary>
        ''' Form used by Ev_EndOutPut on the last output line.
        ''' </summary>
        Public Shared Function JumpToCompilationError(ByVal LastLine As String) As String
            Dim Details As ErrorDetails = GetCompilationErrorDetails(LastLine)
            Return JumpToCompilationError(Details)

        End Function

#End Region

#Region "Highlight"

        ''' <summary>
        ''' Entering a tab whose file differs from the last one entered by any Monkey document
        ''' (lastdoc is shared) drops this document's module scope and the caches of all Monkey
        ''' documents and reparses this one; highlighting is refreshed on every enter.
        ''' </summary>
        Friend Overrides Sub ev_TabbedDocumentEnter()
            MyBase.ev_TabbedDocumentEnter()

            If (DocKeywords IsNot Nothing) AndAlso Not (lastdoc = FileName) Then

                DocKeywords._ModulesScope = Nothing
                ClearCaches()
                InternalDefs()

            End If
            lastdoc = FileName
            GetHighLighting()
        End Sub

        ''' <summary>
        ''' Shared by all instances: the file name of the last Monkey document whose tab was
        ''' entered.
        ''' </summary>
        Private Shared lastdoc As String = ""

        ''' <summary>
        ''' Clears the cached data in the keyword tree of every loaded Monkey document.
        ''' </summary>
        Public Shared Sub ClearCaches()
            For Each docb As BaseLanguage In DocCollection.Files
                Dim MonkeDoc As MonkeyLanguage = TryCast(docb, MonkeyLanguage)

                If MonkeDoc Is Nothing Then Continue For
                If (MonkeDoc.DocKeywords IsNot Nothing) Then
                    MonkeDoc.DocKeywords.ClearCaches()
                End If
            Next

        End Sub

        ''' <summary>
        ''' Rebuilds the lexer's dynamic reserved words. With the Advancedcoloring preference on,
        ''' the list is only reset to the extra keywords, since EV_CustomDraw then colors
        ''' identifiers by resolving them. Otherwise, for a document with at least one import, the
        ''' names of all modules in scope, their top-level classes, functions, globals, constants
        ''' and interfaces, and this document's own are added once each; the extra keywords follow,
        ''' the lexer is updated and open views are refreshed.
        ''' </summary>
        Public Sub GetHighLighting()
            If CBool(JIS.Prefs.Page("Monkey").Value("Advancedcoloring", True)) Then


                If (Not (MnkLexer Is Nothing)) AndAlso (MnkLexer.dynamicReswords IsNot Nothing) Then
                    MnkLexer.dynamicReswords.Clear()
                End If
                LoadAdditionalKeywords()
                Exit Sub

            End If
            If DocKeywords Is Nothing Then Exit Sub
            If (DocKeywords.Imports Is Nothing) Then Exit Sub
            If (DocKeywords.Imports.Count = 0) Then Exit Sub

            Dim TotalImportedModules As Dictionary(Of String, KeyWord) = ScopeProvider.GetModulesScope(DocKeywords, Nothing)
            If (MnkLexer Is Nothing) Then Exit Sub
            If (MnkLexer IsNot Nothing) AndAlso (MnkLexer.dynamicReswords IsNot Nothing) Then
                MnkLexer.dynamicReswords.Clear()
            End If

            ' Contains guards each Add, so a name shared by several modules is registered once.
            For Each puto As KeyWord In TotalImportedModules.Values
                If (puto Is Nothing) Then
                    Continue For
                End If
                If Not MnkLexer.dynamicReswords.Contains(puto.Shortname) Then

                    MnkLexer.dynamicReswords.Add(puto.Shortname, puto.Shortname)
                End If

                If (puto.Children Is Nothing) Then Continue For
                For Each puto2 As KeyWord In puto.Children
                    If (puto2.Kind = eKeywordType.Class) Or (puto2.Kind = eKeywordType.Function) Or (puto2.Kind = eKeywordType.Global) Or (puto2.Kind = eKeywordType.Const) Or (puto2.Kind = eKeywordType.Global) Or (puto2.Kind = eKeywordType.Interface) Then
                        If (puto2.Shortname IsNot Nothing) AndAlso Not MnkLexer.dynamicReswords.Contains(puto2.Shortname) Then
                            MnkLexer.dynamicReswords.Add(puto2.Shortname, puto2.Shortname)
                        End If
                    End If
                Next
            Next
            If (DocKeywords IsNot Nothing) AndAlso DocKeywords.Children IsNot Nothing Then
                For Each puto3 As KeyWord In DocKeywords.Children
                    If (puto3.Kind = eKeywordType.Class) Or (puto3.Kind = eKeywordType.Function) Or (puto3.Kind = eKeywordType.Global) Or (puto3.Kind = eKeywordType.Const) Or (puto3.Kind = eKeywordType.Global) Or (puto3.Kind = eKeywordType.Interface) Then
                        If (puto3.Shortname IsNot Nothing) AndAlso Not MnkLexer.dynamicReswords.Contains(puto3.Shortname) Then
                            MnkLexer.dynamicReswords.Add(puto3.Shortname, puto3.Shortname)
                        End If

                    End If
                Next
            End If

            LoadAdditionalKeywords()
            MnkLexer.Update()

            If EditorOpen Then
                EditorControl.View1.Refresh()
                If EditorControl.View2.Visible Then EditorControl.View2.Refresh()
            End If

        End Sub

        Friend Overrides Sub ev_TabbedDocumentLeave()
            MyBase.ev_TabbedDocumentLeave()
        End Sub


        ''' <summary>
        ''' Resolves the identifier under the caret: the caret column is pushed right to the end of
        ''' the identifier and the line up to there is resolved. In "foo.bar(1)" with the caret at
        ''' column 5, inside "bar", two more word characters give end column 7 and the text
        ''' "foo.bar". Returns the first resolution or Nothing.
        ''' </summary>
        Private Function GetCurrentWordKW(ByVal StopOnType As Boolean) As ElementRequest

            Dim textis As String = TextSource.Lines(TextSource.Position.Y)
            Dim CurPos As Integer = TextSource.Position.X

            Dim a As Integer
            Dim offsets As Integer = 0
            For a = CurPos To textis.Length - 1

                Dim CurrentChar As Char = textis(a)
                Select Case CurrentChar
                    Case "A"c To "Z"c, "a"c To "z"c, "_"c, "0"c To "9"c

                    Case Else
                        Exit For
                End Select
                offsets += 1

            Next
            Dim GetExt As New Point(TextSource.Position.X + offsets, TextSource.Position.Y)

            textis = Left(TextSource.Lines(TextSource.Position.Y), GetExt.X)
            Dim r As LinkedList(Of ElementRequest) = GetMemeberKeyword(textis, GetExt, StopOnType, True)
            If (r IsNot Nothing) AndAlso (r.First IsNot Nothing) Then
                Return r.First.Value
            End If

            Return Nothing
        End Function


        ''' <summary>
        ''' Opens the file declaring the word under the caret, loading it when needed, reparses it,
        ''' and jumps to that declaration centered on screen, with the column taken from the first
        ''' occurrence of the short name in the line (InStr, 0 when not found).
        ''' </summary>
        Public Overrides Sub JumpToDefinition()

            Dim WordIs As ElementRequest = GetCurrentWordKW(True)

            If WordIs IsNot Nothing Then
                If WordIs.RequestedItem.DefinitionFile Is Nothing Then
                    StartUp.WriteInConsole("The definition file has been lost somewhere... time to debug!!", True)
                    Exit Sub
                End If

                Dim TargetFileIs As String = WordIs.RequestedItem.DefinitionFile
                Dim TargetFileDoc As BaseLanguage
                ' Files not yet open are loaded through DocCollection.
                If (Not DocCollection.IsFileLoaded(TargetFileIs)) Then
                    TargetFileDoc = DocCollection.LoadAFile(TargetFileIs, True)
                Else
                    TargetFileDoc = DocCollection.GetFileLoaded(WordIs.RequestedItem.DefinitionFile)
                End If
                If (TargetFileDoc Is Nothing) Then
                    StartUp.WriteInConsole("The target document can't be found: " & WordIs.RequestedItem.DefinitionFile, True)
                    Exit Sub
                End If
                TargetFileDoc.InternalDefs()


                ' DefinitionLine is 1-based; the text source and the jump use zero-based lines.
                Dim textline As String = TargetFileDoc.TextSource.Lines(WordIs.RequestedItem.DefinitionLine - 1)
                StartUp.Padre.Jumps.JumpTo(TargetFileDoc.FileName, New Point(InStr(textline, WordIs.RequestedItem.Shortname), WordIs.RequestedItem.DefinitionLine - 1), JumpManager.JumpPosition.Centered, True)
            Else
                StartUp.WriteInConsole("Could not find the declaration point.", True)
            End If
        End Sub

#End Region

#Region "AutoCompletion"

        ''' <summary>
        ''' Inserts closing lines for a block just opened, comparing the new line text with its old
        ''' text so only a newly typed opener triggers. Each CheckCompletion result is ORed in, and
        ''' terminators come from preferences. Method and Function are skipped when the last scope
        ''' entry at the caret is an interface, and lines containing "abstract" never complete them;
        ''' TRY adds a Catch line and End Try, SELECT also writes "Case " on the inner line, and IF
        ''' completes only when MonkeyDocParser.IsMultilineIf agrees. Returns False when completion
        ''' is off or no editor is open.
        ''' </summary>
        Friend Overrides Function PerformCompletionCheck(ByVal OldString As String, ByVal NewString As String) As Boolean
            If Not CBool(JIS.Prefs.Page("Monkey").Value("AUTOCOMPLETION", "True")) Then Return False
            Dim COS As Boolean = CBool(JIS.Prefs.Page("Monkey").Value("COMPLETEOLDSTYLE", "true"))

            If EditorOpen Then
                ' Scope chain at the caret line; only its last entry is checked.
                Dim ScopeLangKeywords() As KeyWord = ScopeProvider.GetLocalScope(DocKeywords, EditorControl.Codigo2.Position.Y)

                Dim OnInterface As Boolean = False
                If (ScopeLangKeywords.Length > 0) Then
                    If ScopeLangKeywords(UBound(ScopeLangKeywords)).Kind = eKeywordType.Interface Then OnInterface = True
                End If

                Dim AlreadyProcessed As Boolean = False
                Dim CompleteClass As String = JIS.Prefs.Page("Monkey").Value("CompleteClass", "End")
                Dim CompleteInterface As String = JIS.Prefs.Page("Monkey").Value("CompleteInterface", "End")
                Dim CompleteMethod As String = JIS.Prefs.Page("Monkey").Value("CompleteMethod", "End")
                Dim CompleteFunction As String = JIS.Prefs.Page("Monkey").Value("CompleteFunction", "End")
                Dim CompleteWhile As String = JIS.Prefs.Page("Monkey").Value("CompleteWhile", "Wend")
                Dim CompleteFor As String = JIS.Prefs.Page("Monkey").Value("CompleteFor", "Next")
                Dim CompleteSelect As String = JIS.Prefs.Page("Monkey").Value("CompleteSelect", "End")
                Dim CompleteIf As String = JIS.Prefs.Page("Monkey").Value("CompleteIf", "EndIf")
                Dim CompleteTry As String = JIS.Prefs.Page("Monkey").Value("CompleteTry", "End")

                AlreadyProcessed = CheckCompletion("CLASS", NewString, CompleteClass, OldString) Or AlreadyProcessed
                AlreadyProcessed = CheckCompletion("INTERFACE", NewString, CompleteInterface, OldString) Or AlreadyProcessed
                If Not OnInterface Then AlreadyProcessed = CheckCompletion("METHOD", NewString, CompleteMethod, "abstract", "", OldString) Or AlreadyProcessed
                If Not OnInterface Then AlreadyProcessed = CheckCompletion("FUNCTION", NewString, CompleteFunction, "abstract", "", OldString) Or AlreadyProcessed


                AlreadyProcessed = CheckCompletion("WHILE", NewString, CompleteWhile, OldString) Or AlreadyProcessed
                AlreadyProcessed = CheckCompletion("#REM", NewString, "#END", OldString) Or AlreadyProcessed
                AlreadyProcessed = CheckCompletion("FOR", NewString, CompleteFor, OldString) Or AlreadyProcessed
                ' Chr(1) splits the completion into two lines: a Catch line, then End Try.
                AlreadyProcessed = CheckCompletion("TRY", NewString, "Catch err:Throwable" & Chr(1) & "End Try", OldString) Or AlreadyProcessed
                ' SELECT passes Chr(1) as exception text and "Case " as the prompt written after
                ' the indentation.
                AlreadyProcessed = CheckCompletion("SELECT", NewString, CompleteSelect, Chr(1), "Case ", OldString) Or AlreadyProcessed

                Dim tmpstr As String = UltraStrings.MTrim(NewString)
                ' Only lines beginning with "if ", "if(" or "if[" are checked, and IsMultilineIf
                ' decides whether the If needs a closing line.
                If (UltraStrings.Begins(tmpstr, "if ") OrElse UltraStrings.Begins(tmpstr, "if(")) Or (UltraStrings.Begins(tmpstr, "if[")) Then
                    If MonkeyDocParser.IsMultilineIf(NewString) Then
                        AlreadyProcessed = CheckCompletion("IF", NewString, CompleteIf, OldString) Or AlreadyProcessed
                    End If
                End If

                Return AlreadyProcessed
            End If

        End Function

        ''' <summary>
        ''' Four-argument form: uses a fixed exception text and no first-line prompt.
        ''' </summary>
        Private Function CheckCompletion(ByVal Str As String, ByVal CurrentString As String, ByVal CompleteWord As String, ByVal OldString As String) As Boolean
            Return CheckCompletion(Str, CurrentString, CompleteWord, "!·$%&/()=?ºª\<>{}CONSTANTINOPLA", "", OldString)

        End Function

        ''' <summary>
        ''' Completes a block opener: when the trimmed line starts with Str followed by a space, "("
        ''' or "[", or equals Str, and the old line did not already start that way, and the line
        ''' does not contain Exception ignoring case, CompleteWord is inserted on new lines below
        ''' and an indented FirstPrompt at the restored caret. A Chr(1) in CompleteWord splits it
        ''' into two inserted lines. Str "while " becomes "WHILE" and is tried as "WHILE ", "WHILE("
        ''' and "WHILE[".
        ''' </summary>
        Private Function CheckCompletion(ByVal Str As String, ByVal aux As String, ByVal CompleteWord As String,
                                         ByVal Exception As String, ByVal FirstPrompt As String, ByVal OldString As String) As Boolean

            Dim TrimmedString As String
            Dim FoundThat As Boolean = False
            ' Static re-entrancy guard: a call made while another is in progress returns False at
            ' once.
            Static _blockcheckcompl As Boolean = False

            If (_blockcheckcompl) Then Return False
            _blockcheckcompl = True
            ' Runtime errors inside are skipped and execution continues with the next statement,
            ' so the guard is still released at the end.
            On Error Resume Next

            TrimmedString = UltraStrings.MTrim(aux)
            Str = UCase(RTrim(Str))

            ' IgnoreCompletion is a one-shot suppression: it is consumed and this check skipped.
            If (EditorControl.IgnoreCompletion) Then
                EditorControl.IgnoreCompletion = False
                _blockcheckcompl = False
                Return False
            End If

            ' WordIs(Check) is true when the trimmed new line, with a space appended, begins with
            ' Check, or equals Check when both are trimmed; in both cases the old line must not
            ' already begin with Check and the line must not contain Exception.
            Dim WordIs = Function(Check As String) _
             ((UltraStrings.Begins(TrimmedString & " ", Check)) AndAlso Not UltraStrings.Begins(UltraStrings.MTrim(OldString) & " ", Check) AndAlso (InStr(UCase(aux), UCase(Exception)) = 0)) OrElse _
             (UltraStrings.StrEquals(UltraStrings.MTrim(TrimmedString), UltraStrings.MTrim(Check)) AndAlso Not UltraStrings.Begins(UltraStrings.MTrim(OldString) & " ", Check) AndAlso (InStr(UCase(aux), UCase(Exception)) = 0))

            If (WordIs(Str & " ") Or WordIs(Str & "(") Or WordIs(Str & "[")) Then

                FoundThat = True

                ' The edit is wrapped in BeginUpdate and EndUpdate, and the caret saved beforehand
                ' goes back to its place before the indentation and prompt are inserted there.
                EditorControl.Codigo2.Source.BeginUpdate()

                Dim orp As New Point
                orp.X = EditorControl.Codigo2.Position.X
                orp.Y = EditorControl.Codigo2.Position.Y
                If InStr(CompleteWord, Chr(1)) > 0 Then
                    EditorControl.Codigo2.Source.NewLineBelow()
                    EditorControl.Codigo2.Source.Insert(Left(CompleteWord, InStr(CompleteWord, Chr(1)) - 1))
                    EditorControl.Codigo2.Source.NewLineBelow()
                    EditorControl.Codigo2.Source.Insert(Mid(CompleteWord, InStr(CompleteWord, Chr(1)) + 1))
                Else
                    EditorControl.Codigo2.Source.NewLineBelow()
                    EditorControl.Codigo2.Source.Insert(CompleteWord)

                End If

                EditorControl.Codigo2.Position = orp

                ' TABARESAPACES inserts as many spaces as the first tab stop instead of a tab
                ' character.
                If (CBool(JIS.Prefs.Page("Editor").Value("TABARESAPACES", "False"))) Then
                    EditorControl.Codigo2.Source.Insert(Space(EditorControl.Codigo2.Lines.TabStops(0)) & FirstPrompt)
                Else
                    EditorControl.Codigo2.Source.Insert(vbTab & FirstPrompt)
                End If
                EditorControl.Codigo2.Source.EndUpdate()

            End If
            _blockcheckcompl = False
            Return FoundThat

        End Function

#End Region

#Region "Valid targets"


        ''' <summary>
        ''' The target list lives on the shared framework, so all documents see the same targets.
        ''' </summary>
        Public Shared ReadOnly Property ValidTargets() As String()
            Get
                Return MonkModsFramework.Targets
            End Get
        End Property

        ''' <summary>
        ''' Runs the trans compiler with no arguments, waits until it exits and reads its standard
        ''' output for the "Valid targets:" line, whose rest (from position 15, after the
        ''' 14-character label) is split on spaces into the framework's target list. With SaveDB the
        ''' loader database is saved under a wait cursor, which is set only when no Invoke is
        ''' required. When no such line appears the list becomes the single DefaultTarget preference
        ''' and the user is told.
        ''' </summary>
        Public Shared Sub RefreshValidTargets(ByVal SaveDB As Boolean)

            Dim Proces As New Process()
            Proces.StartInfo.RedirectStandardError = True
            Proces.StartInfo.RedirectStandardOutput = True
            Proces.StartInfo.RedirectStandardInput = True
            Proces.StartInfo.UseShellExecute = False
            ' An empty path from GetTransFilename fails the existence test, so the refresh is
            ' skipped.
            Proces.StartInfo.FileName = GetTransFilename()
            Proces.StartInfo.CreateNoWindow = True

            If Not IO.File.Exists(Proces.StartInfo.FileName) Then Exit Sub
            Proces.Start()

            StartUp.WriteInConsole("", True)
            StartUp.WriteInConsole("Calling the Monkey Trans Compiler to get the list of supported targets...", True)

            ' Busy-waits until the process exits; its output is read only afterwards.
            Do

            Loop Until Proces.HasExited

            Dim trans_output As String = Proces.StandardOutput.ReadToEnd
            Dim stringreader As IO.StringReader = New System.IO.StringReader(trans_output)
            Dim Found As Boolean = False
            While (stringreader.Peek <> -1)
                Dim LinE As String = stringreader.ReadLine
                If (UltraStrings.Begins(LinE, "Valid targets:")) Then
                    StartUp.WriteInConsole(LinE, True)
                    LinE = UltraStrings.MTrim(Mid(LinE, 15))
                    Dim ValidTar() As String = UltraStrings.Parametrize(" "c, LinE, False, False)
                    MonkModsFramework.Targets = ValidTar
                    Found = True
                ElseIf (UltraStrings.Begins(LinE, "TRANS monkey compiler")) Then
                    StartUp.WriteInConsole(LinE, True)
                End If

            End While

            If Found Then
                Dim RestoreCursor As Cursor = StartUp.Padre.Cursor

                If Not StartUp.Padre.InvokeRequired Then
                    StartUp.Padre.Cursor = Cursors.WaitCursor
                End If
                If SaveDB Then MonkeyLoader.InvokeSaveMonkeyDB()
                If Not StartUp.Padre.InvokeRequired Then
                    StartUp.Padre.Cursor = RestoreCursor
                End If
                Exit Sub
            End If

            ' Writing through ValidTargets fills the framework array, since the property returns
            ' that same array.
            MonkModsFramework.Targets = New String(0) {}
            ValidTargets(0) = CStr(JIS.Prefs.Page("Monkey").Value("DefaultTarget", "Html5_Game"))

            MsgBox("Could not get the list of avaliable targets. Monkey is misconfigured or the Monkey compiler is failing to provide target availability information." & vbCr & "Jungle Ide has enabled the default compilation target, but it was unable to check for its viability with the Trans tool due to trans tool failing.")
            StartUp.WriteInConsole("Could not get the list of valid targets!", True)
            StartUp.WriteInConsole("", True)

        End Sub

        Public Overrides Sub EventRefreshAvailableTargets()
            MnuRefreshAvailableTargets.PerformActivate()
        End Sub

        ''' <summary>
        ''' Prepares the toolbar for a Monkey document: enables the compiler controls, fills the
        ''' targets (refreshing them once when unknown), the debug and release configurations and
        ''' the five build modes, and fills any empty part of this document's compiler
        ''' configuration. The default target is the DefaultTarget preference matched with StrEquals
        ''' against the list, taking the list's spelling, else the first listed target; an empty
        ''' configuration becomes "debug" and an empty build mode "run".
        ''' </summary>
        Public Overrides Sub OrganizeCompiler()

            StartUp.Padre.ButBuildAndRun.Enabled = True

            StartUp.Padre.CmbTarget.Enabled = True
            StartUp.Padre.CmbTarget.Items.Clear()
            StartUp.Padre.CmbConfiguration.Enabled = True
            StartUp.Padre.CmbConfiguration.Items.Clear()
            StartUp.Padre.CmbBuildMode.Items.Clear()
            StartUp.Padre.CmbBuildMode.Enabled = True
            StartUp.Padre.ButRefreshTargets.Enabled = True

            ' A refresh runs only when no list exists yet; if it still yields none, a one-entry
            ' list with the default target is installed.
            If ValidTargets Is Nothing Then
                RefreshValidTargets(True)
            End If


            If ValidTargets Is Nothing Then
                IOUtils.Msg("Unable to dermine available Monkey targets")

                MonkModsFramework.Targets = New String(0) {}
                ValidTargets(0) = CStr(JIS.Prefs.Page("Monkey").Value("DefaultTarget", "Html5_Game"))
            End If


            StartUp.Padre.CmbTarget.Items.Clear()

            If ValidTargets IsNot Nothing Then
                For Each TR As String In ValidTargets
                    StartUp.Padre.CmbTarget.Items.Add(TR)
                Next
            End If

            StartUp.Padre.CmbConfiguration.Items.Add("debug")
            StartUp.Padre.CmbConfiguration.Items.Add("release")

            StartUp.Padre.CmbBuildMode.Items.Add("update")
            StartUp.Padre.CmbBuildMode.Items.Add("build")
            StartUp.Padre.CmbBuildMode.Items.Add("run")
            StartUp.Padre.CmbBuildMode.Items.Add("clean")
            StartUp.Padre.CmbBuildMode.Items.Add("bypass")

            Dim DefaultTarget As String = CStr(JIS.Prefs.Page("Monkey").Value("DefaultTarget", "html5_Game"))
            Dim MatchesTarget As Boolean = False
            For Each Targetx As String In ValidTargets
                If UltraStrings.StrEquals(DefaultTarget, Targetx) Then
                    DefaultTarget = Targetx
                    MatchesTarget = True
                    Exit For
                End If
            Next
            If (Not MatchesTarget) And ValidTargets.Length > 0 Then
                DefaultTarget = ValidTargets(0)
            End If

            ' Each empty field is filled by a new configuration object that keeps the other two
            ' fields.
            If CompilerConfiguration.TargetName = "" Then
                CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(DefaultTarget, CompilerConfiguration.Configuration, CompilerConfiguration.BuildMode)
            End If
            If CompilerConfiguration.Configuration = "" Then
                CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(CompilerConfiguration.TargetName, "debug", CompilerConfiguration.BuildMode)
            End If

            If CompilerConfiguration.BuildMode = "" Then
                CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(CompilerConfiguration.TargetName, CompilerConfiguration.Configuration, "run")
            End If


            ' Combo texts are written only while the target combo is not disposed.
            If Not StartUp.Padre.CmbTarget.ComboBox.IsDisposed Then

                StartUp.Padre.CmbTarget.ComboBox.Text = CompilerConfiguration.TargetName
                StartUp.Padre.CmbBuildMode.ComboBox.Text = CompilerConfiguration.BuildMode
                StartUp.Padre.CmbConfiguration.ComboBox.Text = CompilerConfiguration.Configuration
            End If

        End Sub

#End Region

#Region "Intelli Prompt - member items (variables, functions in classes etc)"

        ''' <summary>
        ''' Opens the general completion list for the word being typed. It scans left from the caret
        ''' to collect the identifier before it; CurrentChar usually ends as the character just left
        ''' of that identifier. After a ".", the expression before the dot is resolved and its
        ''' members shown. Otherwise a synthetic request (provider kind Function, requested kind
        ''' ResWord) collects names starting with the word plus AddString from the class generics,
        ''' the local scopes, every other module tree in scope and, with CompleteKeywords, the
        ''' reserved words.
        ''' </summary>
        Public Overrides Sub EV_RequestIntelligentList(ByVal AddString As String)

            MyBase.EV_RequestIntelligentList(AddString)

            Dim LexerBla As MonkeyParser = TryCast(Lexer, MonkeyParser)
            Dim CurrentLine As String = EditorControl.Codigo2.Source.Lines(EditorControl.Codigo2.Source.Position.Y)
            Dim WordIs As String = ""
            Dim index As Integer = 0

            Dim CurrentChar As Char
            ' Mid is 1-based, so index X reads the character just before the caret; non-word
            ' characters are skipped until a word character is met, and the first one after the
            ' word ends the scan.
            For index = EditorControl.Codigo2.Position.X To 1 Step -1
                CurrentChar = CChar(Mid(CurrentLine, index, 1))

                Select Case CurrentChar
                    Case "A"c To "Z"c, "a"c To "z"c, "0"c To "9"c, "_"c
                        WordIs = CStr(CurrentChar) & WordIs
                        Continue For

                    Case Else
                        If WordIs <> "" Then
                            Exit For
                        End If

                End Select

            Next

            If WordIs = "" Then Exit Sub

            WordIs = WordIs

            Static CurrenthopeLine As Integer = -1
            Static _redomodulesope As Integer = -1
            CurrenthopeLine = EditorControl.Codigo2.Position.Y
            ' For "obj.na" with the caret after "na", the word is "na" and the scan stops on ".",
            ' so the expression is resolved at column 6 - 2 - 1 = 3, the end of "obj", and the
            ' list offset is 3.
            If CurrentChar = "." Then
                'Find the parent
                Dim Reqk As System.Collections.Generic.LinkedList(Of ElementRequest) = GetMemeberKeyword(CurrentLine, New Point(EditorControl.Codigo2.Position.X - Len(WordIs) - 1, EditorControl.Codigo2.Position.Y), False, True)
                Dim RequestIs As ElementRequest = Nothing
                If (Reqk IsNot Nothing) AndAlso (Reqk.Count > 0) Then
                    RequestIs = Reqk.First.Value

                End If
                If Not RequestIs Is Nothing Then

                    IntellipromptShowItem(RequestIs, Len(WordIs) + 1)
                End If
                Exit Sub
            Else

                ' These locals are Static and keep their values between calls; both are reassigned
                ' before use.
                Static LocalScope As KeyWord()
                Static lastcreatedKW As KeyWord
                LocalScope = ScopeProvider.GetLocalScope(DocKeywords, EditorControl.Codigo2.Position.Y)
                Dim RequestIs As ElementRequest = New ElementRequest

                RequestIs.ArrayPresent = False
                RequestIs.DataProvider = New KeyWord
                RequestIs.DataProvider.Children = New List(Of KeyWord)
                RequestIs.RequestedItem = New KeyWord
                RequestIs.RequestedItem.Children = New List(Of KeyWord)

                RequestIs.DataProvider.Kind = eKeywordType.Function
                RequestIs.RequestedItem.Kind = eKeywordType.ResWord

                ' AddString is the character being typed, not yet in the line, so matching uses
                ' the word plus that character: "Pri" with "n" matches names beginning "Prin".
                Dim WordIsP As String = WordIs & AddString

                'Search for generic types at class scope

                Dim GenricScope As KeyWord() = LocalScope

                ' Generic parameters of the class at scope index 1 are offered as clones of the
                ' class keyword carrying the generic's name.
                If (GenricScope IsNot Nothing) AndAlso (GenricScope.Length > 1) Then
                    Dim Scope As KeyWord = GenricScope(1)
                    If (Scope IsNot Nothing) AndAlso (Scope.Kind = eKeywordType.Class) AndAlso (Scope.Generics IsNot Nothing) AndAlso (Scope.Generics.Length > 0) Then

                        For Each generic As String In Scope.Generics
                            If UltraStrings.Begins(generic, WordIsP) Then

                                Dim daChild As KeyWord = Scope.SemiClone
                                daChild.Shortname = generic
                                RequestIs.RequestedItem.Children.Add(daChild)
                            End If


                        Next
                    End If
                End If
                ' Class scopes are expanded through FullFillDataProvider against this document's
                ' tree; when that returns Nothing the scope entry itself is used.
                For Each DouKeyword As KeyWord In LocalScope

                    Dim daRealThing As KeyWord = DouKeyword
                    If (DouKeyword.Kind = eKeywordType.Class) Then
                        lastcreatedKW = ScopeProvider.FullFillDataProvider(DouKeyword, DocKeywords)
                        daRealThing = lastcreatedKW
                    End If
                    If daRealThing Is Nothing Then
                        daRealThing = DouKeyword
                    End If
                    If daRealThing.Children IsNot Nothing Then
                        For Each Child As KeyWord In daRealThing.Children
                            If (Child.Shortname IsNot Nothing) AndAlso UltraStrings.Begins(Child.Shortname, WordIsP) Then
                                RequestIs.RequestedItem.Children.Add(Child)
                            End If
                        Next
                    End If
                Next


                Dim WholeScope As Dictionary(Of String, KeyWord) = Nothing

                If (WholeScope Is Nothing) Then
                    WholeScope = ScopeProvider.GetModulesScope(DocKeywords, Nothing)
                End If
                For Each WholeKeyW As KeyWord In WholeScope.Values

                    ' This document's own tree is skipped here.
                    If (WholeKeyW IsNot Nothing) AndAlso Not (WholeKeyW.Children Is Nothing) And Not (WholeKeyW Is DocKeywords) Then
                        For Each Child As KeyWord In WholeKeyW.Children
                            If UltraStrings.Begins(Child.Shortname, WordIsP) Then
                                RequestIs.RequestedItem.Children.Add(Child)
                            End If
                        Next
                    End If

                Next

                ' Reserved words are wrapped into ResWord keywords so they show with the
                ' reserved-word description.
                If CBool(JIS.Prefs.Page("Monkey").Value("CompleteKeywords", "True")) Then
                    For Each ResWord As String In AutoListLanguageResWords
                        If UltraStrings.Begins(ResWord, WordIsP) Then
                            Dim NewKeyWord As New KeyWord
                            NewKeyWord.Shortname = ResWord
                            NewKeyWord.Kind = eKeywordType.ResWord
                            RequestIs.RequestedItem.Children.Add(NewKeyWord)
                        End If
                    Next
                End If

                ' The provider's children point at the collected list, since IntellipromptShowItem
                ' iterates the provider's children.
                RequestIs.DataProvider.Children = RequestIs.RequestedItem.Children
                ' SelectedItem keeps the full prefix, including the typed character.
                SelectedItem = WordIs & AddString
                IntellipromptShowItem(RequestIs, Len(WordIs) + 1)

            End If

        End Sub

        Private SelectedItem As String

#End Region

#Region " Fold "

        ''' <summary>
        ''' Re-outlines the editor and then folds: root syntax nodes of type 8 are expanded and
        ''' their type 18 children collapsed, root nodes of type 18 are collapsed, and the caret
        ''' line is expanded again at the end.
        ''' </summary>
        Public Overrides Sub FoldFunctions()
            If (Not EditorOpen) Then Exit Sub

            EditorControl.Codigo2.Outlining.UnOutlineText()
            EditorControl.Codigo2.Outlining.OutlineText()

            Dim LexerBla As MonkeyParser = TryCast(Lexer, MonkeyParser)
            ' Only root nodes and their direct children are walked.
            For Each RegionNode As QWhale.Syntax.SyntaxNode In LexerBla.SyntaxTree.Root.Childs
                If (RegionNode.NodeType = 8) Then
                    If Not (EditorControl.Codigo2.Outlining.IsExpanded(RegionNode.Range.StartPoint.Y)) Then
                        EditorControl.Codigo2.Outlining.Expand(RegionNode.Range.StartPoint.Y)
                    End If
                    For Each SubRegion As QWhale.Syntax.SyntaxNode In RegionNode.Childs
                        If (SubRegion.NodeType = 18) Then

                            If Not (EditorControl.Codigo2.Outlining.IsCollapsed(SubRegion.Range.StartPoint.Y)) Then
                                EditorControl.Codigo2.Outlining.Collapse(SubRegion.Range.StartPoint.Y)
                            End If


                        End If
                    Next


                ElseIf (RegionNode.NodeType = 18) Then

                    If Not (EditorControl.Codigo2.Outlining.IsCollapsed(RegionNode.Range.StartPoint.Y)) Then
                        EditorControl.Codigo2.Outlining.Collapse(RegionNode.Range.StartPoint.Y)
                    End If

                End If


            Next

            EditorControl.Codigo2.Outlining.EnsureExpanded(EditorControl.Codigo2.Position.Y)

        End Sub

#End Region

#Region " Validate lang tool "
        ''' <summary>
        ''' Discards the attached tool when it no longer validates for this document and attaches a
        ''' new ComboJumper, with layout suspended during the swap.
        ''' </summary>
        Public Overrides Sub ValidateLangTool()
            'Validate before use
            EditorControl.SuspendLayout()
            If LangTool IsNot Nothing Then
                If Not LangTool.ValidateLangTool(Me) Then
                    LangTool = Nothing
                End If
            End If
            If LangTool Is Nothing Then
                Dim NLangTool As New ComboJumper With {.Name = "ComboJumperNT", .EditorParent = EditorControl}

                LangTool = NLangTool
            End If
            EditorControl.ResumeLayout()

        End Sub
#End Region

        Public Overrides Sub UpdateLangToolCombos()
            Dim TempLanguageTool As ComboJumper = GetComboJumper()

            If TempLanguageTool IsNot Nothing Then
                If TempLanguageTool.CmbClass.Items.Count = 0 Then LangToolsFillCombosFirstTime()
            End If
            Dim Module1 As KeyWord = Nothing
            Dim Class1 As KeyWord = Nothing
            If (DocKeywords IsNot Nothing) AndAlso (DocKeywords.Children IsNot Nothing) Then
                For Each Child As KeyWord In DocKeywords.Children
                    If (Child.DefinitionLine <= TextSource.Position.Y + 1) And (Child.ClosureLine > TextSource.Position.Y) Then
                        Module1 = Child

                    End If
                Next
                If (Module1 IsNot Nothing) AndAlso (Module1.Children IsNot Nothing) Then

                    For Each Child As KeyWord In Module1.Children
                        If (Child.DefinitionLine <= TextSource.Position.Y + 1) And (Child.ClosureLine > TextSource.Position.Y) Then
                            Class1 = Child

                        End If
                    Next

                End If
            End If

            If TempLanguageTool IsNot Nothing Then TempLanguageTool.SetCurrentWords(Module1, Class1)

        End Sub


#Region "Parameter tooltips"

        ''' <summary>
        ''' Builds the parameter hint from OverLoading. The hint's provider is reused and cleared
        ''' when it is already a MonkeyParameterInfo, otherwise a new one is made; the selected
        ''' overload is kept while the hint is visible. Each overload becomes one entry with return
        ''' type, docs, name and its Parameter children as typed members, marked Optional where
        ''' needed. RetainProvider keeps the current provider once, then resets, and ClosePopup is
        ''' hooked so CloseautoList runs on close.
        ''' </summary>
        Public Overrides Sub Ev_DisplayParametersList(ByVal e As CodeCompletionArgs)
            If (Not (CBool(JIS.Prefs.Page("monkey").Value("PARAMERTERHINTS", "True")))) Then Exit Sub
            Dim prhints As CompletionHint
            Dim hints As CodeCompletionHint
            Dim mpara As MonkeyParameterInfo
            If (Not (TypeOf EditorControl.Codigo2.CodeCompletionHint.Provider Is MonkeyParameterInfo)) Then

                mpara = New MonkeyParameterInfo
                StartUp.DebugLog("Recreated!")
            Else
                mpara = TryCast(EditorControl.Codigo2.CodeCompletionHint.Provider, MonkeyParameterInfo)
                StartUp.DebugLog("Ready!")
                mpara.Clear()
            End If
            mpara.ShowDescriptions = True
            mpara.ShowParams = True
            mpara.ShowQualifiers = True
            ' The hint is anchored at OverLoading.DisplayPos for both display and start.
            e.DisplayPosition = OverLoading.DisplayPos
            e.StartPosition = OverLoading.DisplayPos

            If (EditorControl.Codigo2.CodeCompletionHint.Visible) Then
                mpara.SelIndex = EditorControl.Codigo2.CodeCompletionHint.Provider.SelIndex
            End If

            If (OverLoading.List IsNot Nothing) Then
                ' An empty overload list shows nothing.
                If (OverLoading.List.Count < 1) Then Exit Sub

                For Each lmk As KeyWord In OverLoading.List
                    Dim lme As New MonkeyListMemberParameter()
                    mpara.Add(lme)

                    lme.DataType = lmk.Returns
                    lme.Qualifier = ""
                    lme.MonkeyDesc = lmk.Docs
                    lme.Name = lmk.Shortname
                    lme.CurrentParamIndex = OverLoading.SelectedParameter
                    lme.Parameters = New QWhale.Syntax.CodeCompletion.ParameterMembers()
                    If (lmk.Children IsNot Nothing) Then

                        For Each lmkp As KeyWord In lmk.Children
                            If (lmkp.Kind = eKeywordType.Parameter) Then
                                Dim lmp As New QWhale.Syntax.CodeCompletion.ParameterMember()

                                lmp.DataType = lmkp.Returns
                                lmp.Description = ""
                                lmp.Name = lmkp.Declaration

                                If (lmkp.Optional) Then
                                    lmp.Qualifier = "Optional"
                                End If
                                lme.Parameters.Add(lmp)

                            End If
                        Next

                        ' For overloads with children, latestParam replaces the parameter index
                        ' set above.
                        lme.CurrentParamIndex = latestParam
                    End If
                Next

                e.NeedShow = True

                If (Not (RetainProvider)) Then

                    e.Provider = mpara
                    e.Provider.UseHtmlFormatting = True

                Else

                    e.Provider = EditorControl.Codigo2.CodeCompletionHint.Provider
                    e.UseFormat = True
                    e.Provider.UseHtmlFormatting = True
                    RetainProvider = False
                End If
                e.ToolTip = True
                hints = TryCast(EditorControl.Codigo2.CodeCompletionHint, CodeCompletionHint)
                prhints = TryCast(hints.PopupControl, CompletionHint)

                If (prhints IsNot Nothing) AndAlso (EditorControl.Codigo2.CodeCompletionHint.Visible) Then

                End If
                If (e.Provider IsNot Nothing) Then
                    AddHandler e.Provider.ClosePopup, AddressOf CloseautoList
                End If
                e.UseFormat = True
                e.Provider.UseHtmlFormatting = True
            End If
        End Sub

        ''' <summary>
        ''' Runs when a popup closes and always resumes the parser first. A parameter hint is never
        ''' accepted and unhooks itself. For a completion list closed with Enter while
        ''' EnterCompletesNewLine is on, the close is taken over: a chosen text replaces the typed
        ''' prefix and is followed by a new line with the current line's leading whitespace; with no
        ''' text the close is accepted and only the indented new line is added. The list's columns
        ''' and items are cleared at the end, ignoring errors.
        ''' </summary>
        Private Sub CloseautoList(ByVal sender As Object, ByVal e As ClosingEventArgs)
            If Not EditorOpen Then Exit Sub
            ResumeThreadParser()
            If TypeOf e.Provider Is MonkeyParameterInfo Then
                Dim mpp As MonkeyParameterInfo = TryCast(e.Provider, MonkeyParameterInfo)

                e.Accepted = False
                RemoveHandler mpp.ClosePopup, AddressOf CloseautoList
                Exit Sub
            End If

            EditorControl.IgnoreCompletion = False

            If (e.KeyChar = ChrW(13)) AndAlso (CBool(JIS.Prefs.Page("Editor").Value("EnterCompletesNewLine", "True"))) Then

                If (e.Text <> "") Then


                    e.Accepted = False
                    EditorControl.Codigo2.BeginUpdate()
                    EditorControl.Codigo2.Selection.SelectionStart = EditorControl.Codigo2.Source.GetCharIndexFromPosition(e.StartPosition)

                    Dim LMI As ListMember = CType(e.Provider.Item(e.Provider.SelIndex), ListMember)

                    Dim CurrentLine As String = EditorControl.Codigo2.Source.Lines.Item(EditorControl.Codigo2.Position.Y)

                    ' Counts how far the line from StartPosition onward matches the chosen text
                    ' character by character. For line "    Prin", start column 4 and text
                    ' "Print", columns 5 to 8 match "P", "r", "i", "n" and the loop ends at the
                    ' line end with Aa = 5, so 4 characters are selected and replaced by "Print".
                    Dim Aa As Integer = 1
                    Dim sb As Integer
                    Dim ChP As Char
                    For sb = e.StartPosition.X + 1 To CurrentLine.Length
                        ChP = CChar(Mid(CurrentLine, sb, 1))
                        If (Aa <= e.Text.Length) Then
                            If Not UltraStrings.StrEquals(CStr(ChP), Mid(e.Text, Aa, 1)) Then
                                Exit For
                            End If
                        Else
                            Exit For
                        End If
                        Aa += 1
                    Next
                    EditorControl.Codigo2.Selection.SelectionLength = Aa - 1

                    ' Leading spaces and tabs are copied so the new line keeps the same
                    ' indentation.
                    Dim StrSangria As String = ""
                    Dim SearchForChars As Boolean = False

                    For Each BLO As Char In CurrentLine
                        If (Not (BLO = " ")) And (Not (Asc(BLO) = 9)) Then SearchForChars = True
                        If Not SearchForChars Then StrSangria &= BLO
                    Next

                    ' The chosen text replaces the selected prefix, the caret moves past it, and a
                    ' line break plus the copied indentation follows.
                    EditorControl.Codigo2.Selection.SelectedText = e.Text
                    EditorControl.Codigo2.Selection.SelectionStart += e.Text.Length

                    EditorControl.Codigo2.InsertBlock(vbCr & StrSangria)
                    EditorControl.Codigo2.Selection.SelectionStart += (0)

                    EditorControl.Codigo2.EndUpdate()
                Else
                    e.Accepted = True
                    Dim CurrentLine As String = EditorControl.Codigo2.Source.Lines.Item(EditorControl.Codigo2.Position.Y)
                    Dim StrSangria As String = ""
                    Dim SearchForChars As Boolean = False

                    For Each BLO As Char In CurrentLine
                        If (Not (BLO = " ")) And (Not (Asc(BLO) = 9)) Then SearchForChars = True
                        If Not SearchForChars Then StrSangria &= BLO
                    Next

                    EditorControl.Codigo2.InsertBlock(vbCr & StrSangria)


                End If

            End If


            EditorControl.IgnoreCompletion = False

            Try

                EditorControl.Codigo2.CodeCompletionBox.ClearColumns()

                EditorControl.Codigo2.CodeCompletionBox.Provider.Clear()

            Catch ex As Exception
            End Try
        End Sub


        Private RetainProvider As Boolean
        Private LatestParamHintPos As Point
        Private latestParam As Integer

        ''' <summary>
        ''' Finds the call the caret is inside by scanning the line leftwards, with tabs turned into
        ''' spaces. Closing brackets raise a depth count and opening ones lower it, commas at depth
        ''' 0 count arguments, and text inside double quotes is ignored; depth -1 marks the call's
        ''' opening bracket. For "Foo(a, b" with the caret at the end, one comma gives CParams 2 and
        ''' "(" sits at index 3, so the hint is shown at column 3 for parameter index 1. Without an
        ''' open call a visible hint is cleared.
        ''' </summary>
        Public Overrides Sub ShowParamHint()
            On Error GoTo L0
            If (Not EditorOpen) Then Exit Sub

            ' No hint while a completion list is open or text is selected.
            If EditorControl.Codigo2.CodeCompletionBox.Visible Then Exit Sub
            If (EditorControl.Codigo2.Selection.SelectedText.Length > 0) Then Exit Sub
            Dim num_parameters As Integer = 0

            Dim currentline As String = _
                EditorControl.Codigo2.Source.Lines.Item(EditorControl.Codigo2.Position.Y)

            'Without this a used tab between the word and ( for a method is not going to be valid
            currentline = currentline.Replace(vbTab, " ")

            Dim index As Integer = 0
            Dim CurrentChar As String = ""

            Dim InsideAString As Boolean = False
            Dim CParams As Integer = 1
            Dim CloseParenthesis As Boolean = False
            Dim findi As Integer = 0
            Dim wasblocking As Boolean = False

            Do
                index = EditorControl.Codigo2.Position.X - 1

                While (index >= 0)
                    CurrentChar = Mid(currentline, index + 1, 1)
                    If CurrentChar = """" Then
                        InsideAString = Not InsideAString
                    End If
                    If Not InsideAString Then

                        Select Case CurrentChar
                            Case "("
                                num_parameters -= 1
                            Case "["
                                num_parameters -= 1
                            Case ")"
                                num_parameters += 1
                            Case "]"
                                num_parameters += 1
                            Case ","
                                If num_parameters = 0 Then
                                    CParams += 1
                                End If
                        End Select

                        If num_parameters = -1 Then
                            findi = index
                            ' With a space before the bracket the position moves left by one, so
                            ' "Foo (" still points at the end of "Foo".
                            If (index > 0) AndAlso (Mid(currentline, findi, 1) = " ") Then findi -= 1

                            CloseParenthesis = True
                            Exit While
                        End If

                    End If
                    index -= 1
                End While

                ' Ending the scan inside a string means an odd number of quotes lies left of the
                ' caret, so the scan is repeated once with the quote state starting inside.
                If Not (InsideAString And Not wasblocking) Then Exit Do


                index = 0
                num_parameters = 0
                CurrentChar = ""
                InsideAString = True
                CParams = 1
                CloseParenthesis = False
                findi = 0
                wasblocking = True
            Loop

            If CloseParenthesis Then
                ShowMonkeyParamHint(findi, EditorControl.Codigo2.Position.Y, CParams - 1)
            ElseIf EditorControl.Codigo2.CodeCompletionHint.Visible Then
                QuickInfo("")
            End If

' Any error above jumps here and is cleared without a message.
L0:


            Err.Clear()

        End Sub

        ''' <summary>
        ''' Opens the install's bin\config.winnt.txt, loading it first when not already open, and
        ''' shows or focuses its editor.
        ''' </summary>
        Private Shared Sub MnuMonkeyconfigFile_Activate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MnuMonkeyconfigFile.Activate


            Dim TargetFile As String = MonkeyLoader.MonkeyLocation()
            TargetFile &= "\bin\config.winnt.txt"
            Dim BaseDoctc As BaseLanguage
            BaseDoctc = DocCollection.GetFileLoaded(TargetFile)
            If (BaseDoctc Is Nothing) Then
                BaseDoctc = DocCollection.LoadAFile(TargetFile, True)
            End If


            If BaseDoctc IsNot Nothing Then
                If (Not BaseDoctc.EditorOpen) Then
                    BaseDoctc.EditorOpen = True
                Else

                    BaseDoctc.EditorControl.Open()

                End If

            End If

        End Sub


#End Region

#Region " Miscellaneous "


        ''' <summary>
        ''' Generates documentation for the document in the active editor, refusing when none is
        ''' active or it is not a Monkey document.
        ''' </summary>
        Private Shared Sub MnuGenerateDocs_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles MnuGenerateDocs.Activate
            Dim ccontrol As EditorControl = StartUp.Padre.GetCodeControl()

            If (ccontrol Is Nothing) Then

                IOUtils.Msg("No document is selected.")

                Exit Sub
            End If

            Dim mnklang As MonkeyLanguage = TryCast(ccontrol.Document, MonkeyLanguage)

            If (mnklang Is Nothing) Then

                IOUtils.Msg("Selected document is not a valid Monkey source code file.")
                Exit Sub

            End If


            StartUp.WriteInConsole("Generating documentation for " & ccontrol.Document.FileName, True)

            DocGenerator.MonkeyDocGenerator.DocumentFile(mnklang)
            StartUp.WriteInConsole("Done.", True)

        End Sub

#Region "Target setting"

        ''' <summary>
        ''' Shows the target picker seeded with the current target and the valid list. The selection
        ''' is read before Dispose; cancelling or choosing nothing leaves the configuration
        ''' unchanged. Otherwise the target changes and the active document's compiler target
        ''' reorganizes the toolbar, with any error ignored.
        ''' </summary>
        Public Overrides Sub ShowSetTarget()
            Dim MTG As New SetMonkeyTarget()
            MTG.SetData(CompilerConfiguration.TargetName, ValidTargets)
            MTG.Owner = My.Forms.MainForm
            Dim result As System.Windows.Forms.DialogResult = MTG.ShowDialog()
            Dim selected As Object = MTG.TargetsList.SelectedItem
            MTG.Dispose()
            If result <> System.Windows.Forms.DialogResult.OK OrElse selected Is Nothing Then Return

            CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(selected.ToString, CompilerConfiguration.Configuration, CompilerConfiguration.BuildMode)

            Dim CC As EditorControl = StartUp.Padre.GetCodeControl()
            If CC IsNot Nothing Then
                Try

                    CC.Document.GetCompilerTarget().OrganizeCompiler()
                Catch

                End Try

            End If
        End Sub

#End Region

#End Region

#Region "Doc generation"


        ''' <summary>
        ''' Generates documentation for every loaded Monkey document in collection order.
        ''' </summary>
        Private Shared Sub MnuGenerateSolutionDocs_Activate(ByVal sender As Object, ByVal e As EventArgs) Handles MnuGenerateSolutionDocs.Activate
            Dim ModFiles As New List(Of String)

            For Each blng As BaseLanguage In DocCollection.Files
                If (blng Is Nothing) Then
                    Continue For
                End If
                Dim monklan As MonkeyLanguage = TryCast(blng, MonkeyLanguage)

                If (monklan Is Nothing) Then
                    Continue For
                End If
                StartUp.WriteInConsole("Generating documentation for " & blng.FileName, True)

                DocGenerator.MonkeyDocGenerator.DocumentFile(monklan)

            Next
            StartUp.WriteInConsole("Done.", True)
        End Sub
#End Region

#Region " Editing "

        ''' <summary>
        ''' Re-spaces one line token by token while keeping its indentation, unless FormatMonkeyCode
        ''' is off, the first code character has comment style, or the line is a "#" directive.
        ''' Tokens are rejoined with spacing decided from each token and the one before it, reserved
        ''' words take the spelling in AutoListLanguageResWords, and the line is replaced only when
        ''' the text changed. "x=-1" becomes "x = -1", and "a:Int=5" after a declaration keyword
        ''' gets " = " around the equals sign while the colon stays tight.
        ''' </summary>
        Friend Overrides Sub ArrangeLine(Lin As Integer)


            Dim linestring As String = TextSource.Lines.Item(Lin)
            Dim TabSangria As String = ""
            Dim NewLine As String = ""
            Dim ci As Integer = 1
            Dim CursorPos As Point = TextSource.Position
            If Not CBool(JIS.Prefs.Page("Monkey").Value("FormatMonkeyCode", True)) Then Exit Sub
            Dim SecondString As String = linestring


            ' Collects the leading spaces and tabs into TabSangria; the loop stops at the first
            ' other character.
            Do While (Mid(linestring, ci, 1) = " ") Or (Mid(linestring, ci, 1) = vbTab) And (ci <= Len(linestring))
                TabSangria &= Mid(linestring, ci, 1)
                ci += 1

            Loop

            Dim Rtt As New HitTestInfo
            ' The style at the first code character decides whether the line is a comment;
            ' comments are left untouched.
            EditorControl.TextSource.ActiveEdit.GetHitTestAtTextPoint(TabSangria.Length, Lin, Rtt)

            If Rtt.Style = CommentStyle Then Exit Sub

            linestring = Mid(linestring, Len(TabSangria) + 1)
            If linestring.StartsWith("#") Then
                Exit Sub
            End If


            ' TokenizedParser splits the line, without indentation, into identifiers, numbers,
            ' literals, operators, symbols, comments and statement ends.
            Dim gotoken As LinkedList(Of TokenizedParser.Token) = TokenizedParser.Tokenize(linestring)

            Dim PrevToken As LinkedListNode(Of TokenizedParser.Token)
            Dim TemplSangria As Integer = 0

            ' Static builder reused across calls and cleared each time.
            Static NewR As New StringBuilder(1024)
            NewR.Clear()
            Dim datsen As Integer = 0
            PrevToken = gotoken.First
            ' canInsertSpacets tracks whether a "+" or "-" may act as a sign glued to what
            ' follows; datsen marks a type context (after class, new, extends, implements,
            ' interface, ":" or a name resolved to a class or interface) where "<" and ">" enclose
            ' generic arguments without spaces; TemplSangria counts open "<".
            Dim canInsertSpacets As Boolean = True
            Dim KeywordFound As Boolean = False
            Dim TempKeyw As String = ""

            While (PrevToken IsNot Nothing)

                Dim NeedsSpace As Boolean = True
                KeywordFound = False
                ' The first token is written without a leading space; a line starting with
                ' anything but a name or statement end turns sign handling off.
                If PrevToken.Previous Is Nothing Then
                    If (PrevToken.Value.kind <> TokenizedParser.TokenKind.Identifier AndAlso PrevToken.Value.kind <> TokenizedParser.TokenKind.EndSentence) Then
                        canInsertSpacets = False
                    ElseIf (PrevToken.Value.kind = TokenizedParser.TokenKind.Identifier) Then
                        Select Case PrevToken.Value.text
                            Case "new", "extends", "implements", "New", "Extends", "Implements", "NEW", "EXTENDS", "IMPLEMENTS", "Class", "CLASS", "class", "interface", "Interface", "INTERFACE"
                                datsen = 1
                        End Select
                        If (PrevToken.Value.kind = TokenizedParser.TokenKind.Identifier) Then
                            If Not KeywordFound Then
                                For Each andr As String In AutoListLanguageResWords
                                    If UltraStrings.StrEquals(PrevToken.Value.text, andr) Then
                                        ' Rewrites the token to the list's spelling when StrEquals
                                        ' matches a reserved word whose text differs.
                                        If Not PrevToken.Value.text = andr Then PrevToken.Value.text = andr
                                    End If
                                Next
                            End If
                        End If

                        ' KeywordFound stays True only for names that are not reserved words; such
                        ' names accumulate in TempKeyw and are resolved below.
                        KeywordFound = True
                        For Each andr As String In AutoListLanguageResWords
                            If (andr = PrevToken.Value.text) Then
                                KeywordFound = False
                            End If
                        Next

                    End If

                    NewR.Append(PrevToken.Value.text)


                Else
                    Dim PrevValue As TokenizedParser.Token = PrevToken.Previous.Value

                    Select Case PrevToken.Value.kind
                        Case TokenizedParser.TokenKind.Identifier, TokenizedParser.TokenKind.Number
                            If (PrevValue.kind = TokenizedParser.TokenKind.Operator) Then

                                ' Spacing before a name or number after an operator: none after
                                ' "(", "[", "{" or ":", none after "." for names, one after ".."
                                ' and "=", none after a sign while sign handling is on, none after
                                ' "<" in a type context, and one otherwise.
                                If (PrevValue.text = "(") OrElse (PrevValue.text = "[") OrElse (PrevValue.text = "{") OrElse (PrevValue.text = ":") Then

                                    NeedsSpace = False

                                ElseIf (PrevValue.text = ".") AndAlso (PrevToken.Value.kind = TokenizedParser.TokenKind.Identifier) Then

                                    NeedsSpace = False

                                ElseIf (PrevValue.text = "..") OrElse (PrevValue.text = "=") Then
                                    NeedsSpace = True

                                ElseIf (canInsertSpacets) AndAlso ((PrevValue.text = "-") Or (PrevValue.text = "+")) Then
                                    NeedsSpace = False
                                ElseIf (datsen = 1) AndAlso (PrevValue.text = "<") Then
                                    NeedsSpace = False
                                ElseIf (PrevToken.Previous.Previous IsNot Nothing) AndAlso (PrevToken.Previous.Previous.Value.kind = TokenizedParser.TokenKind.Operator) AndAlso (PrevValue.text <> ",") AndAlso (PrevToken.Previous.Previous.Value.text <> ")") AndAlso (PrevToken.Previous.Previous.Value.text <> "]") AndAlso (PrevToken.Previous.Previous.Value.text <> "}") Then
                                    NeedsSpace = True

                                Else
                                    NeedsSpace = True


                                End If

                            End If

                            Select Case PrevToken.Value.text
                                Case "new", "extends", "implements", "New", "Extends", "Implements", "NEW", "EXTENDS", "IMPLEMENTS", "Class", "CLASS", "class", "interface", "Interface", "INTERFACE"
                                    datsen = 1
                            End Select

                            If (PrevToken.Value.kind = TokenizedParser.TokenKind.Identifier) Then
                                If Not KeywordFound Then
                                    For Each andr As String In AutoListLanguageResWords
                                        If UltraStrings.StrEquals(PrevToken.Value.text, andr) Then
                                            If Not PrevToken.Value.text = andr Then PrevToken.Value.text = andr
                                        End If
                                    Next
                                End If
                            End If
                            KeywordFound = True

                            ' A name following a non-operator token starts a new qualified name,
                            ' so TempKeyw is reset.
                            If (PrevValue IsNot Nothing) AndAlso ((Not (PrevValue.kind = TokenizedParser.TokenKind.Operator)) And _
                            (Not (PrevValue.text = ".")) And (Not (TempKeyw = ""))) Then
                                TempKeyw = ""
                            End If
                            For Each andr As String In AutoListLanguageResWords
                                If UltraStrings.StrEquals(andr, PrevToken.Value.text) Then
                                    KeywordFound = False
                                End If
                            Next

                            If (canInsertSpacets) Then
                                If (PrevValue.kind = TokenizedParser.TokenKind.Operator) AndAlso (PrevValue.text <> ".") Then
                                    canInsertSpacets = False
                                ElseIf (PrevValue.kind = TokenizedParser.TokenKind.Identifier) Then
                                    canInsertSpacets = False

                                End If
                            End If

                            ' Numbers end any type context and are never resolved.
                            If PrevToken.Value.kind = TokenizedParser.TokenKind.Number Then
                                datsen = 0
                                KeywordFound = False
                            End If


                        ' Comments attach without an added space and end any type context.
                        Case TokenizedParser.TokenKind.Comment
                            NeedsSpace = False
                            datsen = 0

                        ' A statement end resets the type context and re-enables sign handling for
                        ' the next statement.
                        Case TokenizedParser.TokenKind.EndSentence
                            NeedsSpace = False
                            datsen = 0
                            canInsertSpacets = True

                        ' String literals turn sign handling off and get a space unless they
                        ' follow an opening bracket.
                        Case TokenizedParser.TokenKind.Literal
                            canInsertSpacets = False
                            datsen = 0
                            If PrevValue.kind = TokenizedParser.TokenKind.Operator Then

                                If (PrevValue.text = "(") Or (PrevValue.text = "[") Or (PrevValue.text = "{") Then
                                    NeedsSpace = False
                                Else
                                    NeedsSpace = True
                                End If
                            Else
                                NeedsSpace = True
                            End If

                        Case TokenizedParser.TokenKind.Operator
                            ' Operator spacing: ":" opens a type context with no space; "," takes
                            ' no space and ends the type context outside generic brackets; "="
                            ' gets a space except right after an operator other than a closing
                            ' bracket or ">"; "(" touches a preceding name unless it is if, while,
                            ' until, case or return, or a type context is open; "[" and closers
                            ' take no space; "-" gets a space unless it follows an opening bracket
                            ' while sign handling is on; other operators get one space.
                            Select Case PrevToken.Value.text
                                Case ":"
                                    datsen = 1
                                    NeedsSpace = False
                                Case ","
                                    NeedsSpace = False
                                    If TemplSangria = 0 Then
                                        datsen = 0
                                    End If
                                    canInsertSpacets = True
                                Case "="
                                    datsen = 0
                                    If PrevValue.kind <> TokenizedParser.TokenKind.Operator Then
                                        NeedsSpace = True
                                    Else
                                        If (PrevValue.text = ")") Or _
                                         (PrevValue.text = "]") Or _
                                         (PrevValue.text = "}") Or _
                                         (PrevValue.text = ">") Then
                                            NeedsSpace = True
                                        Else
                                            NeedsSpace = False

                                        End If
                                    End If
                                    canInsertSpacets = True
                                Case "("
                                    If PrevValue.kind = TokenizedParser.TokenKind.Identifier AndAlso (PrevValue.text <> "if" AndAlso PrevValue.text <> "If" AndAlso PrevValue.text <> "IF" AndAlso PrevValue.text <> "while" AndAlso PrevValue.text <> "While" AndAlso PrevValue.text <> "WHILE" AndAlso PrevValue.text <> "until" AndAlso PrevValue.text <> "Until" AndAlso PrevValue.text <> "UNTIL" AndAlso PrevValue.text <> "case" AndAlso PrevValue.text <> "Case" AndAlso PrevValue.text <> "CASE" AndAlso PrevValue.text <> "return" AndAlso PrevValue.text <> "Return" AndAlso PrevValue.text <> "RETURN") Then
                                        NeedsSpace = False
                                    ElseIf (datsen = 1) Then
                                        NeedsSpace = False
                                    Else
                                        NeedsSpace = True
                                    End If
                                    datsen = 0
                                    canInsertSpacets = True
                                Case "["
                                    NeedsSpace = False
                                    datsen = 0
                                Case "<"
                                    If (datsen = 1) Then
                                        TemplSangria += 1
                                        NeedsSpace = False
                                    Else
                                        NeedsSpace = True
                                    End If
                                Case ">"
                                    If (datsen = 1) Then
                                        TemplSangria -= 1
                                        NeedsSpace = False

                                    Else
                                        NeedsSpace = True

                                    End If
                                Case ")", "]", "}"
                                    NeedsSpace = False
                                    datsen = 0
                                Case "."
                                    ' A "." after one unqualified name keeps KeywordFound on, so
                                    ' the dot joins TempKeyw and "Name.Member" is resolved as a
                                    ' whole.
                                    If Not (TempKeyw = "") And (InStr(TempKeyw, ".") = 0) Then
                                        KeywordFound = True
                                    End If
                                    NeedsSpace = False

                                Case "-"
                                    NeedsSpace = True

                                    If canInsertSpacets Then
                                        If PrevValue.kind = TokenizedParser.TokenKind.Operator Then

                                            If (PrevValue.text = "(") OrElse (PrevValue.text = "[") OrElse (PrevValue.text = "{") Then
                                                NeedsSpace = False
                                            End If


                                        End If
                                    End If

                                    datsen = 0
                                Case Else
                                    datsen = 0
                                    NeedsSpace = True
                            End Select
                        ' Symbols always get a leading space and turn sign handling off.
                        Case TokenizedParser.TokenKind.symbol
                            canInsertSpacets = False
                            NeedsSpace = True
                        Case Else

                    End Select

                    If NeedsSpace Then NewR.Append(" ")

                    NewR.Append(PrevToken.Value.text)
                End If

                ' The accumulated name is resolved with StopOnType; a class or interface opens a
                ' type context so a following "<" is treated as a generic bracket, anything else
                ' closes it.
                If KeywordFound Then
                    TempKeyw &= PrevToken.Value.text

                    Dim trgtd As LinkedList(Of ElementRequest) = GetMemeberKeyword(TempKeyw, New Point(TempKeyw.Length, Lin), True, False)
                    If trgtd IsNot Nothing Then
                        If trgtd.Count > 0 AndAlso (trgtd.First.Value IsNot Nothing) Then

                            Dim fv As ElementRequest = trgtd.First.Value
                            If (fv.RequestedItem.Kind = eKeywordType.Class) Or (fv.RequestedItem.Kind = eKeywordType.Interface) Then
                                datsen = 1
                            Else
                                datsen = 0
                            End If


                        End If


                    End If
                Else
                    ' Any token that is not part of a resolvable name clears the accumulator.
                    If (Not (TempKeyw = "")) Then TempKeyw = ""
                End If
                PrevToken = PrevToken.Next
            End While

            linestring = TabSangria & NewR.ToString

            ' The whole line is replaced in one update, and the caret and NewTextSinceLastInternal
            ' are restored, so the reformatting does not count as new text.
            If linestring <> SecondString Then

                Dim oldnikta As Boolean = EditorControl.NewTextSinceLastInternal

                TextSource.BeginUpdate()

                TextSource.DeleteBlock(New Rectangle(0, Lin, SecondString.Length, 0))
                TextSource.InsertBlock(linestring)
                TextSource.Position = CursorPos

                TextSource.EndUpdate()
                EditorControl.NewTextSinceLastInternal = oldnikta
            End If

            Return

        End Sub


        ''' <summary>
        ''' Finds the first "e-" outside quotes, case-insensitively through the lowered copy, and
        ''' replaces an "e-" or "E-" spelling through ReplaceB with a control character: Chr(5) when
        ''' non-empty runs of digits and dots stand on both sides, each ending at an operator,
        ''' space, bracket, comma or line edge, Chr(2) otherwise. For "x=1.5e-3" the "e" is at 6,
        ''' the left scan reads "5", ".", "1" and stops at "=", the right scan reads "3", so Chr(5)
        ''' is used; "value-1" hits "u" on the left and gets Chr(2).
        ''' </summary>
        Public Function CheckExponentialNotation(ByVal SLin As String) As String
            Dim index As Integer = 0

            index = UltraStrings.InStrOutsideQuotes(SLin.ToLowerInvariant(), "e-")

            ' InStrOutsideQuotes returns 0 when there is no match. The search is case-insensitive
            ' here because it runs on a lowered copy.
            If (index = 0) Then Return SLin


            Dim ox As Integer
            Dim casi As Boolean
            casi = False
            Dim SearchNum As String
            ' Left scan: walks back from the character before "e" over digits and dots; an
            ' operator, space, bracket or comma stops it keeping the result so far, and any other
            ' character makes it False.
            For ox = index - 1 To 1 Step -1

                SearchNum = Mid(SLin, ox, 1)
                Select Case SearchNum


                    Case "0" To "9", "."

                    Case Else
                        If InStr("+-*/&|~=()[], ", SearchNum) <> 0 Then
                            Exit For

                        End If
                        casi = False
                        Exit For
                End Select
                casi = True
            Next
            Dim casi2 As Boolean
            casi2 = False

            ' Right scan: starts after the "-" (index + 2) with the same rules.
            For ox = index + 2 To Len(SLin)

                SearchNum = Mid(SLin, ox, 1)
                Select Case SearchNum


                    Case "0" To "9", "."

                    Case Else
                        If InStr("+-*/&|~=()[], ", SearchNum) <> 0 Then
                            Exit For

                        End If
                        casi2 = False
                        Exit For
                End Select
                casi2 = True
            Next
            If (casi And casi2) Then
                Dim SearchE1 As Integer = UltraStrings.InStrOutsideQuotes(SLin, "e-")
                Dim SearchE2 As Integer = UltraStrings.InStrOutsideQuotes(SLin, "E-")
                Dim EString As String
                ' Picks the spelling to replace: the only one present, or the one found first when
                ' both occur.
                If (SearchE1 = 0) And (SearchE2 <> 0) Then

                    EString = "E-"
                ElseIf (SearchE1 <> 0) And (SearchE2 = 0) Then

                    EString = "e-"
                ElseIf (SearchE1 < SearchE2) Then

                    EString = "e-"
                Else
                    EString = "E-"
                End If

                SLin = UltraStrings.ReplaceB(SLin, EString, Chr(5))

            Else

                Dim SearchE1 As Integer = UltraStrings.InStrOutsideQuotes(SLin, "e-")
                Dim SearchE2 As Integer = UltraStrings.InStrOutsideQuotes(SLin, "E-")
                Dim EString As String
                If (SearchE1 = 0) And (SearchE2 <> 0) Then

                    EString = "E-"
                ElseIf (SearchE1 <> 0) And (SearchE2 = 0) Then

                    EString = "e-"
                ElseIf (SearchE1 < SearchE2) Then

                    EString = "e-"
                Else
                    EString = "E-"
                End If

                SLin = UltraStrings.ReplaceB(SLin, EString, Chr(2))

            End If

            Return SLin


        End Function
#End Region


#Region "Advanced coloring"

        ''' <summary>
        ''' Reads the Advancedcoloring preference once and caches it until ResetLexer clears the
        ''' cache.
        ''' </summary>
        Public Function AdvancedColoring() As Boolean

            If (_AdvancedColoring = NullableBool.Null) Then
                If CBool(JIS.Prefs.Page("Monkey").Value("Advancedcoloring", True)) Then
                    _AdvancedColoring = NullableBool.True
                Else
                    _AdvancedColoring = NullableBool.False
                End If


            End If
            Return (_AdvancedColoring = NullableBool.True)

        End Function

        ''' <summary>
        ''' Reads the HiliteCurrentWord preference once and caches it until ResetLexer clears the
        ''' cache.
        ''' </summary>
        Public Function HiliteCurrentWord() As Boolean

            If (_HiliteCurrentWord = NullableBool.Null) Then
                If CBool(JIS.Prefs.Page("Monkey").Value("HiliteCurrentWord", True)) Then
                    _HiliteCurrentWord = NullableBool.True
                Else
                    _HiliteCurrentWord = NullableBool.False
                End If


            End If
            Return (_HiliteCurrentWord = NullableBool.True)

        End Function

        ''' <summary>
        ''' Stores the word at the caret in the shared HilitedWord when the style there is 1 or 3,
        ''' and clears it otherwise; EV_CustomDraw gives matching words the current-word background.
        ''' </summary>
        Public Overrides Sub EV_SourceStateChanged(ByVal sender As Object, e As QWhale.Editor.NotifyEventArgs)
            Dim InfoAt As New HitTestInfo
            If (EditorControl IsNot Nothing) AndAlso (EditorControl.Codigo2 IsNot Nothing) Then
                EditorControl.Codigo2.GetHitTestAtTextPoint(EditorControl.Codigo2.Position, InfoAt)
                Select Case InfoAt.Style
                    Case 1, 3
                        BaseLanguage.HilitedWord = InfoAt.Word
                    Case Else
                        BaseLanguage.HilitedWord = ""
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Per-line cache of resolved identifiers keyed by position and text; InternalDefs replaces
        ''' it on every parse and keeps the previous one in PrevRendererCache.
        ''' </summary>
        Friend RendererCache As RendererTokenCache
        Private PrevRendererCache As RendererTokenCache

        ''' <summary>
        ''' Custom-paints identifiers in the text drawing pass, before default painting, when
        ''' advanced coloring is on and MonkeyLoader.LoadingDatabase is zero. Tokens of style 3 only
        ''' get the current-word background. Tokens of style 1 are resolved to a declaration and
        ''' repainted in the style of its kind (constant, class, method, function, global, field,
        ''' interface, local or parameter), provided the resolved short name equals the drawn text
        ''' or is "array" under StrEquals.
        ''' </summary>
        Public Overrides Sub EV_CustomDraw(ByVal Control As QWhale.Editor.EditSyntaxPaint, ByVal e As QWhale.Editor.CustomDrawEventArgs, ByVal PositionInSource As System.Drawing.Point)

            Static DrawCount As Integer = 0
            Static LastDrawTime As DateTime = Now

            If e.DrawState <> DrawState.Text Then
                Exit Sub
            End If
            If (e.DrawStage <> DrawStage.Before) Then Exit Sub
            Dim word As String = UltraStrings.MTrim(e.DrawInfo.Text)
            If (word = "") Then Exit Sub
            If (Not AdvancedColoring()) Or (MonkeyLoader.LoadingDatabase > 0) Then
                Exit Sub
            End If

            If (e.DrawInfo.Style <> 1) Then
                If (e.DrawInfo.Style = 3) Then
                    If HiliteCurrentWord() AndAlso (word = BaseLanguage.HilitedWord) Then
                        e.Painter.BackColor = EditorControl.HighlitCurrentwordColor
                    End If
                    Exit Sub
                End If
            Else

                ' The lookup key is the position just past the token: a 3-letter token at column 4
                ' gives column 7, where resolution ends.
                Dim NewInfo As New Point(PositionInSource.X + e.DrawInfo.Text.Length, PositionInSource.Y)

                ' A token whose end lies past the current line's length is skipped.
                If (NewInfo.X > TextSource.Lines(PositionInSource.Y).Length) Then Exit Sub

                Dim id1 As New RendererTokenCache.Identifier()
                id1.pos = NewInfo
                id1.text = e.DrawInfo.Text
                Dim gotModKeyword As KeyWord = Nothing
                Dim linia As RendererTokenCache.IdentifierLine
                ' EnsureLines grows the cache to cover this line before the lookup.
                RendererCache.EnsureLines(id1.pos.Y)
                linia = RendererCache.GetLine(id1.pos.Y, False)

                If (linia IsNot Nothing) Then
                    Dim id1x As RendererTokenCache.Identifier = linia.Find(id1.pos.X, id1.text)
                    If (id1x IsNot Nothing) Then
                        gotModKeyword = id1x.keyword
                    End If
                End If

                ' On a miss the identifier is resolved and the result, Nothing included, is stored
                ' in the current cache, so the next paint of the same token at the same place
                ' skips resolution.
                If gotModKeyword Is Nothing Then

                    linia = If(PrevRendererCache IsNot Nothing, PrevRendererCache.GetLine(id1.pos.Y, False), Nothing)
                    If (linia IsNot Nothing) Then
                        Dim id2 As RendererTokenCache.Identifier = linia.Find(id1.pos.X, id1.text)
                        If (id2 IsNot Nothing) Then
                            gotModKeyword = id2.keyword
                        End If
                    End If
                    Dim getidentifier As LinkedList(Of ElementRequest) = GetMemeberKeyword(TextSource.Lines(PositionInSource.Y), NewInfo, True, False)


                    Dim FirstgotMemberid As ElementRequest = Nothing

                    If (getidentifier IsNot Nothing) AndAlso (getidentifier.First IsNot Nothing) Then

                        FirstgotMemberid = getidentifier.First.Value

                    End If

                    Dim newid As New RendererTokenCache.Identifier

                    If (Not FirstgotMemberid Is Nothing) Then
                        gotModKeyword = FirstgotMemberid.RequestedItem
                    Else
                        gotModKeyword = Nothing
                    End If
                    newid.keyword = gotModKeyword
                    Dim x As RendererTokenCache.IdentifierLine = RendererCache.GetLine(id1.pos.Y, True)
                    Dim cache As New RendererTokenCache.Identifier With {.pos = NewInfo, .text = id1.text, .keyword = gotModKeyword}
                    x.AddIdentifier(cache)
                End If

                ' Paints the token itself in a scheme style: foreground, an optional background
                ' filled only when its alpha is non-zero, and font style; an index past the
                ' scheme's last style does nothing.
                Dim SetStyle = Sub(style As Integer)
                                   If style > (Lexer.Scheme.Styles.Count - 1) Then Return

                                   e.Painter.TextColor = Lexer.Scheme.Styles(style).ForeColor

                                   If Lexer.Scheme.Styles(style).BackColorEnabled Then
                                       Dim Rojito As Color = Lexer.Scheme.Styles(style).BackColor
                                       If Rojito.A > 0 Then
                                           e.Painter.BackColor = Lexer.Scheme.Styles(style).BackColor
                                           e.Painter.FillRectangle(e.Painter.BackColor, e.Rect)
                                       End If
                                   End If
                                   e.Painter.FontStyle = Lexer.Scheme.Styles(style).FontStyle

                                   e.Painter.DrawText(e.DrawInfo.Text, e.DrawInfo.Text.Length, e.Rect)
                               End Sub

                If (gotModKeyword IsNot Nothing) Then


                    If gotModKeyword.Shortname = e.DrawInfo.Text OrElse UltraStrings.StrEquals(gotModKeyword.Shortname, "array") Then

                        Select Case gotModKeyword.Kind

                            Case eKeywordType.Const
                                SetStyle(ConstStyle)

                            Case eKeywordType.Class
                                SetStyle(ClassStyle)

                            Case eKeywordType.Method
                                SetStyle(MethodStyle)
                            Case eKeywordType.Function
                                SetStyle(FuncStyle)
                            Case eKeywordType.Global
                                SetStyle(GlobalStyle)
                            Case eKeywordType.Field
                                SetStyle(fieldStyle)
                            Case eKeywordType.Interface
                                SetStyle(InterfaceStyle)
                            Case eKeywordType.Local, eKeywordType.Parameter
                                SetStyle(LocalStyle)
                        End Select

                    End If

                End If

                ' The current-word background is applied after styling, for resolved and
                ' unresolved identifiers alike.
                If HiliteCurrentWord() AndAlso (word = BaseLanguage.HilitedWord) Then
                    e.Painter.BackColor = EditorControl.HighlitCurrentwordColor
                End If
            End If
        End Sub

#End Region


#End Region

#Region " Debugging "


        Public Overrides Function GetDebuggerForConnection(ByVal Connection As JungleConnection) As LanguageDebugger
            Return Debuggers.GetDebugger(Connection)
        End Function


#End Region

#Region " Main Menu Items "


        ''' <summary>
        ''' Starts rebuilding the official documentation in the background and shows an optional
        ''' tip.
        ''' </summary>
        Private Shared Sub MnuRebuildMonkeyDocs_Activate(ByVal sender As Object, ByVal e As EventArgs) _
        Handles MnuRebuildMonkeyDocs.Activate

            Dim oMonk As New OfficialDocBuilder()
            oMonk.BeginBuildDocs()
            JungleTip.ShowTipMaybe("Rebuilding Monkey documentation", "Monkey documentation is being rebuilt on the background. You can see when it is finished on the Console window. You can also close this and continue working normaly.", JIS.Prefs.Page("Tips").GetSetting("NotifyBackgroundDocMods"))

        End Sub

        ''' <summary>
        ''' Shared menu items whose Activate events reach the Shared handlers in this class through
        ''' their Handles clauses.
        ''' </summary>
        Private Shared WithEvents MnuMonkeyLanguage As MenuBarItem
        Private Shared WithEvents MnuRefreshMonkeyDatabase As MenuButtonItem
        Private Shared WithEvents MnuRefreshAvailableTargets As MenuButtonItem
        Private Shared WithEvents MnuMonkeyconfigFile As MenuButtonItem
        Private Shared WithEvents MnuGenerateDocs As MenuButtonItem
        Private Shared WithEvents MnuGenerateSolutionDocs As MenuButtonItem
        Private Shared WithEvents MnuRebuildMonkeyDocs As MenuButtonItem

#End Region


        ''' <summary>
        ''' Reserved words of the language, shared by all documents: used for keyword completion,
        ''' reserved-word help pages and the spelling normalization in ArrangeLine.
        ''' </summary>
        Friend Shared AutoListLanguageResWords As List(Of String)


    End Class
End Namespace
