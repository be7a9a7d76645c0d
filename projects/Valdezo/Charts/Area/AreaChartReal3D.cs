// The piece of AreaChart that draws the areas in the real 3D view.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;

namespace Valdezo.Charts.Area
{
	public partial class AreaChart
	{
		/// <summary>
		/// Each series as a solid width deep along Y, from its points down to the series below it when
		/// stacked, else to the zero plane.
		/// </summary>
		protected internal void Draw3DAreaSeries(Graphics g, Graphics3D plot, AreaProperties properties, Point3DF[][] pts, int rows, int columns, float width)
		{
			float zero = (float)ZAxis.MapValue(0);
			for (int j = 0; j < rows; j++)
			{
				if (pts[j].Length < 2) continue;
				Point3DF[] bottom = new Point3DF[pts[j].Length];
				for (int i = 0; i < bottom.Length; i++)
					bottom[i] = properties.Stacked && j > 0 ? new Point3DF(pts[j][i].X, pts[j][i].Y, pts[j - 1][i].Z) : new Point3DF(pts[j][i].X, pts[j][i].Y, zero);
				Shape area = new Shape(pts[j], bottom, width, properties.Tension / 100f, false, false);
				Color color = GetStyleColor(j);
				foreach (Face face in area.Faces) face.FaceColor = color;
				area.EdgeColor = BaseChartStyle.OutLineSameColor ? Style.ForeColor : color;
				plot.ComplexType = true;
				plot.DrawObject3D(g, area, Style.ColorPalette.Wireframe, BaseChartStyle.OutLineSameColor, true);
				UpdateToolTip(plot.GetObject3DPath(area), j, 0);
			}
		}
	}
}
