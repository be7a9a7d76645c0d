using System;
using System.Data;
using InventoryCountUI;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class InventoryCountTests
    {
        private static DataRow PartRow(object actual, object min, object max, object count)
        {
            DataTable table = new DataTable();
            table.Columns.Add("ActualTolerance", typeof(decimal));
            table.Columns.Add("MinTolerance", typeof(decimal));
            table.Columns.Add("MaxTolerance", typeof(decimal));
            table.Columns.Add("CountMinTolerance", typeof(decimal));
            table.Columns.Add("CountMaxTolerance", typeof(decimal));
            table.Columns.Add("CountAllSubLocations", typeof(bool));
            table.Columns.Add("InventoryCountVarianceReasonID", typeof(int));
            table.Columns.Add("SkipCount", typeof(bool));
            table.Columns.Add("PartCount", typeof(decimal));
            table.Columns.Add("OnHandQuantity", typeof(double));
            return table.Rows.Add(actual, min, max, 1m, 1m, DBNull.Value, DBNull.Value, false, count, 4.0);
        }

        [Fact]
        public void ShortfallsAreMeasuredAgainstTheMinimumAndOveragesAgainstTheMaximum()
        {
            Assert.True(InventoryCountHelper.RowExceedsTolerance(PartRow(-3m, 2m, 5m, 1m)));
            Assert.False(InventoryCountHelper.RowExceedsTolerance(PartRow(3m, 2m, 5m, 1m)));
            // Without a part maximum the count's maximum (1) applies.
            Assert.True(InventoryCountHelper.RowExceedsTolerance(PartRow(2m, 0m, DBNull.Value, 1m)));
        }

        [Fact]
        public void AnUncountedPartOutOfToleranceIsAProblemUnlessAVarianceReasonIsGiven()
        {
            bool skip = false, noCount = false, exceeds = false;
            DataRow row = PartRow(-4m, 1m, 1m, DBNull.Value);

            Assert.True(InventoryCountHelper.IsPartAProblemPart(row, ref skip, ref noCount, ref exceeds));
            Assert.True(noCount);
            Assert.True(exceeds);
            Assert.False(skip);

            row["InventoryCountVarianceReasonID"] = 3;
            bool skip2 = false, noCount2 = false, exceeds2 = false;
            Assert.False(InventoryCountHelper.IsPartAProblemPart(row, ref skip2, ref noCount2, ref exceeds2));
        }
    }
}
