/*
 * Runs FormMasterContainer over a ContainerData subclass that keeps the filters passed to
 * GetContainerView and returns a prepared table. The test ticks the code, type and branch filters
 * and clicks Search. It then pumps messages until the list shows both rows, and checks the filters
 * sent, the cell texts and the unload menu's answer when no row is selected.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Controls.VirtualListView;
using ZALDETIA.InventoryManager;
using ZALDETIA.ItemMasterControl;
using ZALDETIA.User;
using ZALDETIA.View;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class MasterContainerTests
    {
        /// <summary>The container data, answering the list's search with the rows a test gives.</summary>
        private class ContainerListData : ContainerData
        {
            public FilterList Filters;
            public DataTable Rows = new DataTable();

            public override DataTable GetContainerView(IView View, FilterList Filters)
            {
                // Only the last search's filters are kept; the test asserts those.
                this.Filters = Filters;
                return Rows;
            }
        }

        private static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)parent.Controls.Find(name, true)[0];
        }

        [Fact]
        public void TheContainerListSearchesWithItsFiltersShowsTheRowsAndAsksForAContainerToUnload()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            ContainerListData data = new ContainerListData();
            clsUser user = new clsUser { UserName = "stock", UserID = Guid.NewGuid(), SecurityXML = "<ZALDETIASecurity><TPContainerEdit Value=\"1\" /></ZALDETIASecurity>" };
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, user, "");
            // The only container type; its ID 2 is the value the ticked type filter sends.
            data.Types.Add(new ContainerType { ContainerTypeID = 2, Name = "Box", Prefix = "BOX", Number = 7 });
            // Column names the default view reads, in the order the rows below supply their
            // values.
            foreach (string column in new[] { "ContainerID", "ContainerCode", "Name", "ParentContainerCode", "LocationName", "Description", "IsActive", "DateCreated" })
                data.Rows.Columns.Add(column);
            // BOX-007 has no parent, shown as None; BOX-008 below names BOX-007 as its parent.
            data.Rows.Rows.Add(7, "BOX-007", "Box", DBNull.Value, "Main", "Blue box", true, DBNull.Value);
            data.Rows.Rows.Add(8, "BOX-008", "Box", "BOX-007", "Main", "", true, DBNull.Value);

            using (FormMasterContainer form = new FormMasterContainer(null, new clsApplicationObject { User = user }, data, config.SchedulerConfiguration))
            {
                form.Show();
                // The filled list paints through user32 (ZALDETIA.Controls.VirtualListView), which Mono lacks: the search runs with the window hidden.
                form.Hide();
                Find<CheckBox>(form, "chkCode").Checked = true;
                Find<TextBox>(form, "txtCode").Text = "BOX";
                Find<CheckBox>(form, "chkType").Checked = true;
                Find<CheckBox>(form, "chkBranch").Checked = true;
                // OnClick is invoked directly because Button.PerformClick does nothing on a
                // control that cannot be selected, which includes one on a hidden form.
                typeof(Button).GetMethod("OnClick", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(Find<Button>(form, "btnSearch"), new object[] { EventArgs.Empty });

                VirtualListView list = Find<VirtualListView>(form, "lstContainer");
                Stopwatch wait = Stopwatch.StartNew();
                // Waits at most 60 seconds, so a list that never fills fails the assertions below
                // rather than hanging the run.
                while (!(list.Items.Count == 2 && list.Items[1].Text == "BOX-008") && wait.Elapsed.TotalSeconds < 60)
                    Application.DoEvents();

                // The filters arrive in this order: code text, type ID, branch and active flag.
                // The test ticks no box for the active flag.
                Assert.Equal(new[] { "ContainerCode BOX", "ContainerType 2", "ContainerBranch 4", "ContainerIsActive 1" },
                    data.Filters.Select(f => f.Type + " " + f.Value));
                // The default view's columns: code, type, parent (None for a container without one), branch, description.
                Assert.Equal(new[] { "BOX-007", "Box", "None", "Main", "Blue box" }, list.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text));
                // Subitem 2 is the parent column, naming BOX-007 for the child container.
                Assert.Equal("BOX-007", list.Items[1].SubItems[2].Text);

                // Mono's list selects no row (its selection is read from user32): unloading asks for a container.
                MenuItem unload = list.ContextMenu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Unload Container ...");
                Assert.Equal("Please choose a container", MessageBoxCloser.Run(() => unload.PerformClick()));
            }
        }
    }
}
