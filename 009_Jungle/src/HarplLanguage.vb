' Defines a QWhale scheme-based language registered for the "harpl" extension. Every instance
' shares one HarplLexer, which the first constructor call creates. KillLexer does nothing, so that
' lexer is never released. LoadParser only registers the extension, and StartLanguage always
' reports success.
Imports Jungle.Configuration
Imports HarplParser.HarplLanguageParser
Imports QWhale
Imports QWhale.Syntax.Parsers
Imports QWhale.Syntax
Imports QWhale.Common
Imports QWhale.Editor
Imports QWhale.Syntax.Lexer


Friend Class HarplLanguage
Inherits SchemeBasedLanguage

	Private Shared INILexer As HarplLexer

	Public Overrides ReadOnly Property Lexer As Lexer
		Get
			Return INILexer
		End Get
	End Property

	Public Overrides Sub KillLexer()
	End Sub

	Public Sub New()
		' The shared lexer and its options are set up only once; later instances reuse it.
		If INILexer Is Nothing Then
			INILexer = New HarplLexer
			INILexer.Options = CType(3149, SyntaxOptions)
		End If
		' Each instance gets its own TextSource, seeded with a line that names the application.
		Me.TextSource = New TextSource.TextSource
		Me.TextSource.Text = "This text was edited with " & StartUp.AppName
	End Sub

	Public Overrides Sub LoadParser()
		Me.RegisterDefaultExtensions()
	End Sub

	Public Overrides Sub RegisterDefaultExtensions()
		LanguagesManager.RegLangExtension(Me, "harpl")
	End Sub

    Public Overrides ReadOnly Property ParserName() As String
        Get
            Return "Harpl"
        End Get
    End Property

    Public Overrides Function StartLanguage() As Boolean
        Return True
    End Function
End Class
