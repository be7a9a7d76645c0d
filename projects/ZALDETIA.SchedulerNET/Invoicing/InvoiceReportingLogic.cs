/*
 * Views, faxes and prints invoice reports from XML data files, either with one report list applied
 * across all registered paths or, when the list argument is null, with the per-client lists
 * registered through the two-argument AddDataSourcePath. Callers register paths first. Viewing,
 * list-based faxing and list-based printing then pick paths through lock-protected counters that
 * cycle modulo the path count, so the list must not be empty by then. Printing runs on a new
 * thread that the caller joins at once. It asks for a printer through a settings dialog when a
 * report's printer is missing or invalid, prints from a GUID-named copy of each data file, and
 * finally deletes the data files and the copies. Faxing shows an edit dialog for the first report
 * when a current invoice is set, and otherwise sends directly with the details from
 * UpdateInvoiceInfo.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Drawing.Printing;
using System.Windows.Forms; 
using TormeVex;
using TormeVex.Invoicing;
using System.Threading;
using System.Drawing;
using System.Xml.XPath;
using ZALDETIA.SchedulerNET;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using ReportingShared;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    public class InvoiceReportingLogic
    {
        #region Private Variables
        /// <summary>
        /// Full report collection handed to every DisplayReport and PrintReport call, together with
        /// the single report being shown or printed.
        /// </summary>
        private ArrayList m_oAllReports;
        /// <summary>
        /// Registered data files in order. Both counters index into this list modulo its Count, and
        /// DeleteSourceFiles removes every file in it. Print runs append their temporary copies
        /// here before deleting.
        /// </summary>
        private List<string> m_sDataSourcePaths;
        private PrinterSettings m_oPrinterSettings;
        /// <summary>
        /// Round-robin print cursor, shared by faxing and list-based printing, so where it stopped
        /// carries over from one call to the next.
        /// </summary>
        private int m_iPrintInvoiceNumber;
        /// <summary>
        /// Separate view cursor, so viewing does not shift which path faxing or printing uses next.
        /// </summary>
        private int m_iViewInvoiceNumber;

        /// <summary>
        /// When false, viewing shows only the next data file in turn; when true, it opens one
        /// viewer per registered path.
        /// </summary>
        private bool m_returnAllData;
        private bool m_PrintClicked;
        private SchedulerConfiguration m_SchedulerConfiguration;
        /// <summary>
        /// Per-client report lists keyed by data-file path, filled by the two-argument
        /// AddDataSourcePath and read only by the by-client fax and print methods.
        /// </summary>
        private Dictionary<string, ArrayList> m_dcDataSourceReports = new Dictionary<string, ArrayList>();

        #endregion

        
        #region Internal Variables
        private Icon m_oIcon;
        private clsApplicationObject m_oAppObject;
        /// <summary>
        /// When set, faxing takes the ID, number and method from this invoice and shows a dialog
        /// for the first fax. When null, faxing uses the values from UpdateInvoiceInfo and sends
        /// without a dialog. Printing also uses this invoice to regenerate a missing data file.
        /// </summary>
        private CommonLibrary.Invoicing.Invoice m_oCurrentInvoice;
        /// <summary>
        /// Invoice details used for faxing only while m_oCurrentInvoice is null.
        /// </summary>
        private Guid m_invoiceID;
        private string m_sInvoiceNumber;
        private int m_iInvoiceMethod;
        /// <summary>
        /// Dereferenced without a check by both fax methods; viewers are initialized with it only
        /// when it is non-null.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        private clsUser m_oUser;
        
        #endregion
        
        #region Public Variables
        /// <summary>
        /// Written by the print threads and read after Join. In the per-client path it stays false
        /// unless at least one report was sent to a printer.
        /// </summary>
        public bool HasSelectedPrinter;
        #endregion

        #region Public Methods

        #region Constructor, Initializers

        /// <summary>
        /// clsAppObject is dereferenced to read User, so it must be non-null. The user captured
        /// here is the one passed when saving data files in the by-client print path.
        /// </summary>
        public InvoiceReportingLogic(ArrayList allReports, bool returnAllData 
                                        , SchedulerConfiguration oSchedulerConfiguration, Icon icon, clsApplicationObject clsAppObject, CommonLibrary.Invoicing.Invoice currentInvoice, BaseDataAccess oDataAccess)
        {
            m_oIcon = icon;
            m_oAppObject = clsAppObject;
            m_oCurrentInvoice = currentInvoice;
            m_oDataAccess = oDataAccess;
            InvoiceReportingLogicInitialize(allReports, returnAllData, oSchedulerConfiguration);
            m_oUser = clsAppObject.User;
        }

        /// <summary>
        /// Must be called before faxing without a current invoice. The number is dereferenced
        /// there, so a null InvoiceNumber fails at that point.
        /// </summary>
        public void UpdateInvoiceInfo(Guid InvoiceID, string InvoiceNumber, int InvoiceMethod )
        {
            m_invoiceID = InvoiceID;
            m_sInvoiceNumber = InvoiceNumber; 
            m_iInvoiceMethod = InvoiceMethod;
        }

        private void InvoiceReportingLogicInitialize(ArrayList allReports, bool returnAllData, SchedulerConfiguration oSchedulerConfiguration)
        {
            m_SchedulerConfiguration = oSchedulerConfiguration;
            m_returnAllData = returnAllData;
            m_oAllReports = allReports;
            m_sDataSourcePaths = new List<string>();
            // Starting at -1 makes the first increment in either counter give index 0.
            m_iPrintInvoiceNumber = -1;
            m_iViewInvoiceNumber = -1;
        }

        /// <summary>
        /// Deletes every listed file that still exists and skips missing ones. After a print run
        /// the list also holds the temporary copies, so originals and copies are removed together.
        /// </summary>
        public void DeleteSourceFiles()
        {
            for (int i = 0; i < m_sDataSourcePaths.Count; i++)
            {
                string sDataSourceTempPath = m_sDataSourcePaths[i];
                if (File.Exists(sDataSourceTempPath))
                {
                    File.Delete(sDataSourceTempPath);
                }
            }
        }

        /// <summary>
        /// Advances the print cursor and maps it into the path list; the lock keeps each increment
        /// and read together when threads call it. With 3 paths, successive calls return 0, 1, 2, 0
        /// and so on. An empty list makes the modulo throw DivideByZeroException.
        /// </summary>
        private int GetCurrentPrintInvoiceNumber()
        {
            lock (this)
            {
                m_iPrintInvoiceNumber++;
                return m_iPrintInvoiceNumber % m_sDataSourcePaths.Count;
            }
        }

        private int GetCurrentViewInvoiceNumber()
        {
            lock (this)
            {
                m_iViewInvoiceNumber++;
                return m_iViewInvoiceNumber % m_sDataSourcePaths.Count;
            }
        }

        #endregion

        /// <summary>
        /// A path already in the list is ignored, so repeated registration does not make a file
        /// show or print twice.
        /// </summary>
        public void AddDataSourcePath(string sourcePath)
        {
            if (!m_sDataSourcePaths.Contains(sourcePath))
            {
                m_sDataSourcePaths.Add(sourcePath);
            }
        }

        /// <summary>
        /// Keeps track of which reports need to be printed for which data source paths.  This is used for the By Client case,
        /// where the reports might be different for different data source paths.
        /// </summary>
        /// <param name="sourcePath"></param>
        /// <param name="reports"></param>
        public void AddDataSourcePath(string sourcePath, ArrayList reports)
        {
            // Only the first report list for a path is kept; a later call with the same path is
            // ignored entirely.
            if (!m_dcDataSourceReports.ContainsKey(sourcePath))
            {
                m_dcDataSourceReports.Add(sourcePath, reports);
                m_sDataSourcePaths.Add(sourcePath);
            }
        }

        #region View Methods

        /// <summary>
        /// Shows a viewer only when DisplayReport returns true, and PrintClicked takes the result
        /// of the last viewer shown.
        /// </summary>
        public void ViewReportWithoutCreatingData(IActiveReport rpt)
        {
            IActiveReport actualRpt = rpt;
            if (!m_returnAllData )
            {
                ReportViewer rptViewer = new ReportViewer();
                if (m_oDataAccess != null)
                {
                    rptViewer.Initialize(m_oDataAccess);
                }
                // Consecutive calls walk the paths: with two paths, the first call shows path 0,
                // the next path 1, then path 0 again.
                if (rptViewer.DisplayReport(m_sDataSourcePaths[GetCurrentViewInvoiceNumber()]
                                                , actualRpt.Name
                                                , actualRpt.Definition
                                                , actualRpt.RecordSetPattern
                                                , m_oAllReports
                                                , actualRpt.LayoutType
                                                , actualRpt.ScriptReferences))
                {
                    rptViewer.ShowDialog();
                    m_PrintClicked = rptViewer.PrintClicked;
                }

            }
            else
            {
                // Shows one modal viewer per path, one after another, all using the same report.
                for (int i = 0; i < m_sDataSourcePaths.Count; i++)
                {
                    ReportViewer rptViewer = new ReportViewer();
                    if (m_oDataAccess != null)
                    {
                        rptViewer.Initialize(m_oDataAccess);
                    }
                    if (rptViewer.DisplayReport(m_sDataSourcePaths[i]
                                                                                                            , actualRpt.Name
                                                                                                            , actualRpt.Definition
                                                                                                            , actualRpt.RecordSetPattern
                                                                                                            , m_oAllReports
                                                                                                            , actualRpt.LayoutType
                                                                                                            , actualRpt.ScriptReferences))
                    {
                        rptViewer.ShowDialog();
                        m_PrintClicked = rptViewer.PrintClicked;
                    }
                }
            }
        }

        #endregion View Methods

        #region FAX Methods

        /// <summary>
        /// Each report is paired with the next path from the shared print cursor. With 2 paths and
        /// 3 reports on a fresh cursor, the reports get paths 0, 1, 0.
        /// </summary>
        public void FaxReportsWithoutCreatingData(ArrayList Faxes)
        {
            // A null list switches to the per-client report lists.
            if (Faxes == null)
            {
                FaxReportsByClientWithoutCreatingData();
                return;
            }

            // bFirstFax marks that the first report has been handled. bHasOpenedDialog records
            // whether that report's dialog returned OK, which decides what happens to later
            // reports.
            bool bFirstFax = false;
            bool bHasOpenedDialog = false;
            // Fetched once and reused by every fax form built below.
            ArrayList reportTypes = m_oDataAccess.GetAllActiveReportsForReportTypeAndAllSubreports(SchedulerActiveReportTypes.CustomerInvoice);
            foreach (IActiveReport rpt in Faxes)
            {
                if (m_oCurrentInvoice != null)
                {
                    FormEditFax oFormEditFax = new FormEditFax(m_oIcon, m_oAppObject, m_sDataSourcePaths[GetCurrentPrintInvoiceNumber()]
                                                                                                                    , rpt.Name, rpt.Definition
                                                                                                                    , rpt.RecordSetPattern
                                                                                                                    , reportTypes
                                                                                                                    , FaxDataParentIDTypes.Invoice
                                                                                                                    , m_oCurrentInvoice.InvoiceID.ToString(), "Invoice Confirmation for " + m_oCurrentInvoice.InvoiceNumber.ToString()
                                                                                                                    , m_oCurrentInvoice.InvoiceMethod, rpt.LayoutType
                                                                                                                    , rpt.ScriptReferences, m_SchedulerConfiguration.ActiveReportsTimeout);

                    // Only the first report shows the edit dialog. Later reports call
                    // NoDisplayedFax only if that dialog returned OK; after a cancel, they are
                    // built but nothing more is called on them.
                    if (!bFirstFax) // First Fax
                    {
                        if (oFormEditFax.ShowDialog() == DialogResult.OK)
                        {
                            bHasOpenedDialog = true;
                        }
                        else
                        {
                            bHasOpenedDialog = false;
                        }
                    }
                    else if (bHasOpenedDialog)
                    {
                        oFormEditFax.NoDisplayedFax();
                    }

                    bFirstFax = true;
                }
                else
                {
                    // Without a current invoice, every report goes straight through
                    // SendMultipleFaxes using the details from UpdateInvoiceInfo.
                    FormEditFax oFormEditFax = new FormEditFax(m_oIcon, m_oAppObject, m_sDataSourcePaths[GetCurrentPrintInvoiceNumber()]
                                                                                                                    , rpt.Name, rpt.Definition
                                                                                                                    , rpt.RecordSetPattern
                                                                                                                    , reportTypes
                                                                                                                    , FaxDataParentIDTypes.Invoice
                                                                                                                    , m_invoiceID.ToString(), "Invoice Confirmation for " + m_sInvoiceNumber.ToString()
                                                                                                                    , m_iInvoiceMethod, rpt.LayoutType
                                                                                                                    , rpt.ScriptReferences, m_SchedulerConfiguration.ActiveReportsTimeout);
                    oFormEditFax.SendMultipleFaxes();
                }
            }
        }

        /// <summary>
        /// Uses the same dialog rules as the list version, but each report uses its own client's
        /// data file instead of the cursor. bFirstFax spans all clients, so only the very first
        /// report of the whole run opens a dialog.
        /// </summary>
        public void FaxReportsByClientWithoutCreatingData()
        {
            bool bFirstFax = false;
            bool bHasOpenedDialog = false;
            ArrayList reportTypes = m_oDataAccess.GetAllActiveReportsForReportTypeAndAllSubreports(SchedulerActiveReportTypes.CustomerInvoice);
            foreach (string sDataSource in m_dcDataSourceReports.Keys)
            {
                // An empty list only shows a warning; the loop below then does nothing for that
                // client, and the next client is processed.
                if (m_dcDataSourceReports[sDataSource].Count == 0)
                {
                    MessageBox.Show("There are no invoice reports associated with this client, and there is no default invoice report set.", "No Invoice Reports", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                
                foreach (IActiveReport rpt in m_dcDataSourceReports[sDataSource])
                {
                    if (m_oCurrentInvoice != null)
                    {
                        FormEditFax oFormEditFax = new FormEditFax(m_oIcon, m_oAppObject, sDataSource
                                                                                                                        , rpt.Name, rpt.Definition
                                                                                                                        , rpt.RecordSetPattern
                                                                                                                        , reportTypes
                                                                                                                        , FaxDataParentIDTypes.Invoice
                                                                                                                        , m_oCurrentInvoice.InvoiceID.ToString(), "Invoice Confirmation for " + m_oCurrentInvoice.InvoiceNumber.ToString()
                                                                                                                        , m_oCurrentInvoice.InvoiceMethod, rpt.LayoutType
                                                                                                                        , rpt.ScriptReferences, m_SchedulerConfiguration.ActiveReportsTimeout);

                        if (!bFirstFax) // First Fax
                        {
                            if (oFormEditFax.ShowDialog() == DialogResult.OK)
                            {
                                bHasOpenedDialog = true;
                            }
                            else
                            {
                                bHasOpenedDialog = false;
                            }
                        }
                        else if (bHasOpenedDialog)
                        {
                            oFormEditFax.NoDisplayedFax();
                        }

                        bFirstFax = true;
                    }
                    else
                    {
                        FormEditFax oFormEditFax = new FormEditFax(m_oIcon, m_oAppObject, sDataSource
                                                                                                                        , rpt.Name, rpt.Definition
                                                                                                                        , rpt.RecordSetPattern
                                                                                                                        , reportTypes
                                                                                                                        , FaxDataParentIDTypes.Invoice
                                                                                                                        , m_invoiceID.ToString(), "Invoice Confirmation for " + m_sInvoiceNumber.ToString()
                                                                                                                        , m_iInvoiceMethod, rpt.LayoutType
                                                                                                                        , rpt.ScriptReferences, m_SchedulerConfiguration.ActiveReportsTimeout);
                        oFormEditFax.SendMultipleFaxes();
                    }
                }
            }            
        }

        #endregion FAX Methods

        #region Print Methods

        /// <summary>
        /// Runs the print work on a new thread and Joins it at once. The caller therefore blocks
        /// until printing, dialogs included, is finished and HasSelectedPrinter holds its final
        /// value.
        /// </summary>
        public void PrintReportsWithoutCreatingData(ArrayList Reports)
        {
            if (Reports == null)
            {
                // A null list prints the per-client report lists instead.
                Thread byClientPrintThread = new Thread(PrintReportsByClientWithoutCreatingDataThread); // Start the printing thread
                byClientPrintThread.Start();
                byClientPrintThread.Join();
                return;
            }
            
            //save printing to another thread
            Thread printThread = new Thread(PrintReportWithoutCreatingDataThread); // Start the printing thread
            printThread.Start(Reports);
            printThread.Join();
        }

        /// <summary>
        /// Printer choices are remembered across the whole run. The first report whose printer is
        /// missing or invalid opens the settings dialog. Every later such report reuses that
        /// printer, quantity and OK-or-cancel outcome without asking again.
        /// </summary>
        private void PrintReportsByClientWithoutCreatingDataThread()
        {
            // An empty result is treated below as having no default printer.
            string sDefaultPrinter = MyUtilities.GetDefaultPrinter(); // First, get the default printer   
            bool bHavePickedPrinter = false;
            bool bUseDefaultPrinter = false;
            string sPrinterName = "";
            int iQuantity = 0;
            bool bPrinterConfirmed = false;
            HasSelectedPrinter = false;

            List<string> extraReportDataPaths = new List<string>();
            foreach (string sDataSource in m_dcDataSourceReports.Keys)
            {
                if (m_dcDataSourceReports[sDataSource].Count == 0)
                {
                    MessageBox.Show("There are no invoice reports associated with this client, and there is no default invoice report set.", "No Invoice Reports", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }

                foreach (IActiveReport rpt in m_dcDataSourceReports[sDataSource])
                {
                    SchedulerActiveReport sRpt = null;
                    if (rpt is SchedulerActiveReport)
                    {
                        sRpt = (SchedulerActiveReport)rpt;
                    }
                    // Reports that only generate a data source save a copy and print nothing. The
                    // per-client path passes this client's file.
                    if (sRpt != null && sRpt.GenerateDataSourceOnly && !string.IsNullOrEmpty(m_SchedulerConfiguration.ReportDataSourcePath))
                    {
                        ReportingHelper.SaveReportDataSourceAndAddDataSourceInfo(sRpt,
                            m_SchedulerConfiguration.ReportDataSourcePath,
                            sDataSource,
                            m_oUser,
                            m_oDataAccess);
                        continue;
                    }

                    bool bPrintReport = true;
                    // A dialog is needed when the report wants the default printer but none was
                    // found, or when it names a printer that GetValidPrinter rejects.
                    if ((rpt.DefaultPrinter && sDefaultPrinter.Length == 0) || (!rpt.DefaultPrinter && !MyUtilities.GetValidPrinter(rpt.PrinterName)))
                    {
                        if (!bHavePickedPrinter)
                        {
                            FormReportSettingsNotView printDialog = new FormReportSettingsNotView(m_SchedulerConfiguration, rpt); // Get printer settings dialog
                            DialogResult result = printDialog.ShowDialog();
                            // The dialog's values are kept even when it is cancelled.
                            // bHavePickedPrinter is set either way, so after a cancel nobody is
                            // asked again and every later report that needs a printer is skipped.
                            bUseDefaultPrinter = printDialog.IActiveReport.DefaultPrinter;
                            sPrinterName = printDialog.IActiveReport.PrinterName;
                            iQuantity = printDialog.IActiveReport.QuantityToPrint;
                            bHavePickedPrinter = true;
                            if (result == DialogResult.OK)
                            {
                                bPrinterConfirmed = true;
                            }
                            else
                            {
                                bPrinterConfirmed = false;
                            }
                            printDialog.Dispose();
                            printDialog.Close();
                        }
                        if (bHavePickedPrinter)
                        {
                            rpt.DefaultPrinter = bUseDefaultPrinter;
                            rpt.PrinterName = sPrinterName;
                            rpt.QuantityToPrint = iQuantity;
                        }
                        bPrintReport = bPrinterConfirmed;
                    }

                    // A report set to the default printer prints to the default found at the
                    // start, which overrides any stored name.
                    if (rpt.DefaultPrinter)
                    {
                        rpt.PrinterName = sDefaultPrinter;
                    }
                    // A report that already has a valid printer prints without a dialog. Others
                    // print only if the dialog in this run was confirmed.
                    if (bPrintReport)
                    {                        
                        HasSelectedPrinter = true;
                        // Settings are rebuilt for each report, and QuantityToPrint is narrowed to
                        // short for Copies.
                        m_oPrinterSettings = new PrinterSettings();
                        m_oPrinterSettings.PrinterName = rpt.PrinterName;
                        m_oPrinterSettings.Copies = (short)rpt.QuantityToPrint;

                        string sTheDataSourcePath = sDataSource;
                        // The copy goes in the data file's folder under a fresh GUID name, so
                        // C:\Data\a.xml gives C:\Data\<new guid>.xml. The path must contain a
                        // backslash, or Substring gets -1 and throws.
                        string currentInvoiceXmlFile = sTheDataSourcePath.Substring(0, sTheDataSourcePath.LastIndexOf(@"\")) + @"\" + Guid.NewGuid().ToString()
                                                                                                                            + ".xml";
                        // If no XML file exists
                        if (!File.Exists(sTheDataSourcePath) && m_oCurrentInvoice !=null)
                        {
                            string sInvoice = m_oCurrentInvoice.GenerateXML();

                            StreamWriter writer;
                            writer = new StreamWriter(sTheDataSourcePath);
                            writer.Write(sInvoice);
                            writer.Flush();
                            writer.Close();
                        }

                        if (File.Exists(sTheDataSourcePath))
                        {
                            // Printing reads this copy, and the copy is recorded so it can be
                            // deleted after the run.
                            File.Copy(sTheDataSourcePath, currentInvoiceXmlFile, true);
                            extraReportDataPaths.Add(currentInvoiceXmlFile);
                        }
                        ReportingShared.PrintReport(currentInvoiceXmlFile, rpt.Name, rpt.Definition, rpt.RecordSetPattern, m_oAllReports,
                                                                    m_oPrinterSettings, false, rpt.ReportPrinterSettings, rpt.ReportPageSettings
                                                                    , rpt.LayoutType, rpt.ScriptReferences, m_oDataAccess);
                    }
                }
            }

            // The copies join the path list so that DeleteSourceFiles removes them together with
            // the client data files.
            extraReportDataPaths.ForEach(extraPath =>
            {
                AddDataSourcePath(extraPath);
            });

            DeleteSourceFiles();
        }

        /// <summary>
        /// Unlike the by-client version, each report needing a printer gets its own dialog, and
        /// each printable report is printed once per registered path. HasSelectedPrinter is
        /// overwritten for each report, so it reflects only the last report that was not data-only.
        /// </summary>
        private void PrintReportWithoutCreatingDataThread(object ReportList)
        {
            string sDefaultPrinter = MyUtilities.GetDefaultPrinter(); // First, get the default printer   
            ArrayList reportList = (ArrayList)ReportList;
            List<string> extraReportDataPaths = new List<string>();
            foreach (IActiveReport rpt in reportList)
            {
                SchedulerActiveReport sRpt = null;
                if (rpt is SchedulerActiveReport)
                {
                    sRpt = (SchedulerActiveReport)rpt;
                }
                if (sRpt != null && sRpt.GenerateDataSourceOnly && !string.IsNullOrEmpty(m_SchedulerConfiguration.ReportDataSourcePath))
                {
                    // Count consecutive cursor calls visit every index once, wherever the cursor
                    // starts: with 3 paths and the cursor at 1, they give 2, 0, 1.
                    for (int i = 0; i < m_sDataSourcePaths.Count; i++)
                    {
                        int iDataSourceNum = GetCurrentPrintInvoiceNumber();
                        ReportingHelper.SaveReportDataSourceAndAddDataSourceInfo(sRpt,
                            m_SchedulerConfiguration.ReportDataSourcePath,
                            m_sDataSourcePaths[iDataSourceNum].ToString(),
                            m_oAppObject.User,
                            m_oDataAccess);
                    }
                    continue;
                }

                // Defaults to OK so that reports with a usable printer print without a dialog.
                DialogResult result = DialogResult.OK;
                if ((rpt.DefaultPrinter && sDefaultPrinter.Length == 0) || (!rpt.DefaultPrinter && !MyUtilities.GetValidPrinter(rpt.PrinterName)))
                {
                    FormReportSettingsNotView printDialog = new FormReportSettingsNotView(m_SchedulerConfiguration, rpt); // Get printer settings dialog
                    result = printDialog.ShowDialog();
                    // Dialog values are written back to the report even on cancel, so its stored
                    // printer settings change either way.
                    rpt.DefaultPrinter = printDialog.IActiveReport.DefaultPrinter;
                    rpt.PrinterName = printDialog.IActiveReport.PrinterName;
                    rpt.QuantityToPrint = printDialog.IActiveReport.QuantityToPrint;
                    printDialog.Dispose();
                    printDialog.Close();
                    printDialog = null;
                }
                if (rpt.DefaultPrinter)
                {
                    rpt.PrinterName = sDefaultPrinter;
                }
                if (result == DialogResult.OK)
                {
                    m_oPrinterSettings = new PrinterSettings();
                    m_oPrinterSettings.PrinterName = rpt.PrinterName;

                    // Uses the same full cycle as above, so each path is printed once per report,
                    // in an order set by where earlier calls left the cursor.
                    for (int i = 0; i < m_sDataSourcePaths.Count; i++)
                    {
                        int iDataSourceNum = GetCurrentPrintInvoiceNumber();

                        m_oPrinterSettings.Copies = (short)rpt.QuantityToPrint;
                        string sTheDataSourcePath = m_sDataSourcePaths[iDataSourceNum];
                        // Uses the same temporary-copy scheme as the by-client path: the data
                        // file's folder plus a new GUID name.
                        string currentInvoiceXmlFile = sTheDataSourcePath.Substring(0, sTheDataSourcePath.LastIndexOf(@"\")) + @"\" + Guid.NewGuid().ToString()
                                                                                                                            + ".xml";
                        // If no XML file exists
                        if (!File.Exists(sTheDataSourcePath) && m_oCurrentInvoice != null)
                        {
                            string sInvoice = m_oCurrentInvoice.GenerateXML();

                            StreamWriter writer;
                            writer = new StreamWriter(sTheDataSourcePath);
                            writer.Write(sInvoice);
                            writer.Flush();
                            writer.Close();
                        }

                        if (File.Exists(sTheDataSourcePath))
                        {
                            File.Copy(sTheDataSourcePath, currentInvoiceXmlFile, true);
                            extraReportDataPaths.Add(currentInvoiceXmlFile);
                        }
                        ReportingShared.PrintReport(currentInvoiceXmlFile, rpt.Name, rpt.Definition, rpt.RecordSetPattern, m_oAllReports,
                                                                            m_oPrinterSettings, false, rpt.ReportPrinterSettings, rpt.ReportPageSettings, rpt.LayoutType
                                                                            , rpt.ScriptReferences, m_oDataAccess);
                    }
                    HasSelectedPrinter = true;
                }
                else
                {
                    HasSelectedPrinter = false;
                }
            }

            // Deferred until here because adding copies during the loop would grow Count and
            // change the cursor's modulo mid-run. Afterwards the copies are deleted along with the
            // originals.
            extraReportDataPaths.ForEach(extraPath =>
            {
                AddDataSourcePath(extraPath);
            });

            DeleteSourceFiles();
        }

        #endregion Print Methods

        #endregion Public Methods

        #region Properties

        /// <summary>
        /// Result of the most recently shown viewer; false until a viewer has been shown.
        /// </summary>
        public bool PrintClicked
        {
            get
            {
                return m_PrintClicked;
            }
        }

        #endregion
    }
}
