' Sets up the editor's syntax-coloring languages and maps file extensions to them. Each language
' class keeps one lexer shared by all its instances, seeds every new instance with its own text
' source holding an "edited with" line, and lists its default extensions through RegLangExtension.
' InitAndRegisterLanguages builds the module-level Languages list, one LanguageData per language
' holding a sample instance, its parser name and its extensions. CreateDocManagerForExtension
' later finds the entry for an extension and builds a fresh language object of that sample's type.
' Languages must exist before any extension method or the C# constructor runs, since they all walk
' it.
Imports QWhale.Syntax.Parsers
Imports QWhale.Syntax
Imports QWhale.Syntax.Schemes
Imports QWhale.Syntax.Lexer
Imports JungleCore
Imports Jungle.MonkeyLanguage


Friend Class CLanguage
    Inherits SchemeBasedLanguage

    ''' <summary>
    ''' Shared by every CLanguage instance; unlike the other classes here, it is built on the first
    ''' read of Lexer rather than in the constructor.
    ''' </summary>
    Private Shared INILexer As LanguageParser
    Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
        Get

            If INILexer Is Nothing Then
                INILexer = New LanguageParser
                INILexer.Language = QWhale.Syntax.Schemes.Languages.C
            End If
            Return INILexer
        End Get
    End Property

    ''' <summary>
    ''' Does nothing, so the shared lexer stays alive for later instances.
    ''' </summary>
    Public Overrides Sub KillLexer()

    End Sub



    Sub New()
        MyBase.New()
        ' Each instance gets its own text source, seeded with a "//" comment line that uses the
        ' application name.
        TextSource = (New QWhale.Editor.TextSource.TextSource)
        TextSource.Text = "//This text was edited with " & StartUp.AppName
    End Sub

    ''' <summary>
    ''' InitAndRegisterLanguages calls this once, after the instance has been stored in its
    ''' LanguageData, so RegLangExtension can find that entry by type.
    ''' </summary>
    Public Overrides Sub LoadParser()
        RegisterDefaultExtensions()
    End Sub

    Public Overrides ReadOnly Property ParserName() As String
        Get
            Return "C"
        End Get
    End Property


    Public Overrides Function StartLanguage() As Boolean
        Return True
    End Function

    Public Overrides Sub RegisterDefaultExtensions()
        RegLangExtension(Me, "c")
    End Sub


End Class

Friend Class CppLanguage
    Inherits SchemeBasedLanguage

    ''' <summary>
    ''' Built by the first CppLanguage constructor, so Lexer returns Nothing only before any
    ''' instance exists.
    ''' </summary>
    Private Shared CppLexer As LanguageParser
    Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
        Get
            Return CppLexer
        End Get
    End Property

    Public Overrides Sub KillLexer()

    End Sub


    Public Sub New()
        MyBase.New()
        If CppLexer Is Nothing Then
            CppLexer = New LanguageParser()
            CppLexer.Language = QWhale.Syntax.Schemes.Languages.Cpp
        End If
        TextSource = (New QWhale.Editor.TextSource.TextSource)
        TextSource.Text = "//This text was edited with " & StartUp.AppName
        ' Outlining is switched off here, as it is for INI and Java.
        Me.AllowOutlining = False
    End Sub

    Public Overrides Sub LoadParser()
        RegisterDefaultExtensions()
    End Sub

    ''' <summary>
    ''' Extensions are stored as written, so "Cpp" keeps its capital letter; DeleteLangExtension and
    ''' the duplicate check in RegLangExtension compare exactly.
    ''' </summary>
    Public Overrides Sub RegisterDefaultExtensions()
        RegLangExtension(Me, "Cpp")
        RegLangExtension(Me, "h")
    End Sub

    Public Overrides ReadOnly Property ParserName() As String
        Get
            Return "C++"
        End Get
    End Property

    Public Overrides Function StartLanguage() As Boolean
        Return True
    End Function

End Class

Friend Class CSharpLanguage
    Inherits SchemeBasedLanguage

    Private Shared INILexer As CsParser
    Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
        Get
            ' Stays Nothing until a constructor finds a "cs" extension already registered.
            Return INILexer
        End Get
    End Property

    Public Overrides Sub KillLexer()

    End Sub


    Sub New()
        MyBase.New()
        ' During InitAndRegisterLanguages this runs before the C# entry has any extensions, so the
        ' scan finds "cs" (with or without a dot) only in some other entry. An instance built
        ' later, after LoadParser has registered "cs", loads the parser.
        Dim CSharpDocsExist As Boolean = False
        For Each docm As LanguagesManager.LanguageData In LanguagesManager.Languages
            If docm.Extensions.Contains("cs") Or docm.Extensions.Contains(".cs") Then
                CSharpDocsExist = True
            End If
        Next

        If CSharpDocsExist Then
            StartUp.WriteInConsole("Loading all net assemblies for the C# parser...", True)

            If INILexer Is Nothing Then
                INILexer = New CsParser
                ' The options are set once, when the shared parser is first created; later
                ' instances reuse it unchanged.
                INILexer.Options = CType(1519, SyntaxOptions)
            End If
            ' A failure while registering assemblies is written to the console and construction
            ' carries on.
            Try
                INILexer.RegisterAllAssemblies()
            Catch ex As Exception
                StartUp.WriteInConsole(ex.Message, True)
            End Try
            StartUp.WriteInConsole("Assemblies for the C# parser have been loaded properly.", True)
        End If

        TextSource = (New QWhale.Editor.TextSource.TextSource)
        TextSource.Text = "//This text was edited with " & StartUp.AppName

    End Sub

    Public Overrides Sub LoadParser()
        RegisterDefaultExtensions()
    End Sub

    Public Overrides Sub RegisterDefaultExtensions()
        RegLangExtension(Me, "cs")
    End Sub

    Public Overrides ReadOnly Property ParserName() As String
        Get
            Return "C#"
        End Get
    End Property

    Public Overrides Function StartLanguage() As Boolean
        Return True
    End Function

End Class

''' <summary>
''' Holds one reported problem: the document name, a line number, a text, and whether it is only a
''' warning.
''' </summary>
Public Class ErrorDetails
    Public Document As String
    Public Line As Integer
    Public isWarning As Boolean = False
    Public Description As String

    Public Sub New(ByVal document As String, ByVal line As Integer, ByVal description As String)
        Me.Document = document
        Me.Line = line
        Me.Description = description
    End Sub

    ''' <summary>
    ''' Leaves Document and Description as Nothing, Line at 0 and isWarning False, for callers that
    ''' fill the fields afterwards.
    ''' </summary>
    Public Sub New()
    End Sub

End Class

Friend Class HtmlLanguage
    Inherits SchemeBasedLanguage

    Private Shared INILexer As HtmlParser
    Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
        Get
            Return INILexer
        End Get
    End Property

    Public Overrides Sub KillLexer()

    End Sub

    Public Sub New()
        MyBase.New()
        If INILexer Is Nothing Then
            ' The field is typed HtmlParser but holds an HtmlScriptParser, so it is reached
            ' through the base type here.
            INILexer = New HtmlScriptParser
            INILexer.Options = CType(3149, SyntaxOptions)
        End If
        TextSource = (New QWhale.Editor.TextSource.TextSource)
        ' HTML, INI and Java seed the text without a "//" prefix, while C, C++, C# and JavaScript
        ' include it.
        TextSource.Text = "This text was edited with " & StartUp.AppName
    End Sub

    Public Overrides Sub LoadParser()
        RegisterDefaultExtensions()
    End Sub

    Public Overrides Sub RegisterDefaultExtensions()
        RegLangExtension(Me, "html")
        RegLangExtension(Me, "htm")
    End Sub

    Public Overrides ReadOnly Property ParserName() As String
        Get
            Return "HTML"
        End Get
    End Property

    Public Overrides Function StartLanguage() As Boolean
        Return True
    End Function

End Class

Friend Class INILanguage
    Inherits SchemeBasedLanguage

    Private Shared INILexer As LanguageParser
    Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
        Get
            Return INILexer
        End Get
    End Property

    Public Overrides Sub KillLexer()

    End Sub

    Public Sub New()
        MyBase.New()
        ' One INI lexer is shared by all instances and made only on first construction.
        If INILexer Is Nothing Then
            INILexer = New LanguageParser()
            INILexer.Language = QWhale.Syntax.Schemes.Languages.InI
        End If
        TextSource = (New QWhale.Editor.TextSource.TextSource)
        TextSource.Text = "This text was edited with " & StartUp.AppName
        Me.AllowOutlining = False
    End Sub

    Public Overrides Sub LoadParser()
        RegisterDefaultExtensions()
    End Sub


    Public Overrides Sub RegisterDefaultExtensions()
        RegLangExtension(Me, "Ini")
    End Sub

    Public Overrides ReadOnly Property ParserName() As String
        Get
            Return "INI"
        End Get
    End Property

    Public Overrides Function StartLanguage() As Boolean
        Return True
    End Function
End Class

Friend Class JavaLanguage
    Inherits SchemeBasedLanguage

    Private Shared INILexer As LanguageParser
    Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
        Get
            Return INILexer
        End Get
    End Property

    Public Overrides Sub KillLexer()

    End Sub

    Sub New()
        MyBase.New()
        ' Created once and shared, as with the other scheme languages.
        If INILexer Is Nothing Then
            INILexer = New LanguageParser()
            INILexer.Language = QWhale.Syntax.Schemes.Languages.Java
        End If
        TextSource = (New QWhale.Editor.TextSource.TextSource)
        TextSource.Text = "This text was edited with " & StartUp.AppName
        Me.AllowOutlining = False
    End Sub

    Public Overrides Sub LoadParser()
        RegisterDefaultExtensions()
    End Sub

    Public Overrides Sub RegisterDefaultExtensions()
        RegLangExtension(Me, "java")
    End Sub

    Public Overrides ReadOnly Property ParserName() As String
        Get
            Return "Java"
        End Get
    End Property

    Public Overrides Function StartLanguage() As Boolean
        Return True
    End Function
End Class


Friend Class JsLanguage
    Inherits SchemeBasedLanguage

    Private Shared INILexer As LanguageParser
    Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
        Get
            Return INILexer
        End Get
    End Property

    Public Overrides Sub KillLexer()

    End Sub

    Public Sub New()
        MyBase.New()
        ' Created once and shared by all instances.
        If INILexer Is Nothing Then
            INILexer = New LanguageParser()
            INILexer.Language = QWhale.Syntax.Schemes.Languages.JScript
        End If
        TextSource = (New QWhale.Editor.TextSource.TextSource)
        TextSource.Text = "//This text was edited with " & StartUp.AppName
    End Sub

    Public Overrides Sub LoadParser()
        RegisterDefaultExtensions()
    End Sub

    Public Overrides Sub RegisterDefaultExtensions()
        RegLangExtension(Me, "js")
    End Sub

    Public Overrides ReadOnly Property ParserName() As String
        Get
            Return "JavaScript"
        End Get
    End Property

    Public Overrides Function StartLanguage() As Boolean
        Return True
    End Function
End Class


Friend Module LanguagesManager
#Region "Members"

    ''' <summary>
    ''' One registered language: a sample instance used for type matching and instantiation, its
    ''' display name, and its extensions, kept in registration order.
    ''' </summary>
    Public Class LanguageData
        Public LanguageInstance As BaseLanguage
        Public Extensions As New LinkedList(Of String)
        Public ParserName As String
    End Class

    ''' <summary>
    ''' Stays Nothing until InitAndRegisterLanguages runs; every other method here and the C#
    ''' constructor iterate it.
    ''' </summary>
    Public Languages As LinkedList(Of LanguageData)

#End Region

#Region "Methods"

    Public Sub InitAndRegisterLanguages()

        ' The instance is stored before LoadParser runs because RegLangExtension reads
        ' LanguageInstance.GetType on every entry. A new entry still holding Nothing would throw
        ' there, since it sits first in the list.
        Dim DocParserInstance As Action(Of BaseLanguage, LanguageData) = Sub(basedoc, managed)
                                                                             managed.ParserName = basedoc.ParserName
                                                                             managed.LanguageInstance = basedoc
                                                                             basedoc.LoadParser()
                                                                         End Sub

        ' Calling this again replaces the list, dropping any extensions added or removed since.
        Languages = New LinkedList(Of LanguageData)

        Dim lgmanager As New LanguageData()
        ' AddFirst puts each new entry at the head, so the finished list runs from
        ' MonkeyLanguageDocument back to TXTLanguage, and the last language added is searched
        ' first.
        Languages.AddFirst(lgmanager)
        DocParserInstance(New TXTLanguage, lgmanager)

        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        DocParserInstance(New INILanguage, lgmanager)

        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        DocParserInstance(New CppLanguage, lgmanager)

        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        DocParserInstance(New HtmlLanguage, lgmanager)

        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        DocParserInstance(New HarplLanguage, lgmanager)

        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        DocParserInstance(New XmlLanguage, lgmanager)

        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        ' The C# entry is already in the list but has no extensions while its constructor scans
        ' for "cs".
        DocParserInstance(New CSharpLanguage, lgmanager)

        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        DocParserInstance(New JsLanguage, lgmanager)


        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        DocParserInstance(New CLanguage, lgmanager)

        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        DocParserInstance(New JavaLanguage, lgmanager)

        lgmanager = New LanguageData()
        Languages.AddFirst(lgmanager)
        DocParserInstance(New MonkeyLanguageDocument, lgmanager)

    End Sub

    ''' <summary>
    ''' Adds the extension to the first entry whose sample has exactly the same runtime type as
    ''' DocParser, unless that entry already holds it. Subclasses do not match their base type, and
    ''' nothing happens if no entry matches.
    ''' </summary>
    Public Sub RegLangExtension(ByVal DocParser As BaseLanguage, ByVal [extension] As String)
        For Each lng As LanguageData In Languages
            If lng.LanguageInstance.GetType Is DocParser.GetType AndAlso Not lng.Extensions.Contains([extension]) Then
                lng.Extensions.AddLast([extension])
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes every copy of the extension from the first entry of the same runtime type, then
    ''' stops. Matching is exact, so deleting "cpp" leaves "Cpp" in place.
    ''' </summary>
    Public Sub DeleteLangExtension(ByVal DocParser As BaseLanguage, ByVal [extension] As String)
        For Each lng As LanguageData In Languages
            If lng.LanguageInstance.GetType Is DocParser.GetType Then
                While lng.Extensions.Contains([extension])

                    lng.Extensions.Remove([extension])
                End While
                Return
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike the two methods above, this keeps going through all matching entries. Each one is
    ''' emptied and then refilled from its stored instance's defaults.
    ''' </summary>
    Public Sub ClearLangExtension(ByVal docParser As BaseLanguage)
        For Each lng As LanguageData In Languages
            If lng.LanguageInstance.GetType Is docParser.GetType Then
                lng.Extensions.Clear()
                lng.LanguageInstance.RegisterDefaultExtensions()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns a new language object for the extension, or Nothing. A null ext throws on
    ''' StartsWith.
    ''' </summary>
    Public Function CreateDocManagerForExtension(ByVal ext As String) As BaseLanguage
        ' Mid is 1-based, so only one leading dot is removed: ".htm" becomes "htm", and "..c"
        ' becomes ".c".
        If ext.StartsWith(".") Then
            ext = Mid(ext, 2)
        End If
        ' Entries are searched head first, so if two languages share an extension, the one
        ' registered later in InitAndRegisterLanguages wins.
        For Each language In Languages
            If language.Extensions.Count > 0 Then
                For Each extension In language.Extensions
                    ' Reassigning the loop variable only changes the local copy; the stored
                    ' extension keeps its dot.
                    If extension.StartsWith(".") Then
                        extension = Mid(extension, 2)
                    End If
                    ' With ext "htm", the HTML entry's "htm" matches here, and an
                    ' HtmlLanguage-typed object is built from that entry's sample.
                    If UltraStrings.StrEquals(extension, ext, -1) Then

                        ' A new object is built from the sample's type, so the sample in
                        ' LanguageData is never handed out.
                        Dim spInstance As BaseLanguage = CType(language.LanguageInstance.Instantiate(language.LanguageInstance.GetType()), BaseLanguage)
                        ' If StartLanguage returns False, the search ends with Nothing instead of
                        ' trying other languages that list the same extension.
                        If spInstance.StartLanguage Then
                            Return spInstance
                        Else
                            Return Nothing
                        End If
                    End If
                Next
            End If
        Next
        ' Reached when no entry lists the extension, or when every entry has an empty extension
        ' list.
        Return Nothing
    End Function
#End Region

End Module
