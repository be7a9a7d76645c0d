/*
 * Tests the inventory count rules and the scan-count form. PartRow builds a one-row table holding
 * a part's tolerances and count for InventoryCountHelper's tolerance and problem-part checks.
 * ScanCounts records what the form saves and to which count. ScannedParts loads two scanned parts
 * into the form's grid and returns its toolbar, so each form test starts from the same two rows
 * before pressing buttons or changing the count.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using InventoryCountUI;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET.BarCoding;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class InventoryCountTests
    {
        /// <summary>
        /// The count-level tolerances are both 1, the sub-location and variance-reason columns are
        /// null, SkipCount is false and on hand is 4; only the part's three tolerances and its
        /// count vary.
        /// </summary>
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
            // An actual of -3 is a shortfall of 3, over the minimum 2; an overage of 3 stays
            // within the maximum 5.
            Assert.True(InventoryCountHelper.RowExceedsTolerance(PartRow(-3m, 2m, 5m, 1m)));
            Assert.False(InventoryCountHelper.RowExceedsTolerance(PartRow(3m, 2m, 5m, 1m)));
            // Without a part maximum the count's maximum (1) applies.
            Assert.True(InventoryCountHelper.RowExceedsTolerance(PartRow(2m, 0m, DBNull.Value, 1m)));
        }

        [Fact]
        public void AnUncountedPartOutOfToleranceIsAProblemUnlessAVarianceReasonIsGiven()
        {
            bool skip = false, noCount = false, exceeds = false;
            // PartCount is null, so the part was never counted, and its actual of -4 is beyond the
            // minimum of 1.
            DataRow row = PartRow(-4m, 1m, 1m, DBNull.Value);

            Assert.True(InventoryCountHelper.IsPartAProblemPart(row, ref skip, ref noCount, ref exceeds));
            Assert.True(noCount);
            Assert.True(exceeds);
            Assert.False(skip);

            // Giving variance reason 3 is expected to excuse the same row.
            row["InventoryCountVarianceReasonID"] = 3;
            // Fresh flags are used so the second call's outputs start unset instead of carrying
            // the first call's true values.
            bool skip2 = false, noCount2 = false, exceeds2 = false;
            Assert.False(InventoryCountHelper.IsPartAProblemPart(row, ref skip2, ref noCount2, ref exceeds2));
        }

        private class ScanCounts : RecordingDataAccess
        {
            /// <summary>
            /// Saved holds the PartCount of each row the form saved, in row order; SavedTo holds
            /// the count ID they were saved under.
            /// </summary>
            public object[] Saved;
            public int SavedTo;

            public override DataTable GetBranchesWithLocationType(LocationType Type)
            {
                DataTable branches = new DataTable();
                branches.Columns.Add("BranchID", typeof(int));
                branches.Columns.Add("Name");
                return branches;
            }

            public override DataTable GetInventoryCounts(bool IncludeClosed, bool IncludeConfirmed)
            {
                DataTable counts = new DataTable();
                counts.Columns.Add("InventoryCountID", typeof(int));
                counts.Columns.Add("Name");
                // There are two counts, 7 listed first; the last test selects 9 and expects the
                // pending counts to go to 7.
                counts.Rows.Add(7, "Spring count");
                counts.Rows.Add(9, "Fall count");
                return counts;
            }

            public override void SaveInventoryCountPartsEntriesFromScan(DataTable Parts, int InventoryCountID)
            {
                // Deleted rows are skipped because reading a field of a deleted DataRow throws;
                // they stand for counts removed from the list.
                Saved = Parts.Rows.Cast<DataRow>().Where(r => r.RowState != DataRowState.Deleted).Select(r => r["PartCount"]).ToArray();
                SavedTo = InventoryCountID;
            }
        }

        private static ToolStrip ScannedParts(FormScanInventoryCount form, object firstCount)
        {
            form.Show();
            DataGridView grid = (DataGridView)form.Controls.Find("dgvParts", true).Single();
            DataTable parts = new DataTable();
            foreach (string column in new[] { "PartCode", "LocationDisplayText", "InventoryCountPartID", "DisplayUnitOfMeasureID" })
                parts.Columns.Add(column);
            parts.Columns.Add("PartCount", typeof(decimal));
            parts.Rows.Add("DOOR-1", "Main", "1", DBNull.Value, firstCount);
            parts.Rows.Add("DOOR-2", "Main", "2", DBNull.Value, 5m);
            // AcceptChanges marks both rows Unchanged, so removing one marks it Deleted instead of
            // dropping it, which is the case Saved filters out.
            parts.AcceptChanges();
            grid.DataSource = parts;
            grid.ClearSelection();
            // Only the first row, DOOR-1, is selected, so row-level toolbar actions act on it.
            grid.Rows[0].Selected = true;
            return (ToolStrip)form.Controls.Find("tsParts", true).Single();
        }

        [Fact]
        public void AScannedCountRemovedFromTheListIsNotSavedWithTheConfirmedCounts()
        {
            ScanCounts data = new ScanCounts();
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            using (FormScanInventoryCount form = new FormScanInventoryCount(data, null))
            {
                ToolStrip tools = ScannedParts(form, 3m);

                // Removing DOOR-1's count of 3 leaves only DOOR-2's 5 to be saved.
                tools.Items["tsbtnRemoveCount"].PerformClick();
                tools.Items["tsbtnConfirmCount"].PerformClick();

                Assert.Equal(new object[] { 5m }, data.Saved);
            }
        }

        [Fact]
        public void ACountStillBeingTypedIsSavedByTheToolbarsConfirm()
        {
            ScanCounts data = new ScanCounts();
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            using (FormScanInventoryCount form = new FormScanInventoryCount(data, null))
            {
                ToolStrip tools = ScannedParts(form, DBNull.Value);
                DataGridView grid = (DataGridView)form.Controls.Find("dgvParts", true).Single();
                // The count cell is put in edit mode with 4 typed but not committed, so the
                // confirm has to take the pending edit.
                grid.CurrentCell = grid.Rows[0].Cells["colCount"];
                grid.BeginEdit(true);
                grid.EditingControl.Text = "4";
                grid.NotifyCurrentCellDirty(true);

                Assert.Null(MessageBoxCloser.Run(() => tools.Items["tsbtnConfirmCount"].PerformClick()));
                Assert.Equal(new object[] { 4m, 5m }, data.Saved);
            }
        }

        [Fact]
        public void CountsConfirmedOnChoosingAnotherCountAreSavedToTheCountTheyWereScannedFor()
        {
            ScanCounts data = new ScanCounts();
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            using (FormScanInventoryCount form = new FormScanInventoryCount(data, null))
            {
                ScannedParts(form, 3m);
                ComboBox counts = (ComboBox)form.Controls.Find("cboCount", true).Single();

                // Choosing count 9 raises a prompt about the unconfirmed counts; answering Yes
                // confirms them, and they must go to count 7, the one they were scanned under.
                MessageBoxCloser.Answer(() => counts.SelectedValue = 9, box => DialogResult.Yes);

                Assert.Equal(7, data.SavedTo);
            }
        }
    }
}
