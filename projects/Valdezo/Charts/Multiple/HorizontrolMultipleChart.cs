// The piece of HorizontrolMultipleChart that draws its series, each as the bar, line or area its properties name,
// through BaseChart's multiple-series layout.
using System.Drawing;
using Valdezo.Glib.Drawing;

namespace Valdezo.Charts.Multiple
{
	public sealed partial class HorizontrolMultipleChart
	{
		protected override void Render(Graphics g, Plot plot)
		{
			DrawMultipleSeries(g, plot, () => datapoint, true, DrawHorizontal2DSeries, Update2DMultipleChartDataPoint);
		}

		protected override void RenderView3D(Graphics g, Plot plot)
		{
			DrawMultipleSeries(g, plot, () => datapoint, true, DrawHorizontalView3DSeries, (points, values, s) => UpdateView3DMultipleChartDataPoint(points, values, s, s));
		}

		protected override void Render3D(Graphics g, Plot plot)
		{
			DrawMultipleSeries3D(g, () => datapoint, true, DrawHorizontalReal3DSeries, UpdateReal3DMultipleChartDataPoint);
		}
	}
}
