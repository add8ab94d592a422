// Stand-in for the QWhale editor's text source (written from how the project's files use it):
// the lines of a document, caret position, undo/redo, bookmarks, search, brace matching and the
// per-line colouring through the attached lexer. Several SyntaxEdit views can share one source.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using QWhale.Common;
using QWhale.Syntax;
using QWhale.Syntax.Lexer;

namespace QWhale.Editor.TextSource
{
	[Flags] public enum BracesOptions { None = 0, Highlight = 1, InArea = 2, Closed = 4 }
	[Flags] public enum IndentOptions { None = 0, AutoIndent = 1, SmartIndent = 2 }
	[Flags] public enum NavigateOptions { None = 0, VirtualWs = 1, Default = VirtualWs }
	public enum UpdateReason { Other, Insert, Delete }
	[Flags] public enum NotifyState { None = 0, PositionChanged = 1, Edit = 2, ModifiedChanged = 4, BookMarkChanged = 8, OutlineChanged = 16, SelectionChanged = 32, CenterLine = 32768, KeepOrigin = 262144 }
	/// <summary>Ranges: only inside the selection; EntireScope/FindAll: the whole scope, every match.</summary>
	[Flags] public enum SearchOptions { None = 0, MatchCase = 1, WholeWord = 2, UseRegex = 4, SearchBackward = 8, Ranges = 16, SearchHiddenText = 32, EntireScope = 1024, FindAll = 2048 }

	public interface INavigate { Point Position { get; set; } }

	public interface IBookMark
	{
		int Line { get; set; }
		int Pos { get; set; }
		int Index { get; set; }
		Point Position { get; }
	}

	public class BookMark : IBookMark
	{
		public int Line { get; set; }
		public int Pos { get; set; }
		public int Index { get; set; }
		public Point Position => new Point(Pos, Line);
	}

	/// <summary>The source's bookmarks, kept in line order; Index is the bookmark's number (int.MaxValue for unnumbered ones).</summary>
	public class BookMarks : IEnumerable<IBookMark>
	{
		readonly TextSource owner;
		internal readonly List<IBookMark> list = new List<IBookMark>();
		internal BookMarks(TextSource owner) { this.owner = owner; }
		public int Count => list.Count;
		public IBookMark this[int index] => list[index];
		public IEnumerator<IBookMark> GetEnumerator() => list.GetEnumerator();
		IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
		public IBookMark FindBookMark(int line) => list.FirstOrDefault(b => b.Line == line);
		public void SetBookMark(int line, int index) => SetBookMark(new Point(0, line), index);
		public void SetBookMark(Point position, int index)
		{
			if (index != int.MaxValue) list.RemoveAll(b => b.Index == index);
			if (FindBookMark(position.Y) == null)
				list.Add(new BookMark { Line = position.Y, Pos = position.X, Index = index });
			Changed();
		}
		public void ClearBookMark(int line) { list.RemoveAll(b => b.Line == line); Changed(); }
		/// <summary>Removes the mark on the caret's line, or sets one there.</summary>
		public void ToggleBookMark() => ToggleBookMark(owner.Position, int.MaxValue);
		public void ToggleBookMark(int index) => ToggleBookMark(owner.Position, index);
		public void ToggleBookMark(Point position, int index)
		{
			if (FindBookMark(position.Y) != null) ClearBookMark(position.Y); else SetBookMark(position, index);
		}
		public void ClearAllBookMarks() { list.Clear(); Changed(); }
		void Changed()
		{
			list.Sort((a, b) => a.Line.CompareTo(b.Line));
			owner.Notify(NotifyState.BookMarkChanged);
		}
	}

