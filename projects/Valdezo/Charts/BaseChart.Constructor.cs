// The piece of BaseChart that holds its constructor, the data copy of several charts and the real-3D mouse rotation.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using Valdezo.Glib.Styles;
using Valdezo.Utils.HitTest;

namespace Valdezo.Charts
{
	public abstract partial class BaseChart
	{
		/// <summary>
		/// Builds the chart: its components, style, tool tip and painting. webMode selects the web
		/// fills and turns off the mouse work that only a window does.
		/// </summary>
		protected BaseChart(bool webMode)
		{
			this.WebMode = webMode;
			this.doublebuffer = true;
			SetStyle(ControlStyles.UserPaint | ControlStyles.AllPaintingInWmPaint | ControlStyles.ResizeRedraw, true);
			this.Style = new ChartStyle(webMode);
			// No layout runs while the parts are made; the derived chart's PostInitializeComponent lays it out.
			BeginInit();
			InitializeComponent();
			this.toolTipObjects = new ArrayList();
			InitializeToolTip();
			EndInit();
		}

		/// <summary>
		/// The data as points[column, row], each value a float, for the charts that read their data
		/// that way; its rows are the chart's categories.
		/// </summary>
		protected float[,] DataPoints(Valdezo.Data.DataSet.IValdezoData data)
		{
			float[,] points = new float[data.GetColumnCount(), data.GetRowCount()];
			for (int i = 0; i < points.GetLength(0); i++)
				for (int j = 0; j < points.GetLength(1); j++)
					points[i, j] = (float)data.GetValue(i, j);
			this.CategoryCount = points.GetLength(1);
			return points;
		}

		/// <summary>The total of each category (row) of points[column, row].</summary>
		protected static float[] CategoryTotals(float[,] points)
		{
			float[] totals = new float[points.GetLength(1)];
			for (int i = 0; i < points.GetLength(0); i++)
				for (int j = 0; j < totals.Length; j++)
					totals[j] += points[i, j];
			return totals;
		}

		/// <summary>Prepares the X, Y and Z axes for the real 3D plot.</summary>
		protected void PreAxis3D()
		{
			PreXAxis3D();
			PreYAxis3D();
			PreZAxis3D();
		}

		/// <summary>
		/// In a real 3D view, a left drag with the rotate key held turns the chart (one degree a
		/// pixel) and the wheel zooms; elsewhere it does nothing.
		/// </summary>
		private void MouseRotate3D(MouseEventArgs e)
		{
			if (!IsReal3D()) return;
			if (e.Delta != 0)
			{
				real3DView.Zoom += e.Delta / 120;
				return;
			}
			if (e.Clicks > 0 || mouseState != MouseState.Rotate)
			{
				startRotatedCenter = new Point(e.X, e.Y);
				if (keyState == KeyState.Hold) mouseState = MouseState.Rotate;
				return;
			}
			real3DView.Horizontal_Rotate += e.X - startRotatedCenter.X;
			real3DView.Vertical_Rotate += e.Y - startRotatedCenter.Y;
			startRotatedCenter = new Point(e.X, e.Y);
		}
	}
}
