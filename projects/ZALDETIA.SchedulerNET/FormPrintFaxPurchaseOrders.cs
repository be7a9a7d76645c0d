/*
 * Lets the user search purchase orders by vendor, PO number, SO number, sent status and PO method,
 * list the matches in a grid of checkboxes, and send the checked ones through a report chooser.
 * Initialize must be called before the form is used, because the filters, the search and sending
 * all go through the data access object it stores. Search builds a POSearchData from the filter
 * controls, and PopulateGrid merges rows that share a PO number and tags each grid row with its
 * POLimitedInfo. btnSend_Click loads the full order for each checked tagged row, passes the list
 * to PurchasingReportingLogicRevised through ReportChooser events, and then searches again.
 * CheckAllPOs and the cell click handler keep the Check All box in step with the row checkboxes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex.Inventory;
using TormeVex.Purchasing;
using ZALDETIA.Errorhandler;
using ZALDETIA.SchedulerNET.Properties;
using TormeVex;

namespace ZALDETIA.SchedulerNET {
    /// <summary>
    /// Form that handles printing/faxing PO's
    /// </summary>
    public class FormPrintFaxPurchaseOrders : Form {
        /// <summary>
        /// Pressing F1 on the form opens the topic named by HELP_FILE_TOPIC inside HELP_FILE_NAME.
        /// </summary>
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/The_Search_Menu/Print_Fax_Purchase_Orders_Form.htm";

        /// <summary>
        /// This stays null until Initialize runs, so PopulateFilters, Search and btnSend_Click all
        /// need Initialize to have been called first.
        /// </summary>
        private BaseDataAccess m_oDataAccess = null;
        /// <summary>
        /// This is only passed on to the reporting logic when sending.
        /// </summary>
        private clsApplicationObject m_oAppObject = null;

        /// <summary>
        /// Constructor
        /// </summary>
        public FormPrintFaxPurchaseOrders() {
            // The controls must exist before the help provider is attached to the form.
            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            // With the Topic navigator, the keyword is opened as a page path inside the help file
            // rather than searched in its index.
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        /// <summary>
        /// Initializes the form
        /// </summary>
        /// <param name="Icon"></param>
        /// <param name="DataAccess"></param>
        /// <param name="AppObject"></param>
        public void Initialize(Icon Icon, BaseDataAccess DataAccess, clsApplicationObject AppObject) {
            this.Icon = Icon;
            // Both dependencies are stored before PopulateFilters and Search, which read them.
            m_oDataAccess = DataAccess;
            m_oAppObject = AppObject;

            PopulateFilters();

            // The filter items must already exist, because setting SelectedItem to a value not in
            // the list has no effect. The first search therefore shows only unsent POs.
            cboSent.SelectedItem = "No";

            Search();

            CheckAllPOs(true);
        }

        /// <summary>
        /// Populates the filters
        /// </summary>
        private void PopulateFilters() {
            // The vendor list is loaded once for each Initialize call.
            List<VendorLimitedInfo> vendors = m_oDataAccess.GetAllVendorsLimitedInfo();
            BindingSource vendorsBs = new BindingSource();
            vendorsBs.DataSource = vendors;

            // Search reads SelectedItem and not SelectedValue, so ValueMember only affects display
            // binding here.
            cboVendors.DataSource = vendorsBs;
            cboVendors.DisplayMember = "Name";
            cboVendors.ValueMember = "ID";
            // Binding a data source selects the first vendor. Clearing the selection here keeps
            // the vendor filter off by default.
            cboVendors.SelectedIndex = -1;

            cboPOMethods.Items.Clear();
            // Each entry is a boxed enum value, which lets Search cast SelectedItem straight back
            // to POFaxEmailMethods.
            foreach (POFaxEmailMethods enumValue in Enum.GetValues(typeof(POFaxEmailMethods))) {
                // None is never offered, because Search always sets ExcludeNonePOMethod.
                if (enumValue != POFaxEmailMethods.None) {
                    cboPOMethods.Items.Add(enumValue);
                }
            }

            // The blank entry comes first and stands for "no sent filter", which is what
            // btnClear_Click selects.
            cboSent.Items.Add(string.Empty);
            cboSent.Items.Add("Yes");
            cboSent.Items.Add("No");
        }

        /// <summary>
        /// Searches for any posibble POs
        /// </summary>
        private void Search() {
            Cursor = Cursors.WaitCursor;

            // A fresh search object is built on every call, so a filter left unset here is simply
            // not applied.
            POSearchData poSearchData = new POSearchData();

            // After Clear, both the index and the item are reset, so this branch is skipped and no
            // vendor filter applies.
            if (cboVendors.SelectedIndex != -1 || cboVendors.SelectedItem != null) {
                // The cast works because the combo is bound to a list of VendorLimitedInfo, so
                // SelectedItem is the list element itself.
                poSearchData.VendorID = ((VendorLimitedInfo)cboVendors.SelectedItem).ID;
            }

            int temp = 0;
            // Blank or integer text is passed on. Any other text is replaced by "-1" instead of
            // being sent as typed.
            if (txtPONumber.Text.Trim() == string.Empty || int.TryParse(txtPONumber.Text, out temp)) {
                // int.TryParse accepts a leading sign, so "-5" is passed through, while "12a"
                // becomes "-1". The text passed on is untrimmed.
                poSearchData.PONumber = SQLHelper.MakeSQLStatementSafeNoQuotes(txtPONumber.Text);
            }
            else {
                poSearchData.PONumber = "-1";
            }

            // SO number text follows the same rules as the PO number.
            if (txtSONumber.Text.Trim() == string.Empty || int.TryParse(txtSONumber.Text, out temp)) {
                poSearchData.SONumber = SQLHelper.MakeSQLStatementSafeNoQuotes(txtSONumber.Text);
            }
            else {
                poSearchData.SONumber = "-1";
            }

            if (cboSent.SelectedIndex != -1 || cboSent.SelectedItem != null) {
                // The blank item matches neither branch, so IsSent stays unset and no sent filter
                // applies.
                if (cboSent.SelectedItem.ToString() == "Yes") {
                    poSearchData.IsSent = true;
                }
                else if (cboSent.SelectedItem.ToString() == "No") {
                    poSearchData.IsSent = false;
                }
            }

            if (cboPOMethods.SelectedIndex != -1 || cboPOMethods.SelectedItem != null) {
                poSearchData.POMethod = (POFaxEmailMethods)cboPOMethods.SelectedItem;
            }

            // These two flags are set whatever the user picked, so POs with method None and
            // cancelled POs never appear.
            poSearchData.ExcludeNonePOMethod = true;
            poSearchData.FilterCancelled = true;

            // The result may be null or empty, and PopulateGrid shows a placeholder row in that
            // case.
            PopulateGrid(m_oDataAccess.SearchForPONumber(poSearchData));

            // Every search result starts out checked, and Check All is kept in step with it.
            CheckAllPOs(true);

            Cursor = Cursors.Default;
        }

        /// <summary>
        /// Populates the grid with the given list of purchase orders
        /// </summary>
        /// <param name="PurchaseOrders"></param>
        private void PopulateGrid(POLimitedInfoList PurchaseOrders) {
            if (PurchaseOrders != null && PurchaseOrders.Count > 0) {
                //Combine same PO with different SOIDs
                string POID = string.Empty;
                // SONumber holds the last SO number appended, SONumberCombined holds the running
                // text for the current group, and rmove is that group's head row.
                string SONumber = string.Empty;
                string SONumberCombined = string.Empty;
                POLimitedInfo rmove = null;
                List<POLimitedInfo> toRemove = new List<POLimitedInfo>();

                // Merging assumes rows for the same PO number arrive next to each other. The first
                // row of each run becomes the group head (rmove), and later rows add their SO
                // number to it and are dropped. For example, rows (100, SO 5), (100, SO 7) and
                // (101, SO 8) become (100, "5; 7") and (101, "8"). An SO number is skipped only
                // when it equals the one appended just before it.
                foreach (POLimitedInfo po in PurchaseOrders) {
                    //Same id
                    if (POID == po.PONumber) {
                        //Add to toRemove list and append SO number if a new one, and add to combined string and set rmove var if needed
                        if (po.SONumber != string.Empty && po.SONumber != SONumber) {
                            SONumber = po.SONumber;
                            SONumberCombined = SONumberCombined + "; " + SONumber;
                        }
                        // Duplicates are collected and removed after the loop, because the list
                        // cannot be changed while foreach is enumerating it.
                        toRemove.Add(po);
                    }
                    //New id
                    else {
                        // This closes the previous group, writing its combined SO numbers back to
                        // that group's head row. An empty combined string leaves the head's
                        // SONumber untouched.
                        if (rmove != null && !string.IsNullOrEmpty(SONumberCombined)) {
                            rmove.SONumber = SONumberCombined;
                        }
                        POID = po.PONumber;
                        // The combined text starts from the head's own SO number. If the head's SO
                        // number is empty and a later row has SO 7, the result is "; 7".
                        SONumberCombined = po.SONumber;
                        SONumber = po.SONumber;
                        rmove = po;
                    }
                }

                //Combine so ids
                if (SONumberCombined.Length > 0) {
                    // The last group is never closed inside the loop, so its combined SO numbers
                    // are written back here.
                    rmove.SONumber = SONumberCombined;
                }

                // Remove poid already has been combined.
                foreach (POLimitedInfo po in toRemove) {
                    // After this loop, the list holds one row for each run of equal PO numbers.
                    PurchaseOrders.Remove(po);
                }

                // Earlier results are discarded before the new rows are added.
                dgvPurchaseOrders.Rows.Clear();

                // Rows[counter] addresses the row just added only because Clear emptied the grid
                // and AllowUserToAddRows is false, so no new-row placeholder shifts the index.
                for (int counter = 0; counter < PurchaseOrders.Count; counter++) {
                    // A new row's checkbox cell stays null until CheckAllPOs sets it, and
                    // Convert.ToBoolean reads null as false.
                    dgvPurchaseOrders.Rows.Add();

                    dgvPurchaseOrders.Rows[counter].Cells["chPONumber"].Value = PurchaseOrders[counter].PONumber;
                    dgvPurchaseOrders.Rows[counter].Cells["chSONumber"].Value = PurchaseOrders[counter].SONumber;
                    dgvPurchaseOrders.Rows[counter].Cells["chVendor"].Value = PurchaseOrders[counter].Vendor;
                    dgvPurchaseOrders.Rows[counter].Cells["chPOMethod"].Value = PurchaseOrders[counter].POMethod;
                    if (PurchaseOrders[counter].IsSent.HasValue) {
                        // A null IsSent leaves the Sent cell blank.
                        dgvPurchaseOrders.Rows[counter].Cells["chSent"].Value = Convert.ToBoolean(PurchaseOrders[counter].IsSent) ? "Yes" : "No";
                    }

                    // The Tag is what btnSend_Click reads to load the full purchase order, so
                    // every real row must carry one.
                    dgvPurchaseOrders.Rows[counter].Tag = PurchaseOrders[counter];
                }

                dgvPurchaseOrders.Refresh();
            }
            else {
                // This placeholder row has no Tag. Send skips it through the null check even when
                // it is checked.
                dgvPurchaseOrders.Rows.Clear();
                dgvPurchaseOrders.Rows.Add();

                // Only the PO Number cell is filled, and the other cells stay empty.
                dgvPurchaseOrders.Rows[0].Cells["chPONumber"].Value = "No PO found";

                dgvPurchaseOrders.Refresh();
            }
        }

        /// <summary>
        /// Checks all the poss boxes
        /// </summary>
        /// <param name="Check"></param>
        private void CheckAllPOs(bool Check) {
            // The "No PO found" row is included, so it is checked as well.
            foreach (DataGridViewRow row in dgvPurchaseOrders.Rows) {
                row.Cells["chCheck"].Value = Check;
            }

            // Setting Checked in code does not raise Click, so chkAll_Click is not triggered from
            // here.
            chkAll.Checked = Check;
        }

        #region Toolbar related events

        private void btnSearch_Click(object sender, EventArgs e) {
            Search();
        }

        private void btnClear_Click(object sender, EventArgs e) {
            txtPONumber.Text = string.Empty;
            txtSONumber.Text = string.Empty;
            // An index of -1 clears the selection in both combos, which turns off the vendor and
            // method filters.
            cboVendors.SelectedIndex = -1;
            cboPOMethods.SelectedIndex = -1;
            // This selects the blank item, which means no sent filter. Clear does not run the
            // search itself.
            cboSent.SelectedItem = string.Empty;
        }

        #endregion Toolbar related events

        /// <summary>
        /// Generic key down event that will trigger the search
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Generic_KeyDown(object sender, KeyEventArgs e) {
            // KeyData must equal Return exactly, so Enter pressed with a modifier such as Shift
            // does not search. This handler is attached to all five filter controls.
            if (e.KeyData == Keys.Return) {
                btnSearch_Click(sender, e);
                // This stops Enter from being processed further as a key press after the search
                // has run.
                e.SuppressKeyPress = true;
            }
        }

        /// <summary>
        /// Handles sending the POs
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void btnSend_Click(object sender, EventArgs e) {
            Cursor = Cursors.WaitCursor;

            List<PurchaseOrder> POList = new List<PurchaseOrder>();

            // The report entries are collected before the POs are loaded and are handed to
            // ReportChooser as they are returned.
            ArrayList htReports = new ArrayList();
            // The chooser lists the user's active PO reports followed by the default ones.
            htReports.AddRange(m_oDataAccess.GetAllScheduleActiveReports(true, m_oDataAccess.User, SchedulerActiveReportTypes.PurchaseOrder));
            htReports.AddRange(m_oDataAccess.GetAllScheduleDefaultActiveReports(m_oDataAccess.User, SchedulerActiveReportTypes.PurchaseOrder));

            foreach (DataGridViewRow row in dgvPurchaseOrders.Rows) {
                // A cell that was never set holds null, which Convert.ToBoolean turns into false,
                // so such a row counts as unchecked.
                if (Convert.ToBoolean(row.Cells["chCheck"].Value)) {
                    // The placeholder row has a null Tag, so the cast yields null rather than
                    // failing.
                    POLimitedInfo POLimited = (POLimitedInfo)row.Tag;
                    if (POLimited != null) {
                        PurchaseOrder PO = new PurchaseOrder();
                        // Each checked row causes one full purchase order load.
                        PO = m_oDataAccess.LoadPurchaseOrder(POLimited.ID, true);
                        POList.Add(PO);
                    }
                }
            }

            Cursor = Cursors.Default;

            // When nothing is checked, no chooser is shown and the list is not refreshed.
            if (POList.Count > 0) {
                string InstallPath = string.Empty;
                InstallPath = this.GetType().Assembly.Location;
                // This keeps only the directory of the running assembly. For example,
                // "...\bin\App.exe" becomes "...\bin".
                InstallPath = InstallPath.Substring(0, InstallPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar));

                try {
                    // The reporting logic receives the loaded orders, the install directory and
                    // the scheduler configuration it needs in order to send.
                    PurchasingReportingLogicRevised clsPRR = new PurchasingReportingLogicRevised(m_oDataAccess, POList, InstallPath, m_oDataAccess.SchedulerConfiguration, m_oAppObject);

                    clsPRR.AppObject = m_oAppObject;

                    // Sending and viewing happen inside the chooser's events, which are routed to
                    // the reporting logic, while the dialog is open.
                    ReportChooser frmChooseUser = new ReportChooser(htReports);
                    frmChooseUser.SendReports += new ReportChooser.OnSendReportsHandler(clsPRR.SendReports);
                    frmChooseUser.ViewReport += new ReportChooser.OnViewReportHandler(clsPRR.ViewReport);
                    frmChooseUser.SetButtonToSend();

                    // This is modal, so the code after it runs only once the chooser closes.
                    frmChooseUser.ShowDialog(this);
                    frmChooseUser.Dispose();
                    frmChooseUser.Close();
                }
                catch (Exception exc) {
                    // Any exception that reaches this point is shown in the error dialog instead
                    // of ending the send handler.
                    ErrorHandler errHandler = new ErrorHandler(exc);
                    errHandler.ShowDialog();
                    errHandler.Dispose();
                }

                // The search runs again even after an error, so the sent status is reloaded and
                // all rows are checked again.
                Search();
            }
        }

        /// <summary>
        /// Cell click content event handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvPurchaseOrders_CellContentClick(object sender, DataGridViewCellEventArgs e) {
            // The pending checkbox edit is committed first. Without it, the clicked cell still
            // holds its old value and the count is off by one.
            dgvPurchaseOrders.EndEdit();
            // Clicks on any column other than the checkbox column do not change Check All.
            if (e.ColumnIndex == chCheck.Index) {
                int count = 0;
                foreach (DataGridViewRow row in dgvPurchaseOrders.Rows) {
                    // Unset cells count as unchecked, because Convert.ToBoolean reads null as
                    // false.
                    if (Convert.ToBoolean(row.Cells[e.ColumnIndex].Value)) {
                        count++;
                    }
                }

                // Check All stays ticked only when every row, including a "No PO found" row, is
                // checked.
                chkAll.Checked = count == dgvPurchaseOrders.Rows.Count;
            }
        }

        /// <summary>
        /// Checkbox all click event handler
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void chkAll_Click(object sender, EventArgs e) {
            // This handler uses Click rather than CheckedChanged, so CheckAllPOs setting
            // chkAll.Checked in code does not call back into itself.
            CheckAllPOs(chkAll.Checked);
        }

        /// <summary>
        /// Handles sorting the number columns numerically
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvPurchaseOrders_SortCompare(object sender, DataGridViewSortCompareEventArgs e) {
            // The grid raises SortCompare because its rows are added by hand and not through a
            // DataSource. Only these two columns get the numeric order.
            if (e.Column.Name == "chPONumber" || e.Column.Name == "chSONumber") {
                int first, second;
                // PO and SO values compare as integers, so "9" sorts before "10". Non-numeric
                // values, such as combined "5; 7" or blanks, sort before numbers in ascending
                // order and compare as strings among themselves.
                if (int.TryParse(e.CellValue1.ToString(), out first)) {
                    if (int.TryParse(e.CellValue2.ToString(), out second)) {
                        e.SortResult = first.CompareTo(second);
                    }
                    else {
                        e.SortResult = 1;
                    }
                }
                else if (int.TryParse(e.CellValue2.ToString(), out second)) {
                    e.SortResult = -1;
                }
                else {
                    e.SortResult = e.CellValue1.ToString().CompareTo(e.CellValue2.ToString());
                }

                // Handled must be set, or the grid ignores SortResult. Other columns keep the
                // default comparison.
                e.Handled = true;
            }
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing) {
            if (disposing && components != null) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Designer

        private IContainer components = null;
        private SplitContainer splitContainer1;
        private Panel pnlTopLeft;
        private ToolStrip tsSearch;
        private ToolStripButton btnSearch;
        private ToolStripButton btnClear;
        private Panel pnlMainLeft;
        private DataGridView dgvPurchaseOrders;
        private Panel pnlMainRight;
        private Panel pnlTopRight;
        private Label lblDesc;
        private Panel pnlBottomRight;
        private Button btnClose;
        private Button btnSend;
        private GroupBox grpSearchOptions;
        private TextBox txtPONumber;
        private ComboBox cboPOMethods;
        private ComboBox cboVendors;
        private TextBox txtSONumber;
        private ComboBox cboSent;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn3;
        private DataGridViewTextBoxColumn dataGridViewTextBoxColumn4;
        private CheckBox chkAll;
        /// <summary>
        /// Its Name is used as a string cell key in PopulateGrid, CheckAllPOs and btnSend_Click,
        /// and its Index is compared in the cell click handler, so renaming it means updating those
        /// places.
        /// </summary>
        private DataGridViewCheckBoxColumn chCheck;
        private DataGridViewTextBoxColumn chPONumber;
        private DataGridViewTextBoxColumn chVendor;
        private DataGridViewTextBoxColumn chSONumber;
        private DataGridViewTextBoxColumn chPOMethod;
        private DataGridViewTextBoxColumn chSent;
        private Label label5;
        private Label label4;
        private Label label3;
        private Label label2;
        private Label label1;

        /// <summary>
        /// Builds a split layout with the toolbar and search filters on the left, and on the right
        /// the description, the grid, and a bottom bar with Check All, Send and Close. Every filter
        /// control is wired to Generic_KeyDown. The grid columns carry DataPropertyName values, but
        /// rows are filled by hand in PopulateGrid. Close has DialogResult Cancel, so it closes the
        /// form when the form is shown modally. Check All starts checked.
        /// </summary>
        private void InitializeComponent() {
            DataGridViewCellStyle headerStyle = new DataGridViewCellStyle();
            DataGridViewCellStyle cellStyle = new DataGridViewCellStyle();
            DataGridViewCellStyle rowHeaderStyle = new DataGridViewCellStyle();
            this.splitContainer1 = new SplitContainer();
            this.pnlMainLeft = new Panel();
            this.grpSearchOptions = new GroupBox();
            this.label5 = new Label();
            this.label4 = new Label();
            this.label3 = new Label();
            this.label2 = new Label();
            this.label1 = new Label();
            this.cboSent = new ComboBox();
            this.cboPOMethods = new ComboBox();
            this.cboVendors = new ComboBox();
            this.txtSONumber = new TextBox();
            this.txtPONumber = new TextBox();
            this.pnlTopLeft = new Panel();
            this.tsSearch = new ToolStrip();
            this.btnSearch = new ToolStripButton();
            this.btnClear = new ToolStripButton();
            this.pnlBottomRight = new Panel();
            this.chkAll = new CheckBox();
            this.btnClose = new Button();
            this.btnSend = new Button();
            this.pnlMainRight = new Panel();
            this.dgvPurchaseOrders = new DataGridView();
            this.chCheck = new DataGridViewCheckBoxColumn();
            this.chPONumber = new DataGridViewTextBoxColumn();
            this.chVendor = new DataGridViewTextBoxColumn();
            this.chSONumber = new DataGridViewTextBoxColumn();
            this.chPOMethod = new DataGridViewTextBoxColumn();
            this.chSent = new DataGridViewTextBoxColumn();
            this.pnlTopRight = new Panel();
            this.lblDesc = new Label();
            this.dataGridViewTextBoxColumn1 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn3 = new DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn4 = new DataGridViewTextBoxColumn();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.pnlMainLeft.SuspendLayout();
            this.grpSearchOptions.SuspendLayout();
            this.pnlTopLeft.SuspendLayout();
            this.tsSearch.SuspendLayout();
            this.pnlBottomRight.SuspendLayout();
            this.pnlMainRight.SuspendLayout();
            ((ISupportInitialize)this.dgvPurchaseOrders).BeginInit();
            this.pnlTopRight.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = DockStyle.Fill;
            this.splitContainer1.Location = new Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            this.splitContainer1.Panel1.Controls.Add(this.pnlMainLeft);
            this.splitContainer1.Panel1.Controls.Add(this.pnlTopLeft);
            this.splitContainer1.Panel2.Controls.Add(this.pnlBottomRight);
            this.splitContainer1.Panel2.Controls.Add(this.pnlMainRight);
            this.splitContainer1.Panel2.Controls.Add(this.pnlTopRight);
            this.splitContainer1.Size = new Size(929, 522);
            this.splitContainer1.SplitterDistance = 308;
            this.splitContainer1.TabIndex = 1;
            // 
            // pnlMainLeft
            // 
            this.pnlMainLeft.BackColor = SystemColors.Window;
            this.pnlMainLeft.Controls.Add(this.grpSearchOptions);
            this.pnlMainLeft.Dock = DockStyle.Fill;
            this.pnlMainLeft.Location = new Point(0, 28);
            this.pnlMainLeft.Name = "pnlMainLeft";
            this.pnlMainLeft.Size = new Size(308, 494);
            this.pnlMainLeft.TabIndex = 1;
            // 
            // grpSearchOptions
            // 
            this.grpSearchOptions.Controls.Add(this.label5);
            this.grpSearchOptions.Controls.Add(this.label4);
            this.grpSearchOptions.Controls.Add(this.label3);
            this.grpSearchOptions.Controls.Add(this.label2);
            this.grpSearchOptions.Controls.Add(this.label1);
            this.grpSearchOptions.Controls.Add(this.cboSent);
            this.grpSearchOptions.Controls.Add(this.cboPOMethods);
            this.grpSearchOptions.Controls.Add(this.cboVendors);
            this.grpSearchOptions.Controls.Add(this.txtSONumber);
            this.grpSearchOptions.Controls.Add(this.txtPONumber);
            this.grpSearchOptions.Dock = DockStyle.Fill;
            this.grpSearchOptions.Location = new Point(0, 0);
            this.grpSearchOptions.Name = "grpSearchOptions";
            this.grpSearchOptions.Size = new Size(308, 494);
            this.grpSearchOptions.TabIndex = 0;
            this.grpSearchOptions.TabStop = false;
            this.grpSearchOptions.Text = "Search Options";
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new Point(6, 131);
            this.label5.Name = "label5";
            this.label5.Size = new Size(32, 13);
            this.label5.TabIndex = 14;
            this.label5.Text = "Sent:";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new Point(6, 104);
            this.label4.Name = "label4";
            this.label4.Size = new Size(64, 13);
            this.label4.TabIndex = 13;
            this.label4.Text = "PO Method:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new Point(6, 77);
            this.label3.Name = "label3";
            this.label3.Size = new Size(44, 13);
            this.label3.TabIndex = 12;
            this.label3.Text = "Vendor:";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new Point(6, 50);
            this.label2.Name = "label2";
            this.label2.Size = new Size(65, 13);
            this.label2.TabIndex = 11;
            this.label2.Text = "PO Number:";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new Point(6, 25);
            this.label1.Name = "label1";
            this.label1.Size = new Size(65, 13);
            this.label1.TabIndex = 10;
            this.label1.Text = "SO Number:";
            // 
            // cboSent
            // 
            this.cboSent.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.cboSent.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboSent.FormattingEnabled = true;
            this.cboSent.Location = new Point(75, 128);
            this.cboSent.Name = "cboSent";
            this.cboSent.Size = new Size(227, 21);
            this.cboSent.TabIndex = 9;
            this.cboSent.KeyDown += new KeyEventHandler(this.Generic_KeyDown);
            // 
            // cboPOMethods
            // 
            this.cboPOMethods.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.cboPOMethods.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboPOMethods.FormattingEnabled = true;
            this.cboPOMethods.Location = new Point(75, 101);
            this.cboPOMethods.Name = "cboPOMethods";
            this.cboPOMethods.Size = new Size(227, 21);
            this.cboPOMethods.TabIndex = 7;
            this.cboPOMethods.KeyDown += new KeyEventHandler(this.Generic_KeyDown);
            // 
            // cboVendors
            // 
            this.cboVendors.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.cboVendors.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboVendors.FormattingEnabled = true;
            this.cboVendors.Location = new Point(75, 74);
            this.cboVendors.Name = "cboVendors";
            this.cboVendors.Size = new Size(227, 21);
            this.cboVendors.TabIndex = 5;
            this.cboVendors.KeyDown += new KeyEventHandler(this.Generic_KeyDown);
            // 
            // txtSONumber
            // 
            this.txtSONumber.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtSONumber.Location = new Point(75, 22);
            this.txtSONumber.Name = "txtSONumber";
            this.txtSONumber.Size = new Size(227, 20);
            this.txtSONumber.TabIndex = 3;
            this.txtSONumber.KeyDown += new KeyEventHandler(this.Generic_KeyDown);
            // 
            // txtPONumber
            // 
            this.txtPONumber.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            this.txtPONumber.Location = new Point(75, 48);
            this.txtPONumber.Name = "txtPONumber";
            this.txtPONumber.Size = new Size(227, 20);
            this.txtPONumber.TabIndex = 1;
            this.txtPONumber.KeyDown += new KeyEventHandler(this.Generic_KeyDown);
            // 
            // pnlTopLeft
            // 
            this.pnlTopLeft.Controls.Add(this.tsSearch);
            this.pnlTopLeft.Dock = DockStyle.Top;
            this.pnlTopLeft.Location = new Point(0, 0);
            this.pnlTopLeft.Name = "pnlTopLeft";
            this.pnlTopLeft.Size = new Size(308, 28);
            this.pnlTopLeft.TabIndex = 0;
            // 
            // tsSearch
            // 
            this.tsSearch.Dock = DockStyle.Fill;
            this.tsSearch.GripStyle = ToolStripGripStyle.Hidden;
            this.tsSearch.Items.AddRange(new ToolStripItem[] {
                this.btnSearch,
                this.btnClear});
            this.tsSearch.Location = new Point(0, 0);
            this.tsSearch.Name = "tsSearch";
            this.tsSearch.Size = new Size(308, 28);
            this.tsSearch.TabIndex = 10;
            // 
            // btnSearch
            // 
            this.btnSearch.Image = Properties.Resources.XPSearchUI;
            this.btnSearch.ImageTransparentColor = Color.Magenta;
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new Size(62, 25);
            this.btnSearch.Text = "Search";
            this.btnSearch.ToolTipText = "Start the search";
            this.btnSearch.Click += new EventHandler(this.btnSearch_Click);
            // 
            // btnClear
            // 
            this.btnClear.Image = Properties.Resources.XPClear;
            this.btnClear.Name = "btnClear";
            this.btnClear.Size = new Size(54, 25);
            this.btnClear.Text = "Clear";
            this.btnClear.ToolTipText = "Clear the current search criteria";
            this.btnClear.Click += new EventHandler(this.btnClear_Click);
            // 
            // pnlBottomRight
            // 
            this.pnlBottomRight.Controls.Add(this.chkAll);
            this.pnlBottomRight.Controls.Add(this.btnClose);
            this.pnlBottomRight.Controls.Add(this.btnSend);
            this.pnlBottomRight.Dock = DockStyle.Bottom;
            this.pnlBottomRight.Location = new Point(0, 489);
            this.pnlBottomRight.Name = "pnlBottomRight";
            this.pnlBottomRight.Size = new Size(617, 33);
            this.pnlBottomRight.TabIndex = 3;
            // 
            // chkAll
            // 
            this.chkAll.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.chkAll.AutoSize = true;
            this.chkAll.Checked = true;
            this.chkAll.CheckState = CheckState.Checked;
            this.chkAll.Location = new Point(7, 9);
            this.chkAll.Name = "chkAll";
            this.chkAll.Size = new Size(71, 17);
            this.chkAll.TabIndex = 2;
            this.chkAll.Text = "Check All";
            this.chkAll.UseVisualStyleBackColor = true;
            this.chkAll.Click += new EventHandler(this.chkAll_Click);
            // 
            // btnClose
            // 
            this.btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnClose.DialogResult = DialogResult.Cancel;
            this.btnClose.Location = new Point(539, 5);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new Size(75, 23);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            // 
            // btnSend
            // 
            this.btnSend.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnSend.Location = new Point(458, 5);
            this.btnSend.Name = "btnSend";
            this.btnSend.Size = new Size(75, 23);
            this.btnSend.TabIndex = 0;
            this.btnSend.Text = "Send";
            this.btnSend.UseVisualStyleBackColor = true;
            this.btnSend.Click += new EventHandler(this.btnSend_Click);
            // 
            // pnlMainRight
            // 
            this.pnlMainRight.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.pnlMainRight.Controls.Add(this.dgvPurchaseOrders);
            this.pnlMainRight.Location = new Point(0, 28);
            this.pnlMainRight.Name = "pnlMainRight";
            this.pnlMainRight.Size = new Size(617, 460);
            this.pnlMainRight.TabIndex = 2;
            // 
            // dgvPurchaseOrders
            // 
            this.dgvPurchaseOrders.AllowUserToAddRows = false;
            this.dgvPurchaseOrders.AllowUserToDeleteRows = false;
            this.dgvPurchaseOrders.AllowUserToResizeRows = false;
            this.dgvPurchaseOrders.BackgroundColor = SystemColors.Window;
            headerStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            headerStyle.BackColor = SystemColors.Control;
            headerStyle.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            headerStyle.ForeColor = SystemColors.WindowText;
            headerStyle.SelectionBackColor = SystemColors.Highlight;
            headerStyle.SelectionForeColor = SystemColors.HighlightText;
            headerStyle.WrapMode = DataGridViewTriState.True;
            this.dgvPurchaseOrders.ColumnHeadersDefaultCellStyle = headerStyle;
            this.dgvPurchaseOrders.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvPurchaseOrders.Columns.AddRange(new DataGridViewColumn[] {
                this.chCheck,
                this.chPONumber,
                this.chVendor,
                this.chSONumber,
                this.chPOMethod,
                this.chSent});
            cellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            cellStyle.BackColor = SystemColors.Window;
            cellStyle.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            cellStyle.ForeColor = SystemColors.ControlText;
            cellStyle.SelectionBackColor = SystemColors.Highlight;
            cellStyle.SelectionForeColor = SystemColors.HighlightText;
            cellStyle.WrapMode = DataGridViewTriState.False;
            this.dgvPurchaseOrders.DefaultCellStyle = cellStyle;
            this.dgvPurchaseOrders.Dock = DockStyle.Fill;
            this.dgvPurchaseOrders.Location = new Point(0, 0);
            this.dgvPurchaseOrders.Name = "dgvPurchaseOrders";
            rowHeaderStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
            rowHeaderStyle.BackColor = SystemColors.Control;
            rowHeaderStyle.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            rowHeaderStyle.ForeColor = SystemColors.WindowText;
            rowHeaderStyle.SelectionBackColor = SystemColors.Highlight;
            rowHeaderStyle.SelectionForeColor = SystemColors.HighlightText;
            rowHeaderStyle.WrapMode = DataGridViewTriState.True;
            this.dgvPurchaseOrders.RowHeadersDefaultCellStyle = rowHeaderStyle;
            this.dgvPurchaseOrders.RowHeadersVisible = false;
            this.dgvPurchaseOrders.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.dgvPurchaseOrders.Size = new Size(617, 460);
            this.dgvPurchaseOrders.TabIndex = 0;
            this.dgvPurchaseOrders.SortCompare += new DataGridViewSortCompareEventHandler(this.dgvPurchaseOrders_SortCompare);
            this.dgvPurchaseOrders.CellContentClick += new DataGridViewCellEventHandler(this.dgvPurchaseOrders_CellContentClick);
            // 
            // chCheck
            // 
            this.chCheck.HeaderText = "";
            this.chCheck.Name = "chCheck";
            this.chCheck.Width = 50;
            // 
            // chPONumber
            // 
            this.chPONumber.DataPropertyName = "PONumber";
            this.chPONumber.HeaderText = "PO Number";
            this.chPONumber.Name = "chPONumber";
            this.chPONumber.ReadOnly = true;
            // 
            // chVendor
            // 
            this.chVendor.DataPropertyName = "Vendor";
            this.chVendor.HeaderText = "Vendor";
            this.chVendor.Name = "chVendor";
            this.chVendor.ReadOnly = true;
            this.chVendor.Width = 200;
            // 
            // chSONumber
            // 
            this.chSONumber.DataPropertyName = "SONumber";
            this.chSONumber.HeaderText = "SO Number";
            this.chSONumber.Name = "chSONumber";
            this.chSONumber.ReadOnly = true;
            // 
            // chPOMethod
            // 
            this.chPOMethod.DataPropertyName = "POMethod";
            this.chPOMethod.HeaderText = "PO Method";
            this.chPOMethod.Name = "chPOMethod";
            this.chPOMethod.ReadOnly = true;
            // 
            // chSent
            // 
            this.chSent.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.chSent.DataPropertyName = "IsSent";
            this.chSent.HeaderText = "Sent";
            this.chSent.Name = "chSent";
            this.chSent.ReadOnly = true;
            // 
            // pnlTopRight
            // 
            this.pnlTopRight.BackColor = SystemColors.Window;
            this.pnlTopRight.Controls.Add(this.lblDesc);
            this.pnlTopRight.Dock = DockStyle.Top;
            this.pnlTopRight.Location = new Point(0, 0);
            this.pnlTopRight.Name = "pnlTopRight";
            this.pnlTopRight.Size = new Size(617, 28);
            this.pnlTopRight.TabIndex = 1;
            // 
            // lblDesc
            // 
            this.lblDesc.AutoSize = true;
            this.lblDesc.Location = new Point(4, 4);
            this.lblDesc.Name = "lblDesc";
            this.lblDesc.Size = new Size(437, 13);
            this.lblDesc.TabIndex = 0;
            this.lblDesc.Text = "Check purchase orders to be sent via their vendor's default PO method (Print, Fax, or Email)";
            // 
            // dataGridViewTextBoxColumn1
            // 
            this.dataGridViewTextBoxColumn1.HeaderText = "PO Number";
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            // 
            // dataGridViewTextBoxColumn2
            // 
            this.dataGridViewTextBoxColumn2.HeaderText = "Vendor";
            this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
            this.dataGridViewTextBoxColumn2.Width = 150;
            // 
            // dataGridViewTextBoxColumn3
            // 
            this.dataGridViewTextBoxColumn3.HeaderText = "PO Method";
            this.dataGridViewTextBoxColumn3.Name = "dataGridViewTextBoxColumn3";
            // 
            // dataGridViewTextBoxColumn4
            // 
            this.dataGridViewTextBoxColumn4.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn4.HeaderText = "Sent";
            this.dataGridViewTextBoxColumn4.Name = "dataGridViewTextBoxColumn4";
            // 
            // FormPrintFaxPurchaseOrders
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(929, 522);
            this.Controls.Add(this.splitContainer1);
            this.MinimumSize = new Size(945, 558);
            this.Name = "FormPrintFaxPurchaseOrders";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Print/Fax Purchase Orders";
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            this.splitContainer1.ResumeLayout(false);
            this.pnlMainLeft.ResumeLayout(false);
            this.grpSearchOptions.ResumeLayout(false);
            this.grpSearchOptions.PerformLayout();
            this.pnlTopLeft.ResumeLayout(false);
            this.pnlTopLeft.PerformLayout();
            this.tsSearch.ResumeLayout(false);
            this.tsSearch.PerformLayout();
            this.pnlBottomRight.ResumeLayout(false);
            this.pnlBottomRight.PerformLayout();
            this.pnlMainRight.ResumeLayout(false);
            ((ISupportInitialize)this.dgvPurchaseOrders).EndInit();
            this.pnlTopRight.ResumeLayout(false);
            this.pnlTopRight.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion Designer
    }
}
