/*
 * Draws real charts of each kind at 450 by 350 pixels, exports each to a PNG bitmap, and checks
 * the geometry in two ways. One is the hit-test regions the chart records in its ToolTip list,
 * keyed by column and row number. The other is pixels read back from the image. Chart applies an
 * optional set-up before binding, and it gives pie and doughnut one series of shares and every
 * other kind two series over four quarters. Every test draws before it reads Regions, and
 * LabelCentres finds category labels as runs of dark pixels beside the plot.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Threading.Tasks;
using System.Xml;
using Valdezo.Data.DataSet;
using Valdezo.Glib;
using Valdezo.Glib.Axis;
using Valdezo.Glib.Container;
using Valdezo.Glib.Grid;
using Valdezo.Utils.HitTest;
using Valdezo.Utils.Serialization;
using Xunit;

/// <summary>
/// Each chart kind as a form holds it: a ValdezoChart of that kind, bound to a data set, drawn,
/// then read back through the hit regions it laid out or the pixels it drew.
/// </summary>
public class ChartTests
{
    /// <summary>
    /// Indexed [series, category], North first. North's Q2 value of 19 is the tallest single value,
    /// so tests use it as the reference bar.
    /// </summary>
    static readonly double[,] Sales = { { 12, 19, 7, 15 }, { 8, 11, 14, 6 } };
    /// <summary>
    /// The shares sum to 100, so each is directly a percentage of the circle.
    /// </summary>
    static readonly double[] Shares = { 40, 25, 20, 15 };

    static ValdezoChart Chart(ChartTypes type, Action<ValdezoChart> setUp = null)
    {
        ValdezoChart chart = new ValdezoChart { Chart = type, Size = new Size(450, 350) };
        // Tooltips are switched on because the tests read every shape back from the ToolTip
        // hit-test list.
        chart.ChartControl.ToolTip.Active = true;
        // The set-up runs before BindData, so style choices such as log scale or stacking apply
        // when the data is bound.
        if (setUp != null) setUp(chart);
        AutoDataSet data = type == ChartTypes.Pie || type == ChartTypes.Doughnut
            ? new AutoDataSet(new[] { "A", "B", "C", "D" }, new[] { "Share" }, Shares)
            : new AutoDataSet(new[] { "Q1", "Q2", "Q3", "Q4" }, new[] { "North", "South" }, Sales);
        chart.BindData(data.GetValdezoDataSet(), new ValdezoDataLayout());
        return chart;
    }

    static Bitmap Draw(ValdezoChart chart)
    {
        // The stream is left open, because a GDI+ Bitmap made from a stream needs that stream for
        // the bitmap's lifetime.
        MemoryStream ms = new MemoryStream();
        chart.ChartControl.ExportImage(ms, ImageFormat.Png);
        // Rewound after export so the Bitmap reads the PNG from its first byte.
        ms.Position = 0;
        return new Bitmap(ms);
    }

    static Dictionary<Point, RectangleF> Regions(ValdezoChart chart)
    {
        Dictionary<Point, RectangleF> regions = new Dictionary<Point, RectangleF>();
        for (int i = 0; i < chart.ChartControl.ToolTip.Count; i++)
        {
            HitTestInfo hit = chart.ChartControl.ToolTip[i];
            // Regions are keyed by (column, row); a later hit with the same key replaces an
            // earlier one.
            regions[new Point(hit.ColumnNumber, hit.RowNumber)] = hit.Path.GetBounds();
        }
        return regions;
    }

    [Fact]
    public void VerticalBarChart_PutsEachCategorysBarsSideBySideAtHeightsScaledToTheirValues()
    {
        ValdezoChart chart = Chart(ChartTypes.VerticalBar);
        Draw(chart).Dispose();
        Dictionary<Point, RectangleF> bars = Regions(chart);

        // 2 series × 4 categories gives 8 bars.
        Assert.Equal(8, bars.Count);
        // Key (1, 0) is category Q2 of North, value 19. Its height over 19 gives pixels per unit,
        // assuming bars rise from zero.
        float pixelsPerUnit = bars[new Point(1, 0)].Height / 19f;
        for (int category = 0; category < 4; category++)
        {
            RectangleF north = bars[new Point(category, 0)], south = bars[new Point(category, 1)];
            // Precision 0 lets edges differ by rounding only: North's right edge touches South's
            // left edge.
            Assert.Equal(north.Right, south.Left, 0);
            Assert.Equal(north.Width, south.Width, 0);
            Assert.Equal(north.Bottom, south.Bottom, 0);
            Assert.Equal(Sales[0, category] * pixelsPerUnit, north.Height, 0);
            Assert.Equal(Sales[1, category] * pixelsPerUnit, south.Height, 0);
            // Groups do not touch: each starts after the previous group's South bar ends.
            if (category > 0) Assert.True(north.Left > bars[new Point(category - 1, 1)].Right);
        }
    }

    [Fact]
    public void VerticalBarChart_GivenItsDataThroughChartData_DrawsThatData()
    {
        ValdezoChart chart = new ValdezoChart { Chart = ChartTypes.VerticalBar, Size = new Size(450, 350) };
        chart.ChartControl.ToolTip.Active = true;
        // Data is given through the ChartData property instead of BindData, and must draw the same
        // bars.
        chart.ChartControl.ChartData = new AutoDataSet(new[] { "Q1", "Q2", "Q3", "Q4" }, new[] { "North", "South" }, Sales).GetValdezoDataSet();
        Draw(chart).Dispose();
        Dictionary<Point, RectangleF> bars = Regions(chart);

        Assert.Equal(8, bars.Count);
        float pixelsPerUnit = bars[new Point(1, 0)].Height / 19f;
        for (int category = 0; category < 4; category++)
            for (int series = 0; series < 2; series++)
                Assert.Equal(Sales[series, category] * pixelsPerUnit, bars[new Point(category, series)].Height, 0);
    }

    [Fact]
    public void MinorGrid_WithAUnitStepUnderAPixel_LetsTheChartDraw()
    {
        ValdezoChart chart = Chart(ChartTypes.VerticalBar, c =>
        {
            c.ChartControl.YAxisStyle.MinorGrid.Visible = true;
            c.ChartControl.YAxisStyle.MinorGrid.ScaleType = GridScaleType.Unit;
            // A unit step of 0.01 makes minor grid lines closer together than a pixel.
            c.ChartControl.YAxisStyle.MinorGrid.StepScale = 0.01m;
        });

        // Drawing on a worker thread with a 10 second limit turns a hang into a failed assertion.
        Assert.True(Task.Run(() => Draw(chart).Dispose()).Wait(10000), "drawing did not finish");
    }

    [Theory]
    [InlineData(ChartTypes.VerticalBar)]
    [InlineData(ChartTypes.HorizontalBar)]
    public void BarChart_OnALogValueAxis_DrawsEachBarFromOneToTheLogOfItsValue(ChartTypes type)
    {
        bool vertical = type == ChartTypes.VerticalBar;
        // The value axis is Y for vertical bars and X for horizontal bars, so the log scale goes
        // on whichever that is.
        ValdezoChart chart = Chart(type, c => (vertical ? c.ChartControl.YAxisStyle : c.ChartControl.XAxisStyle).ScaleType = AxisScaleTypes.Log);
        Draw(chart).Dispose();
        Dictionary<Point, RectangleF> bars = Regions(chart);
        Func<RectangleF, float> length = r => vertical ? r.Height : r.Width;

        Assert.Equal(8, bars.Count);
        // On a log axis starting at 1, a bar's length is proportional to log10 of its value, so
        // the 19 bar fixes the pixels per power.
        float pixelsPerPower = length(bars[new Point(1, 0)]) / (float)Math.Log10(19);
        for (int category = 0; category < 4; category++)
            for (int series = 0; series < 2; series++)
                Assert.InRange(length(bars[new Point(category, series)]) - Math.Log10(Sales[series, category]) * pixelsPerPower, -1.5, 1.5);
    }

    [Theory]
    [InlineData(ChartTypes.VerticalBar)]
    [InlineData(ChartTypes.HorizontalBar)]
    public void BarChart_DrawsEveryGroupWholeInsideThePlotCentredOnItsCategoryLabel(ChartTypes type)
    {
        ValdezoChart chart = Chart(type);
        bool vertical = type == ChartTypes.VerticalBar;
        List<float> labels;
        using (Bitmap bmp = Draw(chart)) labels = LabelCentres(bmp, chart.ChartControl.Plot.ViewportBound, vertical);
        Dictionary<Point, RectangleF> bars = Regions(chart);
        RectangleF plot = chart.ChartControl.Plot.ViewportBound;
        // One pixel of slack lets bars that reach the plot's edge still count as inside.
        plot.Inflate(1, 1);

        Assert.Equal(4, labels.Count);
        if (!vertical) labels.Reverse();   // the first category is at the bottom
        for (int category = 0; category < 4; category++)
        {
            RectangleF group = RectangleF.Union(bars[new Point(category, 0)], bars[new Point(category, 1)]);
            Assert.True(plot.Contains(group), "category " + category + " at " + group + " outside " + plot);
            float centre = vertical ? group.X + group.Width / 2 : group.Y + group.Height / 2;
            // Each group's centre must lie within 2 pixels of its label's centre.
            Assert.InRange(centre - labels[category], -2f, 2f);
        }
    }

    [Fact]
    public void MultipleChart_PutsEachBarOfItsSeriesOnItsCategoryLabel()
    {
        // In this chart the key is column 0 with the category as row, unlike the bar chart's
        // category-by-series key.
        ValdezoChart chart = Chart(ChartTypes.Multiple, c => c.Style.DataPointLabel.Visible = true);
        List<float> labels;
        using (Bitmap bmp = Draw(chart)) labels = LabelCentres(bmp, chart.ChartControl.Plot.ViewportBound, true);
        Dictionary<Point, RectangleF> bars = Regions(chart);

        Assert.Equal(4, labels.Count);
        for (int category = 0; category < 4; category++)
        {
            RectangleF bar = bars[new Point(0, category)];
            Assert.InRange(bar.X + bar.Width / 2 - labels[category], -2f, 2f);
        }
    }

    [Fact]
    public void HorizontalMultipleChart_DrawsEachBarOfItsSeriesFromTheAxisAtALengthScaledToItsValue()
    {
        ValdezoChart chart = Chart(ChartTypes.HorizontalMultiple, c => c.Style.DataPointLabel.Visible = true);
        Draw(chart).Dispose();
        Dictionary<Point, RectangleF> bars = Regions(chart);

        Assert.Equal(4, bars.Count);
        // Key (0, 1) is Q2 with value 19, the reference for pixels per unit.
        float pixelsPerUnit = bars[new Point(0, 1)].Width / 19f;
        for (int category = 0; category < 4; category++)
        {
            // Every bar starts at the plot's left edge, where the value axis sits.
            Assert.Equal(chart.ChartControl.Plot.ViewportBound.Left, bars[new Point(0, category)].Left, 0);
            Assert.Equal(Sales[0, category] * pixelsPerUnit, bars[new Point(0, category)].Width, 0);
            // Each later category's bar lies wholly above the previous one, so categories climb up
            // the plot.
            if (category > 0) Assert.True(bars[new Point(0, category)].Bottom < bars[new Point(0, category - 1)].Top);
        }
    }

    [Theory]
    [InlineData(ChartTypes.Multiple)]
    [InlineData(ChartTypes.HorizontalMultiple)]
    public void MultipleChart_DrawsTheBarOfASingleCategoryAcrossTheMiddleOfThePlot(ChartTypes type)
    {
        ValdezoChart chart = new ValdezoChart { Chart = type, Size = new Size(450, 350) };
        chart.ChartControl.ToolTip.Active = true;
        chart.Style.DataPointLabel.Visible = true;
        // One category with values 12 and 8 tests the case where the category axis has a single
        // slot.
        chart.BindData(new AutoDataSet(new[] { "Q1" }, new[] { "North", "South" }, new double[,] { { 12 }, { 8 } }).GetValdezoDataSet(), new ValdezoDataLayout());
        Draw(chart).Dispose();
        RectangleF bar = Regions(chart)[new Point(0, 0)];
        RectangleF plot = chart.ChartControl.Plot.ViewportBound;

        // The bar is centred across the plot's width for Multiple and across its height for
        // HorizontalMultiple.
        if (type == ChartTypes.Multiple)
            Assert.InRange(bar.X + bar.Width / 2 - (plot.X + plot.Width / 2), -2f, 2f);
        else
            Assert.InRange(bar.Y + bar.Height / 2 - (plot.Y + plot.Height / 2), -2f, 2f);
        Assert.True(bar.Width > 0 && bar.Height > 0);
    }

    /// <summary>
    /// The centres of the labels drawn beside the category axis: dark pixels in the band just
    /// past the tick marks, below the plot (vertical bars) or left of it (horizontal bars).
    /// </summary>
    static List<float> LabelCentres(Bitmap bmp, Rectangle plot, bool below)
    {
        // first and last mark the current dark run. Starting last at -10 makes the first dark
        // pixel at any i ≥ 0 open a run.
        List<float> centres = new List<float>();
        int first = -1, last = -10;
        // The bound is inclusive so one extra light step can close a run that ends near the edge.
        // The inner guard keeps that step from reading outside the image.
        for (int i = 0; i <= (below ? bmp.Width : bmp.Height); i++)
        {
            bool dark = false;
            // Only the band 6 to 29 pixels past the plot edge is sampled, which is where the tests
            // expect the category labels, past the tick marks.
            for (int k = 6; k < 30 && i < (below ? bmp.Width : bmp.Height); k++)
            {
                Color c = below ? bmp.GetPixel(i, plot.Bottom + k) : bmp.GetPixel(plot.Left - k, i);
                // A pixel is dark when all three channels are below 100.
                dark |= c.R < 100 && c.G < 100 && c.B < 100;
            }
            // A dark pixel more than 4 pixels after the last dark one starts a new run, so gaps of
            // up to 4 between letters stay inside one label.
            if (dark && i - last > 4) first = i;
            if (dark) last = i;
            else if (i - last == 5 && last - first >= 3) centres.Add((first + last) / 2f);
        }
        return centres;
    }

    [Fact]
    public void StackedVerticalBars_SitEachOnTheOneBelowAtTheSamePlace()
    {
        ValdezoChart chart = Chart(ChartTypes.VerticalBar, c => c.Style.BarProperties.Stacked = true);
        Draw(chart).Dispose();
        Dictionary<Point, RectangleF> bars = Regions(chart);

        for (int category = 0; category < 4; category++)
        {
            RectangleF north = bars[new Point(category, 0)], south = bars[new Point(category, 1)];
            Assert.Equal(north.Left, south.Left, 0);
            // South sits on North: South's bottom edge is North's top.
            Assert.Equal(north.Top, south.Bottom, 0);
        }
        // The tallest stack, 19 + 11, now sets the top of the value axis.
        RectangleF top = bars[new Point(1, 1)];
        // Q2's stack is 19 + 11 = 30 and Q4's is 15 + 6 = 21, so Q2 must reach higher.
        Assert.True(top.Top < bars[new Point(3, 1)].Top);
    }

    [Fact]
    public void LineChart_PlacesPointsAtEvenCategoryStepsAndAtHeightsLinearInTheirValues()
    {
        ValdezoChart chart = Chart(ChartTypes.Line);
        Draw(chart).Dispose();
        Dictionary<Point, RectangleF> points = Regions(chart);

        Assert.Equal(8, points.Count);
        // Line points are keyed (series, category), and each point is taken as the centre of its
        // region.
        Func<int, int, PointF> at = (series, category) =>
        {
            RectangleF r = points[new Point(series, category)];
            return new PointF(r.X + r.Width / 2, r.Y + r.Height / 2);
        };
        float step = at(0, 1).X - at(0, 0).X;
        // North's Q2 = 19 and Q3 = 7 are 12 units apart. Screen Y grows downward, so the smaller
        // value is lower.
        float pixelsPerUnit = (at(0, 2).Y - at(0, 1).Y) / (19f - 7f);
        for (int category = 0; category < 4; category++)
            for (int series = 0; series < 2; series++)
            {
                Assert.InRange(at(series, category).X - (at(0, 0).X + category * step), -1.5f, 1.5f);
                // The expected Y starts from the 19 point and moves down by (19 - value) × pixels
                // per unit.
                Assert.InRange(at(series, category).Y - (at(0, 1).Y + (19 - Sales[series, category]) * pixelsPerUnit), -1.5f, 1.5f);
            }
    }

    [Fact]
    public void BubbleChart_CentresEachBubbleOnItsCategoryAndFirstSeriesValueSizedByTheSecond()
    {
        ValdezoChart chart = Chart(ChartTypes.Bubble);
        Draw(chart).Dispose();
        Dictionary<Point, RectangleF> bubbles = Regions(chart);

        // Both series combine into one bubble per category, keyed (1, category).
        Assert.Equal(4, bubbles.Count);
        Func<int, PointF> at = category =>
        {
            RectangleF r = bubbles[new Point(1, category)];
            return new PointF(r.X + r.Width / 2, r.Y + r.Height / 2);
        };
        float step = at(1).X - at(0).X;
        float pixelsPerUnit = (at(2).Y - at(1).Y) / (19f - 7f);
        // Q1's second-series value is 8, so its bubble width divided by 8 gives pixels per size
        // unit.
        float pixelsPerSize = bubbles[new Point(1, 0)].Width / 8f;
        for (int category = 0; category < 4; category++)
        {
            Assert.InRange(at(category).X - (at(0).X + category * step), -2.5f, 2.5f);
            Assert.InRange(at(category).Y - (at(1).Y + (19 - Sales[0, category]) * pixelsPerUnit), -2.5f, 2.5f);
            Assert.InRange(bubbles[new Point(1, category)].Width - Sales[1, category] * pixelsPerSize, -2.5f, 2.5f);
        }
    }

    [Fact]
    public void PieChart_GivesEachSliceAnAngleInProportionToItsValue()
    {
        ValdezoChart chart = Chart(ChartTypes.Pie);
        Draw(chart).Dispose();
        List<HitTestInfo> slices = new List<HitTestInfo>();
        RectangleF pie = RectangleF.Empty;
        for (int i = 0; i < chart.ChartControl.ToolTip.Count; i++)
        {
            slices.Add(chart.ChartControl.ToolTip[i]);
            RectangleF b = chart.ChartControl.ToolTip[i].Path.GetBounds();
            // The union of all slice bounds is the pie's bounding box.
            pie = pie.IsEmpty ? b : RectangleF.Union(pie, b);
        }

        Assert.Equal(4, slices.Count);
        PointF center = new PointF(pie.X + pie.Width / 2, pie.Y + pie.Height / 2);
        float radius = Math.Min(pie.Width, pie.Height) / 2;
        double start = 0;
        for (int i = 0; i < 4; i++)
        {
            // Because the shares sum to 100, share / 100 × 360 is the slice's sweep in degrees.
            // Slices start at 0 degrees and run in order.
            double sweep = Shares[i] / 100 * 360;
            double middle = (start + sweep / 2) * Math.PI / 180;
            // The point at 60 percent of the radius on the slice's middle angle is well inside the
            // slice. With Y downward, the angle turns clockwise on screen.
            PointF inside = new PointF(center.X + (float)(Math.Cos(middle) * radius * 0.6), center.Y + (float)(Math.Sin(middle) * radius * 0.6));
            for (int j = 0; j < 4; j++)
                Assert.Equal(i == j, slices[j].HitTest(inside));
            start += sweep;
        }
    }

    [Fact]
    public void DoughnutChart_DrawsARingAroundAnEmptyCentreWithSlicesInValueOrder()
    {
        ValdezoChart chart = Chart(ChartTypes.Doughnut);
        Color[] palette = chart.Style.ColorPalette.Palettes;
        using (Bitmap bmp = Draw(chart))
        {
            Rectangle ring = Rectangle.Empty;
            // The ring's box is the bounding box of all pixels near the first two palette colours.
            for (int x = 0; x < bmp.Width; x++)
                for (int y = 0; y < bmp.Height; y++)
                    if (IsColor(bmp.GetPixel(x, y), palette[0]) || IsColor(bmp.GetPixel(x, y), palette[1]))
                        ring = ring.IsEmpty ? new Rectangle(x, y, 1, 1) : Rectangle.Union(ring, new Rectangle(x, y, 1, 1));
            PointF center = new PointF(ring.X + ring.Width / 2f, ring.Y + ring.Height / 2f);
            float radius = Math.Min(ring.Width, ring.Height) / 2f;

            Color hole = bmp.GetPixel((int)center.X, (int)center.Y);
            // The centre pixel matches no palette colour, so the doughnut has a hole.
            for (int i = 0; i < palette.Length; i++) Assert.False(IsColor(hole, palette[i]));
            double start = 0;
            for (int i = 0; i < 4; i++)
            {
                double sweep = Shares[i] / 100 * 360;
                double middle = (start + sweep / 2) * Math.PI / 180;
                // 85 percent of the radius lands inside the ring, past the hole.
                Color c = bmp.GetPixel((int)(center.X + Math.Cos(middle) * radius * 0.85), (int)(center.Y + Math.Sin(middle) * radius * 0.85));
                // Slice i must be drawn in palette colour i, in value order.
                Assert.True(IsColor(c, palette[i]), "slice " + i + " drew " + c);
                start += sweep;
            }
        }
    }

    [Fact]
    public void SavedStyle_WithAFractionalWallWidth_LoadsWholeIntoAnotherChart()
    {
        ValdezoChart saved = new ValdezoChart();
        saved.Style.WallWidth = 5.5f;
        saved.Style.ZeroAxis = false;
        // The style goes through an XmlDocument and is then loaded into a new chart, so the
        // fractional 5.5 and the false flag must both survive.
        XmlDocument doc = new SerializeUtils().GetDocument(saved);

        ValdezoChart loaded = new ValdezoChart();
        new SerializeUtils().SetDocument(doc, loaded);

        Assert.Equal(5.5f, loaded.Style.WallWidth);
        Assert.False(loaded.Style.ZeroAxis);
    }

    [Fact]
    public void ClonedBarProperties_KeepSeriesStylesOfTheirOwn()
    {
        Valdezo.Charts.Bar.BarProperties source = new Valdezo.Charts.Bar.BarProperties { Series = true };
        source.SeriesStyle.Add(new Valdezo.BackgroundSeriesStyle());
        source.SeriesStyle[0].FillObject.BackColor = Color.Red;
        Valdezo.Charts.Bar.BarProperties copy = new Valdezo.Charts.Bar.BarProperties();

        // After Clone, the source's style is changed to blue. The copy staying red shows the clone
        // holds its own series style objects.
        Assert.True(copy.Clone(source));
        source.SeriesStyle[0].FillObject.BackColor = Color.Blue;
        Assert.Equal(1, copy.SeriesStyle.Count);
        Assert.Equal(Color.Red, copy.SeriesStyle[0].FillObject.BackColor);
    }

    [Fact]
    public void Real3DView_TurnedToOtherAngles_IsWrittenByTheDesigner()
    {
        Valdezo.Glib.Drawing.Real3DView view = new ValdezoChart().Real3DSetting;
        view.Horizontal_Rotate = 45;
        view.Vertical_Rotate = -30;

        System.ComponentModel.PropertyDescriptorCollection properties = System.ComponentModel.TypeDescriptor.GetProperties(view);
        // ShouldSerializeValue being true for both angles means a designer would write them out.
        Assert.True(properties["Horizontal_Rotate"].ShouldSerializeValue(view));
        Assert.True(properties["Vertical_Rotate"].ShouldSerializeValue(view));
    }

    static bool IsColor(Color pixel, Color expected)
    {
        // A tolerance of under 8 per channel allows for small colour shifts from smoothing and
        // encoding.
        return Math.Abs(pixel.R - expected.R) < 8 && Math.Abs(pixel.G - expected.G) < 8 && Math.Abs(pixel.B - expected.B) < 8;
    }
}
