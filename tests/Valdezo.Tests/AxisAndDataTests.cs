/*
 * Exercises the axis and data layers without drawing a chart. ScaleManager turns a data range into
 * a start, stop and step. The label builders turn a ScaleInfo and a pixel bound into placed
 * labels. AutoDataSet and the DataSet builder turn arrays and DataTables into ValdezoDataSet
 * objects, which ValdezoDataFilter then reshapes under a ValdezoDataLayout by label cell,
 * transposition, column range or minimum percentage. Each test builds its inputs directly and
 * asserts exact numbers, so a change in rounding or in index order fails an equality.
 */
using System;
using System.Data;
using System.Drawing;
using Valdezo.Data.DataSet;
using Valdezo.Glib.Axis;
using Valdezo.Glib.Axis.Label;
using Xunit;

/// <summary>The axis scale and label calculations, and the conversions of data into chart data sets.</summary>
public class AxisAndDataTests
{
    [Fact]
    public void AutoScale_RoundsTheRangeOutwardAndStepsByATenthOfIt()
    {
        // With max 47 and min 3, the expected scale rounds outward to 2..52, a span of 50 whose
        // tenth is the step 5.
        ScaleInfo scale = new ScaleManager().CalculateScale(AxisLabelTypes.ValueLabel, AxisScaleTypes.Auto, 47, 3, 1, 10, false);

        Assert.Equal(2, scale.Start);
        Assert.Equal(52, scale.Stop);
        Assert.Equal(5, scale.Scale);
    }

    [Fact]
    public void LogScale_WidensTheRangeToWholePowersOfTheBase()
    {
        // Data from 20 to 350 widens to the whole powers 10^1..10^3, and the step of 1 is counted
        // in powers, not units.
        ScaleInfo scale = new ScaleManager().CalculateScale(AxisLabelTypes.ValueLabel, AxisScaleTypes.Log, 350, 20, 1, 10, true);

        // Start and stop are compared to six decimals, so small floating error from the power
        // arithmetic still passes.
        Assert.Equal(10, scale.Start, 6);
        Assert.Equal(1000, scale.Stop, 6);
        Assert.Equal(1, scale.Scale);
    }

    [Fact]
    public void AdditionalLogAxis_PlacesEachValueByItsExponentAcrossItsBound()
    {
        Valdezo.AdditionalAxis axis = new Valdezo.AdditionalAxis { AxisType = AxisTypes.Horizontal, ScaleType = AxisScaleTypes.Log };
        axis.Max = 1000;
        axis.Min = 10;
        // The data bound starts at x = 20 and is 300 pixels wide, so it ends at 320.
        axis.SetDataBound(new RectangleF(20, 0, 300, 100));
        // MapValue is read only after PreRenderInfo has run against a throwaway 10 by 10 Graphics.
        using (Bitmap bmp = new Bitmap(10, 10))
        using (Graphics g = Graphics.FromImage(bmp))
            axis.PreRenderInfo(null, g, RectangleF.Empty);

        // log10 gives 1, 2 and 3 for the three values, spread over 2 powers across 300 pixels: 20
        // + 0, 20 + 150 and 20 + 300.
        Assert.Equal(20, axis.MapValue(10), 3);
        Assert.Equal(170, axis.MapValue(100), 3);
        Assert.Equal(320, axis.MapValue(1000), 3);
    }

    [Fact]
    public void UnitScale_RejectsAStepLongerThanTheRange()
    {
        // A unit step of 6 is longer than the range 10 - 5 = 5, so the call throws
        // ArgumentException.
        Assert.Throws<ArgumentException>(() =>
            new ScaleManager().CalculateScale(AxisLabelTypes.ValueLabel, AxisScaleTypes.Unit, 10, 5, 6, 10, true));
    }

    [Fact]
    public void PercentScale_TakesTheAutoStepAsAPercentOfTheWholeRange()
    {
        // -50..50 rounds out to -56..56: the auto step 11 is 9% of the range 112.
        ScaleInfo scale = new ScaleManager().PrepareScale(AxisLabelTypes.ValueLabel, AxisScaleTypes.Percent, 10, 50, -50, false);

        // 11 / 112 is about 9.8 percent, so the expected 9 shows the fraction is dropped rather
        // than rounded.
        Assert.Equal(9, scale.Scale);
    }

