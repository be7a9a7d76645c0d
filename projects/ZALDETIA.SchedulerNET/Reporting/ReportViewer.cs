using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ActiveReports;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The scheduler's report preview: runs a report over its data file (sub-reports from the data
    /// access when there is one, else from the reports handed in) and shows it, with a Print button
    /// (and the viewer's own print tool) that prints it and records that it was printed.
    /// </summary>
    public class ReportViewer : Form
    {
        private BaseDataAccess m_oDataAccess;
        private ActiveReportViewer m_oViewer;
        private ActiveReportWrapper m_oReport;

        public ReportViewer()
        {
            Text = "Report";
            Size = new Size(900, 700);
            StartPosition = FormStartPosition.CenterParent;
            Button print = new Button { Text = "Print", Dock = DockStyle.Top };
            print.Click += (s, e) => Print();
            Controls.Add(print);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }

        /// <summary>Whether the report was printed from the viewer.</summary>
        public bool PrintClicked { get; private set; }

        public void Initialize(BaseDataAccess DataAccess)
        {
            m_oDataAccess = DataAccess;
        }

        /// <summary>Runs the report on the data file; false (with the error shown, as ZALDETIA.Reporting's invoice viewer shows a failed expression) when it could not.</summary>
        public bool DisplayReport(string Path, string ReportName, string XMLDefinition, string RecordSetPattern, ArrayList AllActiveReports,
            ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences)
        {
            try
            {
                m_oReport = new ActiveReportWrapper(LayoutType, ScriptReferences, XMLDefinition, RecordSetPattern, Path);
                ArrayList subReports = m_oDataAccess != null ? ReportingShared.GetSubReports(Path, m_oReport, m_oDataAccess) : AllActiveReports;
                if (subReports != null && subReports.Count > 0)
                    m_oReport.LoadSubReports(Path, true, subReports);
                m_oReport.RunReport(false);
                if (!string.IsNullOrEmpty(m_oReport.ExpressionErrorMessage))
                {
                    ZALDETIA.Reporting.ReportHelper.DisplayTimeoutMessageBox(m_oReport.ExpressionErrorMessage);
                    return false;
                }
                m_oViewer = new ActiveReportViewer(LayoutType);
                m_oViewer.ToolClickHandler = (ToolID, ToolCaption) => PrintClicked = true;
                m_oViewer.SetDocument(m_oReport);
                m_oViewer.ViewerControl.Dock = DockStyle.Fill;
                Controls.Add(m_oViewer.ViewerControl);
                m_oViewer.ViewerControl.BringToFront();
                Text = ReportName;
                return true;
            }
            catch (Exception ex)
            {
                using (ZALDETIA.Errorhandler.ErrorHandler oErrorDlg = new ZALDETIA.Errorhandler.ErrorHandler(ex))
                    oErrorDlg.ShowDialog();
                return false;
            }
        }

        /// <summary>As above, for a report of the model's default layout without scripts.</summary>
        public bool DisplayReport(string Path, string ReportName, string XMLDefinition, string RecordSetPattern, ArrayList AllActiveReports)
        {
            return DisplayReport(Path, ReportName, XMLDefinition, RecordSetPattern, AllActiveReports, ActiveReportLayoutType.ActiveReportsTwo, null);
        }

        private void Print()
        {
            if (m_oViewer.GetDocument().PrintDocument(true, false, false))
                PrintClicked = true;
        }
    }
}
