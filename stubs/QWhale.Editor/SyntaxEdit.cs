// Stand-in for the QWhale editor control (written from how the project's files use it): a
// custom-drawn WinForms control over a TextSource with caret, selection, keyboard and mouse editing,
// gutter (bookmarks, line numbers, change bars, outlining), colouring through the source's lexer,
// the CustomDraw event, brace highlighting and scrolling.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using QWhale.Common;
using QWhale.Editor.TextSource;
using QWhale.Syntax;
using QWhale.Syntax.Lexer;
using Source = QWhale.Editor.TextSource.TextSource;

namespace QWhale.Editor
{
	[ToolboxItem(true)]
	public partial class SyntaxEdit : Control
	{
		Source source;
		Point caret, anchor;
		int topRow, leftColumn;
		float charW;
		int lineH;
		bool overwrite, caretOn = true, dragging, lineDrag, hideCaret;
		internal List<int> rows = new List<int>();
		bool rowsDirty = true;
		readonly Dictionary<FontStyle, Font> fonts = new Dictionary<FontStyle, Font>();
		readonly VScrollBar vbar = new VScrollBar();
		readonly HScrollBar hbar = new HScrollBar();
		readonly Button vertButton = new Button { FlatStyle = FlatStyle.Flat, TabStop = false };
		readonly Timer blink = new Timer { Interval = 500 }, reparse = new Timer { Interval = 400 };
		readonly Painter painter;
		static readonly StringFormat Fmt = MakeFormat();
		static readonly Regex Url = new Regex(@"\b(https?|ftp)://[^\s""'<>()]+|\bwww\.[^\s""'<>()]+", RegexOptions.IgnoreCase);

		public SyntaxEdit()
		{
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw | ControlStyles.Selectable, true);
			BackColor = SystemColors.Window; ForeColor = SystemColors.WindowText;
			Font = new Font(FontFamily.GenericMonospace, 10f);
			Cursor = Cursors.IBeam;
			Gutter = new Gutter(this); Braces = new Braces(this); LineSeparator = new LineSeparator(this);
			Scrolling = new Scrolling(this); Pages = new Pages(this); HyperText = new HyperText(this);
			WhiteSpace = new WhiteSpace(this); EditMargin = new EditMargin(this); SyntaxPaint = new EditSyntaxPaint(this);
			DisplayLines = new DisplayLines(this); Selection = new Selection(this); Outlining = new Outlining(this);
			Printing = new Printing(this); KeyList = new KeyList();
			painter = new Painter(this);
			Source = new Source();
			vbar.Scroll += (s, e) => { topRow = e.NewValue; Invalidate(); };
			hbar.Scroll += (s, e) => { leftColumn = e.NewValue; Invalidate(); };
			vertButton.Click += (s, e) => ScrollButtonClick?.Invoke(this, EventArgs.Empty);
			Controls.Add(vbar); Controls.Add(hbar); Controls.Add(vertButton);
			blink.Tick += (s, e) => { caretOn = !caretOn; InvalidateCaret(); };
			reparse.Tick += (s, e) => { reparse.Stop(); if (Source.needsReparse) Source.Reparse(); };
			InitKeys();
			InitCompletion();
			LayoutScrollBars();
		}
		public SyntaxEdit(IContainer container) : this() { container?.Add(this); }

		static StringFormat MakeFormat()
		{
			var f = (StringFormat)StringFormat.GenericTypographic.Clone();
			f.FormatFlags |= StringFormatFlags.MeasureTrailingSpaces | StringFormatFlags.NoWrap;
			return f;
		}

		// ---- events ----
		public event CustomDrawEventHandler CustomDraw;
		public event EventHandler ScrollButtonClick;
		public event EventHandler ModifiedChanged;
		public event EventHandler SelectionChanged;
		public event NotifyEventHandler SourceStateChanged;
		public event PaintEventHandler PaintBackground;

		// ---- options ----
		public Gutter Gutter { get; }
		public Braces Braces { get; }
		public LineSeparator LineSeparator { get; }
		public Scrolling Scrolling { get; }
		public Pages Pages { get; }
		public HyperText HyperText { get; }
		public WhiteSpace WhiteSpace { get; }
		public EditMargin EditMargin { get; }
		public EditSyntaxPaint SyntaxPaint { get; }
		public DisplayLines DisplayLines { get; }
		public Selection Selection { get; }
		public Outlining Outlining { get; }
		public Printing Printing { get; }
		public KeyList KeyList { get; }
		public Color BorderColor { get; set; } = SystemColors.ControlDark;
		public EditBorderStyle BorderStyle { get; set; }
		public NavigateOptions NavigateOptions { get; set; } = NavigateOptions.Default;
		public IndentOptions IndentOptions { get; set; } = IndentOptions.AutoIndent;
		public bool SearchGlobal { get; set; }
		public bool UseDefaultMenu { get; set; }
		/// <summary>Kept for the preferences; lines are not wrapped.</summary>
		public bool WordWrap { get; set; }
		public bool HighlightCurrentBlock { get; set; }
		public bool HideCaret { get => hideCaret; set { hideCaret = value; InvalidateCaret(); } }
		public bool Overwrite { get => overwrite; set => overwrite = value; }
		int lineSpace;
		/// <summary>Extra pixels between lines.</summary>
		public int LineSpace { get => lineSpace; set { lineSpace = Math.Max(0, value); charW = 0; Invalidate(); } }

		// ---- source ----
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public Source Source
		{
			get => source;
			set
			{
				if (value == null || value == source) return;
				if (source != null)
				{
					source.edits.Remove(this);
					if (source.ActiveEdit == this) source.ActiveEdit = source.edits.FirstOrDefault();
				}
				source = value;
				source.edits.Add(this);
				if (source.ActiveEdit == null) source.ActiveEdit = this;
				SourceReset();
				if (source.needsReparse) source.Reparse(); else SourceReparsed();
			}
		}
		public ILexer Lexer { get => Source.Lexer; set => Source.Lexer = value; }
		public TextStrings Lines => Source.Lines;
		public bool Modified { get => Source.Modified; set => Source.Modified = value; }
		public override string Text { get => Source?.Text ?? string.Empty; set { if (Source != null) Source.Text = value; } }

