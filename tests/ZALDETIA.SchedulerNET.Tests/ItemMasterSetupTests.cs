/*
 * Tests for the item master set-up control, driven on a real host form the way the inventory
 * screen opens it. Small data-access subclasses return fixed rows and append a text entry to
 * Writes for each save or delete, and the tests compare those lists. ReorderSummary pumps window
 * messages until the reorder summary finishes loading. SetUp opens item 8 in the editor for a user
 * allowed to edit, copy, add and delete items. Command clicks a private tab-menu item of the item
 * control by reflection. All walks the whole control tree, so a test can find any nested control
 * by type.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.InventoryManager;
using ZALDETIA.ItemMasterControl;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The item master set-up (SetupItemMaster) as the inventory screen opens it.</summary>
    public class ItemMasterSetupTests
    {
        /// <summary>
        /// Serves the below-reorder query, so the same set-up covers both the loaded list and the
        /// failed read. It returns one fixed item (ID 3, GL-100, 12 below its reorder point), or
        /// throws Failure when one is set.
        /// </summary>
        private class ReorderData : RecordingDataAccess
        {
            /// <summary>
            /// Left null, the query succeeds; set, it is thrown from the query so the tab's error
            /// report can be checked.
            /// </summary>
            public Exception Failure;
            public override List<InventoryItem> GetInventoryItemsBelowReorderPoint()
            {
                if (Failure != null) throw Failure;
                return new List<InventoryItem> { new InventoryItem { ItemID = 3, Code = "GL-100", Description = "Clear glass", QtyBelowReorderPoint = 12 } };
            }
        }

        /// <summary>The set-up on a shown form, initialized as the inventory screen's "Inventory Management" command does.</summary>
        private static ListView ReorderSummary(ReorderData data, out Label status, out Form host)
        {
            // The host goes out to the caller, who must dispose it; disposing the form also
            // disposes the set-up added to it.
            host = new Form();
            // DataAccess is set before Initialize so the reorder query reaches the test data
            // rather than a server.
            SetupItemMaster setup = new SetupItemMaster(null, null) { DataAccess = data, Dock = DockStyle.Fill };
            host.Controls.Add(setup);
            host.Show();
            // The cast picks the Initialize overload that takes a group list, here with no groups.
            setup.Initialize((List<InventoryItemGroup>)null);
            // Single() fails the test unless exactly one reorder summary was built, and the same
            // goes for its label and list below.
            Control summary = All(setup).OfType<ItemMasterReorderSummary>().Single();
            status = All(summary).OfType<Label>().Single();
            // While the status label still reads "Loading...", DoEvents processes queued window
            // messages so an update posted to this thread can land. The 60-second deadline keeps a
            // load that never finishes from hanging the run; the assertions then see "Loading...".
            DateTime end = DateTime.UtcNow.AddSeconds(60);
            while (status.Text == "Loading..." && DateTime.UtcNow < end)
                Application.DoEvents();
            return All(summary).OfType<ListView>().Single();
        }

        /// <summary>
        /// Depth-first, pre-order and lazy: each child is yielded before its own descendants. For
        /// setup &gt; tab page &gt; summary &gt; label, the order is tab page, summary, label.
        /// </summary>
        private static IEnumerable<Control> All(Control parent)
        {
            foreach (Control child in parent.Controls)
            {
                yield return child;
                foreach (Control grandChild in All(child))
                    yield return grandChild;
            }
        }

        [Fact]
        public void TheInventoryManagementTabListsTheItemsBelowTheirReorderPoint()
        {
            Label status;
            Form host;
            ListView items = ReorderSummary(new ReorderData(), out status, out host);
            using (host)
            {
                // One row read gives the count text, and the row's sub-items are code, description
                // and quantity below the reorder point.
                Assert.Equal("1 item(s)", status.Text);
                Assert.Equal(new[] { "GL-100", "Clear glass", "12" }, items.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text));
            }
        }

        [Fact]
        public void AReorderListTheServerCannotGiveIsReportedInTheTab()
        {
            Label status;
            Form host;
            ListView items = ReorderSummary(new ReorderData { Failure = new InvalidOperationException("no server") }, out status, out host);
            using (host)
            {
                // On failure the list stays empty and the status joins a fixed prefix with the
                // exception's message.
                Assert.Empty(items.Items);
                Assert.Equal("The items below their reorder point could not be read: no server", status.Text);
            }
        }

        [Fact]
        public void TheDashboardTypeShowsTheConfiguredDashboardAndAnUnknownTypeNoTab()
        {
            // The configuration carries only the dashboard's virtual path; no host form is needed
            // for these checks.
            RecordingDataAccess data = RecordingDataAccess.Configured("DashboardVirtualPath=\"http://localhost/dash/\"");
            using (SetupItemMaster setup = new SetupItemMaster(null, data.SchedulerConfiguration) { DataAccess = data })
            {
                setup.Initialize(SetupItemMasterControlType.ReorderDashboard);
                // The dashboard's first child shows the configured path with
                // "Inventory?HidePages=1" appended.
                Assert.Equal("http://localhost/dash/Inventory?HidePages=1", All(setup).OfType<Dashboard>().Single().Controls[0].Text);
            }
            using (SetupItemMaster setup = new SetupItemMaster(null, data.SchedulerConfiguration) { DataAccess = data })
            {
                setup.Initialize(SetupItemMasterControlType.Forecasting);
                // Forecasting builds no tab page at all.
                Assert.Empty(All(setup).OfType<TabPage>());
            }
        }
    
        /// <summary>The scheduler database for the set-up's editors: item 8 (GL-100) and what the set-up's commands write.</summary>
        private class SetupData : ItemMasterTests.EditorData
        {
            /// <summary>
            /// One group (1, Glass), the same group the edited item belongs to.
            /// </summary>
            public override List<InventoryItemGroup> GetAllInventoryItemGroupsComboBox() { return new List<InventoryItemGroup> { new InventoryItemGroup { GroupID = 1, Name = "Glass" } }; }
            public override void SaveInventoryItem(InventoryItem Original, InventoryItem Modified)
            {
                // Entries name the item ID, its code and its locations' branch IDs joined by
                // commas, so item 8 renamed at branch 2 gives "item 8 GL-200 at 2".
                Writes.Add("item " + Modified.ItemID + " " + Modified.Code + " at " + string.Join(",", Modified.ItemLocations.Select(l => l.BranchID)));
            }
            public override void UpdateRestrictiveQuantityUnitsForItemMaster(int ItemMasterID) { Writes.Add("units of " + ItemMasterID); }
            /// <summary>
            /// Only "GL-150" maps to an item (9); every other code returns 0.
            /// </summary>
            public override int GetInventoryItemIDByCode(string Code) { return Code == "GL-150" ? 9 : 0; }
            public override System.Data.DataTable GetUnitsOfMeasureForItemMaster(int ItemMasterID, bool IncludeInactive, System.Data.SqlClient.SqlConnection Connection) { return null; }
            public override System.Data.DataTable GetAssociatedItemMastersForItemMaster(int ItemMasterID, AssociatedItemMasterType Type, bool ActiveOnly, System.Data.SqlClient.SqlConnection Connection)
            {
                return new System.Data.DataTable();
            }
            public override void DeleteInventoryItem(int ItemMasterID) { Writes.Add("delete " + ItemMasterID); }
        }

        /// <summary>The Set Up Inventory tab as the inventory screen makes it, for a user who may edit, copy and delete items, with item 8 open in it.</summary>
        private static SetupItemMaster SetUp(SetupData data, out Form host)
        {
            // Configured before the set-up is built, since its constructor takes this data's
            // scheduler configuration.
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            // The security XML sets Value="1" for item edit, delete, copy and add, which the
            // commands below exercise.
            ZALDETIA.User.clsUser user = new ZALDETIA.User.clsUser { UserName = "stock", UserID = Guid.NewGuid(),
                SecurityXML = "<ZALDETIASecurity><TPInventoryItemEdit Value=\"1\" /><TPInventoryItemDelete Value=\"1\" /><TPInventoryItemCopy Value=\"1\" /><TPInventoryItemAdd Value=\"1\" /></ZALDETIASecurity>" };
            host = new Form { Size = new System.Drawing.Size(1100, 800) };
            SetupItemMaster setup = new SetupItemMaster(new ZALDETIA.ApplicationObject.clsApplicationObject { User = user }, data.SchedulerConfiguration) { DataAccess = data };
            // Initialize comes before docking, adding and showing; EditItemMaster runs only once
            // the form is shown.
            setup.Initialize(true, new List<InventoryItemGroup>());
            setup.Dock = DockStyle.Fill;
            host.Controls.Add(setup);
            host.Show();
            // Opens item 8 (code GL-100) with branch 2 as its only, default location; the tests
            // read the opened tab's text as the item code.
            setup.EditItemMaster(ItemMasterTests.Item(false, new ItemLocation { ItemMasterID = 8, BranchID = 2, Branch = "Main", BranchDisplay = "Main", DefaultLocation = true }));
            return setup;
        }

        /// <summary>Clicks the tab strip's command (its tab menu's item) on the selected tab.</summary>
        private static void Command(SetupItemMaster setup, string item)
        {
            ((ToolStripMenuItem)typeof(ZALDETIA.BaseControls.BaseControl).GetField(item, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .GetValue(All(setup).OfType<ZALDETIA.ItemMasterControl.ItemMasterControl>().Single())).PerformClick();
        }

        private static TabControl Tabs(SetupItemMaster setup)
        {
            // First() returns the outermost tab strip met in the pre-order walk, not any tab
            // control nested inside the editor.
            return All(setup).OfType<TabControl>().First();
        }

        [Fact]
        public void SaveWritesTheEditedItemAndRenamesItsTab()
        {
            SetupData data = new SetupData();
            Form host;
            SetupItemMaster setup = SetUp(data, out host);
            using (host)
            {
                // Controls.Find searches all descendants; indexing [0] throws if the editor has no
                // such box.
                All(setup).OfType<AddEditItemMaster>().Single().Controls.Find("txtProductCode", true)[0].Text = "GL-200";
                Command(setup, "miSave");

                // The item write comes before the restricted-units update, both for item 8.
                Assert.Equal(new[] { "item 8 GL-200 at 2", "units of 8" }, data.Writes);
                Assert.Equal("GL-200", Tabs(setup).SelectedTab.Text);
            }
        }

        [Fact]
        public void CopyOpensAndSavesTheCopyUnderItsNewPartNumberWithItsLocations()
        {
            SetupData data = new SetupData();
            Form host;
            SetupItemMaster setup = SetUp(data, out host);
            using (host)
            {
                // The callback sees every dialog the copy command opens. Anything other than the
                // copy form is answered OK. The copy form gets its locations kept and the new code
                // before OK is returned.
                List<string> said = MessageBoxCloser.Answer(() => Command(setup, "miCopy"), dialog =>
                {
                    FormCopyItemMaster copy = dialog as FormCopyItemMaster;
                    if (copy == null) return DialogResult.OK;
                    copy.CopyLocation = true;
                    copy.Accept("GL-300");
                    return DialogResult.OK;
                });

                // The copy is written as a new item (ID 0) under GL-300 and keeps branch 2 from
                // the original.
                Assert.Equal("item 0 GL-300 at 2", data.Writes.Last());
                // The original's tab stays and the copy's tab is added after it.
                Assert.Equal(new[] { "GL-100", "GL-300" }, Tabs(setup).TabPages.Cast<TabPage>().Select(p => p.Text));
            }
        }

        [Fact]
        public void DeleteRemovesTheItemAndClosesItsTab()
        {
            SetupData data = new SetupData();
            Form host;
            SetupItemMaster setup = SetUp(data, out host);
            using (host)
            {
                // Yes to the confirmation; the returned list holds the message text that was
                // asked.
                List<string> asked = MessageBoxCloser.Answer(() => Command(setup, "miDeleteItem"), dialog => DialogResult.Yes);

                Assert.Equal(new[] { "Are sure you want to delete GL-100 ?" }, asked);
                Assert.Equal(new[] { "delete 8" }, data.Writes);
                // With its only item deleted, the tab strip has no pages left.
                Assert.Equal(0, Tabs(setup).TabPages.Count);
            }
        }
    }
}
