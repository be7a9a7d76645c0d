/*
 * Tests the Shipping Reports selection and its packing slip, with the ScreenData overrides here
 * answering the data calls the reports make. Query serves GroupOrders for the group-orders
 * procedure and any table registered in Procedures for other procedures, logging some calls in
 * Writes. UpdatePackingSlipPrintedforWorkOrders also logs each print mark there. Each test
 * registers a report, opens the selection, checks a shipment and views the report. It then reads
 * the generated data source file or the messages raised, and its assertions on Writes show which
 * data calls and print marks a step made.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.SchedulerNET.ShippingRevised;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The shipping report selection's calls.</summary>
    public partial class ScreenData
    {
        /// <summary>
        /// Rows answered for GetOrdersForWorkOrderGroup. The table starts with these five columns,
        /// and tests that need line items add LineItemID and LineNumber after them, so row values
        /// must follow that order.
        /// </summary>
        public DataTable GroupOrders = Table("WorkOrderNumber", "WorkOrderGroupID", "ShipName", "Quantity", "QuoteHeader");

        /// <summary>
        /// No default reports for any user or report type.
        /// </summary>
        public override ArrayList GetAllScheduleDefaultActiveReports(ZALDETIA.User.clsUser User, SchedulerActiveReportTypes Type)
        {
            return new ArrayList();
        }

        /// <summary>The rows the server's procedures answer with.</summary>
        public Dictionary<string, DataTable> Procedures = new Dictionary<string, DataTable>();

        /// <summary>
        /// Order matters. GetOrdersWithStatus is logged with its second parameter before any
        /// lookup, and a table registered in Procedures wins over everything after. Only
        /// GetOrdersForWorkOrderGroup falls through to GroupOrders; any other unregistered
        /// procedure goes to the base. Registering GetOrdersForWorkOrderGroup in Procedures would
        /// therefore skip its log line.
        /// </summary>
        protected override DataTable Query(string procedure, params object[] parameters)
        {
            if (procedure == "GetOrdersWithStatus")
                Writes.Add("orders numbered " + parameters[1]);
            DataTable rows;
            // A registered table is returned whatever the parameters, so searches by any number
            // get the same rows.
            if (Procedures.TryGetValue(procedure, out rows))
                return rows;
            if (procedure != "GetOrdersForWorkOrderGroup")
                return base.Query(procedure, parameters);
            Writes.Add("orders of groups " + parameters[1]);
            return GroupOrders;
        }

        /// <summary>
        /// No back orders for any shipment or line item.
        /// </summary>
        public override double GetNumberOfBackOrdersForLineItemOnShipment(int ShipmentID, Guid LineItemID)
        {
            return 0;
        }

        /// <summary>
        /// Logs the printed value, then the groups; the tests that only view or cancel the print
        /// expect no such line.
        /// </summary>
        public override void UpdatePackingSlipPrintedforWorkOrders(string WorkOrderGroups, string Printed)
        {
            Writes.Add(Printed + " where " + WorkOrderGroups);
        }
    }

    /// <summary>Shipping's report selection (ShippingReportSelection) and its packing slip (Paperwork).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void TheShippingReportsOfAShortLoadedShipmentIncludeTheExceptionReportAndItsPackingSlipWritesTheGroupsLineItemOnceUnderTheGroupsNumberAndQuantity()
        {
            Guid groupID = new Guid("6f0c2a8e-3b1d-4e57-9a2c-1d4b7e9f0a31");
            // Two work orders of the one group, each of quantity 1, in a table without line item
            // columns.
            m_oData.GroupOrders.Rows.Add("5001 1of2", groupID.ToString(), "Harbor Homes", 1, "<header />");
            m_oData.GroupOrders.Rows.Add("5001 2of2", groupID.ToString(), "Harbor Homes", 1, "<header />");
            m_oData.ScheduleReports.Add(new SchedulerActiveReport { Name = "Packing Slip", ReportType = SchedulerActiveReportTypes.PackingSlip,
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"WorkOrderNumber\" /></Section></Report>", RecordSetPattern = "/PackingSlips/PackingSlip/Customers/Customer/WorkOrders/WorkOrder" });
            Form selection = null;
            MessageBoxCloser.Answer(() => selection = (Form)m_oWindow.OpenScreen("Shipping/Shipping Reports"), dialog =>
            {
                CheckedListBox shipments = Find<CheckedListBox>(dialog, "clbShipments");
                ((Shipment)shipments.Items[0]).WorkOrderGroups.Add(new WorkOrderGroup { ID = groupID, WorkOrderGroupNumber = "5001", Quantity = 2, QuantityLoaded = 1 });
                shipments.SetItemChecked(0, true);
                return DialogResult.OK;
            });

            // The title ends with the chosen shipment's number and name.
            Assert.EndsWith(" 12 - North route", selection.Text);
            TabControl tabs = Find<TabControl>(selection, "tcReports");
            Assert.Equal(new[] { "tpShippingManifest", "tpPackingSlip", "tpExceptionReport" }, tabs.TabPages.Cast<TabPage>().Select(t => t.Name));
            // Index 1 is tpPackingSlip, by the tab order asserted above.
            tabs.SelectedIndex = 1;
            ListView packingSlips = Find<ListView>(Find<ShippingReportTypeSelector>(selection, "packingSlipReportSelector"), "lstShipping");
            // Checks the first report that the packing slip selector lists.
            packingSlips.Items[0].Checked = true;
            string data = null;
            MessageBoxCloser.Answer(() => Find<Button>(selection, "btnViewReport").PerformClick(), dialog =>
            {
                if (dialog is ReportViewer)
                {
                    data = File.ReadAllText(((SchedulerActiveReport)m_oData.ScheduleReports[0]).DataSourceFileName);
                    File.Delete(((SchedulerActiveReport)m_oData.ScheduleReports[0]).DataSourceFileName);
                    // Closed through its own button: under Xvfb, with no window manager, a window has no close box.
                    ((Button)dialog.CancelButton).PerformClick();
                    return DialogResult.Cancel;
                }
                return DialogResult.OK;
            });
            selection.Dispose();

            // Viewing asked for the group's orders once and marked nothing printed.
            Assert.Equal(new[] { "orders of groups " + groupID }, m_oData.Writes);
            // Splitting on "<WorkOrder>" leaves one piece per element after the first piece, so
            // Single means the two rows became one entry.
            Assert.Single(data.Split(new[] { "<WorkOrder>" }, StringSplitOptions.None).Skip(1));
            Assert.Contains("<WorkOrderNumber>5001</WorkOrderNumber>", data);
            // The ship quantity is the group's 2, not a row's 1.
            Assert.Contains("<ShipQuantity>2</ShipQuantity>", data);
        }

        [Fact]
        public void APackingSlipWritesEachLineItemOfAGroupOnce()
        {
            Guid groupID = new Guid("3c9e1f70-2a4b-4d8e-b6f1-7e0a5c2d9b14");
            // With LineItemID and LineNumber present, the two rows differ by line item even though
            // they share the work order number 5003 1of1.
            m_oData.GroupOrders.Columns.Add("LineItemID");
            m_oData.GroupOrders.Columns.Add("LineNumber");
            m_oData.GroupOrders.Rows.Add("5003 1of1", groupID.ToString(), "Harbor Homes", 1, "<header />", Guid.NewGuid().ToString(), "1");
            m_oData.GroupOrders.Rows.Add("5003 1of1", groupID.ToString(), "Harbor Homes", 1, "<header />", Guid.NewGuid().ToString(), "2");
            m_oData.ScheduleReports.Add(new SchedulerActiveReport { Name = "Packing Slip", ReportType = SchedulerActiveReportTypes.PackingSlip,
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"WorkOrderNumber\" /></Section></Report>", RecordSetPattern = "/PackingSlips/PackingSlip/Customers/Customer/WorkOrders/WorkOrder" });
            Form selection = null;
            MessageBoxCloser.Answer(() => selection = (Form)m_oWindow.OpenScreen("Shipping/Shipping Reports"), dialog =>
            {
                CheckedListBox shipments = Find<CheckedListBox>(dialog, "clbShipments");
                ((Shipment)shipments.Items[0]).WorkOrderGroups.Add(new WorkOrderGroup { ID = groupID, WorkOrderGroupNumber = "5003", Quantity = 2 });
                shipments.SetItemChecked(0, true);
                return DialogResult.OK;
            });
            Find<TabControl>(selection, "tcReports").SelectedIndex = 1;
            Find<ListView>(Find<ShippingReportTypeSelector>(selection, "packingSlipReportSelector"), "lstShipping").Items[0].Checked = true;
            string data = null;
            MessageBoxCloser.Answer(() => Find<Button>(selection, "btnViewReport").PerformClick(), dialog =>
            {
                if (dialog is ReportViewer)
                {
                    data = File.ReadAllText(((SchedulerActiveReport)m_oData.ScheduleReports[0]).DataSourceFileName);
                    File.Delete(((SchedulerActiveReport)m_oData.ScheduleReports[0]).DataSourceFileName);
                    ((Button)dialog.CancelButton).PerformClick();
                    return DialogResult.Cancel;
                }
                return DialogResult.OK;
            });
            selection.Dispose();

            // Unlike the rows without line item columns, each distinct line item is written, under
            // line numbers 1 and 2.
            Assert.Contains("<LineItemNumber>1</LineItemNumber>", data);
            Assert.Contains("<LineItemNumber>2</LineItemNumber>", data);
        }

        [Fact]
        public void APackingSlipWhosePrintIsCancelledInTheViewerIsNotMarkedPrinted()
        {
            Guid groupID = new Guid("0b7d5e21-6c4a-4f0e-8d13-5a9e2c7b4f60");
            m_oData.GroupOrders.Rows.Add("5002 1of1", groupID.ToString(), "Harbor Homes", 1, "<header />");
            m_oData.ScheduleReports.Add(new SchedulerActiveReport { Name = "Packing Slip", ReportType = SchedulerActiveReportTypes.PackingSlip,
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"WorkOrderNumber\" /></Section></Report>", RecordSetPattern = "/PackingSlips/PackingSlip/Customers/Customer/WorkOrders/WorkOrder" });
            Form selection = null;
            MessageBoxCloser.Answer(() => selection = (Form)m_oWindow.OpenScreen("Shipping/Shipping Reports"), dialog =>
            {
                CheckedListBox shipments = Find<CheckedListBox>(dialog, "clbShipments");
                ((Shipment)shipments.Items[0]).WorkOrderGroups.Add(new WorkOrderGroup { ID = groupID, WorkOrderGroupNumber = "5002", Quantity = 1, QuantityLoaded = 1 });
                shipments.SetItemChecked(0, true);
                return DialogResult.OK;
            });
            TabControl tabs = Find<TabControl>(selection, "tcReports");
            tabs.SelectedIndex = 1;
            Find<ListView>(Find<ShippingReportTypeSelector>(selection, "packingSlipReportSelector"), "lstShipping").Items[0].Checked = true;
            string asked = null;
            MessageBoxCloser.Answer(() => Find<Button>(selection, "btnViewReport").PerformClick(), dialog =>
            {
                if (dialog is ReportViewer)
                {
                    // Clicking the viewer's Print button raises a prompt; Run closes it and
                    // returns its text.
                    asked = MessageBoxCloser.Run(() => dialog.Controls.OfType<Button>().First(b => b.Text == "Print").PerformClick());
                    File.Delete(((SchedulerActiveReport)m_oData.ScheduleReports[0]).DataSourceFileName);
                }
                // The viewer is closed with OK here rather than through its cancel button.
                return DialogResult.OK;
            });
            selection.Dispose();

            Assert.Equal("Print", asked);
            // Only the group query was logged, with no UpdatePackingSlipPrintedforWorkOrders line,
            // so the slip was not marked printed.
            Assert.Equal(new[] { "orders of groups " + groupID }, m_oData.Writes);
        }

        [Fact]
        public void TheShippingReportsRefuseToViewWhenNoReportIsChecked()
        {
            Form selection = null;
            MessageBoxCloser.Answer(() => selection = (Form)m_oWindow.OpenScreen("Shipping/Shipping Reports"), dialog =>
            {
                // A shipment is checked, but no report is checked in any selector.
                Find<CheckedListBox>(dialog, "clbShipments").SetItemChecked(0, true);
                return DialogResult.OK;
            });

            string said = MessageBoxCloser.Run(() => Find<Button>(selection, "btnViewReport").PerformClick());
            selection.Dispose();

            Assert.Equal("No reports were selected to be viewed.", said);
            // The refusal comes before any data call, so nothing is logged.
            Assert.Empty(m_oData.Writes);
        }
    }
}
