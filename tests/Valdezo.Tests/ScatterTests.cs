/*
 * Renders scatter charts and checks their hit regions. The first test pairs an X column with a Y
 * column to make one series of four points. The second test gives two X and Y pairs over two rows,
 * and checks that all four points land inside the plot viewport.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Valdezo.Data.DataSet;
using Valdezo.Glib;
using Valdezo.Glib.Container;
using Xunit;

public class ScatterTests
{
    [Fact]
    public void ScatterChart_PlotsOneSeriesFromAnXAndAYColumn()
    {
        ValdezoChart chart = new ValdezoChart { Chart = ChartTypes.Scatter, Size = new Size(450, 350) };
        chart.ChartControl.ToolTip.Active = true;
        double[,] xy = { { 1, 2, 3, 4 }, { 10, 30, 20, 40 } };
        chart.BindData(new AutoDataSet(new[] { "a", "b", "c", "d" }, new[] { "X", "Y" }, xy).GetValdezoDataSet(), new ValdezoDataLayout());
        chart.ChartControl.ExportImage(new MemoryStream(), ImageFormat.Png);

        Assert.Equal(4, chart.ChartControl.ToolTip.Count);
    }

    [Fact]
    public void ScatterChart_SizesItsAxesToTakeInTheLaterSeries()
    {
        ValdezoChart chart = new ValdezoChart { Chart = ChartTypes.Scatter, Size = new Size(450, 350) };
        chart.ChartControl.ToolTip.Active = true;
        // Each row of xy is one column: X {1,2} and Y {10,20}, then X2 {30,40} and Y2 {50,60}. The
        // second series is therefore the points (30,50) and (40,60), well past the first series'
        // range.
        double[,] xy = { { 1, 2 }, { 10, 20 }, { 30, 40 }, { 50, 60 } };
        chart.BindData(new AutoDataSet(new[] { "a", "b" }, new[] { "X", "Y", "X2", "Y2" }, xy).GetValdezoDataSet(), new ValdezoDataLayout());
        chart.ChartControl.ExportImage(new MemoryStream(), ImageFormat.Png);
        RectangleF plot = chart.ChartControl.Plot.ViewportBound;
        // Inflating the viewport by one pixel on each side leaves room for rounding at the plot's
        // edge.
        plot.Inflate(1, 1);

        Assert.Equal(4, chart.ChartControl.ToolTip.Count);
        for (int i = 0; i < 4; i++)
        {
            RectangleF hit = chart.ChartControl.ToolTip[i].Path.GetBounds();
            // Only the centre of a point's region must fall inside, so a marker that sits at an
            // axis end still passes.
            Assert.True(plot.Contains(hit.X + hit.Width / 2, hit.Y + hit.Height / 2), "point " + i + " at " + hit + " outside " + plot);
        }
    }
}
