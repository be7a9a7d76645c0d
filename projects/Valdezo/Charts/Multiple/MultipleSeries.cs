// The piece of BaseChart that MultipleChart and HorizontrolMultipleChart draw their series with:
// one layout, the values along Y (MultipleChart) or along X (horizontal).
using System;
using System.Drawing;
using Valdezo.Data;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing3D;

namespace Valdezo.Charts
{
	public abstract partial class BaseChart
	{
		/// <summary>The properties of series s: its own in the style's Series, else the defaults.</summary>
		protected MultipleProperties DrawnSeriesProperties(int s)
		{
			return s < BaseChartStyle.Series.Count ? BaseChartStyle.Series[s] : new MultipleProperties();
		}

		/// <summary>
		/// The values of each series drawn (those of the style's Series, or one when it has none):
		/// its own data when each series is bound on its own (MultiDataBinding), else row s of the
		/// bound data, which is mapped first when it isn't yet.
		/// </summary>
		private object[][] DrawnSeriesValues(Func<double[,]> datapoint)
		{
			if (datapoint() == null) MapData();
			double[,] data = datapoint();
			object[][] values = new object[Math.Max(BaseChartStyle.Series.Count, 1)][];
			for (int s = 0; s < values.Length; s++)
			{
				if (BaseChartStyle.MultiDataBinding && s < BaseChartStyle.Series.Count)
				{
					SeriesData d = BaseChartStyle.Series[s].Data;
					values[s] = new object[d.Count];
					for (int i = 0; i < d.Count; i++) values[s][i] = d[i];
				}
				else
				{
					values[s] = new object[data == null || s >= data.GetLength(0) ? 0 : data.GetLength(1)];
					for (int i = 0; i < values[s].Length; i++) values[s][i] = data[s, i];
				}
			}
			return values;
		}

		/// <summary>
		/// Draws every series through draw (2D or with the chart's depth), each given the screen
		/// points of the one before it; place puts a category's value on the screen through the
		/// series' reference axes. Stacked series sit on the running total of the ones before.
		/// update records each series' data points first, so that what is drawn gets its hit region.
		/// </summary>
		protected void DrawMultipleSeries(Graphics g, Func<double[,]> datapoint, Func<int, double, MultipleProperties, PointF> place,
			Action<Graphics, PointF[], PointF[], int, int, int, Color, MultipleProperties> draw, Action<PointF[], object[], int> update)
		{
			object[][] values = DrawnSeriesValues(datapoint);
			PointF[][] points = new PointF[values.Length][];
			double[] total = new double[0];
			DataPointLabel.Clear();
			for (int s = 0; s < values.Length; s++)
			{
				if (total.Length < values[s].Length) Array.Resize(ref total, values[s].Length);
				points[s] = new PointF[values[s].Length];
				for (int i = 0; i < values[s].Length; i++)
				{
					double value = (double)values[s][i];
					if (BaseChartStyle.Stacked) value = total[i] += value;
					points[s][i] = place(i, value, DrawnSeriesProperties(s));
				}
				update(points[s], values[s], s);
				PointF[] old = s > 0 ? points[s - 1] : null;
				draw(g, old, (PointF[])points[s].Clone(), old == null ? 0 : old.Length, points[s].Length, s, GetStyleColor(s), DrawnSeriesProperties(s));
			}
		}

		/// <summary>
		/// Each series on its own row of the real 3D plot: the category along X (along Z when
		/// horizontal), the series along Y, the value along Z (along X when horizontal).
		/// </summary>
		protected void DrawMultipleSeries3D(Graphics g, Func<double[,]> datapoint, bool horizontal,
			Action<Graphics, Point3DF[], int, Color, MultipleProperties> draw, Action<Point3DF[], object[], int> update)
		{
			object[][] values = DrawnSeriesValues(datapoint);
			DataPointLabel.Clear();
			for (int s = 0; s < values.Length; s++)
			{
				Point3DF[] points = new Point3DF[values[s].Length];
				for (int i = 0; i < points.Length; i++)
				{
					float value = (float)(double)values[s][i];
					points[i] = horizontal ? new Point3DF(value, s, i) : new Point3DF(i, s, value);
				}
				update(points, values[s], s);
				draw(g, points, s, GetStyleColor(s), DrawnSeriesProperties(s));
			}
		}

