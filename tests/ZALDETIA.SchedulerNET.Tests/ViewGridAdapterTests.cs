/*
 * Tests how the view grid adapters turn a view's fields and rows into grid rows. The tests cover
 * customer grouping with counts and totals, number formats, back colors, icons, column sort
 * comparers, and values a column's type cannot read. Each test builds a view with AddRow, loads it
 * into a new grid through an adapter, and reads the grid back through Shown. Expected texts are
 * compared in grid order, so they also check the sort the adapter applies.
 */
using System;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Threading;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.Controls.GroupGrid;
using ZALDETIA.View;
using ZALDETIA.View.ViewGridAdapter;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ViewGridAdapterTests
    {
        /// <summary>
        /// Values are wrapped as ViewValues in the order given, so they must line up with the order
        /// in which the view's fields were added.
        /// </summary>
        private static void AddRow(BaseView view, IViewTag tag, params string[] values)
        {
            ViewItem item = new ViewItem { Tag = tag };
            foreach (string value in values)
                item.Fields.Add(new ViewValue(value));
            view.ViewItems.Add(item);
        }

        private static ShippingViewTag Shipping(string workOrder, bool backOrdered)
        {
            return new ShippingViewTag { WorkOrder = new WorkOrder { WorkOrderNumber = workOrder }, BackOrdered = backOrdered };
        }

        /// <summary>Each row shown: its first columns' texts.</summary>
        private static string[] Shown(GroupGridControl grid, int columns)
        {
            // Every grid row is included, group rows too, so group headers appear in the result
            // between the data rows they cover.
            return grid.Rows.Select(row => string.Join("|", Enumerable.Range(0, columns).Select(c => row.Cells[c].Value))).ToArray();
        }

        [Fact]
        public void AShippingViewsRowsShowUnderTheirCustomersWithTotalsAndTheViewsNumberFormatsAndReworkIcons()
        {
            // The expected texts use "," as the thousands separator and "." as the decimal point.
            // The culture is therefore set to en-US here and restored in the finally block, so
            // other code on this thread keeps its own culture.
            CultureInfo culture = Thread.CurrentThread.CurrentCulture;
            Thread.CurrentThread.CurrentCulture = CultureInfo.GetCultureInfo("en-US");
            try
            {
                BaseView view = new BaseView();
                // IsGroup makes the adapter insert one group row per customer, such as "Jones
                // (1)", that shows the customer and its row count.
                view.Fields.Add(new ViewField { ID = 1, Name = "Customer", IsGroup = true });
                view.Fields.Add(new ViewField { ID = 2, Name = "Work Order", DefaultSortIndex = 0 });
                // NumericSum totals appear on the group row. Smith's weights give 0.25 + 12.5 =
                // 12.75, shown as "12.75", while a single row's 0.25 is shown as ".25".
                view.Fields.Add(new ViewField { ID = 3, Name = "Weight", ColumnType = typeof(float), SummaryType = ViewFieldSummaryType.NumericSum });
                // This double column is expected with two decimals and a thousands separator.
                // Smith's prices give 1234.5 + 0.5 = 1235, shown on the group row as "1,235.00".
                view.Fields.Add(new ViewField { ID = 4, Name = "LICustomerPrice", ColumnType = typeof(double), SummaryType = ViewFieldSummaryType.NumericSum });
                view.Fields.Add(new ViewField { ID = 5, Name = "Rework" });
                AddRow(view, Shipping("3", false), "Smith", "3", "12.5", "0.5", "Yes");
                AddRow(view, Shipping("1", false), "Jones", "1", "12.5", "10", "No");
                // After sorting, this back-ordered row lands at grid index 3, after the Jones
                // group row, the Jones row and the Smith group row.
                AddRow(view, Shipping("2", true), "Smith", "2", "0.25", "1234.5", "No");

                using (GroupGridControl grid = new GroupGridControl())
                {
                    ShippingViewGridAdapter adapter = new ShippingViewGridAdapter(grid) { BackOrderedColor = Color.Orange };
                    adapter.LoadData(view);

                    // Group rows give the customer, its row count and the weight and price totals.
                    Assert.Equal(new[]
                    {
                        "Jones (1)||12.5|10.00",
                        "Jones|1|12.5|10.00",
                        "Smith (2)||12.75|1,235.00",
                        "Smith|2|.25|1,234.50",
                        "Smith|3|12.5|0.50"
                    }, Shown(grid, 4));
                    Assert.Equal(Color.Orange, grid.Rows[3].Cells[0].BackColor);
                    Assert.Equal(grid.BackColor, grid.Rows[4].Cells[0].BackColor);
                    // Column 4 is Rework. The "No" rows at indexes 1 and 3 are expected to have no
                    // image (-1), and the "Yes" row at index 4 image 1.
                    Assert.Equal(new[] { -1, -1, 1 }, new[] { 1, 3, 4 }.Select(row => grid.Rows[row].Cells[4].ImageIndex));

                    adapter.CheckAllItems();
                    // The checked work orders come back in grid order, 1, 2, 3, not in the order
                    // the rows were added.
                    Assert.Equal(new[] { "1", "2", "3" }, adapter.GetCheckedWorkOrders().Select(w => w.WorkOrderNumber));
                    adapter.SelectItems(item => ((ShippingViewTag)item.Tag).WorkOrder.WorkOrderNumber == "3");
                    Assert.Equal(new[] { "3" }, adapter.GetSelectedWorkOrders().Select(w => w.WorkOrderNumber));
                }
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = culture;
            }
        }

        [Fact]
        public void RowsSortByTheirColumnsComparersBinsAsNumbersWhereTheyAreAndWorkOrdersByNumberThenPiece()
        {
            // The Bin column has no ColumnType. Its expected order puts the numeric texts first by
            // value (9 before 10), then the other texts alphabetically.
            BaseView bins = new BaseView();
            bins.Fields.Add(new ViewField { ID = 1, Name = "Bin", DefaultSortIndex = 0 });
            foreach (string bin in new[] { "10", "B", "9", "A" })
                AddRow(bins, new ViewTag(), bin);
            BaseView workOrders = new BaseView();
            // A WorkOrder column sorted Descending is expected to give 100 before 99, and within
            // 100, piece 10 before piece 2. The pieces therefore compare as numbers.
            workOrders.Fields.Add(new ViewField { ID = 1, Name = "Work Order", ColumnType = typeof(WorkOrder), DefaultSortIndex = 0, DefaultSortOrder = System.Windows.Forms.SortOrder.Descending });
            foreach (string number in new[] { "100 10 of 12", "99 1 of 1", "100 2 of 3" })
                AddRow(workOrders, new ViewTag(), number);

            using (GroupGridControl grid = new GroupGridControl())
            {
                ManufacturingViewGridAdapter adapter = new ManufacturingViewGridAdapter(grid);
                adapter.LoadData(bins);
                Assert.Equal(new[] { "9", "10", "A", "B" }, Shown(grid, 1));

                // Loading a second view into the same adapter replaces the grid's rows, so only
                // the three work orders are shown.
                adapter.LoadData(workOrders);
                Assert.Equal(new[] { "100 10 of 12", "100 2 of 3", "99 1 of 1" }, Shown(grid, 1));
                Assert.Equal("Work Order (Descending)", adapter.GetSortDescription());
            }
        }

        [Fact]
        public void AWorkOrderWithAPieceButNoOfSortsByItsPiece()
        {
            BaseView view = new BaseView();
            view.Fields.Add(new ViewField { ID = 1, Name = "Work Order", ColumnType = typeof(WorkOrder), DefaultSortIndex = 0 });
            // "100 2" has a piece but no "of" total. It is still expected to sort by piece 2,
            // ahead of piece 10.
            foreach (string number in new[] { "100 10 of 12", "100 2" })
                AddRow(view, new ViewTag(), number);

            using (GroupGridControl grid = new GroupGridControl())
            {
                new ManufacturingViewGridAdapter(grid).LoadData(view);

                Assert.Equal(new[] { "100 2", "100 10 of 12" }, Shown(grid, 1));
            }
        }

        [Fact]
        public void AValueTheColumnsTypeCantReadStaysAsGivenAndNotFoundIsAnEmptyCellSortedFirst()
        {
            BaseView view = new BaseView();
            view.Fields.Add(new ViewField { ID = 1, Name = "Quantity", ColumnType = typeof(int), DefaultSortIndex = 0 });
            view.Fields.Add(new ViewField { ID = 2, Name = "Shipped", ColumnType = typeof(DateTime) });
            view.Fields.Add(new ViewField { ID = 3, Name = "Glazed", ColumnType = typeof(bool) });
            // The int "x" and the DateTime "n/a" cannot be read by their column types and are
            // expected to be shown as given. For the bool column, "1" is shown as "Yes".
            AddRow(view, new ViewTag(), "x", "n/a", "1");
            AddRow(view, new ViewTag(), "12", "Not Found", "0");
            // "Not Found" is expected to become an empty cell in every column, and "No" in the
            // bool column. With the ascending sort on Quantity, this row comes first, ahead of 12
            // and "x".
            AddRow(view, new ViewTag(), "Not Found", "Not Found", "Not Found");

            using (GroupGridControl grid = new GroupGridControl())
            {
                new PurchasingViewGridAdapter(grid).LoadData(view);

                Assert.Equal(new[] { "||No", "12||No", "x|n/a|Yes" }, Shown(grid, 3));
            }
        }

        [Fact]
        public void ACapacityViewsPercentagesShowAsPercentsAlignedRightAndHeldRowsYellow()
        {
            BaseView view = new BaseView();
            view.Fields.Add(new ViewField { ID = 1, Name = "Work Order", DefaultSortIndex = 0 });
            view.Fields.Add(new ViewField { ID = 2, Name = "Percentage" });
            // Both rows set StartDateAutoOverRide, so Hold is the only tag difference, and the
            // yellow check isolates held rows.
            AddRow(view, new ViewTag { StartDateAutoOverRide = true }, "1", "45");
            AddRow(view, new ViewTag { StartDateAutoOverRide = true, Hold = true }, "2", "n/a");

            using (GroupGridControl grid = new GroupGridControl())
            {
                new CapacityViewGridAdapter(grid).LoadData(view);

                // "45" is expected to be read as 45% and formatted with P2 in the current culture,
                // while "n/a" is kept as given.
                Assert.Equal(new[] { "1|" + (0.45).ToString("P2"), "2|n/a" }, Shown(grid, 2));
                Assert.Equal(TenTec.Windows.iGridLib.iGContentAlignment.MiddleRight, grid.Rows[0].Cells[1].TextAlign);
                Assert.Equal(Color.Yellow, grid.Rows[1].Cells[0].BackColor);
                Assert.NotEqual(Color.Yellow, grid.Rows[0].Cells[0].BackColor);
            }
        }
    }
}
