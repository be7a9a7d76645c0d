// The piece of HorizontrolMultipleChart that draws a series as an area.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing3D;

namespace Valdezo.Charts.Multiple
{
	public sealed partial class HorizontrolMultipleChart
	{
		/// <summary>
		/// The outline of the area under a series: along its points and back along the series below
		/// it when stacked, else along the zero line.
		/// </summary>
		private PointF[] AreaPolygon(PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, bool stacked)
		{
			Plot plot = Plot;
			PointF[] polygon = new PointF[count * 2];
			for (int i = 0; i < count; i++)
			{
				polygon[i] = data[i];
				polygon[count * 2 - 1 - i] = stacked && seriesNumber > 0 && oldData != null && i < oldCount
					? oldData[i] : new PointF(plot.World2Screen(0, 0).X, data[i].Y);
			}
			return polygon;
		}

		private void DrawHorizontal2DAreaSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor, MultipleProperties properties, bool stacked)
		{
			if (count < 2) return;
			PointF[] polygon = AreaPolygon(oldData, data, oldCount, count, seriesNumber, stacked);
			UpdateToolTip(polygon, seriesNumber, 0);
			if (!BaseChartStyle.ColorPalette.Wireframe)
				using (SolidBrush brush = new SolidBrush(seriesColor)) g.FillPolygon(brush, polygon);
			if (BaseChartStyle.ColorPalette.Wireframe || BaseChartStyle.OutLineSameColor)
				using (Pen pen = new Pen(BaseChartStyle.ForeColor)) g.DrawPolygon(pen, polygon);
		}

		/// <summary>The area drawn with the chart's depth: a darker copy set back behind the front face.</summary>
		private void DrawHorizontalView3DAreaSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor, MultipleProperties properties, bool stacked)
		{
			if (count < 2) return;
			PointF[] polygon = AreaPolygon(oldData, data, oldCount, count, seriesNumber, stacked);
			Size depth = BaseChartStyle.Depth;
			PointF[] back = new PointF[polygon.Length];
			for (int i = 0; i < polygon.Length; i++) back[i] = new PointF(polygon[i].X + depth.Width, polygon[i].Y - depth.Height);
			UpdateToolTip(polygon, seriesNumber, 0);
			using (SolidBrush brush = new SolidBrush(System.Windows.Forms.ControlPaint.Dark(seriesColor))) g.FillPolygon(brush, back);
			using (SolidBrush brush = new SolidBrush(seriesColor)) g.FillPolygon(brush, polygon);
			if (BaseChartStyle.OutLineSameColor)
				using (Pen pen = new Pen(BaseChartStyle.ForeColor)) g.DrawPolygon(pen, polygon);
		}

		/// <summary>The area as a solid between the series' points and the zero plane, 0.9 deep.</summary>
		private void DrawHorizontalReal3DAreaSeries(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor, MultipleProperties properties)
		{
			if (data.Length < 2) return;
			Graphics3D plot = Plot as Graphics3D;
			Point3DF[] bottom = new Point3DF[data.Length];
			for (int i = 0; i < data.Length; i++) bottom[i] = new Point3DF(0, data[i].Y, data[i].Z);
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
