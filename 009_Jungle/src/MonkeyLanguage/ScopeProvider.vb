' Resolves names for Monkey source code by walking keyword trees. It finds the chain of scopes
' that encloses a code line and resolves a type name to a class or interface keyword, searching
' the document's top-level members first and then every module reachable through imports. It can
' build a copy of a class that carries inherited members and a copy with generic type arguments
' filled in. Module scopes come from following import statements against a table of open documents
' and framework modules. Results are cached in fields on the KeyWord objects, so an open
' document's module-scope cache must be reset when its imports may have changed.
Namespace MonkeyLanguage


  Partial Friend Class ScopeProvider


#Region "Delete old Data"
    ''' <summary>
    ''' Resets only the module-scope cache held by the root keyword of each open Monkey document, so
    ''' the next GetModulesScope call rebuilds it from the current imports.
    ''' </summary>
    Public Shared Sub DeleteModulesScopeCache()
      For Each Lang As BaseLanguage In DocCollection.Files
        Dim Monk As MonkeyLanguage = TryCast(Lang, MonkeyLanguage)
        If Monk Is Nothing Then Continue For
        If Monk.DocKeywords Is Nothing Then Continue For
        Monk.DocKeywords._ModulesScope = Nothing
      Next

    End Sub
#End Region


#Region "FullFillDataProviders"

    ''' <summary>
    '''   Adds all missing functions and variables from Parents into Child-KeyWord
    ''' </summary>
    ''' <param name="DataProvider">Child item which needs to be filled up</param>
    Public Shared Function FullFillDataProvider(ByVal DataProvider As KeyWord, ByVal OriginalDoc As KeyWord) As KeyWord
      ' The count starts at zero for each uncached request and is shared by reference through the
      ' whole recursive walk of parent classes.
      Dim counter As Integer = 0
      If DataProvider Is Nothing Then Return Nothing
      ' A cached merged class is returned as is, so later changes to the parents are not picked up
      ' until this cache field is cleared.
      If DataProvider._fullfillDataProviderCache IsNot Nothing Then Return DataProvider._fullfillDataProviderCache
      DataProvider._fullfillDataProviderCache = FullFillDataProvider(DataProvider, OriginalDoc, counter)
      Return DataProvider._fullfillDataProviderCache
    End Function

    ''' <summary>
    ''' Builds a copy of DataProvider that also holds the members of every class it extends,
    ''' recursing into each parent first so that grandparent members reach the parent before they
    ''' are merged here.
    ''' </summary>
    Private Shared Function FullFillDataProvider(ByVal DataProvider As KeyWord, ByVal OriginalDoc As KeyWord, ByRef counter As Integer) As KeyWord
      Dim AddtoParent = Sub(Instance As KeyWord, Value As KeyWord)
                        End Sub
      If DataProvider Is Nothing Then Return Nothing
      If DataProvider._fullfillDataProviderCache IsNot Nothing Then Return DataProvider._fullfillDataProviderCache
      Dim Child As KeyWord = DataProvider.SemiClone

      If Child.Children Is Nothing Then
        Child.Children = New List(Of KeyWord)
      End If

      Dim curParent As KeyWord = Child
      Dim curDoc As KeyWord = OriginalDoc
      ' The counter is shared by reference, so it bounds the total number of calls in one walk,
      ' not the depth. Once it passes 1024, the copy is returned without merging any further
      ' parents.
      counter += 1
      If counter > 1024 Then Return Child
      ' Parents are merged in the order listed in ExtendsClass. A method already taken from an
      ' earlier parent keeps a later parent's method of the same name out.
      For Each extendsName As String In Child.ExtendsClass
        curParent = Child
        ' curParent was just reset to Child, so parents are always looked up from the child's own
        ' document.
        curDoc = ScopeProvider.GetDocument(curParent)
        Dim Parent As KeyWord = DetermineExtensionProvider(curDoc, curParent, extendsName)
        If Parent Is Nothing Then Continue For
        If Parent IsNot Nothing AndAlso Parent.Children IsNot Nothing Then
          DataProvider._fullfillDataProviderCache = Child
          ' The parent is replaced by its own merged copy, so members it inherits are passed on to
          ' the child.
          Parent = FullFillDataProvider(Parent, GetDocument(Parent), counter)
          AddChildrenFromClass(Child, Parent)
        End If
        curParent = Parent
      Next

      DataProvider._fullfillDataProviderCache = Child
      Return Child
    End Function

    ''' <summary>
    ''' Appends each member of SourceKeyword to TargetKeyword unless the target already has a
    ''' function or method with the same Shortname. This lets a derived method hide the base one. A
    ''' field of the same name does not block the copy.
    ''' </summary>
    Private Shared Sub AddChildrenFromClass(ByVal TargetKeyword As KeyWord, ByVal SourceKeyword As KeyWord)
      For Each child In SourceKeyword.Children
        ' The parent's "super" and "new" entries are never copied, so the child keeps its own
        ' constructor and super reference.
        If JungleCore.UltraStrings.StrEquals("super", child.Shortname, -1) Then
          Continue For
        ElseIf JungleCore.UltraStrings.StrEquals("new", child.Shortname, -1) Then
          Continue For
        End If
        Dim FoundChildInTarget As Boolean = False
        For Each exchild In TargetKeyword.Children
          If JungleCore.UltraStrings.StrEquals("super", exchild.Shortname, -1) Then
            Continue For
          ElseIf JungleCore.UltraStrings.StrEquals("self", exchild.Shortname, -1) Then
            Continue For
          End If
          ' The comparison here uses plain "=", unlike the skip checks above.
          If exchild.Shortname = child.Shortname Then
            If exchild.Kind = eKeywordType.Function Or exchild.Kind = eKeywordType.Method Then
              FoundChildInTarget = True : Exit For
            End If
          End If
        Next
        If FoundChildInTarget = False Then
          TargetKeyword.Children.Add(child)
        End If
      Next

    End Sub

    Public Shared Function GetLocalScope(ByVal DocKeyword As KeyWord, ByVal DocLine As Point) As KeyWord()
      Return GetLocalScope(DocKeyword, DocLine.Y)
    End Function
    Public Shared Function GetLocalScope(ByVal DocKeyword As KeyWord, ByVal CodeLine As Integer) As KeyWord()
      Dim res As New List(Of KeyWord)
      Dim curParent As KeyWord = DocKeyword

      ' A Nothing root gives an empty array. Otherwise the root is always the first element.
      If DocKeyword Is Nothing Then Return res.ToArray

      res.Add(curParent)
      If curParent.Children Is Nothing Then Return res.ToArray

      Dim BreakCondition As Boolean = False
      Do Until BreakCondition = True
        Dim curParentOLD = curParent
        For Each pr As KeyWord In curParent.Children
          If pr.DefinitionLine - 1 <= CodeLine And pr.ClosureLine > CodeLine Then
            If pr.Kind = eKeywordType.Class Or
              pr.Kind = eKeywordType.Function Or
              pr.Kind = eKeywordType.Interface Or
              pr.Kind = eKeywordType.LocalScope Or
              pr.Kind = eKeywordType.Method Or
              pr.Kind = eKeywordType.Module _
              Or pr.Kind = eKeywordType.Framework Then

              res.Add(pr)
              curParent = pr            'descend 1 level deeper

              If curParent.Children Is Nothing Then BreakCondition = True : Exit For
              If curParent.Children.Count = 0 Then BreakCondition = True : Exit For
              ' Only the first matching child is taken at each level. Overlapping siblings after
              ' it are ignored.
              Exit For 'If two Localscopes in main scope, stop searching

            End If
          End If
        Next
        ' When no child of the current scope contains the line, curParent is unchanged and the
        ' descent ends.
        If curParent Is curParentOLD Then BreakCondition = True
      Loop
      Return res.ToArray
    End Function

    ''' <summary>
    ''' Find the keyword at the specified position in a MonkeyLanguage file
    ''' </summary>
    ''' <param name="Document">The monkey document instance</param>
    ''' <param name="Position">The text positon at which to look for a keyword</param>
    ''' <returns>The keyword located at the specified line in the MonkeyLanguage instance</returns>
    Public Shared Function GetLocalScope(ByVal Document As MonkeyLanguage, ByVal Position As Point) As KeyWord()
      ' Find the parent container of the keyword (Methodcall, property, variable, etc)
      ' That may be a function definition, class definition, module definition or a type definition
      Dim res As New List(Of KeyWord)

      ' An empty or missing keyword tree gives an empty array here, whereas the Integer overload
      ' still returns the root.
      If Document.DocKeywords Is Nothing Then Return res.ToArray
      If Document.DocKeywords.Children Is Nothing Then Return res.ToArray
      If Document.DocKeywords.Children.Count = 0 Then Return res.ToArray

      Dim curParent As KeyWord = Document.DocKeywords     ' Take the module definition

      Return GetLocalScope(curParent, Position.Y)
    End Function


