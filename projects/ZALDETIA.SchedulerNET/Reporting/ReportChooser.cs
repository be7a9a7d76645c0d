using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The report chooser the scheduler's print and fax screens open: the reports they may print,
    /// each checked to take part, with buttons to print or fax the checked ones or view the
    /// selected one. The screen that opens it does the work in its handlers.
    /// </summary>
    public class ReportChooser : Form
    {
        public delegate void OnPrintReportsHandler(ArrayList Reports);
        public delegate void OnViewReportHandler(IActiveReport Report);
        public delegate void OnFaxReportsHandler(ArrayList Faxes);
        /// <summary>Sends the chosen reports each order's own way (print, fax, e-mail or vendor file); the print/fax list.</summary>
        public delegate bool OnSendReportsHandler(ArrayList Reports);

        public event OnPrintReportsHandler PrintReports;
        public event OnViewReportHandler ViewReport;
        /// <summary>The selected report to view, for handlers that take it as an object.</summary>
        public delegate void OnViewReportHandlerObject(object Report);
        public event OnViewReportHandlerObject ViewReportObject;
        public event OnFaxReportsHandler FaxReports;
        public event OnSendReportsHandler SendReports;

        private readonly CheckedListBox lstReports = new CheckedListBox { Dock = DockStyle.Fill, CheckOnClick = true };
        private readonly FlowLayoutPanel pnlButtons = new FlowLayoutPanel { Dock = DockStyle.Bottom, Height = 36, FlowDirection = FlowDirection.RightToLeft };

        /// <summary>Print and view.</summary>
        public ReportChooser(ArrayList Reports) : this(Reports, true, false)
        {
        }

        /// <summary>Print (with view) or fax, as the flags say.</summary>
        public ReportChooser(ArrayList Reports, bool AllowPrint, bool AllowFax)
        {
            Text = "Choose Reports";
            Size = new Size(360, 320);
            StartPosition = FormStartPosition.CenterParent;
            foreach (IActiveReport report in Reports)
                lstReports.Items.Add(new ReportItem(report), true);
            Controls.Add(lstReports);
            Controls.Add(pnlButtons);
            AddButton("Close", (s, e) => { DialogResult = DialogResult.Cancel; });
            if (AllowFax)
                AddButton("Fax", (s, e) => { faxReports(false); DialogResult = DialogResult.OK; });
            if (AllowPrint)
            {
                m_btnPrint = AddButton("Print", (s, e) => { if (m_bSend) sendReports(); else printReports(false); DialogResult = DialogResult.OK; });
                AddButton("View", (s, e) => ViewSelected());
            }
        }

        /// <summary>Whether the reports were printed (the purchase order editor marks the order sent unless printing does not count as sending).</summary>
        public bool IsPrinted { get; private set; }

        /// <summary>Whether a report was only viewed, neither printed nor faxed.</summary>
        public bool IsViewed { get; private set; }

        private Button m_btnPrint;
        private bool m_bSend;

        private Button AddButton(string Caption, EventHandler Click)
        {
            Button button = new Button { Text = Caption, AutoSize = true };
            button.Click += Click;
            pnlButtons.Controls.Add(button);
            return button;
        }

        /// <summary>The Print button becomes Send: the checked reports go to the SendReports handlers.</summary>
        public void SetButtonToSend()
        {
            m_bSend = true;
            if (m_btnPrint != null)
                m_btnPrint.Text = "Send";
        }

        private void sendReports()
        {
            IsViewed = false;
            ArrayList reports = Chosen(false);
            if (reports.Count > 0 && SendReports != null)
                SendReports(reports);
        }

        /// <summary>The checked reports, or every report when All.</summary>
        private ArrayList Chosen(bool All)
        {
            ArrayList reports = new ArrayList();
            for (int i = 0; i < lstReports.Items.Count; i++)
                if (All || lstReports.GetItemChecked(i))
                    reports.Add(((ReportItem)lstReports.Items[i]).Report);
            return reports;
        }

        /// <summary>Prints the checked reports (every report when All) through the PrintReports handlers.</summary>
        public void printReports(bool All)
        {
            IsPrinted = true;
            IsViewed = false;
            ArrayList reports = Chosen(All);
            if (reports.Count > 0 && PrintReports != null)
                PrintReports(reports);
        }

        /// <summary>Faxes the checked reports (every report when All) through the FaxReports handlers.</summary>
        public void faxReports(bool All)
        {
            IsViewed = false;
            ArrayList reports = Chosen(All);
            if (reports.Count > 0 && FaxReports != null)
                FaxReports(reports);
        }

        private void ViewSelected()
        {
            ReportItem item = lstReports.SelectedItem as ReportItem;
            IsViewed = IsViewed || item != null;
            if (item != null && ViewReport != null)
                ViewReport(item.Report);
            if (item != null && ViewReportObject != null)
                ViewReportObject(item.Report);
        }

        private class ReportItem
        {
            public ReportItem(IActiveReport Report)
            {
                this.Report = Report;
            }

            public IActiveReport Report { get; }

            public override string ToString()
            {
                return Report.Name;
            }
        }
    }
}
