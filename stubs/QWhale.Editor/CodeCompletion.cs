// Stand-in for the QWhale editor's code-completion popups (written from how the project's files use
// them): the member list (CodeCompletionBox) and the parameter / quick-info hint (CodeCompletionHint),
// both showing what a NeedCodeCompletion handler puts in the event's provider.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using QWhale.Syntax;
using QWhale.Syntax.CodeCompletion;

namespace QWhale.Editor
{
	public partial class SyntaxEdit
	{
		public CodeCompletionBox CodeCompletionBox { get; private set; }
		public CodeCompletionHint CodeCompletionHint { get; private set; }
		/// <summary>Typed characters that ask for completion when the parser lists them too.</summary>
		public char[] CodeCompletionChars { get; set; }
		public event CodeCompletionEvent NeedCodeCompletion;

		void InitCompletion() { CodeCompletionBox = new CodeCompletionBox(this); CodeCompletionHint = new CodeCompletionHint(this); }
		void DisposeCompletion() { CodeCompletionBox.FindForm()?.Dispose(); CodeCompletionHint.Form.Dispose(); }
		void CloseCompletion() { if (CodeCompletionBox.Visible) CodeCompletionBox.Close(false); }

		/// <summary>Asks the NeedCodeCompletion handlers for a member list and shows it.</summary>
		public void ListMembers() => RequestCompletion(CodeCompletionType.ListMembers);
		/// <summary>Asks the NeedCodeCompletion handlers for a parameter hint and shows it.</summary>
		public void ParameterInfo() => RequestCompletion(CodeCompletionType.ParameterInfo);

		void RequestCompletion(CodeCompletionType type)
		{
			var e = new CodeCompletionArgs { CompletionType = type, StartPosition = caret, DisplayPosition = caret };
			NeedCodeCompletion?.Invoke(this, e);
			if (e.Handled || !e.NeedShow || e.Provider == null) return;
			if (e.CompletionType == CodeCompletionType.ListMembers) CodeCompletionBox.Show(e);
			else CodeCompletionHint.Show(e.Provider, e.StartPosition, e.DisplayPosition);
		}

		void CompletionCharTyped(char c)
		{
			if (CodeCompletionBox.Visible) { CodeCompletionBox.Follow(); return; }
			if (CodeCompletionChars != null && Array.IndexOf(CodeCompletionChars, c) >= 0
				&& Lexer is ISyntaxParser p && p.CodeCompletionChars != null && Array.IndexOf(p.CodeCompletionChars, c) >= 0)
				RequestCompletion(c == '(' ? CodeCompletionType.ParameterInfo : CodeCompletionType.ListMembers);
		}

		bool CompletionKeyDown(Keys keys)
		{
			if (CodeCompletionBox.Visible) return CodeCompletionBox.HandleKey(keys);
			if (!CodeCompletionHint.Visible) return false;
			if (keys == Keys.Escape) { CodeCompletionHint.Close(false); return true; }
			if ((keys == Keys.Up || keys == Keys.Down) && CodeCompletionHint.Provider != null && CodeCompletionHint.Provider.Count > 1)
			{
				CodeCompletionHint.PopupControl.SelectedIndex += keys == Keys.Up ? -1 : 1;
				return true;
			}
			return false;
		}

		internal Point ScreenPointOf(Point textPoint)
		{
			var p = TextToScreen(textPoint);
			return PointToScreen(new Point(p.X, p.Y + LineHeight));
		}
	}

	/// <summary>A borderless window that shows without taking the focus from the editor.</summary>
	class PopupForm : Form
	{
		public PopupForm()
		{
			FormBorderStyle = FormBorderStyle.None; ShowInTaskbar = false; StartPosition = FormStartPosition.Manual;
			TopMost = true; KeyPreview = false;
		}
		protected override bool ShowWithoutActivation => true;
		internal void ShowAt(Control owner, Point screen)
		{
			var wa = Screen.FromPoint(screen).WorkingArea;
			Location = new Point(Math.Max(wa.Left, Math.Min(screen.X, wa.Right - Width)), screen.Y + Height > wa.Bottom ? Math.Max(wa.Top, screen.Y - Height - 20) : screen.Y);
			if (!Visible) Show(owner.FindForm());
			owner.Focus();
		}
	}

	/// <summary>The member list: typing filters it, Enter/Tab/double-click insert the chosen member, Esc closes it.</summary>
	public class CodeCompletionBox : UserControl
	{
		readonly SyntaxEdit owner;
		readonly ListBox list = new ListBox { Dock = DockStyle.Fill, DrawMode = DrawMode.OwnerDrawFixed, IntegralHeight = false, BorderStyle = BorderStyle.FixedSingle };
		readonly PopupForm form = new PopupForm();
		readonly List<int> shown = new List<int>();

