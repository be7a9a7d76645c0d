/*
 * Holds the space measured for one axis: its total width, the label width, the widest label text
 * and its truncated size, the side it sits on, the overlap handling chosen, and a scroll bar
 * width. The shorter constructors chain down to the full one, filling in a SizeF.Empty truncated
 * size and a zero scroll bar width. Empty and IsEmpty build and test a value made of zeros and
 * empty strings.
 */
using System.Drawing;
using Valdezo.Glib.Axis.Label;

namespace Valdezo.Glib.Axis 
{
	public struct AxisSpaceInfo 
	{
		public float Width;
		public float LabelWidth;
		public SizeF TruncatedSize;
		public string MaxString;
		public bool Conflicted;
		public AxisSide Side;
		public AutoLabelTypes OverlappedType;
		public float SrollBarWidth;

		public AxisSpaceInfo(float width, float labelWidth, string maxString, bool conflicted, AxisSide side, AutoLabelTypes overlappedType, SizeF truncatedSize, float scrollBarWidth)
		{
			this.Width = width;
			this.LabelWidth = labelWidth;
			this.MaxString = maxString;
			this.Conflicted = conflicted;
			this.Side = side;
			this.OverlappedType = overlappedType;
			this.TruncatedSize = truncatedSize;
			this.SrollBarWidth = scrollBarWidth;
		}
		/// <summary>
		/// Leaves the scroll bar width at 0.
		/// </summary>
		public AxisSpaceInfo(float width, float labelWidth, string maxString, bool conflicted, AxisSide side, AutoLabelTypes overlappedType, SizeF truncatedSize) : this(width, labelWidth, maxString, conflicted, side, overlappedType, truncatedSize, 0) 
		{}
		/// <summary>
		/// Leaves TruncatedSize at SizeF.Empty and the scroll bar width at 0.
		/// </summary>
		public AxisSpaceInfo(float width, float labelWidth, string maxString, bool conflicted, AxisSide side, AutoLabelTypes overlappedType) : this(width, labelWidth, maxString, conflicted, side, overlappedType, SizeF.Empty) 
		{}

		public static AxisSpaceInfo Empty 
		{
			get { return new AxisSpaceInfo(0, 0, string.Empty, false, AxisSide.Left, AutoLabelTypes.NotOverlapped, SizeF.Empty); }
		}
		public bool IsEmpty 
		{
			get 
			{ 
				// Strings compare by value here, so a null MaxString does not count as empty.
				return (Width == 0 && LabelWidth == 0 && TruncatedSize == SizeF.Empty &&
					MaxString == string.Empty && !Conflicted && Side == 0 && OverlappedType == AutoLabelTypes.NotOverlapped) ;
			}
		}
	}
}
