// The piece of ScatterChart that gives the regression line of a series.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Charts.Scatter
{
	public partial class ScatterChart
	{
		/// <summary>The least-squares line y = bx + a over the x range of the points, as its two ends.</summary>
		private PointF[] MakeRegression(float[] x, float[] y)
		{
			float a = ComputeA(x, y);
			float min = float.MaxValue, max = float.MinValue;
			foreach (float v in x)
			{
				min = Math.Min(min, v);
				max = Math.Max(max, v);
			}
			return new PointF[] { new PointF(min, b * min + a), new PointF(max, b * max + a) };
		}
	}
}
