using System.Windows.Forms;
using DataDynamics.ActiveReports.Export.Pdf;
using DataDynamics.ActiveReports.Export.Rtf;
using DataDynamics.ActiveReports.Export.Text;
using DataDynamics.ActiveReports.Export.Tiff;
using TormeVex;

namespace ZALDETIA.ActiveReports
{
    /// <summary>The pages a report's run made: printed, or exported to a file.</summary>
    public class ActiveReportDocument
    {
        private readonly DataDynamics.ActiveReports.Document.Document m_oDocument;

        internal ActiveReportDocument(DataDynamics.ActiveReports.Document.Document Document, ActiveReportLayoutType LayoutType)
        {
            m_oDocument = Document;
            this.LayoutType = LayoutType;
        }

        internal DataDynamics.ActiveReports.Document.Document Document { get { return m_oDocument; } }

        public ActiveReportLayoutType LayoutType { get; private set; }

        public int PageCount { get { return m_oDocument.Pages.Count; } }

        /// <summary>The name the print job takes.</summary>
        public string DocumentName
        {
            get { return m_oDocument.Name; }
            set { m_oDocument.Name = value; }
        }

        /// <summary>The printer and its settings the document prints with (the default printer when not set).</summary>
        public System.Drawing.Printing.PrinterSettings PrinterSettings
        {
            get { return m_oDocument.PrinterSettings; }
            set { m_oDocument.PrinterSettings = value; }
        }

        public string PrinterName
        {
            get { return m_oDocument.PrinterSettings.PrinterName; }
            set { m_oDocument.PrinterSettings.PrinterName = value; }
        }

        /// <summary>Prints every page; in tablet mode without the print dialog, which is hard to use by touch. False when the print dialog is cancelled.</summary>
        public bool PrintDocument(bool ShowPrintDialog, bool ShowPreview, bool bTabletMode)
        {
            return m_oDocument.Print(ShowPrintDialog && !bTabletMode, ShowPreview);
        }

        /// <summary>As above; a print still spooling after TimeoutMilliseconds (when above 0: the scheduler's PrintReportTimeout, 30000 by default) is abandoned with a TimeoutException.</summary>
        public void PrintDocument(bool ShowPrintDialog, bool ShowPreview, bool bTabletMode, int TimeoutMilliseconds)
        {
            System.Threading.Tasks.Task print = System.Threading.Tasks.Task.Run(() => PrintDocument(ShowPrintDialog, ShowPreview, bTabletMode));
            if (TimeoutMilliseconds > 0 && !print.Wait(TimeoutMilliseconds))
                throw new System.TimeoutException(string.Format("The report did not print within {0} ms.", TimeoutMilliseconds));
            print.Wait();
        }

        public void ExportPDFToFile(string FileName)
        {
            new PdfExport().Export(m_oDocument, FileName);
        }

        public void ExportRTFToFile(string FileName)
        {
            new RtfExport().Export(m_oDocument, FileName);
        }

        public void ExportPDFToUserSpecifiedFile(IWin32Window Owner)
        {
            string sFile = AskFileName(Owner, "PDF (*.pdf)|*.pdf");
            if (sFile != null)
                ExportPDFToFile(sFile);
        }

        public void ExportRTFToUserSpecifiedFile(IWin32Window Owner)
        {
            string sFile = AskFileName(Owner, "RTF (*.rtf)|*.rtf");
            if (sFile != null)
                new RtfExport().Export(m_oDocument, sFile);
        }

        public void ExportTextToUserSpecifiedFile(IWin32Window Owner)
        {
            string sFile = AskFileName(Owner, "Text (*.txt)|*.txt");
            if (sFile != null)
                new TextExport().Export(m_oDocument, sFile);
        }

        /// <summary>Every page, or the first alone unless AllPages.</summary>
        public void ExportTIFFToUserSpecifiedFile(IWin32Window Owner, bool AllPages)
        {
            string sFile = AskFileName(Owner, "TIFF (*.tif)|*.tif");
            if (sFile != null)
            {
                DataDynamics.ActiveReports.Document.Document oPages = m_oDocument;
                if (!AllPages && m_oDocument.Pages.Count > 1)
                {
                    oPages = new DataDynamics.ActiveReports.Document.Document();
                    oPages.Pages.Add(m_oDocument.Pages[0]);
                }
                new TiffExport().Export(oPages, sFile);
            }
        }

        /// <summary>The file the user chooses to save to; null when the user cancels.</summary>
        private static string AskFileName(IWin32Window Owner, string Filter)
        {
            using (SaveFileDialog oDialog = new SaveFileDialog { Filter = Filter, OverwritePrompt = true })
            {
                return oDialog.ShowDialog(Owner) == DialogResult.OK ? oDialog.FileName : null;
            }
        }
    }
}