		public Point Position { get => caret; set => MoveCaret(ClampCaret(value), false, true); }

		internal Point ClampCaret(Point p)
		{
			int y = Math.Max(0, Math.Min(p.Y, Lines.Count - 1));
			int max = (NavigateOptions & NavigateOptions.VirtualWs) != 0 ? int.MaxValue : Lines[y].Length;
			return new Point(Math.Max(0, Math.Min(p.X, max)), y);
		}

		/// <summary>Moves the caret (extending the selection or not), unfolds what hides it and scrolls it into view.</summary>
		internal void MoveCaret(Point p, bool extend, bool scroll)
		{
			var oldCaret = caret; var oldAnchor = anchor;
			caret = p;
			if (!extend) anchor = p;
			if (!Outlining.IsVisible(caret)) Outlining.EnsureExpanded(caret.Y);
			if (scroll) MakeVisible(caret);
			caretOn = true;
			if (caret != oldCaret || anchor != oldAnchor)
			{
				Invalidate();
				SelectionChanged?.Invoke(this, EventArgs.Empty);
				OnSourceStateChanged(new NotifyEventArgs(NotifyState.PositionChanged, caret.Y, caret.Y));
			}
		}

		internal Point SelStart => Less(anchor, caret) ? anchor : caret;
		internal Point SelEnd => Less(anchor, caret) ? caret : anchor;
		internal static bool Less(Point a, Point b) => a.Y < b.Y || (a.Y == b.Y && a.X < b.X);

		// ---- notifications from the source ----
		internal void SourceReset()
		{
			caret = anchor = Point.Empty; topRow = leftColumn = 0;
			Outlining.ranges.Clear();
			rowsDirty = true;
			LayoutScrollBars(); Invalidate();
		}

		internal void SourceEdited(Point start, Point oldEnd, Point newEnd)
		{
			caret = Source.Shift(caret, start, oldEnd, newEnd);
			anchor = Source.Shift(anchor, start, oldEnd, newEnd);
			Outlining.Shift(start, oldEnd, newEnd);
			rowsDirty = true;
			if (IsHandleCreated) { reparse.Stop(); reparse.Start(); }
			Invalidate();
		}

		internal void SourceReparsed()
		{
			Outlining.Update();
			Invalidate();
		}

		internal void SourceNotify(NotifyState state)
		{
			if ((state & NotifyState.ModifiedChanged) != 0) ModifiedChanged?.Invoke(this, EventArgs.Empty);
			if ((state & NotifyState.Edit) != 0) { LayoutScrollBars(); OnTextChanged(EventArgs.Empty); }
			Invalidate();
			OnSourceStateChanged(new NotifyEventArgs(state, caret.Y, caret.Y));
		}

		protected virtual void OnSourceStateChanged(NotifyEventArgs e) => SourceStateChanged?.Invoke(this, e);

		// ---- display rows: the text lines not hidden by collapsed ranges ----
		internal List<int> Rows { get { if (rowsDirty) BuildRows(); return rows; } }
		void BuildRows()
		{
			rowsDirty = false;
			rows.Clear();
			var hidden = new bool[Lines.Count];
			foreach (var r in Outlining.ranges)
				if (!r.Visible) for (int y = r.StartPoint.Y + 1; y <= r.EndPoint.Y && y < hidden.Length; y++) hidden[y] = true;
			for (int y = 0; y < hidden.Length; y++) if (!hidden[y]) rows.Add(y);
		}
		internal void RowsChanged() { rowsDirty = true; LayoutScrollBars(); Invalidate(); }
		internal int RowToLine(int row) { var r = Rows; return r.Count == 0 ? 0 : r[Math.Max(0, Math.Min(row, r.Count - 1))]; }
		internal int LineToRow(int line)
		{
			int i = Rows.BinarySearch(line);
			return i >= 0 ? i : Math.Max(0, ~i - 1);
		}

		internal int TopLine { get => RowToLine(topRow); set { topRow = LineToRow(value); LayoutScrollBars(); Invalidate(); } }
		internal int LeftColumn { get => leftColumn; set { leftColumn = Math.Max(0, value); LayoutScrollBars(); Invalidate(); } }

		// ---- metrics and coordinates ----
		void EnsureMetrics()
		{
			if (charW > 0) return;
			using (var bmp = new Bitmap(1, 1))
			using (var g = Graphics.FromImage(bmp))
				charW = Math.Max(1f, g.MeasureString(new string('M', 20), Font, PointF.Empty, Fmt).Width / 20f);
			lineH = Font.Height + lineSpace;
		}
		internal float CharWidth { get { EnsureMetrics(); return charW; } }
		internal int LineHeight { get { EnsureMetrics(); return lineH; } }
		protected override void OnFontChanged(EventArgs e)
		{
			charW = 0;
			foreach (var f in fonts.Values) f.Dispose();
			fonts.Clear();
			base.OnFontChanged(e);
			LayoutScrollBars();
		}
		internal Font StyleFont(FontStyle style)
		{
			if (style == Font.Style) return Font;
			if (!fonts.TryGetValue(style, out var f)) fonts[style] = f = new Font(Font, style);
			return f;
		}

		bool ShowBookmarks => (Gutter.Options & GutterOptions.ShowBookmarks) != 0;
		bool ShowNumbers => (Gutter.Options & GutterOptions.ShowLineNumbers) != 0;
		bool ShowChanges => (Gutter.Options & GutterOptions.ShowChangeBars) != 0;
		int BookmarkWidth => ShowBookmarks ? 16 : 0;
		int NumbersWidth => ShowNumbers ? (int)(Math.Max(3, Lines.Count.ToString().Length) * CharWidth) + 6 : 0;
		int ChangesWidth => ShowChanges ? 4 : 0;
		int OutlineWidth => Outlining.AllowOutlining ? Outlining.ImageSize + 8 : 0;
		internal int GutterWidth => BookmarkWidth + NumbersWidth + ChangesWidth + OutlineWidth;
		int TextLeft => GutterWidth + 3;
		Rectangle TextArea => new Rectangle(GutterWidth, 0, Math.Max(0, Width - GutterWidth - (vbar.Visible ? vbar.Width : 0)), Math.Max(0, Height - (hbar.Visible ? hbar.Height : 0)));
		internal int VisibleRows => Math.Max(1, TextArea.Height / LineHeight);
		int VisibleColumns => Math.Max(1, (int)((TextArea.Width - 3) / CharWidth));