		/// <summary>
		/// The outline of the area under a series: along its points and back along the series below
		/// it when stacked, else along the zero line.
		/// </summary>
		private PointF[] AreaPolygon(PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, bool stacked, bool horizontal)
		{
			Point zero = Plot.World2Screen(0, 0);
			PointF[] polygon = new PointF[count * 2];
			for (int i = 0; i < count; i++)
			{
				polygon[i] = data[i];
				polygon[count * 2 - 1 - i] = stacked && seriesNumber > 0 && oldData != null && i < oldCount ? oldData[i]
					: horizontal ? new PointF(zero.X, data[i].Y) : new PointF(data[i].X, zero.Y);
			}
			return polygon;
		}

		protected void Draw2DAreaSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor, MultipleProperties properties, bool stacked)
		{
			Draw2DArea(g, AreaPolygon(oldData, data, oldCount, count, seriesNumber, stacked, false), count, seriesNumber, seriesColor);
		}

		protected void DrawHorizontal2DAreaSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor, MultipleProperties properties, bool stacked)
		{
			Draw2DArea(g, AreaPolygon(oldData, data, oldCount, count, seriesNumber, stacked, true), count, seriesNumber, seriesColor);
		}

		private void Draw2DArea(Graphics g, PointF[] polygon, int count, int seriesNumber, Color seriesColor)
		{
			if (count < 2) return;
			UpdateToolTip(polygon, seriesNumber, 0);
			if (!BaseChartStyle.ColorPalette.Wireframe)
				using (SolidBrush brush = new SolidBrush(seriesColor)) g.FillPolygon(brush, polygon);
			if (BaseChartStyle.ColorPalette.Wireframe || BaseChartStyle.OutLineSameColor)
				using (Pen pen = new Pen(BaseChartStyle.ForeColor)) g.DrawPolygon(pen, polygon);
		}

		protected void DrawView3DAreaSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor, MultipleProperties properties, bool stacked)
		{
			DrawView3DArea(g, AreaPolygon(oldData, data, oldCount, count, seriesNumber, stacked, false), count, seriesNumber, seriesColor);
		}

		protected void DrawHorizontalView3DAreaSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor, MultipleProperties properties, bool stacked)
		{
			DrawView3DArea(g, AreaPolygon(oldData, data, oldCount, count, seriesNumber, stacked, true), count, seriesNumber, seriesColor);
		}

		/// <summary>The area drawn with the chart's depth: a darker copy set back behind the front face.</summary>
		private void DrawView3DArea(Graphics g, PointF[] polygon, int count, int seriesNumber, Color seriesColor)
		{
			if (count < 2) return;
			Size depth = BaseChartStyle.Depth;
			PointF[] back = new PointF[polygon.Length];
			for (int i = 0; i < polygon.Length; i++) back[i] = new PointF(polygon[i].X + depth.Width, polygon[i].Y - depth.Height);
			UpdateToolTip(polygon, seriesNumber, 0);
			using (SolidBrush brush = new SolidBrush(System.Windows.Forms.ControlPaint.Dark(seriesColor))) g.FillPolygon(brush, back);
			using (SolidBrush brush = new SolidBrush(seriesColor)) g.FillPolygon(brush, polygon);
			if (BaseChartStyle.OutLineSameColor)
				using (Pen pen = new Pen(BaseChartStyle.ForeColor)) g.DrawPolygon(pen, polygon);
		}

		protected void DrawReal3DAreaSeries(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor, MultipleProperties properties)
		{
			DrawReal3DArea(g, data, seriesNumber, seriesColor, false);
		}

		protected void DrawHorizontalReal3DAreaSeries(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor, MultipleProperties properties)
		{
			DrawReal3DArea(g, data, seriesNumber, seriesColor, true);
		}

		/// <summary>The area as a solid between the series' points and the zero plane, 0.9 deep.</summary>
		private void DrawReal3DArea(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor, bool horizontal)
		{
			if (data.Length < 2) return;
			Graphics3D plot = Plot as Graphics3D;
			Point3DF[] bottom = new Point3DF[data.Length];
			for (int i = 0; i < data.Length; i++) bottom[i] = horizontal ? new Point3DF(0, data[i].Y, data[i].Z) : new Point3DF(data[i].X, data[i].Y, 0);
			Shape area = new Shape(data, bottom, 0.9f, 0.5f, false, false);
			area.FillColor = seriesColor;
			foreach (Face face in area.Faces) face.FaceColor = seriesColor;
			area.EdgeColor = BaseChartStyle.OutLineSameColor ? BaseChartStyle.ForeColor : seriesColor;
			plot.ComplexType = true;
			plot.DrawObject3D(g, area, BaseChartStyle.ColorPalette.Wireframe, BaseChartStyle.OutLineSameColor, true);
			UpdateToolTip(plot.GetObject3DPath(area), seriesNumber, 0);
		}
	}
}