	/// <summary>The lines of a source. Reading past either end gives an empty line.</summary>
	public class TextStrings : IList<string>
	{
		readonly TextSource owner;
		internal readonly List<string> list = new List<string> { string.Empty };
		internal TextStrings(TextSource owner) { this.owner = owner; }
		public int Count => list.Count;
		public string this[int index]
		{
			get => index >= 0 && index < list.Count ? list[index] : string.Empty;
			set => owner.ReplaceLine(index, value ?? string.Empty);
		}
		/// <summary>Tab keys insert spaces up to the next tab stop.</summary>
		public bool UseSpaces { get; set; }
		public int[] TabStops { get; set; } = { 4 };
		internal int TabSize => TabStops != null && TabStops.Length > 0 && TabStops[0] > 0 ? TabStops[0] : 4;
		public string Text => string.Join("\r\n", list);
		public IEnumerator<string> GetEnumerator() => list.GetEnumerator();
		IEnumerator IEnumerable.GetEnumerator() => list.GetEnumerator();
		public int IndexOf(string item) => list.IndexOf(item);
		public bool Contains(string item) => list.Contains(item);
		public void CopyTo(string[] array, int index) => list.CopyTo(array, index);
		public bool IsReadOnly => true;
		void ICollection<string>.Add(string item) => throw new NotSupportedException();
		void ICollection<string>.Clear() => throw new NotSupportedException();
		bool ICollection<string>.Remove(string item) => throw new NotSupportedException();
		void IList<string>.Insert(int index, string item) => throw new NotSupportedException();
		void IList<string>.RemoveAt(int index) => throw new NotSupportedException();

		/// <summary>Display column of a character index, tabs expanded to the tab stops.</summary>
		internal int CharToColumn(int line, int ch)
		{
			string s = this[line]; int col = 0, ts = TabSize;
			for (int i = 0; i < ch; i++) col = i < s.Length && s[i] == '\t' ? (col / ts + 1) * ts : col + 1;
			return col;
		}
		internal int ColumnToChar(int line, int column)
		{
			string s = this[line]; int col = 0, ts = TabSize, i = 0;
			for (; i < s.Length; i++)
			{
				int next = s[i] == '\t' ? (col / ts + 1) * ts : col + 1;
				if (column < next) return column - col > (next - col) / 2 ? i + 1 : i;
				col = next;
			}
			return i + column - col;
		}
	}

	public class TextSource : Component, INavigate
	{
		internal class UndoOp { public bool Insert; public Point At; public string Text; public Point Caret; public int Group; }

		ILexer lexer;
		Point position;
		bool modified;
		int updateCount, undoUpdateCount, groupSeq, undoGroup, validColors;
		bool replaying;
		internal readonly List<UndoOp> undo = new List<UndoOp>(), redo = new List<UndoOp>();
		internal readonly List<byte> lineStates = new List<byte> { 0 };
		readonly List<short[]> colors = new List<short[]>();
		readonly List<int> states = new List<int>();
		internal readonly List<SyntaxEdit> edits = new List<SyntaxEdit>();
		internal bool typing, needsReparse;

		public TextSource() { Lines = new TextStrings(this); BookMarks = new BookMarks(this); }
		public TextSource(IContainer container) : this() { container?.Add(this); }

		public TextStrings Lines { get; }
		public BookMarks BookMarks { get; }
		public NotifyState State { get; set; }
		public char[] OpenBraces { get; set; } = { '(', '{', '[' };
		public char[] ClosingBraces { get; set; } = { ')', '}', ']' };
		public bool HighlightHyperText { get; set; }
		/// <summary>The view that has (or last had) the focus; Position is that view's caret.</summary>
		public SyntaxEdit ActiveEdit { get; set; }

		public ILexer Lexer
		{
			get => lexer;
			set
			{
				lexer = value;
				if (lexer is ISyntaxParser p) p.Strings = Lines;
				InvalidateColors(0);
				Reparse();
			}
		}

		public string Text
		{
			get => Lines.Text;
			set
			{
				Lines.list.Clear();
				Lines.list.AddRange(Regex.Split(value ?? string.Empty, "\r\n|\r|\n"));
				lineStates.Clear(); lineStates.AddRange(new byte[Lines.Count]);
				undo.Clear(); redo.Clear();
				BookMarks.list.Clear();
				position = Point.Empty;
				foreach (var e in edits) e.SourceReset();
				InvalidateColors(0);
				Modified = false;
				Reparse();
				Notify(NotifyState.Edit);
			}
		}

