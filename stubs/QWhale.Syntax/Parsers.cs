// Stand-in for the QWhale syntax library's ready parsers, written from how the project's files use them:
// keyword lexers for the languages the language classes pick, and a markup lexer for XML and HTML.
using System;
using System.Collections.Generic;
using System.Linq;
using QWhale.Syntax.Parsers;

namespace QWhale.Syntax.Parsers
{
	public enum CsLexerToken
	{
		Illegal = 0, Identifier = 1, Number = 2, Float = 3, Double = 4, Decimal = 5, Whitespace = 6, Symbol = 7,
		LiteralChar = 8, LiteralString = 9, Comment = 10, XmlCommentText = 11, XmlCommentTag = 12, PreProcessor = 13,
		Keyword = 14, Type = 15, Attribute = 16,
	}

	public static class CsScheme
	{
		/// <summary>Style indexes of the default scheme.</summary>
		public enum StyleField { Normal = 0, Identifier = 1, Number = 2, Keyword = 3, Comment = 4, Symbol = 5, Type = 6, PreProcessor = 7, String = 8, XmlTag = 9, Attribute = 10 }

		public static int StyleOf(int token)
		{
			switch ((CsLexerToken)token)
			{
				case CsLexerToken.Identifier: return (int)StyleField.Identifier;
				case CsLexerToken.Number: case CsLexerToken.Float: case CsLexerToken.Double: case CsLexerToken.Decimal: return (int)StyleField.Number;
				case CsLexerToken.Keyword: return (int)StyleField.Keyword;
				case CsLexerToken.Comment: case CsLexerToken.XmlCommentText: return (int)StyleField.Comment;
				case CsLexerToken.Symbol: return (int)StyleField.Symbol;
				case CsLexerToken.Type: return (int)StyleField.Type;
				case CsLexerToken.PreProcessor: return (int)StyleField.PreProcessor;
				case CsLexerToken.LiteralChar: case CsLexerToken.LiteralString: return (int)StyleField.String;
				case CsLexerToken.XmlCommentTag: return (int)StyleField.XmlTag;
				case CsLexerToken.Attribute: return (int)StyleField.Attribute;
				default: return (int)StyleField.Normal;
			}
		}
	}

	/// <summary>C# keyword lexer; RegisterAllAssemblies adds the loaded assemblies' type names, drawn in the Type style.</summary>
	public class CsParser : Schemes.LanguageParser
	{
		public CsParser()
		{
			Define("abstract as base bool break byte case catch char checked class const continue decimal default delegate do double else enum event explicit extern false finally fixed float for foreach goto if implicit in int interface internal is lock long namespace new null object operator out override params private protected public readonly ref return sbyte sealed short sizeof stackalloc static string struct switch this throw true try typeof uint ulong unchecked unsafe ushort using var virtual void volatile while",
				"//", "/*", "*/", "\"'", '#', true);
		}

		public void RegisterAllAssemblies()
		{
			foreach (var a in AppDomain.CurrentDomain.GetAssemblies())
			{
				Type[] types;
				try { types = a.GetExportedTypes(); } catch (Exception) { continue; }
				foreach (var t in types) typeNames.Add(t.Name.Split('`')[0]);
			}
		}
	}

	/// <summary>Markup lexer: tags, attributes, attribute strings and &lt;!-- --&gt; comments.</summary>
	public class XmlParser : SyntaxParser
	{
		const int stateText = 0, stateTag = 1, stateComment = 2;

		protected override void InitLexer()
		{
			base.InitLexer();
			RegisterLexerProc(stateText, LexText);
			RegisterLexerProc(stateText, '<', LexTagStart);
			RegisterLexerProc(stateTag, LexInTag);
			RegisterLexerProc(stateComment, LexCommentEnd);
		}

		bool At(string s) => string.CompareOrdinal(source, currentPos, s, 0, s.Length) == 0;

		int LexText()
		{
			while (currentPos < source.Length && source[currentPos] != '<') currentPos++;
			return (int)CsLexerToken.Whitespace;
		}

		int LexTagStart()
		{
			if (At("<!--")) { currentPos += 4; return LexCommentEnd(); }
			currentPos++;
			if (CurChar() == '/' || CurChar() == '?' || CurChar() == '!') currentPos++;
			while (currentPos < source.Length && (IsIdentChar(source[currentPos]) || ":-.".IndexOf(source[currentPos]) >= 0)) currentPos++;
			State = stateTag;
			return (int)CsLexerToken.XmlCommentTag;
		}

		int LexInTag()
		{
			char c = source[currentPos];
			if (c == '>' || ((c == '/' || c == '?') && currentPos + 1 < source.Length && source[currentPos + 1] == '>'))
			{
				currentPos += c == '>' ? 1 : 2;
				State = stateText;
				return (int)CsLexerToken.XmlCommentTag;
			}
			if (c == '"' || c == '\'')
			{
				int end = source.IndexOf(c, currentPos + 1);
				currentPos = end < 0 ? source.Length : end + 1;
				return (int)CsLexerToken.LiteralString;
			}
			if (IsIdentChar(c))
			{
				while (currentPos < source.Length && (IsIdentChar(source[currentPos]) || ":-.".IndexOf(source[currentPos]) >= 0)) currentPos++;
				return (int)CsLexerToken.Attribute;
			}
			currentPos++;
			return char.IsWhiteSpace(c) ? (int)CsLexerToken.Whitespace : (int)CsLexerToken.Symbol;
		}

