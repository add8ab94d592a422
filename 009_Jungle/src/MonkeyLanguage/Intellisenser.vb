' Provides intellisense lookups for Monkey documents. It finds the nested scopes that enclose a
' line, resolves a class or interface name first among the document's top-level declarations and
' then in the modules reachable through imports, and maps those modules by walking import
' statements recursively. Two caches hang on keywords: `_ModulesScope` on a document keyword and
' `_extensionProviderCache` on a class keyword. `DeleteModulesScopeCache` is the only member here
' that clears `_ModulesScope`. Lookups by text position are handed to
' `KeywordFromTextPositionSolver`.
Imports Ersatz.MonkeyLanguage.CodeDOM.operators.keywords
Imports QWhale.Editor
Imports JungleCore.DirUtils
Imports System.Text
Imports JungleCore.UltraStrings
Imports Ersatz.NilezarLangEx
Imports QWhale.Syntax
Imports QWhale.Syntax.Parser
Imports Ersatz.HarplLanguage.CodeDOM.Parsers
Imports Jungle.MonkeyLanguage
Imports Jungle.MonkeyLanguage.KeyWord
Imports Jungle.MonkeyLanguage.KeywordFromTextPositionSolver
Imports Jungle.IdeComponents
Imports Jungle.HarplLanguage
Imports Jungle.CodingHelper

