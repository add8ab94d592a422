/*
 * Extends brace matching: when the base search finds nothing, it climbs the parser's node tree
 * from the position to the nearest node of type 18 or 76. It then reports that node's start or end
 * as a brace, always with one shared index.
 */
using System;
using System.Drawing;
using QWhale.Common;
using QWhale.Editor;
using QWhale.Syntax;

namespace JungleCore
{
	public class VBTextSource : QWhale.Editor.TextSource.TextSource
	{
		const int cStatementBrace = 10;
				
		/// <summary>
		/// Only these two node types stop the upward walk in both brace searches.
		/// </summary>
		bool HasBrace (ISyntaxNode node)
		{
			switch (node.NodeType) {
				case 18: // method
				case 76:
					return true;
			}
			return false;
		}
		
		protected override bool FindOpenBrace(ref System.Drawing.Point position, ref int len, ref int braceIndex)
		{
			if (base.FindOpenBrace(ref position, ref len, ref braceIndex))
				return true;
			if (Lexer is ISyntaxParser) {
				var node = ((ISyntaxParser)Lexer).GetNodeAt (position);
				while (node != null) {
					if (HasBrace (node))
						break;
					node = node.Parent;;
				}
				if (node != null) {
					// The opening brace spans the node's name, starting at the node's position.
					position = node.Position;
					braceIndex = cStatementBrace;
					len = node.Name.Length;
					return true;
				}
			}
			return false;
		}

		protected override bool FindClosingBrace(ref System.Drawing.Point position, ref int len, ref int braceIndex)
		{
			if (base.FindClosingBrace(ref position, ref len, ref braceIndex))
				return true;
			if (Lexer is ISyntaxParser) {
				var node = ((ISyntaxParser)Lexer).GetNodeAt (position);
				while (node != null) {
					if (HasBrace (node))
						break;
					node = node.Parent;
				}
				if (node != null) {
					position = node.Range.EndPoint;
					
					switch (node.NodeType) {
						case 18:
							len = "EndMethod".Length;
							break;
						case 76:
							len = "EndIf".Length;
							break;
					}
					// Backs off from the node's end by the keyword length; e.g. type 18 ending at
					// X=20 gives len 9 and X=11.
					position.X -= len;
					braceIndex = cStatementBrace;
					return true;
				}
			}
			return false;
		}
	}
}
