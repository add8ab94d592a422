' Resolves generic Monkey types into concrete member trees, and runs an external checker in the
' background to collect compile errors for an open file. ProcessGenericsIntoTemplate takes an
' element request and handles it in one of two ways: it points an array at the framework's array
' class, or it copies the template's members onto the instance. In the second case it maps each
' generic parameter name to the instance's argument by position, then rewrites member return types
' and generic arguments from that map, recursing into members whose type changed.
' MonkeyCompilationCluster launches the checker on a cluster file and answers its Redirect and
' data prompts over standard input. It gathers error lines into a pending list, swaps that list
' into ErrorsList when output ends, and raises FlagNeedRefresh on any change; a shared timer kills
' runs that last longer than ninety seconds.
Imports Jungle.CodeModel
Imports JungleCore

Imports BDLib
Imports System.Collections.Generic
Imports System.IO


Namespace MonkeyLanguage

''' <summary>
''' Fills an instance's DataKind with a copy of its template's members, with generic parameters
''' replaced by the instance's concrete arguments. TemplatePairing can be pre-filled by the caller
''' before ProcessTemplateAndArrays runs.
''' </summary>
Class ProcessGenericsIntoTemplate

    Private item As ElementRequest

    Private Function instance() As KeyWord
        Return item.RequestedItem
    End Function
    Private Function template() As KeyWord
        Return item.TemplateProvider
    End Function

    Public TemplatePairing As New Dictionary(Of String, KeyWord)
    Public OverridenSourceDoc As KeyWord

    Sub New(ByVal item As ElementRequest)
        Me.item = item

    End Sub

    ''' <summary>
    ''' The Static local lives per object in a non-shared method, so the document is resolved on the
    ''' first call and reused afterwards. OverridenSourceDoc therefore has to be set before any
    ''' call, as the With initializer in ProcessUnlexedReturns does.
    ''' </summary>
    Private Function instanceDoc() As KeyWord
        Static d As KeyWord

        If d Is Nothing Then
            If OverridenSourceDoc Is Nothing Then
                d = Intellisenser.GetDocument(instance)
            Else
                d = Intellisenser.GetDocument(OverridenSourceDoc)
            End If

        End If
        Return d

    End Function

    ''' <summary>
    ''' Arrays are handled only by PrepareArrays and skip generic pairing. The SemantedMembers check
    ''' means an instance that is already filled is never processed twice, which also ends the
    ''' recursion started from ProcessUnlexedReturns.
    ''' </summary>
    Sub ProcessTemplateAndArrays()
        If Not PrepareArrays(item) Then
            If template() IsNot Nothing Then
                If instance.DataKind.SemantedMembers Is Nothing Then
                    instance.DataKind.DataKindTemplate = template()

                    ' The template's members are semi-cloned rather than shared, so the rewriting
                    ' in CalculatePairing changes only this instance's copy.
                    instance.DataKind.SemantedMembers = template.SemiClone(True)

                    Dim paired As Boolean = False
                    ' Pairs names by position. For a template with generics [T] and an instance
                    ' with arguments [Int], TemplatePairing("T") becomes a clone of Int. Extra
                    ' template parameters beyond the instance's argument count stay unpaired, and
                    ' a repeated name keeps the later argument.
                    For i = 0 To template().GenericsTemplate.Count - 1
                        If i >= instance().GenericsTemplate.Count Then Exit For
                        If template().GenericsTemplate(i) IsNot Nothing Then
                            Dim name As String = template().GenericsTemplate(i).Shortname
                            If TemplatePairing.ContainsKey(name) Then
                                TemplatePairing(name) = instance().GenericsTemplate(i).SemiClone(True)
                            Else
                                TemplatePairing.Add(name, instance().GenericsTemplate(i).SemiClone(True))
                            End If
                            paired = True
                        End If
                    Next

                    ' Only logs a diagnostic when the requested item's own return type names a
                    ' paired generic parameter; nothing is changed here.
                    If item.RequestedItem.UnlexedReturns IsNot Nothing AndAlso TemplatePairing.ContainsKey(item.RequestedItem.UnlexedReturns) Then
                        StartUp.WriteInConsole("Found element " & item.RequestedItem.Shortname, True)
                    End If

                    If paired OrElse TemplatePairing.Count <> 0 Then
                        CalculatePairing()
                    End If

                End If

            End If

        End If
    End Sub

    ''' <summary>
    ''' Requires SemantedMembers to be set, which ProcessTemplateAndArrays does just before calling
    ''' this.
    ''' </summary>
    Public Sub CalculatePairing()

        For Each child As KeyWord In instance.DataKind.SemantedMembers.Children
            Me.ProcessUnlexedReturns(child)
            RecursiveForElement(child)
        Next


    End Sub

    ''' <summary>
    ''' When a member's return type is a paired parameter, such as "T" paired with Int, the member's
    ''' return becomes "Int" and takes Int's generic arguments. Its template provider is then
    ''' re-solved, and a nested processor fills its own members using the same source document. self
    ''' and super are left as they are. Any exception is logged and swallowed, so one bad member
    ''' does not stop the loop in CalculatePairing.
    ''' </summary>
    Public Sub ProcessUnlexedReturns(ByVal element As KeyWord)
        If Not String.Equals(element.Shortname, "self", StringComparison.OrdinalIgnoreCase) AndAlso
            Not String.Equals(element.Shortname, "super", StringComparison.OrdinalIgnoreCase) Then
            Try

                If element.UnlexedReturns IsNot Nothing Then

                    If TemplatePairing.ContainsKey(element.UnlexedReturns) Then
                        Dim kw As KeyWord = TemplatePairing(element.UnlexedReturns).SemiClone(True)
                        element.UnlexedReturns = kw.Shortname
                        element.GenericsTemplate = kw.GenericsTemplate.ToList

                        Dim proc As New TemplateProviderSolver(instanceDoc, element, New Dictionary(Of String, KeyWord))
                        proc.DetermineTemplateProvider()
                        Dim p As New ElementRequest
                        p.ArrayPresent = False
                        If element.DataKind IsNot Nothing AndAlso element.DataKind.DataKindTemplate IsNot Nothing Then
                            p.TemplateProvider = element.DataKind.DataKindTemplate.SemiClone(True)
                        End If
                        p.RequestedItem = element
                        Dim pr As New ProcessGenericsIntoTemplate(p) With {.OverridenSourceDoc = instanceDoc}
                        pr.ProcessTemplateAndArrays()
                    End If
                End If
            Catch ex As Exception
                StartUp.WriteInConsole(ex.Message, True)
            End Try

        End If



    End Sub

    ''' <summary>
    ''' Rewrites each generic argument of the element that names a paired parameter, changing both
    ''' its return and its short name. It then re-solves the template provider of every argument,
    ''' including arguments that were not rewritten.
    ''' </summary>
    Private Sub RecursiveForElement(ByVal element As KeyWord)

        If Not String.Equals(element.Shortname, "self", StringComparison.OrdinalIgnoreCase) AndAlso
            Not String.Equals(element.Shortname, "super", StringComparison.OrdinalIgnoreCase) Then

            If element.GenericsTemplate IsNot Nothing AndAlso element.GenericsTemplate.Count > 0 Then

                For i = 0 To element.GenericsTemplate.Count - 1
                    Dim item As KeyWord = CType(element.GenericsTemplate(i), KeyWord)
                    If item.UnlexedReturns IsNot Nothing AndAlso TemplatePairing.ContainsKey(item.UnlexedReturns) Then
                        Dim kw As KeyWord = TemplatePairing(item.UnlexedReturns)
                        item.UnlexedReturns = kw.Shortname
                        item.Shortname = kw.Shortname
                        item.GenericsTemplate = kw.GenericsTemplate.ToList

                    End If
                    Dim proc As New TemplateProviderSolver(instanceDoc, item, New Dictionary(Of String, KeyWord))
                    proc.DetermineTemplateProvider()

                Next

            End If
            If element.UnlexedReturns IsNot Nothing AndAlso TemplatePairing.ContainsKey(element.UnlexedReturns) Then


            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns True only for an array item whose request has not been flagged ArrayPresent. The
    ''' item then uses the "array" class from the "monkey.lang" framework module as its template
    ''' provider. If either lookup finds nothing, First throws, the exception is swallowed, and the
    ''' method returns False.
    ''' </summary>
    Function PrepareArrays(ByVal Result As ElementRequest) As Boolean

        If Result.RequestedItem.Array And Not Result.ArrayPresent Then

            Try
                Static framework As KeyWord = (From Doc1 In MonkeyLanguageDocument.MonkModsFramework.Framework.Children Where Doc1.ModulePath = "monkey.lang").First
                Static MonkLang As KeyWord = (From KW1 In framework.Children Where KW1.Kind = eKeywordType.Class AndAlso String.Equals(KW1.Shortname, "array", StringComparison.OrdinalIgnoreCase)).First

                Result.TemplateProvider = MonkLang
                Return True
            Catch

            End Try

        End If

        Return False

    End Function

End Class

''' <summary>
''' Runs one background check of a file and keeps its error list. Callers read ErrorsList and
''' AnaliticsList, and use FlagNeedRefresh to learn when either has changed.
''' </summary>
Public Class MonkeyCompilationCluster
    Friend WithEvents Reader As New TReader
    Friend WithEvents temporizador As Windows.Forms.Timer
    Public Property CompilationNeeded As Boolean = False
    Public Property ClusterID As String
    Public Property Running As Boolean = False
    Public Property ErrorsList As New List(Of ErrorDetails)
    Public Property FlagNeedRefresh As Boolean = False
    Private TempList As List(Of ErrorDetails)
    ''' <summary>
    ''' Set while GetSignature pumps messages, so that a PerformCompilation re-entered through
    ''' DoEvents returns at once.
    ''' </summary>
    Private GettingSignature As Boolean = False
    Private SignatureResult As String = ""
    Private allread As Boolean = False
    ''' <summary>
    ''' Shared, so the version comparison runs once per application run across all clusters. It is
    ''' reset on a copy failure so the next compilation tries again.
    ''' </summary>
    Private Shared CompilerVersionCheckDone As Boolean = False
    Friend Shared filesCache As New BackgroundFilesManager

    Public Enum CompResult
        Correct
        Unmatched
    End Enum

    ''' <summary>
    ''' The early exits return 0, which is CompResult.Correct, the same as a started run.
    ''' CompilationNeeded is cleared before the configuration and bypass checks, so those exits also
    ''' clear it.
    ''' </summary>
    Public Function PerformCompilation() As CompResult

        If Running = True Then Exit Function
        If Padre.DCSolutionExplorer.Solution.LoadingSolution Then Return 0
        If GettingSignature = True Then Return 0
        Dim dd As BaseLanguage = DocCollection.GetFileLoaded(ClusterID)
        If dd Is Nothing Then
            WriteInConsole("Unmatched compilation cluster!", True)
            Return CompResult.Unmatched
        End If

        CompilationNeeded = False

        Dim Compiler As String
        Dim Parameters As String
        Dim Configuration = Preferences.Prefs.Page("Monkey").Value("MonkeyFolder", "?")
        If Configuration = "?" Then Exit Function

        If Not Configuration.EndsWith("\") Then Configuration = Configuration & "\"
        ' For a folder "C:\Monkey" the tool becomes "C:\Monkey\bin\junglembc2.exe". The arguments
        ' are -check, the target, the config, the mod path and the quoted file name.
        Compiler = Configuration & "bin\junglembc2.exe"
        Parameters = " -check "
        Parameters &= "-target=" & dd.CompilerConfiguration.TargetName & " "
        Parameters &= "-config=" & dd.CompilerConfiguration.Configuration & " "
        Dim modPath As String = MonkeyLanguageDocument.GetModPathParameter()
        Parameters &= modPath
        Parameters &= """" & dd.FileName & """"

        If dd.CompilerConfiguration.BuildMode = "bypass" Then Return 0
        TempList = New List(Of ErrorDetails)

        ' Events from the main reader stay off while the copy and the signature check run, and are
        ' switched back on just before the real run starts.
        Reader.AsyncEvents = False

        If Not IO.File.Exists(Compiler) Then
            Try
                WriteInConsole("Installing the background compiler...", True)
                IO.File.Copy(AppPath() & "\junglembc.exe", Compiler)
            Catch ex As Exception
                WriteInConsole(ex.Message, True)
                CompilerVersionCheckDone = False
            End Try
        Else
            ' The installed copy is replaced when the first line of output from running it without
            ' arguments differs from that of the copy bundled next to the application.
            If Not CompilerVersionCheckDone Then
                CompilerVersionCheckDone = True
                Dim sig As String = GetSignature(Compiler)
                Dim siginc As String = GetSignature(AppPath() & "\junglembc.exe")
                If sig <> siginc Then
                    WriteInConsole("Updating Background Compiler...", True)
                    Try
                        IO.File.Copy(AppPath() & "\junglembc.exe", Compiler, True)
                        WriteInConsole(siginc, True)
                    Catch ex As Exception
                        WriteInConsole(ex.Message, True)
                        CompilerVersionCheckDone = False
                    End Try
                Else
                    WriteInConsole("Background compiler: " & sig, True)
                End If
                Running = False
            End If
        End If
        If IO.File.Exists(Compiler) Then
            Running = True
            ' lastime marks the start of this run, and the timer measures its timeout from it.
            lastime = Now
            Reader.AsyncEvents = True
            Reader.EmpezarLectura(Compiler, Application.StartupPath, Parameters, System.Diagnostics.ProcessPriorityClass.BelowNormal, "")
        End If
        Return CompResult.Correct

    End Function

    ''' <summary>
    ''' Runs the tool with no arguments in its own folder and blocks while pumping UI messages until
    ''' standard output ends. It returns the first output line, or "" if there was none. Data
    ''' prompts are still answered during this time.
    ''' </summary>
    Private Function GetSignature(ByVal compiler As String) As String
        GettingSignature = True
        Dim reader2 As TReader = New TReader
        SignatureResult = ""
        allread = False

        reader2.AsyncEvents = True
        reader2.AsyncEnding = True

        AddHandler reader2.NewErrorByte, AddressOf Reader_NewErrorByte
        AddHandler reader2.NewOutputData, AddressOf Me.GetSignatureOutput
        AddHandler reader2.EndStandardOutput, AddressOf Me.GetSignatureEnd
        reader2.EmpezarLectura(compiler, UltraStrings.GetFolder(compiler), "", ProcessPriorityClass.Normal, "")
        reader2.AsyncEnding = True
        Do Until allread = True
            Threading.Thread.Sleep(1)
            Application.DoEvents()
        Loop
        Try
            If reader2.Process.HasExited = False Then
                reader2.Process.Kill()
            End If
        Catch
        End Try
        RemoveHandler reader2.NewErrorByte, AddressOf Reader_NewErrorByte
        RemoveHandler reader2.NewOutputData, AddressOf Me.GetSignatureOutput
        RemoveHandler reader2.EndStandardOutput, AddressOf Me.GetSignatureEnd

        ' Output lines are joined with vbCr, so cutting at the first vbCr keeps only the first
        ' line.
        If InStr(SignatureResult, vbCr) Then
            SignatureResult = Left(SignatureResult, InStr(SignatureResult, vbCr) - 1)
        End If
        GettingSignature = False
        Return SignatureResult
    End Function

    Private Sub GetSignatureEnd(ByVal sender As TReader)
        allread = True
    End Sub

    ''' <summary>
    ''' Splits streamed chunks into lines. LF ends a line and CR is dropped. A trailing piece with
    ''' no LF is held in remaind and joined to the next chunk, unless it ends with "&gt;", because
    ''' prompts end with "&gt;" and no newline while the tool waits for an answer. For example,
    ''' "ab\ncd" handles "ab" and holds "cd".
    ''' </summary>
    Private Sub GetSignatureOutput(ByVal sender As TReader, ByVal outbyte As String)
        Static remaind As String = ""
        Dim vr As New StringReader(remaind & outbyte)
        Dim vl As New Text.StringBuilder
        Do While vr.Peek <> -1
            Dim flagend As Boolean = False
            Dim isLineEnd As Boolean = False
            vl.Clear()
            Do Until flagend
                Dim nextchar As Char = ChrW(vr.Read)
                If nextchar = vbLf Then
                    flagend = True
                    isLineEnd = True
                ElseIf nextchar = vbCr Then
                Else
                    vl.Append(nextchar)
                End If
                If vr.Peek = -1 Then
                    flagend = True
                End If
            Loop
            Dim ln As String = vl.ToString
            If isLineEnd = False And ln.EndsWith(">") = False Then
                remaind = ln
                Exit Sub
            Else

                If ln.StartsWith("data|") Then
                    DataRequest(Mid(ln, 6), sender)
                Else
                    SignatureResult &= ln & vbCr
                End If
            End If

        Loop
        remaind = ""
    End Sub
    Friend Delegate Sub EndRead(ByVal r As TReader)
    ''' <summary>
    ''' Output events can arrive off the UI thread, so the handler re-invokes itself on Padre. An
    ''' Invoke failure is swallowed.
    ''' </summary>
    Private Sub Reader_EndStandardOutput(ByVal sender As JungleCore.TReader) Handles Reader.EndStandardOutput
        If Padre.InvokeRequired Then
            Dim d As New EndRead(AddressOf Reader_EndStandardOutput)
            Try
                Padre.Invoke(d, New Object() {sender})
            Catch
            End Try
        Else

            ' The lists differ if they have different counts or if any pair at the same index
            ' differs in line, document or description. Only a difference sets FlagNeedRefresh,
            ' but the new list is always swapped in and Running is always cleared.
            Dim di As Boolean = False
            If TempList.Count <> ErrorsList.Count Then
                di = True
            Else
                For i = 0 To TempList.Count - 1
                    Dim a, b As ErrorDetails
                    a = TempList(i)

                    b = ErrorsList(i)

                    If a.Line <> b.Line OrElse a.Document <> b.Document OrElse a.Description <> b.Description Then
                        di = True
                        Exit For
                    End If
                Next
            End If

            ErrorsList = TempList
            TempList = New List(Of ErrorDetails)
            If di Then
                FlagNeedRefresh = True
            End If



            Running = False
        End If
    End Sub

    Private Sub Reader_NewErrorByte(ByVal sender As JungleCore.TReader, ByVal ErrByte As String) Handles Reader.NewErrorByte
    End Sub

    Private Sub Reader_NewOutputData(ByVal sender As JungleCore.TReader, ByVal OutByte As String) Handles Reader.NewOutputData
        Static remaind As String = ""

        ' A no-op hook that receives each incoming line prefixed "<<<" and each reply prefixed
        ' ">>>"; its result is ignored.
        Dim old As TextMapper(Of String, Boolean) = Function(Text As String) True

        Dim vr As New StringReader(remaind & OutByte)
        Dim vl As New Text.StringBuilder
        Do While vr.Peek <> -1
            Dim flagend As Boolean = False
            Dim isLineEnd As Boolean = False
            vl.Clear()
            Do Until flagend
                Dim nextchar As Char = ChrW(vr.Read)
                If nextchar = vbLf Then
                    flagend = True
                    isLineEnd = True
                ElseIf nextchar = vbCr Then
                Else
                    vl.Append(nextchar)
                End If
                If vr.Peek = -1 Then
                    flagend = True
                End If
            Loop
            Dim ln As String = vl.ToString
            If isLineEnd = False And ln.EndsWith(">") = False Then
                remaind = ln
                Exit Sub
            Else

                old.Invoke("<<<" & ln)
                ' For "Redirect|C:/p/a.monkey>", file becomes "C:\p\a.monkey". Every answered
                ' prompt gets one line back. An empty line means the tool should use the file on
                ' disk, and otherwise the path of the saved redirect copy holding the unsaved
                ' edits is sent.
                If ln.StartsWith("Redirect|") Then
                    Dim file As String = Mid(ln, 10)
                    If file.EndsWith(">") Then
                        file = Left(file, Len(file) - 1)
                        file = file.Replace("/", "\")
                        Dim fileloaded As BaseLanguage = DocCollection.GetFileLoaded(file)
                        If fileloaded Is Nothing Then
                            Reader.Process.StandardInput.WriteLine("")
                            old.Invoke(">>>")

                        Else
                            If fileloaded.TextSource.Modified = False Then
                                Reader.Process.StandardInput.WriteLine("")
                                old.Invoke(">>>")

                            Else
                                If fileloaded.RedirectModified Then
                                    fileloaded.SaveRedirect()
                                End If
                                Reader.Process.StandardInput.WriteLine(fileloaded.RedirectDiscLocation)
                                old.Invoke(">>>" & fileloaded.RedirectDiscLocation)
                            End If
                        End If


                    End If

                ElseIf ln.StartsWith("data|") Then
                    DataRequest(Mid(ln, 6), Reader)
                ElseIf InStr(ln, " : Error : ") > 0 Then
                    ProcessError(ln)

                ElseIf ln.StartsWith("Compilation Runtime Error : ") Then
                    sender.Killapplication()
                    ProcessError(ClusterID & "<1> : Error : Trans failed to compile " & IO.Path.GetFileName(ClusterID))

                End If
            End If

        Loop
        remaind = ""
    End Sub

    ''' <summary>
    ''' For the prompt "src/a.monkey&gt;", the cached contents of "src\a.monkey" are written to the
    ''' tool's input. A prompt without a closing "&gt;" gets no answer.
    ''' </summary>
    Friend Sub DataRequest(ByVal prompt As String, r As JungleCore.TReader)
        Dim e As String = UltraStrings.MTrim(prompt)
        If e.EndsWith(">") Then
            e = Left(e, Len(e) - 1)
            e = e.Replace("/", "\")
            r.Process.StandardInput.WriteLine(filesCache.GetFileContents(e))
        End If
    End Sub

    ''' <summary>
    ''' Lines whose parsed description is empty are dropped. The pending list is created on demand
    ''' in case output arrives before PerformCompilation has set it up.
    ''' </summary>
    Private Sub ProcessError(ByVal Text As String)
        Dim Err As ErrorDetails = MonkeyLanguageDocument.GetCompilationErrorDetails(Text)
        If Err.Description <> "" Then
            If TempList Is Nothing Then TempList = New List(Of ErrorDetails)
            TempList.Add(Err)
        End If
    End Sub

    Dim lastime As Date = Now

    Private Sub temporizador_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles temporizador.Tick
        If Running Then
            If Now > lastime.AddMinutes(1.5) Then
                Reader.Killapplication()
                Dim d As Boolean = temporizador.Enabled
                temporizador.Enabled = False
                My.Application.DoEvents()
                temporizador.Enabled = d
                ErrorsList = New List(Of ErrorDetails)
                ErrorsList.Add(New ErrorDetails(ClusterID, 0, "Background compiler timed out. Compilation has been canceled."))
                FlagNeedRefresh = True

            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the main window's shared timer instead of creating its own.
    ''' </summary>
    Sub New()
        temporizador = Padre.WindowsExplorerTimer
    End Sub

    Public Property AnaliticsList As New List(Of ErrorDetails)

    ''' <summary>
    ''' Replaces every analyzer entry for the snapshot's document with the analyzer's latest errors,
    ''' and keeps entries for other documents. For example, entries for a.monkey and b.monkey with a
    ''' snapshot of a.monkey keep b.monkey's entries and add a.monkey's new ones.
    ''' </summary>
    Public Sub NotifyAnaliticsErrors(sender As MonkeyAdvancedAnalyzer, snap As MonkeyAdvancedAnalyzer.Snapshot)
        FlagNeedRefresh = True
        Dim newList As List(Of ErrorDetails) = AnaliticsList.Where(Function(Err) Err.Document <> snap.docPath).ToList
        For Each e As MonkeyAdvancedAnalyzer.FoundError In sender.LatestErrors
            Dim newDetAn As New ErrorDetails
            newDetAn.Description = e.text
            newDetAn.Document = e.document
            newDetAn.Line = e.line
            newDetAn.isWarning = e.isWarning
            newList.Add(newDetAn)
        Next

        AnaliticsList = newList
    End Sub

End Class

End Namespace
