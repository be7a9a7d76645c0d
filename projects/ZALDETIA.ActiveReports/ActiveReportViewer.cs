using System;
using System.Windows.Forms;
using DataDynamics.ActiveReports.Viewer;
using TormeVex;

namespace ZALDETIA.ActiveReports
{
    public delegate void ViewerToolClickHandler(long ToolID, string ToolCaption);

    /// <summary>The engine's viewer for reports of one layout type, with the suite's own toolbar buttons.</summary>
    public class ActiveReportViewer : IDisposable
    {
        /// <summary>The IDs of the buttons that e-mail the report and print the special order contract.</summary>
        public const long RPP_BUTTON_SEND_EMAIL = 9993;
        public const long RPP_BUTTON_PRINT_SPOC = 9994;

        private readonly Viewer m_oViewer = new Viewer();
        private ActiveReportDocument m_oDocument;

        public ActiveReportViewer(ActiveReportLayoutType LayoutType)
        {
            this.LayoutType = LayoutType;
            m_oViewer.ToolClick += (sender, e) => ToolClickHandler?.Invoke(e.ID, e.Caption);
        }

        public ActiveReportLayoutType LayoutType { get; private set; }

        public Control ViewerControl { get { return m_oViewer; } }

        /// <summary>Called when a toolbar button is clicked (after the print tool has printed).</summary>
        public ViewerToolClickHandler ToolClickHandler { get; set; }

        public void SetToolbarVisibility(bool Visible)
        {
            m_oViewer.ToolbarVisible = Visible;
        }

        /// <summary>Adds the e-mail and special order contract buttons when ShowRPPButtons; RetailQuoteTerm names the quote in their captions.</summary>
        public void HandleInvoiceFormUI(bool ShowRPPButtons, string RetailQuoteTerm)
        {
            if (ShowRPPButtons)
            {
                m_oViewer.AddTool(RPP_BUTTON_SEND_EMAIL, "&Email " + RetailQuoteTerm);
                m_oViewer.AddTool(RPP_BUTTON_PRINT_SPOC, "Print " + RetailQuoteTerm + " &Contract");
            }
        }

        public void SetDocument(ActiveReportWrapper Report)
        {
            m_oDocument = Report.GetDocument();
            m_oViewer.Document = m_oDocument.Document;
        }

        public ActiveReportDocument GetDocument()
        {
            return m_oDocument;
        }

        public void Dispose()
        {
            m_oViewer.Dispose();
        }
    }
}
