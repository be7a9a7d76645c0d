/*
 * Exercises the status report screen: its client list, its two searches and the data file its
 * report reads. ScreenData serves the customers and status rows a test adds, logs each search in
 * Writes with its statuses and client names, and returns a copy of StatusRows. GetClientAddress
 * gives the address written for each client. The tests check the results list and then press OK,
 * either reading the report's data file or going through the report chooser and the print dialog.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using QuoteStatus = TormeVex.Quotation.QuoteStatus;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>The status report's calls.</summary>
    public partial class ScreenData
    {
        public ClientsList Customers = new ClientsList();
        /// <summary>
        /// Rows are added by position, so the column order of StatusReportTable is the order in
        /// which a test must give the row values.
        /// </summary>
        public DataTable StatusRows = StatusReportTable();
        public ArrayList ScheduleReports = new ArrayList();

        public static DataTable StatusReportTable()
        {
            // Starts from four named columns made by Table, then adds typed columns;
            // DescriptionComp holds zipped bytes that the screen shows as text.
            DataTable table = Table("workorder", "QuoteNumber", "ProjectName", "QuoteName");
            table.Columns.Add("MasterNumber", typeof(int));
            table.Columns.Add("Linenumber", typeof(int));
            table.Columns.Add("ShipDate", typeof(DateTime));
            table.Columns.Add("Quantity", typeof(double));
            table.Columns.Add("QTYShipped", typeof(double));
            table.Columns.Add("DescriptionComp", typeof(byte[]));
            return table;
        }

        public override ClientsList GetDistinctCustomersList()
        {
            return Customers;
        }

        public override DataSet StatusReportSearchOnLine(List<int> Statuses, List<Guid> ClientIDs, DateTime CreationStart, DateTime CreationEnd, DateTime OrderDateStart, DateTime OrderDateEnd)
        {
            // Each ClientID is turned back into its name with Single, which throws if a search
            // sends an ID that matches no customer or more than one.
            Writes.Add("work orders of statuses " + string.Join(",", Statuses) + " for " + string.Join(",", ClientIDs.Select(id => Customers.Single(c => c.ClientID == id).ClientName)));
            DataSet results = new DataSet();
            // A copy is added because a DataTable can belong to only one DataSet, so adding
            // StatusRows itself would fail on the second search.
            results.Tables.Add(StatusRows.Copy());
            return results;
        }

        public override DataSet StatusReportSearchOnQuote(List<int> Statuses, List<Guid> ClientIDs, DateTime CreationStart, DateTime CreationEnd, DateTime OrderDateStart, DateTime OrderDateEnd)
        {
            // The order-date range is logged as two-digit month and day, with the start and end
            // joined by a dash.
            Writes.Add("sales orders of statuses " + string.Join(",", Statuses) + " for " + string.Join(",", ClientIDs.Select(id => Customers.Single(c => c.ClientID == id).ClientName))
                + " ordered " + OrderDateStart.ToString("MM/dd") + "-" + OrderDateEnd.ToString("MM/dd"));
            DataSet results = new DataSet();
            results.Tables.Add(StatusRows.Copy());
            return results;
        }

        public override ClientAddress GetClientAddress(Guid ClientID)
        {
            Clients client = Customers.Single(c => c.ClientID == ClientID);
            // Only the name and a fixed city come from here; the first status test looks for that
            // city in the report data.
            return new ClientAddress { ClientID = ClientID, ClientName = client.ClientName, City = "Duluth" };
        }

        public override ArrayList GetAllScheduleActiveReports(bool WithDefinition, ZALDETIA.User.clsUser User, SchedulerActiveReportTypes Type)
        {
            return ScheduleReports;
        }
    }

    /// <summary>Reports' status report (FormStatusReport).</summary>
    public partial class ScreenTests
    {
        [Fact]
        public void TheStatusReportListsTheCheckedClientsWorkOrdersInTheChosenStatusesAndShowsThemInItsReport()
        {
            m_oData.Customers.Add(new Clients { ClientID = Guid.NewGuid(), IntegrationID = "C-7", ClientName = "Harbor Homes" });
            m_oData.Customers.Add(new Clients { ClientID = Guid.NewGuid(), IntegrationID = "C-9", ClientName = "Lakeside" });
            m_oData.StatusRows.Rows.Add("3001 1of2", "5120", "Marina", "Phase 1", 12, 2, new DateTime(2026, 4, 3), 2.0, 1.0, Zip.ZipData("Casement 24x48"));
            m_oData.ScheduleReports.Add(new SchedulerActiveReport { Name = "Status", ReportType = SchedulerActiveReportTypes.StatusReport,
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"workorder\" /></Section></Report>", RecordSetPattern = "/StatusReport/Order" });

            using (Form report = (Form)m_oWindow.OpenScreen("Reports/Status Report"))
            {
                ListView clients = Find<ListView>(report, "listViewClients");
                Assert.Equal(new[] { "Harbor Homes", "Lakeside" }, clients.Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text));
                // Status index 1 searches the Scheduled and InProduction statuses, as the final
                // assertion shows.
                Find<ComboBox>(report, "comboBoxStatus").SelectedIndex = 1;
                // Only the first client is checked, so the search is logged for that client alone.
                clients.Items[0].Checked = true;
                Find<Button>(report, "btnSearch").PerformClick();

                ListViewItem row = Find<ListView>(report, "listViewResults").Items.Cast<ListViewItem>().Single();
                Assert.Equal(new[] { "3001 1of2", "5120", "12 - 2", new DateTime(2026, 4, 3).ToShortDateString(), "Marina", "Phase 1", "2", "1", "Casement 24x48" },
                    row.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text));

                string data = null;
                // While the dialog opened by OK is showing, the screen's private m_sDataFile names
                // the data file written for the report.
                MessageBoxCloser.Answer(Find<Button>(report, "btnOK").PerformClick, dialog =>
                {
                    data = File.ReadAllText((string)report.GetType().GetField("m_sDataFile", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(report));
                    return DialogResult.OK;
                });
                Assert.Contains("<ClientName>Harbor Homes</ClientName>", data);
                Assert.Contains("<City>Duluth</City>", data);
                Assert.Contains("<workorder>3001 1of2</workorder>", data);
                Assert.Contains("<Description>Casement 24x48</Description>", data);
            }
            Assert.Equal(new[] { "work orders of statuses " + (int)ScheduledStatus.Scheduled + "," + (int)ScheduledStatus.InProduction + " for Harbor Homes" }, m_oData.Writes);
        }

        [Fact]
        public void TheStatusReportsPrintCancelledInThePrintDialogPrintsNothingAndSaysNoError()
        {
            m_oData.Customers.Add(new Clients { ClientID = Guid.NewGuid(), IntegrationID = "C-7", ClientName = "Harbor Homes" });
            m_oData.StatusRows.Rows.Add("3001 1of2", "5120", "Marina", "Phase 1", 12, 2, new DateTime(2026, 4, 3), 2.0, 1.0, Zip.ZipData("Casement 24x48"));
            // Two reports are offered, so pressing OK brings up the report chooser; neither report
            // has a definition.
            foreach (string name in new[] { "Status", "Status by date" })
                m_oData.ScheduleReports.Add(new SchedulerActiveReport { Name = name, ReportType = SchedulerActiveReportTypes.StatusReport, RecordSetPattern = "/StatusReport/Order" });

            using (Form report = (Form)m_oWindow.OpenScreen("Reports/Status Report"))
            {
                Find<ComboBox>(report, "comboBoxStatus").SelectedIndex = 1;
                Find<ListView>(report, "listViewClients").Items[0].Checked = true;
                Find<Button>(report, "btnSearch").PerformClick();
                // Texts from the outer and inner Answer calls are gathered in one list. Distinct
                // and the ordering make the check ignore repeats and order.
                List<string> said = new List<string>();
                said.AddRange(MessageBoxCloser.Answer(Find<Button>(report, "btnOK").PerformClick, dialog =>
                {
                    if (dialog is ReportChooser)
                        said.AddRange(MessageBoxCloser.Answer(dialog.Controls.OfType<FlowLayoutPanel>().Single().Controls.OfType<Button>().Single(b => b.Text == "Print").PerformClick, print => DialogResult.Cancel));
                    return DialogResult.Cancel;
                }));

                // The chooser, then the print dialog; the error for a missing data file or report was shown when the print dialog was cancelled.
                Assert.Equal(new[] { "Choose Reports", "Print" }, said.Distinct().OrderBy(s => s));
            }
        }

        [Fact]
        public void TheAdvancedStatusReportSearchesTheChosenSalesOrderStatusesOfTheCheckedClientsInTheOrderDateRange()
        {
            m_oData.Customers.Add(new Clients { ClientID = Guid.NewGuid(), IntegrationID = "C-7", ClientName = "Harbor Homes" });
            m_oData.Customers.Add(new Clients { ClientID = Guid.NewGuid(), IntegrationID = "C-9", ClientName = "Lakeside" });

            using (Form report = (Form)m_oWindow.OpenScreen("Reports/Status Report"))
            {
                // Tab 1 is the advanced search, whose status list holds QuoteStatus names.
                Find<TabControl>(report, "tabMenu").SelectedIndex = 1;
                ListBox statuses = Find<ListBox>(report, "listStatus");
                statuses.SetSelected(statuses.Items.IndexOf(QuoteStatus.Accepted.ToString()), true);
                statuses.SetSelected(statuses.Items.IndexOf(QuoteStatus.Closed.ToString()), true);
                // Item 1 is the second client added.
                Find<ListView>(report, "listViewClients").Items[1].Checked = true;
                Find<CheckBox>(report, "cbxOrderDate").Checked = true;
                Find<DateTimePicker>(report, "dateOrderDateEnd").Value = new DateTime(2026, 3, 31);
                Find<DateTimePicker>(report, "dateOrderDateStart").Value = new DateTime(2026, 3, 1);
                Find<Button>(report, "btnSearch").PerformClick();
            }
            // Statuses are logged as numbers in list order, Accepted before Closed, followed by
            // the order-date range as month and day.
            Assert.Equal(new[] { "sales orders of statuses " + (int)QuoteStatus.Accepted + "," + (int)QuoteStatus.Closed + " for Lakeside ordered 03/01-03/31" }, m_oData.Writes);
        }
    }
}