    [Fact]
    public void NumericLabels_StandAtEveryStepSpacedByTheStepInPixels()
    {
        XYAxisStyle style = new XYAxisStyle { AxisType = AxisTypes.Horizontal };
        AxisLabels labels = new NumbericLabelBuilder(new ScaleInfo(AxisScaleTypes.Auto, 0, 50, 10), style,
            new RectangleF(20, 0, 500, 100), 0.1).GetInstance();

        // Steps of 10 from 0 to 50 inclusive give six labels: 0, 10, 20, 30, 40, 50.
        Assert.Equal(6, labels.Count);
        for (int i = 0; i < labels.Count; i++)
        {
            Assert.Equal(i * 10.0, (double)labels[i].Value);
            // 500 pixels over 50 units is 10 pixels per unit, so each step of 10 moves 100 pixels
            // from the bound's left edge at 20.
            Assert.Equal(20 + i * 100, labels[i].Location.X, 3);
        }

        // A range wholly below zero is labelled from the step below zero down to its start.
        AxisLabels negative = new NumbericLabelBuilder(new ScaleInfo(AxisScaleTypes.Auto, -50, -10, 10), style,
            new RectangleF(0, 0, 500, 100)).GetInstance();
        // -50..-10 in steps of 10 gives five labels, and index 4 holds -50, so they are ordered
        // downward from the step nearest zero.
        Assert.Equal(5, negative.Count);
        Assert.Equal(-50.0, (double)negative[4].Value);
    }

    [Fact]
    public void StringLabels_FittedToTheBorder_NameEachTickOnceFromTheFirst()
    {
        XYAxisStyle style = new XYAxisStyle { AxisType = AxisTypes.Horizontal };
        AxisLabels labels = new StringLabelBuilder(new ScaleInfo(AxisScaleTypes.Auto, 0, 3, 1), style,
            new[] { "a", "b", "c" }, new RectangleF(0, 0, 300, 100), true).GetInstance();

        // Ticks 0, 1 and 2 take the three strings in order; no label is made for the stop value 3.
        Assert.Equal(3, labels.Count);
        Assert.Equal(new object[] { "a", "b", "c" }, new[] { labels[0].Value, labels[1].Value, labels[2].Value });
        // A label can also be looked up by its text, which returns the same object as the index
        // lookup.
        Assert.Same(labels[1], labels["b"]);
    }

    [Fact]
    public void TwoDimensionalArray_BecomesAMultiArrayOfColumnsByRowsWithItsLabels()
    {
        // The first array dimension is the column and the second the row, so values[1, 2] = 6 is
        // column 1, row 2.
        double[,] values = { { 1, 2, 3 }, { -4, 5, 6 } };
        ValdezoDataSet data = new AutoDataSet(new[] { "r0", "r1", "r2" }, new[] { "c0", "c1" }, values).GetValdezoDataSet();

        Assert.IsType<ValdezoMultiArray>(data);
        Assert.Equal(2, data.GetColumnCount());
        Assert.Equal(3, data.GetRowCount());
        // GetValue takes column then row, matching the array's dimension order.
        Assert.Equal(6, data.GetValue(1, 2));
        Assert.Equal("c1", data.GetColumnLabel(1));
        Assert.Equal("r2", data.GetRowLabel(2));
        // The minimum scans every cell, so the negative -4 is kept.
        Assert.Equal(-4, data.GetDataMin());
        Assert.Equal(6, data.GetDataMax());
    }

    [Fact]
    public void DataTable_IsReadWithItsFirstColumnAsTheRowLabels()
    {
        DataSet set = new DataSet();
        DataTable table = set.Tables.Add("Sales");
        table.Columns.Add("Quarter", typeof(string));
        table.Columns.Add("North", typeof(double));
        table.Columns.Add("South", typeof(double));
        table.Rows.Add("Q1", 12.0, 8.0);
        table.Rows.Add("Q2", 19.0, 11.0);

        ValdezoDataSet data = new AutoDataSet(set).GetValdezoDataSet();

        Assert.IsType<ValdezoMultiDataSet>(data);
        // The string Quarter column still counts as a column, so three are reported for two value
        // columns.
        Assert.Equal(3, data.GetColumnCount());
        Assert.Equal(2, data.GetRowCount());
        Assert.Equal("Q2", data.GetRowLabel(1));
        Assert.Equal("South", data.GetColumnLabel(2));
        // Column 2 is South and row 1 is Q2, whose cell is 11.
        Assert.Equal(11, data.GetValue(2, 1));
        // Minimum and maximum come only from the numeric cells; the string labels are skipped.
        Assert.Equal(8, data.GetDataMin());
        Assert.Equal(19, data.GetDataMax());
    }