		public bool Modified
		{
			get => modified;
			set
			{
				if (!value) for (int i = 0; i < lineStates.Count; i++) if (lineStates[i] == 1) lineStates[i] = 2;
				if (modified == value) return;
				modified = value;
				Notify(NotifyState.ModifiedChanged);
			}
		}

		public Point Position
		{
			get => ActiveEdit != null ? ActiveEdit.Position : position;
			set { if (ActiveEdit != null) ActiveEdit.Position = value; else { position = Clamp(value); Notify(NotifyState.PositionChanged); } }
		}

		internal Point Clamp(Point p)
		{
			int y = Math.Max(0, Math.Min(p.Y, Lines.Count - 1));
			return new Point(Math.Max(0, Math.Min(p.X, Lines[y].Length)), y);
		}

		internal void Notify(NotifyState state)
		{
			State |= state;
			if (updateCount > 0) return;
			var s = State; State = NotifyState.None;
			foreach (var e in edits.ToArray()) e.SourceNotify(s);
		}

		public void BeginUpdate() => updateCount++;
		public void BeginUpdate(UpdateReason reason) => updateCount++;
		public void EndUpdate() { if (updateCount > 0 && --updateCount == 0 && State != NotifyState.None) Notify(NotifyState.None); }
		/// <summary>Edits between these calls are undone and redone as one step.</summary>
		public void BeginUndoUpdate() { if (undoUpdateCount++ == 0) undoGroup = ++groupSeq; }
		public void EndUndoUpdate() { if (undoUpdateCount > 0) undoUpdateCount--; }

		// ---- absolute positions: a line break counts as the two characters it is saved as ----
		public int TextPointToAbsolutePosition(Point p)
		{
			p = Clamp(p);
			int abs = 0;
			for (int i = 0; i < p.Y; i++) abs += Lines[i].Length + 2;
			return abs + p.X;
		}
		public int GetCharIndexFromPosition(Point p) => TextPointToAbsolutePosition(p);
		public Point AbsolutePositionToTextPoint(int abs)
		{
			int y = 0;
			while (y < Lines.Count - 1 && abs > Lines[y].Length + 1) { abs -= Lines[y].Length + 2; y++; }
			return new Point(Math.Max(0, Math.Min(abs, Lines[y].Length)), y);
		}
		public Point GetPositionFromCharIndex(int abs) => AbsolutePositionToTextPoint(abs);

		// ---- editing primitives: every change goes through these two, which keep undo, views, marks and colours in step ----
		internal Point InsertText(Point at, string text)
		{
			at = new Point(Math.Max(0, at.X), Math.Max(0, Math.Min(at.Y, Lines.Count - 1)));
			string line = Lines[at.Y];
			if (at.X > line.Length) line = line.PadRight(at.X);
			var parts = Regex.Split(text ?? string.Empty, "\r\n|\r|\n");
			string head = line.Substring(0, at.X), tail = line.Substring(at.X);
			Lines.list[at.Y] = head + parts[0];
			for (int i = 1; i < parts.Length; i++)
			{
				Lines.list.Insert(at.Y + i, parts[i]);
				lineStates.Insert(at.Y + i, 1);
			}
			var end = new Point(parts.Length == 1 ? at.X + parts[0].Length : parts[parts.Length - 1].Length, at.Y + parts.Length - 1);
			Lines.list[end.Y] += tail;
			lineStates[at.Y] = 1;
			Record(true, at, string.Join("\r\n", parts));
			Edited(at, at, end);
			return end;
		}

