' Handles the build-and-run side of a Monkey document: the stdout and stderr chunks of a running
' connection, per-connection debugger state, compiler-error jumps, keyword highlighting,
' closing-keyword auto-completion and the list of build targets. A connection's lifecycle runs
' through these handlers in order. ev_ConnectionStarted resets its debugger, Ev_NewOutputByte and
' Ev_NewErrorByte split incoming text into lines, and Ev_EndOutPut reads the exit code and passes
' the last output line through GetCompilationErrorDetails and JumpToCompilationError. Targets live
' in the shared MonkModsFramework.Targets array; OrganizeCompiler fills it on demand through
' RefreshValidTargets, which runs the Trans compiler and parses its "Valid targets:" line.
Imports Jungle.JungleHarpl.JungleModules.UIControls
Imports Jungle.JungleIDE.JungleIdeSE
Imports Jungle.Desklets.SCC
Imports Jungle.Desklets.SCC.Common
Imports Jungle.Desklets
Imports Jungle.JungleSuperTree
Imports Jungle.JungleUtils.JCaches
Imports Jungle.JungleSystemPersistence.JungleSerialization
Imports Jungle.CustomForms
Imports TD.SandDock
Imports QWhale
Imports QWhale.Common
Imports QWhale.Editor
Imports QWhale.Syntax
Imports QWhale.Syntax.Schemes
Imports QWhale.Syntax.Parsers
Imports System.ComponentModel
Imports TD.SandBar
Imports Jungle.StartUp
Imports Jungle.JungleUtils.Javascript
Imports Jungle.JungleIdeSE.CodeModel
Imports Jungle.JungleUtils.Javascript.CodeModel
Imports JungleCore

Namespace MonkeyLanguage
Partial Class MonkeyLanguageDocument
    Inherits BaseLanguage

#Region "Members"

#End Region

#Region "Debuggers"

    ''' <summary>
    ''' When the activated dock control is a debugger window, the console switches to that
    ''' debugger's connection; any other dock control is ignored.
    ''' </summary>
    Public Sub Ev_DocControlActivated(ByVal sender As Object, ByVal e As DockControlEventArgs)
        Dim Text As DebugFrontEnd = TryCast(e.DockControl, DebugFrontEnd)
        If Text IsNot Nothing Then
            Padre.DCConsole.BringConnectionToFront(Text.Connection)
        End If
    End Sub

#End Region

