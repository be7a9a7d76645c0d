/*
 * Checks the status report's advanced control and its report form. The control's status list holds
 * each status once and hands back the values of the chosen ones. The form searches by creation
 * date against a data access that filters on the dates it is given. Controls are found by name
 * with Single, which throws unless exactly one matches.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Scheduling;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class StatusReportTests
    {
        [Fact]
        public void TheAdvancedStatusReportSearchesTheChosenWorkOrderStatusesByTheirValues()
        {
            using (StatusReportAdvancedControl control = new StatusReportAdvancedControl())
            {
                ((ComboBox)control.Controls.Find("comboBoxType", true).Single()).SelectedIndex = (int)SearchType.WorkOrder;
                ListBox statuses = (ListBox)control.Controls.Find("listStatus", true).Single();
                // Items are found by their display text, and both are selected; both stay chosen
                // only if the list allows more than one selection.
                statuses.SetSelected(statuses.Items.IndexOf("Scheduled"), true);
                statuses.SetSelected(statuses.Items.IndexOf("Hold"), true);

                // SelectedStatuses is expected to return the enum values as ints, in list order,
                // not display texts or item indexes.
                Assert.Equal(new[] { (int)ScheduledStatus.Scheduled, (int)ScheduledStatus.Hold }, control.SelectedStatuses);
            }
        }

        [Fact]
        public void TheAdvancedStatusReportListsEachStatusOnce()
        {
            using (StatusReportAdvancedControl control = new StatusReportAdvancedControl())
            {
                ComboBox type = (ComboBox)control.Controls.Find("comboBoxType", true).Single();
                ListBox statuses = (ListBox)control.Controls.Find("listStatus", true).Single();
                type.SelectedIndex = (int)SearchType.WorkOrder;
                // Enum.GetValues repeats a value once per name that shares it, and Distinct folds
                // those repeats. So the list is expected to hold one item per value, and switching
                // to SalesOrder refills it with the quote statuses.
                Assert.Equal(Enum.GetValues(typeof(ScheduledStatus)).Cast<ScheduledStatus>().Distinct().Count(), statuses.Items.Count);
                type.SelectedIndex = (int)SearchType.SalesOrder;
                Assert.Equal(Enum.GetValues(typeof(TormeVex.Quotation.QuoteStatus)).Cast<TormeVex.Quotation.QuoteStatus>().Distinct().Count(), statuses.Items.Count);
            }
        }

        /// <summary>The server's procedures take a range of times, as the shipping module's drop ETA hands GetDropETAPerWOG a day from 00:00:00 to 23:59:59.</summary>
        private class OrdersByCreation : RecordingDataAccess
        {
            /// <summary>
            /// Created falls at 14:00 on 30 April, the last day of the range the test searches.
            /// </summary>
            public static readonly DateTime Created = new DateTime(2026, 4, 30, 14, 0, 0);

            protected override DataTable Query(string procedure, params object[] parameters)
            {
                // Every plain query returns the same single client, whatever its procedure, so the
                // client list has exactly one item.
                DataTable clients = new DataTable();
                clients.Columns.Add("ClientID", typeof(Guid));
                clients.Columns.Add("ClientName");
                clients.Rows.Add(Guid.NewGuid(), "Harbor Homes");
                return clients;
            }

            protected override DataSet QuerySet(string procedure, params object[] parameters)
            {
                DataTable orders = new DataTable();
                foreach (string column in new[] { "workorder", "QuoteNumber", "MasterNumber", "Linenumber", "ShipDate", "ProjectName", "QuoteName", "Quantity", "QTYShipped", "DescriptionComp" })
                    orders.Columns.Add(column, typeof(object));
                // Parameters come as name/value pairs, so each date follows its name. The end
                // picker is set to 30 April, so the order at 14:00 is found only if the end handed
                // in reaches past the start of that day, for example 23:59:59.
                DateTime start = (DateTime)parameters[Array.IndexOf(parameters, "@CreationStart") + 1], end = (DateTime)parameters[Array.IndexOf(parameters, "@CreationEnd") + 1];
                if (start <= Created && Created <= end)
                    orders.Rows.Add("3001 1of1");
                DataSet set = new DataSet();
                set.Tables.Add(orders);
                return set;
            }
        }

        [Fact]
        public void TheStatusReportFindsAnOrderCreatedOnTheLastDayOfItsRange()
        {
            OrdersByCreation data = new OrdersByCreation();
            data.Initialize("", "", "", Guid.Empty, RecordingDataAccess.Configured("").SchedulerConfiguration, null, "");
            using (FormStatusReport report = new FormStatusReport(data, null))
            {
                report.Show();
                ((DateTimePicker)report.Controls.Find("dateCreationStart", true).Single()).Value = new DateTime(2026, 4, 1);
                ((DateTimePicker)report.Controls.Find("dateCreationEnd", true).Single()).Value = new DateTime(2026, 4, 30);
                ((ListView)report.Controls.Find("listViewClients", true).Single()).Items[0].Checked = true;
                ((Button)report.Controls.Find("btnSearch", true).Single()).PerformClick();

                // One result, named by its workorder column value, shows that the range's last day
                // was included.
                Assert.Equal("3001 1of1", ((ListView)report.Controls.Find("listViewResults", true).Single()).Items.Cast<ListViewItem>().Single().Text);
            }
        }
    }
}
