' Holds one declared item of the analyzed language, with its kind, name, location, docs, flags and
' nested items (children, parameters, generics, base entries), and stores it in a binary stream.
' WriteToStream and ReadNewKWFromStream handle the fields in the same fixed order. Shared state
' makes an entry that appears twice within one outermost write be emitted once and then referenced
' by id, which also stops cycles: a running id counter, an id-to-entry cache and a nesting count.
' ReadKWFromStream uses the leading marker to either build a new entry or fetch a cached one.
' Other members fill in type information from an inferred expression through Intellisenser, build
' a comparison signature, clear resolver caches across the tree, and make shallow or deep clones.
Imports JungleCore
Imports System.Text

Namespace MonkeyLanguage
    ''' <summary>
    ''' Entries link to each other through Children, Parameters, GenericsTemplate, InheritsFrom and
    ''' the modules scope, so the graph can share entries and contain cycles. Writing, reading,
    ''' cache clearing and cloning each carry their own guard against endless recursion.
    ''' </summary>
    <Serializable>
    Public Class KeyWord
        Implements IFastSerializable
        ''' <summary>
        ''' Last id handed out during a write. Ids start at 1 within each outermost write, and
        ''' DecreaseRecursivity sets this back to 0 when that write ends.
        ''' </summary>
        Public Shared kwCount As Long = 0


        Public Property Kind() As eKeywordType
        Public Property Shortname() As String = ""
        '''<summary>
        '''Complete namespace path except the type or last item of it
        '''</summary>
        Public Property ModulePath() As String = ""
        Public Property [Abstract]() As Boolean
        Public Property InheritsFrom As New List(Of KeyWord)(1)
        Public Property Array As Boolean
        Public Property UnlexedReturns As String = ""

        Public Property Docs As String = ""
        Public Property Hidden As Boolean = False
        Public Property [Final] As Boolean
        Public Property Declaration As String = ""
        Public Property DefinitionFile As String
        Public Property DefinitionLine As Integer
        Public Property ClosureLine As Integer
        Public Property VisualArrangeCloseLines As Integer = 0
        Public Property Parameters As List(Of KeyWord)
        Public Property Children As List(Of KeyWord)
        Public Property [Imports] As List(Of ImportDef)
        Public Property [Optional] As Boolean
        Public Property [Property] As Boolean
        Public Property Infer As String = ""
        ''' <summary>
        ''' Starts as a fresh instance, so a read whose stream flag says there is no DataKind keeps
        ''' this empty object rather than Nothing.
        ''' </summary>
        Public Property DataKind As New DataKind
        Public Property GenericsTemplate As New List(Of KeyWord)
        <NonSerialized>
        Friend knownUses As Integer
        ''' <summary>
        ''' Id this entry carries in the write or read in progress. A value of 0 means it has not
        ''' been written in this pass; any value above 0 makes WriteToStream emit only a
        ''' back-reference.
        ''' </summary>
        Public serializedAs As Long = 0

        Public KnownParsingErrors As New List(Of MonkeyAdvancedAnalyzer.FoundError)
        ''' <summary>
        ''' Writes one of two things. For an entry already written in this pass it writes a
        ''' back-reference: IDReload plus the id. Otherwise it writes a full record: IDNewKW, a new
        ''' id, then every field in the fixed order that ReadNewKWFromStream reads back, so a field
        ''' added or moved needs both methods changed together. Example: writing A, whose child B
        ''' lists A in InheritsFrom, gives A id 1 and B id 2, and B's base entry comes out as
        ''' IDReload followed by 1.
        ''' </summary>
        Public Sub WriteToStream(wStream As IO.Stream) Implements IFastSerializable.WriteToStream
            Try
                Dim bw As New System.IO.BinaryWriter(wStream)

                If serializedAs > 0 Then
                    bw.Write(IDReload)
                    bw.Write(serializedAs)
                    Return
                End If
                ' The id is taken and the entry cached before any nested item is written. A nested
                ' path that reaches this entry again therefore finds serializedAs above 0 and
                ' writes a back-reference instead of recursing.
                IncreaseRecursivity()
                kwCount += 1
                serializedAs = kwCount
                bw.Write(IDNewKW)
                binaryCache.Add(serializedAs, Me)
                bw.Write(serializedAs)
                bw.Write([Abstract])
                bw.Write(Array)
                WriteToStream(Children, wStream)

                bw.Write(ClosureLine)
                ' A boolean flag comes before the DataKind record, and the reader uses it to
                ' decide whether to read that record at all.
                If [DataKind] Is Nothing Then
                    bw.Write(False)
                Else
                    bw.Write(True) : [DataKind].WriteToStream(wStream)
                End If
                bw.Write(If(Declaration, ""))

                bw.Write(If(DefinitionFile, ""))
                bw.Write(DefinitionLine)
                bw.Write(If(Docs, ""))
                bw.Write([Final])
                WriteToStream(GenericsTemplate, wStream)

                bw.Write(Hidden)
                ' -1 marks a Nothing list and keeps it distinct from an empty one, which writes 0;
                ' the reader restores Nothing for -1.
                If [Imports] Is Nothing Then
                    bw.Write(-1)
                Else
                    bw.Write([Imports].Count)

                    For Each imp In [Imports]
                        imp.WriteToStream(wStream)
                    Next
                End If

                bw.Write(If(Infer, ""))
                WriteToStream(InheritsFrom, wStream)

                ' The enum is stored as its Int32 value, so reordering eKeywordType members
                ' changes how earlier written streams read back.
                bw.Write(CInt(Kind))
                bw.Write(If(ModPrefix, ""))
                bw.Write(If(ModulePath, ""))
                bw.Write([Optional])
                bw.Write(ParamCount)
                WriteToStream(Parameters, wStream)

                bw.Write([Property])
                bw.Write([Public])
                bw.Write(If(Shortname, ""))
                bw.Write(If(UnlexedReturns, ""))
                bw.Write(VisualArrangeCloseLines)
                ' The modules scope is written as a count, then for each pair the key, a presence
                ' flag and, when present, the entry through the same id-aware path.
                If _ModulesScope Is Nothing Then
                    bw.Write(-1)
                Else
                    bw.Write(_ModulesScope.Count)

                    For Each kvm In _ModulesScope
                        bw.Write(kvm.Key)
                        If kvm.Value Is Nothing Then
                            bw.Write(False)
                        Else
                            bw.Write(True) : kvm.Value.WriteToStream(wStream)
                        End If
                    Next
                End If
                DecreaseRecursivity()
            Catch
                ' On any failure the nesting count is forced to 0 before the decrement, so the
                ' count drops below zero and DecreaseRecursivity resets ids and cache for the next
                ' write. The exception goes no further.
                RecursivityCounter = 0 : DecreaseRecursivity()
            End Try

        End Sub

        Private Sub IncreaseRecursivity()
            RecursivityCounter += 1
        End Sub

        ''' <summary>
        ''' Ids only hold within one outermost write or read. When the nesting count returns to
        ''' zero, or drops below it because a failed write or read had already set it to zero, the
        ''' count is left at zero, every cached entry gets serializedAs 0, the id counter restarts
        ''' and the cache is emptied.
        ''' </summary>
        Private Sub DecreaseRecursivity()
            RecursivityCounter -= 1
            If RecursivityCounter <= 0 Then
                RecursivityCounter = 0
                Parallel.ForEach(binaryCache, Sub(item) item.Value.serializedAs = 0)
                kwCount = 0
                binaryCache.Clear()
            End If
        End Sub

        ''' <summary>
        ''' Writes the count, or -1 for Nothing, then each item through WriteToStream, so a repeated
        ''' item inside a list also comes out as a back-reference.
        ''' </summary>
        Private Sub WriteToStream(list As List(Of KeyWord), wStream As IO.Stream)
            Dim bw As New System.IO.BinaryWriter(wStream)
            If list Is Nothing Then bw.Write(-1) : Return
            bw.Write(list.Count)

            For Each elem In list
                elem.WriteToStream(wStream)
            Next
        End Sub


        ''' <summary>
        ''' Reads the leading marker string. IDNewKW creates an entry and fills it from the stream.
        ''' IDReload reads an Int64 id and returns the entry already built in this read pass, so
        ''' shared and cyclic references come back as the same object. A reload id missing from the
        ''' cache, or any other marker, throws.
        ''' </summary>
        Public Shared Function ReadKWFromStream(rStream As IO.Stream) As KeyWord
            Dim br As New System.IO.BinaryReader(rStream)
            Dim label = br.ReadString
            Select Case label
                Case IDNewKW
                    Dim kw As New KeyWord
                    kw.ReadNewKWFromStream(rStream) : Return kw
                Case IDReload
                    Dim kwID As Long = br.ReadInt64
                    If binaryCache.ContainsKey(kwID) Then Return binaryCache(kwID)
                    Throw New Exception("Unpaired keyword. Serialized data can't be read.")
                Case Else
                    Throw New Exception("Unexpected stream format")
            End Select
        End Function

        ''' <summary>
        ''' BinaryWriter.Write(String) stores these single-character markers with a length prefix,
        ''' and ReadString reads them back the same way.
        ''' </summary>
        Private Const IDNewKW As String = ChrW(7)
        Private Const IDReload As String = ChrW(27)

        ''' <summary>
        ''' Shared nesting depth of write and read calls. Ids and the cache are reset only when it
        ''' returns to 0 in DecreaseRecursivity.
        ''' </summary>
        Private Shared RecursivityCounter As Integer = 0
        ''' <summary>
        ''' Maps ids to entries for the pass in progress. Writing and reading both fill it, and the
        ''' end of an outermost pass empties it.
        ''' </summary>
        Public Shared binaryCache As New Dictionary(Of Long, KeyWord)
        ''' <summary>
        ''' Fills a new entry from the stream after ReadKWFromStream has consumed the marker. Fields
        ''' are read in exactly the order WriteToStream wrote them.
        ''' </summary>
        Public Sub ReadNewKWFromStream(rStream As IO.Stream) Implements IFastSerializable.ReadNewKWFromStream
            Try
                IncreaseRecursivity()
                Dim br As New IO.BinaryReader(rStream)
                Dim serIndex = br.ReadInt64
                serializedAs = serIndex
                ' Cached before any nested list is read, so a back-reference to this entry from
                ' inside its own children resolves to this object.
                binaryCache.Add(serializedAs, Me)
                [Abstract] = br.ReadBoolean
                Array = br.ReadBoolean
                Children = ReadList(rStream)

                ClosureLine = br.ReadInt32
                If br.ReadBoolean Then
                    [DataKind] = New DataKind : [DataKind].ReadNewKWFromStream(rStream)
                End If
                Declaration = br.ReadString
                DefinitionFile = br.ReadString
                DefinitionLine = br.ReadInt32
                Docs = br.ReadString
                [Final] = br.ReadBoolean
                GenericsTemplate = ReadList(rStream)

                Hidden = br.ReadBoolean

                Dim importscount = br.ReadInt32
                If importscount >= 0 Then
                    ' A count of -1 leaves Imports as Nothing. A count of 0 or more gives a list,
                    ' created here if the entry has none yet.
                    If [Imports] Is Nothing Then [Imports] = New List(Of ImportDef)
                    For index3 As Integer = 0 To importscount - 1
                        Dim impdef As New ImportDef
                        impdef.ReadNewKWFromStream(rStream)
                        [Imports].Add(impdef)
                    Next
                End If
                Infer = br.ReadString
                InheritsFrom = ReadList(rStream)

                Kind = CType(br.ReadInt32, eKeywordType)
                ModPrefix = br.ReadString
                ModulePath = br.ReadString
                [Optional] = br.ReadBoolean
                ParamCount = br.ReadInt32
                Parameters = ReadList(rStream)

                [Property] = br.ReadBoolean
                [Public] = br.ReadBoolean
                Shortname = br.ReadString
                UnlexedReturns = br.ReadString
                VisualArrangeCloseLines = br.ReadInt32
                Dim ncmnt = br.ReadInt32
                If ncmnt >= 0 Then
                    _ModulesScope = New Dictionary(Of String, KeyWord)
                    For ind As Integer = 0 To ncmnt - 1
                        Dim key = br.ReadString
                        Dim value As KeyWord = Nothing
                        ' Only present values are read, each through ReadKWFromStream, so a scope
                        ' value may be a back-reference to an entry already read.
                        If br.ReadBoolean Then value = ReadKWFromStream(rStream)
                        _ModulesScope.Add(key, value)
                    Next
                End If
                DecreaseRecursivity()
            Catch
                ' Resets the shared counter and cache so later reads start clean, then throws a
                ' new format error.
                RecursivityCounter = 0 : DecreaseRecursivity()
                Throw New Exception("unable to load from stream. Possible wrong format or data corruption")
            End Try
        End Sub

        ''' <summary>
        ''' Reads a count and that many entries. A count of -1 gives Nothing, so a list written as
        ''' Nothing reads back as Nothing.
        ''' </summary>
        Private Function ReadList(rStream As IO.Stream) As List(Of KeyWord)
            Dim br As New System.IO.BinaryReader(rStream)
            Dim outKws As List(Of KeyWord) = Nothing
            Dim kwcount = br.ReadInt32
            If kwcount >= 0 Then
                outKws = New List(Of KeyWord)
                For index As Integer = 0 To kwcount - 1
                    Dim kw = ReadKWFromStream(br.BaseStream)
                    If kw IsNot Nothing Then outKws.Add(kw)
                Next
            End If
            Return outKws
        End Function

        ''' <summary>
        ''' True while an inference expression is pending. InferString clears Infer, so this returns
        ''' False once SolveInfer has run.
        ''' </summary>
        Public Function InferRequired() As Boolean
            Return Infer IsNot Nothing AndAlso Infer <> ""
        End Function

        ''' <summary>
        ''' Resolves the pending Infer expression at this entry's DefinitionLine in its own
        ''' document. It then copies type information from the first match's RequestedItem: flags,
        ''' children, imports, parameters, return text, prefix, generics and DataKind. These lists
        ''' and objects are shared with the matched entry, not copied.
        ''' </summary>
        Public Sub SolveInfer()
            If InferRequired() Then
                Dim IsEachin As Boolean = False, test As String = "", ItemOfArray As Boolean = False
                ' Mid from position 8 drops the seven characters of "eachin" plus the space or
                ' tab. Example: "eachin items" leaves "items" in both Infer and test, and sI
                ' becomes "items.ObjectEnumerator.NextObject".
                If UltraStrings.Begins(Infer, "eachin ") Or UltraStrings.Begins(Infer, "eachin" & ChrW(9)) Then IsEachin = True : Infer = UltraStrings.MTrim(Mid(Infer, 8)) : test = Infer
                Dim sI As String = InferString()
                If IsEachin Then sI &= ".ObjectEnumerator.NextObject"
                Dim myDoc As KeyWord = Intellisenser.GetDocument(Me)
                ' InferString has already cleared Infer at this point, so an entry whose document
                ' is not found is not retried.
                If myDoc Is Nothing Then Return
                Dim lst = Intellisenser.GetKeywordAtTextPos(myDoc, Nothing, sI, New Point(sI.Length, DefinitionLine), True, False)
                ' If the enumerator path resolves to nothing, the collection expression itself is
                ' resolved, and the loop variable is one item of it, not an array.
                If lst Is Nothing And IsEachin Then
                    lst = Intellisenser.GetKeywordAtTextPos(myDoc, Nothing, test, New Point(test.Length, DefinitionLine), True, False)
                    ItemOfArray = lst IsNot Nothing
                End If
                If lst IsNot Nothing AndAlso lst.First IsNot Nothing Then
                    [Abstract] = lst.First.Value.RequestedItem.Abstract
                    ' An item taken from a collection is one element, so the collection's array
                    ' flag does not carry over.
                    Array = lst.First.Value.RequestedItem.Array AndAlso Not ItemOfArray
                    Children = lst.First.Value.RequestedItem.Children
                    [Imports] = lst.First.Value.RequestedItem.Imports
                    Parameters = lst.First.Value.RequestedItem.Parameters
                    UnlexedReturns = lst.First.Value.RequestedItem.UnlexedReturns
                    ModPrefix = lst.First.Value.RequestedItem.ModPrefix
                    GenericsTemplate = lst.First.Value.RequestedItem.GenericsTemplate
                    [DataKind] = lst.First.Value.RequestedItem.[DataKind]
                    ' When the match has no prefix, its return text is resolved in the match's own
                    ' document at its definition line, and that result's prefix is used. Any error
                    ' here leaves ModPrefix as copied.
                    If ModPrefix Is Nothing OrElse ModPrefix = "" Then
                        Dim mo = lst.First.Value.RequestedItem.UnlexedReturns
                        Try
                            Dim doc = Intellisenser.GetDocument(lst.First.Value.RequestedItem)
                            If doc IsNot Nothing Then
                                Dim lt = Intellisenser.GetKeywordAtTextPos(doc, Nothing, mo, New Point(mo.Length, lst.First.Value.RequestedItem.DefinitionLine), True, False)
                                If lt IsNot Nothing AndAlso lt.First IsNot Nothing AndAlso lt.First.Value IsNot Nothing AndAlso lt.First.Value.RequestedItem IsNot Nothing Then ModPrefix = lt.First.Value.RequestedItem.ModPrefix
                            End If
                        Catch

                        End Try
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Takes the leading expression of Infer: letters, digits, underscores and dots, plus
        ''' anything inside brackets, parentheses or quotes. It stops at the first other character
        ''' at depth 0, keeps that character, and clears Infer. Example: "foo.bar(1, 2) + 3" stops
        ''' at the space at index 13, giving "foo.bar(1, 2) ". Without such a character the whole
        ''' text is returned.
        ''' </summary>
        Private Function InferString() As String
            If Not InferRequired() Then Return UnlexedReturns
            Dim prts As Integer = 0, quoted As Boolean = False, c As Integer = 0
            For index As Integer = 0 To Infer.Length - 1
                Dim chr = Infer(index)
                c = index
                If chr = """"c Then quoted = Not quoted
                If Not quoted Then
                    Select Case Infer(index)
                        Case "a"c To "z"c, "A"c To "Z"c, "0"c To "9"c, "_"c, "."c
                            'normal char
                        Case "("c, "["c
                            prts += 1
                        Case ")"c, "]"c
                            prts -= 1                           'handles parenthesis [ constants and ()

                        Case Else
                            If prts = 0 Then
                                Exit For
                            End If
                    End Select
                End If
            Next
            Dim ret = Left(Infer, c + 1)
            Infer = ""
            Return ret
        End Function
        ''' <summary>
        ''' Name-to-entry map that is written and read with the entry. SemiClone shares the same
        ''' dictionary instead of copying it.
        ''' </summary>
        Friend Property _ModulesScope As Dictionary(Of String, KeyWord)
        Private AdditionalItemData As String

        ''' <summary>
        ''' Free text attached by callers. WriteToStream does not write it and SemiClone does not
        ''' copy it.
        ''' </summary>
        Public Sub SetAdditionalRemData(data As String)
            AdditionalItemData = data
        End Sub

        Public Function GetAdditionalRemData() As String
            Return AdditionalItemData
        End Function
        Public Property ModPrefix As String

        ''' <summary>
        ''' Returns a string which unicates their array ness, parameters, and returns close to ansilable results for method comparision
        ''' </summary>
        Public Function Signature() As String
            Static signatureStr As String = ""
            If signatureStr <> "" Then Return signatureStr
            Dim params As String = "", pndx As Integer = 0
            If Parameters IsNot Nothing Then
                If params <> "" Then params &= ","
                For Each par In Parameters
                    pndx += 1
                    params &= If(par.Optional, "O", "E") & If(par.Array, "A", "V") & ":" & par.UnlexedReturns
                Next
            End If
            Dim strCookie = ""


            strCookie = If([Optional], "O", "E") & If(Array, "A", "V") & ":" & UnlexedReturns
            signatureStr = Shortname & " " & strCookie & "[" & pndx & "]" & params
            Return signatureStr
        End Function

        Private _Public As Boolean = True
        Public Property [Public] As Boolean
            Get
                Return _Public
            End Get
            Set(ByVal value As Boolean)
                _Public = value
            End Set
        End Property

        <NonSerialized>
        Friend _fullfillTemplateProviderCache As KeyWord
        <NonSerialized>
        Friend _extensionProviderCache As KeyWord

        ''' <summary>
        ''' Entries whose ClearCaches call is still in progress. It stops a cycle in the child graph
        ''' from recursing forever.
        ''' </summary>
        <NonSerialized> Private Shared ReadOnly Cleared As New HashSet(Of KeyWord)
        ''' <summary>
        ''' Current nesting depth of ClearCaches. Once it reaches 1024, deeper calls return without
        ''' clearing.
        ''' </summary>
        <NonSerialized> Private Shared cachecounter As Integer = 0
        ''' <summary>
        ''' Drops the template-provider, extension-provider and DataKind template caches on this
        ''' entry, then depth first on its children and parameters. An entry already on the current
        ''' call path is skipped. It is removed from the set on the way out, so the same entry
        ''' reached later through another path is cleared again.
        ''' </summary>
        Public Sub ClearCaches()
            If Cleared.Contains(Me) OrElse cachecounter >= 1024 Then Return
            Cleared.Add(Me)
            cachecounter += 1

            _fullfillTemplateProviderCache = Nothing
            DataKind.DataKindTemplate = Nothing
            _extensionProviderCache = Nothing


            If Children IsNot Nothing Then
                For Each c In Children
                    c.ClearCaches()

                Next

            End If

            If Parameters IsNot Nothing Then
                For Each c In Parameters
                    c.ClearCaches()

                Next
            End If
            cachecounter -= 1
            Cleared.Remove(Me)

        End Sub

        Private Notes As LinkedList(Of KeyWord)

        ''' <summary>
        ''' The list is created on the first request, and the same list is returned on every later
        ''' call.
        ''' </summary>
        Public Function DocumentNotes() As LinkedList(Of KeyWord)
            If Notes Is Nothing Then Notes = New LinkedList(Of KeyWord)
            Return Notes
        End Function


        ''' <summary>
        ''' Deep copy: each nested list item is cloned in turn.
        ''' </summary>
        Public Function SemiCloneNewList() As KeyWord
            Return SemiClone(True)
        End Function

        ''' <summary>
        ''' Copies fields one by one into a new entry. Children, GenericsTemplate, InheritsFrom and
        ''' Parameters get new lists, holding clones when Recursive is True and the same items
        ''' otherwise. Imports, the modules scope and the provider caches are shared. Only
        ''' DataKindTemplate goes into the clone's fresh DataKind. Infer, notes, ParamCount and
        ''' serializedAs start at their defaults.
        ''' </summary>
        Public Function SemiClone(Recursive As Boolean) As KeyWord
            ' This Static counter is per entry, so it counts nested clones of this same entry.
            ' Past 100 the call logs and returns Nothing, which CloneListWithItems leaves out of the
            ' list.
            Static RecursivityLimiter As Integer = 0
            RecursivityLimiter += 1
            If RecursivityLimiter > 100 Then
                RecursivityLimiter -= 1 : StartUp.WriteInConsole("Recursivity maximum raised " & Me.Shortname & " " & Me.DefinitionFile & " at " & Me.DefinitionLine, True) : Return Nothing
            End If
            Dim kw As New KeyWord

            kw.Shortname = Shortname
            kw.Kind = Kind
            kw.Abstract = [Abstract]
            kw.Array = Array

            kw.Children = CloneListWithItems(Children, Recursive)
            kw.GenericsTemplate = CloneListWithItems(GenericsTemplate, Recursive)
            kw.ClosureLine = ClosureLine
            kw.Declaration = Declaration
            kw.DefinitionFile = DefinitionFile
            kw.DefinitionLine = DefinitionLine
            kw.Docs = Docs
            kw.Hidden = Hidden
            kw.InheritsFrom = CloneListWithItems(InheritsFrom, Recursive)
            kw.Final = [Final]

            kw.Imports = [Imports]
            kw.ModulePath = ModulePath
            kw.Optional = [Optional]
            kw.Parameters = CloneListWithItems(Parameters, Recursive)
            kw.knownUses = knownUses
            kw.Property = [Property]
            kw.UnlexedReturns = UnlexedReturns
            kw.ModPrefix = ModPrefix
            kw.Public = [Public]
            kw._ModulesScope = _ModulesScope
            kw.DataKind.DataKindTemplate = DataKind.DataKindTemplate
            kw._extensionProviderCache = _extensionProviderCache
            kw._fullfillTemplateProviderCache = _fullfillTemplateProviderCache
            kw._ModulesScope = Me._ModulesScope
            kw.VisualArrangeCloseLines = VisualArrangeCloseLines
            kw.KnownParsingErrors = KnownParsingErrors.ToList
            RecursivityLimiter -= 1
            Return kw
        End Function

        ''' <summary>
        ''' Nothing stays Nothing. Otherwise the result is a new list holding the same items, or,
        ''' when Recursive, their deep clones with any Nothing clone left out.
        ''' </summary>
        Private Function CloneListWithItems(source As List(Of KeyWord), Recursive As Boolean) As List(Of KeyWord)
            If source Is Nothing Then Return Nothing
            Dim lst As New List(Of KeyWord)
            For Each item In source
                If Not Recursive Then
                    lst.Add(item)
                Else
                    Dim clone = item.SemiClone(True)
                    If clone IsNot Nothing Then lst.Add(clone)
                End If

            Next
            Return lst
        End Function
        Friend Property GenericDefinitionTarget As KeyWord

        ''' <summary>
        ''' Written and read as its own Int32, apart from the Parameters list count.
        ''' </summary>
        Friend Property ParamCount As Integer

        ''' <summary>
        ''' Joins the short names in InheritsFrom with ", ", so bases Base and IFoo give "Base,
        ''' IFoo". The builder is a per-instance Static that is cleared and reused on each call.
        ''' </summary>
        Public Function ExtensionStringList() As String
            Static sbcache As New Text.StringBuilder
            sbcache.Clear()
            Dim c = 0
            For Each item In InheritsFrom
                If c > 0 Then sbcache.Append(", ")
                sbcache.Append(item.Shortname)
                c += 1
            Next
            Return sbcache.ToString
        End Function
    End Class

End Namespace