		int LexCommentEnd()
		{
			int end = source.IndexOf("-->", currentPos, StringComparison.Ordinal);
			currentPos = end < 0 ? source.Length : end + 3;
			State = end < 0 ? stateComment : stateText;
			return (int)CsLexerToken.Comment;
		}

		protected override int GetLexerStyle(int token) => CsScheme.StyleOf(token);
	}

	public class XmlCommentParser : XmlParser { }
	public class HtmlParser : XmlParser { }
	public class HtmlScriptParser : HtmlParser { }
}

namespace QWhale.Syntax.Schemes
{
	public enum Languages { C, Cpp, InI, Java, JScript }

	/// <summary>Keyword lexer for the language set in Language: keywords, line and block comments, strings, numbers.</summary>
	public class LanguageParser : SyntaxParser
	{
		const int stateNormal = 0, stateBlock = 1;
		readonly HashSet<string> keywords = new HashSet<string>();
		protected readonly HashSet<string> typeNames = new HashSet<string>();
		string lineComment, blockStart, blockEnd, quotes = "";
		char preProcessor;
		bool caseSensitive = true;
		Languages language;

		const string cKeywords = "auto break case char const continue default do double else enum extern float for goto if int long register return short signed sizeof static struct switch typedef union unsigned void volatile while";

		public Languages Language
		{
			get => language;
			set
			{
				language = value;
				switch (value)
				{
					case Languages.C: Define(cKeywords, "//", "/*", "*/", "\"'", '#', true); break;
					case Languages.Cpp: Define(cKeywords + " bool catch class delete false friend inline namespace new operator private protected public template this throw true try typename using virtual", "//", "/*", "*/", "\"'", '#', true); break;
					case Languages.Java: Define("abstract boolean break byte case catch char class continue default do double else extends false final finally float for if implements import instanceof int interface long new null package private protected public return short static super switch this throw throws true try void while", "//", "/*", "*/", "\"'", '\0', true); break;
					case Languages.JScript: Define("break case catch continue default delete do else false finally for function if in instanceof new null return switch this throw true try typeof var void while", "//", "/*", "*/", "\"'", '\0', true); break;
					case Languages.InI: Define("", ";", null, null, "\"", '[', false); break;
				}
			}
		}

		protected void Define(string keywordList, string lineComment, string blockStart, string blockEnd, string quotes, char preProcessor, bool caseSensitive)
		{
			keywords.Clear();
			foreach (var k in keywordList.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)) keywords.Add(caseSensitive ? k : k.ToLowerInvariant());
			this.lineComment = lineComment; this.blockStart = blockStart; this.blockEnd = blockEnd;
			this.quotes = quotes; this.preProcessor = preProcessor; this.caseSensitive = caseSensitive;
			InitLexer();
		}

		protected override void InitLexer()
		{
			base.InitLexer();
			RegisterLexerProc(stateNormal, LexOther);
			RegisterLexerProc(stateNormal, 'a', 'z', LexWord);
			RegisterLexerProc(stateNormal, 'A', 'Z', LexWord);
			RegisterLexerProc(stateNormal, '_', LexWord);
			RegisterLexerProc(stateNormal, '0', '9', LexNumber);
			RegisterLexerProc(stateNormal, (quotes ?? "").ToCharArray(), LexString);
			RegisterLexerProc(stateBlock, LexBlockEnd);
		}

		bool At(string s) => !string.IsNullOrEmpty(s) && string.CompareOrdinal(source, currentPos, s, 0, s.Length) == 0;

		int LexOther()
		{
			if (At(lineComment)) { currentPos = source.Length; return (int)CsLexerToken.Comment; }
			if (At(blockStart)) { currentPos += blockStart.Length; return LexBlockEnd(); }
			char c = source[currentPos];
			if (c == preProcessor && preProcessor != '\0' && source.Substring(0, currentPos).Trim().Length == 0)
			{
				// A directive takes the rest of its line; an INI section header ends at its ']'.
				int end = c == '[' ? source.IndexOf(']', currentPos) : -1;
				currentPos = end < 0 ? source.Length : end + 1;
				return (int)CsLexerToken.PreProcessor;
			}
			if (c == ' ' || c == '\t') { LexSpace(); return (int)CsLexerToken.Whitespace; }
			currentPos++;
			return char.IsWhiteSpace(c) ? (int)CsLexerToken.Whitespace : (int)CsLexerToken.Symbol;
		}

		int LexBlockEnd()
		{
			int end = source.IndexOf(blockEnd, currentPos, StringComparison.Ordinal);
			currentPos = end < 0 ? source.Length : end + blockEnd.Length;
			State = end < 0 ? stateBlock : stateNormal;
			return (int)CsLexerToken.Comment;
		}

		int LexWord()
		{
			LexIdent();
			string w = TokenString;
			if (keywords.Contains(caseSensitive ? w : w.ToLowerInvariant())) return (int)CsLexerToken.Keyword;
			return typeNames.Contains(w) ? (int)CsLexerToken.Type : (int)CsLexerToken.Identifier;
		}

		int LexNumber()
		{
			while (currentPos < source.Length && (char.IsLetterOrDigit(source[currentPos]) || source[currentPos] == '.')) currentPos++;
			return (int)CsLexerToken.Number;
		}

		int LexString()
		{
			char q = source[currentPos++];
			while (currentPos < source.Length && source[currentPos] != q) currentPos += source[currentPos] == '\\' ? 2 : 1;
			currentPos = Math.Min(currentPos + 1, source.Length);
			return (int)CsLexerToken.LiteralString;
		}

		protected override int GetLexerStyle(int token) => CsScheme.StyleOf(token);
	}
}