		internal string DeleteText(Point a, Point b)
		{
			a = Clamp(a); b = Clamp(b);
			if (b.Y < a.Y || (b.Y == a.Y && b.X < a.X)) { var t = a; a = b; b = t; }
			if (a == b) return string.Empty;
			string removed = GetText(a, b);
			Lines.list[a.Y] = Lines[a.Y].Substring(0, a.X) + Lines[b.Y].Substring(b.X);
			Lines.list.RemoveRange(a.Y + 1, b.Y - a.Y);
			lineStates.RemoveRange(a.Y + 1, b.Y - a.Y);
			lineStates[a.Y] = 1;
			BookMarks.list.RemoveAll(m => m.Line > a.Y && m.Line <= b.Y);
			Record(false, a, removed);
			Edited(a, b, a);
			return removed;
		}

		public string GetText(Point a, Point b)
		{
			if (a.Y == b.Y) return Lines[a.Y].Substring(Math.Min(a.X, Lines[a.Y].Length), Math.Max(0, Math.Min(b.X, Lines[a.Y].Length) - Math.Min(a.X, Lines[a.Y].Length)));
			var sb = new StringBuilder(Lines[a.Y].Substring(Math.Min(a.X, Lines[a.Y].Length)));
			for (int i = a.Y + 1; i < b.Y; i++) sb.Append("\r\n").Append(Lines[i]);
			return sb.Append("\r\n").Append(Lines[b.Y].Substring(0, Math.Min(b.X, Lines[b.Y].Length))).ToString();
		}

		/// <summary>Where a point ends up after the text between start and oldEnd became the text between start and newEnd.</summary>
		internal static Point Shift(Point p, Point start, Point oldEnd, Point newEnd)
		{
			if (p.Y < start.Y || (p.Y == start.Y && p.X < start.X)) return p;
			if (p.Y < oldEnd.Y || (p.Y == oldEnd.Y && p.X < oldEnd.X)) return oldEnd == start ? p : start;
			if (p.Y == oldEnd.Y) return new Point(newEnd.X + p.X - oldEnd.X, newEnd.Y);
			return new Point(p.X, p.Y + newEnd.Y - oldEnd.Y);
		}

		void Edited(Point start, Point oldEnd, Point newEnd)
		{
			foreach (var m in BookMarks.list)
				if (m.Line > oldEnd.Y || (m.Line == start.Y && start.X == 0 && oldEnd == start))
					m.Line += newEnd.Y - oldEnd.Y;
			position = Clamp(Shift(position, start, oldEnd, newEnd));
			InvalidateColors(start.Y);
			needsReparse = true;
			foreach (var e in edits) e.SourceEdited(start, oldEnd, newEnd);
			Modified = true;
			Notify(NotifyState.Edit);
		}

		void Record(bool insert, Point at, string text)
		{
			if (replaying) return;
			redo.Clear();
			var last = undo.Count > 0 ? undo[undo.Count - 1] : null;
			int group = undoUpdateCount > 0 ? undoGroup
				: typing && insert && last != null && last.Insert && last.Text.Length > 0 && !last.Text.Contains("\n") && text.Length == 1 && char.IsLetterOrDigit(text[0])
				  && last.At.Y == at.Y && last.At.X + last.Text.Length == at.X ? last.Group : ++groupSeq;
			undo.Add(new UndoOp { Insert = insert, At = at, Text = text, Caret = Position, Group = group });
		}

		public bool CanUndo => undo.Count > 0;
		public bool CanRedo => redo.Count > 0;
		public void Undo() => Replay(undo, redo, true);
		public void Redo() => Replay(redo, undo, false);

		void Replay(List<UndoOp> from, List<UndoOp> to, bool backwards)
		{
			if (from.Count == 0) return;
			int group = from[from.Count - 1].Group;
			var ops = new List<UndoOp>();
			while (from.Count > 0 && from[from.Count - 1].Group == group) { ops.Add(from[from.Count - 1]); from.RemoveAt(from.Count - 1); }
			replaying = true;
			BeginUpdate();
			try
			{
				Point caret = Position;
				foreach (var op in ops)
				{
					bool insert = op.Insert != backwards;
					if (insert) caret = InsertText(op.At, op.Text);
					else { DeleteText(op.At, EndOf(op.At, op.Text)); caret = op.At; }
					to.Add(op);
				}
				Position = backwards ? ops[ops.Count - 1].Caret : caret;
			}
			finally { replaying = false; EndUpdate(); }
		}

