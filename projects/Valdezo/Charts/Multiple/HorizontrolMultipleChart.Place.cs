// The piece of HorizontrolMultipleChart that draws its series, each as the bar, line or area its properties name,
// through BaseChart's multiple-series layout.
using System.Drawing;
using Valdezo.Glib.Drawing;

namespace Valdezo.Charts.Multiple
{
	public sealed partial class HorizontrolMultipleChart
	{
		/// <summary>The screen point of a series' value in a category, through the series' reference axes.</summary>
		private PointF Place(int category, double value, MultipleProperties series)
		{
			return Plot.World2Screen(CheckValueRef(series.ValueAxis, value), CheckLabelRef(series.LabelAxis, category));
		}

		protected override void Render(Graphics g, Plot plot)
		{
			DrawMultipleSeries(g, () => datapoint, Place, DrawHorizontal2DSeries, Update2DMultipleChartDataPoint);
		}

		protected override void RenderView3D(Graphics g, Plot plot)
		{
			DrawMultipleSeries(g, () => datapoint, Place, DrawHorizontalView3DSeries, (points, values, s) => UpdateView3DMultipleChartDataPoint(points, values, s, s));
		}

		protected override void Render3D(Graphics g, Plot plot)
		{
			DrawMultipleSeries3D(g, () => datapoint, true, DrawHorizontalReal3DSeries, UpdateReal3DMultipleChartDataPoint);
		}
	}
}