#End Region


#Region "Determine DataProvider"
    ''' <summary>
    ''' Find the keyword at the specified position in a MonkeyLanguage file
    ''' </summary>
    ''' <param name="Modulename">The monkey module path of the document</param>
    ''' <returns>The keyword located at the specified line in the MonkeyLanguage instance</returns>
    Public Shared Function DetermineDataProvider(ByVal Modulename As String, ByVal UnknownType As KeyWord) As KeyWord
      ' The first framework module whose ModulePath equals Modulename is used, and its resolution
      ' is passed on to the KeyWord overload.
      For Each DocKeyword As KeyWord In MonkeyLanguage.MonkModsFramework.Framework.Children
        If DocKeyword.ModulePath = Modulename Then
          Return DetermineDataProvider(DocKeyword, UnknownType)
        End If
      Next
      Return Nothing
    End Function

    ''' <summary>
    ''' Determine the datatype of a variable, property, method, function or return type
    ''' The classname will be scanned and filled up with all parent objects so the
    ''' caller will have a complete type definition.
    ''' </summary>
    '''<param name="Document">The document which holds all classes or modules which shall be examined</param>
    ''' <param name="UnknownType">The KeyWord identifying the object type getting called</param>
    ''' <returns>A new instance representing a child-class in the original document</returns>
    Public Shared Function DetermineDataProvider(ByVal Document As KeyWord, ByVal UnknownType As KeyWord) As KeyWord
      ' A Nothing request becomes a blank keyword, so the search below runs without null checks.
      ' Its cache field is new and therefore empty.
      If UnknownType Is Nothing Then UnknownType = New KeyWord
      ' The result is cached per requesting keyword, including a generic-substituted copy. A
      ' Nothing result is not cached and is searched again on every call.
      If UnknownType._dataProviderCache IsNot Nothing Then Return UnknownType._dataProviderCache

      Dim res As KeyWord
      ' sc(0) is Document itself, so this first pass looks at the document's top-level members.
      Dim sc As KeyWord() = GetLocalScope(Document, UnknownType.DefinitionLine)
      res = Nothing

      ' Look at the most specific scope for the definition of the requested keyword
      If sc.Length > 0 Then
        If sc(0).Children IsNot Nothing Then
          For Each pr As KeyWord In sc(0).Children
            ' The requested type name is held in UnknownType.Returns. When ModPrefix is set it
            ' must also match, and otherwise the first class or interface with that name wins.
            If pr.Shortname = UnknownType.Returns Then
              If pr.Kind = eKeywordType.Class Or pr.Kind = eKeywordType.Interface Then
                If UnknownType.ModPrefix <> "" Then
                  If pr.ModPrefix <> UnknownType.ModPrefix Then Continue For
                  res = pr : Exit For
                Else
                  res = pr : Exit For
                End If
              End If
            End If
          Next
        End If
      End If
      If res Is Nothing Then
        ' The fallback searches every module in the document's import scope, including the
        ' document itself, and stops at the first module that holds a match. The order follows the
        ' dictionary's enumeration.
        Dim mods As Dictionary(Of String, KeyWord) = GetModulesScope(Document, Nothing)
        For Each val As KeyWord In mods.Values
          If val Is Nothing Then Continue For
          If val IsNot Nothing AndAlso val.Children IsNot Nothing AndAlso val.Children.Count > 0 Then
            For Each pr As KeyWord In val.Children
              If pr.Kind = eKeywordType.Class Or pr.Kind = eKeywordType.Interface Then
                If pr.Shortname = UnknownType.Returns Then
                  If UnknownType.ModPrefix IsNot Nothing AndAlso UnknownType.ModPrefix <> "" AndAlso UnknownType.ModPrefix = pr.ModPrefix Then
                    res = pr : Exit For
                  ElseIf UnknownType.ModPrefix Is Nothing OrElse UnknownType.ModPrefix = "" Then
                    res = pr : Exit For
                  End If
                End If
              End If
            Next
            If res Is Nothing Then Continue For
            Exit For
          Else
            ' A module entry without children is tested as a candidate type itself.
            If val.Shortname = UnknownType.Returns Then
              If val.Kind = eKeywordType.Class Or val.Kind = eKeywordType.Interface Then
                res = val : Exit For
              End If
            End If
          End If
        Next
      End If

      'Substitute generics and fullfill dataprovider
      If res IsNot Nothing AndAlso (res.Kind = eKeywordType.Class Or res.Kind = eKeywordType.Interface) AndAlso res.Generics IsNot Nothing Then
        ' Generic substitution works on a copy of the found class. Each name in res.Generics is
        ' paired by position with UnknownType.Generics, so for List<T> requested as List<Int>,
        ' index 0 maps T to Int.
        res = res.SemiCloneNewList
        Dim index As Integer = 0

        Dim newChildren As New List(Of KeyWord)
        Dim oldChildren As New List(Of KeyWord)
        For Each gen As String In res.Generics
          'Look for generic returnvalues/types
          For Each child As KeyWord In res.Children
            Dim newChild As KeyWord = Nothing

            'Search for generic return types
            If child.Returns = gen Then
              newChild = child.SemiCloneNewList
              If UnknownType.Generics IsNot Nothing AndAlso index <= UnknownType.Generics.GetUpperBound(0) Then
                newChild.Returns = UnknownType.Generics(index)
                oldChildren.Add(child)
                newChildren.Add(newChild)
                newChild.GenericDefinitionTarget = Document
              End If
            End If

            ' Parameter replacements are collected first and applied to the member copy
            ' afterwards, by the same index, so parameter order is kept.
            Dim Removers As New List(Of RemoverClass)
            Dim childindex As Integer = 0
            'Search for generic parameter types
            If child.Kind = eKeywordType.Function Or child.Kind = eKeywordType.Method Then
              If child.Children IsNot Nothing Then
                For Each param As KeyWord In child.Children
                  ' A parameter typed by the generic name is copied with the concrete type, and
                  ' its position among all of the member's children is recorded.
                  If param.Returns = gen Then
                    Dim newParam As KeyWord = param.SemiClone
                    If UnknownType.Generics IsNot Nothing AndAlso index <= UnknownType.Generics.GetUpperBound(0) Then
                      newParam.Returns = UnknownType.Generics(index)
                      Dim newRemover As New RemoverClass
                      newRemover.Index = childindex
                      newRemover.NewKW = newParam
                      Removers.Add(newRemover)
                    End If
                  End If
                  childindex += 1
                Next
              End If
            End If

            If Removers.Count > 0 Or newChild IsNot Nothing Then
              ' A member that only has generic parameters still needs its own copy, made here.
              If newChild Is Nothing Then
                newChild = child.SemiCloneNewList
                oldChildren.Add(child)
                newChildren.Add(newChild)
              End If

              For Each remover As RemoverClass In Removers
                newChild.Children.RemoveAt(remover.Index)
                newChild.Children.Insert(remover.Index, remover.NewKW)
              Next

              ' The signature text is rebuilt from the substituted types. For example,
              ' Add:Void(item:T=Null) with T mapped to Int becomes "Add:Void(item:Int =Null)".
              ' Only Parameter-kind children are listed, and "first" becomes True after the first
              ' one so that later ones get a comma.
              newChild.Declaration = newChild.Shortname & ":" & newChild.Returns & "("
              If newChild.Children IsNot Nothing Then
                Dim first As Boolean = False
                For Each parameter As KeyWord In newChild.Children
                  If parameter.Kind = eKeywordType.Parameter Then
                    If first Then newChild.Declaration &= ", "
                    newChild.Declaration &= parameter.Shortname & ":" & parameter.Returns
                    If parameter.Array Then newChild.Declaration &= "[]"
                    If InStr(parameter.Declaration, "=") > 0 Then
                      ' Mid from the position of "=" keeps the equals sign and everything after
                      ' it, which carries a parameter's default value over.
                      newChild.Declaration &= " " & Mid(parameter.Declaration, InStr(parameter.Declaration, "="))
                    End If
                    first = True
                  End If
                Next
              End If
              newChild.Declaration &= ")"
            End If
          Next

          ' Replacements are applied only after the loop over res.Children ends, because changing
          ' a list while For Each enumerates it throws. Substituted members move to the end of the
          ' list.
          For Each child As KeyWord In oldChildren
            res.Children.Remove(child)
          Next
          For Each child As KeyWord In newChildren
            res.Children.Add(child)
          Next

          oldChildren.Clear()
          newChildren.Clear()

          ' The position advances once per generic name, so the second generic name takes the
          ' second type argument.
          index += 1
        Next

      End If

      UnknownType._dataProviderCache = res
      Return res
    End Function

    ''' <summary>
    ''' Pairs a parameter's position in a member's child list with the keyword that replaces it
    ''' during generic substitution.
    ''' </summary>
    Private Class RemoverClass
      Friend Index As Integer
      Friend NewKW As KeyWord
    End Class

#End Region

    ''' <summary>
    ''' Determine the extension datatype of a class
    ''' The classname will not be filled up with based classesd
    ''' </summary>
    '''<param name="Document">The document which holds all classes or modules which shall be examined</param>
    ''' <param name="BaseClass">The KeyWord identifying the BaseClass datatype of the extension</param>
    ''' <param name="extensionName">The name of the class to be returned including namespace</param>
    ''' <returns>A new instance representing a child-class in the original document</returns>
    Public Shared Function DetermineExtensionProvider(ByVal Document As KeyWord, ByVal BaseClass As KeyWord, ByVal extensionName As String) As KeyWord
      'Never search for extensions of "Object"
      If BaseClass.Shortname = "Object" Then Return Nothing
      ' Empty names and "Object" give Nothing, so a class that extends Object gets no parent to
      ' merge.
      If extensionName Is Nothing OrElse extensionName.Length = 0 OrElse extensionName = "Object" Then Return Nothing
      'Parse possible scope information from name (namespace.sclassname
      Dim namespacename As String = ""
      Dim res As KeyWord
      Dim sc As KeyWord() = GetLocalScope(Document, BaseClass.DefinitionLine)
      Dim shortname As String = extensionName

      ' Only the first dot separates the namespace. For example, "mojo.Image" gives "mojo" and
      ' "Image", and "a.b.C" gives "a" and "b.C".
      If shortname.Contains(".") Then
        namespacename = Microsoft.VisualBasic.Left(shortname, InStr(shortname, ".") - 1)
        shortname = Microsoft.VisualBasic.Mid(shortname, InStr(shortname, ".") + 1)
      End If
      ' Only one resolved parent is cached per base class. It is reused only when its Shortname
      ' matches and, if a namespace was given, its ModPrefix matches too. Otherwise the search
      ' runs again and replaces the cached entry.
      If BaseClass._extensionProviderCache IsNot Nothing AndAlso BaseClass._extensionProviderCache.Shortname = shortname AndAlso (namespacename = "" OrElse BaseClass._extensionProviderCache.ModPrefix = namespacename) Then Return BaseClass._extensionProviderCache

      ' The document's own top-level classes and interfaces are searched first. The first name
      ' match is returned when no namespace was given.
      If sc.Length > 0 AndAlso sc(0).Children IsNot Nothing AndAlso sc(0).Children.Count > 0 Then
        For Each pr As KeyWord In sc(0).Children
          If pr.Kind = eKeywordType.Class OrElse pr.Kind = eKeywordType.Interface Then
            If shortname = pr.Shortname Then
              If namespacename <> "" Then
                If pr.ModPrefix = namespacename Then
                  BaseClass._extensionProviderCache = pr
                  Return pr
                End If
              Else
                BaseClass._extensionProviderCache = pr
                Return pr
              End If
            End If
          End If
        Next
      End If

      'No result found, search all modules
      Dim mods As Dictionary(Of String, KeyWord) = GetModulesScope(Document, Nothing)
      For Each val As KeyWord In mods.Values
        If val IsNot Nothing AndAlso val.Children IsNot Nothing AndAlso val.Children.Count > 0 Then
          For Each pr As KeyWord In val.Children
            If pr.Kind = eKeywordType.Class OrElse pr.Kind = eKeywordType.Interface Then
              If shortname = pr.Shortname Then
                If namespacename <> String.Empty Then
                  If pr.ModPrefix = namespacename Then
                    BaseClass._extensionProviderCache = pr
                    Return pr
                  End If
                Else
                  BaseClass._extensionProviderCache = pr
                  Return pr
                End If
              End If
            End If
          Next
        End If
      Next
      Return Nothing
    End Function
    ''' <summary>
    ''' Finds the root keyword of the module that origin belongs to, matching on ModulePath. Open
    ''' documents are checked before framework modules, so an edited, unsaved version takes
    ''' precedence.
    ''' </summary>
    Public Shared Function GetDocument(ByVal origin As KeyWord) As KeyWord
      If origin Is Nothing Then Return Nothing
      For Each lang As BaseLanguage In DocCollection.Files
        Dim Monk As MonkeyLanguage = TryCast(lang, MonkeyLanguage)
        If Monk IsNot Nothing AndAlso Monk.DocKeywords IsNot Nothing AndAlso Monk.DocKeywords.ModulePath = origin.ModulePath Then
          Return Monk.DocKeywords
        End If
      Next

      For Each child As KeyWord In MonkeyLanguage.MonkModsFramework.Framework.Children
        ' Only Module-kind framework entries can be returned.
        If Not child.Kind = eKeywordType.Module Then Continue For
        If child.ModulePath = origin.ModulePath Then Return child
      Next
      Return Nothing
    End Function