		int ColumnX(int column) => TextLeft + (int)Math.Round((column - leftColumn) * CharWidth);
		internal Point TextToScreen(Point p) => new Point(ColumnX(Lines.CharToColumn(p.Y, p.X)), (LineToRow(p.Y) - topRow) * LineHeight);

		/// <summary>The text position nearest to a point of the control.</summary>
		public Point ScreenToText(int x, int y)
		{
			int row = Math.Max(0, topRow + (int)Math.Floor(y / (double)LineHeight));
			int line = RowToLine(row);
			int column = Math.Max(0, (int)Math.Round((x - TextLeft) / CharWidth) + leftColumn);
			int ch = Lines.ColumnToChar(line, column);
			return ClampCaret(new Point(ch, line));
		}
		public Point ScreenToText(Point p) => ScreenToText(p.X, p.Y);

		// ---- scrolling ----
		internal void LayoutScrollBars()
		{
			if (source == null) return;
			bool v = (Scrolling.Options & ScrollingOptions.VertScrollBar) != 0, h = (Scrolling.Options & ScrollingOptions.HorzScrollBar) != 0;
			bool b = v && (Scrolling.Options & ScrollingOptions.ShowScrollButtons) != 0 && Scrolling.VertButtons.Count > 0;
			int bh = b ? vbar.Width : 0;
			vbar.Visible = v; hbar.Visible = h; vertButton.Visible = b;
			vbar.SetBounds(Width - vbar.Width, bh, vbar.Width, Math.Max(0, Height - bh - (h ? hbar.Height : 0)));
			hbar.SetBounds(GutterWidth, Height - hbar.Height, Math.Max(0, Width - GutterWidth - (v ? vbar.Width : 0)), hbar.Height);
			if (b)
			{
				var sb = Scrolling.VertButtons[0];
				vertButton.SetBounds(Width - vbar.Width, 0, vbar.Width, bh);
				vertButton.Image = sb.Images != null && sb.ImageIndex >= 0 && sb.ImageIndex < sb.Images.Images.Count ? sb.Images.Images[sb.ImageIndex] : null;
				vertButton.Text = vertButton.Image == null ? "=" : "";
			}
			int count = Rows.Count;
			topRow = Math.Max(0, Math.Min(topRow, count - 1));
			vbar.Minimum = 0; vbar.LargeChange = VisibleRows; vbar.Maximum = Math.Max(0, count - 1 + VisibleRows - 1);
			vbar.Value = Math.Min(topRow, vbar.Maximum);
			int width = 0;
			foreach (var l in Lines) width = Math.Max(width, l.Length);
			hbar.Minimum = 0; hbar.LargeChange = VisibleColumns; hbar.Maximum = Math.Max(0, width + VisibleColumns);
			hbar.Value = Math.Min(leftColumn, hbar.Maximum);
		}
		protected override void OnResize(EventArgs e) { base.OnResize(e); LayoutScrollBars(); }

		/// <summary>Scrolls so the position is in view; centre puts its line in the middle of the view.</summary>
		public void MakeVisible(Point p, bool centre)
		{
			int row = LineToRow(Math.Max(0, Math.Min(p.Y, Lines.Count - 1)));
			if (centre && (row < topRow || row >= topRow + VisibleRows)) topRow = Math.Max(0, row - VisibleRows / 2);
			else if (row < topRow) topRow = row;
			else if (row >= topRow + VisibleRows) topRow = row - VisibleRows + 1;
			int col = Lines.CharToColumn(p.Y, p.X);
			if (col < leftColumn) leftColumn = Math.Max(0, col - 4);
			else if (col >= leftColumn + VisibleColumns) leftColumn = col - VisibleColumns + 4;
			LayoutScrollBars();
			Invalidate();
		}
		public void MakeVisible(Point p) => MakeVisible(p, false);
		public void ShowCaret(int x, int y) => MakeVisible(new Point(x, y), false);

		public void UpdateCaret() { caretOn = true; InvalidateCaret(); }
		public void CreateCaret() { caretOn = true; if (Focused) blink.Start(); InvalidateCaret(); }
		void InvalidateCaret()
		{
			if (!IsHandleCreated || charW <= 0) return;
			var p = TextToScreen(caret);
			Invalidate(new Rectangle(p.X - 2, p.Y, 5, LineHeight));
		}

		public void BeginUpdate() { Source.BeginUpdate(); SuspendLayout(); }
		public void EndUpdate() { Source.EndUpdate(); ResumeLayout(); Invalidate(); }

		public override void Refresh()
		{
			Source.InvalidateColors(0);
			base.Refresh();
		}

		// ---- hit testing ----
		/// <summary>Fills hit with the word, style and text position under a point of the control.</summary>
		public void GetHitTest(int x, int y, HitTestInfo hit)
		{
			var p = ScreenToText(x, y);
			GetHitTestAtTextPoint(p.X, p.Y, hit);
			hit.InGutter = x < GutterWidth;
		}
		public void GetHitTestAtTextPoint(Point p, HitTestInfo hit) => GetHitTestAtTextPoint(p.X, p.Y, hit);
		public void GetHitTestAtTextPoint(int x, int y, HitTestInfo hit)
		{
			hit.Pos = x; hit.Line = y; hit.Word = null; hit.Style = -1;
			string s = Lines[y];
			if (y < 0 || y >= Lines.Count || x < 0 || x >= s.Length) return;
			var colors = Source.GetColors(y);
			hit.Style = colors != null && x < colors.Length ? colors[x] : 0;
			Func<char, int> kind = c => Source.IsWordChar(c) ? 0 : char.IsWhiteSpace(c) ? 1 : 2;
			int k = kind(s[x]), a = x, b = x + 1;
			if (k != 2)
			{
				while (a > 0 && kind(s[a - 1]) == k) a--;
				while (b < s.Length && kind(s[b]) == k) b++;
			}
			hit.Word = s.Substring(a, b - a);
			hit.WordStart = a;
		}