		static Point EndOf(Point at, string text)
		{
			var parts = Regex.Split(text, "\r\n|\r|\n");
			return parts.Length == 1 ? new Point(at.X + text.Length, at.Y) : new Point(parts[parts.Length - 1].Length, at.Y + parts.Length - 1);
		}

		// ---- editing at the caret ----
		public void Insert(string text) => InsertBlock(text);
		/// <summary>Inserts text (which may hold line breaks) at the caret and puts the caret after it.</summary>
		public void InsertBlock(string text) { var p = Position; Position = InsertText(p, text); }
		public void NewLine() => InsertBlock("\r\n");
		/// <summary>Opens a line below the caret's line (indented like it, unless the view's auto-indent is off) and moves the caret there.</summary>
		public void NewLineBelow()
		{
			var y = Position.Y; string s = Lines[y];
			string indent = ActiveEdit?.IndentOptions == IndentOptions.None ? "" : s.Substring(0, s.Length - s.TrimStart(' ', '\t').Length);
			Position = InsertText(new Point(s.Length, y), "\r\n" + indent);
		}
		public void NewLineAbove() { var y = Position.Y; InsertText(new Point(0, y), "\r\n"); Position = new Point(0, y); }
		/// <summary>Deletes len characters right of the caret (a line break counts as two, as in absolute positions).</summary>
		public void DeleteRight(int len)
		{
			var p = Position;
			DeleteText(p, AbsolutePositionToTextPoint(TextPointToAbsolutePosition(p) + len));
			Position = p;
		}
		public void DeleteLeft(int len)
		{
			var p = Position;
			var a = AbsolutePositionToTextPoint(Math.Max(0, TextPointToAbsolutePosition(p) - len));
			DeleteText(a, p);
			Position = a;
		}
		/// <summary>Deletes the text from (Left, Top) to (Right, Bottom).</summary>
		public void DeleteBlock(Rectangle rect)
		{
			var p = new Point(rect.Left, rect.Top);
			DeleteText(p, new Point(rect.Right, rect.Bottom));
			Position = p;
		}
		internal void ReplaceLine(int index, string text)
		{
			if (index < 0 || index >= Lines.Count) return;
			BeginUndoUpdate();
			DeleteText(new Point(0, index), new Point(Lines[index].Length, index));
			InsertText(new Point(0, index), text);
			EndUndoUpdate();
		}

		// ---- colouring: lexer states carried from line to line, cached until an edit above ----
		internal void InvalidateColors(int fromLine) { validColors = Math.Max(0, Math.Min(validColors, fromLine)); }

		/// <summary>Style index of every character of a line (none without a lexer).</summary>
		internal short[] GetColors(int line)
		{
			if (lexer == null || line < 0 || line >= Lines.Count) return null;
			while (colors.Count < Lines.Count) { colors.Add(null); states.Add(0); }
			for (int i = validColors; i <= line; i++)
			{
				short[] data = null;
				int state = i == 0 ? lexer.DefaultState : states[i];
				int next;
				try { next = lexer.ParseText(state, Lines[i], ref data); } catch { next = state; data = new short[Lines[i].Length]; }
				colors[i] = data;
				if (i + 1 < states.Count) states[i + 1] = next;
				validColors = i + 1;
			}
			return colors[line];
		}

		/// <summary>Has the attached parser rebuild its syntax tree, and the views their outlining.</summary>
		public void Reparse()
		{
			needsReparse = false;
			if (lexer is ISyntaxParser p)
			{
				try { p.Strings = Lines; p.ReparseText(); } catch { }
			}
			foreach (var e in edits) e.SourceReparsed();
		}

