// Stand-in for the QWhale syntax library's parser layer, written from how the project's files use it:
// a token stream over all lines, a syntax tree that derived parsers fill, node lookup and outlining.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using QWhale.Common;
using LexerBase = QWhale.Syntax.Lexer.Lexer;

namespace QWhale.Syntax
{
	[Flags]
	public enum SyntaxOptions
	{
		None = 0,
		Outline = 1,
		SmartIndent = 2,
		CodeCompletion = 4,
		Hilite = 64,
		Parser = 512,
		UseCores = 1024,
		ReparseOnLineChange = 2048,
		NoScopeAnalisys = 4096,
		ParseBodies = 8192,
		ParseBodiesAndReparseOnLineChange = ParseBodies | ReparseOnLineChange,
		Default = Outline | SmartIndent | CodeCompletion | Parser,
	}

	[Flags]
	public enum SyntaxNodeOptions { Normal = 0, Indentation = 1, Outlining = 2 }

	public enum SyntaxNodeType { Root = 0, Comment = 1 }

	public interface ISyntaxNode
	{
		int NodeType { get; set; }
		string Name { get; set; }
		Point Position { get; set; }
		IRange Range { get; }
		ISyntaxNode Parent { get; set; }
		ISyntaxNode[] Childs { get; }
		SyntaxNodeOptions Options { get; set; }
		void AddChild(ISyntaxNode node);
		ISyntaxNode FindNode(ISyntaxNode node, IComparer comparer);
	}

	public interface ISyntaxNodes : IList<ISyntaxNode> { }
	public class SyntaxNodes : List<ISyntaxNode>, ISyntaxNodes { }

	public class SyntaxNode : ISyntaxNode
	{
		readonly List<ISyntaxNode> childs = new List<ISyntaxNode>();

		public SyntaxNode() : this(Point.Empty, string.Empty) { }
		public SyntaxNode(Point position, string name) : this(position, name, 0, SyntaxNodeOptions.Normal) { }
		public SyntaxNode(Point position, string name, int nodeType, SyntaxNodeOptions options)
		{
			Position = position; Name = name; NodeType = nodeType; Options = options;
			Range = new Common.Range(position, position);
		}
		public int NodeType { get; set; }
		public string Name { get; set; }
		public Point Position { get; set; }
		public IRange Range { get; }
		public ISyntaxNode Parent { get; set; }
		public ISyntaxNode[] Childs => childs.ToArray();
		public SyntaxNodeOptions Options { get; set; }
		public void AddChild(ISyntaxNode node) { node.Parent = this; childs.Add(node); }
		internal void ClearChilds() => childs.Clear();
		/// <summary>The first child that the comparer finds equal to node.</summary>
		public ISyntaxNode FindNode(ISyntaxNode node, IComparer comparer)
		{
			foreach (var c in childs) if (comparer.Compare(c, node) == 0) return c;
			return null;
		}
	}

	public interface ISyntaxTree
	{
		ISyntaxNode Root { get; }
		ISyntaxNode Current { get; }
		void Push(ISyntaxNode node);
		ISyntaxNode Pop();
		void Clear();
	}

	public class SyntaxTree : ISyntaxTree
	{
		readonly Stack<ISyntaxNode> stack = new Stack<ISyntaxNode>();
		readonly SyntaxNode root = new SyntaxNode(Point.Empty, string.Empty, (int)SyntaxNodeType.Root, SyntaxNodeOptions.Normal);
		public ISyntaxNode Root => root;
		public ISyntaxNode Current => stack.Count > 0 ? stack.Peek() : root;
		public void Push(ISyntaxNode node) => stack.Push(node);
		public ISyntaxNode Pop() => stack.Count > 0 ? stack.Pop() : root;
		public void Clear() { stack.Clear(); root.ClearChilds(); root.Range.StartPoint = root.Range.EndPoint = Point.Empty; }
	}

	/// <summary>Lexer over a whole text: NextToken walks the lines of Strings, carrying the state from line to line.</summary>
	public class Parser : LexerBase
	{
		protected int lineIndex;
		public IList<string> Strings { get; set; }
		public int Token { get; protected set; }
		public Point TokenPosition { get; protected set; }
		public Point CurrentPosition => new Point(currentPos, lineIndex);
		public bool Eof { get; protected set; }

		public virtual void Reset()
		{
			lineIndex = 0; currentPos = 0; tokenPos = 0; Token = 0;
			State = DefaultState;
			Eof = Strings == null || Strings.Count == 0;
			source = Eof ? "" : Strings[0] ?? "";
		}