Namespace MonkeyLanguage
Friend Class Intellisenser

    ''' <summary>
    ''' Clears the cached module map of every open Monkey document, so the next `GetModulesScope`
    ''' call rebuilds it from the current imports.
    ''' </summary>
    Public Shared Sub DeleteModulesScopeCache()
        Dim q = From ML1 In DocCollection.Files.OfType(Of MonkeyLanguageDocument)() _
                Where ML1.DocKeywords IsNot Nothing

        For Each itm In q
            itm.DocKeywords._ModulesScope = Nothing
        Next
    End Sub

    ''' <summary>
    ''' Delegates to `DataKindSolver`, built from the instance keyword and the target document
    ''' keyword.
    ''' </summary>
    Public Shared Function FullFillDataProvider(InstanceKeyword As KeyWord, TargetOriginalDoc As KeyWord) As KeyWord

        Dim dks As New DataKindSolver(InstanceKeyword, TargetOriginalDoc)
        Return dks.FullFillTemplateProvider

    End Function

    ''' <summary>
    ''' Retrieves all classes of the document (and sub-local-scopes)
    ''' </summary>
    Public Shared Function GetLocalScope(DocKeyword As KeyWord, DocLine As Point) As KeyWord()
        ' Only the line (Y) of the point is used; the column is ignored.
        Return GetLocalScope(DocKeyword, DocLine.Y)
    End Function

    ''' <summary>
    ''' Retrieves all classes of the document (and sub-local-scopes) for the specified line
    ''' </summary>
    Public Shared Function GetLocalScope(DocKeyword As KeyWord, CodeLine As Integer) As KeyWord()

        ' The result is ordered from outermost to innermost. The document keyword is always first
        ' unless it is Nothing, which gives an empty array.
        Dim result As New List(Of KeyWord)
        Dim Current As KeyWord = DocKeyword

        If DocKeyword Is Nothing Then Return result.ToArray
        result.Add(Current)


        ' When the document has no children, the result holds just the document keyword.
        If Current.Children Is Nothing Then Return result.ToArray

        Dim IsFinish As Boolean = False

        ' Each pass looks for an enclosing child of the current scope and descends into the first
        ' one found. A child with DefinitionLine 10 and ClosureLine 20 matches CodeLine 9 through
        ' 19, because of the minus one.
        While IsFinish = False
            Dim CurrentOld As KeyWord = Current

            Dim q = From KW1 In Current.Children _
                    Where KW1.DefinitionLine - 1 <= CodeLine AndAlso KW1.ClosureLine > CodeLine _
                    AndAlso (KW1.Kind = eKeywordType.Class OrElse KW1.Kind = eKeywordType.Function OrElse _
                             KW1.Kind = eKeywordType.Interface OrElse KW1.Kind = eKeywordType.LocalScope OrElse _
                             KW1.Kind = eKeywordType.Method OrElse KW1.Kind = eKeywordType.Root OrElse _
                             KW1.Kind = eKeywordType.Framework) _
                    Select KW1

            For Each itm In q
                result.Add(itm)
                Current = itm

                If Current.Children Is Nothing Then
                    IsFinish = True
                    Exit For
                End If

                ' The Count is converted to Boolean, so any nonzero count continues the descent.
                ' Only a child without children of its own ends the search.
                If Current.Children.Count Then
                    Exit For
                Else
                    IsFinish = True
                    Exit For
                End If

            Next

            ' No enclosing child was found in this pass, so the innermost scope has been reached.
            If Current Is CurrentOld Then IsFinish = True
        End While

        Return result.ToArray
    End Function

    ''' <summary>
    ''' retrieves all classes of the document (and sub-local-scopes) for the specified line
    ''' </summary>
    Public Shared Function GetLocalScope(Document As MonkeyLanguageDocument, Position As Point) As KeyWord()
        Dim result As New List(Of KeyWord)

        ' Unlike the keyword overload, this one returns an empty array, not the document alone,
        ' when there are no children.
        If Document.DocKeywords Is Nothing Then Return result.ToArray()
        If Document.DocKeywords.Children Is Nothing Then Return result.ToArray()
        If Document.DocKeywords.Children.Count = 0 Then Return result.ToArray()


        Return GetLocalScope(Document.DocKeywords, Position.Y)
    End Function

    ''' <summary>
    ''' Determines the corresponding extension container for a class-keyword
    ''' </summary>
    Public Shared Function DetermineExtensionProvider(Document As KeyWord, BaseClass As KeyWord, extensionName As String) As KeyWord
        ' The cached result is used only when the class inherits from exactly one keyword. The
        ' cache holds one value, whatever extensionName is passed.
        If BaseClass._extensionProviderCache IsNot Nothing AndAlso BaseClass.InheritsFrom IsNot Nothing AndAlso BaseClass.InheritsFrom.Count = 1 Then Return BaseClass._extensionProviderCache

        If String.Equals(BaseClass.Shortname, "Object", StringComparison.OrdinalIgnoreCase) Then Return Nothing 'having type object is always possible, even without import

        If extensionName Is Nothing OrElse extensionName.Length = 0 OrElse String.Equals(extensionName, "Object", StringComparison.OrdinalIgnoreCase) Then Return Nothing

        'for stop, always look also in local scope
        Dim lscope = Intellisenser.GetLocalScope(Document, BaseClass.DefinitionLine)
        Dim modPrefx As String = ""

        ' The name is split at the first dot: "mod.Foo" gives prefix "mod" and name "Foo", while
        ' "a.b.C" gives prefix "a" and name "b.C".
        If extensionName.Contains(".") Then
            modPrefx = Left(extensionName, InStr(extensionName, ".") - 1)
            extensionName = Mid(extensionName, InStr(extensionName, ".") + 1)
        End If

        If lscope.Length > 0 AndAlso lscope(0).Children IsNot Nothing AndAlso lscope(0).Children.Count > 0 Then
            Dim s = From KW1 In lscope(0).Children _
                    Where (KW1.Kind = eKeywordType.Class OrElse KW1.Kind = eKeywordType.Interface) AndAlso extensionName = KW1.Shortname

            For Each itm In s
                ' With a prefix, only a match with the same ModPrefix is accepted. Without one,
                ' the first class or interface with that short name wins and is cached.
                If modPrefx <> "" Then
                    If itm.ModPrefix = modPrefx Then
                        BaseClass._extensionProviderCache = itm

                        Return itm
                    Else
                        Continue For
                    End If
                End If

                BaseClass._extensionProviderCache = itm

                Return itm
            Next
        End If

        ' Falls back to every module reachable through imports. Which match wins depends on the
        ' order in which the dictionary yields its values.
        Dim q As Dictionary(Of String, KeyWord) = GetModulesScope(Document)
        For Each item In q.Values
            If item Is Nothing OrElse item.Children Is Nothing OrElse item.Children.Count = 0 Then Continue For
            Dim s = From Item1 In item.Children _
                    Where (Item1.Kind = eKeywordType.Class OrElse Item1.Kind = eKeywordType.Interface) AndAlso extensionName = Item1.Shortname

            For Each itm In s
                If modPrefx <> String.Empty Then
                    If itm.ModPrefix = modPrefx Then
                        BaseClass._extensionProviderCache = itm

                        Return itm
                    Else
                        Continue For
                    End If
                End If

                BaseClass._extensionProviderCache = itm

                Return itm
            Next
        Next

        Return Nothing
    End Function
    ''' <summary>
    ''' Finds the root keyword whose ModulePath equals the origin's. Open documents are checked
    ''' before framework modules, and Nothing is returned when neither has it.
    ''' </summary>
    Friend Shared Function GetDocument(origin As KeyWord) As KeyWord
        If origin Is Nothing Then Return Nothing

        For Each doc In DocCollection.Files.OfType(Of MonkeyLanguageDocument)()
            If doc IsNot Nothing Then
                If doc.DocKeywords IsNot Nothing AndAlso doc.DocKeywords.ModulePath = origin.ModulePath Then
                    Return doc.DocKeywords
                End If
            End If
        Next

        Dim q = From KW1 In MonkeyLanguageDocument.MonkModsFramework.Framework.Children _
                Where KW1.Kind = eKeywordType.Root AndAlso KW1.ModulePath = origin.ModulePath

        If q.Any Then
            Return q.First
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Maps file name to root keyword. An open document takes precedence over a framework module
    ''' with the same DefinitionFile, and a repeated file name keeps its first entry.
    ''' </summary>
    Friend Shared Function GenerateFilesCache() As Dictionary(Of String, KeyWord)

        Dim result As New Dictionary(Of String, KeyWord)

        For Each doc In DocCollection.Files.OfType(Of MonkeyLanguageDocument)
            If result.ContainsKey(doc.FileName) = False Then
                result.Add(doc.FileName, doc.DocKeywords)
            End If
        Next

        Dim q = From keyword In MonkeyLanguageDocument.MonkModsFramework.Framework.Children Where result.ContainsKey(keyword.DefinitionFile) = False

        For Each itemx In q
            result.Add(itemx.DefinitionFile, itemx)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Seeds the map with the context under its own DefinitionFile. The context's imports are
    ''' followed whether public or not, while modules reached through them add only their public
    ''' imports. The result is stored on the context.
    ''' </summary>
    Public Shared Function GetModulesScope(Context As KeyWord, Optional FilesCache As Dictionary(Of String, KeyWord) = Nothing) As Dictionary(Of String, KeyWord)

        If Context Is Nothing Then Return New Dictionary(Of String, KeyWord)

        ' A cached map is returned as is, even when a FilesCache is supplied.
        If Context._ModulesScope IsNot Nothing Then Return Context._ModulesScope

        Dim Cache As Dictionary(Of String, KeyWord) = FilesCache

        If Cache Is Nothing Then
            Cache = GenerateFilesCache()
        End If

        Dim result As New Dictionary(Of String, KeyWord)

        result.Add(Context.DefinitionFile, Context)

        result = GetModulesScope(result, Context, Cache, False)

        Context._ModulesScope = result

        Return result

    End Function

    ''' <summary>
    ''' Fills `list` in place and returns the same instance. The `filenames` argument is the lookup
    ''' table built by `GenerateFilesCache`.
    ''' </summary>
    Private Shared Function GetModulesScope(ByVal list As Dictionary(Of String, KeyWord), ByVal basemodul As KeyWord, ByVal filenames As Dictionary(Of String, KeyWord), Optional ByVal PublicOnly As Boolean = True) As Dictionary(Of String, KeyWord)

        If basemodul Is Nothing Then Return list
        If basemodul.Imports Is Nothing Then Return list

        Dim sb As New StringBuilder

        If sb Is Nothing Then
            sb = New StringBuilder(4096)
        End If

        ' Returns True when the candidate path names a known module. On first encounter it adds
        ' the module and recurses into its public imports. A module already in the list is not
        ' revisited, which stops import cycles.
        Dim CheckIf = Function(Filename As String) As Boolean
                          If Not filenames.ContainsKey(Filename) Then Return False
                          If list.ContainsKey(Filename) Then Return True

                          Dim item As KeyWord = filenames(Filename)

                          list.Add(Filename, item)
                          GetModulesScope(list, item, filenames, True)
                          Return True
                      End Function

        Dim optRes As String = ""
        ' The folder of the loaded file's main compilation file becomes an extra search root.
        Dim rFile As BaseLanguage = DocCollection.GetFileLoaded(basemodul.DefinitionFile)

        If rFile IsNot Nothing Then
            Dim optFil As BaseLanguage = rFile.MainCompilationFile

            If optFil IsNot Nothing Then
                optRes = GetFolder(optFil.FileName)
            End If
        End If

        For Each itm In basemodul.Imports
            If PublicOnly And Not itm.Public Then Continue For
            ' An import such as "monkey.system.mojo" becomes the relative path
            ' "monkey\system\mojo".
            Dim bcL = itm.Name.Split(".")

            sb.Clear()

            For Each itx In bcL
                sb.Append(itx & "\")
            Next

            ' Drops the trailing backslash left by the loop.
            sb.Remove(sb.Length - 1, 1)

            ' Candidates are tried in this order: the importing module's folder, the main
            ' compilation folder, then each root module folder. A match moves on to the next
            ' extension.
            For Each m_ext In GetMonkeyExtensions()
                'monkey.system.mojo ==> monkey\system\mojo.cxs
                Dim sCheckFileNAme1 As String = sb.ToString & m_ext

                'monkey.system.mojo ==> monkey\system\mojo\mojo.cxs
                Dim sCheckFileNAme2 As String = sb.ToString & "\" & bcL(UBound(bcL)) & m_ext

                Dim basefil As String = GetFolder(basemodul.DefinitionFile)

                If CheckIf(basefil & sCheckFileNAme1) = True Then Continue For
                If CheckIf(basefil & sCheckFileNAme2) = True Then Continue For

                If optRes <> "" Then
                    If CheckIf(optRes & sCheckFileNAme1) = True Then Continue For
                    If CheckIf(optRes & sCheckFileNAme2) = True Then Continue For
                End If

                For Each rFol In MonkeyLanguageDocument.MonkModsFramework.RootModuleFolders
                    ' Here Continue For only advances to the next root folder, so a match in one
                    ' root folder does not stop the search in the others.
                    If CheckIf(rFol & "\" & sCheckFileNAme1) = True Then Continue For
                    If CheckIf(rFol & "\" & sCheckFileNAme2) = True Then Continue For
                Next
            Next
        Next


        Return list

    End Function

    ''' <summary>
    ''' ".cxs" is always first, followed by the preference entries split on CRLF. Empty entries and
    ''' a lone LF are dropped, and entries are not trimmed.
    ''' </summary>
    Public Shared Function GetMonkeyExtensions() As String()
        Dim r As New List(Of String)
        Dim s = Preferences.Prefs("Monkey").Value("Extensions", "").Split(New String() {vbCrLf}, StringSplitOptions.None)

        r.Add(".cxs")
        r.AddRange((From i In s _
                   Where Not Len(i) = 0 AndAlso Not i = vbLf _
                   Select i))

        Return r.ToArray
    End Function

    ''' <summary>
    ''' Delegates to `KeywordFromTextPositionSolver`. StopOnType is passed to its constructor and
    ''' UpdateStatus to `GetMemberKeyword`.
    ''' </summary>
    Public Shared Function GetKeywordAtTextPos(document As KeyWord, CacheDoc As MonkeyLanguageDocument, Text As String,
                                               TextPos As Point, StopOnType As Boolean, UpdateStatus As Boolean) As LinkedList(Of ElementRequest)
        Dim kts As New KeywordFromTextPositionSolver(document, CacheDoc, Text, TextPos, StopOnType)
        Return kts.GetMemberKeyword(UpdateStatus)
    End Function

    ''' <summary>
    ''' Convenience overload that resolves against the document's own keyword tree.
    ''' </summary>
    Public Shared Function GetMemeberKeyword(Lang As MonkeyLanguageDocument, Text As String, TextPos As Point,
                                             StopOnType As Boolean, UpdateStatus As Boolean) As LinkedList(Of ElementRequest)
        Return GetKeywordAtTextPos(Lang.DocKeywords, Lang, Text, TextPos, StopOnType, UpdateStatus)
    End Function

End Class
End Namespace
