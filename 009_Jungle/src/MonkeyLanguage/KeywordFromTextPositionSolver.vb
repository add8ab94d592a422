' Resolves the dotted expression that ends at a cursor position in a line of Monkey source into
' candidate keywords for intelliprompt. GetMemberKeyword drives the work in order. It scans
' leftwards from TextPos to cut out the expression and decide whether a type name is expected,
' then splits it on dots. It resolves the first segment against local scopes and then module
' names, attaches a template provider to each candidate, and walks the remaining segments through
' the members of the previous segment's type. Candidates collect in the shared ResultList, where
' exact parameter-count matches go to the head, so the head is what each following segment builds
' on.
Imports QWhale.Syntax

Namespace MonkeyLanguage
''' <summary>
''' Each instance serves one request: build it with the line text and cursor, then call
''' GetMemberKeyword, which clears ResultList and sets ItsClass afresh on every call.
''' </summary>
Class KeywordFromTextPositionSolver
    Public Document As KeyWord
    Public Text As String
    ''' <summary>
    ''' X is the number of characters left of the cursor in Text, so Text.Chars(X - 1) is the
    ''' character just before it; Y is the line, compared with DefinitionLine - 1 when scope lookup
    ''' skips a method's own name.
    ''' </summary>
    Public TextPos As Point
    ''' <summary>
    ''' When True, a colon at bracket depth 0 ends the expression, so "a:Foo" yields "Foo" and marks
    ''' a type position; when False the colon is kept inside the expression.
    ''' </summary>
    Public StopOnType As Boolean
    ''' <summary>
    ''' Set by CheckIfItsClass during GetSubString; while True, both first-segment lookups accept
    ''' only classes, interfaces and modules.
    ''' </summary>
    Dim ItsClass As Boolean = False
    ''' <summary>
    ''' Ordered candidates: exact overloads first, name-only matches after.
    ''' ProcessSecondaryParameters replaces the instance once per dotted segment, so callers receive
    ''' the list built for the last segment.
    ''' </summary>
    Dim ResultList As New LinkedList(Of ElementRequest)


    Sub New(ByVal document As KeyWord, ByVal cachedoc As MonkeyLanguageDocument, ByVal Text As String, ByVal TextPos As Point, ByVal StopOnType As Boolean)
        Me.Document = document
        Me.Text = Text
        Me.TextPos = TextPos
        Me.StopOnType = StopOnType
    End Sub

    ''' <summary>
    ''' Name-only match: always appended at the tail, behind any exact overloads. SolveInfer runs on
    ''' the keyword before it is handed back so its inferred type is available to the provider
    ''' steps.
    ''' </summary>
    Function AddGoodName(ByVal key As KeyWord) As ElementRequest
        Dim newresult As New ElementRequest
        newresult.RequestedItem = key
        Me.ResultList.AddLast(newresult)
        key.SolveInfer()
        Return newresult
    End Function
    ''' <summary>
    ''' Exact parameter-count match. It goes to the head unless the current head already has the
    ''' same name and ParamCount, in which case it is appended. Example: with [A(2 params)], adding
    ''' B(1) gives [B, A]; adding C(1) next gives [B, A, C].
    ''' </summary>
    Function AddPerfectOverload(ByVal key As KeyWord) As ElementRequest

        Dim res As New ElementRequest

        res.RequestedItem = key
        Dim lastRes As KeyWord = Nothing
        If ResultList.Count > 0 Then
            If ResultList.First IsNot Nothing AndAlso ResultList.First.Value.RequestedItem IsNot Nothing Then lastRes = ResultList.First.Value.RequestedItem
        End If
        If lastRes IsNot Nothing AndAlso lastRes.ParamCount = key.ParamCount AndAlso lastRes.Shortname = key.Shortname Then
            Me.ResultList.AddLast(res)
        Else
            Me.ResultList.AddFirst(res)
        End If
        key.SolveInfer()
        Return res
    End Function

    ''' <summary>
    ''' Returns an empty list when the first segment has no name, and Nothing when no module scope
    ''' is available or the first segment matches nothing. Otherwise it returns whatever
    ''' ProcessSecondaryParameters yields for the remaining segments.
    ''' </summary>
    Public Function GetMemberKeyword(ByVal UpdateStatus As Boolean) As LinkedList(Of ElementRequest)
        ResultList.Clear()

        Dim TextPart As String = GetSubString()
        Dim Params() As String = UltraStrings.Parametrize("."c, TextPart, False, False)


        ' A first segment such as "arr[2]" is indexed; this flag is stored on each first-segment
        ' candidate as ArrayPresent.
        Dim isArray As Boolean = If(TextPos.X > 0, Params(0).EndsWith("]"), False)

        Dim currentParamCount As Integer = 0 '0 keep the multiparameter thing from getting in the way


        ' "foo(a, b)" counts its arguments and is cut back to "foo", so lookups compare bare names
        ' while the count picks exact overloads.
        If InStr(Params(0), "(") > 0 Then
            currentParamCount = GetCurrentParamCount(Params(0))
            Params(0) = Left(Params(0), InStr(Params(0), "(") - 1)
        End If

        Dim TempKeyword As New KeyWord
        Call MonkeyDocParser.ParseVariable(TempKeyword, Params(0), False)

        ' A segment with no parsable name gives an empty list rather than Nothing.
        If TempKeyword.Shortname.Length = 0 Then Return Me.ResultList


        ' Local scope is searched first; the module lookup acts only when that left ResultList
        ' empty, so locals shadow module members.
        LookForFirstParameterInScope(TempKeyword, currentParamCount)
        If LookForFirstParameterInModuleNames(TempKeyword, currentParamCount) = False Then
            Return Nothing
        End If
        If ResultList.Count = 0 Then

            Call MonkeyDocParser.ParseVariable(TempKeyword, Params(0), False)

            If UpdateStatus Then
                StartUp.Padre.Status.Text = "Could not determine intelliprompt for " & Params(0)
            End If


            Return Nothing

        End If

        ' Providers must be attached to the first segment's candidates before the later segments
        ' read them from the head of ResultList.
        Me.DetermineDataProvider(Params, UpdateStatus, isArray)
        Return ProcessSecondaryParameters(Params)
    End Function
    ''' <summary>
    ''' Order matters: the scan sets the start index and stop character that CheckIfItsClass needs,
    ''' and BuildSubString then cuts Text from that index up to the cursor.
    ''' </summary>
    Private Function GetSubString() As String
        Dim index As Integer
        Dim lastchar = ParseStringAndGetLastchar(index)
        CheckIfItsClass(index, lastchar)
        Return BuildSubString(index)
    End Function
    ''' <summary>
    ''' Walks segments 1 onwards. Each one is looked up among the SemantedMembers of the previous
    ''' head's data kind, given its own provider, and then becomes the head for the next segment.
    ''' </summary>
    Private Function ProcessSecondaryParameters(ByVal Params() As String) As LinkedList(Of ElementRequest)

        If Params.Length = 1 Then
            Return Me.ResultList

        End If

        Dim Doc As KeyWord = Document
        Dim currentParamCount As Integer


        Dim templateProvider As KeyWord
        Dim CurrtempProviderTemplates As Dictionary(Of String, KeyWord) = Nothing


        Dim semantedMembers As KeyWord
        ' this is for try to determine the current Datakind template provider

        Dim Result As KeyWord = ResultList.First.Value.RequestedItem

        For g1 As Integer = 1 To UBound(Params)


            Try
                If ResultList IsNot Nothing AndAlso ResultList.Any Then
                End If
            Catch ex As Exception

            End Try


            ' The provider and members are read from the previous segment's head before ResultList
            ' is replaced two statements later; reversing that order would lose them.
            If ResultList IsNot Nothing AndAlso ResultList.First IsNot Nothing AndAlso ResultList.First.Value IsNot Nothing Then
                templateProvider = ResultList.First.Value.TemplateProvider
                semantedMembers = ResultList.First.Value.RequestedItem.DataKind.SemantedMembers
            Else
                templateProvider = Nothing
                semantedMembers = Nothing
            End If

            ResultList = New LinkedList(Of ElementRequest)
            Dim IsArray As Boolean = False
            currentParamCount = 0
            'detect parameters
            If JungleCore.UltraStrings.InStrOutsideQuotes(Params(g1), "(") > 0 Then
                ' Parentheses are only detected outside quoted text; the argument count is taken
                ' and the segment is cut to the bare name.
                currentParamCount = GetCurrentParamCount(Params(g1))
                Params(g1) = Left(Params(g1), InStr(Params(g1), "(") - 1)
            End If

            ' An index such as "items[0]" is stripped to "items" and flagged, so the array-class
            ' substitution below is skipped for it.
            If JungleCore.UltraStrings.InStrOutsideQuotes(Params(g1), "[") > 0 Then
                Params(g1) = Left(Params(g1), InStr(Params(g1), "[") - 1)
                IsArray = True
            End If

            'now look in the semanted members of the returned type to look for the next param.

            If templateProvider IsNot Nothing AndAlso templateProvider.Children IsNot Nothing AndAlso semantedMembers IsNot Nothing AndAlso semantedMembers.Children IsNot Nothing Then
                ' look in document member static and local classes

                Dim doc2 As KeyWord = Intellisenser.GetDocument(semantedMembers)
                If g1 = 122 AndAlso Debugger.IsAttached Then Debugger.Break()
                ' Every member with exactly this name becomes a candidate, so all overloads of a
                ' method are kept.
                For Each Key_Result As KeyWord In From KW1 As KeyWord In semantedMembers.Children Where KW1.Shortname = Params(g1)

                    Key_Result.SolveInfer()
                    Select Case Key_Result.Kind 'We need to solve the original TemplateProvider from throug the first member so that generics can make sense 
                        Case eKeywordType.Class
                            ' A nested class is its own provider; its generics are processed and
                            ' the resulting pairing is kept for the members that follow.
                            templateProvider = Key_Result
                            Dim NormalTemplateProvider = Intellisenser.GetDocument(templateProvider)
                            Dim ElemReq As ElementRequest
                            If Key_Result.ParamCount = currentParamCount Then
                                ElemReq = Me.AddPerfectOverload(Key_Result)
                            Else
                                ElemReq = Me.AddGoodName(Key_Result)
                            End If

                            ' The provider is completed with the class's document before generic
                            ' processing reads it.
                            ElemReq.TemplateProvider = Intellisenser.FullFillDataProvider(templateProvider, NormalTemplateProvider)
                            Dim pr2 As New ProcessGenericsIntoTemplate(ElemReq)
                            pr2.ProcessTemplateAndArrays()
                            CurrtempProviderTemplates = pr2.TemplatePairing

                        Case Else

                            templateProvider = Nothing

                            If templateProvider Is Nothing Then

                                ' Non-class members get their provider from the solver, fed with
                                ' the generic pairing from the previous segment so that type
                                ' parameters can be substituted.
                                Dim tpSolver As New TemplateProviderSolver(Intellisenser.GetDocument(Result), Key_Result, CurrtempProviderTemplates)

                                templateProvider = tpSolver.DetermineTemplateProvider
                            End If


                            Dim ElemReq As ElementRequest
                            If Key_Result.ParamCount = currentParamCount Then
                                ElemReq = Me.AddPerfectOverload(Key_Result)
                            Else
                                ElemReq = Me.AddGoodName(Key_Result)
                            End If



                            ElemReq.TemplateProvider = templateProvider

                            ' A member declared as an array but not indexed in the text takes the
                            ' language's array class as provider; ArrayPresent is False at this
                            ' point, which PrepareArrays requires.
                            If IsArray = False And Key_Result.Array Then
                                ElemReq.ArrayPresent = IsArray
                                PrepareArrays(ElemReq)
                                If (ElemReq.TemplateProvider IsNot templateProvider) Then
                                    templateProvider = ElemReq.TemplateProvider
                                End If
                            End If
                            If ElemReq.TemplateProvider Is Nothing Then
                            End If
                            ' The final provider is completed against its own document and run
                            ' through generic processing; its pairing replaces the previous one.
                            Dim NormalDataProvider = Intellisenser.GetDocument(templateProvider)
                            ElemReq.TemplateProvider = Intellisenser.FullFillDataProvider(templateProvider, NormalDataProvider)
                            Dim pr2 As New ProcessGenericsIntoTemplate(ElemReq)
                            pr2.ProcessTemplateAndArrays()
                            CurrtempProviderTemplates = pr2.TemplatePairing

                    End Select

                Next
                ' A segment with no matching member ends the walk with an empty list.
                If ResultList.Count = 0 Then
                    Return Me.ResultList

                End If
                If g1 = UBound(Params) Then
                    Return Me.ResultList

                End If

            End If

        Next

        ' Reached when some segment before the last had no provider or members, leaving nothing
        ' for the next segment to search.
        Return Nothing
    End Function
    ''' <summary>
    ''' Gives each first-segment candidate its template provider. Modules, classes and interfaces
    ''' serve as their own provider; other kinds are solved from their declaration. It also reports
    ''' the result on the status bar when asked.
    ''' </summary>
    Private Sub DetermineDataProvider(ByVal Params() As String, ByVal UpdateStatus As Boolean, ByVal IsArray As Boolean)


        Dim TempKeyword As KeyWord
        For Each Result As ElementRequest In ResultList

            Result.ArrayPresent = IsArray
            Select Case Result.RequestedItem.Kind
                Case eKeywordType.Module, eKeywordType.Class, eKeywordType.Interface
                    Result.TemplateProvider = Result.RequestedItem
                    Dim Pr1 As New ProcessGenericsIntoTemplate(Result)
                    Pr1.ProcessTemplateAndArrays()
                Case Else
                    ' Solved against the whole document with an empty generic pairing, since no
                    ' earlier segment has supplied type arguments.
                    Dim tpSolver As New TemplateProviderSolver(Document, Result.RequestedItem, New Dictionary(Of String, KeyWord))
                    TempKeyword = tpSolver.DetermineTemplateProvider
                    If TempKeyword IsNot Nothing Then
                        TempKeyword = Intellisenser.FullFillDataProvider(TempKeyword, Document)
                    End If

                    Result.ArrayPresent = IsArray

                    ' Any other item takes the solved provider, or else the template of its declared data kind.
                    Result.TemplateProvider = If(TempKeyword, Result.RequestedItem.DataKind.DataKindTemplate)
                    Dim Pr1 As New ProcessGenericsIntoTemplate(Result)
                    Pr1.ProcessTemplateAndArrays()
            End Select
            ' With further segments only the head candidate is processed, because
            ' ProcessSecondaryParameters reads nothing else.
            If UBound(Params) > 0 Then
                Exit For
            End If

        Next


        ' The status text names the SemantedMembers of the head's data kind; it reports failure if
        ' the item, provider or members are missing.
        If UpdateStatus AndAlso ResultList.Count > 0 AndAlso ResultList.First IsNot Nothing AndAlso ResultList.First.Value IsNot Nothing Then
            Dim elem As ElementRequest = ResultList.First.Value
            If ((elem.RequestedItem IsNot Nothing) And elem.TemplateProvider IsNot Nothing AndAlso elem.RequestedItem.DataKind.SemantedMembers IsNot Nothing) Then
                Dim Desc As String = "Data provider for " & elem.RequestedItem.Shortname & " is " & elem.RequestedItem.DataKind.SemantedMembers.Shortname
                StartUp.Padre.Status.Text = Desc
            Else
                StartUp.Padre.Status.Text = "Could not determine data provider."
            End If

        End If
    End Sub
    ''' <summary>
    ''' Replaces the provider with the "array" class (matched case-insensitively) from the framework
    ''' module "monkey.lang". If either lookup throws, the exception is swallowed and the provider
    ''' stays unchanged.
    ''' </summary>
    <Obsolete("This should be done on template processing")>
    Sub PrepareArrays(ByVal Result As ElementRequest)
        If Result.RequestedItem.Array And (Result.ArrayPresent = False) Then
            Try

                ' Static locals keep their values between calls, so each lookup runs at most once
                ' per instance.
                Static ModuleMonkeyLang As KeyWord = MonkeyLanguageDocument.MonkModsFramework.Framework.Children.Where(Function(Doc1 As KeyWord) Doc1.ModulePath = "monkey.lang").First

                Static ArrayDefinition As KeyWord = _
                    (ModuleMonkeyLang.Children.Where(
                            Function(KW1 As KeyWord) KW1.Kind = eKeywordType.Class AndAlso String.Equals(KW1.Shortname, "array", StringComparison.OrdinalIgnoreCase))).First

                Result.TemplateProvider = ArrayDefinition

            Catch
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Runs only when scope lookup found nothing. It returns False only when the module scope
    ''' cannot be obtained, and True otherwise, even when nothing matched. A module whose name
    ''' equals the segment's UnlexedReturns or Shortname wins outright; otherwise module children
    ''' are searched by name.
    ''' </summary>
    Private Function LookForFirstParameterInModuleNames(ByVal TempKeyword As KeyWord, ByVal currentParamCount As Integer) As Boolean
        If ResultList.Count = 0 Then
            Dim Found = False
            Dim Mods As Dictionary(Of String, KeyWord).ValueCollection = Nothing
            Try
                Mods = Intellisenser.GetModulesScope(Document, Nothing).Values
            Catch : End Try
            If Mods Is Nothing Then Return False

            For Each Mod1 As KeyWord In Intellisenser.GetModulesScope(Document, Nothing).Values


                If Mod1 IsNot Nothing Then
                    If Mod1.Kind = eKeywordType.Module Then
                        ' Comparing first characters before whole strings is a cheap pre-filter;
                        ' the full comparison decides.
                        If Mod1.Shortname.Chars(0) = TempKeyword.UnlexedReturns.Chars(0) Then
                            If Mod1.Shortname = TempKeyword.UnlexedReturns Then
                                Me.AddGoodName(Mod1)
                                Found = True
                                Exit For
                            End If
                        End If
                        If Mod1.Shortname.Chars(0) = TempKeyword.Shortname.Chars(0) Then
                            If Mod1.Shortname = TempKeyword.Shortname Then
                                Me.AddGoodName(Mod1)
                                Found = True
                                Exit For
                            End If
                        End If
                        If Mod1.Children IsNot Nothing Then
                            For Each KW1 As KeyWord In Mod1.Children
                                If KW1.Shortname.Length = 0 Then Continue For
                                If KW1.Shortname(0) = TempKeyword.Shortname(0) Then
                                    If KW1.Shortname = TempKeyword.Shortname Then
                                        ' In a type position, only classes, interfaces and modules
                                        ' are taken, and the first one ends the search.
                                        If Me.ItsClass Then
                                            If (KW1.Kind = eKeywordType.Class Or KW1.Kind = eKeywordType.Interface Or KW1.Kind = eKeywordType.Module) = False Then

                                            Else
                                                If KW1.ParamCount = currentParamCount Then
                                                    Me.AddPerfectOverload(KW1)

                                                Else
                                                    Me.AddGoodName(KW1)

                                                End If
                                                Found = True
                                                Exit For
                                            End If

                                        Else
                                            If KW1.ParamCount = currentParamCount Then
                                                Me.AddPerfectOverload(KW1)

                                            Else
                                                Me.AddGoodName(KW1)

                                            End If
                                            Found = True
                                            ' Functions and methods keep the inner loop going so
                                            ' that every overload in this module is collected; any
                                            ' other kind ends it at the first hit.
                                            If KW1.Kind = eKeywordType.Function Or KW1.Kind = eKeywordType.Method Then

                                            Else
                                                Exit For
                                            End If
                                        End If
                                    End If

                                End If
                            Next
                            ' Once a module has produced a match, later modules are not searched,
                            ' so overloads are only gathered from that one module.
                            If Found = True Then Exit For
                        End If
                    End If
                End If

            Next

        End If
        Return True
    End Function
    ''' <summary>
    ''' Scans the local scope chain from innermost (last element) to outermost, adding children
    ''' whose name equals the first segment. Classes and interfaces are expanded with
    ''' FullFillDataProvider before their children are read.
    ''' </summary>
    Private Sub LookForFirstParameterInScope(ByVal TempKeyword As KeyWord, ByVal currentParamCount As Integer)
        Dim Scope() As KeyWord
        Scope = Intellisenser.GetLocalScope(Document, TextPos)

        Dim Found As Boolean = False
        For n1 As Integer = UBound(Scope) To 0 Step -1
            Dim Scop As KeyWord = Scope(n1)
            If Scop.Kind = eKeywordType.Class Or Scop.Kind = eKeywordType.Interface Then
                Scop = Intellisenser.FullFillDataProvider(Scop, Document)
            End If

            If Scop IsNot Nothing AndAlso Scop.Children IsNot Nothing AndAlso Scop.Children.Count > 0 Then
                ' look in document member static and local classes
                For Each Key_Result As KeyWord In Scop.Children
                    If Key_Result.Shortname.Length = 0 Then Continue For
                    If TempKeyword.Shortname.Length = 0 Then Continue For
                    If Key_Result.Shortname(0) = TempKeyword.Shortname(0) Then
                        If Key_Result.Shortname = TempKeyword.Shortname Then
                            ' Type matches do not set Found, so outer scope levels are still
                            ' searched and may add further types.
                            If Me.ItsClass Then
                                If (Key_Result.Kind = eKeywordType.Class Or Key_Result.Kind = eKeywordType.Interface Or Key_Result.Kind = eKeywordType.Module) = False Then

                                Else
                                    Me.AddGoodName(Key_Result)
                                    Exit For
                                End If

                            Else
                                If n1 > 0 And Key_Result.Kind = eKeywordType.Local Then
                                    Dim PrevScope As KeyWord = Scope(n1 - 1)

                                    ' Skips a match when the enclosing scope is a method or
                                    ' function of the same name declared on the cursor's line, so
                                    ' a declaration cannot refer to itself.
                                    If Scop.DefinitionLine - 1 = TextPos.Y AndAlso (Scop.Kind = eKeywordType.Method Or Scop.Kind = eKeywordType.Function) AndAlso Scop.Shortname = Key_Result.Shortname Then
                                        'Stop! we can't use myself as param before I finish with my declaration (as per compiler)
                                        Continue For
                                    End If
                                End If
                                If Key_Result.ParamCount = currentParamCount Then
                                    Me.AddPerfectOverload(Key_Result)

                                Else
                                    Me.AddGoodName(Key_Result)

                                End If
                                ' Functions and methods leave Found unset so that overloads at
                                ' this level and at outer levels are still collected; any other
                                ' kind stops the whole search.
                                If Key_Result.Kind = eKeywordType.Function Or Key_Result.Kind = eKeywordType.Method Then

                                Else
                                    Found = True
                                    Exit For
                                End If

                            End If
                        End If

                    End If


                Next
            End If

            If Found Then Exit For
        Next

    End Sub
    ''' <summary>
    ''' Takes the text from the first "(", trims it, drops its first and last characters, and counts
    ''' the pieces from Parametrize. One empty piece means empty parentheses, as in "foo()", and
    ''' counts as 0; otherwise the count is UBound + 1.
    ''' </summary>
    Private Function GetCurrentParamCount(ByVal str As String) As Integer
        Dim TextPart As String = str
        TextPart = Mid(TextPart, InStr(TextPart, "("))
        TextPart = UltraStrings.MTrim(TextPart)
        TextPart = Mid(TextPart, 2, Len(TextPart) - 2)
        Dim params() As String
        params = JungleCore.UltraStrings.Parametrize(TextPart, False, True)
        If UBound(params) = 0 AndAlso params(0) = "" Then
            Return 0
        Else
            Return UBound(params) + 1
        End If
    End Function
    ''' <summary>
    ''' Index is the 1-based start found by the scan. Example: Text "x = foo.bar" with X = 11 gives
    ''' Index 5 and Mid(Text, 5, 7) = "foo.bar". An Index of 0, left when X is 0, yields an empty
    ''' string.
    ''' </summary>
    Private Function BuildSubString(ByVal Index As Integer) As String
        If TextPos.X - Index + 1 >= 0 And Index > 0 Then
            Return Mid(Text, Index, TextPos.X - Index + 1)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Decides whether a type name is expected. A colon at the stop point decides it at once;
    ''' otherwise the words left of the stop point are read backwards and tested against the
    ''' class-introducing keywords.
    ''' </summary>
    Private Sub CheckIfItsClass(ByVal Index As Integer, ByVal lastchar As Char)

        Me.ItsClass = False
        If lastchar = ":" Then
            Me.ItsClass = True
            Return
        End If

        ' Index - 1 is the 0-based position of the stop character, so scanning starts one
        ' character before it. Example: "New Foo" stops at the space, and the backwards scan
        ' gathers "New".
        Dim insto = Index - 2
        If insto >= 0 Then
            Dim nam As New System.Text.StringBuilder(128)
            Dim substat As Integer = 0
            For tex1 As Integer = insto To 0 Step -1
                Select Case Text.Chars(tex1)
                    ' Dots stay inside the gathered word, so a dotted name is tested as a single
                    ' word.
                    Case "a"c To "z"c, "A"c To "Z"c, "0"c To "9"c, "_"c, "."c
                        nam.Insert(0, Text.Chars(tex1).ToString)
                    ' A space completes a word; a non-keyword word is discarded and scanning
                    ' continues leftwards.
                    Case " "c, vbTab
                        ItsClass = CheckIfWordPrefixesClass(nam.ToString)
                        nam.Clear()
                        If ItsClass = False Then
                            Continue For
                        Else
                            Exit For
                        End If

                    ' Angle brackets track generic nesting in substat, with '>' adding one and '<'
                    ' subtracting one while reading leftwards.
                    Case "<"c
                        ItsClass = CheckIfWordPrefixesClass(nam.ToString)
                        nam.Clear()
                        If ItsClass Then
                            Exit For
                        End If

                        substat -= 1
                    Case ">"c
                        ItsClass = CheckIfWordPrefixesClass(nam.ToString)
                        nam.Clear()
                        If ItsClass Then
                            Exit For
                        End If
                        substat += 1
                    ' A comma ends the scan only at substat 0; inside a generic argument list it
                    ' just discards the current word.
                    Case ","c
                        If substat = 0 Then
                            ItsClass = CheckIfWordPrefixesClass(nam.ToString)
                            nam.Clear()
                            Exit For
                        End If

                        nam.Clear()
                    Case ":"c
                        ItsClass = True
                        nam.Clear()
                        Exit For
                    ' Any other character ends the scan after testing the word gathered so far.
                    Case Else
                        ItsClass = CheckIfWordPrefixesClass(nam.ToString)
                        nam.Clear()
                        Exit For
                End Select
            Next
            ' A word that runs to the start of the line is tested here, as in the "New Foo"
            ' example.
            If ItsClass = False And nam.Length > 0 Then
                ItsClass = CheckIfWordPrefixesClass(nam.ToString)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Scans leftwards from the cursor to find where the expression starts and returns it through
    ''' Index (1-based). The return value is the character where the scan stopped, or Text.Chars(0)
    ''' when it reached the start of the line.
    ''' </summary>
    Private Function ParseStringAndGetLastchar(ByRef Index As Integer) As Char
        Dim LastChar As Char = " "
        Dim InString As Boolean = False
        Dim Parentheses As Integer = 0
        Dim spaceAllowed As Boolean = False
        Dim CurToken As Char = "a"

        For n1 As Integer = Me.TextPos.X To 1 Step -1
            LastChar = Text.Chars(n1 - 1) 'last char is the char at the left of the cursor

            Select Case Text.Chars(n1 - 1)

                ' Closing brackets raise the depth, so spaces and punctuation inside a call or
                ' index such as "(1, 2)" do not end the expression; brackets inside quotes are not
                ' counted.
                Case ")"c, "]"c, "}"c
                    If InString = False Then
                        Parentheses += 1
                    End If
                    spaceAllowed = False
                Case "("c, "["c, "{"c
                    If InString = False Then
                        Parentheses -= 1
                    End If
                    ' An unmatched opening bracket, as in "Print(foo.b", marks the start as the
                    ' character after it.
                    If Parentheses = -1 Then
                        Index = n1 + 1
                        Exit For
                    End If
                    ' A space directly left of a matched opening bracket is tolerated, so "foo
                    ' (a)" stays one expression.
                    spaceAllowed = True
                Case """"c
                    InString = Not InString
                Case "a"c To "z"c, "A"c To "Z"c, "0"c To "9"c, "_"c, "$"c, "?"c, "#"c, "%"c
                    spaceAllowed = False
                Case "."c

                    spaceAllowed = False
                    ' CurToken holds the character to the right; two dots in a row at depth 0 end
                    ' the expression after the second dot.
                    If CurToken = "." AndAlso Parentheses = 0 AndAlso spaceAllowed = False Then
                        Index = n1 + 2
                        Exit For

                    Else
                        LastChar = "."c
                    End If
                Case ":"c
                    If StopOnType Then
                        If Parentheses = 0 And spaceAllowed = False Then
                            Index = n1 + 1
                            Exit For
                        End If

                    Else
                        spaceAllowed = False

                    End If

                ' A space at depth 0 ends the expression unless it follows a matched opening
                ' bracket.
                Case " "c
                    If Parentheses = 0 And spaceAllowed = False Then
                        Index = n1 + 1
                        Exit For
                    End If

                ' Any other character, such as '=' or ',', ends the expression at depth 0.
                Case Else
                    If Parentheses = 0 And spaceAllowed = False Then
                        Index = n1 + 1
                        Exit For
                    Else
                        spaceAllowed = False

                    End If

            End Select
            ' Index tracks the last position accepted, so a scan that reaches the line start
            ' leaves Index at 1.
            Index = n1
            CurToken = LastChar

        Next
        Return LastChar
    End Function
    ''' <summary>
    ''' Only all-lowercase, capitalised or all-uppercase spellings of the five keywords match; mixed
    ''' case such as "nEW" returns False.
    ''' </summary>
    Function CheckIfWordPrefixesClass(ByVal word As String) As Boolean
        Select Case word
            Case "new", "extends", "class", "interface", "implements"
                Return True
            Case "New", "Extends", "Class", "Interface", "Implements"
                Return True
            Case "NEW", "EXTENDS", "CLASS", "INTERFACE", "IMPLEMENTS"
                Return True

            Case Else
                Return False
        End Select
    End Function

End Class
End Namespace
