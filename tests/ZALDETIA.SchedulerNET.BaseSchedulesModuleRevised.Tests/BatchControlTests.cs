/*
 * Tests for the batch list control. BatchData overrides Query to record each call and return the
 * batch columns, with two rows only for GetBatchesProcessing on master schedule 7. Batches repeats
 * the screen's setup order, Initialize then CurrentSchedule, and each test then calls
 * RefreshControl. The tests check the list's columns and Tag ids, the error dialog when the SQL
 * server can't be reached, and that a batch with no release queue id is left out.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Security;
using Xunit;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Tests
{
    /// <summary>The batch list (BatchControl), as the schedules screen sets it up: Initialize, the current master schedule, RefreshControl.</summary>
    public class BatchControlTests
    {
        /// <summary>The scheduler database's answer to the batch procedures, for master schedule 7 only.</summary>
        private class BatchData : BaseDataAccess
        {
            public readonly List<string> Calls = new List<string>();

            protected override DataTable Query(string procedure, params object[] parameters)
            {
                // Parameters come as name and value pairs, so the recorded call reads
                // "GetBatchesProcessing @MasterScheduleID 7".
                Calls.Add(procedure + " " + string.Join(" ", parameters));
                DataTable table = new DataTable();
                // Columns added without a type hold strings, so every value is text, as the list
                // shows it.
                foreach (string column in new[] { "BatchID", "Name", "NumberOfAttempts", "DateAdded", "ReleaseProcessed", "ReportsProcessed", "MachinesProcessed", "ErrorID", "ReleaseQueueID", "NumAssemblies" })
                    table.Columns.Add(column);
                // parameters[1] is the schedule value. The cast needs a boxed int, and any other
                // procedure or schedule gets an empty table.
                if (procedure == "GetBatchesProcessing" && (int)parameters[1] == 7)
                {
                    // The first batch has no ErrorID and the second has 9; the list is expected to
                    // show "No" and "Yes".
                    table.Rows.Add("31", "Morning", "2", "2026-01-05", "True", "False", "False", DBNull.Value, "501", "12");
                    table.Rows.Add("32", "Noon", "3", "2026-01-05", "True", "True", "False", "9", "502", "4");
                }
                return table;
            }
        }

        /// <summary>A scheduler configuration read from an encrypted file with no settings of its own.</summary>
        private static SchedulerConfiguration Configuration()
        {
            // A unique folder per call keeps tests from reading one another's config.
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                // The configuration reads the file while constructing, so deleting the folder
                // afterwards is harmless.
                return new SchedulerConfiguration(folder, "");
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        private static BatchControl Batches(BaseDataAccess data)
        {
            BatchControl control = new BatchControl();
            control.Initialize(data, Configuration());
            // Schedule 7 is the one BatchData has batches for.
            control.CurrentSchedule = new MasterSchedule { ScheduleID = 7 };
            return control;
        }

        [Fact]
        public void TheCurrentSchedulesProcessingBatchesAreListedWithWhetherEachHasAnError()
        {
            BatchData data = new BatchData();
            using (BatchControl control = Batches(data))
            {
                control.RefreshControl();

                ListView batches = (ListView)control.Controls.Find("lvBatch", true)[0];
                Assert.Equal(new[] { "GetBatchesProcessing @MasterScheduleID 7" }, data.Calls);
                // Each row shows Name, attempts, date added, the three processed flags, whether
                // there is an error, the release queue id and the assembly count. BatchID is not
                // shown.
                Assert.Equal(new[] { "Morning|2|2026-01-05|True|False|False|No|501|12", "Noon|3|2026-01-05|True|True|False|Yes|502|4" },
                    batches.Items.Cast<ListViewItem>().Select(i => string.Join("|", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))));
                // The BatchID is kept in each item's Tag instead.
                Assert.Equal(new[] { "31", "32" }, batches.Items.Cast<ListViewItem>().Select(i => (string)i.Tag));
            }
        }

        [Fact]
        public void AServerThatDoesNotAnswerIsReportedInTheErrorDialogAndLeavesTheListEmpty()
        {
            BaseDataAccess data = new BaseDataAccess();
            data.Initialize(null, null, null, Guid.Empty, Configuration(), null, "Data Source=127.0.0.1,1;Connect Timeout=5");
            using (BatchControl control = Batches(data))
            {
                string error = null;
                // The callback copies the error text box before answering OK, and one dialog
                // titled "Error" is expected.
                List<string> dialogs = MessageBoxCloser.Answer(() => control.RefreshControl(), dialog =>
                {
                    error = dialog.Controls.Find("textError", true)[0].Text;
                    return DialogResult.OK;
                });

                Assert.Equal(new[] { "Error" }, dialogs);
                Assert.Contains("SqlException", error);
                Assert.Empty(((ListView)control.Controls.Find("lvBatch", true)[0]).Items);
            }
        }

        /// <summary>The batches above, the second one with no release queue entry.</summary>
        private class NoQueueEntryData : BatchData
        {
            protected override DataTable Query(string procedure, params object[] parameters)
            {
                DataTable table = base.Query(procedure, parameters);
                // Only the schedule 7 answer has two rows, and the second batch, 32, loses its
                // queue id.
                if (table.Rows.Count > 1)
                    table.Rows[1]["ReleaseQueueID"] = DBNull.Value;
                return table;
            }
        }

        [Fact]
        public void AProcessingBatchWithNoReleaseQueueEntryIsLeftOutRatherThanGivenTheEntryOfTheBatchBefore()
        {
            using (BatchControl control = Batches(new NoQueueEntryData()))
            {
                control.RefreshControl();

                ListView batches = (ListView)control.Controls.Find("lvBatch", true)[0];
                // Batch 32 is dropped and batch 31 keeps its entry.
                Assert.Equal(new[] { "31" }, batches.Items.Cast<ListViewItem>().Select(i => (string)i.Tag));
            }
        }
    }
}
