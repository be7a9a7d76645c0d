using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using Valdezo.Data.DataSet;
using Valdezo.Glib;
using Valdezo.Glib.Container;
using Xunit;

/// <summary>The 100% stacked area chart as a form holds it, bound to a data set and drawn.</summary>
public class StackedArea100Tests
{
    [Fact]
    public void StackedArea100_FillsThePlotToTheTopWithItsSeriesShares()
    {
        ValdezoChart chart = new ValdezoChart { Chart = ChartTypes.StackedArea100, Size = new Size(450, 350) };
        chart.BindData(new AutoDataSet(new[] { "Q1", "Q2", "Q3", "Q4" }, new[] { "North", "South" },
            new double[,] { { 12, 19, 7, 15 }, { 8, 11, 14, 6 } }).GetValdezoDataSet(), new ValdezoDataLayout());
        MemoryStream ms = new MemoryStream();
        chart.ChartControl.ExportImage(ms, ImageFormat.Png);
        ms.Position = 0;
        using (Bitmap bmp = new Bitmap(ms))
        {
            // Q3: North has 7 of 21, a third; South fills the rest of the column up to 100%.
            Rectangle plot = chart.ChartControl.Plot.ViewportBound;
            int x = plot.Left + plot.Width * 2 / 3;
            System.Func<double, Color> at = share => bmp.GetPixel(x, plot.Bottom - (int)(plot.Height * share));
            Assert.NotEqual(at(0.28), at(0.38));
            Assert.Equal(at(0.38), at(0.97));
            Assert.Equal(at(0.05), at(0.28));
        }
    }
}