#Region "Build Module Cache"
    ''' <summary>
    ''' Contains a list of MODULONAME and Filename
    ''' </summary>
    ''' <remarks></remarks>
    Friend Shared Function GenerateFilesCache() As Dictionary(Of String, KeyWord)
      ' Keys are file paths. Open documents are added first with Add, so two open documents with
      ' the same FileName make this throw.
      Dim filenames As New Dictionary(Of String, KeyWord)
      'Build a list of all files which are either
      '* loaded as document (changed but not yet saved)
      '* or loaded but only in a framework
      For Each lang As BaseLanguage In DocCollection.Files
        Dim monk As MonkeyLanguage = TryCast(lang, MonkeyLanguage)
        If monk Is Nothing Then Continue For
        ' An open document is stored even when its DocKeywords is Nothing. GetModulesScope's
        ' private overload returns immediately for such an entry.
        filenames.Add(lang.FileName, monk.DocKeywords)
      Next
      For Each fwchild As KeyWord In MonkeyLanguage.MonkModsFramework.Framework.Children
        ' A framework module is added only when no open document already uses its definition file,
        ' so the open copy wins.
        If filenames.ContainsKey(fwchild.DefinitionFile) = False Then
          filenames.Add(fwchild.DefinitionFile, fwchild)
        End If
      Next
      Return filenames
    End Function


