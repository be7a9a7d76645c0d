using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ActiveReports;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Faxes a report: runs it over its data file (its subreports from the reports handed in), and queues it as a PDF in the server's fax queue
    /// (the fax server sends from there) with the number and header the user gives, as the e-mail
    /// address where the method (FaxEmailMethods) is Email. Shown, it asks for them; NoDisplayedFax
    /// and SendMultipleFaxes queue the next report with the last ones given for the same parent (another parent's form offers none).
    /// </summary>
    public class FormEditFax : Form
    {
        private static string s_sLastFaxNumber = string.Empty, s_sLastParentID;
        private readonly clsApplicationObject m_oAppObject;
        private readonly string m_sDataSourcePath, m_sDefinition, m_sRecordSetPattern, m_sParentID;
        private readonly ArrayList m_oAllReports;
        private readonly FaxDataParentIDTypes m_eParentType;
        private readonly ActiveReportLayoutType m_eLayoutType;
        private readonly List<ScriptReference> m_oScriptReferences;
        private readonly int m_iTimeout, m_iMethod;
        private readonly TextBox txtFaxNumber = new TextBox { Location = new Point(100, 12), Width = 220 };
        private readonly TextBox txtHeader = new TextBox { Location = new Point(100, 40), Width = 220 };

        public FormEditFax(Icon Icon, clsApplicationObject AppObject, string DataSourcePath, string ReportName, string Definition, string RecordSetPattern,
            ArrayList AllReports, FaxDataParentIDTypes ParentType, string ParentID, string Header, int InvoiceMethod,
            ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences, int Timeout)
        {
            m_oAppObject = AppObject;
            m_sDataSourcePath = DataSourcePath;
            m_sDefinition = Definition;
            m_sRecordSetPattern = RecordSetPattern;
            m_oAllReports = AllReports;
            m_eParentType = ParentType;
            m_sParentID = ParentID;
            m_eLayoutType = LayoutType;
            m_oScriptReferences = ScriptReferences;
            m_iTimeout = Timeout;
            m_iMethod = InvoiceMethod;
            Text = "Fax " + ReportName;
            if (Icon != null)
                this.Icon = Icon;
            Size = new Size(350, 140);
            StartPosition = FormStartPosition.CenterParent;
            txtFaxNumber.Text = ParentID == s_sLastParentID ? s_sLastFaxNumber : string.Empty;
            txtHeader.Text = Header;
            Button send = new Button { Text = "Send", Location = new Point(164, 70) };
            Button cancel = new Button { Text = "Cancel", Location = new Point(245, 70), DialogResult = DialogResult.Cancel };
            send.Click += (s, e) =>
            {
                s_sLastFaxNumber = txtFaxNumber.Text.Trim();
                s_sLastParentID = m_sParentID;
                if (QueueFax())
                    DialogResult = DialogResult.OK;
            };
            Controls.AddRange(new Control[] { new Label { Text = "Fax number:", Location = new Point(12, 15), AutoSize = true }, txtFaxNumber,
                new Label { Text = "Header:", Location = new Point(12, 43), AutoSize = true }, txtHeader, send, cancel });
            AcceptButton = send;
            CancelButton = cancel;
        }

        /// <summary>The date the fax is held until (a purchase order's vendor hold date); MinValue sends it at once.</summary>
        public DateTime HoldDate { get; set; }

        /// <summary>Queues the fax without asking, to the number last given for its parent.</summary>
        public void NoDisplayedFax()
        {
            QueueFax();
        }

        /// <summary>Queues the fax without asking, to the number last given for its parent (one of several sent in a row).</summary>
        public void SendMultipleFaxes()
        {
            QueueFax();
        }

        /// <summary>Queues the report run over its data file; false (with why shown, as the report viewer shows it) when the run timed out or failed.</summary>
        private bool QueueFax()
        {
            string pdf = Path.GetTempFileName();
            try
            {
                using (ActiveReportWrapper report = new ActiveReportWrapper(m_eLayoutType, m_oScriptReferences, m_sDefinition, m_sRecordSetPattern, m_sDataSourcePath))
                {
                    report.LoadSubReports(m_sDataSourcePath, true, m_oAllReports);
                    report.RunReport(m_iTimeout, false);
                    if (!string.IsNullOrEmpty(report.ExpressionErrorMessage))
                    {
                        ZALDETIA.Reporting.ReportHelper.DisplayTimeoutMessageBox(report.ExpressionErrorMessage);
                        return false;
                    }
                    report.GetDocument().ExportPDFToFile(pdf);
                }
                FaxQueueData fax = new FaxQueueData
                {
                    ID = Guid.NewGuid(),
                    FaxData = File.ReadAllBytes(pdf),
                    FaxDataType = FaxDataTypes.PDF,
                    FaxDataSource = FaxDataSources.Calnovio,
                    FaxStatus = FaxStatuses.Pending,
                    QueueDate = DateTime.Now,
                    SubmitterUserID = m_oAppObject.User.UserID,
                    FaxDataParentIDType = m_eParentType,
                    Header = txtHeader.Text,
                    HoldDate = HoldDate,
                };
                if (m_iMethod == (int)FaxEmailMethods.Email)
                    fax.Email = txtFaxNumber.Text.Trim();
                else
                    fax.FaxNumber = txtFaxNumber.Text.Trim();
                int parentIntID;
                if (int.TryParse(m_sParentID, out parentIntID))
                    fax.ParentIntID = parentIntID;
                else
                    fax.ParentID = new Guid(m_sParentID);
                m_oAppObject.RemoteDataAccessSQL.SaveFaxQueueData(fax);
                return true;
            }
            finally
            {
                File.Delete(pdf);
            }
        }
    }
}
