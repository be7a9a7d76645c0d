/*
 * Tests the invoice printing window and InvoiceReportingLogic. InvoiceSearch records each status
 * searched and returns the invoices a test adds, with an empty client table. NoSubreports reports
 * no subreports. The form tests check the status list, the first search, the address shown for
 * each method and that an invoice without an address cannot be ticked. The logic tests write an
 * invoice's XML to a temp file, run FaxReportsWithoutCreatingData, fill in and send the address
 * dialog through MessageBoxCloser.Answer, then inspect the queued item or the address offered.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Moq;
using TormeVex;
using ZALDETIA.IDataAccess;
using ZALDETIA.SchedulerNET.Invoicing;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    public class PrintInvoicesRuleTests
    {
        private class InvoiceSearch : RecordingDataAccess
        {
            public List<string> Searches = new List<string>();
            public List<InvoiceInfo> Invoices = new List<InvoiceInfo>();

            /// <summary>
            /// The table has the client columns but no rows, so the window loads with no clients.
            /// </summary>
            public override DataSet GetClients()
            {
                DataSet set = new DataSet();
                DataTable clients = set.Tables.Add();
                clients.Columns.Add("ClientID");
                clients.Columns.Add("ClientName");
                clients.Columns.Add("IntegrationID");
                return set;
            }

            /// <summary>
            /// Every criterion but the status is ignored, and each search returns the same list.
            /// </summary>
            public override List<InvoiceInfo> GetInvoiceInfos(PrintInfoStatus Status, string InvoiceNumber, string SONumber, string QuoteType, string ClientName,
                string ClientNumber, bool IsFax, DateTime From, DateTime To)
            {
                Searches.Add(Status.ToString());
                return Invoices;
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

                // Each status appears once, in this order.
                Assert.Equal(new[] { "All", "Printed", "NotPrinted", "PrintedCreditInvoice", "NotPrintedCreditInvoice" }, types.Items.Cast<object>().Select(i => i.ToString()));
                Assert.Equal("NotPrinted", types.SelectedItem.ToString());
                // The last search made uses the status selected by default.
                Assert.Equal("NotPrinted", data.Searches.Last());
            }
        }

        [Fact]
        public void AnInvoiceIsSentToTheAddressOfTheMethodTheClientSetUpStores()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            InvoiceSearch data = new InvoiceSearch();
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, null, "");
            // The client set-up saves the method as its FaxEmailMethods number.
            data.Invoices.Add(new InvoiceInfo { InvoiceNumber = "1001", InvoiceMethod = (int)TormeVex.FaxEmailMethods.Email, Email = "bills@example.com", Fax = "555-0100" });
            // The method decides which address is shown: invoice 1001 shows its email and 1002 its
            // fax number, though each also has the other field set.
            data.Invoices.Add(new InvoiceInfo { InvoiceNumber = "1002", InvoiceMethod = (int)TormeVex.FaxEmailMethods.Fax, Email = "", Fax = "555-0101" });

            using (formPrintInvoices form = new formPrintInvoices(null, null, null, true))
            {
                form.Initialize(data);
                ListView invoices = (ListView)form.Controls.Find("lvInvoices", true)[0];

                Assert.Equal(new[] { "bills@example.com", "555-0101" }, invoices.Items.Cast<ListViewItem>().Select(i => i.SubItems[1].Text));
            }
        }

        [Fact]
        public void AnInvoiceWithNoAddressCannotBeTickedForSending()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            InvoiceSearch data = new InvoiceSearch();
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, null, "");
            data.Invoices.Add(new InvoiceInfo { InvoiceNumber = "1001", InvoiceMethod = (int)TormeVex.FaxEmailMethods.Email, Email = "", Fax = "" });

            using (formPrintInvoices form = new formPrintInvoices(null, null, null, true))
            {
                form.Initialize(data);
                ListView invoices = (ListView)form.Controls.Find("lvInvoices", true)[0];
                // Ticking the row raises the list's check event; the window is expected to undo
                // the tick, because the row's email address is empty.
                invoices.Items[0].Checked = true;

                Assert.False(invoices.Items[0].Checked);
                Assert.Empty(invoices.CheckedItems);
            }
        }
    
        private class NoSubreports : RecordingDataAccess
        {
            /// <summary>
            /// An empty list means the invoice report has no subreports to load.
            /// </summary>
            public override ArrayList GetAllActiveReportsForReportTypeAndAllSubreports(SchedulerActiveReportTypes Type) { return new ArrayList(); }
        }

        [Fact]
        public void AnInvoiceTheClientTakesByEmailIsQueuedToTheAddressTypedAsItsEmail()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            NoSubreports data = new NoSubreports();
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, null, "");
            Mock<ARemoteDataAccessSQL> server = new Mock<ARemoteDataAccessSQL>();
            FaxQueueData queued = null;
            // The callback captures the FaxQueueData passed to SaveFaxQueueData, for the
            // assertions at the end.
            server.Setup(s => s.SaveFaxQueueData(It.IsAny<FaxQueueData>())).Callback<FaxQueueData>(f => queued = f);
            ZALDETIA.ApplicationObject.clsApplicationObject app = new ZALDETIA.ApplicationObject.clsApplicationObject { User = new ZALDETIA.User.clsUser(), RemoteDataAccessSQL = server.Object };
            TormeVex.Invoicing.Invoice invoice = new TormeVex.Invoicing.Invoice { InvoiceID = Guid.NewGuid(), InvoiceNumber = "1001", InvoiceMethod = (int)FaxEmailMethods.Email };
            string file = Path.GetTempFileName();
            // The invoice's generated XML is the report's data source; RecordSetPattern /Invoice
            // selects its root element.
            File.WriteAllText(file, invoice.GenerateXML());
            InvoiceReportingLogic logic = new InvoiceReportingLogic(new ArrayList(), true, data.SchedulerConfiguration, null, app, invoice, data);
            logic.AddDataSourcePath(file);

            // A one-field report bound to InvoiceNumber is enough to run the send path.
            MessageBoxCloser.Answer(() => logic.FaxReportsWithoutCreatingData(new ArrayList { new TormeVex.ActiveReport { Name = "Invoice", RecordSetPattern = "/Invoice",
                Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"InvoiceNumber\" /></Section></Report>" } }), dialog =>
            {
                // The first text box in the dialog is the address field; the typed address
                // replaces whatever was offered.
                dialog.Controls.OfType<TextBox>().First().Text = "bills@example.com";
                dialog.Controls.OfType<Button>().Single(b => b.Text == "Send").PerformClick();
                return DialogResult.OK;
            });
            File.Delete(file);

            // The typed address is used as the email, no fax number is set, and the queued item
            // points back to the invoice by its ID.
            Assert.Equal("bills@example.com", queued.Email);
            Assert.Null(queued.FaxNumber);
            Assert.Equal(invoice.InvoiceID, queued.ParentID);
        }

        [Fact]
        public void TheNextInvoicesFaxFormOffersNotTheAddressTypedForTheLastInvoice()
        {
            RecordingDataAccess config = RecordingDataAccess.Configured("");
            NoSubreports data = new NoSubreports();
            data.Initialize("", "", "", Guid.Empty, config.SchedulerConfiguration, null, "");
            ZALDETIA.ApplicationObject.clsApplicationObject app = new ZALDETIA.ApplicationObject.clsApplicationObject { User = new ZALDETIA.User.clsUser(), RemoteDataAccessSQL = new Mock<ARemoteDataAccessSQL>().Object };
            List<string> offered = new List<string>();
            // Each invoice gets a fresh InvoiceReportingLogic, while the application object and
            // data access are shared.
            foreach (string number in new[] { "1001", "1002" })
            {
                TormeVex.Invoicing.Invoice invoice = new TormeVex.Invoicing.Invoice { InvoiceID = Guid.NewGuid(), InvoiceNumber = number, InvoiceMethod = (int)FaxEmailMethods.Email };
                string file = Path.GetTempFileName();
                File.WriteAllText(file, invoice.GenerateXML());
                InvoiceReportingLogic logic = new InvoiceReportingLogic(new ArrayList(), true, data.SchedulerConfiguration, null, app, invoice, data);
                logic.AddDataSourcePath(file);
                MessageBoxCloser.Answer(() => logic.FaxReportsWithoutCreatingData(new ArrayList { new TormeVex.ActiveReport { Name = "Invoice", RecordSetPattern = "/Invoice",
                    Definition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"InvoiceNumber\" /></Section></Report>" } }), dialog =>
                {
                    // Records the address offered before anything is typed.
                    offered.Add(dialog.Controls.OfType<TextBox>().First().Text);
                    dialog.Controls.OfType<TextBox>().First().Text = "bills" + number + "@example.com";
                    dialog.Controls.OfType<Button>().Single(b => b.Text == "Send").PerformClick();
                    return DialogResult.OK;
                });
                File.Delete(file);
            }

            Assert.Equal("", offered[1]);
        }
    }
}
