using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

namespace QWhale.Syntax.Parsers
{
	/// <summary>
	/// Monkey lexer and parser: colours keywords, added reswords, comments (' and #Rem blocks),
	/// strings, numbers and directives, and builds the syntax tree of classes (node type 8),
	/// methods and functions (18), If blocks (76), Repeat blocks and the other loops, so outlining,
	/// smart indent and block matching work on Monkey source; a '#Region ... '#EndRegion comment pair folds too.
	/// </summary>
	public class MonkeyParser : SyntaxParser, Outlining.IOutlineProvider
	{
		const int stateNormal = 0, stateRem = 1;
		const int ClassNode = 8, MethodNode = 18, IfNode = 76, WhileNode = 80, ForNode = 81, SelectNode = 82, TryNode = 83;

		// Keywords that have no MonkeyLexerToken of their own.
		enum Tok
		{
			Function = 100, If, Then, Else, ElseIf, End, EndIf, While, Wend, For, Next, Select, Try, Private,
			And, Or, Not, Mod, New, Self, Super, Null, True, False, Keyword
		}

		readonly Hashtable reswords = new Hashtable();
		public Hashtable dynamicReswords = new Hashtable();

		public MonkeyParser()
		{
			foreach (var w in "Void Property Continue Exit Alias EachIn Extends Implements Final Case Default Const To Step Return Module Catch Throw Inline".Split(' '))
				reswords[w.ToLowerInvariant()] = (int)Tok.Keyword;
			foreach (Tok t in Enum.GetValues(typeof(Tok))) if (t != Tok.Keyword) reswords[t.ToString().ToLowerInvariant()] = (int)t;
			foreach (var t in new[] { MonkeyLexerToken.Class, MonkeyLexerToken.Interface, MonkeyLexerToken.Assert, MonkeyLexerToken.Field, MonkeyLexerToken.Local,
				MonkeyLexerToken.Global, MonkeyLexerToken.Method, MonkeyLexerToken.Abstract, MonkeyLexerToken.Shr, MonkeyLexerToken.Shl, MonkeyLexerToken.Sar,
				MonkeyLexerToken.Forever, MonkeyLexerToken.EndFunction, MonkeyLexerToken.EndMethod, MonkeyLexerToken.EndSelect, MonkeyLexerToken.Repeat,
				MonkeyLexerToken.Until, MonkeyLexerToken.EndRepeat, MonkeyLexerToken.Strict, MonkeyLexerToken.Import, MonkeyLexerToken.EndTry,
				MonkeyLexerToken.EndWhile, MonkeyLexerToken.Extern, MonkeyLexerToken.Public })
				reswords[t.ToString().ToLowerInvariant()] = (int)t;
			reswords["and"] = (int)MonkeyLexerToken.Op_and;
			reswords["or"] = (int)MonkeyLexerToken.Op_or;
			CodeCompletionChars = new[] { '.' };
		}

		/// <summary>Adds a word coloured like the language's keywords.</summary>
		public void AddResword(string word) => dynamicReswords[word] = word;

		#region Lexer

		protected override void InitLexer()
		{
			base.InitLexer();
			RegisterLexerProc(stateNormal, LexOther);
			RegisterLexerProc(stateNormal, 'a', 'z', LexWord);
			RegisterLexerProc(stateNormal, 'A', 'Z', LexWord);
			RegisterLexerProc(stateNormal, '_', LexWord);
			RegisterLexerProc(stateNormal, '0', '9', LexNumber);
			RegisterLexerProc(stateNormal, '"', LexString);
			RegisterLexerProc(stateNormal, '\'', LexComment);
			RegisterLexerProc(stateNormal, '#', LexDirective);
			RegisterLexerProc(stateRem, LexRem);
		}

