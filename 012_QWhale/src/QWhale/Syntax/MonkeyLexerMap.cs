using QWhale.Syntax.Parsers;

namespace QWhale.Syntax
{
	/// <summary>Maps MonkeyParser's tokens to the style indexes of its scheme.</summary>
	public static class MonkeyLexerMap
	{
		/// <summary>Style indexes; InternalToken is the style of the language's keywords and of the added reswords.</summary>
		public enum MonkeyLexerStyles { Whitespace = 0, Identifier = 1, Number = 2, InternalToken = 3, Comment = 4, Symbol = 5, PreProcessor = 7, String = 8 }

		public static MonkeyLexerStyles StyleOf(int token)
		{
			switch (token)
			{
				case (int)CsLexerToken.Identifier: return MonkeyLexerStyles.Identifier;
				case (int)CsLexerToken.Number: return MonkeyLexerStyles.Number;
				case (int)CsLexerToken.Comment:
				case (int)MonkeyLexerToken.MultiComment_Literal: return MonkeyLexerStyles.Comment;
				case (int)CsLexerToken.PreProcessor: return MonkeyLexerStyles.PreProcessor;
				case (int)CsLexerToken.LiteralString: return MonkeyLexerStyles.String;
				case (int)CsLexerToken.Symbol:
				case (int)MonkeyLexerToken.Open_SquareBrackets:
				case (int)MonkeyLexerToken.Close_SquareBrackets:
				case (int)MonkeyLexerToken.Bitwise_and:
				case (int)MonkeyLexerToken.Bitwise_or:
				case (int)MonkeyLexerToken.Bitwise_xor:
				case (int)MonkeyLexerToken.Ellipsis: return MonkeyLexerStyles.Symbol;
				case (int)CsLexerToken.Whitespace:
				case (int)CsLexerToken.Illegal: return MonkeyLexerStyles.Whitespace;
				default: return MonkeyLexerStyles.InternalToken;
			}
		}
	}
}