		/// <summary>Reads the next token that is not blank, moving on through the lines; -1 and Eof at the end.</summary>
		public virtual int NextToken()
		{
			do
			{
				while (!Eof && currentPos >= source.Length)
				{
					if (lineIndex + 1 >= Strings.Count) { Eof = true; tokenPos = currentPos; break; }
					source = Strings[++lineIndex] ?? "";
					currentPos = 0;
				}
				if (Eof) return Token = -1;
				Token = LexToken();
			} while (TokenString.Trim().Length == 0);
			TokenPosition = new Point(tokenPos, lineIndex);
			return Token;
		}

		protected virtual bool IsValidToken(int token) => true;
	}

	public interface ISyntaxParser : Outlining.IOutlineProvider
	{
		SyntaxOptions Options { get; set; }
		ISyntaxTree SyntaxTree { get; }
		IList<string> Strings { get; set; }
		char[] CodeCompletionChars { get; set; }
		void ReparseText();
		ISyntaxNode GetNodeAt(Point position);
		int GetSmartIndent(int index, bool autoIndent);
		bool IsContentDivider(int index);
		string GetSingleLineComment();
	}

	/// <summary>Parser with a syntax tree that derived parsers fill in ReparseText.</summary>
	public class SyntaxParser : Parser, ISyntaxParser
	{
		/// <summary>Orders a node against a probe node by line: 0 when the node's range holds the probe's line.</summary>
		protected IComparer lineNodeComparer = new LineComparer();
		class LineComparer : IComparer
		{
			public int Compare(object x, object y)
			{
				var n = (ISyntaxNode)x; int line = ((ISyntaxNode)y).Position.Y;
				return n.Range.EndPoint.Y < line ? -1 : n.Range.StartPoint.Y > line ? 1 : 0;
			}
		}

		public SyntaxParser() { ResetOptions(); }

		public SyntaxOptions Options { get; set; }
		public ISyntaxTree SyntaxTree { get; } = new SyntaxTree();
		public char[] CodeCompletionChars { get; set; }

		public virtual void ResetOptions() => Options = SyntaxOptions.Default;

		public override void Reset()
		{
			base.Reset();
			SyntaxTree.Clear();
		}

		public virtual void ReparseText() { }
		public override void Update() => ReparseText();

		/// <summary>The innermost node whose text, from its Position to its range's end, holds the position (the root when none does).</summary>
		public ISyntaxNode GetNodeAt(Point position)
		{
			ISyntaxNode node = SyntaxTree.Root, found;
			do
			{
				found = null;
				foreach (var c in node.Childs)
					if (Common.Range.Contains(new Common.Range(c.Position, c.Range.EndPoint), position)) found = c;
				if (found != null) node = found;
			} while (found != null);
			return node;
		}

		/// <summary>Adds an outline range for every node marked Outlining that spans lines; none unless Options has Outline.</summary>
		public int Outline(IList<IRange> ranges)
		{
			if ((Options & SyntaxOptions.Outline) == 0) return 0;
			int count = ranges.Count;
			void Walk(ISyntaxNode node, int level)
			{
				foreach (var c in node.Childs)
				{
					bool fold = (c.Options & SyntaxNodeOptions.Outlining) != 0 && c.Range.EndPoint.Y > c.Range.StartPoint.Y;
					if (fold) ranges.Add(new OutlineRange(c.Range.StartPoint, c.Range.EndPoint, level, "..."));
					Walk(c, fold ? level + 1 : level);
				}
			}
			Walk(SyntaxTree.Root, 0);
			return ranges.Count - count;
		}

		/// <summary>Indent level of a line from the indenting nodes that hold it; none unless Options has SmartIndent.</summary>
		public int GetSmartIndent(int index, bool autoIndent)
		{
			if ((Options & SyntaxOptions.SmartIndent) == 0) return 0;
			var nodes = new SyntaxNodes();
			var probe = new SyntaxNode(new Point(0, index), string.Empty);
			for (var n = SyntaxTree.Root.FindNode(probe, lineNodeComparer); n != null; n = n.FindNode(probe, lineNodeComparer))
				nodes.Add(n);
			return GetSmartIndent(nodes, index, autoIndent);
		}

		protected virtual int GetSmartIndent(ISyntaxNodes nodes, int index, bool autoIndent)
		{
			int indent = 0;
			foreach (var n in nodes)
				if ((n.Options & SyntaxNodeOptions.Indentation) != 0 && n.Position.Y < index && (index < n.Range.EndPoint.Y || autoIndent)) indent++;
			return indent;
		}

		public virtual bool IsContentDivider(int index) => false;
		public virtual string GetSingleLineComment() => string.Empty;
	}
}

namespace QWhale.Syntax.Outlining
{
	/// <summary>What gives an editor its outline ranges (a parser, from its syntax tree).</summary>
	public interface IOutlineProvider
	{
		/// <summary>Adds the outline ranges to the list and returns how many were added.</summary>
		int Outline(IList<IRange> ranges);
	}
}
