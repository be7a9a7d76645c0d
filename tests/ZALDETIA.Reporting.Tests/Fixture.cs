/*
 * Shared setup for the report viewer tests. It supplies a quote's XML data, a report whose
 * subreport lists the quote's lines, and the configuration, app object and quotation the viewer
 * needs. Config writes the settings file that the configuration constructor reads and deletes it
 * right after construction. Show runs Initialize, Show and DisplayReport in that order.
 * ClosingDialogs runs an action while a timer closes, or answers, each new modal form and collects
 * its text. Points records each programming point call as a short string and answers with preset
 * values.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.Reporting.Tests
{
    /// <summary>A quote's data file, its report with a subreport of lines, and the app object the viewer runs with.</summary>
    internal static class Fixture
    {
        /// <summary>
        /// Two Line elements, which the expected viewer lines "Window  2" and "Door  1" come from.
        /// </summary>
        public const string Data = "<Quote><Number>Q-1</Number><Line><Desc>Window</Desc><Qty>2</Qty></Line><Line><Desc>Door</Desc><Qty>1</Qty></Line></Quote>";
        /// <summary>
        /// The second header section holds a subreport that names the report "Lines", which is
        /// looked up in AllReports.
        /// </summary>
        public const string Definition = "<Report><Section Type=\"ReportHeader\"><Label Text=\"Quote\" /><TextBox DataField=\"/Quote/Number\" /></Section>"
            + "<Section Type=\"ReportHeader\"><SubReport Name=\"sub1\" ReportName=\"Lines\" /></Section></Report>";
        /// <summary>
        /// Desc and Qty are relative fields, read for each record that the Lines report's
        /// RecordSetPattern selects.
        /// </summary>
        public const string LinesDefinition = "<Report><Section Type=\"Detail\"><TextBox DataField=\"Desc\" /><TextBox DataField=\"Qty\" /></Section></Report>";

        /// <summary>
        /// Each call creates a new temporary file, and the file is not deleted.
        /// </summary>
        public static string WriteData()
        {
            string sFile = Path.GetTempFileName();
            File.WriteAllText(sFile, Data);
            return sFile;
        }

        public static ActiveReportList AllReports()
        {
            return new ActiveReportList { new TormeVex.ActiveReport { Name = "Lines", Definition = LinesDefinition, RecordSetPattern = "/Quote/Line" } };
        }

        /// <summary>The configuration read from the attributes given, through the IP configuration file beside the client's assemblies.</summary>
        public static clsApplicationConfiguration Config(string attributes)
        {
            // Callers pass ready-made attribute pairs such as ActiveReportsTimeout="300", which go
            // into the settings element unchanged. An empty string gives a settings element with
            // no attributes.
            string sConfig = Path.Combine(Path.GetDirectoryName(typeof(clsApplicationConfiguration).Assembly.Location), clsApplicationConfiguration.IPConfigFileName);
            File.WriteAllText(sConfig, "<config><settings " + attributes + " /></config>");
            try
            {
                return new clsApplicationConfiguration();
            }
            finally
            {
                // Deleting the file keeps one test's settings from reaching the next configuration
                // built.
                File.Delete(sConfig);
            }
        }

        /// <summary>
        /// Manufacturer defaults to true; the external-user tests pass false. The default security
        /// has no settings.
        /// </summary>
        public static clsApplicationObject AppObject(string attributes, bool manufacturer = true, string security = "<ZALDETIASecurity />")
        {
            return new clsApplicationObject
            {
                AppConfig = Config(attributes),
                User = new clsUser { Manufacturer = manufacturer, SecurityXML = security, UserFullName = "Pat Seller" }
            };
        }

        public static clsQuotation Quote()
        {
            // The colon in the name matters: the tablet email test expects the PDF name "Smith_
            // kitchen_Q-1.pdf".
            clsQuotation oQuote = new clsQuotation { QuotationID = Guid.NewGuid(), QuotationName = "Smith: kitchen", QuoteNumber = "Q-1" };
            oQuote.clientinfo.JobName = "Kitchen";
            return oQuote;
        }

        /// <summary>The viewer, initialized and shown with the quote's report.</summary>
        public static Invoice Show(clsApplicationObject appObject, AProgrammingPoints points, bool tablet = false)
        {
            Invoice oInvoice = new Invoice();
            oInvoice.InTabletMode = tablet;
            oInvoice.Initialize(appObject, Quote(), points);
            oInvoice.Show();
            // Uses the ActiveReportsTwo layout, an empty fourth argument and no script references.
            oInvoice.DisplayReport(WriteData(), "Quote report", Definition, "", AllReports(), ActiveReportLayoutType.ActiveReportsTwo, new List<ScriptReference>());
            return oInvoice;
        }

        public static T Find<T>(Control parent, string name) where T : Control
        {
            // Searches all descendants. Single throws when no control, or more than one, has the
            // name, and the cast throws if the control is of another type.
            return (T)parent.Controls.Find(name, true).Single();
        }

        /// <summary>Runs the action while closing each dialog it opens, and gives the texts of the dialogs closed.</summary>
        public static List<string> ClosingDialogs(Action action, string buttonToClick = null)
        {
            List<string> texts = new List<string>();
            // Forms open before the action, such as the viewer under test, are left alone.
            HashSet<Form> before = new HashSet<Form>(Application.OpenForms.Cast<Form>());
            // A WinForms Timer ticks through the message loop, and a modal dialog's own loop keeps
            // pumping it. So the handler runs while the action is blocked inside ShowDialog.
            // Disposing the timer stops it once the action returns.
            using (Timer timer = new Timer { Interval = 50 })
            {
                timer.Tick += (sender, e) =>
                {
                    // ToList takes a snapshot, because closing a form changes
                    // Application.OpenForms during the loop.
                    foreach (Form form in Application.OpenForms.Cast<Form>().Where(f => !before.Contains(f) && f.Modal).ToList())
                    {
                        // A message box draws its text itself: it is read from the form's own fields.
                        IEnumerable<object> fields = form.GetType().GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                            .Where(f => f.FieldType == typeof(string) && f.DeclaringType == form.GetType()).Select(f => f.GetValue(form));
                        // Recorded as "Title: texts", with empty strings dropped, as in "Email
                        // Order: Sent to the queue".
                        texts.Add(form.Text + ": " + string.Join(" ", fields.Concat(form.Controls.Cast<Control>().SelectMany(Texts)).Where(t => !string.IsNullOrEmpty((string)t))));
                        // When buttonToClick names a control that exists anywhere in the dialog,
                        // that button is clicked, as with AddContact. Otherwise the dialog is
                        // closed.
                        Control[] buttons = buttonToClick == null ? new Control[0] : form.Controls.Find(buttonToClick, true);
                        if (buttons.Length > 0)
                            ((Button)buttons[0]).PerformClick();
                        else
                            form.Close();
                    }
                };
                timer.Start();
                action();
            }
            return texts;
        }

        private static IEnumerable<string> Texts(Control control)
        {
            // Depth first: a control's own text comes before the texts of its children.
            return new[] { control.Text }.Concat(control.Controls.Cast<Control>().SelectMany(Texts));
        }
    }

    /// <summary>Programming points that record the report viewer's calls and answer as told.</summary>
    internal class Points : AProgrammingPoints, IExtraFunctions
    {
        /// <summary>
        /// Entries look like "email 1 Q-1", "spoc Q-1" or "file Q-1 /tmp/quote.out".
        /// </summary>
        public List<string> Calls = new List<string>();
        public bool PrintResult;
        public string Message;

        public override void SendEmailFromReportForm(ReportFormIntegrationParameters parameters)
        {
            Calls.Add("email " + parameters.Document.PageCount + " " + parameters.Quote.QuoteNumber);
            // The preset message is handed back through the parameters so the viewer can show it.
            parameters.Message = Message;
        }

        public override bool PrintSpecialOrderContractFromReportForm(ReportFormIntegrationParameters parameters)
        {
            Calls.Add("spoc " + parameters.Quote.QuoteNumber);
            parameters.Message = Message;
            return PrintResult;
        }

        /// <summary>
        /// Reached from the external application button when the configured path is the programming
        /// point assembly.
        /// </summary>
        public void CreateFileFromQuote(clsQuotation Quote, string ExportFilePath, clsApplicationObject AppObject)
        {
            Calls.Add("file " + Quote.QuoteNumber + " " + ExportFilePath);
        }
    }
}
