using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.SchedulerNET.BarCoding;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>What the screens hand their host or keep between openings: the shipment editor's Exception Report, the scan forms' preferences.</summary>
    public partial class ScreenTests
    {
        private class TwoLocations : ScreenData
        {
            public override DataTable GetBranchesWithLocationType(LocationType Type)
            {
                DataTable locations = base.GetBranchesWithLocationType(Type);
                locations.Rows.Add(3, "East", true);
                return locations;
            }
        }

        [Fact]
        public void TheShipmentEditorsExceptionReportOpensTheShipmentsReportSelectionWithItsExceptionReports()
        {
            using (Form form = NewShipmentWithPickedWorkOrders())
            {
                TabControl tabs = Find<TabControl>(form, "tabShipment");
                tabs.SelectedTab = tabs.TabPages["tpSummary"];
                string[] reports = null;
                MessageBoxCloser.Answer(() => Find<Button>(form, "btnExceptionReport").PerformClick(), dialog =>
                {
                    reports = Find<TabControl>(dialog, "tcReports").TabPages.Cast<TabPage>().Select(t => t.Name).ToArray();
                    return DialogResult.Cancel;
                });
                Assert.Contains("tpExceptionReport", reports);
            }
        }

        [Fact]
        public void TheLoadToShipmentScanReopensOnTheShipmentItWasClosedOn()
        {
            using (Form load = (Form)m_oWindow.OpenScreen("Bar Coding/Load Work Order To Shipment"))
            {
                Find<ComboBox>(load, "cbShipments").SelectedIndex = 0;
                load.Close();
            }
            using (Form load = (Form)m_oWindow.OpenScreen("Bar Coding/Load Work Order To Shipment"))
                Assert.Equal(0, Find<ComboBox>(load, "cbShipments").SelectedIndex);
        }

        [Fact]
        public void TheInventoryRequestScanReopensAtTheLocationItWasClosedAt()
        {
            TwoLocations data = new TwoLocations();
            data.Initialize("", "", "", Guid.Empty, m_oData.SchedulerConfiguration, m_oData.User, "");
            using (FormInventoryRequest request = new FormInventoryRequest(data))
            {
                request.Show();
                Find<ComboBox>(request, "cboLocation").SelectedValue = 3;
                request.Close();
            }
            using (FormInventoryRequest request = new FormInventoryRequest(data))
            {
                request.Show();
                Assert.Equal(3, Find<ComboBox>(request, "cboLocation").SelectedValue);
            }
        }
    }
}