		// ---- search ----
		/// <summary>Adds every match to ranges (only inside the selection with SearchOptions.Ranges); returns whether there was one.</summary>
		public bool Find(string text, SearchOptions options, Regex regex, IList<IRange> ranges)
		{
			if ((options & SearchOptions.Ranges) != 0 && SelStart != SelEnd)
				return Source.FindAll(text, options, regex, ranges, SelStart, SelEnd);
			return Source.FindAll(text, options, regex, ranges);
		}

		// ---- editing at the caret ----
		internal void DeleteSelection()
		{
			if (anchor == caret) return;
			var a = SelStart;
			Source.DeleteText(SelStart, SelEnd);
			MoveCaret(a, false, true);
		}
		internal void InsertAtCaret(string text)
		{
			DeleteSelection();
			MoveCaret(Source.InsertText(caret, text), false, true);
		}
		/// <summary>Inserts text (which may hold line breaks) at the caret and puts the caret after it.</summary>
		public void InsertBlock(string text) => InsertAtCaret(text);
		public void Undo() { Source.ActiveEdit = this; Source.Undo(); }
		public void Redo() { Source.ActiveEdit = this; Source.Redo(); }

		void TypeChar(char c)
		{
			Source.BeginUndoUpdate();
			try
			{
				if (anchor != caret) DeleteSelection();
				else if (overwrite && caret.X < Lines[caret.Y].Length) Source.DeleteText(caret, new Point(caret.X + 1, caret.Y));
			}
			finally { Source.EndUndoUpdate(); }
			Source.typing = true;
			try { MoveCaret(Source.InsertText(caret, c.ToString()), false, true); }
			finally { Source.typing = false; }
		}

		void NewLine()
		{
			string line = Lines[caret.Y];
			string indent = IndentOptions == IndentOptions.None ? "" : line.Substring(0, line.Length - line.TrimStart(' ', '\t').Length);
			if (indent.Length > caret.X) indent = indent.Substring(0, caret.X);
			Source.BeginUndoUpdate();
			InsertAtCaret("\r\n" + indent);
			Source.EndUndoUpdate();
		}

		void Backspace(bool word)
		{
			if (anchor != caret) { DeleteSelection(); return; }
			if (caret.X > Lines[caret.Y].Length) { MoveCaret(new Point(caret.X - 1, caret.Y), false, true); return; }
			Point a = caret.X > 0 ? new Point(word ? WordStart(caret) : caret.X - 1, caret.Y) : caret.Y > 0 ? new Point(Lines[caret.Y - 1].Length, caret.Y - 1) : caret;
			Source.DeleteText(a, caret);
			MoveCaret(a, false, true);
		}

		void DeleteForward(bool word)
		{
			if (anchor != caret) { DeleteSelection(); return; }
			string s = Lines[caret.Y];
			Point b = caret.X < s.Length ? new Point(word ? WordEnd(caret) : caret.X + 1, caret.Y) : caret.Y < Lines.Count - 1 ? new Point(0, caret.Y + 1) : caret;
			Source.DeleteText(caret, b);
			MoveCaret(ClampCaret(caret), false, true);
		}

		int WordStart(Point p)
		{
			string s = Lines[p.Y]; int x = Math.Min(p.X, s.Length);
			while (x > 0 && char.IsWhiteSpace(s[x - 1])) x--;
			bool w = x > 0 && Source.IsWordChar(s[x - 1]);
			while (x > 0 && !char.IsWhiteSpace(s[x - 1]) && Source.IsWordChar(s[x - 1]) == w) x--;
			return x;
		}
		int WordEnd(Point p)
		{
			string s = Lines[p.Y]; int x = p.X;
			bool w = x < s.Length && Source.IsWordChar(s[x]);
			while (x < s.Length && !char.IsWhiteSpace(s[x]) && Source.IsWordChar(s[x]) == w) x++;
			while (x < s.Length && char.IsWhiteSpace(s[x])) x++;
			return x;
		}

		/// <summary>Tab indents the selected lines (or inserts a tab); Shift+Tab removes one indent from them.</summary>
		void Indent(bool outdent)
		{
			string unit = Lines.UseSpaces ? new string(' ', Lines.TabSize) : "\t";
			if (anchor.Y == caret.Y && !outdent)
			{
				InsertAtCaret(Lines.UseSpaces ? new string(' ', Lines.TabSize - Lines.CharToColumn(caret.Y, caret.X) % Lines.TabSize) : "\t");
				return;
			}
			int first = SelStart.Y, last = SelEnd.X == 0 && SelEnd.Y > first ? SelEnd.Y - 1 : SelEnd.Y;
			Source.BeginUndoUpdate(); Source.BeginUpdate();
			try
			{
				for (int y = first; y <= last; y++)
				{
					if (!outdent) { if (Lines[y].Length > 0) Source.InsertText(new Point(0, y), unit); continue; }
					string s = Lines[y]; int n = 0;
					while (n < s.Length && n < Lines.TabSize && s[n] == ' ') n++;
					if (n == 0 && s.StartsWith("\t")) n = 1;
					if (n > 0) Source.DeleteText(new Point(0, y), new Point(n, y));
				}
				anchor = new Point(0, first); caret = new Point(0, Math.Min(last + 1, Lines.Count - 1));
				if (caret.Y == last) caret.X = Lines[last].Length;
			}
			finally { Source.EndUpdate(); Source.EndUndoUpdate(); }
			Invalidate();
		}

