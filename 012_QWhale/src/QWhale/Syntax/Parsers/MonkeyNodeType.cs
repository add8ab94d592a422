/*
 * Node type codes for a parser, holding only the repeat statement.
 */
namespace QWhale.Syntax.Parsers
{
	public enum MonkeyNodeType
	{
		RepeatStatement = 245,
	}
}
