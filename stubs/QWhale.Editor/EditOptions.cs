// Stand-in for the QWhale editor's option objects, painter and event-argument types (written from
// how the project's files use them). Each option object belongs to one SyntaxEdit and repaints it
// when changed.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using QWhale.Common;
using QWhale.Editor.TextSource;

namespace QWhale.Editor
{
	[Flags] public enum GutterOptions { None = 0, ShowBookmarks = 1, ShowLineNumbers = 4, ShowChangeBars = 8, LineSelect = 16, ShowOutline = 64 }
	[Flags] public enum SeparatorOptions { None = 0, HighlightCurrentLine = 1, ContentDivider = 16 }
	[Flags] public enum ScrollingOptions { None = 0, VertScrollBar = 1, HorzScrollBar = 2, SmoothScroll = 4, ShowScrollButtons = 256 }
	[Flags] public enum SelectionOptions { None = 0, SelectLineOnDblClick = 256, WordSelect = 65536 }
	public enum RulerOptions { None = 0, ShowHorzRuler = 1 }
	public enum RulerUnits { Characters = 0, Inches, Millimeters }
	public enum DrawStage { Before = 0, After = 1 }
	/// <summary>What is being drawn: CustomDraw runs for each piece of text in the Text state.</summary>
	public enum DrawState { None = 0, Gutter = 1, Text = 2 }

	public static class EditConsts
	{
		public static int DefaultCollasedImageWidth = 12;
		public static Color DefaultHighlightBlockAreaColor = Color.Beige;
		public static Color DefaultHighlightBackColor = Color.Beige;
		public static Color DefaultHighlightOutlineAreaColor = Color.Lavender;
	}

	public abstract class EditOption
	{
		protected readonly SyntaxEdit Owner;
		protected EditOption(SyntaxEdit owner) { Owner = owner; }
		protected void Set<T>(ref T field, T value) { field = value; Owner?.Invalidate(); }
	}

	public class Gutter : EditOption
	{
		GutterOptions options = GutterOptions.ShowBookmarks | GutterOptions.ShowLineNumbers | GutterOptions.ShowChangeBars | GutterOptions.LineSelect;
		Color brush = SystemColors.Control, pen = SystemColors.ControlDark, numBack = Color.Empty, numFore = Color.Gray;
		internal Gutter(SyntaxEdit owner) : base(owner) { }
		public GutterOptions Options { get => options; set => Set(ref options, value); }
		public Color BrushColor { get => brush; set => Set(ref brush, value); }
		public Color PenColor { get => pen; set => Set(ref pen, value); }
		public Color LineNumbersBackColor { get => numBack; set => Set(ref numBack, value); }
		public Color LineNumbersForeColor { get => numFore; set => Set(ref numFore, value); }
		public StringAlignment LineNumbersAlignment { get; set; } = StringAlignment.Far;
		public Color LineModificatorChangedColor { get; set; } = Color.Gold;
		public Color LineModificatorSavedColor { get; set; } = Color.LimeGreen;
		public Color HighlightOutlineAreaColor { get; set; } = EditConsts.DefaultHighlightOutlineAreaColor;
		public Color OutlineImageBackColor { get; set; } = Color.Transparent;
	}

	public class Braces : EditOption
	{
		BracesOptions options = BracesOptions.Highlight;
		internal Braces(SyntaxEdit owner) : base(owner) { }
		public BracesOptions BracesOptions { get => options; set => Set(ref options, value); }
		public Color ForeColor { get; set; } = Color.Red;
		public Color BackColor { get; set; } = Color.Empty;
		public FontStyle FontStyle { get; set; } = FontStyle.Bold;
		public bool UseRoundRect { get; set; }
		public char[] OpenBraces { get => Owner.Source.OpenBraces; set => Owner.Source.OpenBraces = value; }
		public char[] ClosingBraces { get => Owner.Source.ClosingBraces; set => Owner.Source.ClosingBraces = value; }
	}

	public class LineSeparator : EditOption
	{
		SeparatorOptions options = SeparatorOptions.None;
		internal LineSeparator(SyntaxEdit owner) : base(owner) { }
		public SeparatorOptions Options { get => options; set => Set(ref options, value); }
		public Color ContentDividerColor { get; set; } = Color.Silver;
		public Color HighlightBackColor { get; set; } = EditConsts.DefaultHighlightBackColor;
		public Color LineColor { get; set; } = Color.Empty;
	}