#End Region

#Region "GetModulesScope"

    ''' <summary>
    ''' Find all modules which are imported in a specific module
    ''' </summary>
    ''' <param name="Context">The context module from which imports the referenced modules</param>
    ''' <param name="FilesCache">Optional: Provide a cache dictionary to prevent multiple generating</param>
    ''' <returns>A dictionary where the key is the module path and the object a keyword form the referenced module</returns>
    ''' <remarks>Use ScopeProvider.GenerateFilesCache to generate a file cache</remarks>
    Public Shared Function GetModulesScope(ByVal Context As KeyWord, Optional ByVal FilesCache As Dictionary(Of String, KeyWord) = Nothing) As Dictionary(Of String, KeyWord)
      ' A Nothing context gives a new empty dictionary that is not cached anywhere.
      If Context Is Nothing Then Return New Dictionary(Of String, KeyWord)
      If Context._ModulesScope IsNot Nothing Then Return Context._ModulesScope

      'Make Files existence cache
      Dim filenames As Dictionary(Of String, KeyWord) = FilesCache
      If filenames Is Nothing Then filenames = GenerateFilesCache()

      'Scan imports of baseModule recursively
      Dim list As New Dictionary(Of String, KeyWord)
      ' The context module is in its own scope under its definition file. This also stops an
      ' import that leads back to it from being followed again.
      list.Add(Context.DefinitionFile, Context)
      ' The context module follows all its imports (PublicOnly False). Modules reached through it
      ' contribute only their public imports, since the nested calls use PublicOnly True.
      list = GetModulesScope(list, Context, filenames, False)

      'Put cache into KeyWord object
      Context._ModulesScope = list
      Return list

    End Function

    ''' <summary>
    ''' Adds to list every module that basemodul imports, searching candidate file paths for each
    ''' import and recursing into each newly found module. The same list is filled in place and also
    ''' returned.
    ''' </summary>
    Private Shared Function GetModulesScope(ByVal list As Dictionary(Of String, KeyWord),
                                            ByVal basemodul As KeyWord,
                                            ByVal filenames As Dictionary(Of String, KeyWord),
                                            Optional PublicOnly As Boolean = True) As Dictionary(Of String, KeyWord)
      ' The builder is static, so one instance serves every call and every recursion. Each import
      ' clears it and turns it into strings before AddToList recurses, so overwriting it deeper
      ' down does not affect the current import.
      Static cw As Text.StringBuilder
      If basemodul Is Nothing Then Return list
      If basemodul.Imports Is Nothing Then Return list
      If cw Is Nothing Then cw = New Text.StringBuilder(4096)

      ' Returns True when the path names a known file. A module already in list also counts, which
      ' ends the search for this import and prevents cycles. A newly found module is added and
      ' then scanned recursively for its public imports.
      Dim AddToList = Function(filenamem As String) As Boolean
                        If filenames.ContainsKey(filenamem) = False Then Return False
                        If list.ContainsKey(filenamem) Then Return True

                        'Determine the modulekeyword for the filename
                        Dim importedModule As KeyWord = filenames(filenamem)

                        list.Add(filenamem, importedModule)
                        GetModulesScope(list, importedModule, filenames, PublicOnly:=True)
                        Return True
                      End Function

      Const monkSourceCodeFileExtension As String = ".monkey"
      Dim folder1 As String = ""
      ' When basemodul's file is an open document, the folder of that document's main compilation
      ' file becomes a second search root.
      Dim sub1 As BaseLanguage = DocCollection.GetFileLoaded(basemodul.DefinitionFile)

      If sub1 IsNot Nothing Then
        Dim monk As BaseLanguage = sub1.MainCompilationFile
        If monk IsNot Nothing Then folder1 = JungleCore.UltraStrings.GetFolder(monk.FileName)
      End If

      For Each imp As ImportDef In basemodul.Imports
        If PublicOnly And Not imp.Public Then
          Continue For
        End If
        ' An import name like "a.b.c" becomes "a\b\c". The two candidates are "a\b\c.monkey" and
        ' "a\b\c\c.monkey", the second being a module folder holding a file named after the
        ' folder.
        Dim parts As String() = imp.Name.Split(CChar("."))
        cw.Clear()
        For Each part As String In parts
          cw.Append(part & "\")
        Next
        cw.Remove(cw.Length - 1, 1)
        Dim unguessedModulename1 As String = cw.ToString & monkSourceCodeFileExtension '"\monk.monkey"
        Dim unguessedModulename2 As String = cw.ToString & "\" & parts(UBound(parts)) & monkSourceCodeFileExtension '"\monk\monk.monkey"

        ' // Modulmember
        '#1 Search in current project folder
        Dim folder As String = JungleCore.UltraStrings.GetFolder(basemodul.DefinitionFile)


        ' The folder of the importing module is tried first, and the first candidate that resolves
        ' ends the search for this import.
        If AddToList(folder & unguessedModulename1) Then Continue For
        If AddToList(folder & unguessedModulename2) Then Continue For

        '#2 Search in main compilationfolder
        If folder1 <> "" Then
          If AddToList(folder1 & unguessedModulename1) Then Continue For
          If AddToList(folder1 & unguessedModulename2) Then Continue For
        End If

        ' Framework root folders are tried last, with a backslash between the folder and the
        ' candidate.
        For Each sub3 As String In MonkeyLanguage.MonkModsFramework.RootModuleFolders
          Dim folder3 As String = ""
          folder3 = sub3
          If AddToList(folder3 & "\" & unguessedModulename1) Then
            ' This Continue For applies to the loop over root folders, not to the imports, so
            ' later root folders are still tried for this import.
            Continue For
          End If
          If AddToList(folder3 & "\" & unguessedModulename2) Then
          End If
        Next
      Next
      Return list
    End Function

#End Region


#Region "Obsolote"
    ''' <summary>
    ''' For a name without a dot, the name is doubled: "lang" gives "lang.lang". Otherwise the last
    ''' segment is appended again: "a.b" gives "a.b.b".
    ''' </summary>
    Private Shared Function Build24Name(ByVal Name1 As String) As String
      Static cv As New Text.StringBuilder(4096)
      cv.Clear()
      If Not Name1.Contains(".") Then 'Framework.lang case
        cv.Append(Name1)
        cv.Append("."c)
        cv.Append(Name1)
        Return cv.ToString
      Else
        Dim parts As String() = Name1.Split(CChar("."))
        Return Name1 & "." & parts(UBound(parts))
      End If
    End Function

    ''' <summary>
    ''' Replaces the last segment of ParentModule with RelativeModule. For example, "z" under "x.y"
    ''' gives "x.z", and a parent without a dot returns RelativeModule unchanged.
    ''' </summary>
    Private Shared Function Builld24Relative(ByVal RelativeModule As String, ByVal ParentModule As String) As String
      If Not ParentModule.Contains(".") Then Return RelativeModule
      Return Microsoft.VisualBasic.Left(ParentModule, ParentModule.LastIndexOf("."c) + 1) & RelativeModule
    End Function


#End Region


#Region "GetMemberKeyword"
    ''' <summary>
    ''' Collects ElementRequest entries in a linked list. execlist is not created here, so it must
    ''' be assigned before either method is called.
    ''' </summary>
    Private Class ElementRequestQueue
      Friend execlist As LinkedList(Of ElementRequest)
      ''' <summary>
      ''' Appends a request for key to the end of the queue and runs the key's type inference before
      ''' returning the request.
      ''' </summary>
      Friend Function GetElement(ByVal key As KeyWord) As ElementRequest
        Dim res As New ElementRequest
        res.RequestedItem = key
        execlist.AddLast(res)
        key.SolveInfer()
        Return res
      End Function

      Friend Function GetElementPrefered(ByVal key As KeyWord) As ElementRequest
        Dim res As New ElementRequest
        res.RequestedItem = key

        Dim FirstKeyword As KeyWord = Nothing
        If Me.execlist.Count > 0 AndAlso Me.execlist.First IsNot Nothing AndAlso Me.execlist.First.Value.RequestedItem IsNot Nothing Then FirstKeyword = Me.execlist.First.Value.RequestedItem
        ' A key whose Shortname and ParamCount equal those of the current first entry is appended
        ' at the end. Any other key goes to the front and becomes the new first entry.
        If FirstKeyword IsNot Nothing AndAlso FirstKeyword.ParamCount = key.ParamCount AndAlso FirstKeyword.Shortname = key.Shortname Then
          execlist.AddLast(res)
        Else
          execlist.AddFirst(res)
        End If
        key.SolveInfer()
        Return res
      End Function
    End Class
    ''' <summary>
    ''' Has the same queue behavior as ElementRequestQueue, with the same requirement that execlist
    ''' be assigned before use.
    ''' </summary>
    Private Class SecondaryElementRequestQueue
      Friend execlist As LinkedList(Of ElementRequest)
      Friend Function GetElement(ByVal key As KeyWord) As ElementRequest
        Dim res As New ElementRequest
        res.RequestedItem = key
        execlist.AddLast(res)
        key.SolveInfer()
        Return res
      End Function

      Friend Function GetElementPrefered(ByVal key As KeyWord) As ElementRequest
        Dim res As New ElementRequest
        res.RequestedItem = key

        Dim FirstKeyword As KeyWord = Nothing
        If Me.execlist.Count > 0 AndAlso Me.execlist.First IsNot Nothing AndAlso Me.execlist.First.Value.RequestedItem IsNot Nothing Then FirstKeyword = Me.execlist.First.Value.RequestedItem
        If FirstKeyword IsNot Nothing AndAlso FirstKeyword.ParamCount = key.ParamCount AndAlso FirstKeyword.Shortname = key.Shortname Then
          execlist.AddLast(res)
        Else
          execlist.AddFirst(res)
        End If
        key.SolveInfer()
        Return res
      End Function
    End Class

#End Region

#Region "Autocomplete item find method"
    ''' <summary>
    ''' Forwards the document's root keyword, together with the document, to GetMemberKeyword.
    ''' </summary>
    Public Shared Function GetMemeberKeyword(ByVal Lang As MonkeyLanguage, ByVal Text As String, ByVal TextPos As Point, ByVal StopOnType As Boolean,
                                             ByVal UpdateStatus As Boolean) As LinkedList(Of ElementRequest)
      Return GetMemberKeyword(Lang.DocKeywords, Lang, Text, TextPos, StopOnType, UpdateStatus)
    End Function
#End Region


    ''' <summary>
    ''' Matches the five words only in all-lowercase, capitalized or all-uppercase form. A mixed
    ''' form such as "eXtends" returns False.
    ''' </summary>
    Private Shared Function IsTypeSeparatorKeyword(ByVal word As String) As Boolean
      Select Case word
        Case "new",
             "extends",
             "class",
             "interface",
             "implements"
          Return True
        Case "New",
             "Extends",
             "Class",
             "Interface",
             "Implements"
          Return True
        Case "NEW",
             "EXTENDS",
             "CLASS",
             "INTERFACE",
             "IMPLEMENTS"
          Return True
        Case Else
          Return False
      End Select
    End Function

    Private Shared Sub SetArrayDataProviderToArray(ByVal Result As ElementRequest)
      ' Applies only when the requested item is declared as an array and the text has no array
      ' access. The data provider then becomes the Array class from the "monkey.lang" framework
      ' module.
      If Result.RequestedItem.Array And Not Result.ArrayPresent Then
        Dim done As Boolean = False
        For Each parent As KeyWord In MonkeyLanguage.MonkModsFramework.Framework.Children
          If Not parent.ModulePath = "monkey.lang" Then Continue For
          For Each child As KeyWord In parent.Children
            If child.Kind <> eKeywordType.Class Then Continue For
            ' Exactly the three spellings array, Array and ARRAY are accepted, and the first
            ' matching class in "monkey.lang" is used.
            If child.Shortname = "array" Then
              'Only take the first (and expected only) class which is called ARRAY from
              'MONKEY.LANG modulpath
            ElseIf child.Shortname = "Array" Then
              'Only take the first (and expected only) class which is called ARRAY from
              'MONKEY.LANG modulpath
            ElseIf child.Shortname = "ARRAY" Then
              'Only take the first (and expected only) class which is called ARRAY from
              'MONKEY.LANG modulpath
            Else
              Continue For
            End If
            Result.DataProvider = child
            done = True
            Exit For
          Next
          If done Then Exit Sub
        Next
      End If
    End Sub

    Private Shared Function IsTypeSeparatorChar(ByVal word As String) As Boolean
      ' Lowercasing first makes this match the five words in any casing, unlike
      ' IsTypeSeparatorKeyword.
      Select Case word.ToLowerInvariant
        Case "new", "extends", "class", "interface", "implements" : Return True
        Case Else : Return False
      End Select
    End Function

    ''' <summary>
    ''' Works like SetArrayDataProviderToArray, but accepts any casing of "array" and stops at the
    ''' first matching class in the "monkey.lang" module.
    ''' </summary>
    Private Shared Sub SetArrayDataProvider(ByVal Result As ElementRequest)
      If Result.RequestedItem.Array And Not Result.ArrayPresent Then
        Dim done As Boolean = False
        For Each pr As KeyWord In MonkeyLanguage.MonkModsFramework.Framework.Children
          If pr.ModulePath = "monkey.lang" Then
            For Each prr As KeyWord In pr.Children
              If prr.Shortname.ToLowerInvariant = "array" And prr.Kind = eKeywordType.Class Then
                Result.DataProvider = prr
                done = True
                Exit For
              End If
            Next
            If done Then Exit For
          End If
        Next
      End If
    End Sub
  End Class


End Namespace
