/*
 * Checks that a doughnut chart bound to four shares and then rendered records one tool-tip hit
 * region per slice, and that each region carries the value of its own row.
 */
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Valdezo.Data.DataSet;
using Valdezo.Glib;
using Valdezo.Glib.Container;
using Valdezo.Utils.HitTest;
using Xunit;

/// <summary>The doughnut chart's slices as a form's user points at them.</summary>
public class DoughnutHitTests
{
    [Fact]
    public void DoughnutChart_GivesEverySliceAHitRegionWithItsValue()
    {
        ValdezoChart chart = new ValdezoChart { Chart = ChartTypes.Doughnut, Size = new Size(450, 350) };
        chart.ChartControl.ToolTip.Active = true;
        double[] shares = { 40, 25, 20, 15 };
        chart.BindData(new AutoDataSet(new[] { "A", "B", "C", "D" }, new[] { "Share" }, shares).GetValdezoDataSet(), new ValdezoDataLayout());
        // The export renders the chart into a discarded stream, and the hit regions are counted
        // only after it.
        chart.ChartControl.ExportImage(new MemoryStream(), ImageFormat.Png);

        Assert.Equal(4, chart.ChartControl.ToolTip.Count);
        for (int i = 0; i < 4; i++)
        {
            HitTestInfo hit = chart.ChartControl.ToolTip[i];
            // Regions need not come in row order, so each one is matched through its own
            // RowNumber: for example, row 1 must carry 25 to three decimals.
            Assert.Equal(shares[hit.RowNumber], hit.Value, 3);
        }
    }
}
