using System;
using System.Data;
using System.Windows.Forms;
using InventoryCountUI;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class ItemMasterTests
    {
        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void TheInventoryCountsListShowsOnlyTheOpenCountsRunningToday()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("");
            data.InventoryCounts = new DataTable();
            foreach (string column in new[] { "InventoryCountID", "Name" })
                data.InventoryCounts.Columns.Add(column, column == "Name" ? typeof(string) : typeof(int));
            data.InventoryCounts.Columns.Add("StartDate", typeof(DateTime));
            data.InventoryCounts.Columns.Add("EndDate", typeof(DateTime));
            foreach (string column in new[] { "Closed", "ExceedsTolerance", "HasUncountedParts" })
                data.InventoryCounts.Columns.Add(column, typeof(bool));
            DateTime today = DateTime.Today;
            data.InventoryCounts.Rows.Add(1, "Running", today.AddDays(-1), today.AddDays(1), false, false, false);
            data.InventoryCounts.Rows.Add(2, "Ended", today.AddDays(-9), today.AddDays(-2), false, false, false);
            data.InventoryCounts.Rows.Add(3, "Closed", today.AddDays(-1), today.AddDays(1), true, false, false);

            using (ctrlInventoryCounts control = new ctrlInventoryCounts())
            {
                control.Initialize(data, null);
                DataGridView grid = Find<DataGridView>(control, "dgvCount");
                BindingSource counts = (BindingSource)grid.DataSource;

                Assert.Equal(1, counts.Count);
                Assert.Equal("Running", ((DataRowView)counts[0])["Name"]);
            }
        }
    }
}