		int LexOther()
		{
			char c = source[currentPos++];
			switch (c)
			{
				case ' ': case '\t': LexSpace(); return (int)CsLexerToken.Whitespace;
				case '[': return (int)MonkeyLexerToken.Open_SquareBrackets;
				case ']': return (int)MonkeyLexerToken.Close_SquareBrackets;
				case '&': return (int)MonkeyLexerToken.Bitwise_and;
				case '|': return (int)MonkeyLexerToken.Bitwise_or;
				case '~': return (int)MonkeyLexerToken.Bitwise_xor;
				case '$':
					if (Uri.IsHexDigit(CurChar())) { while (Uri.IsHexDigit(CurChar())) currentPos++; return (int)CsLexerToken.Number; }
					break;
				case '.':
					if (CurChar() == '.') { currentPos++; return (int)MonkeyLexerToken.Ellipsis; }
					if (char.IsDigit(CurChar())) { LexNum(); return (int)CsLexerToken.Number; }
					break;
			}
			return char.IsWhiteSpace(c) ? (int)CsLexerToken.Whitespace : (int)CsLexerToken.Symbol;
		}

		int LexWord()
		{
			LexIdent();
			object tok = reswords[TokenString.ToLowerInvariant()];
			if (tok != null) return (int)tok;
			return dynamicReswords.ContainsKey(TokenString) ? (int)Tok.Keyword : (int)CsLexerToken.Identifier;
		}

		int LexNumber()
		{
			LexNum();
			if (CurChar() == '.' && currentPos + 1 < source.Length && char.IsDigit(source[currentPos + 1])) { currentPos++; LexNum(); }
			if ((CurChar() == 'e' || CurChar() == 'E') && currentPos + 1 < source.Length && char.IsDigit(source[currentPos + 1])) { currentPos++; LexNum(); }
			return (int)CsLexerToken.Number;
		}

		int LexString()
		{
			int end = source.IndexOf('"', currentPos + 1);
			currentPos = end < 0 ? source.Length : end + 1;
			return (int)CsLexerToken.LiteralString;
		}

		int LexComment()
		{
			currentPos = source.Length;
			return (int)CsLexerToken.Comment;
		}

		/// <summary>A directive takes the rest of its line; #Rem opens a comment block up to the #End line.</summary>
		int LexDirective()
		{
			bool rem = string.Compare(source, currentPos + 1, "rem", 0, 3, StringComparison.OrdinalIgnoreCase) == 0
				&& (currentPos + 4 >= source.Length || !IsIdentChar(source[currentPos + 4]));
			currentPos = source.Length;
			if (!rem) return (int)CsLexerToken.PreProcessor;
			State = stateRem;
			return (int)MonkeyLexerToken.MultiComment_Literal;
		}

		int LexRem()
		{
			string t = source.TrimStart();
			if (t.StartsWith("#end", StringComparison.OrdinalIgnoreCase) && (t.Length == 4 || !IsIdentChar(t[4]))) State = stateNormal;
			currentPos = source.Length;
			return (int)MonkeyLexerToken.MultiComment_Literal;
		}

		protected override int GetLexerStyle(int token) => (int)MonkeyLexerMap.StyleOf(token);

		protected override bool IsValidToken(int token) =>
			!(token == (int)CsLexerToken.Comment || token == (int)CsLexerToken.PreProcessor
			  || token == (int)MonkeyLexerToken.MultiComment_Literal || token == (int)CsLexerToken.Illegal);

		public override string GetSingleLineComment() => "'";

		#endregion

		#region Parser

		struct Lexeme { public int Tok; public string Text; public Point Pos; }

		List<Lexeme> lexemes;
		/// <summary>The folds of the region comment pairs, kept beside the syntax tree so they cross its blocks freely.</summary>
		readonly List<Common.OutlineRange> regions = new List<Common.OutlineRange>();

