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
}