	public class Scrolling : EditOption
	{
		ScrollingOptions options = ScrollingOptions.VertScrollBar | ScrollingOptions.HorzScrollBar;
		internal Scrolling(SyntaxEdit owner) : base(owner) { VertButtons = new ScrollingButtons(owner); }
		public ScrollingOptions Options { get => options; set { options = value; Owner.LayoutScrollBars(); } }
		/// <summary>First visible line (a text line) and first visible column.</summary>
		public int WindowOriginY { get => Owner.TopLine; set => Owner.TopLine = value; }
		public int WindowOriginX { get => Owner.LeftColumn; set => Owner.LeftColumn = value; }
		/// <summary>Buttons shown above the vertical scroll bar; a click raises ScrollButtonClick.</summary>
		public ScrollingButtons VertButtons { get; }
	}

	public class ScrollingButtons : System.Collections.ObjectModel.Collection<ScrollingButton>
	{
		readonly SyntaxEdit owner;
		internal ScrollingButtons(SyntaxEdit owner) { this.owner = owner; }
		protected override void InsertItem(int index, ScrollingButton item) { base.InsertItem(index, item); owner.LayoutScrollBars(); }
	}

	public class ScrollingButton
	{
		public bool AllowCheck { get; set; }
		public bool Checked { get; set; }
		public string Description { get; set; }
		public ImageList Images { get; set; }
		public int ImageIndex { get; set; } = -1;
		public EditBorderStyle BorderStyle { get; set; }
	}

	public class Pages : EditOption
	{
		internal Pages(SyntaxEdit owner) : base(owner) { }
		public bool ApplyRulerToAllPages { get; set; }
		public Color BackColor { get; set; } = SystemColors.Control;
		public RulerOptions RulerOptions { get; set; }
		public RulerUnits RulerUnits { get; set; }
	}

	public class HyperText : EditOption
	{
		bool highlight;
		internal HyperText(SyntaxEdit owner) : base(owner) { }
		/// <summary>Underlines web addresses in UrlColor.</summary>
		public bool HighlightHyperText { get => highlight || Owner.Source.HighlightHyperText; set => Set(ref highlight, value); }
		public Color UrlColor { get; set; } = Color.Blue;
	}

	public class WhiteSpace : EditOption
	{
		bool visible;
		internal WhiteSpace(SyntaxEdit owner) : base(owner) { }
		public bool Visible { get => visible; set => Set(ref visible, value); }
		public Color SymbolColor { get; set; } = Color.Silver;
	}

	public class EditMargin : EditOption
	{
		internal EditMargin(SyntaxEdit owner) : base(owner) { }
		public bool ShowHints { get; set; }
		public bool Visible { get; set; }
		public int Position { get; set; } = 80;
	}

	/// <summary>Paint settings of a view; it is the sender of the view's CustomDraw event.</summary>
	public class EditSyntaxPaint : EditOption
	{
		bool columnsIndent;
		internal EditSyntaxPaint(SyntaxEdit owner) : base(owner) { }
		public new SyntaxEdit Owner => base.Owner;
		/// <summary>Draws dotted guides at the tab stops inside each line's indentation.</summary>
		public bool DrawColumnsIndent { get => columnsIndent; set => Set(ref columnsIndent, value); }
		public Color ColumnsIndentForeColor { get; set; } = Color.Silver;
		public bool SyntaxErrorsHints { get; set; } = true;
	}

	/// <summary>Maps display rows (what is left when collapsed ranges hide lines) to text lines.</summary>
	public class DisplayLines : EditOption
	{
		internal DisplayLines(SyntaxEdit owner) : base(owner) { }
		public int Count => Owner.Rows.Count;
		public Point DisplayPointToPoint(int x, int y) => new Point(x, Owner.RowToLine(y));
		public Point PointToDisplayPoint(int x, int y) => new Point(x, Owner.LineToRow(y));
	}

	/// <summary>The view's key bindings; Remove drops every binding of a key, whatever the modifiers.</summary>
	public class KeyList
	{
		internal readonly Dictionary<Keys, Action> map = new Dictionary<Keys, Action>();
		public void Add(Keys keys, Action action) => map[keys] = action;
		public void Remove(Keys key)
		{
			foreach (var k in new List<Keys>(map.Keys))
				if (k == key || (k & Keys.KeyCode) == key) map.Remove(k);
		}
		public void Clear() => map.Clear();
		public int Count => map.Count;
	}