		// ---- keyboard ----
		void Nav(Keys k, Func<Point> target)
		{
			KeyList.Add(k, () => MoveCaret(target(), false, true));
			KeyList.Add(k | Keys.Shift, () => MoveCaret(target(), true, true));
		}

		void InitKeys()
		{
			Nav(Keys.Left, () => caret.X > 0 ? new Point(Math.Min(caret.X, Lines[caret.Y].Length + (VirtualWs ? caret.X : 0)) - 1, caret.Y) : caret.Y > 0 ? new Point(Lines[PrevLine(caret.Y)].Length, PrevLine(caret.Y)) : caret);
			Nav(Keys.Right, () => caret.X < Lines[caret.Y].Length || VirtualWs ? new Point(caret.X + 1, caret.Y) : caret.Y < Lines.Count - 1 ? new Point(0, NextLine(caret.Y)) : caret);
			Nav(Keys.Up, () => VerticalTarget(-1));
			Nav(Keys.Down, () => VerticalTarget(1));
			Nav(Keys.PageUp, () => { topRow = Math.Max(0, topRow - VisibleRows); return VerticalTarget(-VisibleRows); });
			Nav(Keys.PageDown, () => { topRow = Math.Max(0, Math.Min(Rows.Count - 1, topRow + VisibleRows)); return VerticalTarget(VisibleRows); });
			Nav(Keys.Home, () =>
			{
				string s = Lines[caret.Y]; int ind = s.Length - s.TrimStart(' ', '\t').Length;
				return new Point(caret.X == ind ? 0 : ind, caret.Y);
			});
			Nav(Keys.End, () => new Point(Lines[caret.Y].Length, caret.Y));
			Nav(Keys.Control | Keys.Home, () => Point.Empty);
			Nav(Keys.Control | Keys.End, () => new Point(Lines[Lines.Count - 1].Length, Lines.Count - 1));
			Nav(Keys.Control | Keys.Left, () => caret.X > 0 ? new Point(WordStart(caret), caret.Y) : caret.Y > 0 ? new Point(Lines[caret.Y - 1].Length, caret.Y - 1) : caret);
			Nav(Keys.Control | Keys.Right, () => caret.X < Lines[caret.Y].Length ? new Point(WordEnd(caret), caret.Y) : caret.Y < Lines.Count - 1 ? new Point(0, caret.Y + 1) : caret);
			KeyList.Add(Keys.Control | Keys.Up, () => { topRow = Math.Max(0, topRow - 1); LayoutScrollBars(); Invalidate(); });
			KeyList.Add(Keys.Control | Keys.Down, () => { topRow = Math.Min(Rows.Count - 1, topRow + 1); LayoutScrollBars(); Invalidate(); });
			KeyList.Add(Keys.Back, () => Backspace(false));
			KeyList.Add(Keys.Control | Keys.Back, () => Backspace(true));
			KeyList.Add(Keys.Delete, () => DeleteForward(false));
			KeyList.Add(Keys.Control | Keys.Delete, () => DeleteForward(true));
			KeyList.Add(Keys.Return, NewLine);
			KeyList.Add(Keys.Tab, () => Indent(false));
			KeyList.Add(Keys.Shift | Keys.Tab, () => Indent(true));
			KeyList.Add(Keys.Insert, () => overwrite = !overwrite);
			KeyList.Add(Keys.Control | Keys.Z, Undo);
			KeyList.Add(Keys.Control | Keys.Y, Redo);
			KeyList.Add(Keys.Control | Keys.Shift | Keys.Z, Redo);
			KeyList.Add(Keys.Control | Keys.C, () => Selection.Copy());
			KeyList.Add(Keys.Control | Keys.Insert, () => Selection.Copy());
			KeyList.Add(Keys.Control | Keys.X, () => Selection.Cut());
			KeyList.Add(Keys.Shift | Keys.Delete, () => Selection.Cut());
			KeyList.Add(Keys.Control | Keys.V, () => Selection.Paste());
			KeyList.Add(Keys.Shift | Keys.Insert, () => Selection.Paste());
			KeyList.Add(Keys.Control | Keys.A, () => Selection.SelectAll());
			KeyList.Add(Keys.Control | Keys.W, () => Selection.SelectWord());
		}

		bool VirtualWs => (NavigateOptions & NavigateOptions.VirtualWs) != 0;
		int PrevLine(int y) => RowToLine(LineToRow(y) - 1);
		int NextLine(int y) => RowToLine(LineToRow(y) + 1);
		int desiredColumn = -1;
		/// <summary>The position delta display rows away, in the column the vertical moves started from.</summary>
		Point VerticalTarget(int delta)
		{
			if (desiredColumn < 0) desiredColumn = Lines.CharToColumn(caret.Y, caret.X);
			int line = RowToLine(LineToRow(caret.Y) + delta);
			return ClampCaret(new Point(Lines.ColumnToChar(line, desiredColumn), line));
		}

		protected override bool IsInputKey(Keys keyData)
		{
			switch (keyData & Keys.KeyCode)
			{
				case Keys.Left: case Keys.Right: case Keys.Up: case Keys.Down: case Keys.Tab:
				case Keys.Home: case Keys.End: case Keys.PageUp: case Keys.PageDown: case Keys.Escape: case Keys.Return:
					return true;
			}
			return base.IsInputKey(keyData);
		}

		/// <summary>Every character is typed text here, never a menu mnemonic.</summary>
		protected override bool IsInputChar(char charCode) => true;

