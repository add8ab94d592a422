// Stand-in for the QWhale syntax library's code-completion data types, written from how the project's
// files use them: providers of list members and parameter hints, and the event arguments around them.
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using QWhale.Syntax.CodeCompletion;

namespace QWhale.Syntax
{
	public enum CodeCompletionType { None, ListMembers, ParameterInfo, QuickInfo }

	public delegate void CodeCompletionEvent(object sender, CodeCompletionArgs e);
	public delegate void ClosingEvent(object sender, ClosingEventArgs e);

	/// <summary>A request for a completion list or hint; the handler fills Provider and sets NeedShow.</summary>
	public class CodeCompletionArgs
	{
		public CodeCompletionType CompletionType { get; set; }
		public ICodeCompletionProvider Provider { get; set; }
		public Point StartPosition { get; set; }
		public Point EndPosition { get; set; } = new Point(-1, -1);
		public Point DisplayPosition { get; set; }
		public bool Handled { get; set; }
		public bool NeedShow { get; set; }
		public bool ToolTip { get; set; }
		public bool UseFormat { get; set; }
	}

	/// <summary>Raised when a completion popup closes: Text is the chosen member's text, Accepted whether the popup inserts it.</summary>
	public class ClosingEventArgs
	{
		public ClosingEventArgs(ICodeCompletionProvider provider, char keyChar, string text, Point startPosition, bool accepted)
		{
			Provider = provider; KeyChar = keyChar; Text = text; StartPosition = startPosition; Accepted = accepted;
		}
		public ICodeCompletionProvider Provider { get; }
		public char KeyChar { get; }
		public string Text { get; }
		public Point StartPosition { get; }
		public bool Accepted { get; set; }
	}
}

namespace QWhale.Syntax.CodeCompletion
{
	public interface IParameterMember
	{
		string Name { get; set; }
		string DataType { get; set; }
		string Description { get; set; }
		string Qualifier { get; set; }
	}

	public class ParameterMember : IParameterMember
	{
		public string Name { get; set; }
		public string DataType { get; set; }
		public string Description { get; set; }
		public string Qualifier { get; set; }
	}

	public interface IParameterMembers : IList<IParameterMember> { }
	public class ParameterMembers : List<IParameterMember>, IParameterMembers { }

	public interface IListMember
	{
		string Name { get; set; }
		string DisplayText { get; set; }
		string Description { get; set; }
		string DataType { get; set; }
		string Qualifier { get; set; }
		int ImageIndex { get; set; }
		int CurrentParamIndex { get; set; }
		IParameterMembers Parameters { get; set; }
		string ParamText { get; }
		string GetParamText(bool useFormatting);
	}

	public class ListMember : IListMember
	{
		string displayText;
		public string Name { get; set; }
		/// <summary>The Name unless a text of its own is set (a parameter hint shows a member by it).</summary>
		public string DisplayText { get => displayText ?? Name; set => displayText = value; }
		public string Description { get; set; }
		public string DataType { get; set; }
		public string Qualifier { get; set; }
		public int ImageIndex { get; set; } = -1;
		public int CurrentParamIndex { get; set; }
		public IParameterMembers Parameters { get; set; }
		public string ParamText => GetParamText(true);

		protected virtual string ParamString(IParameterMember p) => string.IsNullOrEmpty(p.DataType) ? p.Name : p.DataType + " " + p.Name;

		/// <summary>"(a, b)"; with formatting the current parameter is in bold markup.</summary>
		public virtual string GetParamText(bool useFormatting)
		{
			if (Parameters == null) return "()";
			return "(" + string.Join(", ", Parameters.Select((p, i) =>
				useFormatting && i == CurrentParamIndex ? "<b>" + ParamString(p) + "</b>" : ParamString(p))) + ")";
		}
	}

	/// <summary>List member whose parameters read in Visual Basic form, "name As Type".</summary>
	public class VbListMember : ListMember
	{
		protected override string ParamString(IParameterMember p) => string.IsNullOrEmpty(p.DataType) ? p.Name : p.Name + " As " + p.DataType;
	}

	public interface ICodeCompletionProvider
	{
		int Count { get; }
		IListMember this[int index] { get; }
		int SelIndex { get; set; }
		bool UseHtmlFormatting { get; set; }
		bool ShowDescriptions { get; set; }
		bool ShowQualifiers { get; set; }
		bool ShowResults { get; set; }
		bool ShowParams { get; set; }
		bool UseIndent { get; set; }
		string GetColumnText(int index, int column);
		string GetDescription(int index);
		void Clear();
		event ClosingEvent ClosePopup;
		void OnClosePopup(ClosingEventArgs e);
	}

	/// <summary>A list of members the completion box or hint shows, one row each.</summary>
	public class CodeCompletionProvider : ICodeCompletionProvider
	{
		readonly List<IListMember> items = new List<IListMember>();
		public int Count => items.Count;
		public IListMember this[int index] => items[index];
		public int SelIndex { get; set; }
		public bool UseHtmlFormatting { get; set; }
		public bool ShowDescriptions { get; set; } = true;
		public bool ShowQualifiers { get; set; }
		public bool ShowResults { get; set; } = true;
		public bool ShowParams { get; set; }
		public bool UseIndent { get; set; } = true;
		public event ClosingEvent ClosePopup;

		public void Add(IListMember member) => items.Add(member);
		public void Clear() { items.Clear(); SelIndex = 0; }
		public void OnClosePopup(ClosingEventArgs e) => ClosePopup?.Invoke(this, e);

		/// <summary>Columns: 0 the text, 1 the result type, 2 the qualifier, 3 the parameters.</summary>
		public virtual string GetColumnText(int index, int column)
		{
			var m = items[index];
			switch (column)
			{
				case 0: return m.DisplayText ?? m.Name;
				case 1: return ShowResults ? m.DataType ?? "" : "";
				case 2: return ShowQualifiers ? m.Qualifier ?? "" : "";
				case 3: return ShowParams ? m.ParamText : "";
				default: return string.Empty;
			}
		}

		public virtual string GetDescription(int index) => items[index].Description ?? "";
	}

	public class ListMembers : CodeCompletionProvider
	{
		public IListMember AddListMember()
		{
			var m = new ListMember();
			Add(m);
			return m;
		}
	}

	/// <summary>The overloads a parameter hint shows.</summary>
	public class ParameterInfo : ListMembers
	{
		public ParameterInfo() { ShowParams = true; }
	}

	public class VbParameterInfo : ParameterInfo { }
}
