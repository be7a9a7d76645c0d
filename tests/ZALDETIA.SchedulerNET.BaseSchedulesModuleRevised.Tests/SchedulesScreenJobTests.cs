/*
 * Drives the schedules screen as the main window would: shown on a form, initialized with a user,
 * data access and configuration, then refreshed once. SchedulesData records each query, dataset
 * query and write as procedure text. It answers with two master schedules, one stored view with ID
 * 9 and three work orders for any dataset request. The tests check which procedures the screen
 * calls and with what. Message boxes are answered through MessageBoxCloser, and the call log is
 * cleared before the action under test so indexes count from it.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Security;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Tests
{
    /// <summary>The schedules screen (MainSchedulesControl) as the main window sets it up (Initialize, RefreshControl), on the scheduler database's answers handed in.</summary>
    public class SchedulesScreenJobTests
    {
        /// <summary>Two work order schedules, one stored work order view, and the pending work orders of the schedule asked for.</summary>
        private class SchedulesData : BaseDataAccess
        {
            public readonly List<string> Calls = new List<string>();

            /// <summary>
            /// Dates as yyyy-MM-dd; everything else goes through Convert.ToString, joined by
            /// spaces.
            /// </summary>
            private static string Text(object[] parameters)
            {
                return string.Join(" ", parameters.Select(p => p is DateTime ? ((DateTime)p).ToString("yyyy-MM-dd") : Convert.ToString(p)));
            }

            protected override DataTable Query(string procedure, params object[] parameters)
            {
                Calls.Add(procedure + " " + Text(parameters));
                DataTable table = new DataTable();
                // Any other procedure gets an empty table.
                if (procedure == "GetAllMasterSchedules")
                {
                    table.Columns.Add("ScheduleID", typeof(int));
                    table.Columns.Add("Name");
                    table.Columns.Add("ScheduleType", typeof(int));
                    // Windows, ID 3, is returned first, though Doors comes first by name.
                    table.Rows.Add(3, "Windows", 0);
                    table.Rows.Add(5, "Doors", 0);
                }
                return table;
            }

            /// <summary>
            /// Every dataset request gets the same three work orders, whatever the procedure or
            /// status.
            /// </summary>
            protected override DataSet QuerySet(string procedure, params object[] parameters)
            {
                Calls.Add(procedure + " " + Text(parameters));
                DataTable table = new DataTable();
                foreach (string column in new[] { "WorkOrderID", "WorkOrderNumber", "Hours" })
                    table.Columns.Add(column);
                // WorkOrderID becomes the sequence ID that SetItems and GetSelectedItems use: 41
                // to 43.
                table.Rows.Add("41", "100-1", "2.5");
                table.Rows.Add("42", "100-2", "4");
                table.Rows.Add("43", "100-3", "1");
                DataSet set = new DataSet();
                set.Tables.Add(table);
                return set;
            }

            protected override int Execute(string procedure, params object[] parameters)
            {
                Calls.Add(procedure + " " + Text(parameters));
                // Reports one row affected for any write.
                return 1;
            }

            public override ArrayList GetAllViews(ViewTypes ViewType)
            {
                Calls.Add("GetAllViews " + ViewType);
                // ID 9 is the view ID the searches are expected to carry.
                BaseView view = new BaseView { ID = 9, Name = "Pending", Default = true, ViewType = ViewType };
                view.Fields.Add(new ViewField { ID = 1, Name = "Work Order", BackendName = "WorkOrderNumber", ColumnWidth = 100 });
                view.Fields.Add(new ViewField { ID = 2, Name = "Hours", BackendName = "Hours", ColumnType = typeof(double), ColumnWidth = 60 });
                return new ArrayList { view };
            }
        }

        private static SchedulerConfiguration Configuration()
        {
            string folder = Path.Combine(Path.GetTempPath(), "scheduler-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            try
            {
                new Encryption().Encrypt("<scheduler><config /></scheduler>", Path.Combine(folder, "scheduler.config.enc"));
                return new SchedulerConfiguration(folder, "");
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }

        /// <summary>
        /// A fixed user ID, so every test runs as the same user.
        /// </summary>
        private static readonly clsUser Planner = new clsUser { UserName = "planner", UserID = new Guid("11111111-1111-1111-1111-111111111111") };

        /// <summary>The screen on a shown window, as on the main window, searched once (RefreshControl).</summary>
        private static Form Screen(BaseDataAccess data, out MainSchedulesControl screen)
        {
            Form form = new Form { Width = 1000, Height = 700 };
            screen = new MainSchedulesControl { Dock = DockStyle.Fill };
            form.Controls.Add(screen);
            // Shown before Initialize, as on the main window.
            form.Show();
            screen.Initialize(new clsApplicationObject { User = Planner }, data, Configuration(), true);
            // One search, so each test starts with the pending list filled.
            screen.RefreshControl();
            return form;
        }

        private static T Find<T>(Control control, string name) where T : Control
        {
            return (T)control.Controls.Find(name, true)[0];
        }

        [Fact]
        public void ThePendingWorkOrdersOfTheFirstScheduleAreListedAndTheSelectedOnesMarkedRush()
        {
            SchedulesData data = new SchedulesData();
            MainSchedulesControl screen;
            using (Screen(data, out screen))
            {
                TreeView tree = Find<TreeView>(screen, "tvSchedules");
                // The tree is sorted by name. The selected node is Windows, the first schedule
                // returned, and its ID 3 goes to the pending search with status 0.
                Assert.Equal(new[] { "Doors", "Windows" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
                Assert.Equal("Windows", tree.SelectedNode.Text);
                Assert.Contains(data.Calls, c => c.StartsWith("GetWorkOrderViewItemsWithPaging @ViewID 9 @ScheduleID 3 @Status 0 @ShowAll False"));

                PendingControl pending = Find<PendingControl>(screen, "pendingControl1");
                ListView list = Find<ListView>(pending, "lvSchedule");
                Assert.Equal(new[] { "100-1|2.5", "100-2|4", "100-3|1" }, list.Items.Cast<ListViewItem>().Select(r => r.Text + "|" + r.SubItems[1].Text));

                pending.SetItems(new List<int> { 41, 43 });
                // SetItems selects by sequence ID; both come back in list order.
                Assert.Equal(new[] { 41, 43 }, pending.GetSelectedItems().Select(t => t.SequenceID));
                // Cleared so that Calls[0] is the first call the rush makes.
                data.Calls.Clear();
                ToolStripItem rush = list.ContextMenuStrip.Items.Cast<ToolStripItem>().First(i => i.Text == "Mark as Rush");
                // Answers Yes to each box and returns the boxes asked, here the one confirmation.
                List<string> asked = MessageBoxCloser.Answer(() => rush.PerformClick(), box => DialogResult.Yes);

                Assert.Single(asked);
                // The IDs are joined by commas in list order.
                Assert.Equal("UpdateAssemblyViewItemRush @SequenceIDs 41,43 @ViewType 0 @Rush True", data.Calls[0]);
                // The screen searches again once the items are marked.
                Assert.StartsWith("GetWorkOrderViewItemsWithPaging @ViewID 9 @ScheduleID 3", data.Calls[1]);
            }
        }

        [Fact]
        public void MarkAsRushAnsweredNoWritesNothingAndDoesNotSearchAgain()
        {
            SchedulesData data = new SchedulesData();
            MainSchedulesControl screen;
            using (Screen(data, out screen))
            {
                PendingControl pending = Find<PendingControl>(screen, "pendingControl1");
                pending.SetItems(new List<int> { 42 });
                data.Calls.Clear();
                ToolStripItem rush = Find<ListView>(pending, "lvSchedule").ContextMenuStrip.Items.Cast<ToolStripItem>().First(i => i.Text == "Mark as Rush");
                // Answering No leaves the log empty: nothing is written and no search follows.
                MessageBoxCloser.Answer(() => rush.PerformClick(), box => DialogResult.No);
                Assert.Empty(data.Calls);
            }
        }

        [Fact]
        public void TheWIPTabListsTheSchedulesWorkOrdersInProductionThroughTheStoredWorkOrderView()
        {
            SchedulesData data = new SchedulesData();
            MainSchedulesControl screen;
            using (Screen(data, out screen))
            {
                data.Calls.Clear();
                // Tab 1 is WIP, and selecting it searches at once.
                Find<TabControl>(screen, "tabSchedules").SelectedIndex = 1;
                // The status is InProduction's number, where the pending search used 0.
                Assert.Contains(data.Calls, c => c.StartsWith("GetWorkOrderViewItemsWithPaging @ViewID 9 @ScheduleID 3 @Status " + (int)TormeVex.Scheduling.AssemblyStatus.InProduction + " "));
                // All three work orders from the answer are listed on the WIP tab.
                Assert.Equal(3, Find<ListView>(Find<WIPControl>(screen, "wipControl1"), "lvSchedule").Items.Count);
            }
        }
    }
}