		public CodeCompletionBox(SyntaxEdit owner)
		{
			this.owner = owner;
			Dock = DockStyle.Fill;
			Controls.Add(list);
			form.Controls.Add(this);
			form.Size = new Size(260, 180);
			CompletionHint = new CodeCompletionHint(owner);
			list.DrawItem += DrawItem;
			list.DoubleClick += (s, e) => Close(true, '\0');
			list.SelectedIndexChanged += (s, e) => ShowDescription();
		}

		public ICodeCompletionProvider Provider { get; set; }
		public ImageList Images { get; set; }
		/// <summary>Kept as a setting: the popup always sizes itself to its members.</summary>
		public override bool AutoSize { get; set; }
		public Point StartPos { get; set; }
		/// <summary>With Filtered, typing hides the members that do not start with the typed text.</summary>
		public bool Filtered { get; set; }
		/// <summary>The hint that shows the chosen member's description.</summary>
		public CodeCompletionHint CompletionHint { get; }
		public new bool Visible => form.Visible;
		public bool IsVisible => form.Visible;
		public int SelectedIndex => list.SelectedIndex >= 0 && list.SelectedIndex < shown.Count ? shown[list.SelectedIndex] : -1;

		public void ResetContent() { list.Items.Clear(); shown.Clear(); }
		public void ClearColumns() => ResetContent();

		internal void Show(CodeCompletionArgs e)
		{
			Provider = e.Provider;
			StartPos = e.StartPosition;
			if (Provider.Count == 0) return;
			list.Font = Font;
			list.ItemHeight = Math.Max(Font.Height, Images?.ImageSize.Height ?? 0) + 2;
			Fill(string.Empty);
			int width = 120;
			using (var g = CreateGraphics())
				for (int i = 0; i < Provider.Count; i++) width = Math.Max(width, (int)g.MeasureString(Row(i), Font).Width + (Images?.ImageSize.Width ?? 0) + 30);
			form.ClientSize = new Size(Math.Min(width, 500), Math.Min(12, Provider.Count) * list.ItemHeight + 8);
			form.ShowAt(owner, owner.ScreenPointOf(e.DisplayPosition));
			if (owner.Position.X >= StartPos.X) Follow(); else list.SelectedIndex = 0; // asked for from a key press, the key's char lands after
		}

		string Row(int i) => HtmlText.Strip(Provider.GetColumnText(i, 0) + Provider.GetColumnText(i, 3) + " " + Provider.GetColumnText(i, 1) + " " + Provider.GetColumnText(i, 2)).Trim();

		void Fill(string prefix)
		{
			list.BeginUpdate();
			list.Items.Clear(); shown.Clear();
			for (int i = 0; i < Provider.Count; i++)
				if (!Filtered || Text0(i).StartsWith(prefix, StringComparison.OrdinalIgnoreCase)) { shown.Add(i); list.Items.Add(Row(i)); }
			list.EndUpdate();
		}
		string Text0(int i) => HtmlText.Strip(Provider.GetColumnText(i, 0) ?? "");

		/// <summary>Keeps the list in step with the text typed since StartPos; closes it when the caret leaves.</summary>
		internal void Follow()
		{
			var c = owner.Position;
			if (c.Y != StartPos.Y || c.X < StartPos.X || Provider == null) { Close(false); return; }
			string line = owner.Lines[c.Y];
			string prefix = line.Substring(Math.Min(StartPos.X, line.Length), Math.Max(0, Math.Min(c.X, line.Length) - Math.Min(StartPos.X, line.Length)));
			if (Filtered) Fill(prefix);
			int best = -1;
			for (int k = 0; k < shown.Count && best < 0; k++) if (Text0(shown[k]).StartsWith(prefix, StringComparison.OrdinalIgnoreCase)) best = k;
			if (best < 0 && prefix.Length == 0 && shown.Count > 0) best = 0;
			if (best >= 0) list.SelectedIndex = best; else list.ClearSelected();
		}

		internal bool HandleKey(Keys keys)
		{
			int n = list.Items.Count, i = list.SelectedIndex, page = Math.Max(1, list.ClientSize.Height / list.ItemHeight);
			switch (keys)
			{
				case Keys.Up: i--; break;
				case Keys.Down: i++; break;
				case Keys.PageUp: i -= page; break;
				case Keys.PageDown: i += page; break;
				case Keys.Return: Close(true, '\r'); return true;
				case Keys.Tab: Close(true, '\t'); return true;
				case Keys.Escape: Close(false); return true;
				default: return false;
			}
			if (n > 0) list.SelectedIndex = Math.Max(0, Math.Min(n - 1, i));
			return true;
		}

