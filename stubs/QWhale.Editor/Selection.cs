// Stand-in for the QWhale editor's selection and outlining (written from how the project's files
// use them): stream selection with clipboard and comment commands; foldable ranges from the parser
// that can be collapsed, expanded, read and restored.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using QWhale.Common;
using QWhale.Syntax;

namespace QWhale.Editor
{
	public interface ISelection
	{
		int SelectionStart { get; set; }
		int SelectionLength { get; set; }
		string SelectedText { get; set; }
		Rectangle SelectionRect { get; }
		bool IsEmpty { get; }
		void SelectAll();
		void Copy();
		void Cut();
		void Paste();
		void Delete();
	}

	public class Selection : ISelection
	{
		readonly SyntaxEdit owner;
		internal Selection(SyntaxEdit owner) { this.owner = owner; }
		TextSource.TextSource Source => owner.Source;

		public SelectionOptions Options { get; set; }
		public Color BackColor { get; set; } = SystemColors.Highlight;
		public Color ForeColor { get; set; } = SystemColors.HighlightText;
		public bool IsEmpty => owner.SelStart == owner.SelEnd;

		/// <summary>Absolute position of the selection's start; setting it empties the selection there.</summary>
		public int SelectionStart
		{
			get => Source.TextPointToAbsolutePosition(owner.SelStart);
			set => owner.MoveCaret(Source.AbsolutePositionToTextPoint(Math.Max(0, value)), false, true);
		}
		/// <summary>Length of the selection; setting it keeps the start and puts the caret at the new end.</summary>
		public int SelectionLength
		{
			get => Source.TextPointToAbsolutePosition(owner.SelEnd) - SelectionStart;
			set
			{
				var start = owner.SelStart;
				owner.MoveCaret(start, false, false);
				owner.MoveCaret(Source.AbsolutePositionToTextPoint(Source.TextPointToAbsolutePosition(start) + Math.Max(0, value)), true, true);
			}
		}
		/// <summary>The selected text; setting it replaces the selection and selects the new text.</summary>
		public string SelectedText
		{
			get => Source.GetText(owner.SelStart, owner.SelEnd);
			set
			{
				var start = owner.SelStart;
				Source.BeginUndoUpdate();
				try
				{
					Source.DeleteText(start, owner.SelEnd);
					var end = Source.InsertText(start, value ?? string.Empty);
					owner.MoveCaret(start, false, false);
					owner.MoveCaret(end, true, true);
				}
				finally { Source.EndUndoUpdate(); }
			}
		}
		/// <summary>From the start (X, Y) of the selection to its end (Right, Bottom), in text coordinates.</summary>
		public Rectangle SelectionRect => Rectangle.FromLTRB(owner.SelStart.X, owner.SelStart.Y, owner.SelEnd.X, owner.SelEnd.Y);

		public void SelectAll()
		{
			owner.MoveCaret(Point.Empty, false, false);
			owner.MoveCaret(new Point(owner.Lines[owner.Lines.Count - 1].Length, owner.Lines.Count - 1), true, true);
		}
		public void SelectWord()
		{
			var hit = new HitTestInfo();
			owner.GetHitTestAtTextPoint(owner.Position, hit);
			if (hit.Word == null) return;
			int start = hit.WordStart;
			owner.MoveCaret(new Point(start, hit.Line), false, false);
			owner.MoveCaret(new Point(start + hit.Word.Length, hit.Line), true, true);
		}

		public void Copy() { if (!IsEmpty) try { Clipboard.SetText(SelectedText); } catch { } }
		public void Cut() { if (IsEmpty) return; Copy(); Delete(); }
		public void Delete() => owner.DeleteSelection();
		public void Paste()
		{
			string text = null;
			try { text = Clipboard.GetText(); } catch { }
			if (!string.IsNullOrEmpty(text)) owner.InsertBlock(text);
		}

		/// <summary>Puts the parser's single-line comment at the start of each selected line (or the caret's line).</summary>
		public void CommentSelection() => CommentLines(true);
		public void UncommentSelection() => CommentLines(false);
		void CommentLines(bool add)
		{
			string c = (owner.Lexer as ISyntaxParser)?.GetSingleLineComment();
			if (string.IsNullOrEmpty(c)) return;
			Point a = owner.SelStart, b = owner.SelEnd;
			int last = b.X == 0 && b.Y > a.Y ? b.Y - 1 : b.Y;
			Source.BeginUndoUpdate();
			try
			{
				for (int y = a.Y; y <= last; y++)
				{
					string s = owner.Lines[y];
					int ind = s.Length - s.TrimStart(' ', '\t').Length;
					if (add) Source.InsertText(new Point(0, y), c);
					else if (string.CompareOrdinal(s, ind, c, 0, c.Length) == 0) Source.DeleteText(new Point(ind, y), new Point(ind + c.Length, y));
				}
			}
			finally { Source.EndUndoUpdate(); }
			owner.MoveCaret(new Point(0, a.Y), false, false);
			owner.MoveCaret(new Point(owner.Lines[last].Length, last), true, true);
		}
	}

