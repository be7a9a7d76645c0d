// The piece of MultipleChart that draws its series, each as the bar, line or area its properties name,
// through BaseChart's multiple-series layout.
using System.Drawing;
using Valdezo.Glib.Drawing;

namespace Valdezo.Charts.Multiple
{
	public sealed partial class MultipleChart
	{
		/// <summary>The screen point of a series' value in a category, through the series' reference axes.</summary>
		private PointF Place(int category, double value, MultipleProperties series)
		{
			return Plot.World2Screen(CheckLabelRef(series.LabelAxis, category), CheckValueRef(series.ValueAxis, value));
		}

		protected override void Render(Graphics g, Plot plot)
		{
			DrawMultipleSeries(g, () => datapoint, Place, Draw2DSeries, Update2DMultipleChartDataPoint);
		}

		protected override void RenderView3D(Graphics g, Plot plot)
		{
			DrawMultipleSeries(g, () => datapoint, Place, DrawView3DSeries, (points, values, s) => UpdateView3DMultipleChartDataPoint(points, values, s, s));
		}

		protected override void Render3D(Graphics g, Plot plot)
		{
			DrawMultipleSeries3D(g, () => datapoint, false, DrawReal3DSeries, UpdateReal3DMultipleChartDataPoint);
		}
	}
}
