' Resolves the class or interface that an unknown type's unlexed return text names, and returns it
' merged with its inherited members. DetermineTemplateProvider tries four sources in order: a
' template already cached on the type, a dictionary of known generic arguments, the local scope,
' and the imported modules. It then passes the found keyword to DataKindSolver and caches the
' outcome in DataKind.DataKindTemplate.
Namespace MonkeyLanguage
Public Class TemplateProviderSolver
    Dim _document As KeyWord
    Dim _unknownType As KeyWord
    Dim _knownGenericsDictionary As Dictionary(Of String, KeyWord) 'This is used to use the previous iteration of a DataKind as provider.

    ''' <summary>
    ''' Uses the first framework child whose ModulePath equals ModuleName. MonkModsFramework must
    ''' already be loaded.
    ''' </summary>
    Public Sub New(ModuleName As String, UnknownType As KeyWord)
        _unknownType = UnknownType
        Dim retval = From keywordToFind In MonkeyLanguageDocument.MonkModsFramework.Framework.Children Where keywordToFind.ModulePath = ModuleName
        If retval.Any Then
            _document = retval.First
        Else
            _document = Nothing
        End If
    End Sub

    ''' <summary>
    ''' knownGenericsdictionary may be Nothing, in which case the generic lookup is skipped.
    ''' </summary>
    Public Sub New(Document As KeyWord, UnknownType As KeyWord, knownGenericsdictionary As Dictionary(Of String, KeyWord))
        _document = Document
        _unknownType = UnknownType
        _knownGenericsDictionary = knownGenericsdictionary
    End Sub

    Public Function DetermineTemplateProvider() As KeyWord
        If _document Is Nothing OrElse _unknownType Is Nothing Then Return Nothing
        If _unknownType Is Nothing Then _unknownType = New KeyWord
        If _unknownType.DataKind.DataKindTemplate IsNot Nothing Then Return _unknownType.DataKind.DataKindTemplate
        ' The first source that yields a keyword wins.
        Dim Result = GetFromPreviousGeneric(_knownGenericsDictionary)
        If Result Is Nothing Then Result = GetResultInLocalScope()
        If Result Is Nothing Then Result = GetResultInImportedModules(Result)
        If Result IsNot Nothing AndAlso (Result.Kind = eKeywordType.Class Or Result.Kind = eKeywordType.Interface) Then Result = ProcessGenericIntoResult(Result)
        Dim solver = New DataKindSolver(Result, _document)
        Result = solver.FullFillTemplateProvider()
        ' The outcome is stored so that the next call returns early through the DataKindTemplate
        ' check.
        _unknownType.DataKind.DataKindTemplate = Result
        Return Result
    End Function

    Private Function GetFromPreviousGeneric(knownGenericsDictionary As Dictionary(Of String, KeyWord)) As KeyWord
        ' Keys are unlexed type texts. With {"T" → K} and UnlexedReturns "T", the result is K.
        If knownGenericsDictionary Is Nothing OrElse _unknownType.UnlexedReturns Is Nothing Then Return Nothing
        If knownGenericsDictionary.ContainsKey(_unknownType.UnlexedReturns) Then
            Return knownGenericsDictionary(_unknownType.UnlexedReturns)
        End If
        Return Nothing
    End Function

    Private Function ProcessGenericIntoResult(Result As KeyWord) As KeyWord
        Return Result
    End Function

    ''' <summary>
    ''' Result is Nothing when this is called. A module's class or interface child matches by name.
    ''' When the unknown type has a ModPrefix, the child's prefix must also be equal. AsParallel
    ''' enumeration does not keep source order, so among several matches the one taken can vary.
    ''' </summary>
    Private Function GetResultInImportedModules(Result As KeyWord) As KeyWord
        Dim coll = Intellisenser.GetModulesScope(_document, Nothing)
        For Each ModuleDoc In coll.Values
            If ModuleDoc Is Nothing Then Continue For
            If ModuleDoc IsNot Nothing AndAlso ModuleDoc.Children IsNot Nothing AndAlso ModuleDoc.Children.Count > 0 Then
                For Each Types In ModuleDoc.Children.AsParallel
                    If (Types.Kind = eKeywordType.Class Or Types.Kind = eKeywordType.Interface) AndAlso Types.Shortname = Me._unknownType.UnlexedReturns Then
                        If Me._unknownType.ModPrefix IsNot Nothing AndAlso Me._unknownType.ModPrefix <> "" AndAlso Me._unknownType.ModPrefix = Types.ModPrefix Then
                            Result = Types
                            Exit For
                        End If
                        If Me._unknownType.ModPrefix Is Nothing OrElse Me._unknownType.ModPrefix = "" Then
                            Result = Types
                            Exit For
                        End If
                    End If
                Next
                If Result IsNot Nothing Then Exit For
            ElseIf ModuleDoc.Shortname = Me._unknownType.UnlexedReturns AndAlso (ModuleDoc.Kind = eKeywordType.Class Or ModuleDoc.Kind = eKeywordType.Interface) Then
                Result = ModuleDoc
                Exit For
            End If
        Next
        Return Result
    End Function

    ''' <summary>
    ''' Searches the children of the innermost scope entry at the type's definition line. In VB, a
    ''' Nothing ModPrefix compares equal to "", so it accepts any prefix.
    ''' </summary>
    Private Function GetResultInLocalScope() As KeyWord
        Dim scope = Intellisenser.GetLocalScope(_document, _unknownType.DefinitionLine)
        Dim Result As KeyWord = Nothing
        If scope.Length > 0 AndAlso scope(0).Children IsNot Nothing Then
            Dim otherCollection = From KW1 In scope(0).Children Where KW1.Shortname = _unknownType.UnlexedReturns AndAlso (KW1.Kind = eKeywordType.Class Or KW1.Kind = eKeywordType.Interface)
            For Each source In otherCollection
                If Me._unknownType.ModPrefix <> "" Then
                    If source.ModPrefix <> Me._unknownType.ModPrefix Then Continue For
                    Result = source
                    Exit For
                Else
                    Result = source
                    Exit For
                End If
            Next
        End If
        Return Result
    End Function

End Class
End Namespace
