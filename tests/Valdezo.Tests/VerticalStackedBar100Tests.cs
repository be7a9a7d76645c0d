/*
 * Renders a 100% stacked column chart of two series over four quarters. It checks that each of the
 * eight segment regions, measured against the plot height, is as tall as its value's share of the
 * column total.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Valdezo.Data.DataSet;
using Valdezo.Glib;
using Valdezo.Glib.Container;
using Valdezo.Utils.HitTest;
using Xunit;

/// <summary>The vertical 100% stacked bar chart as a form holds it, bound to a data set and drawn.</summary>
public class VerticalStackedBar100Tests
{
    [Fact]
    public void VerticalStackedBar100_GivesEachSegmentItsShareOfTheColumn()
    {
        ValdezoChart chart = new ValdezoChart { Chart = ChartTypes.VerticalStackedBar100, Size = new Size(450, 350) };
        chart.ChartControl.ToolTip.Active = true;
        double[,] sales = { { 12, 19, 7, 15 }, { 8, 11, 14, 6 } };
        chart.BindData(new AutoDataSet(new[] { "Q1", "Q2", "Q3", "Q4" }, new[] { "North", "South" }, sales).GetValdezoDataSet(), new ValdezoDataLayout());
        chart.ChartControl.ExportImage(new MemoryStream(), ImageFormat.Png);

        Assert.Equal(8, chart.ChartControl.ToolTip.Count);
        // The full plot height stands for 100% of a column.
        float column = chart.ChartControl.Plot.ViewportBound.Height;
        for (int i = 0; i < 8; i++)
        {
            HitTestInfo hit = chart.ChartControl.ToolTip[i];
            // For Q3 (column 2), North is 7 of 21, a third, and South is 14 of 21, two thirds.
            // sales holds doubles, so the division is not truncated.
            double share = sales[hit.RowNumber, hit.ColumnNumber] / (sales[0, hit.ColumnNumber] + sales[1, hit.ColumnNumber]);
            // The tolerance of 0.02 of the column absorbs pixel rounding of the segment edges.
            Assert.InRange(hit.Path.GetBounds().Height / column - share, -0.02, 0.02);
        }
    }
}