		// ---- search ----
		/// <summary>Adds every match of text (inside the given bounds, if any) to ranges; returns whether there was one.</summary>
		public bool FindAll(string text, SearchOptions options, Regex regex, IList<IRange> ranges, Point? from = null, Point? to = null)
		{
			if (string.IsNullOrEmpty(text)) return false;
			if ((options & SearchOptions.UseRegex) != 0 && regex == null)
				regex = new Regex(text, (options & SearchOptions.MatchCase) != 0 ? RegexOptions.None : RegexOptions.IgnoreCase);
			else if ((options & SearchOptions.UseRegex) == 0) regex = null;
			var cmp = (options & SearchOptions.MatchCase) != 0 ? StringComparison.Ordinal : StringComparison.OrdinalIgnoreCase;
			Point a = from ?? Point.Empty, b = to ?? new Point(Lines[Lines.Count - 1].Length, Lines.Count - 1);
			int found = 0;
			for (int y = a.Y; y <= b.Y && y < Lines.Count; y++)
			{
				string s = Lines[y];
				int lo = y == a.Y ? a.X : 0, hi = y == b.Y ? Math.Min(b.X, s.Length) : s.Length;
				for (int x = lo; x <= hi;)
				{
					int at, len;
					if (regex != null)
					{
						var m = regex.Match(s, x);
						if (!m.Success) break;
						at = m.Index; len = m.Length;
					}
					else { at = s.IndexOf(text, x, cmp); len = text.Length; }
					if (at < 0 || at + len > hi) break;
					bool whole = (options & SearchOptions.WholeWord) == 0
						|| ((at == 0 || !IsWordChar(s[at - 1])) && (at + len >= s.Length || !IsWordChar(s[at + len])));
					if (whole && len > 0) { ranges?.Add(new Range(new Point(at, y), new Point(at + len, y))); found++; }
					x = at + Math.Max(1, len);
				}
			}
			return found > 0;
		}
		internal static bool IsWordChar(char c) => char.IsLetterOrDigit(c) || c == '_';

		// ---- brace matching ----
		/// <summary>Finds the open brace that encloses position; position, len and braceIndex then describe it.</summary>
		public bool FindOpenBrace(ref Point position) { int len = 0, index = 0; return FindOpenBrace(ref position, ref len, ref index); }
		/// <summary>Finds the closing brace that encloses position; position, len and braceIndex then describe it.</summary>
		public bool FindClosingBrace(ref Point position) { int len = 0, index = 0; return FindClosingBrace(ref position, ref len, ref index); }
		internal bool FindOpen(ref Point position, out int len, out int braceIndex) { len = 0; braceIndex = 0; return FindOpenBrace(ref position, ref len, ref braceIndex); }
		internal bool FindClosing(ref Point position, out int len, out int braceIndex) { len = 0; braceIndex = 0; return FindClosingBrace(ref position, ref len, ref braceIndex); }

		protected virtual bool FindOpenBrace(ref Point position, ref int len, ref int braceIndex)
		{
			int depth = 0;
			for (int y = Math.Min(position.Y, Lines.Count - 1); y >= 0; y--)
			{
				string s = Lines[y];
				for (int x = (y == position.Y ? Math.Min(position.X, s.Length) : s.Length) - 1; x >= 0; x--)
				{
					if (Array.IndexOf(ClosingBraces, s[x]) >= 0) depth++;
					else if (Array.IndexOf(OpenBraces, s[x]) is int i && i >= 0 && depth-- == 0)
					{
						position = new Point(x, y); len = 1; braceIndex = i; return true;
					}
				}
			}
			return false;
		}

		protected virtual bool FindClosingBrace(ref Point position, ref int len, ref int braceIndex)
		{
			int depth = 0;
			for (int y = Math.Max(position.Y, 0); y < Lines.Count; y++)
			{
				string s = Lines[y];
				for (int x = y == position.Y ? Math.Max(position.X, 0) : 0; x < s.Length; x++)
				{
					if (Array.IndexOf(OpenBraces, s[x]) >= 0) depth++;
					else if (Array.IndexOf(ClosingBraces, s[x]) is int i && i >= 0 && depth-- == 0)
					{
						position = new Point(x, y); len = 1; braceIndex = i; return true;
					}
				}
			}
			return false;
		}
	}
}