    [Fact]
    public void DataTable_WithNumericRowLabels_TakesItsMaximumsFromTheDataColumnsAlone()
    {
        DataSet set = new DataSet();
        DataTable table = set.Tables.Add("Sales");
        table.Columns.Add("Year", typeof(int));
        table.Columns.Add("North", typeof(double));
        table.Rows.Add(2023, 12.0);
        table.Rows.Add(2024, 19.0);

        ValdezoMultiDataSet data = (ValdezoMultiDataSet)new AutoDataSet(set).GetValdezoDataSet();

        // The int Year column holds 2024, yet the maximum is 19, so the first column is read as
        // labels and not as data.
        Assert.Equal(19, data.GetDataMax());
        // Row 0's maximum is 12, not 2023, for the same reason.
        Assert.Equal(12, data.GetDataMaxRow(0));
    }

    [Fact]
    public void Layout_WithAChosenLabelColumnAndRow_LabelsEachDataColumnAndRowFromTheCellsItsValuesComeFrom()
    {
        // Columns 0 to 2 by rows 0 to 2; column 1 and row 0 hold the labels.
        ValdezoDataSet data = new AutoDataSet(new double[,] { { 0, 1, 2 }, { 10, 11, 12 }, { 20, 21, 22 } }).GetValdezoDataSet();
        ValdezoDataLayout layout = new ValdezoDataLayout();
        new ValdezoDataFilter(data, layout);
        // Label numbers count from one, so 2 and 1 pick source column 1 and source row 0.
        layout.LabelColumnNumber = 2;
        layout.LabelRowNumber = 1;
        ValdezoDataFilter filter = new ValdezoDataFilter(data, layout);

        // Once label column 1 and label row 0 are taken out, filtered column 1 is source column 2
        // and filtered row 1 is source row 2, whose cell is 22.
        Assert.Equal(22, filter.GetValue(1, 1));
        // Filtered column 1's label is the label-row cell of source column 2, which is 20.
        Assert.Equal("20", filter.GetColumnLabel(1));
        // Filtered row 1's label is the label-column cell of source row 2, which is 12.
        Assert.Equal("12", filter.GetRowLabel(1));
    }

    [Fact]
    public void Layout_WithSeriesInRows_TransposesTheDataAndARangeSelectsColumns()
    {
        double[,] values = { { 1, 2, 3 }, { 4, 5, 6 }, { 7, 8, 9 } };
        ValdezoDataSet data = new AutoDataSet(values).GetValdezoDataSet();

        // With series in rows, column and row swap, so every filtered (c, r) must equal source (r,
        // c).
        ValdezoDataFilter rows = new ValdezoDataFilter(data, new ValdezoDataLayout { DataSeriesInRows = true });
        for (int c = 0; c < 3; c++)
            for (int r = 0; r < 3; r++)
                Assert.Equal(data.GetValue(r, c), rows.GetValue(c, r));

        // A range names source column positions; "1-2" keeps the columns at positions 1 and 2.
        ValdezoDataFilter range = new ValdezoDataFilter(data, new ValdezoDataLayout { DataColumnsRange = "1-2" });
        Assert.Equal(2, range.GetColumnCount());
        // Range column 0 is source column 1 and range column 1 is source column 2, with rows
        // unchanged.
        Assert.Equal(data.GetValue(1, 0), range.GetValue(0, 0));
        Assert.Equal(data.GetValue(2, 2), range.GetValue(1, 2));
    }

    [Fact]
    public void DataTable_WithItsFirstColumnAsLabel_ChartsTheOtherColumnsAndLabelsTheRowsFromIt()
    {
        DataSet set = new DataSet();
        DataTable table = set.Tables.Add("Sales");
        table.Columns.Add("Quarter", typeof(string));
        table.Columns.Add("North", typeof(double));
        table.Columns.Add("South", typeof(double));
        table.Rows.Add("Q1", 12.0, 8.0);
        table.Rows.Add("Q2", 19.0, 11.0);

        // FirstColumnasLabel takes Quarter out of the data columns and uses it for the row labels.
        ValdezoDataFilter data = new ValdezoDataFilter(new AutoDataSet(set).GetValdezoDataSet(), new ValdezoDataLayout { FirstColumnasLabel = true });

        Assert.Equal(2, data.GetColumnCount());
        Assert.Equal(new[] { "North", "South" }, new[] { data.GetColumnLabel(0), data.GetColumnLabel(1) });
        Assert.Equal(new[] { "Q1", "Q2" }, new[] { data.GetRowLabel(0), data.GetRowLabel(1) });
        // Row 1 is Q2, where North holds 19 and South holds 11.
        Assert.Equal(new[] { 19.0, 11.0 }, new[] { data.GetValue(0, 1), data.GetValue(1, 1) });
    }

