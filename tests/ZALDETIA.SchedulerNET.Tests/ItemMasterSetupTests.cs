using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.InventoryManager;
using ZALDETIA.ItemMasterControl;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>229's item master set-up (SetupItemMaster) as the inventory screen opens it.</summary>
    public class ItemMasterSetupTests
    {
        private class ReorderData : RecordingDataAccess
        {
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
            host = new Form();
            SetupItemMaster setup = new SetupItemMaster(null, null) { DataAccess = data, Dock = DockStyle.Fill };
            host.Controls.Add(setup);
            host.Show();
            setup.Initialize((List<InventoryItemGroup>)null);
            Control summary = All(setup).OfType<ItemMasterReorderSummary>().Single();
            status = All(summary).OfType<Label>().Single();
            DateTime end = DateTime.UtcNow.AddSeconds(60);
            while (status.Text == "Loading..." && DateTime.UtcNow < end)
                Application.DoEvents();
            return All(summary).OfType<ListView>().Single();
        }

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
                Assert.Empty(items.Items);
                Assert.Equal("The items below their reorder point could not be read: no server", status.Text);
            }
        }

        [Fact]
        public void TheDashboardTypeShowsTheConfiguredDashboardAndAnUnknownTypeNoTab()
        {
            RecordingDataAccess data = RecordingDataAccess.Configured("DashboardVirtualPath=\"http://localhost/dash/\"");
            using (SetupItemMaster setup = new SetupItemMaster(null, data.SchedulerConfiguration) { DataAccess = data })
            {
                setup.Initialize(SetupItemMasterControlType.ReorderDashboard);
                Assert.Equal("http://localhost/dash/Inventory?HidePages=1", All(setup).OfType<Dashboard>().Single().Controls[0].Text);
            }
            using (SetupItemMaster setup = new SetupItemMaster(null, data.SchedulerConfiguration) { DataAccess = data })
            {
                setup.Initialize(SetupItemMasterControlType.Forecasting);
                Assert.Empty(All(setup).OfType<TabPage>());
            }
        }
    }
}
