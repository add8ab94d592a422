// Stand-in for the QWhale syntax library's lexer layer, written from how the project's files use it:
// a line-by-line tokeniser driven by LexerProc tables per state, with a scheme of styles.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace QWhale.Syntax.Lexer
{
	public delegate int LexerProc();

	public interface ILexStyle
	{
		string Name { get; set; }
		Color ForeColor { get; set; }
		Color BackColor { get; set; }
		FontStyle FontStyle { get; set; }
		bool BackColorEnabled { get; }
	}

	public class LexStyle : ILexStyle
	{
		public LexStyle() { }
		public LexStyle(string name, Color foreColor, FontStyle fontStyle = FontStyle.Regular)
		{
			Name = name; ForeColor = foreColor; FontStyle = fontStyle;
		}
		public string Name { get; set; }
		public Color ForeColor { get; set; }
		public Color BackColor { get; set; } = Color.Empty;
		public FontStyle FontStyle { get; set; }
		public bool BackColorEnabled => !BackColor.IsEmpty;
	}

	public interface ILexStyles : IList<ILexStyle>
	{
		ILexStyle AddLexStyle();
	}

	public class LexStyles : List<ILexStyle>, ILexStyles
	{
		public ILexStyle AddLexStyle()
		{
			var s = new LexStyle("Style" + Count, Color.Black);
			Add(s);
			return s;
		}
	}

	public interface ILexScheme
	{
		ILexStyles Styles { get; }
		string FileType { get; set; }
	}

	/// <summary>The styles a lexer gives its tokens; Styles[i] is the style of style index i.</summary>
	public class LexScheme : ILexScheme
	{
		public ILexStyles Styles { get; } = new LexStyles();
		public string FileType { get; set; }

		static string Col(Color c) => c.IsEmpty ? "" : c.ToArgb().ToString("X8");
		static Color Col(string s) => string.IsNullOrEmpty(s) ? Color.Empty : Color.FromArgb(int.Parse(s, NumberStyles.HexNumber));

		public string ToXml() =>
			new XElement("LexScheme", new XElement("Version", "1.5"),
				new XElement("Styles", Styles.Select(s => new XElement("Style",
					new XAttribute("Name", s.Name ?? ""), new XAttribute("ForeColor", Col(s.ForeColor)),
					new XAttribute("BackColor", Col(s.BackColor)), new XAttribute("FontStyle", (int)s.FontStyle))))).ToString();

		/// <summary>Replaces the styles with those of the text when it holds a Styles element.</summary>
		public void FromXml(string xml)
		{
			var styles = XElement.Parse(xml).Elements().FirstOrDefault(e => e.Name.LocalName == "Styles");
			if (styles == null) return;
			Styles.Clear();
			foreach (var e in styles.Elements())
				Styles.Add(new LexStyle((string)e.Attribute("Name"), Col((string)e.Attribute("ForeColor")), (FontStyle)(int)e.Attribute("FontStyle"))
					{ BackColor = Col((string)e.Attribute("BackColor")) });
		}
	}

	public interface ILexer : IDisposable
	{
		ILexScheme Scheme { get; }
		string XmlScheme { get; set; }
		int DefaultState { get; set; }
		/// <summary>Tokenises one line starting in state; fills colorData with a style index per character and returns the state the next line starts in.</summary>
		int ParseText(int state, string text, ref short[] colorData);
		void Update();
	}

	/// <summary>Base lexer: LexerProc procedures registered per state and first character read tokens from source at currentPos.</summary>
	public class Lexer : Component, ILexer
	{
		protected string source = "";
		protected int currentPos;
		protected int tokenPos;
		readonly Dictionary<int, Dictionary<char, LexerProc>> procs = new Dictionary<int, Dictionary<char, LexerProc>>();
		readonly Dictionary<int, LexerProc> defaultProcs = new Dictionary<int, LexerProc>();

		public Lexer()
		{
			InitLexer();
			InitLanguage();
			InitStyles();
		}

		public ILexScheme Scheme { get; } = new LexScheme();
		public string XmlScheme
		{
			get => ((LexScheme)Scheme).ToXml();
			set => ((LexScheme)Scheme).FromXml(value);
		}
		public int DefaultState { get; set; }
		public int State { get; set; }
		public string TokenString => source.Substring(tokenPos, currentPos - tokenPos);

		protected virtual void InitLexer() { procs.Clear(); defaultProcs.Clear(); }
		protected virtual void InitLanguage() { }
		protected virtual void InitStyles() => InitDefaultStyles();

		/// <summary>The twelve styles every scheme starts with, in style-index order.</summary>
		protected void InitDefaultStyles()
		{
			var s = Scheme.Styles;
			s.Clear();
			s.Add(new LexStyle("Normal", Color.Black));
			s.Add(new LexStyle("Identifier", Color.Black));
			s.Add(new LexStyle("Number", Color.Teal));
			s.Add(new LexStyle("Keyword", Color.Blue));
			s.Add(new LexStyle("Comment", Color.Green, FontStyle.Italic));
			s.Add(new LexStyle("Symbol", Color.Gray));
			s.Add(new LexStyle("Type", Color.DarkCyan));
			s.Add(new LexStyle("PreProcessor", Color.Gray));
			s.Add(new LexStyle("String", Color.Maroon));
			s.Add(new LexStyle("Xml tag", Color.Gray));
			s.Add(new LexStyle("Attribute", Color.Red));
			s.Add(new LexStyle("Syntax error", Color.Red));
		}

		/// <summary>Style index of a token; the base lexer draws all as Normal.</summary>
		protected virtual int GetLexerStyle(int token) => 0;

		protected void RegisterLexerProc(int state, LexerProc proc) => defaultProcs[state] = proc;
		protected void RegisterLexerProc(int state, char ch, LexerProc proc) => Table(state)[ch] = proc;
		protected void RegisterLexerProc(int state, char from, char to, LexerProc proc)
		{
			for (int c = from; c <= to; c++) Table(state)[(char)c] = proc;
		}
		protected void RegisterLexerProc(int state, char[] chars, LexerProc proc)
		{
			foreach (var c in chars) Table(state)[c] = proc;
		}
		Dictionary<char, LexerProc> Table(int state)
		{
			if (!procs.TryGetValue(state, out var t)) procs[state] = t = new Dictionary<char, LexerProc>();
			return t;
		}

		protected char CurChar() => currentPos < source.Length ? source[currentPos] : '\0';
		protected static bool IsIdentChar(char c) => char.IsLetterOrDigit(c) || c == '_';
		protected void LexIdent() { while (currentPos < source.Length && IsIdentChar(source[currentPos])) currentPos++; }
		protected void LexNum() { while (currentPos < source.Length && char.IsDigit(source[currentPos])) currentPos++; }
		protected void LexSpace() { while (currentPos < source.Length && (source[currentPos] == ' ' || source[currentPos] == '\t')) currentPos++; }

		/// <summary>Reads one token at currentPos; a character no procedure takes is a token of value 0 (illegal).</summary>
		protected int LexToken()
		{
			tokenPos = currentPos;
			LexerProc proc = null;
			if (procs.TryGetValue(State, out var t)) t.TryGetValue(source[currentPos], out proc);
			if (proc == null) defaultProcs.TryGetValue(State, out proc);
			int tok = proc == null ? 0 : proc();
			if (currentPos <= tokenPos) currentPos = tokenPos + 1;
			return tok;
		}

		public virtual int ParseText(int state, string text, ref short[] colorData)
		{
			source = text ?? "";
			currentPos = 0;
			State = state;
			if (colorData == null || colorData.Length != source.Length) colorData = new short[source.Length];
			while (currentPos < source.Length)
			{
				int style = GetLexerStyle(LexToken());
				for (int i = tokenPos; i < currentPos && i < source.Length; i++) colorData[i] = (short)style;
			}
			return State;
		}

		public virtual void Update() { }
		int updateCount;
		/// <summary>Batches style changes: the text is parsed again once, when the last EndUpdate is called.</summary>
		public void BeginUpdate() => updateCount++;
		public void EndUpdate() { if (updateCount > 0 && --updateCount == 0) Update(); }
	}
}