		public override void ReparseText()
		{
			Reset();
			regions.Clear();
			if ((Options & SyntaxOptions.Parser) == 0) return;
			lexemes = new List<Lexeme>();
			var open = new Stack<Point>();
			while (NextToken() != -1)
				if (IsValidToken(Token)) lexemes.Add(new Lexeme { Tok = Token, Text = TokenString, Pos = TokenPosition });
				else if (Token == (int)CsLexerToken.Comment && TokenString == source.TrimStart())
				{
					// A region folds from the end of its '#Region line to the next '#EndRegion.
					if (TokenString.StartsWith("'#Region", StringComparison.OrdinalIgnoreCase)) open.Push(CurrentPosition);
					else if (TokenString.StartsWith("'#EndRegion", StringComparison.OrdinalIgnoreCase) && open.Count > 0)
						regions.Add(new Common.OutlineRange(open.Pop(), CurrentPosition, 0, "..."));
				}
			bool externMode = false;
			int start = 0;
			while (start < lexemes.Count)
			{
				// A statement runs to the end of its line or to a ';'.
				int end = start;
				while (end < lexemes.Count && lexemes[end].Pos.Y == lexemes[start].Pos.Y && lexemes[end].Text != ";") end++;
				ParseStatement(start, end, ref externMode);
				start = end < lexemes.Count && lexemes[end].Text == ";" ? end + 1 : end;
			}
			Point last = lexemes.Count > 0 ? EndOf(lexemes.Count - 1) : Point.Empty;
			while (SyntaxTree.Current != SyntaxTree.Root) SyntaxTree.Pop().Range.EndPoint = last;
			SyntaxTree.Root.Range.EndPoint = last;
		}

		/// <summary>The blocks' folds, then the regions'.</summary>
		public new int Outline(IList<Common.IRange> ranges)
		{
			int count = base.Outline(ranges);
			if ((Options & SyntaxOptions.Outline) == 0) return count;
			foreach (var r in regions) ranges.Add(new Common.OutlineRange(r.StartPoint, r.EndPoint, 0, "..."));
			return count + regions.Count;
		}

		Point EndOf(int i) => new Point(lexemes[i].Pos.X + lexemes[i].Text.Length, lexemes[i].Pos.Y);
		bool Has(int start, int end, int tok) { for (int i = start; i < end; i++) if (lexemes[i].Tok == tok) return true; return false; }

		void ParseStatement(int s, int e, ref bool externMode)
		{
			var first = lexemes[s];
			bool inInterface = string.Equals(SyntaxTree.Current.Name, "Interface", StringComparison.OrdinalIgnoreCase);
			switch (first.Tok)
			{
				case (int)MonkeyLexerToken.Class:
				case (int)MonkeyLexerToken.Interface: Open(ClassNode, s, e); break;
				case (int)MonkeyLexerToken.Method:
				case (int)Tok.Function:
					// Abstract, interface and extern declarations have no body.
					if (!externMode && !inInterface && !Has(s, e, (int)MonkeyLexerToken.Abstract)) Open(MethodNode, s, e);
					break;
				case (int)Tok.If: if (IsMultilineIf(s + 1, e)) Open(IfNode, s, e); break;
				case (int)Tok.While: Open(WhileNode, s, e); break;
				case (int)Tok.For: Open(ForNode, s, e); break;
				case (int)Tok.Select: Open(SelectNode, s, e); break;
				case (int)Tok.Try: Open(TryNode, s, e); break;
				case (int)MonkeyLexerToken.Repeat: Open((int)MonkeyNodeType.RepeatStatement, s, e); break;
				case (int)MonkeyLexerToken.Extern: externMode = true; break;
				case (int)MonkeyLexerToken.Public:
				case (int)Tok.Private: externMode = false; break;
				case (int)Tok.EndIf: Close(IfNode, EndOf(s)); break;
				case (int)Tok.Wend: case (int)MonkeyLexerToken.EndWhile: Close(WhileNode, EndOf(s)); break;
				case (int)Tok.Next: Close(ForNode, EndOf(s)); break;
				case (int)MonkeyLexerToken.EndMethod: case (int)MonkeyLexerToken.EndFunction: Close(MethodNode, EndOf(s)); break;
				case (int)MonkeyLexerToken.EndSelect: Close(SelectNode, EndOf(s)); break;
				case (int)MonkeyLexerToken.EndTry: Close(TryNode, EndOf(s)); break;
				case (int)MonkeyLexerToken.Until: case (int)MonkeyLexerToken.Forever: case (int)MonkeyLexerToken.EndRepeat:
					Close((int)MonkeyNodeType.RepeatStatement, EndOf(s)); break;
				case (int)Tok.End:
					// "End" alone closes the innermost block; "End If", "End Method"... the innermost of that kind.
					int kind = -1;
					if (s + 1 < e)
						switch (lexemes[s + 1].Tok)
						{
							case (int)MonkeyLexerToken.Class: case (int)MonkeyLexerToken.Interface: kind = ClassNode; break;
							case (int)MonkeyLexerToken.Method: case (int)Tok.Function: kind = MethodNode; break;
							case (int)Tok.If: kind = IfNode; break;
							case (int)Tok.While: kind = WhileNode; break;
							case (int)Tok.For: kind = ForNode; break;
							case (int)Tok.Select: kind = SelectNode; break;
							case (int)Tok.Try: kind = TryNode; break;
							case (int)MonkeyLexerToken.Repeat: kind = (int)MonkeyNodeType.RepeatStatement; break;
						}
					Close(kind, EndOf(kind == -1 ? s : s + 1));
					break;
			}
		}

