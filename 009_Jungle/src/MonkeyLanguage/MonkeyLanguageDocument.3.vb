' Builds the editor's completion lists for Monkey source and starts compilation of the current
' document. IntellipromptShowItem walks the children of a template keyword, turns each visible one
' into a described list item, and passes it through a callback to AddCompletionSorted, which
' inserts it in order into the document's CompletionList. It counts what was added and, only when
' something was, suspends the background parser and opens the list. ShowClassList and
' KeyPressProcessImport instead clear and refill CompletionList directly and return how many type
' or module entries they added. SuspendThreadParser and ResumeThreadParser share the
' PreviouslybBlocked flag, so a resume resets the lexer only after a matching suspend.
Imports System.Reflection
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports JungleCore
Imports QWhale.Common
Imports QWhale.Editor
Imports QWhale.Syntax
Imports QWhale.Syntax.Parsers
Imports JungleSuperTree
Imports QWhale.Syntax.Schemes
Imports System.Linq
Imports System.Collections


Namespace MonkeyLanguage
Partial Friend Class MonkeyLanguageDocument
    Inherits BaseLanguage
#Region "Mnk parser and its events"

    ''' <summary>
    ''' Fills the completion list from the children of Provider.TemplateProvider, choosing which
    ''' kinds to show from the kind of the requested keyword. IntelligentOffset is passed through to
    ''' the editor only when at least one item is shown.
    ''' </summary>
    Public Sub IntellipromptShowItem(ByVal Provider As ElementRequest, Optional ByVal IntelligentOffset As Integer = 0)

        ' With no template keyword there is nothing to list, so the editor is left untouched and
        ' no parser suspension happens.
        If (Provider.TemplateProvider Is Nothing) Then
            Exit Sub
        End If
        ' Requests whose template is the monkey.lang module are dropped here, so its members never
        ' reach this list through this path.
        If (Provider.TemplateProvider.Kind = eKeywordType.Module) AndAlso (Provider.TemplateProvider.ModulePath = "monkey.lang") Then

            '''''''''''''' omitiamo queste chiamate quando risultano di fatto inutili (in monkey.lang)
            Exit Sub
        End If

        Dim Key As KeyWord
        Dim ArrayPresent As Boolean
        Dim KeyWordProviderElement As KeyWord 'keywords provider
        Dim i As Integer

        If (Provider IsNot Nothing) Then

            Key = Provider.RequestedItem
            ArrayPresent = Provider.ArrayPresent
            KeyWordProviderElement = Provider.TemplateProvider
            ' A fresh list is created on every request, so items from an earlier popup do not
            ' carry over.
            CompletionList = New LinkedList(Of AutoListITem)


            ' Every accepted item goes through CM: the lambda inserts it in sorted order and
            ' increments i, which is later the only signal that the popup should open.
            Dim CM As New KeywordItemHandler(Of KeyWord, AutoListITem)(Sub(bla, bla2)
                                                                           Me.EditorControl.Codigo2.AddCompletionSorted(bla, bla2)
                                                                           i = i + 1
                                                                       End Sub)
            ' Holds the short names of properties already listed, so a second Method token flagged
            ' as Property with the same name (case-sensitive match) is skipped.
            Dim Already As New HashSet(Of String)
            'evitamos mostrar el mismo token más de una vez
            If (KeyWordProviderElement IsNot Nothing) Then

                'mostramos los atributos

                If Not KeyWordProviderElement.Children Is Nothing = True Then
                    ' Each child is turned into at most one item; the Select below decides from
                    ' the token's kind, and for most kinds also from Key.Kind, whether it is
                    ' added.
                    For Each Token In KeyWordProviderElement.Children
                        Dim ilme As New AutoListITem

                        ' Private tokens are listed only in the file that defines them; a private
                        ' token from any other file is skipped before an item is built.
                        If (Token.Public = False) AndAlso (Token.DefinitionFile <> FileName) Then
                            Continue For

                        End If
                        ' Classes, interfaces and reserved words are always added. Functions and
                        ' globals need a Module, File or ResWord request; consts need Module,
                        ' File, Class or Interface; fields, locals, methods and parameters need
                        ' Method, Function, Field, Global, Local, Parameter or ResWord.
                        Select Case Token.Kind

                            Case eKeywordType.Class

                                'el token es una clase
                                ilme.Text = Token.Shortname

                                ilme.Image = AutolistImageIndex.Class
                                ' The module path is prefixed only when it has more than one
                                ' character and does not start with "$"; for example path
                                ' "mojo.app" and name "App" give "Class mojo.app.<b>App</b>",
                                ' while a "$"-prefixed path shows the bare class name.
                                If (Token.ModulePath IsNot Nothing) AndAlso (Token.ModulePath.Length > 1) AndAlso (Token.ModulePath(0) <> "$") Then
                                    ilme.Description = "Class " & Token.ModulePath & ".<b>" & Token.Shortname & "</b><br>"
                                Else
                                    ilme.Description = "Class <b>" & Token.Shortname & "</b><br>"
                                End If
                                If Token.Docs IsNot Nothing AndAlso Token.Docs <> "" Then
                                    ilme.Description &= "<font color=green><i>" & Token.Docs & "</i></font><br>"
                                End If

                                If Token.Abstract Then
                                    ilme.Description &= "Abstract "
                                End If
                                ' The description gets its flags appended in a fixed order:
                                ' Abstract, then Extends with the parent list, then Final.
                                If Token.InheritsFrom IsNot Nothing AndAlso Token.InheritsFrom IsNot Nothing AndAlso Token.InheritsFrom.Count > 0 Then
                                    ilme.Description &= "Extends " & Token.ExtensionStringList & " "
                                End If
                                If Token.Final Then
                                    ilme.Description &= "Final"
                                End If

                                ' A trailing space is appended after the flags.
                                If ilme.Description <> "" Then
                                    ilme.Description &= " "

                                End If
                                ' Added straight away, so the Private prefix and black font wrap
                                ' applied after the Select happen once the item has already been
                                ' passed to CM.
                                CM(Token, ilme)


                            Case eKeywordType.Interface

                                'el token es una clase

                                ilme.Text = Token.Shortname

                                ilme.Image = AutolistImageIndex.Interface

                                If Not String.IsNullOrEmpty(Token.ModulePath) AndAlso Token.ModulePath(0) <> "$" Then
                                    ilme.Description = "Interface " & Token.ModulePath & ".<b>" & Token.Shortname & "</b><br>"
                                Else
                                    ilme.Description = "Interface <b>" & Token.Shortname & "</b><br>"
                                End If
                                If Token.Docs <> "" Then
                                    ilme.Description &= "<font color=green><i>" & Token.Docs & "</i></font><br>"
                                End If
                                If ilme.Description <> "" Then
                                    ilme.Description &= " "
                                End If

                                If Token.InheritsFrom IsNot Nothing AndAlso Token.InheritsFrom.Count > 0 Then
                                    ilme.Description &= "Extends " & Token.ExtensionStringList & " "
                                End If
                                CM(Token, ilme)

                            Case eKeywordType.Function


                                ' A function token is listed only when the request comes from a
                                ' module, file or reserved word; inside other contexts it is
                                ' silently omitted.
                                Select Case Key.Kind

                                    Case eKeywordType.Module, eKeywordType.File, eKeywordType.ResWord 'si aparecemos en un fichero/módulo se muestran todas las funciones
                                        'si no, solo se muestran las definidas en aquella clase actualmente visible
                                        'Esto se tiene que revisar. Los elementos del módulo puede ser visibles desde todos los ficheros del mismo (Aunque no esten importados)
                                        'siempre que se referencien por su nombre completo (.)

                                        ilme.Text = Token.Shortname
                                        ilme.Image = AutolistImageIndex.Function

                                        ilme.Description = "Function <b>" & Token.Shortname & "</b><br>"
                                        ilme.Description &= Token.Declaration
                                        If Token.Docs <> "" Then
                                            ilme.Description &= "<br><font color=green><i>" & Token.Docs & "</i></font>"
                                        End If

                                        CM(Token, ilme)

                                End Select

                            Case eKeywordType.Const

                                ' Constants are offered from module, file, class or interface
                                ' requests, a different set from the one used for fields and
                                ' locals below.
                                Select Case Key.Kind

                                    Case eKeywordType.Module, eKeywordType.File, eKeywordType.Class, eKeywordType.Interface
                                        ilme.Text = Token.Shortname
                                        ilme.Image = AutolistImageIndex.Const
                                        ilme.Description = "Const <b>" & Token.Shortname & "</b><br>"
                                        If Token.Docs <> "" Then
                                            ilme.Description &= "<font color=green><i>" & Token.Docs & "</i></font>"
                                        End If
                                        CM(Token, ilme)
                                End Select

                            Case eKeywordType.Field

                                ' Fields, locals, methods and parameters share this set of request
                                ' kinds, which are the kinds seen inside code bodies.
                                Select Case Key.Kind

                                    Case eKeywordType.Method, eKeywordType.Function, eKeywordType.Field, eKeywordType.Global, eKeywordType.Local, eKeywordType.Parameter, eKeywordType.ResWord
                                        ilme.Text = Token.Shortname
                                        ilme.Image = AutolistImageIndex.Field
                                        ilme.Description = "Field <b>" & Token.Shortname & "</b><br>"
                                        ilme.Description &= Token.Declaration
                                        If Token.Docs <> "" Then
                                            ilme.Description &= "<br><font color=green><i>" & Token.Docs & "</i></font>"
                                        End If
                                        ' Fields whose names match "self" or "super" under
                                        ' UltraStrings.StrEquals are built but never added.
                                        If Not UltraStrings.StrEquals(ilme.Text, "self", -1) AndAlso Not UltraStrings.StrEquals(ilme.Text, "super", -1) Then
                                            CM(Token, ilme)
                                        End If
                                End Select
                            Case eKeywordType.Global

                                ' Globals follow the same request kinds as functions: module, file
                                ' or reserved word.
                                Select Case Key.Kind

                                    Case eKeywordType.Module, eKeywordType.File, eKeywordType.ResWord 'si aparecemos en un fichero/módulo se muestran todas las funciones
                                        'si no, solo se muestran las definidas en aquella clase actualmente visible
                                        'Esto se tiene que revisar. Los elementos del módulo puede ser visibles desde todos los ficheros del mismo (Aunque no esten importados)
                                        'siempre que se referencien por su nombre completo (.)
                                        ilme.Text = Token.Shortname
                                        ilme.Image = AutolistImageIndex.Global
                                        ilme.Description = "Global <b>" & Token.Shortname & "</b><br>"
                                        ilme.Description &= Token.Declaration
                                        If Token.Docs <> "" Then
                                            ilme.Description &= "<br><font color=green><i>" & Token.Docs & "</i></font>"
                                        End If
                                        CM(Token, ilme)

                                End Select
                            Case eKeywordType.Local

                                Select Case Key.Kind

                                    Case eKeywordType.Method, eKeywordType.Function, eKeywordType.Field, eKeywordType.Global, eKeywordType.Local, eKeywordType.Parameter, eKeywordType.ResWord
                                        ilme.Text = Token.Shortname
                                        ilme.Image = AutolistImageIndex.Local
                                        ilme.Description = "Local <b>" & Token.Shortname & "</b><br>"
                                        ilme.Description &= Token.Declaration
                                        If Token.Docs <> "" Then
                                            ilme.Description &= "<br><font color=green><i>" & Token.Docs & "</i></font>"
                                        End If
                                        CM(Token, ilme)

                                End Select

                            Case eKeywordType.Method

                                Select Case Key.Kind

                                    Case eKeywordType.Method, eKeywordType.Function, eKeywordType.Field, eKeywordType.Global, eKeywordType.Local, eKeywordType.Parameter, eKeywordType.ResWord
                                        ilme.Text = Token.Shortname
                                        ' Properties get their own image and label; plain methods
                                        ' are never deduplicated, so overloads all appear.
                                        If Token.Property Then
                                            ' Leaves the whole For iteration, so the duplicate
                                            ' gets no description wrap and is not counted.
                                            If Already.Contains(Token.Shortname) Then
                                                Continue For
                                            End If
                                            ilme.Image = AutolistImageIndex.Property
                                            ilme.Description = "Property <b>" & Token.Shortname & "</b><br>"
                                            Already.Add(Token.Shortname)
                                        Else
                                            ilme.Image = AutolistImageIndex.Method
                                            ilme.Description = "Method <b>" & Token.Shortname & "</b><br>"
                                        End If
                                        ilme.Description &= Token.Declaration
                                        If Token.Docs <> "" Then
                                            ilme.Description &= "<br><font color=green><i>" & Token.Docs & "</i></font>"
                                        End If

                                        CM(Token, ilme)

                                End Select

                            Case eKeywordType.Parameter

                                Select Case Key.Kind

                                    Case eKeywordType.Method, eKeywordType.Function, eKeywordType.Field, eKeywordType.Global, eKeywordType.Local, eKeywordType.Parameter, eKeywordType.ResWord
                                        ilme.Text = Token.Shortname
                                        ilme.Image = AutolistImageIndex.Local
                                        ilme.Description = "Parameter <b>" & Token.Shortname & "</b><br>"
                                        ilme.Description &= Token.Declaration
                                        If Token.Docs <> "" Then
                                            ilme.Description &= "<br><font color=green><i>" & Token.Docs & "</i></font>"
                                        End If
                                        CM(Token, ilme)

                                End Select

                            ' Reserved words use the module image and a fixed label, with the
                            ' token's Docs appended on a new line when present.
                            Case eKeywordType.ResWord


                                ilme.Text = Token.Shortname
                                ilme.Image = AutolistImageIndex.Module
                                ilme.Description = "Monkey reserved word"
                                If Token.Docs <> "" Then
                                    ilme.Description &= "<br><font color=green><i>" & Token.Docs & "</i></font>"
                                End If
                                CM(Token, ilme)

                        End Select
                        ' Descriptions are finished here: a Private prefix for non-public tokens,
                        ' then the whole text wrapped in black font.
                        If ilme IsNot Nothing Then
                            If Token.Public = False Then
                                ilme.Description = "<i>Private </i>" & ilme.Description
                            End If
                            ilme.Description = "<font color=black>" & ilme.Description & "</font>"
                        End If
                    Next
                End If
            End If


            ' i counts calls to CM, so an empty result leaves the editor, the offset and the
            ' parser untouched.
            If i > 0 Then
                Me.EditorControl.intelligentoffset = IntelligentOffset
                ' The parser is suspended before the list is shown; ResumeThreadParser must be
                ' called later to undo it.
                SuspendThreadParser()



                Me.EditorControl.ShowCompletion(Me.EditorControl.Codigo2)
            End If
        End If

    End Sub
    'Antes de mostar el inteliprompt debemos esperar a actualizar el parser
    Sub SuspendThreadParser()

        PreviouslybBlocked = True
        ' Clears Outline and UseCores on the parser so it stops reparsing while the completion
        ' list is open. PreviouslybBlocked records this so ResumeThreadParser knows a reset is
        ' owed.
        _mnkLexer.Options = _mnkLexer.Options And Not SyntaxOptions.Outline And Not SyntaxOptions.UseCores

    End Sub
    'Antes de mostar el inteliprompt debemos esperar a actualizar el parser
    Sub ResumeThreadParser()

        ' The flag makes resume idempotent: a second call, or a call with no prior suspend, does
        ' not reset the lexer again.
        If PreviouslybBlocked Then
            PreviouslybBlocked = False

            ' ResetLexer runs once per suspension, after the flag is cleared.
            ResetLexer()
        End If
    End Sub
    ''' <summary>
    ''' Refills CompletionList with type names: the current class's generic parameters, module
    ''' entries, then classes and interfaces from each module in scope, filtered by the four Ignore
    ''' flags. Returns only the number of class and interface entries added; generics and module
    ''' entries are not counted.
    ''' </summary>
    Private Function ShowClassList(ByVal IgnoreClasses As Boolean, ByVal IgnoreFinal As Boolean, ByVal IgnoreAbstract As Boolean, ByVal IgnoreInterfaces As Boolean) As Integer

        Dim ModsFound As Dictionary(Of String, KeyWord)
        Dim StructsFound As Integer


        If CompletionList Is Nothing Then
            CompletionList = New LinkedList(Of AutoListITem)
        End If
        ' The list is emptied, not replaced, so any caller holding the same list object sees the
        ' new contents.
        CompletionList.Clear()
        ' Every keyword reachable from this document's module scope; its values drive both the
        ' module entries and the type entries below.
        ModsFound = Intellisenser.GetModulesScope(DocKeywords, Nothing)
        StructsFound = 0

        ' Index 1 of the local scope is taken as the enclosing class; the array needs at least two
        ' entries for this to run.
        Dim LocalsKs = Intellisenser.GetLocalScope(Me, TextSource.Position)

        If LocalsKs IsNot Nothing AndAlso LocalsKs.Length > 1 Then

            ' When the cursor is inside a class with generic parameters, each parameter name is
            ' offered first, e.g. a class Stack<T> adds "T".
            Dim currentclass = LocalsKs(1)
            If currentclass IsNot Nothing AndAlso currentclass.Kind = eKeywordType.Class Then


                If currentclass.GenericsTemplate IsNot Nothing Then
                    For Each generic As KeyWord In currentclass.GenericsTemplate

                        Dim Generic2 = New AutoListITem
                        Generic2.Text = generic.Shortname
                        Generic2.Image = AutolistImageIndex.Local
                        Generic2.Description = "Generic defined in class <b>" & currentclass.Shortname & "</b><br>"
                        CompletionList.AddLast(Generic2)
                    Next
                End If
            End If
        End If

        ' Generic entries added above stay in the list even when this early return reports zero.
        If ModsFound Is Nothing OrElse ModsFound.Values Is Nothing Then
            Return 0
        End If

        For Each KW As KeyWord In ModsFound.Values


            If KW Is Nothing Then
                Continue For
            End If

            ' Modules whose short name starts with "$" are left out of the list; others are added
            ' with their path and docs.
            If KW.Kind = eKeywordType.Module Then

                'añadimos el módulo siempre que no sea un import
                If Not (KW.Shortname(0) = "$") Then
                    Dim ilme As New AutoListITem
                    ilme.Text = KW.Shortname
                    ilme.Image = AutolistImageIndex.Module
                    ilme.Description = "Module <b>" & KW.ModulePath
                    If KW.Docs IsNot Nothing AndAlso KW.Docs <> "" Then
                        ilme.Description = "Module <b>" & KW.ModulePath & "</b><br><font color=green><i>" & KW.Docs & "</i></font>"
                    End If
                    CompletionList.AddLast(ilme)
                End If

            End If
            If KW IsNot Nothing AndAlso KW.Children IsNot Nothing AndAlso KW.Children IsNot Nothing Then


                'añadimos las clases
                'aquí nos encontramos dos posibles casos:
                'la keyword que estamos iterando contiene clases en su intertior
                'o es en sí misma una clase
                Dim ilme As New AutoListITem

                ilme.Text = KW.Shortname
                If KW.Kind = eKeywordType.Module Then
                    ilme.Image = AutolistImageIndex.Module

                    ilme.Description = "Module <b>" & KW.ModulePath
                    If KW.Docs IsNot Nothing AndAlso KW.Docs <> "" Then
                        ilme.Description = "Module <b>" & KW.ModulePath & "</b><font color=green><i>" & KW.Docs & "</i></font>"
                    End If

                ElseIf KW.Kind = eKeywordType.Class Then
                    ilme.Image = AutolistImageIndex.Class
                    ilme.Description = "<font color=green><i>Built-in data type <b>" & KW.Shortname & "</b></i></font><br>" & KW.Docs
                End If

                'añadimos los elementos del módulo
                If KW IsNot Nothing AndAlso KW.Children IsNot Nothing Then

                    ' Only Class and Interface children become entries; every other child kind is
                    ' ignored here.
                    For Each currentkw In KW.Children

                        ' Description building mirrors IntellipromptShowItem: module path prefix
                        ' unless it starts with "$", then Abstract, Extends, Final and docs.
                        If currentkw.Kind = eKeywordType.Class Or currentkw.Kind = eKeywordType.Interface Then

                            Dim typeItem = New AutoListITem
                            typeItem.Text = currentkw.Shortname
                            If currentkw.Kind = eKeywordType.Class Then
                                typeItem.Image = AutolistImageIndex.Class

                                'declaración de la clase

                                If Not String.IsNullOrEmpty(currentkw.ModulePath) AndAlso currentkw.ModulePath(0) <> "$" Then
                                    typeItem.Description = "Class " & currentkw.ModulePath & ".<b>" & currentkw.Shortname & "</b><br>"
                                Else
                                    typeItem.Description = "Class <b>" & currentkw.Shortname & "</b><br>"
                                End If
                            Else
                                typeItem.Image = AutolistImageIndex.Interface

                                If Not String.IsNullOrEmpty(currentkw.ModulePath) AndAlso currentkw.ModulePath(0) <> "$" Then
                                    typeItem.Description = "Interface " & currentkw.ModulePath & ".<b>" & currentkw.Shortname & "</b><br>"
                                Else
                                    typeItem.Description = "Interface <b>" & currentkw.Shortname & "</b><br>"
                                End If
                            End If

                            If currentkw.Abstract Then
                                typeItem.Description &= "Abstract "
                            End If
                            If currentkw.InheritsFrom IsNot Nothing AndAlso currentkw.InheritsFrom.Count > 0 Then
                                typeItem.Description &= "Extends " & currentkw.ExtensionStringList & " "
                            End If

                            'si estamos en monkey.lang, encontramos la OBJECT no la mostramos ya que en realidad escapa al ámbito del usuario medio
                            Dim isBuiltInType As Boolean = False
                            ' In the monkey.lang module the built-in types object, array, string,
                            ' int, float, void and bool, in all-lower or all-upper spelling, are
                            ' marked so they are not offered.
                            If KW.ModulePath = "monkey.lang" Then
                                If (currentkw.Shortname = "OBJECT" Or currentkw.Shortname = "object") _
                                    Or (currentkw.Shortname = "ARRAY" Or currentkw.Shortname = "array") _
                                    Or (currentkw.Shortname = "STRING" Or currentkw.Shortname = "string") Then
                                    isBuiltInType = True
                                End If

                                If (currentkw.Shortname = "int" Or currentkw.Shortname = "INT") _
                                    Or (currentkw.Shortname = "float" Or currentkw.Shortname = "FLOAT") _
                                    Or (currentkw.Shortname = "void" Or currentkw.Shortname = "VOID") _
                                    Or (currentkw.Shortname = "bool" Or currentkw.Shortname = "BOOL") Then
                                    isBuiltInType = True
                                End If

                            End If

                            If currentkw.Final Then
                                typeItem.Description &= "Final "
                            End If
                            If currentkw.Docs <> "" Then
                                typeItem.Description &= "<br><font color=green><i>" & currentkw.Docs & "</i></font>"
                            End If
                            ' The Ignore flags are checked after the description is built; any
                            ' matching entry is skipped and not counted.
                            If currentkw.Final AndAlso IgnoreFinal Then
                                Continue For
                            End If
                            If currentkw.Abstract AndAlso IgnoreAbstract Then
                                Continue For
                            End If
                            If currentkw.Kind = eKeywordType.Interface AndAlso IgnoreInterfaces Then
                                Continue For
                            End If
                            If currentkw.Kind = eKeywordType.Class AndAlso IgnoreClasses Then
                                Continue For
                            End If
                            ' Hidden keywords appear only when ShowHiddenKeywords() allows it;
                            ' each entry added here raises the returned count.
                            If (Not isBuiltInType) AndAlso typeItem IsNot Nothing AndAlso (currentkw.Hidden = False Or ShowHiddenKeywords()) Then
                                CompletionList.AddLast(typeItem)
                                StructsFound += 1
                            End If
                        End If
                    Next
                End If

            End If
        Next

        Return StructsFound

    End Function
    ''' <summary>
    ''' Offers module names for an import line as the user types. Str is the line text and
    ''' AdditionalChar the key just pressed; the return value is the number of new entries added to
    ''' CompletionList.
    ''' </summary>
    Public Function KeyPressProcessImport(ByVal Str As String, ByVal AdditionalChar As Char) As Integer

        If Str Is Nothing Then
            Return 0

        End If
        ' Leading blanks are dropped so the path always starts at character 8, right after a
        ' 7-character prefix such as "import ".
        Str = LTrim(Str)
        ' For example "  import mojo" becomes "import mojo" and ModulePath becomes "mojo"; a bare
        ' "import " gives an empty path.
        Dim ModulePath = Mid(Str, 8)


        If CompletionList Is Nothing Then
            CompletionList = New LinkedList(Of AutoListITem)
        End If
        CompletionList.Clear()


        ' Found counts only newly added entries; entries merged into an existing one are not
        ' counted.
        Dim Found As Integer = 0
        Dim alredydone As New Hashtable 'guardamos los dominios que ya hemos emparejado (si es necesario)
        Dim Already As New Hashtable

        'buscamos todos los módulos
        If DocKeywords Is Nothing Then
            Return 0
        End If
        ' Module paths already in scope for this document are collected in Already, and any
        ' candidate whose path is in that set is skipped.
        Dim modules = Intellisenser.GetModulesScope(DocKeywords, Nothing)
        If modules IsNot Nothing Then
            For Each ScopeKey As KeyWord In modules.Values
                If (ScopeKey.ModulePath IsNot Nothing) Then
                    If Not Already.Contains(ScopeKey.ModulePath) Then
                        Already.Add(ScopeKey.ModulePath, ScopeKey.ModulePath)

                    End If
                End If

            Next
        End If

        ' The pressed key is appended only when a path is already typed: "mojo" plus "." gives
        ' "mojo." as the prefix to match, while an empty path stays empty.
        Dim CurrentText As String = ModulePath
        If CurrentText.Length > 0 Then
            CurrentText &= AdditionalChar
        End If

        'VISIBLILIDAD POR PARCHEO
        Dim importCandidates As New KeyWord
        importCandidates.Children = New List(Of KeyWord)
        ' Candidates are the framework modules plus, below, the keyword trees of other documents.
        If MonkModsFramework.Framework.Children IsNot Nothing Then
            For Each frameworkModule As KeyWord In MonkModsFramework.Framework.Children
                importCandidates.Children.Add(frameworkModule)
            Next
        End If

        ' Other documents are added only when neither they nor this document are standalone, and
        ' only if both map to the same main file in the loaded solution.
        If DocCollection.Files IsNot Nothing Then
            For Each FileDoc As BaseLanguage In DocCollection.Files
                Dim D As MonkeyLanguageDocument = TryCast(FileDoc, MonkeyLanguageDocument)
                If (D IsNot Nothing) AndAlso (D.IsStandAlone = False) AndAlso (IsStandAlone = False) AndAlso (D IsNot Me) Then


                    ' If the solution is not loaded, a message is shown and that document
                    ' contributes nothing, but the loop continues.
                    If (StartUp.Padre.DCSolutionExplorer.SolutionLoaded = True) Then
                        If (D.DocKeywords IsNot Nothing) AndAlso (StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(D.FileName) = StartUp.Padre.DCSolutionExplorer.Solution.GetMainFileFromFileName(FileName)) Then
                            importCandidates.Children.Add(D.DocKeywords)
                        End If
                    Else
                        IOUtils.Msg("Found data inconsitent jungle status. Solution is not loaded, but some files are marked as part of the current solution. Please, reload jungle ide and report this bug explaining as detailed as possible how you managed to produce it.")
                    End If

                End If
            Next
        Else
            IOUtils.Msg("Error in internal structure. Documents collection has been destroyed. Please restart Jungle Ide.")
        End If
        ' Each candidate that is a module and whose path begins with CurrentText yields at most
        ' one visible entry.
        For Each KeyWord As KeyWord In importCandidates.Children

            ' The shown text is the next path segment after what was typed: with ModulePath "mojo"
            ' and candidate "mojo.app.core", Mid from position 6 gives "app.core", and the cut at
            ' the first dot leaves "app".
            If KeyWord.Kind = eKeywordType.Module AndAlso UltraStrings.Begins(KeyWord.ModulePath, CurrentText) Then
                'comprobamos que el módulo no ha sido añadido previamente y, si no, lo añadimos a la lista utilizando una hashtable

                Dim Item As New AutoListITem

                ' With nothing typed, the full module path is used, and its first segment is then
                ' kept by the cut below.
                If ModulePath.Length > 0 Then
                    'limpiamos el resultado
                    Item.Text = Mid(KeyWord.ModulePath, Len(ModulePath) + 2)
                Else
                    Item.Text = KeyWord.ModulePath
                End If

                If Len(Item.Text) > 0 Then
                    If InStr(Item.Text, ".") > 0 Then
                        'Si el módulo sigue incluyendo puntos (es decir, habían más submódulos que el primero) eliminamos el resto del path que sucede al primer módulo)

                        Item.Text = Strings.Left(Item.Text, InStr(Item.Text, ".") - 1)
                    End If
                End If
                Item.Image = AutolistImageIndex.Module

                Item.Description = "<font color=black>Module " & KeyWord.ModulePath & "</font>"
                If (KeyWord.Docs IsNot Nothing) AndAlso (KeyWord.Docs <> "") Then
                    Item.Description = "<font color=black>Module " & KeyWord.ModulePath & "</font><br><font color=green>" & KeyWord.Docs & "</font><br>"
                End If


                ' A first candidate with a given segment adds a new entry and raises Found; later
                ' candidates with the same segment only extend the existing entry's description.
                If ((Item.Text <> "") AndAlso Not alredydone.ContainsKey(Item.Text)) And Not Already.ContainsKey(KeyWord.ModulePath) Then


                    alredydone.Add(Item.Text, Item) 'ítem encolado
                    CompletionList.AddLast(Item)
                    Found += 1
                ElseIf ((Item.Text <> "") AndAlso alredydone.ContainsKey(Item.Text)) And Not Already.ContainsKey(KeyWord.ModulePath) Then

                    'intentamos actualizar la descripción del item
                    Dim existingItem = TryCast(alredydone.Item(Item.Text), BaseLanguage.AutoListITem)
                    ' New descriptions are prefixed while the existing one is under 1024
                    ' characters; past that, "and more..." is appended once, and the EndsWith
                    ' check stops it being appended again.
                    If existingItem IsNot Nothing Then
                        'intentamos evitar que la descripción del mensaje se dispare
                        If existingItem.Description.Length < 1024 Then
                            existingItem.Description = Item.Description & "<br>" & existingItem.Description
                        ElseIf Not existingItem.Description.EndsWith("...</i>") Then
                            existingItem.Description &= "<br><br><i>and more...</i>"
                        End If
                    End If


                End If

            End If
        Next


        ' Callers can use a zero result to decide that no list should be shown.
        Return Found

    End Function

    ''' <summary>
    ''' The base handler runs first, then InternalDefs.
    ''' </summary>
    Public Overrides Sub Ev_DocumentLoaded()
        MyBase.Ev_DocumentLoaded()

        InternalDefs()

    End Sub

    ''' <summary>
    ''' Saves the document, then builds a compiler command line from CompilerConfiguration and runs
    ''' it through a connection whose output events are wired to this document.
    ''' </summary>
    Friend Overrides Sub CompileAndRun()

        ' The file is saved first so the compiler reads the current editor text.
        SaveMe("")
        StartUp.Padre.DCConsole.Open()


        ' A clean build asks for confirmation; answering No switches to a configuration with the
        ' same target and configuration name but mode "run".
        If UltraStrings.StrEquals(CompilerConfiguration.BuildMode, "clean", -1) Then
            If MsgBox("Are you sure you want to make a 'clean' compilation?", MsgBoxStyle.YesNo + MsgBoxStyle.Question) = MsgBoxResult.No Then
                Try
                    ' If building the replacement configuration throws, the error is swallowed and
                    ' the clean mode stays in effect.
                    CompilerConfiguration = New JungleSolutionExplorer.CompilerConfiguration(CompilerConfiguration.TargetName, CompilerConfiguration.Configuration, "run")
                Catch

                End Try
            End If
        ElseIf UltraStrings.StrEquals(CompilerConfiguration.BuildMode, "bypass", -1) Then
            ' The tip is shown depending on the NotifyOnCompilerBypass setting; the console
            ' warning below is always written.
            JungleTip.ShowTipMaybe("Bypassing compiler", "You've selected the 'ByPass' option on the compiler configuration. That mean compilation is dissabled. Select Build or Run or any other compiler configuration to be able to compile " & UltraStrings.GetShortFileName(FileName) & " again.",
                               Preferences.Prefs.Page("Tips").GetSetting("NotifyOnCompilerBypass"))
            StartUp.Padre.DCConsole.AppendConsoleWarining("Project file " & UltraStrings.GetShortFileName(FileName) & " was bypassed due compiler configuration. Set the build mode to something different than Bypass in order to compile this project as a standalone application.")
            ' In bypass mode nothing is compiled and no connection is used.
            Exit Sub
        End If

        Dim Params As String = ""

        Dim ModPath = GetModPathParameter()

        ' Backslashes are turned into forward slashes, so a path such as C:\proj\game.monkey
        ' becomes C:/proj/game.monkey before it is quoted.
        Dim QuotedParam As String = UltraStrings.GetFolder(FileName) & UltraStrings.GetShortFileName(FileName)
        QuotedParam = QuotedParam.Replace("\", "/") 'replace ojo
        ' For mode "build", configuration "Debug" and target "Html5" this gives: -build
        ' -config=Debug -target=Html5, then the module path parameter, then the quoted file path.
        Params = "-" & CompilerConfiguration.BuildMode & " -config=" & CompilerConfiguration.Configuration & " -target=" & CompilerConfiguration.TargetName & ModPath & " " & """" & QuotedParam & """"
        ' When no connection is returned, the method ends without compiling and without any
        ' message.
        Dim OutputConnection1 As JungleConnection = GetAConnection()

        If OutputConnection1 IsNot Nothing Then
            Try
                ' Handlers are removed before being added again, so repeated runs on the same
                ' connection do not attach the same handler twice and fire duplicate events.
                RemoveHandler OutputConnection1.NewOutputByte, AddressOf Ev_NewOutputByte
                RemoveHandler OutputConnection1.NewErrorByte, AddressOf Ev_NewErrorByte
                RemoveHandler OutputConnection1.EndOutput, AddressOf Ev_EndOutPut
                RemoveHandler OutputConnection1.ConnectionStarted, AddressOf ev_ConnectionStarted
                RemoveHandler OutputConnection1.RequestDebuger, AddressOf Ev_RequestDebuger

                RemoveHandler StartUp.Padre.DockingEngine.DockControlActivated, AddressOf Ev_DocControlActivated

            Catch

            End Try
            ' The docking-engine handler is re-attached along with the connection handlers, so it
            ' is registered once per run as well.
            AddHandler OutputConnection1.NewOutputByte, AddressOf Ev_NewOutputByte
            AddHandler OutputConnection1.NewErrorByte, AddressOf Ev_NewErrorByte
            AddHandler OutputConnection1.EndOutput, AddressOf Ev_EndOutPut
            AddHandler OutputConnection1.ConnectionStarted, AddressOf ev_ConnectionStarted
            AddHandler OutputConnection1.RequestDebuger, AddressOf Ev_RequestDebuger
            AddHandler StartUp.Padre.DockingEngine.DockControlActivated, AddressOf Ev_DocControlActivated
            ' Runs the file from GetTransFilename() with the built parameters; the third argument
            ' joins that file's short name with the same parameters.
            OutputConnection1.CompileAndRun(GetTransFilename(), Params, UltraStrings.GetShortFileName(GetTransFilename()) & " " & Params)
        End If


    End Sub

#End Region
End Class

''' <summary>
''' Holds the insertion helper used by the completion callback in IntellipromptShowItem.
''' </summary>
Friend Module SyntaxEditCompletion
    ''' <summary>
    ''' Adds an item to the completion list of the document the editor shows, in the order of the
    ''' items' text.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Friend Sub AddCompletionSorted(Edit As SyntaxEdit, Token As KeyWord, Item As BaseLanguage.AutoListITem)
        ' Climbs the parent chain to the nearest EditorControl, so Edit must sit somewhere inside
        ' one.
        Dim Host As Control = Edit
        While Not TypeOf Host Is EditorControl
            Host = Host.Parent
        End While
        ' The target list belongs to that editor's document, which is the list
        ' IntellipromptShowItem recreated before adding items.
        Dim List = DirectCast(Host, EditorControl).Document.CompletionList
        Dim Node = List.First
        ' Skips every node whose text compares less than or equal, ignoring case, so equal texts
        ' keep their insertion order. For example, with "apple" and "Cat" in the list, inserting
        ' "bat" passes "apple" and stops at "Cat".
        While Node IsNot Nothing AndAlso String.Compare(Node.Value.Text, Item.Text, StringComparison.OrdinalIgnoreCase) <= 0
            Node = Node.Next
        End While
        ' When no node sorts after the new text, the item goes at the end, which is also the case
        ' for an empty list.
        If Node Is Nothing Then List.AddLast(Item) Else List.AddBefore(Node, Item)
    End Sub
End Module
End Namespace
