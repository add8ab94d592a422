' Builds a merged copy of a class or interface keyword that also holds the members of every type
' it inherits from, and caches that copy on the source keyword. The public entry starts a counter
' at zero and calls the private overload. The overload walks InheritsFrom and resolves each base
' name through Intellisenser. It fills each resolved base recursively, then applies the
' inheritance clause's generic arguments with ProcessGenericsIntoTemplate, and finally merges the
' resulting members in AddChildrenFromClass. The _fullfillTemplateProviderCache field on each
' keyword is both the memo and the guard against inheritance cycles.
Imports JungleCore

Namespace MonkeyLanguage
Public Class DataKindSolver
    Private Property InstanceMember As KeyWord
    Private Property OriginalDoc As KeyWord
    Public Sub New(DataProvider As KeyWord, OriginalDoc As KeyWord)
        InstanceMember = DataProvider
        Me.OriginalDoc = OriginalDoc
    End Sub
    ''' <summary>
    ''' Returns Nothing when there is no provider. Otherwise it returns the cached merged keyword,
    ''' or builds it once and stores it on InstanceMember.
    ''' </summary>
    Public Function FullFillTemplateProvider() As KeyWord
        Dim NumOfObjectsCreated As Integer = 0
        If InstanceMember Is Nothing Then Return Nothing
        If InstanceMember._fullfillTemplateProviderCache IsNot Nothing Then Return InstanceMember._fullfillTemplateProviderCache
        InstanceMember._fullfillTemplateProviderCache = FullFillTemplateProvider(InstanceMember, OriginalDoc, NumOfObjectsCreated)
        Return InstanceMember._fullfillTemplateProviderCache
    End Function
    ''' <summary>
    ''' The counter is passed ByRef, so it counts every keyword visited across the whole recursion
    ''' tree, not just the current depth.
    ''' </summary>
    Private Function FullFillTemplateProvider(DataProvider As KeyWord, OriginalDoc As KeyWord, ByRef counter As Integer) As KeyWord
        If DataProvider Is Nothing Then Return Nothing
        If DataProvider._fullfillTemplateProviderCache IsNot Nothing Then Return DataProvider._fullfillTemplateProviderCache
        Dim retval = DataProvider.SemiClone(True)
        ' Children is created when missing so that AddChildrenFromClass can append to it.
        If retval.Children Is Nothing Then retval.Children = New List(Of KeyWord)
        Dim Instanceowner As KeyWord = retval
        counter += 1
        ' After 1024 visits the copy is returned without any base members, and this path also
        ' skips storing it in the cache.
        If counter > 1024 Then Return retval
        For Each Inherited In retval.InheritsFrom
            Instanceowner = retval
            ' Each base name is resolved against the document that owns retval.
            Dim nextiteration = Intellisenser.DetermineExtensionProvider(Intellisenser.GetDocument(Instanceowner), Instanceowner, Inherited.Shortname)
            If nextiteration IsNot Nothing Then
                If nextiteration IsNot Nothing AndAlso nextiteration.Children IsNot Nothing Then
                    ' The partial copy is cached before recursing. If the chain leads back to this
                    ' provider, the inner call returns this copy instead of recursing forever.
                    DataProvider._fullfillTemplateProviderCache = retval
                    nextiteration = FullFillTemplateProvider(nextiteration, Intellisenser.GetDocument(nextiteration), counter)
                    ' The requested item is a copy of the filled base carrying this inheritance's
                    ' GenericsTemplate, and a second copy serves as the template. After
                    ' processing, the members with generics applied are read from
                    ' DataKind.SemantedMembers.
                    Dim req As New ElementRequest
                    req.RequestedItem = nextiteration.SemiClone(True)
                    req.RequestedItem.GenericsTemplate = Inherited.GenericsTemplate
                    req.TemplateProvider = nextiteration.SemiClone(True)
                    Dim proc = New ProcessGenericsIntoTemplate(req)
                    proc.ProcessTemplateAndArrays()
                    AddChildrenFromClass(retval, req.RequestedItem.DataKind.SemantedMembers)
                End If
                Instanceowner = nextiteration
            End If
        Next
        DataProvider._fullfillTemplateProviderCache = retval
        Return retval
    End Function
    ''' <summary>
    ''' Merges members by Shortname and skips source entries named "super" or "new". A target member
    ''' with the same name is kept and only takes the source Docs when its own Docs are empty;
    ''' target "super" and "self" entries never match. For example, target {Foo without docs} and
    ''' source {Foo with docs, Bar} give target Foo with those docs, plus Bar.
    ''' </summary>
    Private Shared Sub AddChildrenFromClass(TargetKeyword As KeyWord, SourceKeyword As KeyWord)
        For Each Item In SourceKeyword.Children
            If UltraStrings.StrEquals("super", Item.Shortname, -1) = True Then Continue For
            If UltraStrings.StrEquals("new", Item.Shortname, -1) = True Then Continue For
            Dim hasbeencopied As Boolean = False
            For Each oldcontent In TargetKeyword.Children
                If UltraStrings.StrEquals("super", oldcontent.Shortname, -1) Then Continue For
                If UltraStrings.StrEquals("self", oldcontent.Shortname, -1) Then Continue For
                If oldcontent.Shortname = Item.Shortname Then
                    If oldcontent.Docs = String.Empty Then oldcontent.Docs = Item.Docs
                    hasbeencopied = True
                    Exit For
                End If
            Next
            If hasbeencopied = False Then TargetKeyword.Children.Add(Item)
        Next
        ' A class without its own docs inherits the base's description.
        If TargetKeyword.Docs = String.Empty Then TargetKeyword.Docs = SourceKeyword.Docs
    End Sub
End Class
End Namespace
