'-----------------------------------
' Declaración de espacio de nombres
'-----------------------------------
Imports QWhale.Syntax
Imports QWhale.Editor
Imports QWhale.Editor.Base
Imports QWhale.Syntax.Document
Imports QWhale.Syntax.Lexer
Imports QWhale.Syntax.Parsers
Imports JungleCore.FileFormats
''' <summary>
''' This abstract layer adds no members to BaseLanguage.
''' </summary>
Friend MustInherit Class SchemeBasedLanguage
	Inherits BaseLanguage
End Class
Friend Class XmlLanguage
    Inherits SchemeBasedLanguage
    Private ReadOnly INILexer As XmlCommentParser
    Public Overrides ReadOnly Property Lexer() As QWhale.Syntax.Lexer.Lexer
        Get
            Return INILexer
        End Get
    End Property
    ''' <summary>
    ''' Left empty, so the lexer built in the constructor stays attached for the object's lifetime.
    ''' </summary>
    Public Overrides Sub KillLexer()
    End Sub
	Public Sub New()
		'inicializar lexer
        If INILexer Is Nothing Then INILexer = New XmlCommentParser
		' The options are set as a raw numeric combination cast to SyntaxOptions.
		INILexer.Options = CType(3149, QWhale.Syntax.SyntaxOptions)

		TextSource = New QWhale.Editor.TextSource.TextSource
		TextSource.Text = "This text was edited with " + StartUp.AppName
	End Sub
	''' <summary>
	''' Loading only registers the "xml" extension, tying that extension to this instance.
	''' </summary>
	Public Overrides Sub LoadParser()
		RegisterDefaultExtensions()

	End Sub
	Public Overrides Sub RegisterDefaultExtensions()
		LanguagesManager.RegLangExtension(Me, "xml")
	End Sub

	Public Overrides ReadOnly Property ParserName() As String
		Get
			Return "XML"
		End Get
	End Property

	''' <summary>
	''' Reports successful start unconditionally.
	''' </summary>
	Public Overrides Function StartLanguage() As Boolean
		Return True
	End Function
End Class
