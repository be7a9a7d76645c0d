// The piece of SurfaceChart that draws the surface in the real 3D view.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing3D;

namespace Valdezo.Charts.Surface
{
	public partial class SurfaceChart
	{
		/// <summary>
		/// Lays the data out as a grid of heights (X the column, Y the row, Z the value) and draws
		/// each cell as a face coloured by its mean height.
		/// </summary>
		protected override void Render3D(Graphics g, Plot plot)
		{
			if (datapoint == null) MapData();
			Graphics3D plot3D = plot as Graphics3D;
			if (datapoint == null || plot3D == null) return;
			if (colorPalette == null) Pre_Layout();
			int cols = datapoint.GetLength(0), rows = datapoint.GetLength(1);
			Vector3D[] vertices = new Vector3D[cols * rows];
			for (int i = 0; i < cols; i++)
				for (int j = 0; j < rows; j++)
					vertices[i * rows + j] = new Vector3D(i, j, datapoint[i, j]);
			Face[] faces = new Face[Math.Max(cols - 1, 0) * Math.Max(rows - 1, 0)];
			int f = 0;
			for (int i = 0; i < cols - 1; i++)
				for (int j = 0; j < rows - 1; j++)
				{
					double mean = (datapoint[i, j] + datapoint[i + 1, j] + datapoint[i + 1, j + 1] + datapoint[i, j + 1]) / 4.0;
					faces[f++] = new Face(GetValueColor(mean), i * rows + j, (i + 1) * rows + j, (i + 1) * rows + j + 1, i * rows + j + 1);
				}
			surfaces = new Surfaces();
			surfaces.Vertices = vertices;
			surfaces.Faces = faces;
			surfaces.EdgeColor = BaseChartStyle.OutLineSameColor ? Style.ForeColor : Color.Transparent;
			plot3D.DrawObject3D(g, surfaces, Style.ColorPalette.Wireframe, BaseChartStyle.OutLineSameColor, true);
		}
	}
}
