/*
 * Builds a real scheduler main window over a database stub whose reorder query always throws. It
 * then opens the Inventory/Inventory screen to check which toolbar commands a limited user's
 * rights enable and how the reorder summary reports the failure. xUnit creates the class for each
 * test and calls Dispose after it, so every test gets a fresh window and temp folder. The helpers
 * walk the control tree and nested tool strip menus so that tests can find controls by type and
 * items by name.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Security;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ItemMasterControl;
using ZALDETIA.SchedulerNET;
using ZALDETIA.User;

namespace ZALDETIA.InventoryManager.Tests
{
    /// <summary>ZALDETIA.InventoryManager's inventory screen, opened from the scheduler's main window as its Inventory entry sets it up.</summary>
    public class InventoryScreenTests : IDisposable
    {
        /// <summary>The scheduler database with no server behind it: its reorder list cannot be read.</summary>
        private class NoServer : BaseDataAccess
        {
            public override List<InventoryItem> GetInventoryItemsBelowReorderPoint() { throw new InvalidOperationException("A network-related error occurred"); }
        }

        /// <summary>
        /// A unique folder for each instance holds the encrypted configuration that the scheduler
        /// reads.
        /// </summary>
        private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "inventory-screen-" + Guid.NewGuid().ToString("N"));
        private readonly FormScheduler m_oWindow;

        public InventoryScreenTests()
        {
            Directory.CreateDirectory(m_sFolder);
            // The configuration file is written encrypted, holding an empty config element, before
            // SchedulerConfiguration is created from the folder.
            new Encryption().Encrypt("<scheduler><config /></scheduler>", Path.Combine(m_sFolder, "scheduler.config.enc"));
            SchedulerConfiguration config = new SchedulerConfiguration(m_sFolder, "");
            // The planner may view the reorder points and search items, and nothing else.
            clsUser user = new clsUser { UserName = "planner", UserID = Guid.NewGuid(), SecurityXML = "<security><TPInventoryReorderPointView value=\"1\" /><TPInventoryItemView value=\"1\" /></security>" };
            NoServer data = new NoServer();
            data.Initialize("", "", "", Guid.Empty, config, user, "");
            m_oWindow = new FormScheduler(new clsApplicationObject { User = user, AppConfig = new clsApplicationConfiguration() }, data, config);
            m_oWindow.Show();
        }

        public void Dispose()
        {
            // Dispose runs after each test; it closes the window before the configuration folder
            // is removed.
            m_oWindow.Dispose();
            Directory.Delete(m_sFolder, true);
        }

        /// <summary>
        /// Yields every descendant of parent that is a T, depth first, each control before its own
        /// children. The cast goes through object because C# will not cast Control straight to an
        /// unconstrained T.
        /// </summary>
        private static IEnumerable<T> All<T>(Control parent)
        {
            foreach (Control child in parent.Controls)
            {
                if (child is T) yield return (T)(object)child;
                foreach (T grandChild in All<T>(child)) yield return grandChild;
            }
        }

        /// <summary>
        /// Flattens a tool strip's items: it yields each item and then, for drop-down items, all of
        /// their nested menu items, so that items inside menus can be found by name.
        /// </summary>
        private static IEnumerable<ToolStripItem> Items(ToolStripItemCollection items)
        {
            foreach (ToolStripItem item in items)
            {
                yield return item;
                if (item is ToolStripDropDownItem)
                    foreach (ToolStripItem child in Items(((ToolStripDropDownItem)item).DropDownItems)) yield return child;
            }
        }

        [Fact]
        public void TheScreenOffersTheCommandsTheUsersRightsAllow()
        {
            // Opening Inventory/Inventory is expected to return the MasterControlInventory screen;
            // the cast throws if it does not.
            MasterControlInventory screen = (MasterControlInventory)m_oWindow.OpenScreen("Inventory/Inventory");
            // Unnamed items are dropped because several of them would repeat the empty key, and
            // ToDictionary throws on a repeated key. The screen must hold exactly one ToolStrip.
            Dictionary<string, bool> enabled = Items(All<ToolStrip>(screen).Single().Items).Where(i => i.Name.Length > 0).ToDictionary(i => i.Name, i => i.Enabled);

            Assert.True(enabled["miBelowThreshold"] && enabled["btnSearch"]);
            // Every creating, adjusting and reporting command stays disabled.
            Assert.False(enabled["miNewItem"] || enabled["miNewGroup"] || enabled["btnNew"] || enabled["miInventoryAdjustment"] || enabled["btnReportsDropDown"]);
        }

        [Fact]
        public void InventoryManagementOpensTheReorderListAndReportsWhatTheServerCannotGive()
        {
            MasterControlInventory screen = (MasterControlInventory)m_oWindow.OpenScreen("Inventory/Inventory");
            // PerformClick runs the menu item's Click handling just as a user's click would.
            Items(All<ToolStrip>(screen).Single().Items).Single(i => i.Name == "miBelowThreshold").PerformClick();

            // The reorder list is expected on the selected tab of the screen's first tab control.
            TabPage tab = All<TabControl>(screen).First().SelectedTab;
            Assert.Equal("Inventory Management", tab.Text);
            Label status = All<Label>(All<ItemMasterReorderSummary>(tab).Single()).Single();
            // The summary first shows Loading... and changes later. The loop pumps messages with
            // DoEvents until the text changes or 60 seconds pass.
            DateTime end = DateTime.UtcNow.AddSeconds(60);
            while (status.Text == "Loading..." && DateTime.UtcNow < end)
                Application.DoEvents();
            // The label shows the exception's message after a fixed prefix, rather than the
            // exception reaching the test.
            Assert.Equal("The items below their reorder point could not be read: A network-related error occurred", status.Text);
        }
    }
}
