/*
 * Drives the new-shipment editor through its window the way a user would and checks what it saves,
 * with the ScreenData overrides here answering the data calls the editor makes.
 * NewShipmentWithPickedWorkOrders seeds three work orders in WorkOrdersToShip, two for one client
 * and quote and one for another. It then opens Shipping/New Shipment and picks all three. Each
 * test then works on the groups list and reads the outcome from Writes, where UpdateWOLoadStatus
 * and AddSmartShipment record one line per call. Tests that need a security setting write the
 * user's security XML before the editor opens.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The shipment editor's calls.</summary>
    public partial class ScreenData
    {
        /// <summary>
        /// Work orders offered to the editor's picker; GetWorkOrdersToShip hands back a new
        /// WorkOrderList built from this field rather than the field itself.
        /// </summary>
        public WorkOrderList WorkOrdersToShip = new WorkOrderList();
        /// <summary>
        /// Names that CheckShipmentName reports as already taken.
        /// </summary>
        public List<string> ShipmentNames = new List<string>();

        public override WorkOrderList GetWorkOrdersToShip()
        {
            return new WorkOrderList(WorkOrdersToShip);
        }

        public override NameGUIDList GetDrivers()
        {
            return new NameGUIDList();
        }

        /// <summary>
        /// Returns -1 for every quote and client, so no drop number comes from here. The drops the
        /// tests expect (1 for the first client, 2 for the next) come from the editor itself.
        /// </summary>
        public override int GetClientDropNumber(Guid QuoteID, Guid ClientID)
        {
            return -1;
        }

        /// <summary>
        /// True only for names a test put in ShipmentNames; the editor refuses to save under such a
        /// name.
        /// </summary>
        public override bool CheckShipmentName(string Name)
        {
            return ShipmentNames.Contains(Name);
        }

        /// <summary>
        /// Records the work order number and the flag as passed, for example "load 6001 True";
        /// IsLoaded goes back unchanged.
        /// </summary>
        public override void UpdateWOLoadStatus(WorkOrder WorkOrder, ref bool IsLoaded)
        {
            Writes.Add("load " + WorkOrder.WorkOrderNumber + " " + IsLoaded);
        }

        /// <summary>
        /// Records one line per saved shipment: its name, then each group's number, drop, quantity,
        /// window total and shipping method, with groups joined by "; ". The connection is not
        /// used.
        /// </summary>
        public override void AddSmartShipment(Shipment Shipment, System.Data.SqlClient.SqlConnection Connection)
        {
            Writes.Add("save shipment " + Shipment.Name + ": " + string.Join("; ", Shipment.WorkOrderGroups.Select(g =>
                g.WorkOrderGroupNumber + " drop " + g.DropNumber + " qty " + g.Quantity + " windows " + g.TotalWindowCount + " by " + g.ShippingMethod)));
        }
    }

    /// <summary>Shipping's shipment editor (AddEditShipmentControl over ShipmentDetails, in the add/edit shipment window).</summary>
    public partial class ScreenTests
    {
        /// <summary>
        /// Opens the new-shipment window on its Shipment tab with all three seeded work orders
        /// picked: every lvWorkOrders item in the btnSelectWO dialog is checked and the dialog is
        /// closed with OK. The caller disposes the returned form.
        /// </summary>
        private Form NewShipmentWithPickedWorkOrders()
        {
            Guid acme = Guid.NewGuid(), quote = Guid.NewGuid();
            // 5001 2 and 5002 share client acme and one quote, so they land on one drop; 6001 has
            // its own client and quote.
            m_oData.WorkOrdersToShip.Add(new WorkOrder { WorkOrderID = 11, WorkOrderNumber = "5001 2", LineItemID = Guid.NewGuid(), Quantity = 2, WindowCount = 3, ClientID = acme, QuoteID = quote, ShippingMethod2 = "Truck" });
            m_oData.WorkOrdersToShip.Add(new WorkOrder { WorkOrderID = 12, WorkOrderNumber = "5002", LineItemID = Guid.NewGuid(), Quantity = 1, WindowCount = 1, ClientID = acme, QuoteID = quote, ShippingMethod2 = "Courier" });
            m_oData.WorkOrdersToShip.Add(new WorkOrder { WorkOrderID = 13, WorkOrderNumber = "6001", LineItemID = Guid.NewGuid(), Quantity = 4, WindowCount = 2, ClientID = Guid.NewGuid(), QuoteID = Guid.NewGuid(), ShippingMethod2 = "Truck" });
            Form form = (Form)m_oWindow.OpenScreen("Shipping/New Shipment");
            TabControl tabs = Find<TabControl>(form, "tabShipment");
            tabs.SelectedTab = tabs.TabPages["tpShipment"];
            // Answer runs the click and hands each dialog it opens to the callback, whose result
            // closes that dialog.
            MessageBoxCloser.Answer(() => Find<Button>(form, "btnSelectWO").PerformClick(), dialog =>
            {
                foreach (ListViewItem item in Find<ListView>(dialog, "lvWorkOrders").Items)
                    item.Checked = true;
                return DialogResult.OK;
            });
            return form;
        }

        [Fact]
        public void TheNewShipmentGroupsThePickedWorkOrdersWithADropPerClientAndSavesThem()
        {
            using (Form form = NewShipmentWithPickedWorkOrders())
            {
                ListView groups = Find<ListView>(form, "lvWorkOrderGroups");
                // One group per picked work order, listed by the text of its first column.
                Assert.Equal(new[] { "5001", "5002", "6001" }, groups.Items.Cast<ListViewItem>().Select(i => i.Text));

                Find<TextBox>(form, "txtShipmentName").Text = "Route 9";
                Find<Button>(form, "btnSave").PerformClick();
            }

            // Windows are quantity times window count: 2 × 3 = 6 for 5001 2, 1 × 1 = 1 for 5002,
            // and 4 × 2 = 8 for 6001. The two acme groups share drop 1 and the other client gets
            // drop 2.
            Assert.Equal(new[] { "save shipment Route 9: 5001 2 drop 1 qty 2 windows 6 by Truck; 5002 drop 1 qty 1 windows 1 by Courier; 6001 drop 2 qty 4 windows 8 by Truck" }, m_oData.Writes);
        }

        [Fact]
        public void AShipmentNameInUseIsRefusedAndNothingIsSaved()
        {
            // Makes CheckShipmentName report Route 9 as taken.
            m_oData.ShipmentNames.Add("Route 9");
            using (Form form = NewShipmentWithPickedWorkOrders())
            {
                Find<TextBox>(form, "txtShipmentName").Text = "Route 9";
                // Run returns the text of the message box that the save raises.
                string said = MessageBoxCloser.Run(() => Find<Button>(form, "btnSave").PerformClick());

                Assert.Equal(" Shipment Name  \"Route 9\" already exists in database !", said);
            }
            // Writes is checked after the form is disposed, so a save made on close would also
            // show up here.
            Assert.Empty(m_oData.Writes);
        }
    
        [Fact]
        public void LoadAllLoadsTheChosenGroupsWholeQuantity()
        {
            // Sets MPShpLoadAllQty to 1 in the user's security XML, for the Load All item used
            // below.
            m_oData.User.SecurityXML = "<ZALDETIASecurity><MPShpLoadAllQty Value=\"1\" /></ZALDETIASecurity>";
            using (Form form = NewShipmentWithPickedWorkOrders())
            {
                ListView groups = Find<ListView>(form, "lvWorkOrderGroups");
                // Selects the first and third groups, 5001 2 and 6001, and leaves 5002 unselected.
                groups.Items[0].Selected = groups.Items[2].Selected = true;
                List<string> said = MessageBoxCloser.Answer(() => groups.ContextMenuStrip.Items["miLoadAll"].PerformClick(), dialog => DialogResult.Yes);

                Assert.Equal(new[] { "Do you want to load all quantity?" }, said);
                // Sub item 4 holds the loaded quantity: the selected groups reach their whole
                // quantities 2 and 4, and 5002 stays at 0.
                Assert.Equal(new[] { "2", "0", "4" }, groups.Items.Cast<ListViewItem>().Select(i => i.SubItems[4].Text));
            }
            // One load write per selected group, in list order, each with IsLoaded true.
            Assert.Equal(new[] { "load 5001 2 True", "load 6001 True" }, m_oData.Writes);
        }

        [Fact]
        public void ANewDropNumberStartsFromTheChosenGroupsHighestAndIsSavedWithThem()
        {
            m_oData.User.SecurityXML = "<ZALDETIASecurity><MPShpDropNumber Value=\"1\" /></ZALDETIASecurity>";
            using (Form form = NewShipmentWithPickedWorkOrders())
            {
                ListView groups = Find<ListView>(form, "lvWorkOrderGroups");
                groups.Items[0].Selected = groups.Items[2].Selected = true;
                // Captures the drop number the dialog opens with, before the test replaces it with
                // 7.
                decimal offered = 0;
                MessageBoxCloser.Answer(() => groups.ContextMenuStrip.Items["miDropNumber"].PerformClick(), dialog =>
                {
                    NumericUpDown drop = Find<NumericUpDown>(dialog, "nudDropNumber");
                    offered = drop.Value;
                    drop.Value = 7;
                    return DialogResult.OK;
                });
                // The chosen groups have drops 1 (5001 2) and 2 (6001), so the dialog offers the
                // higher one, 2.
                Assert.Equal(2, offered);

                Find<TextBox>(form, "txtShipmentName").Text = "Route 9";
                Find<Button>(form, "btnSave").PerformClick();
            }
            // The chosen groups are saved with drop 7 while 5002 keeps drop 1. The expected order
            // now puts 5002, the group with the lowest drop, first.
            Assert.Equal(new[] { "save shipment Route 9: 5002 drop 1 qty 1 windows 1 by Courier; 5001 2 drop 7 qty 2 windows 6 by Truck; 6001 drop 7 qty 4 windows 8 by Truck" }, m_oData.Writes);
        }
}
}
