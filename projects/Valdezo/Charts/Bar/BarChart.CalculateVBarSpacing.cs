// The piece of BarChart that places the bars of one category inside its group slot.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Charts;

namespace Valdezo.Charts.Bar
{
	public partial class BarChart
	{
		/// <summary>
		/// Splits the group slot (X = left edge, Y = width) among seriesCount bars. Each bar gets
		/// (X = left edge, Y = width); barSpacing is the percent of a bar's share left empty, half on
		/// each side. Stacked bars all take the whole slot.
		/// </summary>
		protected internal PointF[] CalculateVBarSpacing(float barSpacing, int seriesCount, bool stacked, PointF group)
		{
			PointF[] bars = new PointF[Math.Max(seriesCount, 0)];
			if (stacked)
			{
				for (int i = 0; i < bars.Length; i++) bars[i] = group;
				return bars;
			}
			float share = seriesCount > 0 ? group.Y / seriesCount : 0;
			float gap = barSpacing / 2f / 100f * share;
			for (int i = 0; i < bars.Length; i++)
				bars[i] = new PointF(group.X + i * share + gap, share - gap * 2);
			return bars;
		}

		/// <summary>The horizontal form: the slot's X is its top edge and Y its height.</summary>
		protected internal PointF[] CalculateHBarSpacing(int seriesCount, bool stacked, PointF group, BarProperties prop)
		{
			return CalculateVBarSpacing(prop.BarSpacing, seriesCount, stacked, group);
		}
	}
}
