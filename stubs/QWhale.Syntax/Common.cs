// Stand-in for the QWhale syntax library's common types (ranges, outline ranges), written from how the
// project's files use them.
using System.Collections.Generic;
using System.Drawing;

namespace QWhale.Common
{
	public interface IRange
	{
		Point StartPoint { get; set; }
		Point EndPoint { get; set; }
		bool IsEmpty { get; }
	}

	public class Range : IRange
	{
		public Range() { }
		public Range(Point start, Point end) { StartPoint = start; EndPoint = end; }
		public Point StartPoint { get; set; }
		public Point EndPoint { get; set; }
		public bool IsEmpty => StartPoint == EndPoint;
		public static bool Contains(IRange r, Point p) =>
			(p.Y > r.StartPoint.Y || (p.Y == r.StartPoint.Y && p.X >= r.StartPoint.X)) &&
			(p.Y < r.EndPoint.Y || (p.Y == r.EndPoint.Y && p.X <= r.EndPoint.X));
	}

	/// <summary>A foldable range: Level is its nesting depth, Text what a collapsed range shows.</summary>
	public class OutlineRange : Range
	{
		public OutlineRange(Point start, Point end, int level, string text) : base(start, end)
		{
			Level = level; Text = text; Visible = true;
		}
		public int Level { get; set; }
		public string Text { get; set; }
		public string DisplayText => string.IsNullOrEmpty(Text) ? "..." : Text;
		/// <summary>True while the range is expanded.</summary>
		public bool Visible { get; set; }
	}

	/// <summary>What keeps outline ranges (the editor's outlining) lets them be read and replaced.</summary>
	public interface ICollapsable
	{
		int GetOutlineRanges(IList<IRange> ranges);
		void SetOutlineRanges(IList<IRange> ranges);
	}

	public enum EditBorderStyle { None, FixedSingle, Fixed3D }
}