		void ShowDescription()
		{
			int i = SelectedIndex;
			if (i < 0 || Provider == null || !Provider.ShowDescriptions) { CompletionHint.Close(false); return; }
			string d = Provider.GetDescription(i);
			if (string.IsNullOrEmpty(d)) { CompletionHint.Close(false); return; }
			CompletionHint.ShowText(d, new Point(form.Right + 2, form.Top), true); // member descriptions come marked up
		}

		public void Close(bool accept) => Close(accept, '\0');

		/// <summary>Hides the list and tells the provider; an accepted member that the handlers leave accepted replaces the typed text.</summary>
		internal void Close(bool accept, char keyChar)
		{
			if (!form.Visible) return;
			int i = SelectedIndex;
			accept &= i >= 0;
			string text = accept ? (Provider[i]?.Name ?? Text0(i)) : string.Empty;
			if (string.IsNullOrEmpty(text) && accept) text = Text0(i);
			form.Hide(); CompletionHint.Close(false);
			var e = new ClosingEventArgs(Provider, keyChar, text, StartPos, accept);
			Provider?.OnClosePopup(e);
			if (e.Accepted && accept)
			{
				var c = owner.Position;
				owner.Source.BeginUndoUpdate();
				if (c.Y == StartPos.Y && c.X >= StartPos.X) owner.Source.DeleteText(StartPos, c);
				owner.Position = StartPos;
				owner.InsertBlock(text);
				owner.Source.EndUndoUpdate();
			}
		}

		void DrawItem(object sender, DrawItemEventArgs e)
		{
			e.DrawBackground();
			if (e.Index < 0 || e.Index >= shown.Count || Provider == null) return;
			int i = shown[e.Index], x = e.Bounds.X + 2;
			int img = Provider[i]?.ImageIndex ?? -1;
			if (Images != null)
			{
				if (img >= 0 && img < Images.Images.Count) e.Graphics.DrawImage(Images.Images[img], x, e.Bounds.Y + 1);
				x += Images.ImageSize.Width + 4;
			}
			using (var b = new SolidBrush(e.ForeColor)) e.Graphics.DrawString((string)list.Items[e.Index], e.Font, b, x, e.Bounds.Y + 1);
		}
	}

