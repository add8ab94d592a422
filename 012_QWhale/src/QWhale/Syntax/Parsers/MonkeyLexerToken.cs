/*
 * Token codes for a lexer; keywords start at 230 and count upward implicitly.
 */
namespace QWhale.Syntax.Parsers
{
	public enum MonkeyLexerToken
	{
		// Keywords
		Class = 230,
	  Interface = 231,
		Assert = 232,
		Field, 
		Local,
		Global, 
		Method,
		Abstract,
		Var,

		Ptr,

		Shr, Shl, Sar,
		
		Forever,
		
		EndFunction,
		EndType,
		EndMethod,
		EndSelect,
		
		Repeat,
		Until,
		EndRepeat,

		Strict,
		Import,

		EndTry,
		EndWhile,

		Extern,
		
		// Literals
		MultiComment_Literal,

		/// <summary>
		/// Implicit numbering from Assert reaches 256 just above, so these values follow without a
		/// gap.
		/// </summary>
		Op_and = 257,
    	Open_SquareBrackets = 258,
	    Close_SquareBrackets = 259,
    	Bitwise_and = 260,
    	Bitwise_xor,
    	Op_or = 262,
		Bitwise_or = 263,
		Ellipsis = 264,
		
		/// <summary>
		/// Follows Ellipsis, so it takes 265.
		/// </summary>
		Public
		
	}
}