		/// <summary>An If is a block unless a statement follows its condition (or its Then) on the same line.</summary>
		bool IsMultilineIf(int s, int e)
		{
			bool operand = false;
			for (int i = s; i < e; i++)
			{
				var l = lexemes[i];
				switch (l.Tok)
				{
					case (int)Tok.Then: return i + 1 >= e;
					case (int)CsLexerToken.Identifier: case (int)CsLexerToken.Number: case (int)CsLexerToken.LiteralString: case (int)Tok.Keyword:
					case (int)Tok.Self: case (int)Tok.Super: case (int)Tok.Null: case (int)Tok.True: case (int)Tok.False:
						if (operand) return false;
						operand = true;
						break;
					case (int)CsLexerToken.Symbol: case (int)MonkeyLexerToken.Open_SquareBrackets:
						if (l.Text == "(" || l.Text == "[")
						{
							// A bracketed group (call, index or parenthesis) is one operand.
							for (int depth = 0; i < e; i++)
							{
								if (lexemes[i].Text == "(" || lexemes[i].Text == "[") depth++;
								else if ((lexemes[i].Text == ")" || lexemes[i].Text == "]") && --depth == 0) break;
							}
							operand = true;
						}
						else operand = false;
						break;
					case (int)MonkeyLexerToken.Op_and: case (int)MonkeyLexerToken.Op_or: case (int)Tok.Not: case (int)Tok.Mod: case (int)Tok.New:
					case (int)MonkeyLexerToken.Shl: case (int)MonkeyLexerToken.Shr: case (int)MonkeyLexerToken.Sar:
					case (int)MonkeyLexerToken.Bitwise_and: case (int)MonkeyLexerToken.Bitwise_or: case (int)MonkeyLexerToken.Bitwise_xor:
						operand = false;
						break;
					default: return false;
				}
			}
			return true;
		}

		/// <summary>Opens a block at its keyword; its fold starts at the end of the header line so the header stays visible.</summary>
		void Open(int nodeType, int s, int e)
		{
			var node = new SyntaxNode(lexemes[s].Pos, lexemes[s].Text, nodeType, SyntaxNodeOptions.Indentation | SyntaxNodeOptions.Outlining);
			node.Range.StartPoint = EndOf(e - 1);
			SyntaxTree.Current.AddChild(node);
			SyntaxTree.Push(node);
		}

		/// <summary>Closes the innermost open block of the kind (any kind for -1) and the blocks left open inside it.</summary>
		void Close(int nodeType, Point end)
		{
			var open = new List<ISyntaxNode>();
			for (var n = SyntaxTree.Current; n != SyntaxTree.Root; n = n.Parent)
			{
				open.Add(n);
				if (nodeType == -1 || n.NodeType == nodeType)
				{
					foreach (var o in open) SyntaxTree.Pop().Range.EndPoint = end;
					return;
				}
			}
		}

		#endregion
	}
}