    [Fact]
    public void SingleDataTable_ReadsItsValuesFromTheColumnAfterItsRowLabels()
    {
        DataSet set = new DataSet();
        DataTable table = set.Tables.Add("Sales");
        table.Columns.Add("Quarter", typeof(string));
        table.Columns.Add("North", typeof(double));
        table.Rows.Add("Q1", 12.0);
        table.Rows.Add("Q2", 19.0);
        object source = set;
        // The builder is chosen by the name "DataSet" and filled in its "single" mode through the
        // ref argument, instead of through AutoDataSet.
        AbstractDataBuilder builder = AbstractDataBuilder.GetInstance("DataSet");
        builder.BuildValdezoDataSet("single", ref source);
        ValdezoDataSet data = builder.GetValdezoDataSet();

        // Column 0 keeps the Quarter labels, so North is column 1 and its Q2 value sits at (1, 1).
        Assert.Equal("North", data.GetColumnLabel(1));
        Assert.Equal(19, data.GetValue(1, 1));
        // Minimum and maximum come from North's 12 and 19 alone.
        Assert.Equal(12, data.GetDataMin());
        Assert.Equal(19, data.GetDataMax());
        ValdezoDataFilter filter = new ValdezoDataFilter(data, new ValdezoDataLayout { FirstColumnasLabel = true });
        Assert.Equal("Q2", filter.GetRowLabel(1));
        Assert.Equal(19, filter.GetValue(0, 1));
    }

    [Fact]
    public void LabelFormats_ScaleNumbersAndGiveThemTheirDecimalsAndDatesTheirCustomPattern()
    {
        LabelFormat number = new LabelFormat { Decimals = "2", Format = FormatType.Number, MultiNumber = 100 };
        // The multiplier is applied before formatting, so 2.5 × 100 = 250 is written with two
        // decimals.
        Assert.Equal(250.0.ToString("N2"), number.DoubleConvert(2.5));
        // Convert parses the text first, and then 12.345 × 100 = 1234.5.
        Assert.Equal(1234.5.ToString("N2"), number.Convert("12.345"));
        // The default general format still applies the multiplier.
        Assert.Equal("250", new LabelFormat { MultiNumber = 100 }.DoubleConvert(2.5));

        // Decimal drops the fraction and pads to the decimals as digits.
        LabelFormat whole = new LabelFormat { Decimals = "3", Format = FormatType.Decimal };
        // 7.9 is cut to 7, and the 3 decimals pad it to three digits: 007.
        Assert.Equal("007", whole.DoubleConvert(7.9));

        // The text after the bar is the date pattern, which here gives the year and month.
        LabelFormat date = new LabelFormat { Format = FormatType.Custom, CustomFormat = "DateTime|yyyy-MM" };
        Assert.Equal("2026-04", date.DateTimeConvert(new DateTime(2026, 4, 3)));
        // ShortDate ignores Decimals and gives the culture's "d" pattern.
        Assert.Equal(new DateTime(2026, 4, 3).ToString("d"), new LabelFormat { Format = FormatType.ShortDate, Decimals = "2" }.DateTimeConvert(new DateTime(2026, 4, 3)));
    }

    [Fact]
    public void Layout_WithAMinimumPercentage_RaisesValuesBelowItToTheScalePercentageOfTheMaximum()
    {
        // With maximum 200, a 5 percent floor is 10. The value 5 is below it and is raised to 10
        // percent of 200, which is 20, while 50 stays.
        ValdezoDataFilter data = new ValdezoDataFilter(new AutoDataSet(new double[,] { { 200, 5, 50 } }).GetValdezoDataSet(), new ValdezoDataLayout(5, 10));

        Assert.Equal(200, data.GetValue(0, 0));
        Assert.Equal(20, data.GetValue(0, 1), 5);
        Assert.Equal(50, data.GetValue(0, 2));
    }

    [Fact]
    public void AdditionalAxes_InsertAtTheEndOfAnEmptyCollection_AppendsTheAxis()
    {
        // The collection is taken from the control of a freshly made vertical bar chart.
        AxisCollection axes = new Valdezo.Glib.ValdezoChart { Chart = Valdezo.Glib.Container.ChartTypes.VerticalBar }.ChartControl.AdditionalAxis;
        Valdezo.AdditionalAxis axis = new Valdezo.AdditionalAxis();

        // Index 0 of an empty collection is also its end.
        axes.Insert(0, axis);

        Assert.Same(axis, axes[0]);
    }
}
