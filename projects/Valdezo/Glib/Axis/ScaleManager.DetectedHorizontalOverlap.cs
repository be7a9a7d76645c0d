// The piece of ScaleManager that decides how crowded horizontal and logarithmic labels are laid out.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Axis.Label;
using Valdezo.Glib.Styles;

namespace Valdezo.Glib.Axis
{
	public partial class ScaleManager
	{
		/// <summary>
		/// Compares the widest label with the room between neighbouring labels on a horizontal axis
		/// and picks the first layout the label style's AutoLabel allows: staggered, rotated 45 or 90
		/// degrees, or truncated (truncatedSize is then the room a label gets).
		/// </summary>
		internal static AutoLabelTypes DetectedHorizontalOverlap(Valdezo.Glib.Drawing.Plot plot, Graphics g, AxisLabels label, LabelFormat labelFormat, AxisLabelStyle labelStyle, out SizeF truncatedSize)
		{
			truncatedSize = SizeF.Empty;
			if (label.Count < 2)
				return AutoLabelTypes.NotOverlapped;
			float spacing = Math.Abs(plot.World2Screen(label[1].Location).X - plot.World2Screen(label[0].Location).X);
			return DetectOverlap(g, label, labelFormat, labelStyle, spacing, out truncatedSize);
		}

		/// <summary>
		/// The same choice for a logarithmic axis, where labels are one power of logbase apart:
		/// unitScale is data units (in powers) a pixel. logArrow means the labels are listed from the
		/// largest power down, so the last two are measured.
		/// </summary>
		internal static AutoLabelTypes DetectedLogOverlap(AxisLabels label, bool logArrow, AxisScaleTypes scaleType, int logbase, LabelFormat labelFormat, AxisLabelStyle labelStyle, Graphics g, double unitScale, bool horizontal)
		{
			SizeF truncatedSize;
			if (label.Count < 2 || scaleType != AxisScaleTypes.Log || logbase <= 1 || unitScale <= 0)
				return AutoLabelTypes.NotOverlapped;
			int a = logArrow ? label.Count - 1 : 0, b = logArrow ? label.Count - 2 : 1;
			double v0 = Convert.ToDouble(label[a].Value), v1 = Convert.ToDouble(label[b].Value);
			if (v0 <= 0 || v1 <= 0)
				return AutoLabelTypes.NotOverlapped;
			float spacing = (float)(Math.Abs(Math.Log(v1, logbase) - Math.Log(v0, logbase)) / unitScale);
			if (!horizontal)
			{
				float height = g.MeasureString(label[0].ToString(labelFormat), labelStyle.LabelFont).Height;
				return height > spacing && labelStyle.AutoLabel.Staggered ? AutoLabelTypes.Staggered : AutoLabelTypes.NotOverlapped;
			}
			return DetectOverlap(g, label, labelFormat, labelStyle, spacing, out truncatedSize);
		}

		private static AutoLabelTypes DetectOverlap(Graphics g, AxisLabels label, LabelFormat labelFormat, AxisLabelStyle labelStyle, float spacing, out SizeF truncatedSize)
		{
			truncatedSize = SizeF.Empty;
			float width = 0, height = 0;
			for (int i = 0; i < label.Count; i++)
			{
				SizeF size = g.MeasureString(label[i].ToString(labelFormat), labelStyle.LabelFont);
				width = Math.Max(width, size.Width);
				height = Math.Max(height, size.Height);
			}
			// A staggered style puts every other label on a second row, so a label has two slots.
			float room = labelStyle.Staggered ? spacing * 2 : spacing;
			if (width <= room)
				return AutoLabelTypes.NotOverlapped;
			AutoLabel auto = labelStyle.AutoLabel;
			if (auto.Staggered && width <= spacing * 2)
				return AutoLabelTypes.Staggered;
			if (auto.Rotated)
			{
				// A label turned 45 degrees takes its height times the square root of 2 along the axis.
				if (height * 1.4142f <= room)
					return AutoLabelTypes.Rotate45;
				if (height <= room || !auto.Staggered)
					return AutoLabelTypes.Rotate90;
				return AutoLabelTypes.StaggeredRotate90;
			}
			if (auto.Truncated)
			{
				if (auto.Staggered)
				{
					truncatedSize = new SizeF(spacing * 2, height);
					return AutoLabelTypes.TruncatedStaggered;
				}
				truncatedSize = new SizeF(room, height);
				return AutoLabelTypes.Truncated;
			}
			return AutoLabelTypes.NotOverlapped;
		}
	}
}
