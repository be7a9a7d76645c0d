/*
 * Shows export validation errors in a dialog, with one read-only grid per record type, each on its
 * own tab. The constructor builds the designer layout, wires F1 help and decides whether Retry is
 * visible. Initialize then binds each DataTable from the caller to its grid and takes out the tab
 * of any table that is null or empty, and HasData reports whether at least one table had rows.
 * Retry raises RetryExportToDatabase and Close closes the form, and both buttons carry
 * DialogResult Cancel. Initialize can run again on the same form, and tabs leave and return with
 * each call.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;
 
namespace TrackPointMaintenance
{ 
    /// <summary>
    /// Lists export validation errors on one tab per record type. Only tabs whose table has rows
    /// stay in the tab control, and the Retry button appears only when the constructor is asked for
    /// it.
    /// </summary>
    public class FormViewErrors : Form
    { 
 
/// <summary>
/// Not created by InitializeComponent; the constructor builds it after the designer controls exist.
/// </summary>
private System.Windows.Forms.HelpProvider hpHelpProvider;
		/// <summary>
		/// Every grid below gets three designer columns bound by DataPropertyName to Identifier,
		/// FieldName and ErrorMessage. Only the first header differs per tab: Code, Name,
		/// Identifier, Vendor Part # or Effective Date.
		/// </summary>
		private System.Windows.Forms.DataGridView dgvParentBranchErrors;
        private System.Windows.Forms.DataGridViewTextBoxColumn chParentBranchName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chParentBranchField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chParentBranchErrorMessage;
        private System.Windows.Forms.DataGridView dgvBranchErrors;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBranchName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBranchField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBranchErrorMessage;
        private System.Windows.Forms.DataGridView dgvVendorErrors;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorErrorMessage;
        private System.Windows.Forms.DataGridView dgvItemGroupErrors;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemGroupName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemGroupField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemGroupErrorMessage;
        private System.Windows.Forms.DataGridView dgvItemMasterErrors;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemMasterCode;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemMasterField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemMasterErrorMessage;
        /// <summary>
        /// Kept in a field so Initialize can put the page back after removing it.
        /// </summary>
        private System.Windows.Forms.TabPage tpItemLocations;
        private System.Windows.Forms.DataGridView dgvItemLocationErrors;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemLocationIdentifier;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemLocationField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemLocationErrorMessage;
        private System.Windows.Forms.TabPage tpVendorPartLocations;
        private System.Windows.Forms.DataGridView dgvVendorPartLocationErrors;
        private System.Windows.Forms.TabPage tpUnitsOfMeasure;
        private System.Windows.Forms.DataGridView dgvUnitsOfMeasureErrors;
        private System.Windows.Forms.TabPage tpStandardCosts;
        private System.Windows.Forms.DataGridView dgvStandardCostErrors;
        private System.Windows.Forms.DataGridViewTextBoxColumn chUnitsOfMeasureName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chUnitsOfMeasureField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chUnitsOfMeasureErrorMessage;
        private System.Windows.Forms.DataGridViewTextBoxColumn chStandardCostEffectiveDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn chStandardCostField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chStandardCostErrorMessage;
        /// <summary>
        /// Its grid binds the paradigmPlusPartErrors table of Initialize, and the tab is captioned
        /// "Part Tree Info".
        /// </summary>
        private System.Windows.Forms.TabPage tpParadigmPlusParts;
        private System.Windows.Forms.DataGridView dgvParadigmPlusPartErrors;
        private System.Windows.Forms.DataGridViewTextBoxColumn chParadigmPlusPartCode;
        private System.Windows.Forms.DataGridViewTextBoxColumn chParadigmPlusField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chParadigmPlusPartErrorMessage;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorPartLocationsVendorPartNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorPartLocationsField;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorPartLocationsErrorMessage;

        /// <summary>
        /// A bare file name with no directory; the constructor hands it to the help provider as
        /// HelpNamespace.
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        /// <summary>
        /// Used as the help keyword; with the Topic navigator it is read as a page path inside the
        /// help file, not as an index entry.
        /// </summary>
        private const string HELP_FILE_TOPIC = "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm";

        #region Public
        /// <summary>
        /// ExportErrors only controls whether Retry is visible; the grids stay empty until
        /// Initialize is called.
        /// </summary>
        public FormViewErrors(bool ExportErrors)
        {
            // Must run first, since it creates btnRetryExport and every control that the lines
            // below touch.
            InitializeComponent();


            // Help provider for the help file
            hpHelpProvider = new System.Windows.Forms.HelpProvider();

            HelpButton = true;
            // Names the help file that the keyword and navigator set below refer to.
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            // With SetShowHelp, pressing F1 on the form opens this topic in the help file named by
            // HelpNamespace.
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            // The designer hides Retry, so it shows only when the caller passes true.
            btnRetryExport.Visible = ExportErrors;
        }

        /// <summary>
        /// Call after construction and before showing. A null or empty table removes its tab, and a
        /// table with rows adds it back. The grids bind to the passed tables directly, and each
        /// table needs columns named Identifier, FieldName and ErrorMessage for the designer
        /// columns to bind to.
        /// </summary>
        public void Initialize(Icon appIcon, string formText,
                                DataTable itemMasterErrors,
                                DataTable parentBranchErrors, DataTable branchErrors,
                                DataTable vendorErrors, DataTable itemGroupErrors,
                                DataTable itemLocationErrors, DataTable vendorPartLocationErrors,
                                DataTable unitsOfMeasureErrors, DataTable standardCostErrors,
                                DataTable paradigmPlusPartErrors)
        {
            // A null icon keeps the form's current icon.
            if(appIcon != null)
                this.Icon = appIcon;
            // Replaces the designer caption "View Errors" on every call.
            this.Text = formText;
            // Reset on each call, so a second call where every table is null or empty reports
            // false even if an earlier call found rows.
            m_HasData = false;

            // Each block below follows one pattern: a table with rows ensures its tab is present,
            // sets HasData and binds the grid, while a null or empty table removes the tab. On the
            // first call, tabs with rows are already present and keep their designer order.
            if (itemMasterErrors != null && itemMasterErrors.Rows.Count > 0)
            {
                // TabPages.Add appends, so a tab removed by an earlier call comes back at the end,
                // not in its designer position.
                if (!tabControlMain.TabPages.Contains(tpItemMasters))
                    tabControlMain.TabPages.Add(tpItemMasters);
                // Stays true for the rest of the call. For example, if only standardCostErrors has
                // 2 rows, HasData is true and Standard Costs is the only tab left.
                m_HasData = true;

                // Must be off before DataSource is set. Otherwise the grid adds a column for every
                // table column next to the three designer columns.
                dgvItemMasterErrors.AutoGenerateColumns = false;
                // The grid binds through the table's default view. Rows the caller adds or deletes
                // later appear in the grid without another Initialize.
                dgvItemMasterErrors.DataSource = itemMasterErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpItemMasters))
                tabControlMain.TabPages.Remove(tpItemMasters);

            // The parent branch table feeds the tab captioned "Branches".
            if (parentBranchErrors != null && parentBranchErrors.Rows.Count > 0)
            {
                // Contains guards against adding the same page twice when Initialize runs again
                // with rows for this table.
                if (!tabControlMain.TabPages.Contains(tpParentBranches))
                    tabControlMain.TabPages.Add(tpParentBranches);
                m_HasData = true;

                dgvParentBranchErrors.AutoGenerateColumns = false;
                dgvParentBranchErrors.DataSource = parentBranchErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpParentBranches))
                tabControlMain.TabPages.Remove(tpParentBranches);

            // The branch table feeds the tab captioned "Locations".
            if (branchErrors != null && branchErrors.Rows.Count > 0)
            {
                if (!tabControlMain.TabPages.Contains(tpBranches))
                    tabControlMain.TabPages.Add(tpBranches);
                m_HasData = true;

                dgvBranchErrors.AutoGenerateColumns = false;
                dgvBranchErrors.DataSource = branchErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpBranches))
                tabControlMain.TabPages.Remove(tpBranches);

            if (vendorErrors != null && vendorErrors.Rows.Count > 0)
            {
                if (!tabControlMain.TabPages.Contains(tpVendors))
                    tabControlMain.TabPages.Add(tpVendors);
                m_HasData = true;

                dgvVendorErrors.AutoGenerateColumns = false;
                dgvVendorErrors.DataSource = vendorErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpVendors))
                tabControlMain.TabPages.Remove(tpVendors);

            if (itemGroupErrors != null && itemGroupErrors.Rows.Count > 0)
            {
                if (!tabControlMain.TabPages.Contains(tpItemGroups))
                    tabControlMain.TabPages.Add(tpItemGroups);
                m_HasData = true;

                dgvItemGroupErrors.AutoGenerateColumns = false;
                dgvItemGroupErrors.DataSource = itemGroupErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpItemGroups))
                tabControlMain.TabPages.Remove(tpItemGroups);

            // Item Locations is second in the designer but is handled sixth here. If an earlier
            // call removed it, it comes back after every tab still present.
            if (itemLocationErrors != null && itemLocationErrors.Rows.Count > 0)
            {
                if (!tabControlMain.TabPages.Contains(tpItemLocations))
                    tabControlMain.TabPages.Add(tpItemLocations);
                m_HasData = true;

                dgvItemLocationErrors.AutoGenerateColumns = false;
                dgvItemLocationErrors.DataSource = itemLocationErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpItemLocations))
                tabControlMain.TabPages.Remove(tpItemLocations);

            if (vendorPartLocationErrors != null && vendorPartLocationErrors.Rows.Count > 0)
            {
                if (!tabControlMain.TabPages.Contains(tpVendorPartLocations))
                    tabControlMain.TabPages.Add(tpVendorPartLocations);
                m_HasData = true;

                dgvVendorPartLocationErrors.AutoGenerateColumns = false;
                dgvVendorPartLocationErrors.DataSource = vendorPartLocationErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpVendorPartLocations))
                tabControlMain.TabPages.Remove(tpVendorPartLocations);

            if (unitsOfMeasureErrors != null && unitsOfMeasureErrors.Rows.Count > 0)
            {
                if (!tabControlMain.TabPages.Contains(tpUnitsOfMeasure))
                    tabControlMain.TabPages.Add(tpUnitsOfMeasure);
                m_HasData = true;

                dgvUnitsOfMeasureErrors.AutoGenerateColumns = false;
                dgvUnitsOfMeasureErrors.DataSource = unitsOfMeasureErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpUnitsOfMeasure))
                tabControlMain.TabPages.Remove(tpUnitsOfMeasure);

            if (standardCostErrors != null && standardCostErrors.Rows.Count > 0)
            {
                if (!tabControlMain.TabPages.Contains(tpStandardCosts))
                    tabControlMain.TabPages.Add(tpStandardCosts);
                m_HasData = true;

                dgvStandardCostErrors.AutoGenerateColumns = false;
                dgvStandardCostErrors.DataSource = standardCostErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpStandardCosts))
                tabControlMain.TabPages.Remove(tpStandardCosts);

            // Last block, so on repeated calls this tab is re-added after every other tab restored
            // in this call.
            if (paradigmPlusPartErrors != null && paradigmPlusPartErrors.Rows.Count > 0)
            {
                if (!tabControlMain.TabPages.Contains(tpParadigmPlusParts))
                    tabControlMain.TabPages.Add(tpParadigmPlusParts);
                m_HasData = true;

                // Sets the same caption the designer gives this page, on each call where the table
                // has rows.
                tpParadigmPlusParts.Text = "Part Tree Info";
                dgvParadigmPlusPartErrors.AutoGenerateColumns = false;
                dgvParadigmPlusPartErrors.DataSource = paradigmPlusPartErrors;
            }
            else if (tabControlMain.TabPages.Contains(tpParadigmPlusParts))
                tabControlMain.TabPages.Remove(tpParadigmPlusParts);

            // Repaints once after all tab pages have been added or removed.
            Refresh();
        }
        #endregion
         #region Events

        /// <summary>
        /// Raised with no arguments when Retry is pressed.
        /// </summary>
        public event RetryDatabaseExport RetryExportToDatabase;

        #endregion

        #region Properties

        // This return true if errors were found.
        public bool HasData
        {
            // False until Initialize runs, and after that it reflects only the most recent call.
            get { return m_HasData; }
        }

        #endregion

        #region Private
        /// <summary>
        /// Close() also ends a form opened with Show. Under ShowDialog, the button's Cancel
        /// DialogResult would close the dialog by itself.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            // Also reached by Escape, since btnClose is the form's CancelButton.
            Close();
        }

        /// <summary>
        /// The button's DialogResult is Cancel, so a modal dialog closes right after this handler
        /// returns. Subscribers run before that close.
        /// </summary>
        private void btnRetryExport_Click(object sender, EventArgs e)
        {
            // With no handler attached, Retry does nothing beyond setting the dialog result.
            if (RetryExportToDatabase != null)
                RetryExportToDatabase();
        }

        #endregion
 

        /// <summary>
        /// Standard designer disposal pattern; disposing is false when called from a finalizer, and
        /// then only the base class runs.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // InitializeComponent never creates a container, so components stays null here and
            // this branch is skipped.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // Form disposal also disposes the child controls, including tab pages still in the tab
            // control. Pages removed by Initialize are no longer children, so this call does not
            // reach them.
            base.Dispose(disposing);
        }

        /// <summary>
        /// Docked to the bottom with both buttons anchored bottom-right; it is added after panel3
        /// so the fill panel takes the remaining height.
        /// </summary>
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Button btnClose;
        /// <summary>
        /// panel3 fills the form and holds panel2, which fills panel3 and holds the tab control;
        /// neither adds behaviour of its own.
        /// </summary>
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel3;
        /// <summary>
        /// Initialize changes only the TabPages membership of this control; the page objects live
        /// on in their fields while they are out of it.
        /// </summary>
        private System.Windows.Forms.TabControl tabControlMain;
        private System.Windows.Forms.TabPage tpItemMasters;
        private System.Windows.Forms.TabPage tpParentBranches;
        private System.Windows.Forms.TabPage tpBranches;
        private System.Windows.Forms.TabPage tpVendors;
        private System.Windows.Forms.TabPage tpItemGroups;
        /// <summary>
        /// Written only by Initialize and read only through HasData.
        /// </summary>
        private bool m_HasData;
        /// <summary>
        /// Hidden by the designer and shown by the constructor when the caller passes true. Its
        /// DialogResult of Cancel makes a modal dialog close after the Retry handler returns.
        /// </summary>
        private System.Windows.Forms.Button btnRetryExport;

        #region Windows Form Designer generated code

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.btnRetryExport = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.panel2 = new System.Windows.Forms.Panel();
            this.tabControlMain = new System.Windows.Forms.TabControl();
            this.tpItemMasters = new System.Windows.Forms.TabPage();
            this.dgvItemMasterErrors = new System.Windows.Forms.DataGridView();
            this.chItemMasterCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemMasterField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemMasterErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpItemLocations = new System.Windows.Forms.TabPage();
            this.dgvItemLocationErrors = new System.Windows.Forms.DataGridView();
            this.chItemLocationIdentifier = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemLocationField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemLocationErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpParentBranches = new System.Windows.Forms.TabPage();
            this.dgvParentBranchErrors = new System.Windows.Forms.DataGridView();
            this.chParentBranchName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chParentBranchField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chParentBranchErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpBranches = new System.Windows.Forms.TabPage();
            this.dgvBranchErrors = new System.Windows.Forms.DataGridView();
            this.chBranchName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBranchField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBranchErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpVendors = new System.Windows.Forms.TabPage();
            this.dgvVendorErrors = new System.Windows.Forms.DataGridView();
            this.chVendorName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chVendorField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chVendorErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpItemGroups = new System.Windows.Forms.TabPage();
            this.dgvItemGroupErrors = new System.Windows.Forms.DataGridView();
            this.chItemGroupName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemGroupField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemGroupErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpVendorPartLocations = new System.Windows.Forms.TabPage();
            this.dgvVendorPartLocationErrors = new System.Windows.Forms.DataGridView();
            this.chVendorPartLocationsVendorPartNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chVendorPartLocationsField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chVendorPartLocationsErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpUnitsOfMeasure = new System.Windows.Forms.TabPage();
            this.dgvUnitsOfMeasureErrors = new System.Windows.Forms.DataGridView();
            this.chUnitsOfMeasureName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chUnitsOfMeasureField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chUnitsOfMeasureErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpStandardCosts = new System.Windows.Forms.TabPage();
            this.dgvStandardCostErrors = new System.Windows.Forms.DataGridView();
            this.chStandardCostEffectiveDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chStandardCostField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chStandardCostErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpParadigmPlusParts = new System.Windows.Forms.TabPage();
            this.dgvParadigmPlusPartErrors = new System.Windows.Forms.DataGridView();
            this.chParadigmPlusPartCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chParadigmPlusField = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chParadigmPlusPartErrorMessage = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.panel3 = new System.Windows.Forms.Panel();
            this.pnlBottom.SuspendLayout();
            this.panel2.SuspendLayout();
            this.tabControlMain.SuspendLayout();
            this.tpItemMasters.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemMasterErrors)).BeginInit();
            this.tpItemLocations.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemLocationErrors)).BeginInit();
            this.tpParentBranches.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParentBranchErrors)).BeginInit();
            this.tpBranches.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvBranchErrors)).BeginInit();
            this.tpVendors.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvVendorErrors)).BeginInit();
            this.tpItemGroups.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemGroupErrors)).BeginInit();
            this.tpVendorPartLocations.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvVendorPartLocationErrors)).BeginInit();
            this.tpUnitsOfMeasure.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvUnitsOfMeasureErrors)).BeginInit();
            this.tpStandardCosts.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvStandardCostErrors)).BeginInit();
            this.tpParadigmPlusParts.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParadigmPlusPartErrors)).BeginInit();
            this.panel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnRetryExport);
            this.pnlBottom.Controls.Add(this.btnClose);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 316);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(772, 33);
            this.pnlBottom.TabIndex = 1;
            // 
            // btnRetryExport
            // 
            this.btnRetryExport.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRetryExport.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnRetryExport.Location = new System.Drawing.Point(612, 6);
            this.btnRetryExport.Name = "btnRetryExport";
            this.btnRetryExport.Size = new System.Drawing.Size(75, 23);
            this.btnRetryExport.TabIndex = 1;
            this.btnRetryExport.Text = "&Retry";
            this.btnRetryExport.UseVisualStyleBackColor = true;
            this.btnRetryExport.Visible = false;
            this.btnRetryExport.Click += new System.EventHandler(this.btnRetryExport_Click);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Location = new System.Drawing.Point(693, 6);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(75, 23);
            this.btnClose.TabIndex = 0;
            this.btnClose.Text = "&Close";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.tabControlMain);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(772, 316);
            this.panel2.TabIndex = 2;
            // 
            // tabControlMain
            // 
            this.tabControlMain.Controls.Add(this.tpItemMasters);
            this.tabControlMain.Controls.Add(this.tpItemLocations);
            this.tabControlMain.Controls.Add(this.tpParentBranches);
            this.tabControlMain.Controls.Add(this.tpBranches);
            this.tabControlMain.Controls.Add(this.tpVendors);
            this.tabControlMain.Controls.Add(this.tpItemGroups);
            this.tabControlMain.Controls.Add(this.tpVendorPartLocations);
            this.tabControlMain.Controls.Add(this.tpUnitsOfMeasure);
            this.tabControlMain.Controls.Add(this.tpStandardCosts);
            this.tabControlMain.Controls.Add(this.tpParadigmPlusParts);
            this.tabControlMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControlMain.Location = new System.Drawing.Point(0, 0);
            this.tabControlMain.Name = "tabControlMain";
            this.tabControlMain.SelectedIndex = 0;
            this.tabControlMain.Size = new System.Drawing.Size(772, 316);
            this.tabControlMain.TabIndex = 1;
            // 
            // tpItemMasters
            // 
            this.tpItemMasters.Controls.Add(this.dgvItemMasterErrors);
            this.tpItemMasters.Location = new System.Drawing.Point(4, 22);
            this.tpItemMasters.Name = "tpItemMasters";
            this.tpItemMasters.Size = new System.Drawing.Size(764, 290);
            this.tpItemMasters.TabIndex = 0;
            this.tpItemMasters.Text = "Item Masters";
            this.tpItemMasters.UseVisualStyleBackColor = true;
            // 
            // dgvItemMasterErrors
            // 
            this.dgvItemMasterErrors.AllowUserToAddRows = false;
            this.dgvItemMasterErrors.AllowUserToResizeRows = false;
            this.dgvItemMasterErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvItemMasterErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvItemMasterErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chItemMasterCode,
            this.chItemMasterField,
            this.chItemMasterErrorMessage});
            this.dgvItemMasterErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvItemMasterErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvItemMasterErrors.Name = "dgvItemMasterErrors";
            this.dgvItemMasterErrors.ReadOnly = true;
            this.dgvItemMasterErrors.RowHeadersVisible = false;
            this.dgvItemMasterErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvItemMasterErrors.TabIndex = 0;
            // 
            // chItemMasterCode
            // 
            this.chItemMasterCode.DataPropertyName = "Identifier";
            this.chItemMasterCode.HeaderText = "Code";
            this.chItemMasterCode.Name = "chItemMasterCode";
            this.chItemMasterCode.ReadOnly = true;
            this.chItemMasterCode.Width = 150;
            // 
            // chItemMasterField
            // 
            this.chItemMasterField.DataPropertyName = "FieldName";
            this.chItemMasterField.HeaderText = "Field";
            this.chItemMasterField.Name = "chItemMasterField";
            this.chItemMasterField.ReadOnly = true;
            this.chItemMasterField.Width = 150;
            // 
            // chItemMasterErrorMessage
            // 
            this.chItemMasterErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chItemMasterErrorMessage.DataPropertyName = "ErrorMessage";
            this.chItemMasterErrorMessage.HeaderText = "Message";
            this.chItemMasterErrorMessage.Name = "chItemMasterErrorMessage";
            this.chItemMasterErrorMessage.ReadOnly = true;
            // 
            // tpItemLocations
            // 
            this.tpItemLocations.Controls.Add(this.dgvItemLocationErrors);
            this.tpItemLocations.Location = new System.Drawing.Point(4, 22);
            this.tpItemLocations.Name = "tpItemLocations";
            this.tpItemLocations.Size = new System.Drawing.Size(764, 290);
            this.tpItemLocations.TabIndex = 5;
            this.tpItemLocations.Text = "Item Locations";
            this.tpItemLocations.UseVisualStyleBackColor = true;
            // 
            // dgvItemLocationErrors
            // 
            this.dgvItemLocationErrors.AllowUserToAddRows = false;
            this.dgvItemLocationErrors.AllowUserToResizeRows = false;
            this.dgvItemLocationErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvItemLocationErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvItemLocationErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chItemLocationIdentifier,
            this.chItemLocationField,
            this.chItemLocationErrorMessage});
            this.dgvItemLocationErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvItemLocationErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvItemLocationErrors.Name = "dgvItemLocationErrors";
            this.dgvItemLocationErrors.ReadOnly = true;
            this.dgvItemLocationErrors.RowHeadersVisible = false;
            this.dgvItemLocationErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvItemLocationErrors.TabIndex = 1;
            // 
            // chItemLocationIdentifier
            // 
            this.chItemLocationIdentifier.DataPropertyName = "Identifier";
            this.chItemLocationIdentifier.HeaderText = "Identifier";
            this.chItemLocationIdentifier.Name = "chItemLocationIdentifier";
            this.chItemLocationIdentifier.ReadOnly = true;
            this.chItemLocationIdentifier.Width = 150;
            // 
            // chItemLocationField
            // 
            this.chItemLocationField.DataPropertyName = "FieldName";
            this.chItemLocationField.HeaderText = "Field";
            this.chItemLocationField.Name = "chItemLocationField";
            this.chItemLocationField.ReadOnly = true;
            this.chItemLocationField.Width = 150;
            // 
            // chItemLocationErrorMessage
            // 
            this.chItemLocationErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chItemLocationErrorMessage.DataPropertyName = "ErrorMessage";
            this.chItemLocationErrorMessage.HeaderText = "Message";
            this.chItemLocationErrorMessage.Name = "chItemLocationErrorMessage";
            this.chItemLocationErrorMessage.ReadOnly = true;
            // 
            // tpParentBranches
            // 
            this.tpParentBranches.Controls.Add(this.dgvParentBranchErrors);
            this.tpParentBranches.Location = new System.Drawing.Point(4, 22);
            this.tpParentBranches.Name = "tpParentBranches";
            this.tpParentBranches.Size = new System.Drawing.Size(764, 290);
            this.tpParentBranches.TabIndex = 1;
            this.tpParentBranches.Text = "Branches";
            this.tpParentBranches.UseVisualStyleBackColor = true;
            // 
            // dgvParentBranchErrors
            // 
            this.dgvParentBranchErrors.AllowUserToAddRows = false;
            this.dgvParentBranchErrors.AllowUserToResizeRows = false;
            this.dgvParentBranchErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvParentBranchErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvParentBranchErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chParentBranchName,
            this.chParentBranchField,
            this.chParentBranchErrorMessage});
            this.dgvParentBranchErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvParentBranchErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvParentBranchErrors.Name = "dgvParentBranchErrors";
            this.dgvParentBranchErrors.ReadOnly = true;
            this.dgvParentBranchErrors.RowHeadersVisible = false;
            this.dgvParentBranchErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvParentBranchErrors.TabIndex = 1;
            // 
            // chParentBranchName
            // 
            this.chParentBranchName.DataPropertyName = "Identifier";
            this.chParentBranchName.HeaderText = "Name";
            this.chParentBranchName.Name = "chParentBranchName";
            this.chParentBranchName.ReadOnly = true;
            this.chParentBranchName.Width = 150;
            // 
            // chParentBranchField
            // 
            this.chParentBranchField.DataPropertyName = "FieldName";
            this.chParentBranchField.HeaderText = "Field";
            this.chParentBranchField.Name = "chParentBranchField";
            this.chParentBranchField.ReadOnly = true;
            this.chParentBranchField.Width = 150;
            // 
            // chParentBranchErrorMessage
            // 
            this.chParentBranchErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chParentBranchErrorMessage.DataPropertyName = "ErrorMessage";
            this.chParentBranchErrorMessage.HeaderText = "Message";
            this.chParentBranchErrorMessage.Name = "chParentBranchErrorMessage";
            this.chParentBranchErrorMessage.ReadOnly = true;
            // 
            // tpBranches
            // 
            this.tpBranches.Controls.Add(this.dgvBranchErrors);
            this.tpBranches.Location = new System.Drawing.Point(4, 22);
            this.tpBranches.Name = "tpBranches";
            this.tpBranches.Size = new System.Drawing.Size(764, 290);
            this.tpBranches.TabIndex = 2;
            this.tpBranches.Text = "Locations";
            this.tpBranches.UseVisualStyleBackColor = true;
            // 
            // dgvBranchErrors
            // 
            this.dgvBranchErrors.AllowUserToAddRows = false;
            this.dgvBranchErrors.AllowUserToResizeRows = false;
            this.dgvBranchErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvBranchErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvBranchErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chBranchName,
            this.chBranchField,
            this.chBranchErrorMessage});
            this.dgvBranchErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvBranchErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvBranchErrors.Name = "dgvBranchErrors";
            this.dgvBranchErrors.ReadOnly = true;
            this.dgvBranchErrors.RowHeadersVisible = false;
            this.dgvBranchErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvBranchErrors.TabIndex = 1;
            // 
            // chBranchName
            // 
            this.chBranchName.DataPropertyName = "Identifier";
            this.chBranchName.HeaderText = "Name";
            this.chBranchName.Name = "chBranchName";
            this.chBranchName.ReadOnly = true;
            this.chBranchName.Width = 150;
            // 
            // chBranchField
            // 
            this.chBranchField.DataPropertyName = "FieldName";
            this.chBranchField.HeaderText = "Field";
            this.chBranchField.Name = "chBranchField";
            this.chBranchField.ReadOnly = true;
            this.chBranchField.Width = 150;
            // 
            // chBranchErrorMessage
            // 
            this.chBranchErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chBranchErrorMessage.DataPropertyName = "ErrorMessage";
            this.chBranchErrorMessage.HeaderText = "Message";
            this.chBranchErrorMessage.Name = "chBranchErrorMessage";
            this.chBranchErrorMessage.ReadOnly = true;
            // 
            // tpVendors
            // 
            this.tpVendors.Controls.Add(this.dgvVendorErrors);
            this.tpVendors.Location = new System.Drawing.Point(4, 22);
            this.tpVendors.Name = "tpVendors";
            this.tpVendors.Size = new System.Drawing.Size(764, 290);
            this.tpVendors.TabIndex = 3;
            this.tpVendors.Text = "Vendors";
            this.tpVendors.UseVisualStyleBackColor = true;
            // 
            // dgvVendorErrors
            // 
            this.dgvVendorErrors.AllowUserToAddRows = false;
            this.dgvVendorErrors.AllowUserToResizeRows = false;
            this.dgvVendorErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvVendorErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvVendorErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chVendorName,
            this.chVendorField,
            this.chVendorErrorMessage});
            this.dgvVendorErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvVendorErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvVendorErrors.Name = "dgvVendorErrors";
            this.dgvVendorErrors.ReadOnly = true;
            this.dgvVendorErrors.RowHeadersVisible = false;
            this.dgvVendorErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvVendorErrors.TabIndex = 1;
            // 
            // chVendorName
            // 
            this.chVendorName.DataPropertyName = "Identifier";
            this.chVendorName.HeaderText = "Name";
            this.chVendorName.Name = "chVendorName";
            this.chVendorName.ReadOnly = true;
            this.chVendorName.Width = 150;
            // 
            // chVendorField
            // 
            this.chVendorField.DataPropertyName = "FieldName";
            this.chVendorField.HeaderText = "Field";
            this.chVendorField.Name = "chVendorField";
            this.chVendorField.ReadOnly = true;
            this.chVendorField.Width = 150;
            // 
            // chVendorErrorMessage
            // 
            this.chVendorErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chVendorErrorMessage.DataPropertyName = "ErrorMessage";
            this.chVendorErrorMessage.HeaderText = "Message";
            this.chVendorErrorMessage.Name = "chVendorErrorMessage";
            this.chVendorErrorMessage.ReadOnly = true;
            // 
            // tpItemGroups
            // 
            this.tpItemGroups.Controls.Add(this.dgvItemGroupErrors);
            this.tpItemGroups.Location = new System.Drawing.Point(4, 22);
            this.tpItemGroups.Name = "tpItemGroups";
            this.tpItemGroups.Size = new System.Drawing.Size(764, 290);
            this.tpItemGroups.TabIndex = 4;
            this.tpItemGroups.Text = "Item Groups";
            this.tpItemGroups.UseVisualStyleBackColor = true;
            // 
            // dgvItemGroupErrors
            // 
            this.dgvItemGroupErrors.AllowUserToAddRows = false;
            this.dgvItemGroupErrors.AllowUserToResizeRows = false;
            this.dgvItemGroupErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvItemGroupErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvItemGroupErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chItemGroupName,
            this.chItemGroupField,
            this.chItemGroupErrorMessage});
            this.dgvItemGroupErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvItemGroupErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvItemGroupErrors.Name = "dgvItemGroupErrors";
            this.dgvItemGroupErrors.ReadOnly = true;
            this.dgvItemGroupErrors.RowHeadersVisible = false;
            this.dgvItemGroupErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvItemGroupErrors.TabIndex = 1;
            // 
            // chItemGroupName
            // 
            this.chItemGroupName.DataPropertyName = "Identifier";
            this.chItemGroupName.HeaderText = "Name";
            this.chItemGroupName.Name = "chItemGroupName";
            this.chItemGroupName.ReadOnly = true;
            this.chItemGroupName.Width = 150;
            // 
            // chItemGroupField
            // 
            this.chItemGroupField.DataPropertyName = "FieldName";
            this.chItemGroupField.HeaderText = "Field";
            this.chItemGroupField.Name = "chItemGroupField";
            this.chItemGroupField.ReadOnly = true;
            this.chItemGroupField.Width = 150;
            // 
            // chItemGroupErrorMessage
            // 
            this.chItemGroupErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chItemGroupErrorMessage.DataPropertyName = "ErrorMessage";
            this.chItemGroupErrorMessage.HeaderText = "Message";
            this.chItemGroupErrorMessage.Name = "chItemGroupErrorMessage";
            this.chItemGroupErrorMessage.ReadOnly = true;
            // 
            // tpVendorPartLocations
            // 
            this.tpVendorPartLocations.Controls.Add(this.dgvVendorPartLocationErrors);
            this.tpVendorPartLocations.Location = new System.Drawing.Point(4, 22);
            this.tpVendorPartLocations.Name = "tpVendorPartLocations";
            this.tpVendorPartLocations.Size = new System.Drawing.Size(764, 290);
            this.tpVendorPartLocations.TabIndex = 6;
            this.tpVendorPartLocations.Text = "Vendor Parts";
            this.tpVendorPartLocations.UseVisualStyleBackColor = true;
            // 
            // dgvVendorPartLocationErrors
            // 
            this.dgvVendorPartLocationErrors.AllowUserToAddRows = false;
            this.dgvVendorPartLocationErrors.AllowUserToResizeRows = false;
            this.dgvVendorPartLocationErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvVendorPartLocationErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvVendorPartLocationErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chVendorPartLocationsVendorPartNumber,
            this.chVendorPartLocationsField,
            this.chVendorPartLocationsErrorMessage});
            this.dgvVendorPartLocationErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvVendorPartLocationErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvVendorPartLocationErrors.Name = "dgvVendorPartLocationErrors";
            this.dgvVendorPartLocationErrors.ReadOnly = true;
            this.dgvVendorPartLocationErrors.RowHeadersVisible = false;
            this.dgvVendorPartLocationErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvVendorPartLocationErrors.TabIndex = 1;
            // 
            // chVendorPartLocationsVendorPartNumber
            // 
            this.chVendorPartLocationsVendorPartNumber.DataPropertyName = "Identifier";
            this.chVendorPartLocationsVendorPartNumber.HeaderText = "Vendor Part #";
            this.chVendorPartLocationsVendorPartNumber.Name = "chVendorPartLocationsVendorPartNumber";
            this.chVendorPartLocationsVendorPartNumber.ReadOnly = true;
            this.chVendorPartLocationsVendorPartNumber.Width = 150;
            // 
            // chVendorPartLocationsField
            // 
            this.chVendorPartLocationsField.DataPropertyName = "FieldName";
            this.chVendorPartLocationsField.HeaderText = "Field";
            this.chVendorPartLocationsField.Name = "chVendorPartLocationsField";
            this.chVendorPartLocationsField.ReadOnly = true;
            this.chVendorPartLocationsField.Width = 150;
            // 
            // chVendorPartLocationsErrorMessage
            // 
            this.chVendorPartLocationsErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chVendorPartLocationsErrorMessage.DataPropertyName = "ErrorMessage";
            this.chVendorPartLocationsErrorMessage.HeaderText = "Message";
            this.chVendorPartLocationsErrorMessage.Name = "chVendorPartLocationsErrorMessage";
            this.chVendorPartLocationsErrorMessage.ReadOnly = true;
            // 
            // tpUnitsOfMeasure
            // 
            this.tpUnitsOfMeasure.Controls.Add(this.dgvUnitsOfMeasureErrors);
            this.tpUnitsOfMeasure.Location = new System.Drawing.Point(4, 22);
            this.tpUnitsOfMeasure.Name = "tpUnitsOfMeasure";
            this.tpUnitsOfMeasure.Size = new System.Drawing.Size(764, 290);
            this.tpUnitsOfMeasure.TabIndex = 7;
            this.tpUnitsOfMeasure.Text = "Units of Measure";
            this.tpUnitsOfMeasure.UseVisualStyleBackColor = true;
            // 
            // dgvUnitsOfMeasureErrors
            // 
            this.dgvUnitsOfMeasureErrors.AllowUserToAddRows = false;
            this.dgvUnitsOfMeasureErrors.AllowUserToResizeRows = false;
            this.dgvUnitsOfMeasureErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvUnitsOfMeasureErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvUnitsOfMeasureErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chUnitsOfMeasureName,
            this.chUnitsOfMeasureField,
            this.chUnitsOfMeasureErrorMessage});
            this.dgvUnitsOfMeasureErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvUnitsOfMeasureErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvUnitsOfMeasureErrors.Name = "dgvUnitsOfMeasureErrors";
            this.dgvUnitsOfMeasureErrors.ReadOnly = true;
            this.dgvUnitsOfMeasureErrors.RowHeadersVisible = false;
            this.dgvUnitsOfMeasureErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvUnitsOfMeasureErrors.TabIndex = 2;
            // 
            // chUnitsOfMeasureName
            // 
            this.chUnitsOfMeasureName.DataPropertyName = "Identifier";
            this.chUnitsOfMeasureName.HeaderText = "Name";
            this.chUnitsOfMeasureName.Name = "chUnitsOfMeasureName";
            this.chUnitsOfMeasureName.ReadOnly = true;
            this.chUnitsOfMeasureName.Width = 150;
            // 
            // chUnitsOfMeasureField
            // 
            this.chUnitsOfMeasureField.DataPropertyName = "FieldName";
            this.chUnitsOfMeasureField.HeaderText = "Field";
            this.chUnitsOfMeasureField.Name = "chUnitsOfMeasureField";
            this.chUnitsOfMeasureField.ReadOnly = true;
            this.chUnitsOfMeasureField.Width = 150;
            // 
            // chUnitsOfMeasureErrorMessage
            // 
            this.chUnitsOfMeasureErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chUnitsOfMeasureErrorMessage.DataPropertyName = "ErrorMessage";
            this.chUnitsOfMeasureErrorMessage.HeaderText = "Message";
            this.chUnitsOfMeasureErrorMessage.Name = "chUnitsOfMeasureErrorMessage";
            this.chUnitsOfMeasureErrorMessage.ReadOnly = true;
            // 
            // tpStandardCosts
            // 
            this.tpStandardCosts.Controls.Add(this.dgvStandardCostErrors);
            this.tpStandardCosts.Location = new System.Drawing.Point(4, 22);
            this.tpStandardCosts.Name = "tpStandardCosts";
            this.tpStandardCosts.Size = new System.Drawing.Size(764, 290);
            this.tpStandardCosts.TabIndex = 8;
            this.tpStandardCosts.Text = "Standard Costs";
            this.tpStandardCosts.UseVisualStyleBackColor = true;
            // 
            // dgvStandardCostErrors
            // 
            this.dgvStandardCostErrors.AllowUserToAddRows = false;
            this.dgvStandardCostErrors.AllowUserToResizeRows = false;
            this.dgvStandardCostErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvStandardCostErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvStandardCostErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chStandardCostEffectiveDate,
            this.chStandardCostField,
            this.chStandardCostErrorMessage});
            this.dgvStandardCostErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvStandardCostErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvStandardCostErrors.Name = "dgvStandardCostErrors";
            this.dgvStandardCostErrors.ReadOnly = true;
            this.dgvStandardCostErrors.RowHeadersVisible = false;
            this.dgvStandardCostErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvStandardCostErrors.TabIndex = 3;
            // 
            // chStandardCostEffectiveDate
            // 
            this.chStandardCostEffectiveDate.DataPropertyName = "Identifier";
            this.chStandardCostEffectiveDate.HeaderText = "Effective Date";
            this.chStandardCostEffectiveDate.Name = "chStandardCostEffectiveDate";
            this.chStandardCostEffectiveDate.ReadOnly = true;
            this.chStandardCostEffectiveDate.Width = 150;
            // 
            // chStandardCostField
            // 
            this.chStandardCostField.DataPropertyName = "FieldName";
            this.chStandardCostField.HeaderText = "Field";
            this.chStandardCostField.Name = "chStandardCostField";
            this.chStandardCostField.ReadOnly = true;
            this.chStandardCostField.Width = 150;
            // 
            // chStandardCostErrorMessage
            // 
            this.chStandardCostErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chStandardCostErrorMessage.DataPropertyName = "ErrorMessage";
            this.chStandardCostErrorMessage.HeaderText = "Message";
            this.chStandardCostErrorMessage.Name = "chStandardCostErrorMessage";
            this.chStandardCostErrorMessage.ReadOnly = true;
            // 
            // tpParadigmPlusParts
            // 
            this.tpParadigmPlusParts.Controls.Add(this.dgvParadigmPlusPartErrors);
            this.tpParadigmPlusParts.Location = new System.Drawing.Point(4, 22);
            this.tpParadigmPlusParts.Name = "tpParadigmPlusParts";
            this.tpParadigmPlusParts.Size = new System.Drawing.Size(764, 290);
            this.tpParadigmPlusParts.TabIndex = 9;
            this.tpParadigmPlusParts.Text = "Part Tree Info";
            this.tpParadigmPlusParts.UseVisualStyleBackColor = true;
            // 
            // dgvParadigmPlusPartErrors
            // 
            this.dgvParadigmPlusPartErrors.AllowUserToAddRows = false;
            this.dgvParadigmPlusPartErrors.AllowUserToResizeRows = false;
            this.dgvParadigmPlusPartErrors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvParadigmPlusPartErrors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvParadigmPlusPartErrors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chParadigmPlusPartCode,
            this.chParadigmPlusField,
            this.chParadigmPlusPartErrorMessage});
            this.dgvParadigmPlusPartErrors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvParadigmPlusPartErrors.Location = new System.Drawing.Point(0, 0);
            this.dgvParadigmPlusPartErrors.Name = "dgvParadigmPlusPartErrors";
            this.dgvParadigmPlusPartErrors.ReadOnly = true;
            this.dgvParadigmPlusPartErrors.RowHeadersVisible = false;
            this.dgvParadigmPlusPartErrors.Size = new System.Drawing.Size(764, 290);
            this.dgvParadigmPlusPartErrors.TabIndex = 4;
            // 
            // chParadigmPlusPartCode
            // 
            this.chParadigmPlusPartCode.DataPropertyName = "Identifier";
            this.chParadigmPlusPartCode.HeaderText = "Code";
            this.chParadigmPlusPartCode.Name = "chParadigmPlusPartCode";
            this.chParadigmPlusPartCode.ReadOnly = true;
            this.chParadigmPlusPartCode.Width = 150;
            // 
            // chParadigmPlusField
            // 
            this.chParadigmPlusField.DataPropertyName = "FieldName";
            this.chParadigmPlusField.HeaderText = "Field";
            this.chParadigmPlusField.Name = "chParadigmPlusField";
            this.chParadigmPlusField.ReadOnly = true;
            this.chParadigmPlusField.Width = 150;
            // 
            // chParadigmPlusPartErrorMessage
            // 
            this.chParadigmPlusPartErrorMessage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chParadigmPlusPartErrorMessage.DataPropertyName = "ErrorMessage";
            this.chParadigmPlusPartErrorMessage.HeaderText = "Message";
            this.chParadigmPlusPartErrorMessage.Name = "chParadigmPlusPartErrorMessage";
            this.chParadigmPlusPartErrorMessage.ReadOnly = true;
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.panel2);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel3.Location = new System.Drawing.Point(0, 0);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(772, 316);
            this.panel3.TabIndex = 3;
            // 
            // FormViewErrors
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnClose;
            this.ClientSize = new System.Drawing.Size(772, 349);
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.pnlBottom);
            this.MinimumSize = new System.Drawing.Size(600, 387);
            this.Name = "FormViewErrors";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "View Errors";
            this.pnlBottom.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.tabControlMain.ResumeLayout(false);
            this.tpItemMasters.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemMasterErrors)).EndInit();
            this.tpItemLocations.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemLocationErrors)).EndInit();
            this.tpParentBranches.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvParentBranchErrors)).EndInit();
            this.tpBranches.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvBranchErrors)).EndInit();
            this.tpVendors.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvVendorErrors)).EndInit();
            this.tpItemGroups.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemGroupErrors)).EndInit();
            this.tpVendorPartLocations.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvVendorPartLocationErrors)).EndInit();
            this.tpUnitsOfMeasure.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvUnitsOfMeasureErrors)).EndInit();
            this.tpStandardCosts.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvStandardCostErrors)).EndInit();
            this.tpParadigmPlusParts.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvParadigmPlusPartErrors)).EndInit();
            this.panel3.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
    } 
}
