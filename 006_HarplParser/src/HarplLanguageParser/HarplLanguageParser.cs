/*
 * Colors and outlines Harpl source text on top of the QWhale SyntaxParser. InitLexer registers one
 * lexer proc per starting character and lexer state, and each proc advances currentPos over one
 * token and returns its code; procs that stop inside a block comment, verbatim string or define
 * line set State so the proc registered for that state continues the text. GetLexerStyle maps
 * token codes to CsScheme styles. ReparseText then walks the tokens through MoveNext, pushing an
 * outline node for each "function" keyword and popping it at "end".
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Drawing.Design;
using System.Linq;

using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using QWhale.Common;
using QWhale.Syntax;
using QWhale.Syntax.Lexer;
using QWhale.Syntax.Outlining;
using QWhale.Syntax.Parsers;

namespace HarplParser.HarplLanguageParser
{
	#region HarplLexer

	/// <summary>
	/// Lexes Harpl text into HToken and CsLexerToken codes and builds a function/end outline tree.
	/// </summary>
	[ToolboxItem(true), ToolboxBitmap(typeof(XmlParser), "Images.XmlParser.bmp")]
	public class HarplLexer : SyntaxParser
	{
		#region Auto-generated LexerProc related code

		/// <summary>
		/// Lexer states; stateNormal is the start state, and each proc that leaves a construct open
		/// sets State to one of the others.
		/// </summary>
		private const int stateNormal = 0;
		private const int stateComment = 1;
		private const int stateXmlComment = 2;
		private const int stateDefine = 3;
		private const int stateString = 4;
		/// <summary>
		/// Maps lower-case reserved words to HToken codes; LexIdentifier looks identifiers up here.
		/// </summary>
		protected Hashtable reswords;
		protected LexerProc lexSymbolProc;
		protected LexerProc lexWhitespaceProc;
		protected LexerProc lexIdentifierProc;
		protected LexerProc lexNumberProc;
		protected LexerProc lexStringProc;
		protected LexerProc lexStringEndProc;
		protected LexerProc lexCommentProc;
		protected LexerProc lexCommentEndProc;
		protected LexerProc lexDefineProc;
		protected LexerProc lexDefineEndProc;
		protected LexerProc lexXmlCommentProc;
		protected LexerProc lexXmlCommentTagProc;

		public HarplLexer() : base() 
		{
		}

		protected virtual void InitReswords() 
		{
			reswords = new Hashtable();

			reswords.Add("function", (int) HToken.aaFunction);
			reswords.Add("as", (int) HToken.Op_As);
			reswords.Add("boolean", (int) HToken.Boolean);
			reswords.Add("define", (int) HToken.Define);
			reswords.Add("float", (int) HToken.Float);
			reswords.Add("integer", (int) HToken.Integer);
			reswords.Add("local", (int) HToken.Local);
			reswords.Add("string", (int) HToken.String);
			reswords.Add("end", (int) HToken.zzEnd);
		}

		/// <summary>
		/// Consumes one or two characters and returns the operator token; any character not listed
		/// returns WhiteSpace. Square brackets yield the same tokens as braces.
		/// </summary>
		protected virtual int LexSymbol() 
		{
			char ch;
			HToken tok;
    
			tok = HToken.WhiteSpace;
			ch = source[currentPos++];

			switch (ch) 
			{
				case '{': 
					tok = HToken.Op_brace_open;
					break;
				case '}': 
					tok = HToken.Op_brace_close;
					break;
				case '[': 
					tok = HToken.Op_brace_open;
					break;
				case ']': 
					tok = HToken.Op_brace_close;
					break;
				case '(': 
					tok = HToken.Op_parens_open;
					break;
				case ')': 
					tok = HToken.Op_parens_close;
					break;
				case '.': 
					tok = HToken.Op_Dot;
					break;
				case ',': 
					tok = HToken.Op_Comma;
					break;
				case ':': 
					tok = HToken.Op_Colon;
					break;
				case ';': 
					tok = HToken.Sentence_Separator;
					break;
				case '~': 
					tok = HToken.Op_Xor;
					break;
				case '+': 
					// "++" is the concatenation operator; a single '+' stays Op_Add and the next
					// character is left for the next token.
					ch = CurChar();
					if (ch == '+') 
					{
						currentPos += 1;
						tok = HToken.Op_Concatenation;
					}
					else 
					{
						tok = HToken.Op_Add;
					}
					break;
				case '-': 
					tok = HToken.Op_Sub;
					break;
				case '<': 
					ch = CurChar();
					if (ch == '=') 
					{
						currentPos += 1;
						tok = HToken.Op_SmallerEqualsThan;
					}
					else 
					{
						tok = HToken.Op_SmallerThan;
					}
					break;
				case '>': 
					ch = CurChar();
					if (ch == '=') 
					{
						currentPos += 1;
						tok = HToken.Op_GreaterEqualsThan;
					}
					else 
					{
						tok = HToken.Op_GreaterThan;
					}
					break;
				case '=': 
					tok = HToken.Op_Equals;
					break;
				case '&': 
					tok = HToken.Op_BitwiseAnd;
					break;
				case '|': 
					tok = HToken.Op_BitwiseOr;
					break;
				case '*': 
					tok = HToken.Op_Multiply;
					break;
				case '/': 
					tok = HToken.Op_Division;
					break;
				case '%': 
					tok = HToken.Op_Modulus;
					break;
				case '^': 
					tok = HToken.Op_Pow;
					break;
			}
		    
			return (int) tok;
		}

		/// <summary>
		/// Called with currentPos just past "0x"; consumes hex digits and returns Number even when
		/// none follow.
		/// </summary>
		protected virtual int LexHexNumber() 
		{
			char ch;
			int len;
    
			len = source.Length;
			for (; currentPos < len; currentPos += 1) 
			{
				ch = source[currentPos];
				if ((ch >= '0') && (ch <= '9')) continue;
				if ((ch >= 'a') && (ch <= 'f')) continue;
				if ((ch >= 'A') && (ch <= 'F')) continue;
				break;
			}
    
			return (int) CsLexerToken.Number;
		}

		/// <summary>
		/// Trace: "0x1F" goes to LexHexNumber; "12d" returns Double; "12.5f" reads 12, then 5 after
		/// the dot, and returns Float; "1e-3" reads 1, skips the sign and returns Double; in "12.x"
		/// the dot is not consumed, so 12 is a Number and '.' is lexed next.
		/// </summary>
		protected virtual int LexNumber() 
		{
			char ch;
			int len, pos;
			QWhale.Syntax.Parsers.CsLexerToken numType;
    
			ch = source[currentPos];
			len = source.Length;
			numType = CsLexerToken.Number;
    
			// A sign not followed by a digit is lexed as an operator instead.
			if ((ch == '+') || (ch == '-')) 
			{
				pos = (int) (currentPos + 1);

				if ((pos >= len) || (source[pos] < '0') || (source[pos] > '9')) 
				{
					return LexSymbol();
				}
			}
    
			if (ch == '0') 
			{
				pos = (int) (currentPos + 1);
				if (pos < len) 
				{
					if ((source[pos] == 'x') || (source[pos] == 'X')) 
					{
						currentPos = (int) (pos + 1);
						return LexHexNumber();
					}
				}
			}
    
			LexNum();

			if (currentPos < len) 
			{
				ch = source[currentPos];
        
				switch (ch) 
				{
					case 'd':
					case 'D':
						currentPos += 1;
						return (int) CsLexerToken.Double;

					case 'f':
					case 'F':
						currentPos += 1;
						return (int) CsLexerToken.Float;

					case 'm':
					case 'M':
						currentPos += 1;
						return (int) CsLexerToken.Decimal;

					// A dot counts as part of the number only when a digit follows it; the
					// fraction alone makes the token Float.
					case '.':
						if (currentPos < (len - 1)) 
						{
							ch = source[currentPos + 1];
							if ((ch >= '0') && (ch <= '9')) 
							{
								currentPos += 1;
								LexNum();
								numType = CsLexerToken.Float;
            
								if (currentPos < len) 
								{
									ch = source[currentPos];
            
									switch (ch) 
									{
										case 'f':
										case 'F':
											currentPos += 1;
											return (int) CsLexerToken.Float;

										case 'm':
										case 'M':
											currentPos += 1;
											return (int) CsLexerToken.Decimal;
									}
								}
							}
						}
						break;
				}
			}
    
			// The exponent is consumed only if a digit follows 'e' and its optional sign;
			// otherwise the 'e' is left for the next token.
			if (currentPos < len) 
			{
				ch = source[currentPos];
        
				if ((ch == 'E') || (ch == 'e')) 
				{
					pos = (int) (currentPos + 1);

					if (pos < len) 
					{
						ch = source[pos];
						if ((ch == '+') || (ch == '-')) pos += 1;
					}

					if (pos < len) 
					{
						ch = source[pos];
            
						if ((ch >= '0') && (ch <= '9')) 
						{
							currentPos = pos;
							LexNum();
							numType = CsLexerToken.Double;
						}
					}
				}
			}
    
			return (int) numType;
		}

		protected virtual int LexCommentEnd() 
		{
			char ch;
			int len;
    
			len = source.Length;
			while (currentPos < len) 
			{
				ch = source[currentPos];
				if (ch == '*') 
				{
					currentPos += 1;
					if ((currentPos < len) && (source[currentPos] == '/')) 
					{
						State = stateNormal;
						currentPos += 1;
						return (int) CsLexerToken.Comment;
					}
				}
				else 
				{
					currentPos += 1;
				}
			}
    
			State = stateComment;
			return (int) CsLexerToken.Comment;
		}

		/// <summary>
		/// A comment starting at '!' runs to the end of the text, matching GetSingleLineComment.
		/// </summary>
		protected virtual int LexComment() 
		{
			currentPos = source.Length;
			return (int) CsLexerToken.Comment;
		}

		/// <summary>
		/// Stops before '&lt;' so that the '&lt;' proc registered for stateXmlComment lexes the
		/// tag; reaching the end returns to stateNormal.
		/// </summary>
		protected virtual int LexXmlComment() 
		{
			int len;

			len = source.Length;

			currentPos += 1;
			while (currentPos < len) 
			{
				if (source[currentPos] == '<') break;
				currentPos += 1;
			}
    
			if (currentPos == len) 
			{
				State = stateNormal;
			}
    
			return (int) CsLexerToken.XmlCommentText;
		}

		/// <summary>
		/// Consumes up to and including '&gt;'; if that leaves currentPos at the end, State returns
		/// to stateNormal.
		/// </summary>
		protected virtual int LexXmlCommentTag() 
		{
			int len;

			currentPos += 1;
			len = source.Length;
			while (currentPos < len) 
			{
				if (source[currentPos] == '>') 
				{
					currentPos += 1;
					break;
				}
				currentPos += 1;
			}
    
			if (currentPos == len) 
			{
				State = stateNormal;
			}
    
			return (int) CsLexerToken.XmlCommentTag;
		}

		/// <summary>
		/// Takes the rest of the text after a define directive as one Identifier and returns to
		/// stateNormal.
		/// </summary>
		protected virtual int LexDefineEnd() 
		{
			currentPos = source.Length;
			State = stateNormal;
    
			return (int) CsLexerToken.Identifier;
		}

		/// <summary>
		/// Trace "#define X": '#' is skipped, "define" is read by LexIdent, and currentPos stops at
		/// the space, so State becomes stateDefine and LexDefineEnd returns " X" next. If blanks
		/// are not followed by a letter or '_', only the '#' is consumed.
		/// </summary>
		protected virtual int LexDefine() 
		{
			int len, pos;
			char ch;

			len = source.Length;
			currentPos += 1;

			if (currentPos < source.Length) 
			{
				ch = source[currentPos];
				pos = currentPos;

				if ((ch == ' ') || (ch == '\t')) 
				{
					pos += 1;
            
					while ((pos < len) && ((source[pos] == ' ') || (source[pos] == '\t'))) 
					{
						pos += 1;
					}

					if (pos < len) 
					{
						ch = source[pos];
					}
				}

				if (((ch >= 'a') && (ch <= 'z')) 
					|| ((ch >= 'A') && (ch <= 'Z')) 
					|| (ch == '_')) 
				{
					currentPos = pos;
					LexIdent();
				}
			}

			State = ((currentPos == len) ? stateNormal : stateDefine);
    
			return (int) CsLexerToken.PreProcessor;
		}

		/// <summary>
		/// A backslash toggles isEscaped, so in "a\"b" the escaped quote does not close the string
		/// while "\\" does not escape what follows. An unterminated string runs to the end without
		/// changing State.
		/// </summary>
		protected virtual int LexString(char startChar) 
		{
			int count;
			bool isEscaped;
			char ch;
    
			count = source.Length;
			isEscaped = false;
    
			while (currentPos < count) 
			{
				ch = source[currentPos];
    
				if ((ch == startChar) && !isEscaped) 
				{
					currentPos += 1;
					break;
				}
				else if (ch == '\\') 
				{
					isEscaped = !isEscaped;
				}
				else 
				{
					isEscaped = false;
				}
    
				currentPos += 1;
			}

			return ((startChar == '\'') ? (int) CsLexerToken.LiteralChar : (int) CsLexerToken.LiteralString);
		}

		/// <summary>
		/// '@' followed by '"' starts a verbatim string handled by LexStringEnd; a lone '@' is a
		/// Symbol.
		/// </summary>
		protected virtual int LexString() 
		{
			int count;
			char ch;
    
			ch = source[currentPos];
			currentPos += 1;
    
			if (ch == '@') 
			{
				count = source.Length;
    
				if (currentPos < count) 
				{
					ch = source[currentPos];
        
					if (ch == '"') 
					{
						currentPos += 1;
						return LexStringEnd();
					}
				}
				return (int) CsLexerToken.Symbol;
			} 
			else 
			{
				return LexString(ch);
			}
		}

		/// <summary>
		/// Inside a verbatim string a doubled quote is kept as text; with no closing quote State
		/// becomes stateString so the next call resumes here.
		/// </summary>
		protected virtual int LexStringEnd() 
		{
			char ch;
			int count;
    
			count = source.Length;

			while (currentPos < count) 
			{
				ch = source[currentPos];
    
				if (ch == '"') 
				{
					currentPos += 1;
          
					if ((currentPos < count) && (source[currentPos] == '"')) 
					{
						currentPos += 1;
					}
					else 
					{
						State = stateNormal;
						return (int) CsLexerToken.LiteralString;
					}
				}
				else 
				{
					currentPos += 1;
				}
			}
    
			State = stateString;
			return (int) CsLexerToken.LiteralString;
		}

		protected virtual int LexWhitespace() 
		{
			LexSpace();
			return (int) HToken.WhiteSpace;
		}

		/// <summary>
		/// The lookup lower-cases the text, so "FUNCTION" and "Function" both give aaFunction.
		/// </summary>
		protected virtual int LexIdentifier() 
		{
			LexIdent();

			object tokIndex = reswords[TokenString.ToLowerInvariant()];
			return ((tokIndex == null) ? (int) CsLexerToken.Identifier : Conversions.ToInteger(tokIndex));
		}

		#endregion

		#region QWhale.Syntax.SyntaxParser implementation

		protected override void InitLanguage()
		{
			// The scheme reports the "c#" file type.
			this.Scheme.FileType = "c#";
		}

		protected override void InitLexer()
		{
			// InitReswords must run before the procs are registered because LexIdentifier reads
			// reswords.
			base.InitLexer();

			InitReswords();

			lexWhitespaceProc = new LexerProc(LexWhitespace);
			lexSymbolProc = new LexerProc(LexSymbol);
			lexIdentifierProc = new LexerProc(LexIdentifier);
			lexNumberProc = new LexerProc(LexNumber);
			lexStringProc = new LexerProc(LexString);
			lexStringEndProc = new LexerProc(LexStringEnd);
			lexCommentProc = new LexerProc(LexComment);
			lexCommentEndProc = new LexerProc(LexCommentEnd);
			lexDefineProc = new LexerProc(LexDefine);
			lexDefineEndProc = new LexerProc(LexDefineEnd);
			lexXmlCommentProc = new LexerProc(LexXmlComment);
			lexXmlCommentTagProc = new LexerProc(LexXmlCommentTag);

			// A proc given without characters is registered for the state as a whole.
			this.RegisterLexerProc(HarplLexer.stateNormal, this.lexWhitespaceProc);

			this.RegisterLexerProc(HarplLexer.stateNormal, '!', '\u00ff', this.lexSymbolProc);
			this.RegisterLexerProc(HarplLexer.stateNormal, 'a', 'z', this.lexIdentifierProc);
			this.RegisterLexerProc(HarplLexer.stateNormal, 'A', 'Z', this.lexIdentifierProc);
			this.RegisterLexerProc(HarplLexer.stateNormal, '_', this.lexIdentifierProc);
			this.RegisterLexerProc(HarplLexer.stateNormal, '0', '9', this.lexNumberProc);

			this.RegisterLexerProc(HarplLexer.stateNormal, new Char[] {'+', '-', '\t'}, this.lexSymbolProc);
			this.RegisterLexerProc(HarplLexer.stateNormal, new Char[] {'@', '"', '\''}, this.lexStringProc);
			
			this.RegisterLexerProc(HarplLexer.stateNormal, '!', this.lexCommentProc);
			this.RegisterLexerProc(HarplLexer.stateNormal, '#', this.lexDefineProc);
			
			this.RegisterLexerProc(HarplLexer.stateString, this.lexStringEndProc);
			this.RegisterLexerProc(HarplLexer.stateComment, this.lexCommentEndProc);
			this.RegisterLexerProc(HarplLexer.stateXmlComment, this.lexXmlCommentProc);
			this.RegisterLexerProc(HarplLexer.stateXmlComment, '<', this.lexXmlCommentTagProc);
			this.RegisterLexerProc(HarplLexer.stateDefine, this.lexDefineEndProc);
		}

		/// <summary>
		/// Keywords are codes 200 to 240 outside the operator block 207 to 236, so 200 to 206 and
		/// 237 to 240, which includes Sentence_Separator, String, WhiteSpace and zzEnd.
		/// </summary>
		protected virtual bool IsKeywordToken(int token) 
		{
			return ((token >= (int)HToken.aaFunction) && (token <= (int)HToken.zzEnd))
				&& !((token >= (int)HToken.Op_Add) && (token <= (int)HToken.Op_Xor));
		}

		protected override int GetLexerStyle(int token)
		{
			if (IsKeywordToken(token))
			{
				return (int)CsScheme.StyleField.Keyword;
			}

			// Whatever in 200 to 240 is not a keyword is the operator block, styled as Symbol.
			if ((token >= (int)HToken.aaFunction) && (token <= (int)HToken.zzEnd))
			{
				return (int)CsScheme.StyleField.Symbol;
			}

			switch (token) 
			{
				case (int)CsLexerToken.Number:
				case (int)CsLexerToken.Float:
				case (int)CsLexerToken.Double:
				case (int)CsLexerToken.Decimal:
					return (int) CsScheme.StyleField.Number;
				case (int)CsLexerToken.Identifier:
					return (int) CsScheme.StyleField.Identifier;
				case (int)CsLexerToken.LiteralChar:
				case (int)CsLexerToken.LiteralString:
					return (int) CsScheme.StyleField.String;
				case (int)CsLexerToken.Comment:
				case (int)CsLexerToken.XmlCommentText:
					return (int) CsScheme.StyleField.Comment;
				case (int)CsLexerToken.XmlCommentTag:
					return (int) CsScheme.StyleField.XmlTag;
				case (int)CsLexerToken.PreProcessor:
					return (int) CsScheme.StyleField.PreProcessor;
				default:
					return (int) CsScheme.StyleField.Normal;
			}
		}

		protected override void InitStyles()
		{
			InitDefaultStyles();
		}
		
		/// <summary>
		/// MoveNext primes the first token before ParseUnit, which expects Token to be set.
		/// </summary>
		public override void ReparseText()
		{
			Reset();
			MoveNext();
			ParseUnit();

			base.ReparseText();
		}

		public override void ResetOptions()
		{
			this.Options = SyntaxOptions.Outline | SyntaxOptions.SmartIndent;
		}

		#endregion

		#region Parsing for proper syntax coloring and outlining
		
		/// <summary>
		/// Function nodes still open after ParseBody end at the last consumed position and are
		/// popped, which makes the result false.
		/// </summary>
		protected virtual bool ParseUnit()
		{
			ISyntaxNode node;
			bool success = true;
			
			// Initializes SyntaxTree
			node = SyntaxTree.Root;
			node.NodeType = (int)SyntaxNodeType.Root;
			node.Position = Point.Empty;
			
			success = ParseBody();
			SyntaxTree.Root.Range.EndPoint = this.prevPosition;
			
			node = SyntaxTree.Current;
			while (node != SyntaxTree.Root)
			{
				node.Range.EndPoint = this.prevPosition;
				SyntaxTree.Pop();
				node = SyntaxTree.Current;
				success = false;
			}
			
			return success;
		}

		protected virtual bool ParseBody()
		{
			ISyntaxNode node;
			bool success = true;
			
			node = SyntaxTree.Current;

			while (!this.Eof)
			{
				switch (this.Token)
				{

					// The node starts at the keyword; after MoveNext its range start is set to the
					// end of the following token, so the outlined range begins after that token.
					case (int) HToken.aaFunction:
						SyntaxNode classNode = new SyntaxNode(this.TokenPosition, this.TokenString, (int)HToken.aaFunction, SyntaxNodeOptions.Indentation | SyntaxNodeOptions.Outlining);
						MoveNext();
						classNode.Range.StartPoint = new Point(this.TokenPosition.X + this.TokenString.Length, this.TokenPosition.Y);

						AddNode(classNode);
						SyntaxTree.Push(classNode);

						MoveNext();
						break;
					case (int) HToken.zzEnd:
						// The open node's range ends just after the "end" keyword, and it is then
						// popped.
						SyntaxTree.Current.Range.EndPoint = new Point(this.TokenPosition.X + this.TokenString.Length, this.TokenPosition.Y);
						MoveNext();
						SyntaxTree.Pop();
						break;
					default:
						MoveNext();
						break;
				}
			}
			
			return success;
		}

		protected override int GetSmartIndent(ISyntaxNodes nodes, int index, bool autoIndent)
		{
			// Example: a base indent of 2 with autoIndent gives 1; 0 stays 0.
			int indent = base.GetSmartIndent(nodes, index, autoIndent);
			
			if ((autoIndent) && (indent > 0))
			{
				indent -= 1;
			}
			
			return indent;
		}

		// Merge all comments from index
		protected virtual bool ParseComment()
		{
			// Consecutive comment and whitespace tokens form one Comment node; it becomes
			// outlinable only if the run spans more than one line.
			int line = lineIndex;
			ISyntaxNode comment = new SyntaxNode(this.TokenPosition, String.Empty, (int)SyntaxNodeType.Comment, SyntaxNodeOptions.Normal);
			AddNode(comment);
			
			Point position = this.CurrentPosition;
			
			while(IsComment(this.Token) | (this.Token == (int)HToken.WhiteSpace)) 
			{
				if (IsComment(this.Token))
				{
					// The end point is taken while on a comment token, so trailing whitespace is
					// not included in the range.
					position = this.CurrentPosition;
				}
				
				NextToken();
			}
			
			if (line != lineIndex)
			{
				comment.Options |= SyntaxNodeOptions.Outlining;
			}
			
			comment.Range.EndPoint = position;
			
			return true;
		}
		
		protected virtual void AddNode(ISyntaxNode node)
		{
			SyntaxTree.Current.AddChild(node);
		}
		
		protected virtual bool IsComment(int tok)
		{
			return (tok == (int)CsLexerToken.Comment);
		}
		
		/// <summary>
		/// Position before the latest advance; ParseUnit uses it as the end of nodes left open.
		/// </summary>
		protected Point prevPosition;
		
		protected virtual int MoveNext()
		{
			int tok;
			
			// Saved before advancing, so it holds the position of the token just left.
			prevPosition = this.CurrentPosition;
			
			tok = NextToken();
			while (!Eof && !IsValidToken(tok))
			{
				if (this.IsComment(this.Token))
				{
					// ParseComment stops on the first token that is neither comment nor
					// whitespace, so Token is read instead of calling NextToken again.
					ParseComment();
					tok = this.Token;
				}
				else
				{
					tok = NextToken();
				}
			}
			
			return tok;
		}
		
		// Only tokens for syntax outlining are considered.
		protected override bool IsValidToken(int tok)
		{
			// Returning false makes MoveNext skip the token.
			switch (tok)
			{
				case 78:
				case (int) CsLexerToken.Comment:
				case (int) CsLexerToken.Illegal:
				case 6:
					return false;
			}

			if (IsComment(tok)) 
			{
				return false;
			}
			
			return true;
		}
		
		public override bool IsContentDivider(int index)
		{
			// Steps from the root using FindNode with the base line comparer; returns true when a
			// node it reaches is a function node ending on line index. The walk stops at a
			// non-root node starting on that line or when FindNode returns null.
			ISyntaxNode node;
			
			node = SyntaxTree.Root;
			ISyntaxNode comp = new SyntaxNode(new Point(0, index), String.Empty);
			
			while (node != null)
			{
				Point position = node.Position;

				if ((position.Y == index) && (node != SyntaxTree.Root))
				{
					break;
				}

				node = node.FindNode(comp, base.lineNodeComparer);
				
				if (node != null)
				{
					Point position2 = node.Range.EndPoint;

					if ((position2.Y == index) && IsContentDivider(node))
					{
						return true;
					}
				}
			}
			
			return false;
		}
		
		/// <summary>
		/// Only function nodes mark content dividers.
		/// </summary>
		protected virtual bool IsContentDivider(ISyntaxNode node)
		{
			switch(node.NodeType)
			{
				case (int)HToken.aaFunction:
					return true;
			}
			
			return false;
		}
		#endregion
		
		public override string GetSingleLineComment()
		{
			return ("!");
		}
	}

	#endregion

	// Harpl tokens
	public enum HToken
	{
		
		/// <summary>
		/// Reserved words and operators lie between aaFunction at 200 and zzEnd at 240, which
		/// IsKeywordToken and GetLexerStyle use as range bounds.
		/// </summary>
		aaFunction = 200,
		zzEnd  = 240,
		
		Boolean = 201,
		
		Comment = 202,
		
		Define = 203,
		
		Float = 204,
		
		Integer = 205,
		
		Local = 206,
		
		/// <summary>
		/// Op_Add at 207 through Op_Xor at 236 form the operator block excluded from keyword
		/// styling.
		/// </summary>
		Op_Add = 207,
		
		Op_As = 208,
		
		Op_BitwiseAnd = 209,
		
		Op_BitwiseOr = 210,
		
		Op_brace_open = 211,
		
		Op_brace_close = 212,
		
		Op_bracket_open = 213,
		
		Op_bracket_close = 214,
		
		Op_Colon = 215,
		
		Op_Comma = 216,
		
		Op_Concatenation = 217,
		
		Op_Different = 218,
		
		Op_Dot = 219,
		
		Op_Division = 220,
		
		Op_Equals = 221,
		
		Op_GreaterEqualsThan = 222,
		
		Op_GreaterThan = 223,
		
		Op_LogicalAnd = 224,
		
		Op_LogicalOr = 225,
		
		Op_Modulus = 226,
		
		Op_Multiply = 227,
		
		Op_parens_open = 228,
		
		Op_parens_close = 229,
		
		Op_Pow = 230,
		
		Op_SmallerThan = 231,
		
		Op_SmallerEqualsThan = 232,
		
		Op_shl = 233,
		
		Op_shr = 234,
		
		Op_Sub = 235,
		
		Op_Xor = 236,
		
		Sentence_Separator = 237,

		String = 238,
		
		WhiteSpace = 239
	}
}