		/// <summary>Esc closes an open popup before the containers see the key.</summary>
		protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
		{
			if (keyData == Keys.Escape && (CodeCompletionBox.Visible || CodeCompletionHint.Visible) && CompletionKeyDown(keyData)) return true;
			return base.ProcessCmdKey(ref msg, keyData);
		}

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			if (e.Handled) return;
			if (CompletionKeyDown(e.KeyData)) { e.Handled = e.SuppressKeyPress = true; return; }
			if (KeyList.map.TryGetValue(e.KeyData, out var action))
			{
				var code = e.KeyCode;
				if (code != Keys.Up && code != Keys.Down && code != Keys.PageUp && code != Keys.PageDown) desiredColumn = -1;
				Source.ActiveEdit = this;
				action();
				e.Handled = e.SuppressKeyPress = true;
			}
		}

		protected override void OnKeyPress(KeyPressEventArgs e)
		{
			var openList = CodeCompletionBox.Visible ? CodeCompletionBox.Provider : null; // a list the handlers open on this key is not accepted by it
			base.OnKeyPress(e);
			if (e.Handled || e.KeyChar < ' ' || (ModifierKeys & (Keys.Control | Keys.Alt)) == Keys.Control) return;
			Source.ActiveEdit = this;
			desiredColumn = -1;
			if (openList != null && CodeCompletionBox.Visible && CodeCompletionBox.Provider == openList && !Source.IsWordChar(e.KeyChar))
			{
				CodeCompletionBox.Close(true, e.KeyChar);
				if (e.KeyChar == ' ') { e.Handled = true; return; }
			}
			TypeChar(e.KeyChar);
			e.Handled = true;
			CompletionCharTyped(e.KeyChar);
		}

		// ---- mouse ----
		protected override void OnMouseDown(MouseEventArgs e)
		{
			if (!Focused) Focus();
			Source.ActiveEdit = this;
			CloseCompletion();
			desiredColumn = -1;
			if (e.Button == MouseButtons.Left)
			{
				var p = ScreenToText(e.X, e.Y);
				if (e.X < GutterWidth)
				{
					if (Outlining.AllowOutlining && e.X >= GutterWidth - OutlineWidth && Outlining.Toggle(p.Y)) { }
					else if ((Gutter.Options & GutterOptions.LineSelect) != 0)
					{
						MoveCaret(new Point(0, p.Y), (ModifierKeys & Keys.Shift) != 0, false);
						MoveCaret(p.Y < Lines.Count - 1 ? new Point(0, NextLine(p.Y)) : new Point(Lines[p.Y].Length, p.Y), true, true);
						dragging = lineDrag = true;
					}
				}
				else if (e.Clicks == 2) { MoveCaret(p, false, false); Selection.SelectWord(); }
				else
				{
					var box = Outlining.CollapsedBoxAt(e.X, e.Y);
					if (box != null) { box.Visible = true; RowsChanged(); }
					else { MoveCaret(p, (ModifierKeys & Keys.Shift) != 0, true); dragging = true; lineDrag = false; }
				}
			}
			base.OnMouseDown(e);
		}
		protected override void OnMouseMove(MouseEventArgs e)
		{
			if (dragging && e.Button == MouseButtons.Left)
			{
				var p = ScreenToText(e.X, e.Y);
				if (lineDrag) p = new Point(0, Math.Min(Lines.Count - 1, p.Y + (Less(anchor, p) || anchor == p ? 1 : 0)));
				MoveCaret(p, true, true);
			}
			Cursor.Current = e.X < GutterWidth ? Cursors.Arrow : Cursor;
			base.OnMouseMove(e);
		}
		protected override void OnMouseUp(MouseEventArgs e) { dragging = false; base.OnMouseUp(e); }
		protected override void OnMouseWheel(MouseEventArgs e)
		{
			topRow = Math.Max(0, Math.Min(Rows.Count - 1, topRow - Math.Sign(e.Delta) * 3));
			LayoutScrollBars(); Invalidate();
			base.OnMouseWheel(e);
		}

		protected override void OnGotFocus(EventArgs e)
		{
			Source.ActiveEdit = this;
			caretOn = true; blink.Start();
			base.OnGotFocus(e);
			Invalidate();
		}
		protected override void OnLostFocus(EventArgs e)
		{
			blink.Stop();
			base.OnLostFocus(e);
			Invalidate();
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				blink.Dispose(); reparse.Dispose();
				if (source != null) { source.edits.Remove(this); if (source.ActiveEdit == this) source.ActiveEdit = source.edits.FirstOrDefault(); }
				DisposeCompletion();
				foreach (var f in fonts.Values) f.Dispose();
				fonts.Clear();
			}
			base.Dispose(disposing);
		}

		// ---- painting ----
		protected override void OnPaintBackground(PaintEventArgs e)
		{
			base.OnPaintBackground(e);
			PaintBackground?.Invoke(this, e);
		}

		internal void DrawTextAt(Graphics g, string text, Font font, Brush brush, float x, float y) => g.DrawString(text, font, brush, x, y, Fmt);

		Color StyleColor(ILexStyle st, Color fallback) => st == null || st.ForeColor.IsEmpty ? fallback : st.ForeColor;

		protected override void OnPaint(PaintEventArgs e)
		{
			var g = e.Graphics;
			EnsureMetrics();
			var area = TextArea;
			var styles = Lexer?.Scheme?.Styles;
			var parser = Lexer as ISyntaxParser;
			var braces = BracePair();
			Point s0 = SelStart, s1 = SelEnd;
			var block = HighlightCurrentBlock ? Outlining.Innermost(caret.Y) : null;
			g.SetClip(area);
			for (int row = topRow, r = 0; row < Rows.Count && r * lineH < area.Height; row++, r++)
			{
				int line = Rows[row], y = r * lineH;
				string s = Lines[line];
				var rowRect = new Rectangle(area.Left, y, area.Width, lineH);
				if ((LineSeparator.Options & SeparatorOptions.HighlightCurrentLine) != 0 && line == caret.Y && s0 == s1 && Focused)
					using (var b = new SolidBrush(LineSeparator.HighlightBackColor)) g.FillRectangle(b, rowRect);
				// selection background
				if (s0 != s1 && line >= s0.Y && line <= s1.Y)
				{
					int a = line == s0.Y ? ColumnX(Lines.CharToColumn(line, s0.X)) : TextLeft - 3;
					int b2 = line == s1.Y ? ColumnX(Lines.CharToColumn(line, s1.X)) : ColumnX(Lines.CharToColumn(line, s.Length)) + (int)charW;
					using (var b = new SolidBrush(Selection.BackColor)) g.FillRectangle(b, Math.Max(a, area.Left), y, Math.Max(0, b2 - Math.Max(a, area.Left)), lineH);
				}
				if (SyntaxPaint.DrawColumnsIndent) DrawIndentGuides(g, line, s, y);
				DrawLineText(g, line, row, s, y, styles, s0, s1);
				if (HyperText.HighlightHyperText)
					foreach (Match m in Url.Matches(s))
						using (var p = new Pen(HyperText.UrlColor))
							g.DrawLine(p, ColumnX(Lines.CharToColumn(line, m.Index)), y + lineH - 2, ColumnX(Lines.CharToColumn(line, m.Index + m.Length)), y + lineH - 2);
				foreach (var br in braces)
					if (br.at.Y == line) DrawBrace(g, br.at, br.len, s, y);
				var col = Outlining.CollapsedAt(line);
				if (col != null) DrawCollapsedBox(g, col, ColumnX(Lines.CharToColumn(line, s.Length)) + (int)charW, y);
				if ((LineSeparator.Options & SeparatorOptions.ContentDivider) != 0 && parser != null && SafeDivider(parser, line))
					using (var p = new Pen(LineSeparator.ContentDividerColor)) g.DrawLine(p, area.Left, y + lineH - 1, area.Right, y + lineH - 1);
			}
			// caret
			if (Focused && caretOn && !hideCaret && Rows.Count > 0)
			{
				var cp = TextToScreen(caret);
				if (cp.Y >= 0 && cp.Y < area.Height)
					using (var b = new SolidBrush(ForeColor)) g.FillRectangle(b, cp.X - 1, cp.Y, overwrite ? (int)charW : 2, lineH);
			}
			g.ResetClip();
			PaintGutter(g, block);
			if (vbar.Visible && hbar.Visible)
				using (var b = new SolidBrush(SystemColors.Control)) g.FillRectangle(b, vbar.Left, hbar.Top, vbar.Width, hbar.Height);
			base.OnPaint(e);
		}

		static bool SafeDivider(ISyntaxParser p, int line) { try { return p.IsContentDivider(line); } catch { return false; } }

		/// <summary>Draws one line as pieces of one style without inner whitespace boundaries, raising CustomDraw around each.</summary>
		void DrawLineText(Graphics g, int line, int row, string s, int y, IList<ILexStyle> styles, Point s0, Point s1)
		{
			var colors = Source.GetColors(line);
			for (int i = 0; i < s.Length;)
			{
				int st = colors != null && i < colors.Length ? colors[i] : 0;
				bool ws = char.IsWhiteSpace(s[i]);
				int j = i + 1;
				while (j < s.Length && (colors != null && j < colors.Length ? colors[j] : 0) == st && char.IsWhiteSpace(s[j]) == ws && s[j] != '\t' && s[i] != '\t') j++;
				int x0 = ColumnX(Lines.CharToColumn(line, i)), x1 = ColumnX(Lines.CharToColumn(line, j));
				if (x1 >= 0 && x0 <= Width)
				{
					var style = styles != null && st >= 0 && st < styles.Count ? styles[st] : null;
					bool selected = s0 != s1 && !Less(new Point(i, line), s0) && Less(new Point(i, line), s1);
					string text = s.Substring(i, j - i);
					painter.Graphics = g;
					painter.TextColor = painter.ForeColor = selected && !Selection.ForeColor.IsEmpty ? Selection.ForeColor : StyleColor(style, ForeColor);
					var back = style != null && style.BackColorEnabled && !selected ? style.BackColor : Color.Empty;
					painter.BackColor = back;
					painter.FontStyle = style?.FontStyle ?? FontStyle.Regular;
					var args = new CustomDrawEventArgs { DrawStage = DrawStage.Before, DrawState = DrawState.Text, Painter = painter, Rect = new Rectangle(x0, y, x1 - x0, lineH), DrawInfo = new DrawInfo { Char = i, Line = row, Text = text, Style = new TextStyleInfo { Data = st } } };
					CustomDraw?.Invoke(SyntaxPaint, args);
					if (!args.Handled)
					{
						if (!painter.BackColor.IsEmpty && painter.BackColor.A > 0) painter.FillRectangle(painter.BackColor, args.Rect);
						if (!ws) painter.DrawText(text, text.Length, args.Rect);
						else if (WhiteSpace.Visible)
							using (var b = new SolidBrush(WhiteSpace.SymbolColor))
								for (int k = i; k < j; k++) DrawTextAt(g, s[k] == '\t' ? "\u2192" : "\u00b7", Font, b, ColumnX(Lines.CharToColumn(line, k)), y);
					}
					args.DrawStage = DrawStage.After; args.Handled = false;
					CustomDraw?.Invoke(SyntaxPaint, args);
				}
				i = j;
			}
		}

		void DrawIndentGuides(Graphics g, int line, string s, int y)
		{
			int ind = Lines.CharToColumn(line, s.Length - s.TrimStart(' ', '\t').Length), ts = Lines.TabSize;
			using (var p = new Pen(SyntaxPaint.ColumnsIndentForeColor) { DashStyle = System.Drawing.Drawing2D.DashStyle.Dot })
				for (int c = ts; c < ind; c += ts) g.DrawLine(p, ColumnX(c), y, ColumnX(c), y + lineH);
		}

		/// <summary>The brace pair to highlight: the one next to the caret, or with InArea the one around it.</summary>
		List<(Point at, int len)> BracePair()
		{
			var result = new List<(Point, int)>();
			var opts = Braces.BracesOptions;
			if (opts == BracesOptions.None) return result;
			try
			{
				string s = Lines[caret.Y];
				Point a, b; int la, lb, ia, ib;
				if (caret.X > 0 && caret.X <= s.Length && Array.IndexOf(Source.ClosingBraces, s[caret.X - 1]) >= 0)
				{
					b = a = new Point(caret.X - 1, caret.Y); lb = 1; ib = Array.IndexOf(Source.ClosingBraces, s[caret.X - 1]);
					if (!Source.FindOpen(ref a, out la, out ia)) return result;
				}
				else if (caret.X < s.Length && Array.IndexOf(Source.OpenBraces, s[caret.X]) >= 0)
				{
					a = caret; la = 1; ia = Array.IndexOf(Source.OpenBraces, s[caret.X]);
					b = new Point(caret.X + 1, caret.Y);
					if (!Source.FindClosing(ref b, out lb, out ib)) return result;
				}
				else if ((opts & BracesOptions.InArea) != 0)
				{
					a = b = caret;
					if (!Source.FindOpen(ref a, out la, out ia) || !Source.FindClosing(ref b, out lb, out ib)) return result;
				}
				else return result;
				if ((opts & BracesOptions.Closed) != 0 && ia != ib) return result;
				result.Add((a, la)); result.Add((b, lb));
			}
			catch { }
			return result;
		}

		void DrawBrace(Graphics g, Point p, int len, string s, int y)
		{
			if (p.X < 0) { len += p.X; p.X = 0; }
			len = Math.Min(Math.Max(1, len), s.Length - p.X);
			if (len <= 0) return;
			int x0 = ColumnX(Lines.CharToColumn(p.Y, p.X));
			var r = new Rectangle(x0, y, ColumnX(Lines.CharToColumn(p.Y, p.X + len)) - x0, lineH);
			if (!Braces.BackColor.IsEmpty)
				using (var b = new SolidBrush(Braces.BackColor))
					if (Braces.UseRoundRect) using (var path = Painter.RoundRect(r, 5)) g.FillPath(b, path);
					else g.FillRectangle(b, r);
			using (var b = new SolidBrush(Braces.ForeColor.IsEmpty ? BackColor : Braces.ForeColor)) DrawTextAt(g, s.Substring(p.X, len), StyleFont(Braces.FontStyle), b, r.X, y);
		}

		void DrawCollapsedBox(Graphics g, OutlineRange r, int x, int y)
		{
			string t = r.DisplayText;
			int w = (int)(t.Length * charW) + 4;
			using (var p = new Pen(Outlining.OutlineColor)) g.DrawRectangle(p, x, y + 1, w, lineH - 3);
			using (var b = new SolidBrush(Outlining.OutlineColor)) DrawTextAt(g, t, Font, b, x + 2, y);
			Outlining.boxes[r] = new Rectangle(x, y, w, lineH);
		}

		void PaintGutter(Graphics g, OutlineRange block)
		{
			int gw = GutterWidth, h = TextArea.Height;
			if (gw == 0) return;
			using (var b = new SolidBrush(Gutter.BrushColor)) g.FillRectangle(b, 0, 0, gw, Height);
			int nx = BookmarkWidth, cx = nx + NumbersWidth, ox = cx + ChangesWidth;
			if (ShowNumbers && !Gutter.LineNumbersBackColor.IsEmpty)
				using (var b = new SolidBrush(Gutter.LineNumbersBackColor)) g.FillRectangle(b, nx, 0, NumbersWidth, h);
			using (var pen = new Pen(Gutter.PenColor)) g.DrawLine(pen, gw - 1, 0, gw - 1, h);
			var fmt = new StringFormat { Alignment = Gutter.LineNumbersAlignment, LineAlignment = StringAlignment.Near };
			using (var numBrush = new SolidBrush(Gutter.LineNumbersForeColor))
			using (var opPen = new Pen(Outlining.OutlineColor))
				for (int row = topRow, r = 0; row < Rows.Count && r * lineH < h; row++, r++)
				{
					int line = Rows[row], y = r * lineH;
					if (ShowBookmarks && Source.BookMarks.FindBookMark(line) != null)
						using (var b = new SolidBrush(Color.SteelBlue)) g.FillEllipse(b, 3, y + (lineH - 10) / 2, 10, 10);
					if (ShowNumbers) g.DrawString((line + 1).ToString(), Font, numBrush, new RectangleF(nx, y, NumbersWidth - 3, lineH), fmt);
					if (ShowChanges && line < Source.lineStates.Count && Source.lineStates[line] != 0)
						using (var b = new SolidBrush(Source.lineStates[line] == 1 ? Gutter.LineModificatorChangedColor : Gutter.LineModificatorSavedColor)) g.FillRectangle(b, cx, y, ChangesWidth - 1, lineH);
					if (OutlineWidth > 0) PaintOutlineCell(g, opPen, line, ox, y, block);
				}
		}

		void PaintOutlineCell(Graphics g, Pen pen, int line, int x, int y, OutlineRange block)
		{
			int size = Outlining.ImageSize, mid = x + OutlineWidth / 2;
			if (block != null && line >= block.StartPoint.Y && line <= block.EndPoint.Y)
				using (var b = new SolidBrush(Gutter.HighlightOutlineAreaColor)) g.FillRectangle(b, x, y, OutlineWidth - 1, lineH);
			var start = Outlining.StartingAt(line);
			bool inside = Outlining.ranges.Any(r => r.Visible && line > r.StartPoint.Y && line <= r.EndPoint.Y);
			bool ends = Outlining.ranges.Any(r => r.Visible && line == r.EndPoint.Y && line > r.StartPoint.Y);
			if (inside) g.DrawLine(pen, mid, y, mid, ends && start == null ? y + lineH / 2 : y + lineH);
			if (ends && start == null) g.DrawLine(pen, mid, y + lineH / 2, mid + size / 2, y + lineH / 2);
			if (start != null)
			{
				var box = new Rectangle(mid - size / 2, y + (lineH - size) / 2, size, size);
				using (var b = new SolidBrush(Gutter.OutlineImageBackColor.A == 0 ? BackColor : Gutter.OutlineImageBackColor)) g.FillRectangle(b, box);
				g.DrawRectangle(pen, box);
				g.DrawLine(pen, box.Left + 2, box.Top + size / 2, box.Right - 2, box.Top + size / 2);
				if (!start.Visible) g.DrawLine(pen, mid, box.Top + 2, mid, box.Bottom - 2);
				else g.DrawLine(pen, mid, box.Bottom, mid, y + lineH);
			}
		}
	}
}
