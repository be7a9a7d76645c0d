/*
 * Drives the two schedule lists, the all items list and the pending list, through the calls the
 * schedules screen makes. The order is Initialize, then GetViewPreference for a view, then
 * RefreshListView with that view filled with items. ViewData returns two views, and only the
 * second is the default, so the tests show the default is picked rather than the first. Each list
 * sits on a shown form so its list view keeps selections. Rows are read back as their first two
 * cells, and selections as the tags' sequence IDs.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Security;
using Xunit;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Tests
{
    /// <summary>The schedule lists (AllControl, PendingControl) over the written list, as the schedules screen sets them up
    /// (Initialize, GetViewPreference, RefreshListView), on the stored view and items handed in.</summary>
    public class ScheduleListsTests
    {
        /// <summary>One stored view of work orders (number, hours), the default.</summary>
        private class ViewData : BaseDataAccess
        {
            public override ArrayList GetAllViews(ViewTypes ViewType)
            {
                // This default view is returned second, after a view that is not the default.
                BaseView view = new BaseView { Name = "Schedule", Default = true, ViewType = ViewType };
                view.Fields.Add(new ViewField { ID = 1, Name = "Work Order", BackendName = "WorkOrderNumber" });
                view.Fields.Add(new ViewField { ID = 2, Name = "Hours", BackendName = "Hours", ColumnType = typeof(double) });
                return new ArrayList { new BaseView { Name = "Other", ViewType = ViewType }, view };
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

        /// <summary>The view the list hands out for the schedule, filled with these work orders (sequence, number, hours).</summary>
        private static IView Filled(IView view, params object[][] rows)
        {
            foreach (object[] row in rows)
            {
                // The tag carries the sequence ID that SetItems selects by and GetSelectedItems
                // returns.
                ViewItem item = new ViewItem { Tag = new WorkOrderViewTag { SequenceID = (int)row[0] } };
                // Values follow the view's field order: work order number, then hours.
                item.Fields.Add(new ViewValue((string)row[1]));
                item.Fields.Add(new ViewValue((string)row[2]));
                view.ViewItems.Add(item);
            }
            return view;
        }

        /// <summary>The list on a shown window, as on the screen (the list view keeps its selection once it has a handle).</summary>
        private static Form Shown(Control control)
        {
            Form form = new Form();
            form.Controls.Add(control);
            form.Show();
            return form;
        }

        private static string[] Rows(Control control)
        {
            ListView list = (ListView)control.Controls.Find("lvSchedule", true)[0];
            // The row text is the first field and SubItems[1] is the second.
            return list.Items.Cast<ListViewItem>().Select(r => r.Text + "|" + r.SubItems[1].Text).ToArray();
        }

        [Fact]
        public void TheStoredDefaultViewIsListedForTheScheduleSortedByTheUsersColumnsAndTheSelectionIsHandedBack()
        {
            AllControl all = new AllControl();
            using (Shown(all))
            {
                all.Initialize(null, new ViewData(), Configuration(), false, ViewTypes.WorkOrder);
                // The screen's sort dialog saves the user's columns: hours, highest first.
                all.SaveUserPreferences(new ArrayList { new SortByViewColumn(1, typeof(double), System.Windows.Forms.SortOrder.Descending) });
                // Returns the stored default, Schedule, not Other, which comes first.
                IView view = all.GetViewPreference(7, false);
                Assert.Equal("Schedule", view.Name);
                all.RefreshListView(Filled(view, new object[] { 11, "100-1", "2.5" }, new object[] { 12, "100-2", "10" }, new object[] { 13, "100-3", "4" }),
                    ViewTypes.WorkOrder, 7, view.ID, true, 1);
                // Hours descending: 10, 4, 2.5.
                Assert.Equal(new[] { "100-2|10", "100-3|4", "100-1|2.5" }, Rows(all));

                all.SetItems(new List<int> { 11, 13 });
                // Selected items come back in list order: 13 (100-3, 4 hours) is above 11 (100-1,
                // 2.5 hours).
                Assert.Equal(new[] { 13, 11 }, all.GetSelectedItems().Select(t => t.SequenceID));
            }
        }

        [Fact]
        public void MoveUpAndDownMoveTheSelectedItemsOnePlaceInThePendingSequence()
        {
            PendingControl pending = new PendingControl();
            using (Shown(pending))
            {
                pending.Initialize(null, new ViewData(), Configuration(), false, ViewTypes.WorkOrder);
                IView view = pending.GetViewPreference(7);
                pending.RefreshListView(Filled(view, new object[] { 1, "A", "1" }, new object[] { 2, "B", "2" }, new object[] { 3, "C", "3" }, new object[] { 4, "D", "4" }),
                    ViewTypes.WorkOrder, 7, view.ID, true, 1);
                ToolStrip bar = (ToolStrip)pending.Controls.Find("ToolStrip1", true)[0];

                // Selects A and C.
                pending.SetItems(new List<int> { 1, 3 });
                bar.Items["btnUp"].PerformClick();
                // The first stays at the top; the third passes the second.
                Assert.Equal(new[] { "A|1", "C|3", "B|2", "D|4" }, Rows(pending));
                // Each press moves every selected item one place down. The first press gives B, A,
                // C, D and the second gives B, D, A, C.
                bar.Items["btnDown"].PerformClick();
                bar.Items["btnDown"].PerformClick();
                Assert.Equal(new[] { "B|2", "D|4", "A|1", "C|3" }, Rows(pending));
                // The selection follows the moved items.
                Assert.Equal(new[] { 1, 3 }, pending.GetSelectedItems().Select(t => t.SequenceID));
                // The new order is written into the view's items too, not only into the rows on
                // screen.
                Assert.Equal(new[] { 2, 4, 1, 3 }, view.ViewItems.Select(i => i.Tag.SequenceID));
            }
        }

        [Fact]
        public void ThePendingReleaseAsksForASelectionUnlessTheListShowsTheHeldItems()
        {
            using (PendingControl pending = new PendingControl())
            {
                pending.Initialize(null, new ViewData(), Configuration(), false, ViewTypes.WorkOrder);
                ToolStripItem release = ((ToolStrip)pending.Controls.Find("ToolStrip1", true)[0]).Items["btnRelease"];
                // A disabled ToolStripItem ignores PerformClick, so the button is enabled first.
                release.Enabled = true;
                Assert.Equal("Please select at least one item !", MessageBoxCloser.Run(() => release.PerformClick()));

                ((BaseListViewControl)pending.Controls.Find("baseListViewControl1", true)[0]).StatusHold = true;
                Assert.Null(MessageBoxCloser.Run(() => release.PerformClick()));
            }
        }

        [Fact]
        public void AServerThatDoesNotAnswerLeavesTheListWithoutAViewAndIsAskedAgainNextTime()
        {
            BaseDataAccess data = new BaseDataAccess();
            // The connection string points at a local port where no server is expected, with a
            // five-second connect timeout, so each view request fails with SqlException.
            data.Initialize(null, null, null, Guid.Empty, Configuration(), null, "Data Source=127.0.0.1,1;Connect Timeout=5");
            using (AllControl all = new AllControl())
            {
                all.Initialize(null, data, Configuration(), false, ViewTypes.WorkOrder);
                Assert.Throws<SqlException>(() => all.GetViewPreference(7, false));
                // The second call tries the server again instead of keeping the earlier failure.
                Assert.Throws<SqlException>(() => all.GetViewPreference(7, false));
                // No view was set, so the inner list's view still has ID 0.
                Assert.Equal(0, ((BaseListViewControl)all.Controls.Find("baseListViewControl1", true)[0]).View.ID);
            }
        }
    }
}
