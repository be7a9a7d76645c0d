/*
 * Checks that the counts list's Add button opens one dialog and that cancelling it leaves the
 * counts table empty. CountData returns an empty variance-reason table. The test gives the data
 * access a configuration and an empty five-column counts table, hosts the list in a form and
 * clicks Add through reflection.
 */
using System;
using System.Data;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using InventoryCountUI;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class InventoryCountDialogTests
    {
        /// <summary>The recording data access with the count's variance reasons (none).</summary>
        private class CountData : RecordingDataAccess
        {
            /// <summary>
            /// Only the two columns are defined and no rows, so there are no reasons to offer.
            /// </summary>
            public override DataTable GetInventoryCountVarianceReasons(bool ActiveOnly)
            {
                DataTable reasons = new DataTable();
                reasons.Columns.Add("InventoryCountVarianceReasonID", typeof(int));
                reasons.Columns.Add("Name", typeof(string));
                return reasons;
            }
        }

        [Fact]
        public void TheCountsListsAddOpensTheCountDialogAndACancelledCountIsNotAdded()
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            new TormeVex.Security.Encryption().Encrypt("<scheduler><config /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
            CountData data = new CountData();
            data.Initialize("", "", "", Guid.Empty, new SchedulerConfiguration(folder, ""), null, "");
            // The folder is removed as soon as Initialize returns; the test relies on the
            // configuration having been read from it by then.
            Directory.Delete(folder, true);
            data.InventoryCounts = new DataTable();
            data.InventoryCounts.Columns.Add("InventoryCountID", typeof(int));
            data.InventoryCounts.Columns.Add("Name", typeof(string));
            data.InventoryCounts.Columns.Add("StartDate", typeof(DateTime));
            data.InventoryCounts.Columns.Add("EndDate", typeof(DateTime));
            data.InventoryCounts.Columns.Add("Closed", typeof(bool));

            using (Form form = new Form())
            using (ctrlInventoryCounts control = new ctrlInventoryCounts())
            {
                form.Controls.Add(control);
                control.Initialize(data, null);
                form.Show();
                // tsbtnAdd_Click is private, so it is called by reflection; MessageBoxCloser
                // answers each dialog shown meanwhile with Cancel and returns what it saw, which
                // must be exactly one.
                var seen = MessageBoxCloser.Answer(() => control.GetType().GetMethod("tsbtnAdd_Click", BindingFlags.NonPublic | BindingFlags.Instance)
                    .Invoke(control, new object[] { control, EventArgs.Empty }), dialog => DialogResult.Cancel);

                Assert.Single(seen);
                Assert.Equal(0, data.InventoryCounts.Rows.Count);
            }
        }
    }
}
