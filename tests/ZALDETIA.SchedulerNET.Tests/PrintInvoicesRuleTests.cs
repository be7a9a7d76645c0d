using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET.Invoicing;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class PrintInvoicesRuleTests
    {
        private class InvoiceSearch : RecordingDataAccess
        {
            public List<string> Searches = new List<string>();

            public override DataSet GetClients()
            {
                DataSet set = new DataSet();
                DataTable clients = set.Tables.Add();
                clients.Columns.Add("ClientID");
                clients.Columns.Add("ClientName");
                clients.Columns.Add("IntegrationID");
                return set;
            }

            public override List<InvoiceInfo> GetInvoiceInfos(PrintInfoStatus Status, string InvoiceNumber, string SONumber, string QuoteType, string ClientName,
                string ClientNumber, bool IsFax, DateTime From, DateTime To)
            {
                Searches.Add(Status.ToString());
                return new List<InvoiceInfo>();
            }
        }

        [Fact]
        public void ThePrintInvoicesWindowListsEachInvoiceStatusOnceAndSearchesTheUnprintedFirst()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            InvoiceSearch data = new InvoiceSearch();
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, null, "");

            using (formPrintInvoices form = new formPrintInvoices(null, null, null, false))
            {
                form.Initialize(data);
                ComboBox types = (ComboBox)form.Controls.Find("cboInvoiceType", true)[0];

                Assert.Equal(new[] { "All", "Printed", "NotPrinted", "PrintedCreditInvoice", "NotPrintedCreditInvoice" }, types.Items.Cast<object>().Select(i => i.ToString()));
                Assert.Equal("NotPrinted", types.SelectedItem.ToString());
                Assert.Equal("NotPrinted", data.Searches.Last());
            }
        }
    }
}
