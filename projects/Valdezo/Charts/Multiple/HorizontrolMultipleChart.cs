// The piece of HorizontrolMultipleChart that draws its series, each as the bar, line or area its properties name.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Data;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Styles;

namespace Valdezo.Charts.Multiple
{
	public sealed partial class HorizontrolMultipleChart
	{
		/// <summary>The series drawn: those of the style's Series, or one when it has none.</summary>
		private int DrawnSeriesCount
		{
			get { return BaseChartStyle.Series.Count > 0 ? BaseChartStyle.Series.Count : 1; }
		}

		private MultipleProperties DrawnSeriesProperties(int s)
		{
			return s < BaseChartStyle.Series.Count ? BaseChartStyle.Series[s] : new MultipleProperties();
		}

		/// <summary>
		/// The values of series s: its own data when each series is bound on its own
		/// (MultiDataBinding), else row s of the bound data.
		/// </summary>
		private object[] DrawnSeriesValues(int s)
		{
			if (BaseChartStyle.MultiDataBinding && s < BaseChartStyle.Series.Count)
			{
				SeriesData d = BaseChartStyle.Series[s].Data;
				object[] own = new object[d.Count];
				for (int i = 0; i < own.Length; i++) own[i] = d[i];
				return own;
			}
			if (datapoint == null || s >= datapoint.GetLength(0)) return new object[0];
			object[] values = new object[datapoint.GetLength(1)];
			for (int i = 0; i < values.Length; i++) values[i] = datapoint[s, i];
			return values;
		}

		/// <summary>
		/// The screen points of every series, in order; stacked series sit on the running total of
		/// the ones before.
		/// </summary>
		private PointF[][] DrawnSeriesPoints(Plot plot, object[][] values)
		{
			PointF[][] points = new PointF[values.Length][];
			double[] total = new double[0];
			for (int s = 0; s < values.Length; s++)
			{
				if (total.Length < values[s].Length) Array.Resize(ref total, values[s].Length);
				points[s] = new PointF[values[s].Length];
				for (int i = 0; i < values[s].Length; i++)
				{
					double value = (double)values[s][i];
					if (BaseChartStyle.Stacked) value = total[i] += value;
					points[s][i] = plot.World2Screen((float)value, i);
				}
			}
			return points;
		}

		private object[][] AllSeriesValues()
		{
			if (datapoint == null) MapData();
			object[][] values = new object[DrawnSeriesCount][];
			for (int s = 0; s < values.Length; s++) values[s] = DrawnSeriesValues(s);
			return values;
		}

		protected override void Render(Graphics g, Plot plot)
		{
			object[][] values = AllSeriesValues();
			PointF[][] points = DrawnSeriesPoints(plot, values);
			DataPointLabel.Clear();
			for (int s = 0; s < points.Length; s++)
			{
				PointF[] old = s > 0 ? points[s - 1] : null;
				DrawHorizontal2DSeries(g, old, (PointF[])points[s].Clone(), old == null ? 0 : old.Length, points[s].Length, s, GetStyleColor(s), DrawnSeriesProperties(s));
				Update2DMultipleChartDataPoint(points[s], values[s], s);
			}
		}

		protected override void RenderView3D(Graphics g, Plot plot)
		{
			object[][] values = AllSeriesValues();
			PointF[][] points = DrawnSeriesPoints(plot, values);
			DataPointLabel.Clear();
			for (int s = 0; s < points.Length; s++)
			{
				PointF[] old = s > 0 ? points[s - 1] : null;
				DrawHorizontalView3DSeries(g, old, (PointF[])points[s].Clone(), old == null ? 0 : old.Length, points[s].Length, s, GetStyleColor(s), DrawnSeriesProperties(s));
				UpdateView3DMultipleChartDataPoint(points[s], values[s], s, s);
			}
		}

		/// <summary>Each series on its own row of the real 3D plot: X the category, Y the series, Z the value.</summary>
		protected override void Render3D(Graphics g, Plot plot)
		{
			object[][] values = AllSeriesValues();
			DataPointLabel.Clear();
			for (int s = 0; s < values.Length; s++)
			{
				Point3DF[] points = new Point3DF[values[s].Length];
				for (int i = 0; i < points.Length; i++)
				{
					double value = (double)values[s][i];
					points[i] = new Point3DF((float)value, s, i);
				}
				DrawHorizontalReal3DSeries(g, points, s, GetStyleColor(s), DrawnSeriesProperties(s));
				UpdateReal3DMultipleChartDataPoint(points, values[s], s);
			}
		}
	}
}
