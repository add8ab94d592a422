// Stand-in for the QWhale editor's printing (written from how the project's files use it): page
// setup, print options, preview and print of a view's text through System.Drawing.Printing.
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Windows.Forms;

namespace QWhale.Editor
{
	[Flags] public enum PrintOptions { None = 0, LineNumbers = 1, PageNumbers = 2, UseColors = 4, UseSyntax = 8, PrintSelection = 16, Default = PageNumbers | UseColors | UseSyntax }

	public class Printing
	{
		readonly SyntaxEdit owner;
		PrintDocument document;
		PageSetupDialog pageSetup;
		PrintPreviewDialog preview;
		PrintDialog print;
		PrintOptionsDialog optionsDialog;
		int nextLine, page, lastLine;

		internal Printing(SyntaxEdit owner) { this.owner = owner; }
		public PrintOptions Options { get; set; } = PrintOptions.Default;

		public PrintDocument PrintDocument
		{
			get
			{
				if (document != null) return document;
				document = new PrintDocument();
				document.BeginPrint += (s, e) =>
				{
					bool sel = (Options & PrintOptions.PrintSelection) != 0 && !owner.Selection.IsEmpty;
					nextLine = sel ? owner.SelStart.Y : 0; lastLine = sel ? owner.SelEnd.Y : owner.Lines.Count - 1; page = 0;
				};
				document.PrintPage += PrintPage;
				return document;
			}
		}
		public PageSetupDialog PageSetupDialog => pageSetup ?? (pageSetup = new PageSetupDialog { Document = PrintDocument });
		public PrintPreviewDialog PrintPreviewDialog => preview ?? (preview = new PrintPreviewDialog { Document = PrintDocument });
		public PrintDialog PrintDialog => print ?? (print = new PrintDialog { Document = PrintDocument, UseEXDialog = true });
		public PrintOptionsDialog PrintOptionsDialog => optionsDialog ?? (optionsDialog = new PrintOptionsDialog());

		public DialogResult ExecutePageSetupDialog() => PageSetupDialog.ShowDialog();
		/// <summary>Shows the options dialog; a cancelled dialog keeps the options it was given.</summary>
		public DialogResult ExecutePrintOptionsDialog()
		{
			var keep = PrintOptionsDialog.Options;
			var r = PrintOptionsDialog.ShowDialog();
			if (r != DialogResult.OK) PrintOptionsDialog.Options = keep;
			return r;
		}
		// Mono's preview and print dialogs leave their print controller on the document (the preview's, or the one before
		// wrapped in a status dialog), which would decide the next preview or print: each starts from the printer's.
		public DialogResult ExecutePrintPreviewDialog() { PrintDocument.PrintController = new StandardPrintController(); return PrintPreviewDialog.ShowDialog(); }
		public DialogResult ExecutePrintDialog() { PrintDocument.PrintController = new StandardPrintController(); return PrintDialog.ShowDialog(); }
		public void Print() => PrintDocument.Print();

		/// <summary>Prints as many lines as fit the page, coloured by the lexer when asked, with numbers and a page footer.</summary>
		void PrintPage(object sender, PrintPageEventArgs e)
		{
			var g = e.Graphics; var area = e.MarginBounds;
			var font = owner.Font;
			float lh = font.GetHeight(g), cw = g.MeasureString(new string('M', 20), font, PointF.Empty, StringFormat.GenericTypographic).Width / 20f;
			bool numbers = (Options & PrintOptions.LineNumbers) != 0, colors = (Options & PrintOptions.UseColors) != 0 && (Options & PrintOptions.UseSyntax) != 0;
			float left = area.Left + (numbers ? cw * (owner.Lines.Count.ToString().Length + 2) : 0);
			float bottom = area.Bottom - ((Options & PrintOptions.PageNumbers) != 0 ? lh * 2 : 0);
			var styles = owner.Lexer?.Scheme?.Styles;
			page++;
			float y = area.Top;
			var fonts = new System.Collections.Generic.Dictionary<FontStyle, Font>();
			using (var black = new SolidBrush(Color.Black))
			{
				for (; nextLine <= lastLine && y + lh <= bottom; nextLine++, y += lh)
				{
					if (numbers) g.DrawString((nextLine + 1).ToString(), font, Brushes.Gray, area.Left, y, StringFormat.GenericTypographic);
					var data = colors ? owner.Source.GetColors(nextLine) : null;
					string raw = owner.Lines[nextLine];
					for (int i = 0, col = 0; i < raw.Length; i++)
					{
						int next = raw[i] == '\t' ? (col / owner.Lines.TabSize + 1) * owner.Lines.TabSize : col + 1;
						float x = left + col * cw;
						if (x + cw > area.Right) break;
						if (raw[i] != '\t' && raw[i] != ' ')
						{
							int st = data != null && i < data.Length ? data[i] : -1;
							var style = styles != null && st >= 0 && st < styles.Count ? styles[st] : null;
							var fs = style?.FontStyle ?? FontStyle.Regular;
							if (!fonts.TryGetValue(fs, out var f)) fonts[fs] = f = new Font(font, fs);
							using (var b = new SolidBrush(style == null || style.ForeColor.IsEmpty ? Color.Black : style.ForeColor))
								g.DrawString(raw[i].ToString(), f, b, x, y, StringFormat.GenericTypographic);
						}
						col = next;
					}
				}
				if ((Options & PrintOptions.PageNumbers) != 0)
					g.DrawString("Page " + page, font, black, area.Left + area.Width / 2f, area.Bottom - lh, new StringFormat { Alignment = StringAlignment.Center });
			}
			foreach (var f in fonts.Values) f.Dispose();
			e.HasMorePages = nextLine <= lastLine;
		}
	}

	/// <summary>Lets the user pick the print options.</summary>
	public class PrintOptionsDialog : Form
	{
		readonly CheckBox[] boxes;
		readonly PrintOptions[] flags = { PrintOptions.LineNumbers, PrintOptions.PageNumbers, PrintOptions.UseColors, PrintOptions.UseSyntax, PrintOptions.PrintSelection };
		public PrintOptionsDialog()
		{
			Text = "Print options"; FormBorderStyle = FormBorderStyle.FixedDialog; MaximizeBox = MinimizeBox = false;
			StartPosition = FormStartPosition.CenterParent; ClientSize = new Size(240, 190); ShowInTaskbar = false;
			string[] names = { "Line numbers", "Page numbers", "Colours", "Syntax highlighting", "Selection only" };
			boxes = new CheckBox[names.Length];
			for (int i = 0; i < names.Length; i++) { boxes[i] = new CheckBox { Text = names[i], Left = 12, Top = 12 + i * 26, Width = 200 }; Controls.Add(boxes[i]); }
			var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 70, Top = 155 };
			var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 155, Top = 155, Width = 75 };
			Controls.Add(ok); Controls.Add(cancel);
			AcceptButton = ok; CancelButton = cancel;
		}
		public PrintOptions Options
		{
			get
			{
				var o = PrintOptions.None;
				for (int i = 0; i < flags.Length; i++) if (boxes[i].Checked) o |= flags[i];
				return o;
			}
			set { for (int i = 0; i < flags.Length; i++) boxes[i].Checked = (value & flags[i]) != 0; }
		}
	}
}
