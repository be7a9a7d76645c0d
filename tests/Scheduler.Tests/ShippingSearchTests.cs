/*
 * Drives the shipping screens through their dialogs and checks what reaches the data layer and
 * what ends up in the report data. ScreenData answers every shipping search with the orders a test
 * put in ShippingOrders. It also logs each search in Writes as one line giving its status,
 * ship-date type, date count and client and zone types, so a test can tell how many searches ran
 * and with what. The tests open a screen from the main window and, inside MessageBoxCloser.Answer,
 * act on each dialog by its type: searching, reading the summary list, picking a report, or
 * reading the report's data file. Steps that must run while a dialog is already showing are queued
 * with BeginInvoke.
 */
using System;
using System.Data;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using Xunit;
using ZALDETIA.SchedulerNET.Shipping;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The shipping search's calls.</summary>
    public partial class ScreenData
    {
        /// <summary>
        /// Returned as it stands whatever the search arguments are, so any filtering or ordering
        /// seen on screen is not done here.
        /// </summary>
        public WorkOrderList ShippingOrders = new WorkOrderList();

        public override WorkOrderList SearchShippingWO(ShippingStatus Status, ShipDateSearchTypes ShipDateSearchType, ArrayList ShipDates,
            BasicSearchTypes ClientSearchType, ClientShipInfoList Clients, BasicSearchTypes ShipZoneSearchType, ArrayList ShipZones)
        {
            // For the default search the line reads "search Received Range 2 dates, clients None,
            // zones None". Only ShipDates.Count is logged, so the line stays the same whichever
            // day the tests run.
            Writes.Add("search " + Status + " " + ShipDateSearchType + " " + ShipDates.Count + " dates, clients " + ClientSearchType + ", zones " + ShipZoneSearchType);
            return ShippingOrders;
        }

        public override ClientShipInfoList GetDistinctClientShipInfo()
        {
            // One client with ship state MN; the include test selects this first and only item of
            // the client list.
            return new ClientShipInfoList { new ClientShipInfo { Name = "Lakeside", ShipState = "MN" } };
        }

        public override ActiveReport[] GetShippingReports()
        {
            // Index 0 is the shipping report over customers and index 1 the packing slip over
            // orders, matching the items the report-chooser steps select. Each definition binds
            // one detail text box to a field under its RecordSetPattern path.
            return new[] { new ActiveReport { Name = BaseShippingReportConst.SHIPPING,
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"Name\" /></Section></Report>", RecordSetPattern = "/ShippingReport/Customers/Customer" }, new ActiveReport { Name = BaseShippingReportConst.PACKING_SLIP,
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"WorkOrderNumber\" /></Section></Report>", RecordSetPattern = "/PackingSlipReport/Orders/Order" } };
        }
    }

    /// <summary>Shipping's work order shipping search and summary (ZALDETIA.SchedulerNET.Shipping, with its BaseShippingModule).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void TheShippingSearchListsTheFoundWorkOrdersAndPrintsTheirPackingSlipByClientAndQuote()
        {
            // 4002 is added before 4001 but has the larger client ID and quote. The summary list
            // and the packing slip therefore put the two orders differently.
            m_oData.ShippingOrders.Add(new WorkOrder { WorkOrderNumber = "4002 1of1", QuoteNumber = "880", ShippingIntegrationID = "C-9", ShippingState = "MN" });
            m_oData.ShippingOrders.Add(new WorkOrder { WorkOrderNumber = "4001 1of1", QuoteNumber = "870", ShippingIntegrationID = "C-2", ShippingState = "WI" });
            string listed = null, data = null;

            // The screen opens as a dialog, so OpenScreen returns null; each dialog shown
            // meanwhile comes to the callback, which answers it by its type.
            MessageBoxCloser.Answer(() => Assert.Null(m_oWindow.OpenScreen("Shipping/Work Order Shipping Search")), dialog =>
            {
                // In the chooser, item 1 is the packing slip. The viewer's data is read from the
                // one XML file named by a GUID beside the shipping assembly, and Single fails the
                // test if there is none or more than one.
                if (dialog is FormSearchShippingWO)
                    Find<Button>(dialog, "btnSearch").PerformClick();
                else if (dialog is FormWOShippingSummary)
                {
                    // Column 5 holds the ship state, so each entry reads like "4002 1of1 MN".
                    listed = string.Join(";", Find<ListView>(dialog, "lvWorkOrders").Items.Cast<ListViewItem>().Select(i => i.Text + " " + i.SubItems[5].Text));
                    ToolBar toolBar = Find<ToolBar>(dialog, "tbWorkOrders");
                    // Queued so it runs after this callback has returned and the summary is
                    // processing messages. It presses the third toolbar button, which here opens
                    // the report chooser, then closes the summary.
                    dialog.BeginInvoke((Action)(() =>
                    {
                        // ToolBar offers no public way to click one button, so its protected
                        // OnButtonClick is called by reflection to raise ButtonClick as a click
                        // would.
                        typeof(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(toolBar, new object[] { new ToolBarButtonClickEventArgs(toolBar.Buttons[2]) });
                        dialog.Close();
                    }));
                    // None rather than OK leaves the summary open for the queued action.
                    return DialogResult.None;
                }
                else if (dialog is FormSelectShippingReport)
                    Find<ListView>(dialog, "listView1").Items[1].Selected = true;
                else if (dialog is ReportViewer)
                    data = File.ReadAllText(Directory.GetFiles(Path.GetDirectoryName(typeof(BaseShippingSearch).Assembly.Location), "*.xml")
                        .Single(f => Guid.TryParse(Path.GetFileNameWithoutExtension(f), out Guid _)));
                return DialogResult.OK;
            });

            // Exactly one search ran, with the form's defaults: Received status, a two-date range
            // and no client or zone filter.
            Assert.Equal(new[] { "search Received Range 2 dates, clients None, zones None" }, m_oData.Writes);
            // The summary keeps the order in which the search returned the orders.
            Assert.Equal("4002 1of1 MN;4001 1of1 WI", listed);
            // In the packing slip, 4001 (client C-2, quote 870) comes before 4002 (client C-9,
            // quote 880).
            Assert.True(data.IndexOf("4001 1of1") < data.IndexOf("4002 1of1"));
        }

        [Fact]
        public void TheShippingReportListsTheFoundClientsByShipState()
        {
            // The WI client is added first and the MN client second, so the report's order by ship
            // state, MN before WI, differs from the added order.
            m_oData.ShippingOrders.Add(new WorkOrder { WorkOrderNumber = "4001 1of1", Quantity = 1, ShippingName = "Westby", ShippingIntegrationID = "C-1", ShippingState = "WI" });
            m_oData.ShippingOrders.Add(new WorkOrder { WorkOrderNumber = "4002 1of1", Quantity = 1, ShippingName = "Lakeside", ShippingIntegrationID = "C-9", ShippingState = "MN" });
            string data = null;

            MessageBoxCloser.Answer(() => m_oWindow.OpenScreen("Shipping/Work Order Shipping Search"), dialog =>
            {
                // Same path as the packing-slip test, except that the chooser's item 0, the
                // shipping report, is picked.
                if (dialog is FormSearchShippingWO)
                    Find<Button>(dialog, "btnSearch").PerformClick();
                else if (dialog is FormWOShippingSummary)
                {
                    ToolBar toolBar = Find<ToolBar>(dialog, "tbWorkOrders");
                    dialog.BeginInvoke((Action)(() =>
                    {
                        typeof(ToolBar).GetMethod("OnButtonClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(toolBar, new object[] { new ToolBarButtonClickEventArgs(toolBar.Buttons[2]) });
                        dialog.Close();
                    }));
                    return DialogResult.None;
                }
                else if (dialog is FormSelectShippingReport)
                    Find<ListView>(dialog, "listView1").Items[0].Selected = true;
                else if (dialog is ReportViewer)
                    data = File.ReadAllText(Directory.GetFiles(Path.GetDirectoryName(typeof(BaseShippingSearch).Assembly.Location), "*.xml")
                        .Single(f => Guid.TryParse(Path.GetFileNameWithoutExtension(f), out Guid _)));
                return DialogResult.OK;
            });

            // The MN client's name comes before the WI client's in the report data.
            Assert.True(data.IndexOf("Lakeside") < data.IndexOf("Westby"));
        }

        [Fact]
        public void AShipDateRangeEndingBeforeItStartsIsRefusedAndAShipDateAfterSearchesWithItsOneDate()
        {
            // Kept so that the closed search form can be disposed after the run.
            Form search = null;
            List<string> dialogs = MessageBoxCloser.Answer(() => m_oWindow.OpenScreen("Shipping/Work Order Shipping Search"), dialog =>
            {
                if (!(dialog is FormSearchShippingWO))
                    return DialogResult.OK;
                search = dialog;
                // Queued so both clicks run while the search form is showing; returning None keeps
                // it open through them.
                dialog.BeginInvoke((Action)(() =>
                {
                    // From tomorrow to today is a range that ends before it starts, so the first
                    // click only raises the range message and logs no search.
                    Find<DateTimePicker>(dialog, "dtPickerFrom").Value = DateTime.Today.AddDays(1);
                    Find<DateTimePicker>(dialog, "dtPickerTo").Value = DateTime.Today;
                    Find<Button>(dialog, "btnSearch").PerformClick();
                    // The index is the enum's value, so this relies on the combo box listing its
                    // items in ShipDateSearchTypes order; After searches with a single date.
                    Find<ComboBox>(dialog, "cbxShipDate").SelectedIndex = (int)ShipDateSearchTypes.After;
                    Find<Button>(dialog, "btnSearch").PerformClick();
                }));
                return DialogResult.None;
            });

            search.Dispose();
            Assert.Contains("Invalid range of date, please enter a valid date range!", dialogs);
            // Only the second click searched, still with Received status but with one date.
            Assert.Equal(new[] { "search Received After 1 dates, clients None, zones None" }, m_oData.Writes);
        }

        [Fact]
        public void AShippingSearchTakingInClientsIsRefusedUntilAClientIsPicked()
        {
            Form search = null;
            List<string> dialogs = MessageBoxCloser.Answer(() => m_oWindow.OpenScreen("Shipping/Work Order Shipping Search"), dialog =>
            {
                if (!(dialog is FormSearchShippingWO))
                    return DialogResult.OK;
                search = dialog;
                dialog.BeginInvoke((Action)(() =>
                {
                    // Include with no client selected is refused with a message. After the first
                    // listed client is selected, the second click searches.
                    Find<ComboBox>(dialog, "cbxClients").SelectedIndex = (int)BasicSearchTypes.Include;
                    Find<Button>(dialog, "btnSearch").PerformClick();
                    Find<ListView>(dialog, "lvClients").Items[0].Selected = true;
                    Find<Button>(dialog, "btnSearch").PerformClick();
                }));
                return DialogResult.None;
            });

            // The closed dialog is disposed here: left to the finalizer, Mono lays its owner out after GDI+ has gone.
            search.Dispose();
            Assert.Contains("Need to select one or more customers!", dialogs);
            // One search ran, on the default two-date range, with clients set to Include.
            Assert.Equal(new[] { "search Received Range 2 dates, clients Include, zones None" }, m_oData.Writes);
        }

        [Fact]
        public void AnEtaEditedInTheDropEtaGridKeepsItsTimeOfDay()
        {
            Control screen = m_oWindow.OpenScreen("Shipping/Drop ETA");
            DataGridView grid = Find<DataGridView>(screen, "dgvETA");
            // The table is shaped like the grid. It has one column per grid column's
            // DataPropertyName, DateTime for the ETA column and string for the rest, plus the
            // integer drop number. Two grid columns bound to one name would make Columns.Add
            // throw.
            DataTable rows = new DataTable();
            foreach (DataGridViewColumn column in grid.Columns)
                rows.Columns.Add(column.DataPropertyName, column.Name == "colWOGShippingETA" ? typeof(DateTime) : typeof(string));
            rows.Columns.Add("WOGDropNumberInt", typeof(int));
            // One empty row to edit.
            rows.Rows.Add(rows.NewRow());
            // As the screen's search leaves its rows.
            screen.GetType().GetField("m_oDataPerWOG", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(screen, rows);
            grid.DataSource = rows;
            // Tomorrow at 14:30, a time of day that the edit must keep rather than cut to
            // midnight.
            DateTime eta = DateTime.Today.AddDays(1).AddHours(14).AddMinutes(30);

            grid.CurrentCell = grid.Rows[0].Cells["colWOGShippingETA"];
            // The grid edits a cell as it is entered.
            Assert.True(grid.IsCurrentCellInEditMode);
            ((DateTimePicker)grid.EditingControl).Value = eta;
            // True once the edited value has been committed to the bound row.
            Assert.True(grid.EndEdit());

            // The stored value equals the full date and time, 14:30 included.
            Assert.Equal(eta, rows.Rows[0]["WOGShippingETA"]);
        }

        [Fact]
        public void TheDropEtaScreenOpensOnTodaysRangeAndItsRefreshFailsWithoutTheSchedulerDatabase()
        {
            Control screen = m_oWindow.OpenScreen("Shipping/Drop ETA");

            Assert.IsType<ZALDETIA.SchedulerNET.ShippingRevised.DropETAControl>(screen);
            Assert.Equal(DateTime.Today, Find<DateTimePicker>(screen, "dtpFrom").Value);
            // The range opens as the whole of today, from midnight up to 23:59:59, one second
            // before the next midnight.
            Assert.Equal(DateTime.Today.AddDays(1).AddSeconds(-1), Find<DateTimePicker>(screen, "dtpTo").Value);
            // Refresh throws InvalidOperationException when there is no scheduler database to
            // reach.
            Assert.Throws<InvalidOperationException>(() => Find<ToolStrip>(screen, "toolStrip1").Items["btnRefresh"].PerformClick());
        }
    }
}
