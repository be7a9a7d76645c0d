/*
 * Tests what screens opened from the main window hand back to it or keep between openings. Each
 * test finds controls by name, clicks or selects as a user would, and answers dialogs through
 * MessageBoxCloser.Answer. The two scan tests close a form after a choice and check that a fresh
 * form restores it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.SchedulerNET.BarCoding;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>What the screens hand their host or keep between openings (the shipment editor's Exception Report, the scan forms' preferences), the parts receiving's rows and the invoices screen's layout.</summary>
    public partial class ScreenTests
    {
        /// <summary>
        /// Screen data that appends a row with 3 and East to the base branch table, giving the
        /// location combo a value 3 that the inventory request test selects.
        /// </summary>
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
                    // Only the page names are read; Cancel closes the report selection without
                    // running a report.
                    return DialogResult.Cancel;
                });
                Assert.Contains("tpExceptionReport", reports);
            }
        }

        [Fact]
        public void TheLoadToShipmentScanReopensOnTheShipmentItWasClosedOn()
        {
            // The choice is made on a first form, which is then closed; a new form is opened and
            // must come back at index 0.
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
            // A separate data object, so the form sees the TwoLocations branch row; it is
            // initialised with empty strings, an empty Guid, and the shared configuration and
            // user.
            TwoLocations data = new TwoLocations();
            data.Initialize("", "", "", Guid.Empty, m_oData.SchedulerConfiguration, m_oData.User, "");
            using (FormInventoryRequest request = new FormInventoryRequest(data))
            {
                // Shown first so the form has loaded before its combo is set.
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
        [Fact]
        public void ReceiveAllShowsEachUngroupedPartAndEachGroupOnceWithWhatIsLeftToReceive()
        {
            // Ordered minus received gives SC-1 5 - 1 = 4 and SC-2 3. The two IG-1 rows of group 4
            // merge to 2 + 4 = 6, while IG-3 (also in group 4) and IG-2 (group 6) keep rows of
            // their own, as the expected list below shows.
            m_oData.PurchaseOrders.Add("PO-79", new PurchaseOrderInfo { PurchaseOrderNumber = "PO-79", Status = PurchasedPartStatusEnum.Approved, PurchasedParts = new List<PurchasedPartInfo>
            {
                new PurchasedPartInfo { PartCode = "SC-1", Quantity = 5, ReceivedQuantity = 1, PurchaseUoM = "EA" },
                new PurchasedPartInfo { PartCode = "SC-2", Quantity = 3, PurchaseUoM = "EA" },
                new PurchasedPartInfo { PurchasedPartsGroupsID = 4, PartCode = "IG-1", Quantity = 2, PurchaseUoM = "EA" },
                new PurchasedPartInfo { PurchasedPartsGroupsID = 4, PartCode = "IG-1", Quantity = 4, PurchaseUoM = "EA" },
                new PurchasedPartInfo { PurchasedPartsGroupsID = 6, PartCode = "IG-2", Quantity = 1, PurchaseUoM = "EA" },
                new PurchasedPartInfo { PurchasedPartsGroupsID = 4, PartCode = "IG-3", Quantity = 2, PurchaseUoM = "EA" }
            } });
            using (Form receive = (Form)m_oWindow.OpenScreen("Bar Coding/Receive Parts"))
            {
                // Feeds each character, then a carriage return, to the text box's protected
                // OnKeyPress by reflection, as keystrokes from a scanner would arrive.
                foreach (char c in "PO-79\r")
                    typeof(Control).GetMethod("OnKeyPress", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                        .Invoke(Find<TextBox>(receive, "txtInput"), new object[] { new KeyPressEventArgs(c) });
                Find<Button>(receive, "btnReceiveAll").PerformClick();

                Assert.Equal(new[] { "SC-1 4 EA", "SC-2 3 EA", "IG-1 6 EA", "IG-2 1 EA", "IG-3 2 EA" },
                    Find<ListView>(receive, "lvPurchasedParts").Items.Cast<ListViewItem>().Select(i => i.Text + " " + i.SubItems[6].Text));
            }
        }
        [Fact]
        public void AnInvoicesTabPreferenceNarrowerThanTheSearchKeepsTheSearchWhole()
        {
            Control screen = null;
            MessageBoxCloser.Answer(() => screen = m_oWindow.OpenScreen("Invoicing/Invoices"), dialog => DialogResult.OK);
            ((Invoicing.StandardInvoiceControl)screen).TabPreference = new Preference.TabPreference { Size1 = new System.Drawing.Size(100, 100), Size2 = new System.Drawing.Size(400, 400) };

            // Size1 is 100 wide, below the search control's MinWidth, so the splitter is expected
            // to sit at MinWidth rather than at the preference.
            Assert.Equal(Find<Invoicing.InvoiceSearchControl>(screen, "invoiceSearchControl1").MinWidth, ((SplitContainer)screen.Controls["splitInvoice"]).SplitterDistance);
        }
    }
}
