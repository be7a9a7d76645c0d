/*
 * Maps a ChartTypes value to a new chart object returned as BaseChart, so callers pick a chart
 * kind by enum and then work only with the common base. Two overloads share one mapping: the first
 * uses each chart's parameterless constructor, and the second passes a webmode flag to each
 * chart's constructor. A value without its own case yields a line chart in either overload instead
 * of an error. Each call builds a new instance; nothing is cached or shared between calls.
 */
using Valdezo.Charts;

namespace Valdezo.Glib.Container
{
	public class ChartFactory 
	{
		/// <summary>
		/// Returns a fresh chart for ct built with default construction; for example
		/// ChartTypes.Doughnut gives a new DoughnutChart and ChartTypes.Surface a new SurfaceChart.
		/// </summary>
		public static Valdezo.Charts.BaseChart MakeChart(Valdezo.Glib.Container.ChartTypes ct) 
		{
			// Keep this case list in step with the webmode overload below; a ChartTypes member
			// added to only one switch quietly falls to the line chart in the other.
			switch (ct) 
			{
				case Valdezo.Glib.Container.ChartTypes.Pie:
					return new Valdezo.Charts.Pie.PieChart();

				case Valdezo.Glib.Container.ChartTypes.HighLowOpenClose:
					return new Valdezo.Charts.HightLowOpenClose.HightLowOpenCloseChart();

				case Valdezo.Glib.Container.ChartTypes.CandleStick:
					return new Valdezo.Charts.HightLowOpenClose.CandleStickChart();

				case Valdezo.Glib.Container.ChartTypes.Bubble:
					return new Valdezo.Charts.Bubble.BubbleChart();

				case Valdezo.Glib.Container.ChartTypes.Scatter:
					return new Valdezo.Charts.Scatter.ScatterChart();

				case Valdezo.Glib.Container.ChartTypes.BubbleWithX:
					return new Valdezo.Charts.Bubble.BubbleWithXChart();

				case Valdezo.Glib.Container.ChartTypes.VerticalBar:
					return new Valdezo.Charts.Bar.VerticalGroupBarChart();

				case Valdezo.Glib.Container.ChartTypes.HorizontalBar:
					return new Valdezo.Charts.Bar.HorizontalGroupBarChart();

				case Valdezo.Glib.Container.ChartTypes.VerticalStackedBar100:
					return new Valdezo.Charts.Bar.VerticalStackedBar100();

				case Valdezo.Glib.Container.ChartTypes.HorizontalStackedBar100:
					return new Valdezo.Charts.Bar.HorizontalStackedBar100();

				case Valdezo.Glib.Container.ChartTypes.Line:
					return new Valdezo.Charts.Line.LineChart();

				case Valdezo.Glib.Container.ChartTypes.Area:
					return new Valdezo.Charts.Area.AreaChart();

				case Valdezo.Glib.Container.ChartTypes.StackedArea100:
					return new Valdezo.Charts.Area.StackedAreaChart100();

				case Valdezo.Glib.Container.ChartTypes.Doughnut:
					return new Valdezo.Charts.Doughnut.DoughnutChart();
                     
				case Valdezo.Glib.Container.ChartTypes.Multiple:
					return new Valdezo.Charts.Multiple.MultipleChart();

				case Valdezo.Glib.Container.ChartTypes.HorizontalMultiple:
					return new Valdezo.Charts.Multiple.HorizontrolMultipleChart();

                case Valdezo.Glib.Container.ChartTypes.Surface:
                    return new Valdezo.Charts.Surface.SurfaceChart();
			
				// Unmatched values, including any ChartTypes member added later without a case
				// here, fall back to a line chart rather than throwing, so callers never receive
				// null from this method.
				default:
					return new Valdezo.Charts.Line.LineChart();
			
			}

		}

		/// <summary>
		/// Same mapping as the overload above, except that each chart receives webmode through its
		/// constructor; what the flag changes is decided inside the chart classes.
		/// </summary>
		public static Valdezo.Charts.BaseChart MakeChart(Valdezo.Glib.Container.ChartTypes ct, bool webmode) 
		{
			switch (ct) 
			{
				case Valdezo.Glib.Container.ChartTypes.Pie:
					return new Valdezo.Charts.Pie.PieChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.HighLowOpenClose:
					return new Valdezo.Charts.HightLowOpenClose.HightLowOpenCloseChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.CandleStick:
					return new Valdezo.Charts.HightLowOpenClose.CandleStickChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.Bubble:
					return new Valdezo.Charts.Bubble.BubbleChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.Scatter:
					return new Valdezo.Charts.Scatter.ScatterChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.BubbleWithX:
					return new Valdezo.Charts.Bubble.BubbleWithXChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.VerticalBar:
					return new Valdezo.Charts.Bar.VerticalGroupBarChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.HorizontalBar:
					return new Valdezo.Charts.Bar.HorizontalGroupBarChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.VerticalStackedBar100:
					return new Valdezo.Charts.Bar.VerticalStackedBar100(webmode);

				case Valdezo.Glib.Container.ChartTypes.HorizontalStackedBar100:
					return new Valdezo.Charts.Bar.HorizontalStackedBar100(webmode);

				case Valdezo.Glib.Container.ChartTypes.Line:
					return new Valdezo.Charts.Line.LineChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.Area:
					return new Valdezo.Charts.Area.AreaChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.StackedArea100:
					return new Valdezo.Charts.Area.StackedAreaChart100(webmode);

				case Valdezo.Glib.Container.ChartTypes.Doughnut:
					return new Valdezo.Charts.Doughnut.DoughnutChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.Multiple:
					return new Valdezo.Charts.Multiple.MultipleChart(webmode);

				case Valdezo.Glib.Container.ChartTypes.HorizontalMultiple:
					return new Valdezo.Charts.Multiple.HorizontrolMultipleChart(webmode);

                case Valdezo.Glib.Container.ChartTypes.Surface:
                    return new Valdezo.Charts.Surface.SurfaceChart(webmode);

				// The fallback mirrors the parameterless overload: an unmatched value gives a
				// LineChart built with the same webmode flag.
				default:
					return new Valdezo.Charts.Line.LineChart(webmode);
			}
		}
	}
}