	/// <summary>The control inside the hint popup: the chosen overload of the provider (or a plain text), with an "n of m" counter.</summary>
	public class CompletionHint : Control
	{
		readonly CodeCompletionHint hint;
		int selected;
		internal string PlainText;
		internal bool Html;
		internal CompletionHint(CodeCompletionHint hint)
		{
			this.hint = hint;
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer, true);
			BackColor = SystemColors.Info; ForeColor = SystemColors.InfoText; Dock = DockStyle.Fill;
		}
		public int SelectedIndex
		{
			get => selected;
			set
			{
				int n = hint.Provider?.Count ?? 0;
				selected = n == 0 ? 0 : (value % n + n) % n;
				if (hint.Provider != null) hint.Provider.SelIndex = selected;
				UpdateHint();
			}
		}
		string Content()
		{
			var p = hint.Provider;
			if (p == null || p.Count == 0) return PlainText ?? string.Empty;
			int i = Math.Min(selected, p.Count - 1);
			string s = (p.Count > 1 ? "\u25b2\u25bc " + (i + 1) + " of " + p.Count + " " : "") + p.GetColumnText(i, 0) + p.GetColumnText(i, 3) + p.GetColumnText(i, 1) + p.GetColumnText(i, 2);
			string d = p.ShowDescriptions ? p.GetDescription(i) : "";
			return string.IsNullOrEmpty(d) || d == p.GetColumnText(i, 0) ? s : s + "<br>" + d;
		}
		bool UseHtml => hint.Provider != null && hint.Provider.Count > 0 ? hint.Provider.UseHtmlFormatting : Html;
		/// <summary>Re-reads the provider and resizes the popup to the text.</summary>
		public void UpdateHint()
		{
			using (var g = CreateGraphics())
			{
				var size = HtmlText.Draw(g, Content(), Font, ForeColor, PointF.Empty, UseHtml, false);
				hint.Form.ClientSize = new Size((int)size.Width + 10, (int)size.Height + 6);
			}
			Invalidate();
		}
		protected override void OnPaint(PaintEventArgs e)
		{
			HtmlText.Draw(e.Graphics, Content(), Font, ForeColor, new PointF(4, 3), UseHtml, true);
			ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
		}
	}

	/// <summary>The parameter / quick-info popup; closing it raises ClosePopup here and on its provider.</summary>
	public class CodeCompletionHint
	{
		readonly SyntaxEdit owner;
		internal readonly PopupForm Form = new PopupForm();
		public CodeCompletionHint(SyntaxEdit owner)
		{
			this.owner = owner;
			PopupControl = new CompletionHint(this);
			Form.Controls.Add(PopupControl);
		}
		public ICodeCompletionProvider Provider { get; set; }
		public CompletionHint PopupControl { get; }
		public Point StartPos { get; set; }
		public bool Visible => Form.Visible;
		public bool IsVisible => Form.Visible;
		public Font Font { get => PopupControl.Font; set => PopupControl.Font = value; }
		public event ClosingEvent ClosePopup;

		internal void Show(ICodeCompletionProvider provider, Point start, Point display)
		{
			Provider = provider; StartPos = start;
			if (provider.Count == 0) return;
			PopupControl.PlainText = null;
			PopupControl.SelectedIndex = provider.SelIndex;
			Form.ShowAt(owner, owner.ScreenPointOf(display));
		}

		internal void ShowText(string text, Point screen, bool html)
		{
			PopupControl.PlainText = text; PopupControl.Html = html;
			PopupControl.UpdateHint();
			Form.ShowAt(owner, screen);
		}

		public void Close(bool accept)
		{
			if (!Form.Visible) return;
			Form.Hide();
			var provider = Provider;
			var e = new ClosingEventArgs(provider, '\0', string.Empty, StartPos, accept);
			provider?.OnClosePopup(e);
			ClosePopup?.Invoke(this, e);
		}
	}

	/// <summary>Draws the small HTML subset the providers use: b, i, u, font color, br.</summary>
	static class HtmlText
	{
		static readonly Regex Tag = new Regex(@"<(/?)(\w+)([^>]*)>", RegexOptions.IgnoreCase);
		static readonly StringFormat Fmt = new StringFormat(StringFormat.GenericTypographic) { FormatFlags = StringFormat.GenericTypographic.FormatFlags | StringFormatFlags.MeasureTrailingSpaces };
		public static string Strip(string s) => s == null ? "" : Tag.Replace(s, m => m.Groups[2].Value.ToLowerInvariant() == "br" ? " " : "");

		public static SizeF Draw(Graphics g, string text, Font font, Color color, PointF at, bool html, bool paint)
		{
			if (!html) text = (text ?? "").Replace("<", "&lt;");
			float x = at.X, y = at.Y, width = 0, lineH = font.GetHeight(g);
			var style = FontStyle.Regular; var colors = new Stack<Color>(); colors.Push(color);
			int pos = 0;
			foreach (Match m in Tag.Matches(text + "<end>"))
			{
				string chunk = System.Net.WebUtility.HtmlDecode(text.Substring(pos, Math.Min(m.Index, text.Length) - pos));
				pos = Math.Min(m.Index + m.Length, text.Length);
				if (chunk.Length > 0)
				{
					using (var f = new Font(font, style))
					{
						var sz = g.MeasureString(chunk, f, PointF.Empty, Fmt);
						if (paint) using (var b = new SolidBrush(colors.Peek())) g.DrawString(chunk, f, b, x, y, Fmt);
						x += sz.Width;
					}
				}
				width = Math.Max(width, x - at.X);
				bool close = m.Groups[1].Value == "/";
				switch (m.Groups[2].Value.ToLowerInvariant())
				{
					case "b": style = close ? style & ~FontStyle.Bold : style | FontStyle.Bold; break;
					case "i": style = close ? style & ~FontStyle.Italic : style | FontStyle.Italic; break;
					case "u": style = close ? style & ~FontStyle.Underline : style | FontStyle.Underline; break;
					case "br": x = at.X; y += lineH; break;
					case "font":
						if (close) { if (colors.Count > 1) colors.Pop(); }
						else
						{
							var c = Regex.Match(m.Groups[3].Value, @"color\s*=\s*[""']?([#\w]+)", RegexOptions.IgnoreCase);
							Color col = colors.Peek();
							try { if (c.Success) col = ColorTranslator.FromHtml(c.Groups[1].Value); } catch { }
							colors.Push(col);
						}
						break;
				}
			}
			return new SizeF(width, y - at.Y + lineH);
		}
	}
}