	/// <summary>A view's foldable ranges. The parser's ranges replace them after each reparse, keeping what was collapsed.</summary>
	public class Outlining : ICollapsable
	{
		readonly SyntaxEdit owner;
		internal List<OutlineRange> ranges = new List<OutlineRange>();
		internal readonly Dictionary<OutlineRange, Rectangle> boxes = new Dictionary<OutlineRange, Rectangle>();
		bool allow = true;
		internal Outlining(SyntaxEdit owner) { this.owner = owner; }

		public bool AllowOutlining
		{
			get => allow;
			set { if (allow == value) return; allow = value; if (!allow) ranges.Clear(); else Update(); owner.RowsChanged(); }
		}
		public int ImageSize { get; set; } = 8;
		public Color OutlineColor { get; set; } = Color.Gray;

		/// <summary>Takes the parser's outline ranges; a range that starts on the line of a collapsed one stays collapsed.</summary>
		internal void Update()
		{
			if (!allow) return;
			if (!(owner.Lexer is Syntax.Outlining.IOutlineProvider p)) return;
			if (owner.Lexer is ISyntaxParser sp && (sp.Options & SyntaxOptions.Outline) == 0 && ranges.Count > 0) return;
			var list = new List<IRange>();
			try { p.Outline(list); } catch { return; }
			var collapsed = new HashSet<int>(ranges.Where(r => !r.Visible).Select(r => r.StartPoint.Y));
			ranges = list.OfType<OutlineRange>().ToList();
			foreach (var r in ranges) if (collapsed.Contains(r.StartPoint.Y)) r.Visible = false;
			owner.RowsChanged();
		}

		internal void Shift(Point start, Point oldEnd, Point newEnd)
		{
			foreach (var r in ranges)
			{
				r.StartPoint = TextSource.TextSource.Shift(r.StartPoint, start, oldEnd, newEnd);
				r.EndPoint = TextSource.TextSource.Shift(r.EndPoint, start, oldEnd, newEnd);
			}
			ranges.RemoveAll(r => r.EndPoint.Y <= r.StartPoint.Y);
		}

		/// <summary>Reparses the text and applies the parser's ranges.</summary>
		public void OutlineText() => owner.Source.Reparse();
		public void UnOutlineText() { ranges.Clear(); owner.RowsChanged(); }

		internal OutlineRange StartingAt(int line) => ranges.Where(r => r.StartPoint.Y == line).OrderBy(r => r.Level).FirstOrDefault();
		internal OutlineRange CollapsedAt(int line) => ranges.FirstOrDefault(r => r.StartPoint.Y == line && !r.Visible);
		internal OutlineRange Innermost(int line) => ranges.Where(r => line >= r.StartPoint.Y && line <= r.EndPoint.Y).OrderByDescending(r => r.StartPoint.Y).FirstOrDefault();
		internal OutlineRange CollapsedBoxAt(int x, int y) => boxes.Where(kv => kv.Key.Visible == false && kv.Value.Contains(x, y) && ranges.Contains(kv.Key)).Select(kv => kv.Key).FirstOrDefault();

		void SetState(int line, bool visible)
		{
			bool changed = false;
			foreach (var r in ranges.Where(r => r.StartPoint.Y == line && r.Visible != visible)) { r.Visible = visible; changed = true; }
			if (changed) owner.RowsChanged();
		}
		public void Collapse(int line) => SetState(line, false);
		public void Expand(int line) => SetState(line, true);
		public bool IsCollapsed(int line) => ranges.Any(r => r.StartPoint.Y == line && !r.Visible);
		public bool IsExpanded(int line) => ranges.Any(r => r.StartPoint.Y == line && r.Visible);
		internal bool Toggle(int line)
		{
			var r = StartingAt(line);
			if (r == null) return false;
			SetState(line, !r.Visible);
			return true;
		}
		/// <summary>Expands every collapsed range that hides the line.</summary>
		public void EnsureExpanded(int line)
		{
			bool changed = false;
			foreach (var r in ranges.Where(r => !r.Visible && line > r.StartPoint.Y && line <= r.EndPoint.Y)) { r.Visible = true; changed = true; }
			if (changed) owner.RowsChanged();
		}
		public void FullCollapse() { foreach (var r in ranges) r.Visible = false; owner.RowsChanged(); }
		public void FullExpand() { foreach (var r in ranges) r.Visible = true; owner.RowsChanged(); }
		public bool IsVisible(Point p) => !ranges.Any(r => !r.Visible && p.Y > r.StartPoint.Y && p.Y <= r.EndPoint.Y);

		public int GetOutlineRanges(IList<IRange> list)
		{
			foreach (var r in ranges) list.Add(new OutlineRange(r.StartPoint, r.EndPoint, r.Level, r.Text) { Visible = r.Visible });
			return ranges.Count;
		}
		public void SetOutlineRanges(IList<IRange> list)
		{
			ranges = list.Select(r => r as OutlineRange ?? new OutlineRange(r.StartPoint, r.EndPoint, 0, "...")).Where(r => r.EndPoint.Y > r.StartPoint.Y).ToList();
			owner.RowsChanged();
		}
		/// <summary>A copy of the ranges with their collapsed state, to give to another view.</summary>
		public IList<IRange> SerializationInfo
		{
			get { var l = new List<IRange>(); GetOutlineRanges(l); return l; }
			set { if (value != null) SetOutlineRanges(value); }
		}
	}
}
