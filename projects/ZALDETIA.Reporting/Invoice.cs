/*
 * Shows a generated report in a window with a menu for exporting, faxing or emailing, a button
 * that launches a configured external application, and a panel of large buttons for tablet mode.
 * The caller sets InTabletMode, QuoteIsReadOnly and TabletModeAction, then calls Initialize, then
 * calls one of the DisplayReport overloads. Initialize reads those three properties, so setting
 * them later has no effect on the layout. DisplayReport either takes a ready report wrapper or
 * builds one through ReportHelper, and SetDocumentInViewer then puts it in a fresh viewer. Once
 * the window closes, the caller reads ReportPrinted, ReportExported, TabletModeAction, PDFLocation
 * and Signatures, which the handlers set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ZALDETIA.ActiveReports;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.Errorhandler;
using ZALDETIA.IDataAccess;
using ZALDETIA.IReportInterface;
using WeltaRia;
using WeltaRia.ProgrammingPoints;

namespace ZALDETIA.Reporting {
    public class Invoice : System.Windows.Forms.Form, ZALDETIA.IReportInterface.IReportViewerInterface {
        #region member variables
        /// <summary>
        /// The bounds set through FormLocation and FormSize. Invoice_Shown applies them again in
        /// tablet mode, and Invoice_Closing overwrites them with the window's final bounds.
        /// </summary>
        System.Drawing.Point m_pFormLocation;
        System.Drawing.Size m_sFormSize;
        bool bAllowFax;
        private string m_sPath;
        private string m_sReportName;
        private string m_sXMLDefinition;
        private string m_sRecordSetPattern;
        private TormeVex.ActiveReportList m_alAllActiveReports;
        Guid gID;
        string sQuoteNumber;
        ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
        /// <summary>
        /// Becomes true only when the viewer reports a click on its print tool (ID 2); the tablet
        /// Print button does not set it.
        /// </summary>
        bool m_bReportPrinted;
        private WeltaRia.ProgrammingPoints.AProgrammingPoints m_oProgrammingPoints;
        TormeVex.Quotation.clsQuotation m_oQuote;
        /// <summary>
        /// The report shown in the viewer. It is replaced by each DisplayReport call and released
        /// through ReportHelper.DisposeReport in Dispose.
        /// </summary>
        private ZALDETIA.ActiveReports.ActiveReportWrapper m_oActiveReport;
        private bool m_bInTabletMode;
        /// <summary>
        /// A copy of TabletModeAction taken in Initialize. Invoice_Closing tests this copy, so a
        /// Sign request from the caller still produces a PDF even after a button handler has
        /// changed TabletModeAction.
        /// </summary>
        private TabletReportViewerAction m_eOriginalTabletModeAction;
        #endregion
        #region windows control stuff
        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.MenuItem menuItem1;
        private System.Windows.Forms.MenuItem menuItem2;
        private System.Windows.Forms.MenuItem menuItemExportPDF;
        private System.Windows.Forms.MenuItem menuItemExportRTF;
        private System.Windows.Forms.MenuItem menuItemExportText;
        private System.Windows.Forms.MenuItem menuItemClose;
        private ActiveReportViewer viewer1;
        private System.ComponentModel.IContainer components;
        private MenuItem menuItemExportTIFF;
        private MenuItem menuItemFaxReport;
        private ToolStrip toolStrip1;
        private ToolStripButton toolStripButtonExport;
        private Panel pnlTablet;
        private Button btnTabletExport;
        private Button btnTabletSign;
        private Button btnTabletPrint;
        private Button btnTabletEmail;
        private Panel pnlReport;

        #endregion
        #region Events
        /// <summary>
        /// Raised from Invoice_Closing, after the final bounds are saved and after any PDF needed
        /// for signing has been written.
        /// </summary>
        public event System.EventHandler InvoiceClosing;
        public event System.EventHandler FaxInvoice;
        /// <summary>
        /// Called after a special order contract prints successfully. If no handler is attached, or
        /// the handler returns false, a save error message is shown.
        /// </summary>
        public event ZALDETIA.IReportInterface.SaveQuoteHandler SaveQuote;
        #endregion
        #region Public Properties

        /// <summary>
        /// Both properties read through m_oActiveReport, so they fail with a null reference until a
        /// report has been set.
        /// </summary>
        public ActiveReportLayoutType LayoutType {
            get { return m_oActiveReport.LayoutType; }
        }

        public List<ScriptReference> ScriptReferences {
            get { return m_oActiveReport.ScriptReferences; }
        }

        /// <summary>
        /// Turning tablet mode on removes the border and leaves the maximized state set by the
        /// designer, so that FormLocation and FormSize take effect. Turning it off does not restore
        /// the border or the maximized state.
        /// </summary>
        public bool InTabletMode {
            get { return m_bInTabletMode; }
            set {
                if (value) {
                    FormBorderStyle = System.Windows.Forms.FormBorderStyle.None; 
                    WindowState = FormWindowState.Normal;
                }
                m_bInTabletMode = value;
            }
        }
        private Button btnTabletCancel;

        /// <summary>
        /// The result the caller reads after closing: Sign once signatures are captured, Email
        /// after the PDF is written, and None on Cancel. Otherwise it keeps the value the caller
        /// gave it.
        /// </summary>
        public TabletReportViewerAction TabletModeAction { get; set; }

        /// <summary>
        /// Holds the PDF file path. DoExportTabletAction fills it in, or Invoice_Closing does with
        /// a temp file when signing was requested.
        /// </summary>
        public string PDFLocation { get; set; }

        public List<SignedDocumentSignature> Signatures { get; set; }

        public bool QuoteIsReadOnly { get; set; }
        #endregion

        #region Constructors + Destructors
        /// <summary>
        /// The Shown handler is attached here so that the bounds and the bring-to-front step run on
        /// every show.
        /// </summary>
        public Invoice() {
            InitializeComponent();
            bAllowFax = false;
            m_bReportPrinted = false;
            Shown += Invoice_Shown;
        }
        /// <summary>
        /// In tablet mode the stored bounds are applied again once the window is visible. Setting
        /// TopMost to true and then false raises the window to the front without keeping it above
        /// other windows.
        /// </summary>
        private void Invoice_Shown(object sender, EventArgs e) {
            if (InTabletMode) {
                Location = m_pFormLocation;
                Size = m_sFormSize;
            }
            TopMost = true;
            TopMost = false;
        }
        #endregion
        #region Initialization
        /// <summary>
        /// Export menu items follow the application config. If AppObject or its AppConfig is null,
        /// the menu keeps its designer defaults and the external launch button stays hidden.
        /// </summary>
        public void Initialize(ZALDETIA.ApplicationObject.clsApplicationObject AppObject, TormeVex.Quotation.clsQuotation Quote, WeltaRia.ProgrammingPoints.AProgrammingPoints ProgrammingPoints) {
            bool buttonexportvisibility = false;
            m_oAppObject = AppObject;

            if(m_oAppObject != null && m_oAppObject.AppConfig != null) {
                menuItemExportPDF.Visible = m_oAppObject.AppConfig.AllowPdfExportForReports;
                menuItemExportRTF.Visible = m_oAppObject.AppConfig.AllowRtfExportForReports;
                menuItemExportText.Visible = m_oAppObject.AppConfig.AllowTextExportForReports;
                menuItemExportTIFF.Visible = m_oAppObject.AppConfig.AllowTiffExportForReports;

                if(m_oAppObject.AppConfig != null && m_oAppObject.AppConfig.ApplicationIconActual != null) {
                    Icon = m_oAppObject.AppConfig.ApplicationIconActual;
                }

                // The security check decides whether the external launch button is visible. Its
                // toolbar is shown only when the check passes and the form is in tablet mode.
                buttonexportvisibility = m_oAppObject.User.ValidateSecurity("ReportingExternalAppLaunch1");
                toolStripButtonExport.Visible = buttonexportvisibility;
                toolStripButtonExport.Text = m_oAppObject.AppConfig.ReportingExternalAppLaunchButtonCaption1;

                // With the email queue turned on, the fax menu item is relabelled Email and made
                // visible through AllowFax.
                if(m_oAppObject.AppConfig.UseEmailQueueForReports) {
                    AllowFax = true;
                    menuItemFaxReport.Text = ReportingARResources.Strings.Email;
                }
            }

            toolStrip1.Visible = buttonexportvisibility && InTabletMode;

            pnlTablet.Visible = InTabletMode;

            // In tablet mode the whole main menu is cleared, so export and close are reached only
            // through the tablet panel. Sign is disabled for a read-only quote.
            if (InTabletMode) {
                mainMenu1.MenuItems.Clear();
                btnTabletSign.Enabled = !QuoteIsReadOnly;
            }

            m_oProgrammingPoints = ProgrammingPoints;
            m_oQuote = Quote;
            // Taken last, so the copy holds whatever the caller set before calling Initialize.
            m_eOriginalTabletModeAction = TabletModeAction;
        }
        #endregion Initialization
        #region Windows Form Designer generated code
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing) {
            // DisposeReport takes the field by ref, so it can release the report and reset the
            // field itself.
            if (disposing) {
                ReportHelper.DisposeReport(ref m_oActiveReport);

                if (viewer1 != null) {
                    viewer1.Dispose();
                    viewer1 = null;
                }
                mainMenu1.Dispose();
                menuItem1.Dispose();
                menuItem2.Dispose();
                menuItemExportPDF.Dispose();
                menuItemExportRTF.Dispose();
                menuItemExportText.Dispose();
                menuItemClose.Dispose();
                menuItemExportTIFF.Dispose();
                menuItemFaxReport.Dispose();

                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Invoice));
            this.mainMenu1 = new System.Windows.Forms.MainMenu(this.components);
            this.menuItem1 = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.menuItemExportPDF = new System.Windows.Forms.MenuItem();
            this.menuItemExportTIFF = new System.Windows.Forms.MenuItem();
            this.menuItemExportRTF = new System.Windows.Forms.MenuItem();
            this.menuItemExportText = new System.Windows.Forms.MenuItem();
            this.menuItemFaxReport = new System.Windows.Forms.MenuItem();
            this.menuItemClose = new System.Windows.Forms.MenuItem();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripButtonExport = new System.Windows.Forms.ToolStripButton();
            this.pnlTablet = new System.Windows.Forms.Panel();
            this.btnTabletCancel = new System.Windows.Forms.Button();
            this.btnTabletExport = new System.Windows.Forms.Button();
            this.btnTabletSign = new System.Windows.Forms.Button();
            this.btnTabletPrint = new System.Windows.Forms.Button();
            this.btnTabletEmail = new System.Windows.Forms.Button();
            this.pnlReport = new System.Windows.Forms.Panel();
            this.toolStrip1.SuspendLayout();
            this.pnlTablet.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainMenu1
            // 
            this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuItem1});
            // 
            // menuItem1
            // 
            this.menuItem1.Index = 0;
            this.menuItem1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuItem2,
            this.menuItemFaxReport,
            this.menuItemClose});
            resources.ApplyResources(this.menuItem1, "menuItem1");
            // 
            // menuItem2
            // 
            this.menuItem2.Index = 0;
            this.menuItem2.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuItemExportPDF,
            this.menuItemExportTIFF,
            this.menuItemExportRTF,
            this.menuItemExportText});
            resources.ApplyResources(this.menuItem2, "menuItem2");
            // 
            // menuItemExportPDF
            // 
            this.menuItemExportPDF.Index = 0;
            resources.ApplyResources(this.menuItemExportPDF, "menuItemExportPDF");
            this.menuItemExportPDF.Click += new System.EventHandler(this.menuItemExportPDF_Click);
            // 
            // menuItemExportTIFF
            // 
            this.menuItemExportTIFF.Index = 1;
            resources.ApplyResources(this.menuItemExportTIFF, "menuItemExportTIFF");
            this.menuItemExportTIFF.Click += new System.EventHandler(this.menuItemExportTIFF_Click);
            // 
            // menuItemExportRTF
            // 
            this.menuItemExportRTF.Index = 2;
            resources.ApplyResources(this.menuItemExportRTF, "menuItemExportRTF");
            this.menuItemExportRTF.Click += new System.EventHandler(this.menuItemExportRTF_Click);
            // 
            // menuItemExportText
            // 
            this.menuItemExportText.Index = 3;
            resources.ApplyResources(this.menuItemExportText, "menuItemExportText");
            this.menuItemExportText.Click += new System.EventHandler(this.menuItemExportText_Click);
            // 
            // menuItemFaxReport
            // 
            this.menuItemFaxReport.Index = 1;
            resources.ApplyResources(this.menuItemFaxReport, "menuItemFaxReport");
            this.menuItemFaxReport.Click += new System.EventHandler(this.menuItemFaxReport_Click);
            // 
            // menuItemClose
            // 
            this.menuItemClose.Index = 2;
            resources.ApplyResources(this.menuItemClose, "menuItemClose");
            this.menuItemClose.Click += new System.EventHandler(this.menuItemClose_Click);
            // 
            // toolStrip1
            // 
            resources.ApplyResources(this.toolStrip1, "toolStrip1");
            this.toolStrip1.BackColor = System.Drawing.Color.Transparent;
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButtonExport});
            this.toolStrip1.Name = "toolStrip1";
            // 
            // toolStripButtonExport
            // 
            this.toolStripButtonExport.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.toolStripButtonExport, "toolStripButtonExport");
            this.toolStripButtonExport.Name = "toolStripButtonExport";
            this.toolStripButtonExport.Click += new System.EventHandler(this.toolStripButtonExport_Click);
            // 
            // pnlTablet
            // 
            this.pnlTablet.Controls.Add(this.btnTabletCancel);
            this.pnlTablet.Controls.Add(this.btnTabletExport);
            this.pnlTablet.Controls.Add(this.btnTabletSign);
            this.pnlTablet.Controls.Add(this.btnTabletPrint);
            this.pnlTablet.Controls.Add(this.btnTabletEmail);
            resources.ApplyResources(this.pnlTablet, "pnlTablet");
            this.pnlTablet.Name = "pnlTablet";
            // 
            // btnTabletCancel
            // 
            resources.ApplyResources(this.btnTabletCancel, "btnTabletCancel");
            this.btnTabletCancel.Name = "btnTabletCancel";
            this.btnTabletCancel.TabStop = false;
            this.btnTabletCancel.UseVisualStyleBackColor = true;
            this.btnTabletCancel.Click += new System.EventHandler(this.btnTabletCancel_Click);
            // 
            // btnTabletExport
            // 
            resources.ApplyResources(this.btnTabletExport, "btnTabletExport");
            this.btnTabletExport.Name = "btnTabletExport";
            this.btnTabletExport.TabStop = false;
            this.btnTabletExport.UseVisualStyleBackColor = true;
            this.btnTabletExport.Click += new System.EventHandler(this.btnTabletExport_Click);
            // 
            // btnTabletSign
            // 
            resources.ApplyResources(this.btnTabletSign, "btnTabletSign");
            this.btnTabletSign.Name = "btnTabletSign";
            this.btnTabletSign.TabStop = false;
            this.btnTabletSign.UseVisualStyleBackColor = true;
            this.btnTabletSign.Click += new System.EventHandler(this.btnTabletSign_Click);
            // 
            // btnTabletPrint
            // 
            resources.ApplyResources(this.btnTabletPrint, "btnTabletPrint");
            this.btnTabletPrint.Name = "btnTabletPrint";
            this.btnTabletPrint.TabStop = false;
            this.btnTabletPrint.UseVisualStyleBackColor = true;
            this.btnTabletPrint.Click += new System.EventHandler(this.btnTabletPrint_Click);
            // 
            // btnTabletEmail
            // 
            resources.ApplyResources(this.btnTabletEmail, "btnTabletEmail");
            this.btnTabletEmail.Name = "btnTabletEmail";
            this.btnTabletEmail.TabStop = false;
            this.btnTabletEmail.UseVisualStyleBackColor = true;
            this.btnTabletEmail.Click += new System.EventHandler(this.btnTabletEmail_Click);
            // 
            // pnlReport
            // 
            resources.ApplyResources(this.pnlReport, "pnlReport");
            this.pnlReport.Name = "pnlReport";
            // 
            // Invoice
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlReport);
            this.Controls.Add(this.pnlTablet);
            this.Controls.Add(this.toolStrip1);
            this.Menu = this.mainMenu1;
            this.Name = "Invoice";
            this.WindowState = System.Windows.Forms.FormWindowState.Maximized;
            this.Closing += new System.ComponentModel.CancelEventHandler(this.Invoice_Closing);
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.pnlTablet.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region public properties
        /// <summary>
        /// Reports a click on the viewer's print tool. It is false until that tool is used.
        /// </summary>
        public bool ReportPrinted {
            get { return m_bReportPrinted; }
        }
        /// <summary>
        /// ReportExported is set by the export handlers, and ReportViewed by SetDocumentInViewer.
        /// PageCount is not assigned in this class.
        /// </summary>
        public bool ReportExported { get; private set; }
        public bool ReportViewed { get; private set; }
        public int PageCount { get; private set; }

        public System.Drawing.Point FormLocation {
            get { return m_pFormLocation; }
            // The setter stores the point and also moves the window right away. Invoice_Shown
            // applies the point again in tablet mode.
            set { m_pFormLocation = value; Location = m_pFormLocation; }
        }
        public System.Drawing.Size FormSize {
            get { return m_sFormSize; }
            set { m_sFormSize = value;Size = m_sFormSize; }
        }
        public System.Guid ID {
            get { return gID; }
            set { gID = value; }
        }
        public string DataPath {
            get { return m_sPath; }
        }
        public string QuoteNumber {
            get { return sQuoteNumber; }
            set { sQuoteNumber = value; }
        }
        public TormeVex.Quotation.clsQuotation Quote {
            get { return m_oQuote; }
            set { m_oQuote = value; }
        }
        public string ReportName { get { return m_sReportName; } }
        public string XMLDefinition { get { return m_sXMLDefinition; } }
        public string RecordSetPattern { get { return m_sRecordSetPattern; } }
        public TormeVex.ActiveReportList AllActiveReports { get { return m_alAllActiveReports; } }
        public bool FaxReportOnly {
            set {
            }
        }
        /// <summary>
        /// Passing true shows the fax or email menu item. Passing false does not hide an item that
        /// is already visible.
        /// </summary>
        public bool AllowFax {
            set {
                bAllowFax = value;
                if (value) {
                    menuItemFaxReport.Visible = true;
                }
            }
        }
        #endregion

        #region report generation
        /// <summary>
        /// Takes a report that was already built. The path, name and definition fields keep their
        /// earlier values.
        /// </summary>
        public void DisplayReport(ZALDETIA.ActiveReports.ActiveReportWrapper activeReport) {
            m_oActiveReport = activeReport;
            SetDocumentInViewer();
        }

        /// <summary>
        /// Builds the report from the given definition and data pattern, then shows it. It returns
        /// false if the report has an expression error message or if any exception is thrown. When
        /// there is an error message, that message is shown, DataPath becomes empty, and the viewer
        /// is left unchanged.
        /// </summary>
        public bool DisplayReport(string Path, string ReportName, string XMLDefinition, string RecordSetPattern, TormeVex.ActiveReportList AllActiveReports, TormeVex.ActiveReportLayoutType LayoutType, List<ScriptReference> ScriptReferences) {
            bool bSuccess = true;

            // Cleared first so that if GenerateReport throws, the field does not still point at a
            // report from an earlier call.
            m_oActiveReport = null;

            try {
                m_sPath = Path;
                m_sReportName = ReportName;
                m_sXMLDefinition = XMLDefinition;
                m_sRecordSetPattern = RecordSetPattern;
                m_alAllActiveReports = AllActiveReports;
                this.Text = ReportName;
                // Stays null when there is no config, and is passed to GenerateReport as null in
                // that case.
                int? nTimeout = null;

                if(m_oAppObject != null && m_oAppObject.AppConfig != null) {
                    nTimeout = m_oAppObject.AppConfig.ActiveReportsTimeout;
                }

                m_oActiveReport = ReportHelper.GenerateReport(m_sPath, true, m_sXMLDefinition, m_sRecordSetPattern, m_alAllActiveReports, false, LayoutType, ScriptReferences, nTimeout);

                if (m_oActiveReport.ExpressionErrorMessage == null || m_oActiveReport.ExpressionErrorMessage.Length == 0) {
                    SetDocumentInViewer();
                }else {
                    ReportHelper.DisplayTimeoutMessageBox(m_oActiveReport.ExpressionErrorMessage);
                    m_sPath = "";
                    bSuccess = false;
                }
            } catch (System.Exception except) {
                ZALDETIA.Errorhandler.ErrorHandler handler = new ErrorHandler(except);
                handler.ShowDialog(this);
                bSuccess = false;
            }
            return bSuccess;
        }

        /// <summary>
        /// Builds a new viewer for the report's layout type each time, because the layout type can
        /// differ between calls. The old viewer is taken out of the panel before it is disposed, so
        /// the panel never holds a disposed control.
        /// </summary>
        private void SetDocumentInViewer() {
            if (viewer1 != null) {
                // The old viewer control is removed from the panel and the old viewer is disposed
                // before it is replaced.
                pnlReport.Controls.Remove(viewer1.ViewerControl);
                viewer1.Dispose();
            }

            viewer1 = new ZALDETIA.ActiveReports.ActiveReportViewer(m_oActiveReport.LayoutType);
            // Sends viewer tool clicks to viewer1_ToolClick, which handles the print, email and
            // special order contract tools.
            viewer1.ToolClickHandler = viewer1_ToolClick;
            viewer1.ViewerControl.Dock = DockStyle.Fill;
            pnlReport.Controls.Add(viewer1.ViewerControl);

            bool bShowRPPButtons = false;
            string sRetailQuoteTermLower = string.Empty;

            // Without an application object, the special buttons stay off and the caption passed
            // to the viewer is empty.
            if (m_oAppObject != null) {
                bShowRPPButtons = m_oAppObject.AppConfig.DisplaySpecialReportButtons;
                sRetailQuoteTermLower = m_oAppObject.AppConfig.SystemNameRetailQuoteSingularCaps;
            }
            // The viewer's own toolbar is hidden in tablet mode, where the tablet panel takes its
            // place.
            viewer1.SetToolbarVisibility(!InTabletMode);
            viewer1.HandleInvoiceFormUI(bShowRPPButtons, sRetailQuoteTermLower);
            viewer1.SetDocument(m_oActiveReport);

            ReportViewed = true;
        }
        #endregion
        #region button handlers
        /// <summary>
        /// Each export handler asks the user for a file and sets ReportExported once the export
        /// call returns without throwing.
        /// </summary>
        private void menuItemExportPDF_Click(object sender, System.EventArgs e) {
            viewer1.GetDocument().ExportPDFToUserSpecifiedFile(this);
            ReportExported = true;
        }
        private void menuItemExportRTF_Click(object sender, System.EventArgs e) {
            viewer1.GetDocument().ExportRTFToUserSpecifiedFile(this);
            ReportExported = true;
        }
        private void menuItemExportText_Click(object sender, System.EventArgs e) {
            viewer1.GetDocument().ExportTextToUserSpecifiedFile(this);
            ReportExported = true;
        }
        private void menuItemClose_Click(object sender, EventArgs e) {
            Close();
        }
        /// <summary>
        /// Saves the final bounds so the caller can reopen the window in the same place. If the
        /// caller asked for Sign and no PDF path is set yet, the report is exported to a new temp
        /// file, which GetTempFileName creates empty and the export then overwrites.
        /// </summary>
        private void Invoice_Closing(object sender, CancelEventArgs e) {
            m_pFormLocation = this.Location;
            m_sFormSize = this.Size;

            if (m_eOriginalTabletModeAction == TabletReportViewerAction.Sign && string.IsNullOrEmpty(PDFLocation)) {
                PDFLocation = System.IO.Path.GetTempFileName();
                viewer1.GetDocument().ExportPDFToFile(PDFLocation);
            }
            if(this.InvoiceClosing != null) {
                InvoiceClosing(this,new System.EventArgs());
            }
        }
        #endregion

        private void menuItemExportTIFF_Click(object sender, EventArgs e) {
            viewer1.GetDocument().ExportTIFFToUserSpecifiedFile(this, true);
            ReportExported = true;
        }

        /// <summary>
        /// Only raises the event; sending the report is left to the handler.
        /// </summary>
        private void menuItemFaxReport_Click(object sender, EventArgs e) {
            if (FaxInvoice != null) {
                FaxInvoice.Invoke(this, System.EventArgs.Empty);
            }
        }

        /// <summary>
        /// Handles viewer tool clicks by ID. ID 2 marks the report as printed, 9993 sends email
        /// through the programming points, and 9994 prints the special order contract. Any other ID
        /// does nothing. Ampersands are removed from the caption before it is used as a message
        /// title.
        /// </summary>
        private void viewer1_ToolClick(long ToolID, string ToolCaption) {
            const long REPORTFORM_PRINT_CONTROL_ID = 2; 
            const long RPP_BUTTON_SEND_EMAIL = 9993;
            const long RPP_BUTTON_PRINT_SPOC = 9994;

            if (ToolID == REPORTFORM_PRINT_CONTROL_ID) {
                m_bReportPrinted = true;
            } else if (ToolID == RPP_BUTTON_SEND_EMAIL) {
                ReportFormIntegrationParameters oParams = new ReportFormIntegrationParameters(viewer1.GetDocument(), m_oAppObject, m_oQuote);
                m_oProgrammingPoints.SendEmailFromReportForm(oParams);
                if (!string.IsNullOrEmpty(oParams.Message)) {
                    ZALDETIABox.Show(oParams.Message, ToolCaption.Replace("&", ""));
                }
            } else if (ToolID == RPP_BUTTON_PRINT_SPOC) {
                // The lock check runs unless the config keeps external users' quotes local only
                // and the user is not a manufacturer. A locked quote stops the print and shows the
                // locked message.
                string strErrorMsg = string.Empty;
                if (!m_oAppObject.AppConfig.ExternalUserAlwaysSaveQuotesLocalOnly || m_oAppObject.User.Manufacturer) {
                    if (IsQuoteLocked(m_oQuote.QuotationID)) {
                        strErrorMsg = ReportingARResources.Strings.QuoteIsLocked;
                    }
                }

                if (string.IsNullOrEmpty(strErrorMsg)) {
                    ReportFormIntegrationParameters oParams = new ReportFormIntegrationParameters(viewer1.GetDocument(), m_oAppObject, m_oQuote);
                    // If the print succeeds, the quote is saved through SaveQuote. If it fails,
                    // either the add contact dialog is shown or the message returned by the
                    // programming points is shown as an error.
                    if (m_oProgrammingPoints.PrintSpecialOrderContractFromReportForm(oParams)) {
                        if (SaveQuote == null || !SaveQuote(m_oQuote)) {
                            strErrorMsg = ReportingARResources.Strings.UnableToSaveQuotePleaseContactYourSystemAdministrator;
                        }
                    } else {
                        if (oParams.DisplayAddContactMessage) {
                            FENMEROMessageBox oMsg = new FENMEROMessageBox();
                            oMsg.Caption = ReportingARResources.Strings.PrintSpecialOrderContract;
                            oMsg.Text = oParams.Message;

                            FENMEROMessageBoxButton oAddContactButton = new FENMEROMessageBoxButton();
                            oAddContactButton.IsCancelButton = false;
                            oAddContactButton.Text = string.Format(ReportingARResources.Strings.AddTeamMember, m_oAppObject.AppConfig.SystemNameContactSingular);
                            oAddContactButton.Value = "AddContact";
                            oAddContactButton.HelpText = ReportingARResources.Strings.ClickThisButtonToReturnToTheQuoteToAddA + m_oAppObject.AppConfig.SystemNameContactSingular + ReportingARResources.Strings.OrTeamMember;
                            oMsg.AddButton(oAddContactButton);

                            FENMEROMessageBoxButton oCancelButton = new FENMEROMessageBoxButton();
                            oCancelButton.IsCancelButton = false;
                            oCancelButton.Text = ReportingARResources.Strings.Cancel;
                            oCancelButton.Value = "Cancel";
                            oCancelButton.HelpText = ReportingARResources.Strings.ClickThisButtonToReturnTheQuoteReport;
                            oMsg.AddButton(oCancelButton);

                            string strResponse = oMsg.Show();

                            // Choosing Add Contact sets DialogResult to Retry, which closes a form
                            // shown modally and tells the caller to go back to the quote. Choosing
                            // Cancel leaves the report open.
                            if (strResponse == oAddContactButton.Value) {
                                this.DialogResult = System.Windows.Forms.DialogResult.Retry;
                            }
                        } else {
                            strErrorMsg = oParams.Message;
                        }
                    }
                }

                // One place to show every error from the special order contract path, whether it
                // came from the lock check, the save or the programming points.
                if (!string.IsNullOrEmpty(strErrorMsg)) {
                    ZALDETIABox.Show(strErrorMsg, ToolCaption.Replace("&", ""));
                }
            }
        }

        /// <summary>
        /// The checks run in order: an empty path, then a missing file, then a path ending in the
        /// programming point assembly name plus ".dll", which runs a function in process instead of
        /// starting a process. Otherwise the path is started with its arguments. For example,
        /// Parameter1 "a" and Parameter2 "b" give "a b", and Parameter2 is ignored when Parameter1
        /// is empty.
        /// </summary>
        private void toolStripButtonExport_Click(object sender, EventArgs e) {
            if (m_oAppObject.AppConfig.ReportingExternalAppLaunchPath1.Length == 0) {
                MessageBox.Show(ReportingARResources.Strings.ThereWasNoApplicationSpecifiedInYourConfigFilePleaseContactYourSystemAdministrator, ReportingARResources.Strings.ReportingExternalApplicationLaunch, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            if (System.IO.File.Exists(m_oAppObject.AppConfig.ReportingExternalAppLaunchPath1) == false) {
                MessageBox.Show(string.Format(ReportingARResources.Strings.TheFileDoesNotExistPleaseContactYourSystemAdministrator, m_oAppObject.AppConfig.ReportingExternalAppLaunchPath1), ReportingARResources.Strings.ReportingExternalApplicationLaunch, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            if (m_oAppObject.AppConfig.ReportingExternalAppLaunchPath1.EndsWith(m_oAppObject.AppConfig.ProgrammingPointAssembly + ".dll", StringComparison.CurrentCultureIgnoreCase)) {
                LaunchReportingExternalApp();
                return;
            }

            string Arguments = "";
            if (m_oAppObject.AppConfig.ReportingExternalAppLaunch1Parameter1 != string.Empty) {
                Arguments = m_oAppObject.AppConfig.ReportingExternalAppLaunch1Parameter1.ToString();
                if (m_oAppObject.AppConfig.ReportingExternalAppLaunch1Parameter2 != string.Empty) {
                    Arguments = Arguments + " " + m_oAppObject.AppConfig.ReportingExternalAppLaunch1Parameter2.ToString();
                }
            }

            try {
                System.Diagnostics.Process.Start(m_oAppObject.AppConfig.ReportingExternalAppLaunchPath1, Arguments);
            } catch (Exception startException) {
                MessageBox.Show(ReportingARResources.Strings.ThereWasAnErrorLaunchingTheApplication + startException.Message + "\n\n" + ReportingARResources.Strings.IfTheProblemPersistsPleaseContactYourSystemAdministrator, ReportingARResources.Strings.ReportingExternalApplicationLaunch, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Parameter1 names the function, and "CreateFileFromQuote" is the only name handled.
        /// Parameter2 is the export path. If the programming points object does not implement
        /// IExtraFunctions, the cast throws InvalidCastException, which is turned into a message
        /// naming the function and the path.
        /// </summary>
        private void LaunchReportingExternalApp() {
            try {
                string FunctionName = m_oAppObject.AppConfig.ReportingExternalAppLaunch1Parameter1.ToString();
                if (FunctionName != null && FunctionName == "CreateFileFromQuote") {
                    if (m_oQuote != null) {
                        string ExportFilePath = m_oAppObject.AppConfig.ReportingExternalAppLaunch1Parameter2.ToString();
                        var oIExtraFunctions = (IExtraFunctions)m_oProgrammingPoints;
                        oIExtraFunctions.CreateFileFromQuote(m_oQuote, ExportFilePath, m_oAppObject);
                    } else {
                        MessageBox.Show(ReportingARResources.Strings.NoOpenQuoteFoundPleaseOpenAQuoteBeforeUsingThisButton, ReportingARResources.Strings.ReportingExternalApplicationLaunch, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    }
                } else {
                    MessageBox.Show(ReportingARResources.Strings.ExtraFunctionNotFound + "(" + m_oAppObject.AppConfig.ReportingExternalAppLaunch1Parameter1.ToString() + ")", ReportingARResources.Strings.ReportingExternalApplicationLaunch, MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
            } catch (InvalidCastException) {
                MessageBox.Show(ReportingARResources.Strings.TheFunction + m_oAppObject.AppConfig.ReportingExternalAppLaunch1Parameter1.ToString() + ReportingARResources.Strings.DoesNotExistIn + m_oAppObject.AppConfig.ReportingExternalAppLaunchPath1, ReportingARResources.Strings.ReportingExternalApplicationLaunch, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Assumes the quote is locked until told otherwise. Manufacturers are checked through the
        /// SQL data access, and other users through an integer that is cast to LockReason. Only
        /// NotLocked and ExternalUserAlwaysSaveQuotesLocalOnly count as unlocked, so any other
        /// value, including an unknown one, counts as locked.
        /// </summary>
        bool IsQuoteLocked(Guid gQuoteID) {
            bool bIsQuoteLocked = true;
            LockReason eReason;

            if (m_oAppObject.User.Manufacturer) {
                eReason = m_oAppObject.RemoteDataAccessSQL.QuoteLocked(gQuoteID);
            } else {
                int nVal = 0;
                m_oAppObject.RemoteDataAccess.IsQuoteLocked(gQuoteID, ref nVal);
                eReason = (LockReason)nVal;
            }

            if (eReason == LockReason.NotLocked || eReason == LockReason.ExternalUserAlwaysSaveQuotesLocalOnly)
                bIsQuoteLocked = false;

            return bIsQuoteLocked;
        }

        private void btnTabletEmail_Click(object sender, EventArgs e) {
            DoExportTabletAction(TabletReportViewerAction.Email);
        }

        /// <summary>
        /// Prints from the report wrapper with the print dialog and a preview, and does not set
        /// ReportPrinted.
        /// </summary>
        private void btnTabletPrint_Click(object sender, EventArgs e) {
            m_oActiveReport.GetDocument().PrintDocument(ShowPrintDialog: true, ShowPreview: true, bTabletMode: false);
        }

        /// <summary>
        /// The signature dialog is placed over this form's bounds. A null result means no
        /// signatures were captured, so the form stays open and TabletModeAction is left as it was.
        /// </summary>
        private void btnTabletSign_Click(object sender, EventArgs e) {
            Signatures = SignatureCaptureStatic.GetSignatures(Quote.clientinfo.JobName, m_oAppObject.User.UserFullName, this.Left, this.Top, this.Width, this.Height, this.Icon, m_oAppObject.AppConfig.TouchQuoteSignatureWidth, m_oAppObject.AppConfig.TouchQuoteSignatureHeight);

            if (Signatures != null) {
                TabletModeAction = TabletReportViewerAction.Sign;
                Close();
            }
        }

        /// <summary>
        /// Reuses the PDF menu handler, so ReportExported is also set here.
        /// </summary>
        private void btnTabletExport_Click(object sender, EventArgs e) {
            menuItemExportPDF_Click(null, null);
        }

        /// <summary>
        /// Writes the PDF to a "localreports" folder next to the running assembly, creating the
        /// folder if it is missing. The file name is built from the quotation name, an underscore,
        /// the quote number and ".pdf", passed through CreateSafeFileSystemName; a quote named
        /// "Kitchen" with number 1042 gives "Kitchen_1042.pdf". Because PDFLocation is now set,
        /// Invoice_Closing skips its temp file export.
        /// </summary>
        private void DoExportTabletAction(TabletReportViewerAction Action) {
            string LocalReportsFolder = System.IO.Path.Combine(new System.IO.FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName, "localreports");
            
            if(!System.IO.Directory.Exists(LocalReportsFolder)) {
                System.IO.Directory.CreateDirectory(LocalReportsFolder);
            }

            PDFLocation = System.IO.Path.Combine(LocalReportsFolder, FileSystemHelper.CreateSafeFileSystemName(Quote.QuotationName + "_" + Quote.QuoteNumber + ".pdf"));
            viewer1.GetDocument().ExportPDFToFile(PDFLocation);
            TabletModeAction = Action;
            Close();
        }

        /// <summary>
        /// Reports None, so the caller takes no action after the window closes.
        /// </summary>
        private void btnTabletCancel_Click(object sender, EventArgs e) {
            TabletModeAction = TabletReportViewerAction.None;
            Close();
        }
    }
}
