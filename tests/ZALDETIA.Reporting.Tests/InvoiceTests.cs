/*
 * Tests for the Invoice report viewer. They cover report display and its failure dialogs, the
 * menus and tablet layout that Initialize sets from configuration, the tablet PDF exports, and the
 * email, special order contract and external application buttons. Most tests build an app object
 * and Points through Fixture, show the quote report, and press a viewer tool inside
 * Fixture.ClosingDialogs. They then check the recorded programming point calls and the dialog
 * texts. The contract tests vary who answers the lock check: an HTTP SOAP listener for an external
 * user, or an overridden SQL data access for a manufacturer.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Threading;
using System.Windows.Forms;
using TormeVex;
using Xunit;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IReportInterface;

namespace ZALDETIA.Reporting.Tests
{
    public class InvoiceTests
    {
        private static DataDynamics.ActiveReports.Viewer.Viewer Viewer(Invoice invoice)
        {
            // The viewer is expected to be the first child of pnlReport; the cast fails otherwise.
            return (DataDynamics.ActiveReports.Viewer.Viewer)Fixture.Find<Panel>(invoice, "pnlReport").Controls[0];
        }

        [Fact]
        public void DisplayReport_RunsTheReportWithItsSubreportIntoTheViewer()
        {
            using (Invoice invoice = Fixture.Show(Fixture.AppObject(""), new Points()))
            {
                // Each page line joins the values with two spaces: the header line "Quote  Q-1",
                // then one line per Line element in data order.
                Assert.Equal(new[] { "Quote  Q-1", "Window  2", "Door  1" }, Fixture.Find<TextBox>(Viewer(invoice), "pages").Lines);
                Assert.True(invoice.ReportViewed);
                Assert.Equal("Quote report", invoice.Text);
            }
        }

        [Fact]
        public void DisplayReport_ExpressionFails_ShowsWhyAndClearsTheDataPath()
        {
            using (Invoice invoice = new Invoice())
            {
                bool bShown = true;
                // "/Quote/[" is not a valid path. The test expects one dialog, a false return,
                // DataPath reset to "" and ReportViewed left false.
                List<string> dialogs = Fixture.ClosingDialogs(() => bShown = invoice.DisplayReport(Fixture.WriteData(), "Bad", "<Report><Section><TextBox DataField=\"/Quote/[\" /></Section></Report>",
                    "", new ActiveReportList(), ActiveReportLayoutType.ActiveReportsNine, new List<ScriptReference>()));
                Assert.False(bShown);
                Assert.Single(dialogs);
                Assert.Equal("", invoice.DataPath);
                Assert.False(invoice.ReportViewed);
            }
        }

        [Fact]
        public void DisplayReport_DataFileMissing_ShowsTheErrorAndReportsNothingShown()
        {
            using (Invoice invoice = new Invoice())
            {
                bool bShown = true;
                // A new GUID name in the temp folder, so the data file never exists.
                List<string> dialogs = Fixture.ClosingDialogs(() => bShown = invoice.DisplayReport(Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml"), "Missing", Fixture.Definition,
                    "", Fixture.AllReports(), ActiveReportLayoutType.ActiveReportsTwo, new List<ScriptReference>()));
                Assert.False(bShown);
                Assert.Single(dialogs);
            }
        }

        [Fact]
        public void DisplayReport_RunLongerThanTheActiveReportsTimeoutInMilliseconds_ShowsTheTimeout()
        {
            // The data comes through a pipe whose writer is 1.5 s late: a 300 (ms) timeout ends the run.
            string sPipe = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            // mkfifo makes a named pipe. Opening it to read blocks until a writer opens it, so the
            // run waits on the delayed writer.
            System.Diagnostics.Process.Start("mkfifo", sPipe).WaitForExit();
            // The writer is another process: Mono checks file sharing within a process once both ends' opens
            // of the pipe return, so an in-process writer now and then lost that check to the reader.
            System.Diagnostics.Process writer = System.Diagnostics.Process.Start(new System.Diagnostics.ProcessStartInfo("sh", "-c 'sleep 1.5; cat > \"$0\"' " + sPipe) { UseShellExecute = false, RedirectStandardInput = true });
            writer.StandardInput.Write(Fixture.Data);
            // Closing standard input gives cat end of file, so the writer exits once the data is
            // sent.
            writer.StandardInput.Close();
            using (Invoice invoice = new Invoice())
            {
                // 300 ms is well under the writer's 1500 ms delay.
                invoice.Initialize(Fixture.AppObject("ActiveReportsTimeout=\"300\""), Fixture.Quote(), new Points());
                bool bShown = true;
                List<string> dialogs = Fixture.ClosingDialogs(() => bShown = invoice.DisplayReport(sPipe, "Late", "<Report><Section><TextBox DataField=\"/Quote/Number\" /></Section></Report>",
                    "", new ActiveReportList(), ActiveReportLayoutType.ActiveReportsTwo, new List<ScriptReference>()));
                // The writer must finish within 10 s, before the pipe is deleted.
                Assert.True(writer.WaitForExit(10000));
                Assert.False(bShown);
                // The dialog has to name the configured timeout in milliseconds.
                Assert.Contains("300 ms", Assert.Single(dialogs));
            }
            File.Delete(sPipe);
        }

        [Fact]
        public void Initialize_ShowsTheExportsTheConfigurationAllows_AndEmailForTheQueue()
        {
            using (Invoice invoice = new Invoice())
            {
                invoice.Initialize(Fixture.AppObject("AllowPdfExportForReports=\"True\" AllowTiffExportForReports=\"True\" UseEmailQueueForReports=\"True\""), Fixture.Quote(), new Points());
                MenuItem file = invoice.Menu.MenuItems[0];
                // With only PDF and TIFF export allowed, the first two of the export submenu's
                // four entries are expected visible and the last two hidden.
                Assert.Equal(new[] { true, true, false, false }, file.MenuItems[0].MenuItems.Cast<MenuItem>().Select(m => m.Visible));
                Assert.True(file.MenuItems[1].Visible);
                // With the email queue setting on, the second File item is shown with the caption
                // "&Email"; the ampersand marks the access key.
                Assert.Equal("&Email", file.MenuItems[1].Text);
            }
        }

        [Fact]
        public void Initialize_InTabletMode_ReplacesTheMenuAndBlocksSigningReadOnlyQuotes()
        {
            // Both flags are set before Initialize, which is expected to build the tablet layout
            // from them.
            using (Invoice invoice = new Invoice { InTabletMode = true, QuoteIsReadOnly = true })
            {
                invoice.Initialize(Fixture.AppObject(""), Fixture.Quote(), new Points());
                invoice.Show();
                Assert.Empty(invoice.Menu.MenuItems);
                Assert.True(Fixture.Find<Panel>(invoice, "pnlTablet").Visible);
                Assert.False(Fixture.Find<Button>(invoice, "btnTabletSign").Enabled);
                Assert.Equal(FormBorderStyle.None, invoice.FormBorderStyle);
            }
        }

        [Fact]
        public void TabletEmail_WritesThePdfToLocalReportsAndCloses()
        {
            // Not wrapped in using, because the email button is expected to dispose the form.
            Invoice invoice = Fixture.Show(Fixture.AppObject(""), new Points(), true);
            Fixture.Find<Button>(invoice, "btnTabletEmail").PerformClick();
            Assert.True(invoice.IsDisposed);
            Assert.Equal(TabletReportViewerAction.Email, invoice.TabletModeAction);
            Assert.Equal("localreports", Path.GetFileName(Path.GetDirectoryName(invoice.PDFLocation)));
            // The name joins the quotation name and quote number with an underscore, and the colon
            // becomes an underscore: "Smith: kitchen" and "Q-1" give "Smith_ kitchen_Q-1.pdf".
            Assert.Equal("Smith_ kitchen_Q-1.pdf", Path.GetFileName(invoice.PDFLocation));
            string pdf = File.ReadAllText(invoice.PDFLocation);
            Assert.StartsWith("%PDF-1.4", pdf);
            // Tj is the PDF text operator, so the detail line's text appears in the file as
            // written.
            Assert.Contains("(Window  2) Tj", pdf);
            File.Delete(invoice.PDFLocation);
        }

        [Fact]
        public void OpenedForSigning_CancelledWithoutPdf_ExportsOneOnClose()
        {
            Invoice invoice = new Invoice { InTabletMode = true, TabletModeAction = TabletReportViewerAction.Sign };
            invoice.Initialize(Fixture.AppObject(""), Fixture.Quote(), new Points());
            invoice.Show();
            invoice.DisplayReport(Fixture.WriteData(), "Quote report", Fixture.Definition, "", Fixture.AllReports(), ActiveReportLayoutType.ActiveReportsTwo, new List<ScriptReference>());
            Fixture.Find<Button>(invoice, "btnTabletCancel").PerformClick();
            // Cancelling resets the action to None, yet a PDF is still expected at PDFLocation.
            Assert.Equal(TabletReportViewerAction.None, invoice.TabletModeAction);
            Assert.StartsWith("%PDF", File.ReadAllText(invoice.PDFLocation));
            File.Delete(invoice.PDFLocation);
        }

        [Fact]
        public void EmailButton_HandsTheReportToTheProgrammingPoint_AndShowsItsMessage()
        {
            Points points = new Points { Message = "Sent to the queue" };
            // DisplaySpecialReportButtons enables the email and contract tools. The configured
            // singular name "Order" is expected in the dialog title "Email Order".
            using (Invoice invoice = Fixture.Show(Fixture.AppObject("DisplaySpecialReportButtons=\"True\" SystemNameRetailQuoteSingularCaps=\"Order\""), points))
            {
                List<string> dialogs = Fixture.ClosingDialogs(() => Viewer(invoice).ClickTool(ZALDETIA.ActiveReports.ActiveReportViewer.RPP_BUTTON_SEND_EMAIL));
                // The point sees a one-page document and quote number Q-1.
                Assert.Equal(new[] { "email 1 Q-1" }, points.Calls);
                Assert.StartsWith("Email Order: Sent to the queue", Assert.Single(dialogs));
            }
        }

        /// <summary>A local stand-in of the quote web service that answers IsQuoteLocked with the reason given.</summary>
        private static string QuoteService(int reason, List<string> requests, out HttpListener listener)
        {
            // The reason is placed in the canned IsQuoteLocked response, and each request body
            // received is added to requests.
            int port = SoapService.Start(requests, "<IsQuoteLockedResponse xmlns=\"http://tempuri.org/\"><IsQuoteLockedResult>Success</IsQuoteLockedResult><reason>"
                + reason + "</reason></IsQuoteLockedResponse>", out listener);
            // The returned attributes point RemoteServer1 at the listener's port. The trailing
            // space lets callers append more attributes.
            return "RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" ";
        }

        [Theory]
        [InlineData(0, "spoc Q-1")]
        [InlineData(2, null)]
        public void PrintContract_ExternalUser_AsksTheServerWhetherTheQuoteIsLocked(int reason, string expectedCall)
        {
            List<string> requests = new List<string>();
            HttpListener listener;
            string server = QuoteService(reason, requests, out listener);
            Points points = new Points { PrintResult = true };
            // false makes the user an external user, whose lock check goes through remote data
            // access.
            clsApplicationObject appObject = Fixture.AppObject(server + "DisplaySpecialReportButtons=\"True\"", false);
            appObject.RemoteDataAccess = new ZALDETIA.RemoteDataAccess.RemoteDataAccess(appObject.AppConfig, appObject.User);
            try
            {
                using (Invoice invoice = Fixture.Show(appObject, points))
                {
                    // The save succeeds, so the only thing that can stop printing here is the lock
                    // answer.
                    invoice.SaveQuote += q => true;
                    List<string> dialogs = Fixture.ClosingDialogs(() => Viewer(invoice).ClickTool(ZALDETIA.ActiveReports.ActiveReportViewer.RPP_BUTTON_PRINT_SPOC));
                    // Exactly one request is expected, and it carries the quote's ID.
                    Assert.Contains("<quoteID>" + invoice.Quote.QuotationID + "</quoteID>", Assert.Single(requests));
                    // With reason 0 the contract is printed and no lock dialog appears. With
                    // reason 2 nothing is printed and one "The quote is locked." dialog appears.
                    Assert.Equal(expectedCall == null ? new string[0] : new[] { expectedCall }, points.Calls);
                    Assert.Equal(expectedCall == null ? 1 : 0, dialogs.Count(d => d.Contains("The quote is locked.")));
                }
            }
            finally
            {
                // Closed in finally so the port is released even when an assertion fails.
                listener.Close();
            }
        }

        /// <summary>The server's data access, whose lock check answers as ZALDETIA.RemoteDataAccessSQL's QuoteLocked does for a quote no one holds.</summary>
        private class AvailableQuoteServer : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            public override ZALDETIA.IDataAccess.LockReason QuoteLocked(Guid quoteID) { return ZALDETIA.IDataAccess.LockReason.Available; }
        }

        [Fact]
        public void PrintContract_Manufacturer_PrintsAQuoteTheServerFindsAvailable()
        {
            Points points = new Points { PrintResult = true };
            clsApplicationObject appObject = Fixture.AppObject("DisplaySpecialReportButtons=\"True\"");
            // The user is a manufacturer by default, so the lock check uses this SQL data access,
            // which always answers Available.
            appObject.RemoteDataAccessSQL = new AvailableQuoteServer();
            using (Invoice invoice = Fixture.Show(appObject, points))
            {
                invoice.SaveQuote += q => true;
                List<string> dialogs = Fixture.ClosingDialogs(() => Viewer(invoice).ClickTool(ZALDETIA.ActiveReports.ActiveReportViewer.RPP_BUTTON_PRINT_SPOC));
                Assert.Equal(new[] { "spoc Q-1" }, points.Calls);
                Assert.Empty(dialogs);
            }
        }

        [Fact]
        public void PrintContract_PrintedButNotSaved_SaysSo()
        {
            Points points = new Points { PrintResult = true };
            // An external user whose quotes are saved locally only, so no server is asked. The
            // failed save comes after printing and adds one dialog.
            using (Invoice invoice = Fixture.Show(Fixture.AppObject("DisplaySpecialReportButtons=\"True\" ExternalUserAlwaysSaveQuotesLocalOnly=\"True\"", false), points))
            {
                invoice.SaveQuote += q => false;
                List<string> dialogs = Fixture.ClosingDialogs(() => Viewer(invoice).ClickTool(ZALDETIA.ActiveReports.ActiveReportViewer.RPP_BUTTON_PRINT_SPOC));
                Assert.Equal(new[] { "spoc Q-1" }, points.Calls);
                Assert.Contains("Unable to save the quote.", Assert.Single(dialogs));
            }
        }

        [Fact]
        public void PrintContract_ProgrammingPointAsksForAContact_AddContactReturnsToTheQuote()
        {
            using (Invoice invoice = Fixture.Show(Fixture.AppObject("DisplaySpecialReportButtons=\"True\" ExternalUserAlwaysSaveQuotesLocalOnly=\"True\" SystemNameContactSingular=\"Contact\"", false), new ContactPoints()))
            {
                // ClosingDialogs clicks the dialog's AddContact button, which is expected to end
                // the viewer with DialogResult.Retry.
                List<string> dialogs = Fixture.ClosingDialogs(() => Viewer(invoice).ClickTool(ZALDETIA.ActiveReports.ActiveReportViewer.RPP_BUTTON_PRINT_SPOC), "AddContact");
                Assert.StartsWith("Print Special Order Contract: The contract needs a buyer. Add Contact", Assert.Single(dialogs));
                Assert.Equal(DialogResult.Retry, invoice.DialogResult);
            }
        }

        private class ContactPoints : Points
        {
            /// <summary>
            /// Always refuses to print, asks for the add-contact message and gives the text that
            /// starts the dialog.
            /// </summary>
            public override bool PrintSpecialOrderContractFromReportForm(WeltaRia.ProgrammingPoints.ReportFormIntegrationParameters parameters)
            {
                parameters.Message = "The contract needs a buyer.";
                parameters.DisplayAddContactMessage = true;
                return false;
            }
        }

        /// <summary>
        /// Grants setting 1, matching the "1" in the launch button's configuration names.
        /// </summary>
        private const string Security = "<ZALDETIASecurity><ReportingExternalAppLaunch1 value=\"1\" /></ZALDETIASecurity>";

        /// <summary>
        /// Runs in tablet mode. The export button's caption is expected to come from
        /// ReportingExternalAppLaunchButtonCaption1. The click is passed as a method group, and the
        /// viewer is disposed after the dialogs are collected.
        /// </summary>
        private static List<string> ClickExternalApp(string settings, Points points)
        {
            using (Invoice invoice = Fixture.Show(Fixture.AppObject(settings, true, Security), points, true))
            {
                ToolStripItem button = Fixture.Find<ToolStrip>(invoice, "toolStrip1").Items["toolStripButtonExport"];
                Assert.Equal("Launch", button.Text);
                return Fixture.ClosingDialogs(button.PerformClick);
            }
        }

        [Fact]
        public void ExternalApp_PathEmptyOrMissing_SaysWhatIsWrong()
        {
            Assert.Contains("There was no application specified", Assert.Single(ClickExternalApp("ReportingExternalAppLaunchButtonCaption1=\"Launch\"", new Points())));
            Assert.Contains("The file /no/such/app does not exist.",
                Assert.Single(ClickExternalApp("ReportingExternalAppLaunchButtonCaption1=\"Launch\" ReportingExternalAppLaunchPath1=\"/no/such/app\"", new Points())));
        }

        [Fact]
        public void ExternalApp_TheProgrammingPointAssembly_CreatesTheFileFromTheQuote()
        {
            // The configured path must exist as a file whose name matches
            // ProgrammingPointAssembly; its content is empty. The test expects CreateFileFromQuote
            // to be called with Parameter2 as the export path and no dialog shown.
            string sAssembly = Path.Combine(Path.GetTempPath(), "CustomerPoints.DLL");
            File.WriteAllText(sAssembly, "");
            Points points = new Points();
            List<string> dialogs = ClickExternalApp("ReportingExternalAppLaunchButtonCaption1=\"Launch\" ProgrammingPointAssembly=\"CustomerPoints\" ReportingExternalAppLaunchPath1=\"" + sAssembly
                + "\" ReportingExternalAppLaunch1Parameter1=\"CreateFileFromQuote\" ReportingExternalAppLaunch1Parameter2=\"/tmp/quote.out\"", points);
            Assert.Empty(dialogs);
            Assert.Equal(new[] { "file Q-1 /tmp/quote.out" }, points.Calls);
            File.Delete(sAssembly);
        }

        [Fact]
        public void ExternalApp_AProgram_StartsItWithBothParameters()
        {
            string sScript = Path.GetTempFileName(), sOut = sScript + ".out";
            // /bin/sh runs Parameter1, the script, with "two" as $1 and an empty $2. The script
            // writes "two " and Trim gives "two".
            File.WriteAllText(sScript, "#!/bin/sh\necho \"$1 $2\" > " + sOut + "\n");
            List<string> dialogs = ClickExternalApp("ReportingExternalAppLaunchButtonCaption1=\"Launch\" ReportingExternalAppLaunchPath1=\"/bin/sh\" ReportingExternalAppLaunch1Parameter1=\""
                + sScript + "\" ReportingExternalAppLaunch1Parameter2=\"two\"", new Points());
            Assert.Empty(dialogs);
            // The program runs on its own, so the test polls for up to 100 × 50 ms, or 5 s. The
            // extra 100 ms lets the write complete.
            for (int i = 0; i < 100 && !File.Exists(sOut); i++)
                Thread.Sleep(50);
            Thread.Sleep(100);
            Assert.Equal("two", File.ReadAllText(sOut).Trim());
            File.Delete(sScript);
            File.Delete(sOut);
        }
    }
}