#Region "Utilities"

    ''' <summary>
    ''' Builds the module-path switch for the Trans command line. The AdditionalModFolder preference
    ''' only decides whether the switch is emitted; the folders themselves come from
    ''' MonkModsFramework.RootModuleFolders.
    ''' </summary>
    Public Shared Function GetModPathParameter() As String
        Dim ModPath = ""
        Dim AdscaPath = Preferences.Prefs.Page("Monkey").Value("AdditionalModFolder", "")
        If AdscaPath <> "" Then
            Dim sb As New Text.StringBuilder
            sb.Clear()
            Dim Semicolon As Boolean = False
            ' Joins the root folders with ";" and no trailing separator: "C:\a" and "C:\b" give
            ' "C:\a;C:\b", so the result is  -modpath="C:\a;C:\b" .
            For Each d In MonkModsFramework.RootModuleFolders
                If Semicolon Then sb.Append(";")
                sb.Append(d)
                Semicolon = True
            Next
            ModPath = " -modpath=""" + sb.ToString + """"
        End If
        ' Padded with a space on each side so it can be concatenated between other arguments. When
        ' the preference is empty, only the two padding spaces around the trimmed empty string are
        ' returned.
        Return " " + MTrim(ModPath) + " "
    End Function

    Public Shared Function GetTransFilename() As String
        Return Preferences.MonkeyTransFile()
    End Function

    ''' <summary>
    ''' The debugger must be docked in the main window's docking engine before it can be opened;
    ''' otherwise the user only gets a message box.
    ''' </summary>
    Public Sub Ev_RequestDebuger(ByVal sender As JungleConnection)
        Dim Dbg = Debuggers.GetDebugger(sender)
        If Not Dbg.Manager Is Padre.DockingEngine Then
            MsgBox("There's no debug associated to this running connection")
            Exit Sub
        End If
        Dbg.Open()
    End Sub

    ''' <summary>
    ''' Splits a chunk of the process's standard output into lines, echoes each to the connection
    ''' and reacts to two known message prefixes. A chunk is not assumed to end on a line boundary,
    ''' so its last line is emitted even without a terminator.
    ''' </summary>
    Public Sub Ev_NewOutputByte(ByVal Connection As JungleConnection, ByVal OutByte As String)

        ' Static local, so one buffer per document instance is reused across calls; it is cleared
        ' before each chunk, so no text carries over from the previous chunk.
        Static _lineBuffer As New System.Text.StringBuilder(1024)

        _lineBuffer.Clear()
        Dim strings1 As New System.IO.StringReader(OutByte)

        While strings1.Peek <> -1
            Dim _Break As Boolean = False

            While strings1.Peek <> -1 And Not _Break
                Dim Line = strings1.Read
                ' LF (10) is dropped and CR (13) is kept and ends the line: "abc" CR LF "def"
                ' yields "abc" CR, then "def".
                If Line <> 10 Then _lineBuffer.Append(ChrW(Line))
                If Line = 13 Then
                    _Break = True
                End If
            End While

            Dim res = _lineBuffer.ToString
            _lineBuffer.Clear()

            Connection.AddText(res, False)

            ' On this Trans failure message, the directory named after the prefix is created so
            ' the next build can succeed, and the user is told twice: in a message box and in the
            ' connection output.
            If res.StartsWith("TRANS FAILED: Failed to create target project data dir:") Then
                Try
                    ' Mid is 1-based, so starting at prefix length + 1 takes the text immediately
                    ' after the colon.
                    IO.Directory.CreateDirectory(Mid(res, "TRANS FAILED: Failed to create target project data dir:".Length + 1))
                    MsgBox("Jungle Ide fixed a known Monkey X issue that prevented " +
                            "the creation of the build data folder." + Chr(13) +
                            "Building the project again may now work as expected.", MsgBoxStyle.Exclamation, "Jungle Ide fixed a build problem")
                    Connection.AddText("Jungle Ide fixed a known Monkey X issue that prevented " +
                            "the creation of the build data folder." + Chr(13) +
                            "Building the project again may now work as expected.")

                Catch ex As Exception
                    Connection.AddError("Could not create data folder at!")

                End Try

            End If

            ' Runtime errors reported by the program are raised through the RuntimeError handler
            ' and labelled with this document's short file name.
            If res.StartsWith("Monkey Runtime Error : ") Then
                RuntimeError.RuntimeError(Mid(res, "Monkey Runtime Error : ".Length), "runtime error: " + GetShortFileName(FileName))
            End If

        End While

    End Sub

    ''' <summary>
    ''' The connection's debugger is released before the base class drops the connection itself.
    ''' </summary>
    Public Overrides Sub RemoveConnection(ByVal Connection As JungleConnection)
        Debuggers.RemoveDebugger(Connection)
        MyBase.RemoveConnection(Connection)
    End Sub

    ''' <summary>
    ''' A fresh run starts with an empty debugger view, marked as running.
    ''' </summary>
    Public Sub ev_ConnectionStarted(ByVal connection As JungleConnection)
        Dim dbg = Debuggers.GetDebugger(connection)

        dbg.Clear()
        dbg.GuiStatus = DebugFrontEnd.DebuggerGuiStatus.Running

    End Sub

    ''' <summary>
    ''' Reads standard error, where the debugger's dumps arrive mixed with plain messages. A dump
    ''' may span several chunks, so the debugger's Status decides whether incoming text continues a
    ''' dump or is read as ordinary lines.
    ''' </summary>
    Public Sub Ev_NewErrorByte(ByVal Connection As JungleConnection, ByVal OutByte As String)

        Dim Parse = Debuggers.GetDebugger(Connection)

        ' While a dump is incomplete, the new chunk goes to the debugger first, and only the text
        ' NotifyDump returns is processed further.
        If Parse.Status = MonkeyDebugStatus.PartialDump Then OutByte = Parse.NotifyDump(OutByte)

        Dim sb As New Text.StringBuilder(1024)
        Dim strings1 As New System.IO.StringReader(OutByte)

        ' Lines are only parsed while the debugger reports Running; in any other status the chunk
        ' is not shown.
        If Parse.Status = MonkeyDebugStatus.Running Then
            While strings1.Peek <> -1

                Dim _Break2 As Boolean = False

                While strings1.Peek <> -1 And Not _Break2
                    Dim ascc = strings1.Read
                    If ascc <> 10 Then sb.Append(ChrW(ascc))
                    If ascc = 13 Then
                        _Break2 = True
                    End If
                End While
                Dim line = sb.ToString
                sb.Clear()

                ' A line starting with "{{~~" opens a dump. That line and the rest of the chunk go
                ' to NotifyDump, and reading restarts on whatever text it hands back.
                If line.StartsWith("{{~~") Then
                    OutByte = Parse.NotifyDump(line + strings1.ReadToEnd)
                    strings1 = New System.IO.StringReader(OutByte)
                    ' The dump did not finish in this chunk, so the remainder waits for the next
                    ' call, which takes the PartialDump path above.
                    If Parse.Status = MonkeyDebugStatus.PartialDump Then
                        Exit Sub
                    End If
                ElseIf line <> "" Then
                    ' Ordinary non-empty stderr lines are shown as warnings, not errors.
                    Connection.AddWarning(line, False)
                End If
            End While
        End If


    End Sub

    ''' <summary>
    ''' Runs when the process output ends. The debugger goes offline, and a non-zero exit code is
    ''' treated as a possible compilation failure.
    ''' </summary>
    Public Sub Ev_EndOutPut(ByVal Connection As JungleConnection)
        Dim Parse = Debuggers.GetDebugger(Connection)
        Parse.GuiStatus = DebugFrontEnd.DebuggerGuiStatus.OffLine

        Dim trd = Connection.Reader
        If trd IsNot Nothing Then
            ' The exit code is read only when the connection has a reader process; with no reader,
            ' nothing is reported.
            If trd.Process.ExitCode <> 0 Then
                Connection.AddError("Abnormal program termination.", False)
                Connection.AddError(" Exit code: " + CStr(trd.Process.ExitCode))
                Dim output = Connection.OutputStringBuilder.ToString
                Dim StringRead As New IO.StringReader(output)
                Dim ll As String = ""
                ' Keeps only the last line of all accumulated output, because that is where Trans
                ' prints the compile error parsed below.
                While StringRead.Peek <> -1
                    ll = StringRead.ReadLine
                End While
                Dim res = JumpToCompilationError(ll)
                If res <> "" Then
                    ' The PopUpCompileErrors preference chooses between a pop-up error and a
                    ' console line; in both cases the editor has already jumped to the error.
                    If CBool(Preferences.Prefs.Page("Monkey").Value("PopUpCompileErrors", True)) Then
                        RuntimeError.RuntimeError(res, "Compilation error")
                    Else
                        Connection.AddError("ATTENTION: Compilation error reported by Trans: " + res)
                    End If
                End If
            Else
                Connection.AddWarning("Process ended with return code 0 at " + Now.ToString)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Parses a Trans error line of the form path&lt;line&gt; : Error : text. For
    ''' "C:/game/main.monkey&lt;12&gt; : Error : Syntax error", the marker is found at 23, so FName
    ''' is "C:/game/main.monkey&lt;12". The "&lt;" sits at 0-based index 19, which cuts FName to
    ''' "C:/game/main.monkey". The description is "Syntax error" and the line is 12. Slashes become
    ''' the platform directory separator.
    ''' </summary>
    Public Shared Function GetCompilationErrorDetails(ByVal Line As String) As ErrorDetails
        Dim ind = InStr(Line, "> : Error :")
        Dim det As New ErrorDetails
        If ind > 0 Then
            Dim FName = Left(Line, ind - 1)
            Dim LastIndex = FName.LastIndexOf("<", StringComparison.OrdinalIgnoreCase)
            FName = Left(FName, LastIndex)
            Dim Descrip = MTrim(Mid(Line, ind + 11))
            FName = FName.Replace("/"c, IO.Path.DirectorySeparatorChar)
            ' FName is a prefix of Line, so the 0-based index of "<" plus 2 is the 1-based
            ' position just after it; Val reads the leading digits and stops at ">".
            Dim LineRef = CInt(Val(Mid(Line, LastIndex + 2)))
            det.Description = Descrip
            det.Document = FName
            det.Line = LineRef

        End If
        ' A line without the marker returns a default ErrorDetails, which the jump overload below
        ' treats as "no error".
        Return det
    End Function

    ''' <summary>
    ''' Details.Line is 1-based while the jump point is 0-based, hence the - 1. VB string comparison
    ''' treats an unset Document like "", so such details produce no jump and an empty result.
    ''' </summary>
    Public Shared Function JumpToCompilationError(ByVal Details As ErrorDetails) As String

        If Details.Document <> "" Then
            Padre.Jumps.JumpTo(Details.Document, New Point(0, Details.Line - 1), JumpManager.JumpPosition.[Default], True)
            Return Details.Description
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Convenience overload for raw output lines; returns the error description, or "" when the
    ''' line is not a recognizable compile error.
    ''' </summary>
    Public Shared Function JumpToCompilationError(ByVal LastLine As String) As String
        Return JumpToCompilationError(GetCompilationErrorDetails(LastLine))
    End Function

    ''' <summary>
    ''' Module scope and caches are rebuilt only when focus moves to a different file than the last
    ''' one entered; re-entering the same tab just refreshes highlighting.
    ''' </summary>
    Friend Overrides Sub ev_TabbedDocumentEnter()
        MyBase.ev_TabbedDocumentEnter()

        If DocKeywords IsNot Nothing AndAlso lastdoc <> FileName Then
            DocKeywords._ModulesScope = Nothing
            ' Clears the keyword caches of every open Monkey document, not only this one, because
            ' their module scopes may reference the file just entered.
            ClearCaches()
            InternalDefs()
        End If

        lastdoc = FileName

        GetHighLighting()

    End Sub

    ''' <summary>
    ''' Walks all loaded documents and skips those of other languages and those not yet parsed.
    ''' </summary>
    Public Shared Sub ClearCaches()
        For Each doc In DocCollection.Files
            Dim mn As MonkeyLanguageDocument = TryCast(doc, MonkeyLanguageDocument)
            If mn IsNot Nothing Then
                If mn.DocKeywords IsNot Nothing Then mn.DocKeywords.ClearCaches()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Refreshes the lexer's dynamic reserved words, which drive coloring of identifiers.
    ''' </summary>
    Public Sub GetHighLighting()
        ' With advanced coloring on, the dynamic list is emptied and only the additional keywords
        ' are loaded.
        If CBool(Preferences.Prefs.Page("Monkey").Value("Advancedcoloring", True)) Then

            If _mnkLexer IsNot Nothing Then
                If _mnkLexer.dynamicReswords IsNot Nothing Then
                    _mnkLexer.dynamicReswords.Clear()
                End If
            End If

            LoadAdditionalKeywords()

        Else
            ' Otherwise names are gathered from imported modules, and only when the document has
            ' at least one import; without imports the lexer is left unchanged.
            If DocKeywords IsNot Nothing AndAlso DocKeywords.Imports IsNot Nothing AndAlso DocKeywords.Imports.Count <> 0 Then
                Dim ImportScope = Intellisenser.GetModulesScope(DocKeywords, Nothing)
                If _mnkLexer IsNot Nothing Then

                    If _mnkLexer IsNot Nothing Then
                        If _mnkLexer.dynamicReswords IsNot Nothing Then
                            _mnkLexer.dynamicReswords.Clear()
                        End If
                    End If

                    ' Adds each imported module's short name and the names of its classes,
                    ' functions, globals, constants and interfaces. Contains guards against adding
                    ' a name twice.
                    For Each nk In ImportScope.Values
                        If nk IsNot Nothing Then
                            If Not _mnkLexer.dynamicReswords.Contains(nk.Shortname) Then
                                _mnkLexer.dynamicReswords.Add(nk.Shortname, nk.Shortname)
                            End If

                            If nk.Children IsNot Nothing Then
                                For Each k2 In nk.Children
                                    If k2.Kind = eKeywordType.Class Or _
                                       k2.Kind = eKeywordType.Function Or _
                                       k2.Kind = eKeywordType.Global Or _
                                       k2.Kind = eKeywordType.Const Or _
                                       k2.Kind = eKeywordType.Global Or _
                                       k2.Kind = eKeywordType.Interface Then
                                        If k2.Shortname IsNot Nothing Then
                                            If Not _mnkLexer.dynamicReswords.Contains(k2.Shortname) Then
                                                _mnkLexer.dynamicReswords.Add(k2.Shortname, k2.Shortname)
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                    Next

                    ' The document's own top-level declarations of the same kinds are added as
                    ' well.
                    If DocKeywords IsNot Nothing AndAlso DocKeywords.Children IsNot Nothing Then
                        For Each k2 In DocKeywords.Children
                            If k2.Kind = eKeywordType.Class Or _
                               k2.Kind = eKeywordType.Function Or _
                               k2.Kind = eKeywordType.Global Or _
                               k2.Kind = eKeywordType.Const Or _
                               k2.Kind = eKeywordType.Global Or _
                               k2.Kind = eKeywordType.Interface Then
                                If k2.Shortname IsNot Nothing Then
                                    If Not _mnkLexer.dynamicReswords.Contains(k2.Shortname) Then
                                        _mnkLexer.dynamicReswords.Add(k2.Shortname, k2.Shortname)
                                    End If
                                End If
                            End If
                        Next
                    End If

                    ' The lexer is re-run and the visible views repainted so the new word list
                    ' takes effect at once; the second view is repainted only when split view is
                    ' showing.
                    LoadAdditionalKeywords()
                    _mnkLexer.Update()
                    If EditorOpen Then
                        EditorControl.View1.Refresh()
                        If EditorControl.View2.Visible Then
                            EditorControl.View2.Refresh()
                        End If
                    End If

                End If
            End If

        End If
    End Sub

    Friend Overrides Sub ev_TabbedDocumentLeave()
        MyBase.ev_TabbedDocumentLeave()
    End Sub

    ''' <summary>
    ''' Finds the keyword under the caret. The word is first extended to the right to its end, so
    ''' member lookup sees the whole identifier and not just the part left of the caret.
    ''' </summary>
    Public Function GetCurrentWordKW(ByVal StopOnType As Boolean) As ElementRequest
        Dim ln = TextSource.Lines(TextSource.Position.Y)
        Dim WordLen As Integer = 0
        ' Counts identifier characters (ASCII letters, digits, underscore) from the caret onward.
        ' With the caret inside "Update" after "Upd", WordLen becomes 3.
        For iox As Integer = TextSource.Position.X To ln.Length - 1
            Dim ch = ln.Chars(iox)
            If (ch >= "a"c AndAlso ch <= "z"c) OrElse (ch >= "A"c AndAlso ch <= "Z"c) _
            OrElse ch = "_"c OrElse (ch >= "0"c AndAlso ch <= "9"c) Then
                WordLen += 1
            Else
                Exit For
            End If
        Next
        Dim Pos As New Point(TextSource.Position.X + WordLen, TextSource.Position.Y)
        ' The line is cut at the word's end, and GetMemeberKeyword resolves the member chain
        ' ending there; only the first match is returned, or Nothing.
        ln = Left(TextSource.Lines(TextSource.Position.Y), Pos.X)
        Dim Els = GetMemeberKeyword(ln, Pos, StopOnType, True)
        If Els IsNot Nothing AndAlso Els.First IsNot Nothing Then Return Els.First.Value
        Return Nothing
    End Function

    ''' <summary>
    ''' Opens the file that declares the word under the caret, loading it if needed, and centers the
    ''' view on the declaring line.
    ''' </summary>
    Public Overrides Sub JumpToDefinition()
        Dim KeyWR = GetCurrentWordKW(True)
        If KeyWR IsNot Nothing Then
            If KeyWR.RequestedItem.DefinitionFile IsNot Nothing Then
                Dim defFile = KeyWR.RequestedItem.DefinitionFile
                Dim PDoc As BaseLanguage
                If Not DocCollection.IsFileLoaded(defFile) Then
                    PDoc = DocCollection.LoadAFile(defFile, True)
                Else
                    PDoc = DocCollection.GetFileLoaded(KeyWR.RequestedItem.DefinitionFile)
                End If

                If PDoc Is Nothing Then
                    WriteInConsole("The target document can't be found: " + KeyWR.RequestedItem.DefinitionFile, True)
                    Exit Sub
                End If
                Dim pdocker = CType(PDoc, BaseLanguage)
                ' The target's definitions are parsed before its lines are read, so a file loaded
                ' just now is ready.
                pdocker.InternalDefs()
                Dim Line2 = pdocker.TextSource.Lines(KeyWR.RequestedItem.DefinitionLine - 1)
                ' DefinitionLine is 1-based, so - 1 selects the row. The column is InStr's
                ' position of the short name in that line, or 0 when it does not occur.
                Padre.Jumps.JumpTo(PDoc.FileName, New Point(InStr(Line2, KeyWR.RequestedItem.Shortname), KeyWR.RequestedItem.DefinitionLine - 1), JumpManager.JumpPosition.Centered, True)
            End If
        Else
            WriteInConsole("Could not find the declaration point.", True)
        End If
    End Sub

    ''' <summary>
    ''' On each edited line, decides whether to insert the closing keyword for the block the new
    ''' text opens. Returns True when any completion was inserted; returns False when
    ''' auto-completion is disabled or the editor is closed.
    ''' </summary>
    Friend Overrides Function PerformCompletionCheck(ByVal OldString As String, ByVal NewString As String) As Boolean

        If Not CBool(Preferences.Prefs.Page("Monkey").Value("AUTOCOMPLETION", "True")) Then Return False

        Dim OldStyle = CBool(Preferences.Prefs.Page("Monkey").Value("COMPLETEOLDSTYLE", "true"))

        If EditorOpen Then

            Dim lscope = Intellisenser.GetLocalScope(DocKeywords, EditorControl.Codigo2.Position.Y)
            Dim CanMultiLine As Boolean = False

            ' Inside an interface, Method and Function lines are declarations without bodies, so
            ' they are not given a closing line.
            If lscope.Length > 0 AndAlso lscope(UBound(lscope)).Kind = eKeywordType.Interface Then CanMultiLine = True

            Dim Completing As Boolean = False

            Dim cls = Preferences.Prefs.Page("Monkey").Value("CompleteClass", "End")
            Dim intr = Preferences.Prefs.Page("Monkey").Value("CompleteInterface", "End")
            Dim meth = Preferences.Prefs.Page("Monkey").Value("CompleteMethod", "End")
            Dim func = Preferences.Prefs.Page("Monkey").Value("CompleteFunction", "End")
            Dim whil = Preferences.Prefs.Page("Monkey").Value("CompleteWhile", "Wend")
            Dim four = Preferences.Prefs.Page("Monkey").Value("CompleteFor", "Next")
            Dim selt = Preferences.Prefs.Page("Monkey").Value("CompleteSelect", "End")
            Dim ify = Preferences.Prefs.Page("Monkey").Value("CompleteIf", "EndIf")
            Dim trye = Preferences.Prefs.Page("Monkey").Value("CompleteTry", "End")

            ' VB Or does not short-circuit, so every keyword check runs in this order even after
            ' an earlier one matched.
            Completing = CheckCompletion("CLASS", NewString, cls, OldString) Or Completing

            Completing = CheckCompletion("INTERFACE", NewString, intr, OldString) Or Completing

            If Not CanMultiLine Then Completing = CheckCompletion("METHOD", NewString, meth, "abstract", "", OldString) Or Completing
            If Not CanMultiLine Then Completing = CheckCompletion("FUNCTION", NewString, func, "abstract", "", OldString) Or Completing

            Completing = CheckCompletion("WHILE", NewString, whil, OldString) Or Completing
            Completing = CheckCompletion("#REM", NewString, "#END", OldString) Or Completing
            Completing = CheckCompletion("FOR", NewString, four, OldString) Or Completing
            ' Chr(1) separates two inserted lines: Try receives a Catch line and then its closer.
            Completing = CheckCompletion("TRY", NewString, "Catch err:Throwable" + Chr(1) + trye, OldString) Or Completing
            ' Select uses Chr(1) alone, so an empty first line is inserted before the closer, and
            ' the caret line receives "Case " after the indent.
            Completing = CheckCompletion("SELECT", NewString, selt, Chr(1), "Case ", OldString) Or Completing

            Dim mycm = MTrim(NewString)
            ' If is completed only when the trimmed line starts with "if" followed by a space, "("
            ' or "[", and the parser confirms a multi-line If, so single-line Ifs get no EndIf.
            If (Begins(mycm, "if ") OrElse Begins(mycm, "if(")) Or Begins(mycm, "if[") Then
                If MonkeyDocParser.IsMultilineIf(NewString) Then
                    Completing = CheckCompletion("IF", NewString, ify, OldString) Or Completing
                End If
            End If

            Return Completing
        End If
        Return False
    End Function

    ''' <summary>
    ''' Shorter overload: passes a fixed exception string and no first prompt.
    ''' </summary>
    Private Function CheckCompletion(ByVal Str As String, ByVal CurrentString As String, _
        ByVal CompleteWord As String, ByVal OldString As String) As Boolean
        Return CheckCompletion(Str, CurrentString, CompleteWord, "!·$%&/()=?ºª\<>{}CONSTANTINOPLA", "", OldString)
    End Function

    ''' <summary>
    ''' Inserts CompleteWord on new line(s) below the caret when the trimmed line contains the
    ''' keyword followed by a space, "(" or "[". Matching ignores case, because both sides are
    ''' uppercased.
    ''' </summary>
    Private Function CheckCompletion(ByVal Str As String, ByVal aux As String, _
        ByVal CompleteWord As String, ByVal Exception As String, ByVal FirstPrompt As String, ByVal OldString As String) As Boolean

        Dim ReturnValue = False

        Static _completionBusy As Boolean = False

        ' Static flag, per instance. A completion triggered while another is inserting text
        ' returns False and inserts nothing.
        If _completionBusy Then Return False
        _completionBusy = True

        Dim Prefix = MTrim(aux)
        Str = UCase(RTrim(Str))

        ' IgnoreCompletion is a one-shot flag: it suppresses this single check and is reset, and
        ' the busy flag is released first so later checks still run.
        If EditorControl.IgnoreCompletion Then EditorControl.IgnoreCompletion = False : _completionBusy = False : Return False

        Dim Contains = Function(Text As String) As Boolean
                           If InStr(UCase(Prefix), Text) > 0 Then Return True
                           Return False
                       End Function

        ' Matches anywhere in the line: "class Foo" becomes "CLASS FOO", which contains "CLASS ".
        If Contains(Str & " ") Or Contains(Str & "(") Or Contains(Str & "[") Then
            ReturnValue = True

            ' BeginUpdate and EndUpdate batch all the insertions into one editor update.
            EditorControl.Codigo2.Source.BeginUpdate()
            Dim vv As New Point
            vv.X = EditorControl.Codigo2.Position.X
            vv.Y = EditorControl.Codigo2.Position.Y

            ' With Chr(1) present, the text before it goes on the first new line and the text
            ' after it on a second line.
            If InStr(CompleteWord, Chr(1)) > 0 Then
                EditorControl.Codigo2.Source.NewLineBelow()
                EditorControl.Codigo2.Source.Insert(Left(CompleteWord, InStr(CompleteWord, Chr(1)) - 1))

                EditorControl.Codigo2.Source.NewLineBelow()
                EditorControl.Codigo2.Source.Insert(Mid(CompleteWord, InStr(CompleteWord, Chr(1)) + 1))

            Else


                EditorControl.Codigo2.Source.NewLineBelow()
                EditorControl.Codigo2.Source.Insert(CompleteWord)

            End If

            ' The caret goes back to where it was before the closer lines were added, so the
            ' indentation below is inserted there and not after the closer.
            EditorControl.Codigo2.Position = vv

            ' The indent follows the editor preference: spaces equal to the first tab stop, or a
            ' single tab character.
            If CBool(Preferences.Prefs.Page("Editor").Value("TABARESAPACES", "False")) Then
                EditorControl.Codigo2.Source.Insert(Space(EditorControl.Codigo2.Lines.TabStops(0)) + FirstPrompt)
            Else
                EditorControl.Codigo2.Source.Insert(vbTab + FirstPrompt)
            End If
            EditorControl.Codigo2.Source.EndUpdate()
        End If
        _completionBusy = False
        Return ReturnValue
    End Function


#End Region

#Region "Monkey framework and debugging"

    ''' <summary>
    ''' Returns the shared array itself, so writing ValidTargets(0) changes
    ''' MonkModsFramework.Targets.
    ''' </summary>
    Public Shared ReadOnly Property ValidTargets() As String()
        Get
            Return MonkModsFramework.Targets
        End Get
    End Property

    ''' <summary>
    ''' Runs the Trans compiler with no arguments and a hidden window, and reads the target list
    ''' from its output. If the compiler file does not exist, nothing runs and the targets are left
    ''' as they were.
    ''' </summary>
    Public Shared Sub RefreshValidTargets(ByVal SaveDB As Boolean)
        Dim MyProc As New Process
        MyProc.StartInfo.RedirectStandardError = True
        MyProc.StartInfo.RedirectStandardOutput = True
        MyProc.StartInfo.RedirectStandardInput = True
        MyProc.StartInfo.UseShellExecute = False
        MyProc.StartInfo.FileName = GetTransFilename()
        MyProc.StartInfo.CreateNoWindow = True
        If System.IO.File.Exists(MyProc.StartInfo.FileName) Then
            MyProc.Start()
            WriteInConsole("", True)
            WriteInConsole("Calling the Trans Compiler to get the list of supported targets...", True)
            ' Waits for the process to exit before reading any of its output.
            Do
            Loop While Not MyProc.HasExited
            Dim ss = MyProc.StandardOutput.ReadToEnd
            Dim str1 As New System.IO.StringReader(ss)
            Dim readed As Boolean = False
            While str1.Peek <> -1
                Dim sss = str1.ReadLine
                ' "Valid targets:" is 14 characters long, so Mid from 15 takes the rest of the
                ' line, which Parametrize splits on spaces into the new target list.
                If Begins(sss, "Valid targets:") Then
                    WriteInConsole(sss, True)
                    sss = MTrim(Mid(sss, 15))
                    Dim ars = Parametrize(CChar(" "), sss, False, False)
                    MonkModsFramework.Targets = ars
                    readed = True
                ElseIf Begins(sss, "TRANS monkey compiler") Then
                    WriteInConsole(sss, True)
                End If
            End While
            If readed Then

                Dim mous = Padre.Cursor

                ' The wait cursor is set only when the call is on the UI thread, since the same
                ' method may be reached from another thread.
                If Not Padre.InvokeRequired Then Padre.Cursor = Cursors.WaitCursor

                If SaveDB Then
                    MonkeyLoader.SerializeMonkeyDB()
                End If

                If Not Padre.InvokeRequired Then Padre.Cursor = mous

            Else
                ' When no target line was found, the list falls back to the single DefaultTarget
                ' preference, so the toolbar always has one target.
                MonkModsFramework.Targets = New String(0) {}
                ValidTargets(0) = Preferences.Prefs.Page("Monkey").Value("DefaultTarget", "Html5_Game")
                MsgBox("Could not get the list of avaliable targets. Cerberus X is misconfigured or the Cerberus X compiler is failing to provide target availability information." + Chr(13) +
                          "Jungle Ide has enabled the default compilation target, but it was unable to check for its viability with the Trans tool due to trans tool failing.")
                WriteInConsole("Could not get the list of valid targets!", True)
                WriteInConsole("", True)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reuses the menu item's activation handler, so both entry points refresh targets the same
    ''' way.
    ''' </summary>
    Public Overrides Sub EventRefreshAvailableTargets()
        MnuRefreshAvailableTargets.PerformActivate()
    End Sub

    ''' <summary>
    ''' Prepares the toolbar for Monkey builds: enables the combos, fills targets, configurations
    ''' and build modes, and completes any empty part of CompilerConfiguration.
    ''' </summary>
    Public Overrides Sub OrganizeCompiler()
        Padre.ButBuildAndRun.Enabled = True
        Padre.CmbTarget.Enabled = True
        Padre.CmbTarget.Items.Clear()
        Padre.CmbConfiguration.Enabled = True
        Padre.CmbConfiguration.Items.Clear()
        Padre.CmbBuildMode.Items.Clear()
        Padre.CmbBuildMode.Enabled = True
        Padre.ButRefreshTargets.Enabled = True

        ' Targets are fetched only on first use and saved to the database; later calls reuse the
        ' cached list.
        If ValidTargets Is Nothing Then
            RefreshValidTargets(True)
        End If

        ' The compiler could not provide targets (for example, a missing Trans file), so a
        ' one-element list from the DefaultTarget preference is used.
        If ValidTargets Is Nothing Then
            JungleCore.IOUtils.Msg("Unable to dermine available targets")
            MonkModsFramework.Targets = New String(0) {}
            ValidTargets(0) = Preferences.Prefs.Page("Monkey").Value("DefaultTarget", "Html5_Game")
        End If

        Padre.CmbTarget.Items.Clear()

        If ValidTargets IsNot Nothing Then
            For Each fs In ValidTargets
                Padre.CmbTarget.Items.Add(fs)
            Next
        End If

        Padre.CmbConfiguration.Items.Add("debug")
        Padre.CmbConfiguration.Items.Add("release")
        Padre.CmbBuildMode.Items.Add("update")
        Padre.CmbBuildMode.Items.Add("build")
        Padre.CmbBuildMode.Items.Add("run")
        Padre.CmbBuildMode.Items.Add("clean")
        Padre.CmbBuildMode.Items.Add("bypass")
        Dim TargetIniMonkey As String
        TargetIniMonkey = Preferences.Prefs.Page("Monkey").Value("DefaultTarget", "html5_Game")
        Dim valued As Boolean = False
        ' The preferred target is compared with each listed name through StrEquals and replaced by
        ' the list's own spelling, so the combo text matches an existing item.
        For Each s In ValidTargets
            If StrEquals(TargetIniMonkey, s, -1) Then
                TargetIniMonkey = s
                valued = True
                Exit For
            End If
        Next
        ' Without a match, the first listed target is chosen.
        If Not valued And ValidTargets.Length > 0 Then
            TargetIniMonkey = ValidTargets(0)
        End If
        ' Each empty field is filled on its own by building a new configuration that keeps the
        ' other two fields. An empty configuration becomes "debug" with target TargetIniMonkey and
        ' mode "run".
        If CompilerConfiguration.TargetName = "" Then
            CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(TargetIniMonkey, CompilerConfiguration.Configuration, CompilerConfiguration.BuildMode)
        End If
        If CompilerConfiguration.Configuration = "" Then
            CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(CompilerConfiguration.TargetName, "debug", CompilerConfiguration.BuildMode)
        End If
        If CompilerConfiguration.BuildMode = "" Then
            CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(CompilerConfiguration.TargetName, CompilerConfiguration.Configuration, "run")
        End If

        ' The combos are written only while their control still exists, because this can run when
        ' the main window is closing.
        If Not Padre.CmbTarget.ComboBox.IsDisposed Then

            Padre.CmbTarget.ComboBox.Text = CompilerConfiguration.TargetName
            Padre.CmbBuildMode.ComboBox.Text = CompilerConfiguration.BuildMode
            Padre.CmbConfiguration.ComboBox.Text = CompilerConfiguration.Configuration
        End If

    End Sub

#End Region

End Class
End Namespace
