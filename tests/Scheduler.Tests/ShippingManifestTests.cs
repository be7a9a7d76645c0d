/*
 * Checks that the shipping manifest, viewed from the Shipping Reports selection, writes one entry
 * per work order row of a group. It reuses ScreenData's GroupOrders table, its Query override and
 * ScheduleReports. The test adds line item columns to GroupOrders, registers a manifest report and
 * checks a shipment carrying the group. It then views the report and reads the data source file
 * handed to the viewer before closing it.
 */
using System;
using System.IO;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.SchedulerNET.ShippingRevised;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>Shipping's report selection, its shipping manifest (ZALDETIA.SchedulerNET's ReportingShared).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void AShippingManifestWritesEachWorkOrderOfAGroup()
        {
            // A fixed group ID ties the GroupOrders rows to the group added to the shipment below.
            Guid groupID = new Guid("8a4f2c61-0d3e-4b9a-a7c5-2e6f1b8d3c47");
            // Adds the two line item columns; each row's seven values follow the table's column
            // order.
            m_oData.GroupOrders.Columns.Add("LineItemID");
            m_oData.GroupOrders.Columns.Add("LineNumber");
            // Both rows belong to one group but carry different line item IDs and line numbers 1
            // and 2.
            m_oData.GroupOrders.Rows.Add("5004 1of2", groupID.ToString(), "Harbor Homes", 1, "<header />", Guid.NewGuid().ToString(), "1");
            m_oData.GroupOrders.Rows.Add("5004 2of2", groupID.ToString(), "Harbor Homes", 1, "<header />", Guid.NewGuid().ToString(), "2");
            m_oData.ScheduleReports.Add(new SchedulerActiveReport { Name = "Shipping Manifest", ReportType = SchedulerActiveReportTypes.ShippingManifest,
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"WorkOrderNumber\" /></Section></Report>", RecordSetPattern = "/ShippingManifests/ShippingManifest/WorkOrders/WorkOrder" });
            Form selection = null;
            // Opening the selection first asks for shipments: the callback adds the group to the
            // first shipment and checks it.
            MessageBoxCloser.Answer(() => selection = (Form)m_oWindow.OpenScreen("Shipping/Shipping Reports"), dialog =>
            {
                CheckedListBox shipments = Find<CheckedListBox>(dialog, "clbShipments");
                ((Shipment)shipments.Items[0]).WorkOrderGroups.Add(new WorkOrderGroup { ID = groupID, WorkOrderGroupNumber = "5004", Quantity = 2 });
                shipments.SetItemChecked(0, true);
                return DialogResult.OK;
            });
            // Checks the first report that the manifest selector lists.
            Find<ListView>(Find<ShippingReportTypeSelector>(selection, "shippingManifestReportSelector"), "lstShipping").Items[0].Checked = true;
            string data = null;
            MessageBoxCloser.Answer(() => Find<Button>(selection, "btnViewReport").PerformClick(), dialog =>
            {
                // Only the viewer is handled specially; every other dialog is closed with OK.
                if (dialog is ReportViewer)
                {
                    // The data source file is read and deleted before the viewer closes, so no
                    // file is left behind.
                    data = File.ReadAllText(((SchedulerActiveReport)m_oData.ScheduleReports[0]).DataSourceFileName);
                    File.Delete(((SchedulerActiveReport)m_oData.ScheduleReports[0]).DataSourceFileName);
                    ((Button)dialog.CancelButton).PerformClick();
                    return DialogResult.Cancel;
                }
                return DialogResult.OK;
            });
            selection.Dispose();

            // Each row yields its own LineItemNumber.
            Assert.Contains("<LineItemNumber>1</LineItemNumber>", data);
            Assert.Contains("<LineItemNumber>2</LineItemNumber>", data);
        }
    }
}