	public class HitTestInfo
	{
		/// <summary>The word (or the single symbol) under the point; Nothing past the end of the line.</summary>
		public string Word;
		/// <summary>Lexer style of the character under the point, -1 when not on text.</summary>
		public int Style = -1;
		public int Pos;
		public int Line;
		public bool InGutter;
		internal int WordStart;
		public Point Position => new Point(Pos, Line);
	}

	public class NotifyEventArgs : EventArgs
	{
		public NotifyEventArgs(NotifyState state, int firstChanged, int lastChanged) { State = state; FirstChanged = firstChanged; LastChanged = lastChanged; }
		public NotifyState State { get; }
		public int FirstChanged { get; }
		public int LastChanged { get; }
	}
	public delegate void NotifyEventHandler(object sender, NotifyEventArgs e);

	public class TextStyleInfo { public int Data; }

	/// <summary>What the text piece being drawn is: its display position, text and lexer style.</summary>
	public class DrawInfo
	{
		public int Char;
		public int Line;
		public string Text = string.Empty;
		public TextStyleInfo Style = new TextStyleInfo();
	}

	public class CustomDrawEventArgs : EventArgs
	{
		public DrawStage DrawStage { get; internal set; }
		public DrawState DrawState { get; internal set; }
		public Rectangle Rect { get; set; }
		public Painter Painter { get; internal set; }
		public DrawInfo DrawInfo { get; internal set; }
		public bool Handled { get; set; }
	}
	public delegate void CustomDrawEventHandler(object sender, CustomDrawEventArgs e);

	/// <summary>Draws on the view with its current colours and font style; the view sets them for each piece of text.</summary>
	public class Painter
	{
		readonly SyntaxEdit owner;
		internal Graphics Graphics;
		internal Painter(SyntaxEdit owner) { this.owner = owner; }
		public Color TextColor { get; set; }
		public Color ForeColor { get; set; }
		public Color BackColor { get; set; }
		public FontStyle FontStyle { get; set; }
		public Font Font => owner.StyleFont(FontStyle);
		public void DrawText(string text, int len, Rectangle rect)
		{
			if (string.IsNullOrEmpty(text)) return;
			using (var b = new SolidBrush(TextColor)) owner.DrawTextAt(Graphics, text.Substring(0, Math.Min(len, text.Length)), Font, b, rect.X, rect.Y);
		}
		public void FillRectangle(Color color, Rectangle rect) { using (var b = new SolidBrush(color)) Graphics.FillRectangle(b, rect); }
		public void FillRectangle(Rectangle rect) => FillRectangle(BackColor, rect);
		public void DrawRectangle(int left, int top, int right, int bottom) { using (var p = new Pen(ForeColor)) Graphics.DrawRectangle(p, left, top, right - left, bottom - top); }
		public void DrawLine(int x1, int y1, int x2, int y2) { using (var p = new Pen(ForeColor)) Graphics.DrawLine(p, x1, y1, x2, y2); }
		public void DrawRoundRectangle(int left, int top, int right, int bottom, int w, int h)
		{
			using (var p = new Pen(ForeColor)) using (var path = RoundRect(Rectangle.FromLTRB(left, top, right, bottom), w)) Graphics.DrawPath(p, path);
		}
		/// <summary>A wavy underline along the bottom of rect.</summary>
		public void DrawWave(Rectangle rect, Color color)
		{
			if (rect.Width < 2) return;
			var pts = new List<Point>();
			int y = rect.Bottom - 2;
			for (int x = rect.Left, i = 0; x <= rect.Right; x += 2, i++) pts.Add(new Point(x, i % 2 == 0 ? y : y - 2));
			using (var p = new Pen(color)) if (pts.Count > 1) Graphics.DrawLines(p, pts.ToArray());
		}
		internal static GraphicsPath RoundRect(Rectangle r, int radius)
		{
			var path = new GraphicsPath();
			int d = Math.Max(1, Math.Min(radius, Math.Min(r.Width, r.Height)));
			path.AddArc(r.X, r.Y, d, d, 180, 90);
			path.AddArc(r.Right - d, r.Y, d, d, 270, 90);
			path.AddArc(r.Right - d, r.Bottom - d, d, d, 0, 90);
			path.AddArc(r.X, r.Bottom - d, d, d, 90, 90);
			path.CloseFigure();
			return path;
		}
	}
}
