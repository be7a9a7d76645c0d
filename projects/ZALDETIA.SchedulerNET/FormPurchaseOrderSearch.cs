/*
 * Implements a purchase order search window: the constructor fills the filter lists, applies user
 * permissions and configuration, then restores the last saved filter values. A search reads every
 * filter into a POSearchData and passes it to the data access layer. Result rows that share a PO
 * number are merged into one, with their SO numbers joined, and each grid row keeps its
 * POLimitedInfo in Tag. The edit, print, part print and vendor EDI handlers all read the selected
 * rows' Tag values. Toolbar enable state combines the permission flags read at construction with
 * the status of the selected row, and each button search saves the filters back to preferences.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex.Inventory;
using TormeVex.Purchasing;
using TormeVex;
using ZALDETIA.Controls;
using ZALDETIA.Controls.PropControl;
using ZALDETIA.SchedulerNET.Properties;

namespace ZALDETIA.SchedulerNET
{
    public partial class FormPurchaseOrderSearch : Form
    {
        /// <summary>
        /// Created in the constructor and bound to this form, so the help button and F1 open the
        /// topic below in the help file.
        /// </summary>
        private HelpProvider hpHelpProvider;

        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/The_Search_Menu/Purchase_Order.htm";

        //needed for the comparer
        private class POViewComparer : System.Collections.IComparer
        {
            /// <summary>
            /// Name of a public property that Compare reads by reflection from both objects being
            /// compared.
            /// </summary>
            private string _CompareBy;
            /// <summary>
            /// Passed through to ZALDETIAComparer.Compare, which uses it to choose how the two
            /// property values are compared.
            /// </summary>
            private Type _CompareAs;
            /// <summary>
            /// Sign multiplier for the comparer result: 1 keeps the order, -1 reverses it.
            /// </summary>
            private int _Order;

            public string CompareBy { set { _CompareBy = value; } }
            public System.Type CompareAs { set { _CompareAs = value; } }
            /// <summary>
            /// Ascending maps to 1, and every other SortOrder, including None, maps to -1. For
            /// example, a raw result of 1 becomes -1 when descending.
            /// </summary>
            public SortOrder Order { set { _Order = (value == SortOrder.Ascending ? 1 : -1); } }

            /// <summary>
            /// Order is assigned through its property rather than the field, so the SortOrder to
            /// 1/-1 mapping is applied.
            /// </summary>
            public POViewComparer(string compareBy, System.Type compareAs, System.Windows.Forms.SortOrder order)
            {
                _CompareBy = compareBy;
                _CompareAs = compareAs;
                Order = order;
            }
            /// <summary>
            /// Returns the comparer's result for the two property values, multiplied by _Order, so
            /// a single comparer serves both directions.
            /// </summary>
            public int Compare(Object x, Object y)
            {
                // The PropertyInfo comes from x's runtime type and is also used to read y, so both
                // objects must expose _CompareBy. If no such property exists, property is null.
                Type type = x.GetType();
                System.Reflection.PropertyInfo property = type.GetProperty(_CompareBy);
                object valX = property.GetValue(x, null);
                object valY = property.GetValue(y, null);

                // Null values become empty strings, so ZALDETIAComparer never receives a null
                // value from this method.
                if (valX == null)
                    valX = "";

                if (valY == null)
                    valY = "";

                //Use the compare class compare function
                return ZALDETIAComparer.Compare(valX, valY, _CompareAs) * _Order;
            }

        }

        //to hold the data access layer
        private BaseDataAccess m_oDA;
        private SchedulerConfiguration m_oSchedulerConfig;
        /// <summary>
        /// Folder that holds the running assembly, with no trailing separator. Both print paths
        /// pass it to PurchasingReportingLogicRevised.
        /// </summary>
        private string sAppPath;

        /// <summary>
        /// Supplies the current User for permission checks, branch defaults, report lists and the
        /// edit and EDI calls.
        /// </summary>
        ApplicationObject.clsApplicationObject m_clsAppObject;
        /// <summary>
        /// Edit permission. It stays false unless SetUserSecurity finds an application object, and
        /// it gates both btnEdit and the double-click edit.
        /// </summary>
        private bool m_bEdit;
        /// <summary>
        /// Print permission. It is read again by EnableDisable, so a row status can disable
        /// printing but never enable it past this flag.
        /// </summary>
        private bool m_bPrint;

        /// <summary>
        /// Edit form returned by the DisplayPurchaseOrder handler. While it is set, EditUnit does
        /// not attach another FormClosed handler. The close handler disposes it and resets it to
        /// null.
        /// </summary>
        FormEditPurchaseOrder m_frmPurchaseOrder;
        /// <summary>
        /// Raised by EditUnit to open a purchase order. The form returned by the subscriber is
        /// tracked so this window can refresh when that form closes with OK. With no subscriber,
        /// editing does nothing.
        /// </summary>
        public event DisplayPurchaseOrderHandler DisplayPurchaseOrder;

        /// <summary>
        /// When false, OnApprovalHold is removed from the status filter and POs with that status
        /// are left out of the results.
        /// </summary>
        bool m_bPOApprovalTiers;
        /// <summary>
        /// Vendor EDI permission. It is read once in the constructor and ANDed with the row status
        /// in EnableDisable.
        /// </summary>
        bool m_bVendorEDIEnabled = false;
        /// <summary>
        /// True only after DoSearch has added at least one real PO row. SelectionChanged checks it
        /// so the "No PO is found" placeholder row, whose status cell has no value, is never read.
        /// </summary>
        bool m_bRecordExists = false;

        #region Public Properties

        /// <summary>
        /// Write-only. All selects index 0, the blank entry that LoadPurchaseOrderTypes puts first;
        /// All itself is never in the list. Any other value is matched against the enum entries by
        /// ToString text. Changing SelectedIndex raises comboAutoType_SelectedIndexChanged, which
        /// shows or hides the client filter panel.
        /// </summary>
        public PurchaseOrderType DefaultPurchaseOrderType
        {
            set
            {
                if (value == PurchaseOrderType.All)
                {
                    comboAutoType.SelectedIndex = 0;
                }
                else
                {
                    for (int i = 1; i < comboAutoType.Items.Count - 1; i++)
                    {
                        // Entries after index 0 are boxed PurchaseOrderType values, so this cast
                        // holds for the range scanned.
                        if (((PurchaseOrderType)comboAutoType.Items[i]).ToString() == value.ToString())
                        {
                            comboAutoType.SelectedIndex = i;
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Set by the Resize handler: true when maximized, false when normal. Minimizing leaves the
        /// value unchanged, so it keeps the state from before minimizing.
        /// </summary>
        public bool WasMaximized
        {
            get;
            private set;
        }
        #endregion

        public FormPurchaseOrderSearch(System.Drawing.Icon icon, BaseDataAccess oDA, SchedulerConfiguration schedulerConfiguration, ApplicationObject.clsApplicationObject clsAppObject)
        {
            // Must run first, because every later line in the constructor uses the controls it
            // creates.
            InitializeComponent();
            // The help provider is set up here rather than in the designer file. HelpButton is
            // only shown on forms without minimize and maximize boxes.
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            // Keeps only the folder that holds this assembly by cutting at the last directory
            // separator. The folder is passed to the report printing logic.
            sAppPath = this.GetType().Assembly.Location;
            // For a location such as C:\Apps\Scheduler\Scheduler.exe, the result is
            // C:\Apps\Scheduler.
            sAppPath = sAppPath.Substring(0, sAppPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar));

            m_clsAppObject = clsAppObject;
            // Must come after m_clsAppObject is assigned, because SetUserSecurity reads
            // permissions for its User.
            SetUserSecurity();

            m_oSchedulerConfig = schedulerConfiguration;
            // Has to be set before LoadStatus runs below, because LoadStatus decides from it
            // whether OnApprovalHold stays in the status list.
            m_bPOApprovalTiers = schedulerConfiguration.EnablePOApprovalTiers;

            // The label text and the grid column header both come from the same configured text,
            // so the filter and the column carry the same name.
            lblPOComment.Text = m_oSchedulerConfig.PurchaseOrderCommentLabel + ":";
            dgvSearch.Columns["chPOComment"].HeaderText = m_oSchedulerConfig.PurchaseOrderCommentLabel;

            // The hold date filter panel and the hold date column are shown or hidden together
            // from one configuration flag.
            pnlHoldDateFilter.Visible = m_oSchedulerConfig.ShowPurchaseOrderHoldDate;
            dgvSearch.Columns["chVendorHoldDate"].Visible = m_oSchedulerConfig.ShowPurchaseOrderHoldDate;

            // "d" is the short date pattern. It only applies to cells holding DateTime values;
            // DoSearch writes "" when a date is missing.
            dgvSearch.Columns["chExpDate"].DefaultCellStyle.Format = "d";
            dgvSearch.Columns["chPurchaseDate"].DefaultCellStyle.Format = "d";
            dgvSearch.Columns["chVendorHoldDate"].DefaultCellStyle.Format = "d";

            // When this panel is hidden, DoSearch also skips the outstanding filter, because both
            // depend on the same configuration flag.
            pnlOutstandingFilter.Visible = m_oSchedulerConfig.PurchaseOrderOutstandingFlag;

            // The column depends only on the threshold configuration. The filter additionally
            // needs the accept-receptions permission. Without it, cboAwaitingAcceptance stays
            // empty, so DoSearch, SavePreferences, LoadPreference and btnClear all skip it.
            chAwaitingAcceptance.Visible = m_oSchedulerConfig.EnablePurchaseOrderReceivingThresholds;
            if (m_oSchedulerConfig.EnablePurchaseOrderReceivingThresholds && BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPPurchaseOrderAcceptReceptions"))
            {
                pnlAwaitingAcceptanceFilter.Visible = true;
                // The blank entry means no filter. DoSearch turns it into a null
                // AwaitingAcceptance, and "Yes" and "No" into true and false.
                cboAwaitingAcceptance.Items.Add(string.Empty);
                cboAwaitingAcceptance.Items.Add("Yes");
                cboAwaitingAcceptance.Items.Add("No");
                cboAwaitingAcceptance.SelectedItem = string.Empty;
            }
            else
            {
                pnlAwaitingAcceptanceFilter.Visible = false;
            }

            // Kept in a field because EnableDisable needs it later, when a row status enables the
            // toolbar again.
            m_bVendorEDIEnabled = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPPurchaseOrderVendorEDI");
            this.btnVendorEDI.Enabled = m_bVendorEDIEnabled;
            this.miVendorEDI.Enabled = m_bVendorEDIEnabled;

            // The three cboConfirmed items come from the form resources; DoSearch maps empty text
            // to no filter and "Yes"/"No" to true/false.
            cboConfirmed.SelectedIndex = 0;

            // The data access object has to be set here, before the Load methods below call into
            // it.
            m_oDA = oDA;
            Icon = icon;

            //we have default start date to be 30 days previous to current date
            dtpPurchaseStartDate.Value = System.DateTime.Now.AddDays(-30);

            // load the search pane
            LoadBranches();
            // The 30-day start date set above does not filter anything yet: the designer leaves
            // the picker unchecked. It applies only once the user checks it or saved preferences
            // check it.
            LoadVendors();
            LoadStatus();
            // Ends by selecting index 0. That raises SelectedIndexChanged with the blank string
            // entry, so the client filter panel starts visible.
            LoadPurchaseOrderTypes();
            // Reads User.UserID and User.ParentBranchDefault from m_clsAppObject, which the
            // constructor has already assigned.
            LoadParentBranches();

            //load the outstanding filter
            cboOutstanding.Items.Add("");
            // The blank entry stands for OutstandingType.All in DoSearch. "Yes" maps to
            // IsOutstanding, and any other entry maps to NonOutstanding.
            cboOutstanding.Items.Add("Yes");
            cboOutstanding.Items.Add("No");
            cboOutstanding.SelectedItem = "";

            // Runs after every list is filled and every default is set. Saved values therefore
            // override the defaults, and saved texts can match existing entries.
            LoadPreference();

            // Only the background colour of alternate rows is set; other cell styles keep their
            // defaults.
            DataGridViewCellStyle AlternateRowStyle = new DataGridViewCellStyle();
            AlternateRowStyle.BackColor = m_oSchedulerConfig.AlternateRowColor;
            dgvSearch.AlternatingRowsDefaultCellStyle = AlternateRowStyle;
        }

        #region Security

        // This method will set the user security for this form
        private void SetUserSecurity()
        {
            // The first call runs before permissions are read, while both flags are still false,
            // so edit and print start disabled.
            SetSecurityToControl();

            // Without an application object, both flags stay false and the second call leaves edit
            // and print disabled.
            if (m_clsAppObject != null)
            {
                m_bEdit = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPPurchaseOrderEdit");
                m_bPrint = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPPurchaseOrderPrint");
            }

            SetSecurityToControl();
        }

        // This method will set the user security for this form
        private void SetSecurityToControl()
        {
            // Only edit and print are set here. EnableDisable later sets print, EDI, parts and fax
            // together from the selected row's status.
            this.btnEdit.Enabled = m_bEdit;
            this.btnPrint.Enabled = m_bPrint;
        }
        #endregion //Security

        #region Load Control Method
        /// <summary>
        /// Index 0 is a NameInt with ID 0 and an empty name, acting as "no location". Selecting it
        /// sends BranchID 0 in the search criteria.
        /// </summary>
        private void LoadBranches()
        {
            comboRcvLocation.Items.Clear();
            NameIntList branches = m_oDA.GetAllBranches();
            NameInt temp = new NameInt();
            temp.Name = "";
            temp.ID = 0;
            comboRcvLocation.Items.Add(temp);
            foreach (NameInt branch in branches)
            {
                comboRcvLocation.Items.Add(branch);
            }
        }

        /// <summary>
        /// Same layout as LoadBranches: a VendorLimitedInfo with ID 0 and an empty name comes
        /// first, so a blank selection sends VendorID 0.
        /// </summary>
        private void LoadVendors()
        {
            comboAutoVendor.Items.Clear();
            List<VendorLimitedInfo> vendors = m_oDA.GetAllVendorsLimitedInfo();
            VendorLimitedInfo temp = new VendorLimitedInfo();
            temp.ID = 0;
            temp.Name = "";
            comboAutoVendor.Items.Add(temp);
            foreach (VendorLimitedInfo vendor in vendors)
            {
                comboAutoVendor.Items.Add(vendor);
            }
        }

        /// <summary>
        /// Index 0 is a blank string meaning "any status", and Canceled is never offered.
        /// PostedReadOnly and PartiallyReceived are added as display strings; every other status is
        /// added as a boxed enum value. DoSearch converts the two strings back by their exact text.
        /// </summary>
        private void LoadStatus()
        {
            comboAutoStatus.Items.Clear();
            comboAutoStatus.Items.Add("");
            foreach (PurchaseOrderStatus status in Enum.GetValues(typeof(PurchaseOrderStatus)))
            {
                if (status != PurchaseOrderStatus.Canceled)
                {
                    if (status == PurchaseOrderStatus.PostedReadOnly)
                    {
                        comboAutoStatus.Items.Add("Posted (Read Only)");
                    }
                    else if (status == PurchaseOrderStatus.PartiallyReceived)
                    {
                        comboAutoStatus.Items.Add("Partially Received");
                    }
                    else
                    {
                        comboAutoStatus.Items.Add(status);
                    }
                }
            }

            if (m_bPOApprovalTiers == false)
            {
                // Items.Remove matches by Equals, so the boxed enum value removes the entry added
                // in the loop. It does nothing if no such entry exists.
                comboAutoStatus.Items.Remove(PurchaseOrderStatus.OnApprovalHold);
            }

            // Leaves the blank "any status" entry selected.
            comboAutoStatus.SelectedIndex = 0;
        }

        /// <summary>
        /// Index 0 is a blank string that DoSearch reads as PurchaseOrderType.All. All and
        /// LeaseCancellation are never offered.
        /// </summary>
        private void LoadPurchaseOrderTypes()
        {
            comboAutoType.Items.Clear();

            comboAutoType.Items.Add("");

            foreach (PurchaseOrderType type in Enum.GetValues(typeof(PurchaseOrderType)))
            {
                if (type == PurchaseOrderType.All || type == PurchaseOrderType.LeaseCancellation)
                {
                    continue;
                }
               
                comboAutoType.Items.Add(type);
            }

            comboAutoType.SelectedIndex = 0;
        }

        /// <summary>
        /// The receiving and shipping branch lists show only the parent branches the user is linked
        /// to. The manufacturing list shows every parent branch. DoSearch reads the checked values
        /// back through each control's DataSource wrapper.
        /// </summary>
        private void LoadParentBranches()
        {
            DataSet dsUserParentBranches = m_oDA.GetUserParentBranches(m_clsAppObject.User.UserID);
            // Each wrapper shows a row's Name and keeps its BranchID as Value; DoSearch casts
            // DataSource back to this wrapper type to read SelectedValues.
            chkcomboRcvBranch.DataSource = new ListSelectionWrapper<DataRow>(dsUserParentBranches.Tables[0].Rows, "Name", "BranchID");
            chkcomboRcvBranch.DisplayMemberSingleItem = "Name";
            chkcomboRcvBranch.DisplayMember = "NameConcatenated";
            chkcomboRcvBranch.ValueMember = "Selected";

            // A default branch ID above 0 is preselected by comparing text. For example, a default
            // of 12 checks the item whose Value is "12".
            if (m_clsAppObject.User.ParentBranchDefault > 0)
            {
                // Clearing first makes the default branch the only checked item. btnClear repeats
                // this same sequence.
                chkcomboRcvBranch.ClearSelection();
                foreach (CheckBoxComboBoxItem item in chkcomboRcvBranch.CheckBoxItems)
                {
                    if (((ObjectSelectionWrapper<DataRow>)item.ComboBoxItem).Value == m_clsAppObject.User.ParentBranchDefault.ToString())
                    {
                        item.Checked = true;
                    }
                }
            }

            chkcomboShipBranch.DataSource = new ListSelectionWrapper<DataRow>(dsUserParentBranches.Tables[0].Rows, "Name", "BranchID");
            chkcomboShipBranch.DisplayMemberSingleItem = "Name";
            chkcomboShipBranch.DisplayMember = "NameConcatenated";
            chkcomboShipBranch.ValueMember = "Selected";

            DataSet dsAllParentBranches = m_oDA.GetParentBranches();
            chkcomboMfgBranch.DataSource = new ListSelectionWrapper<DataRow>(dsAllParentBranches.Tables[0].Rows, "Name", "BranchID");
            chkcomboMfgBranch.DisplayMemberSingleItem = "Name";
            chkcomboMfgBranch.DisplayMember = "NameConcatenated";
            chkcomboMfgBranch.ValueMember = "Selected";
        }
        #endregion //Load Control Method

        #region Main Search Function

        /// <summary>
        /// The cursor is reset before saving, and preferences are saved only after a search. An
        /// Enter key press goes through this same method, so it saves as well.
        /// </summary>
        private void btnSearch_Click(object sender, EventArgs e)
        {
            this.Cursor = Cursors.WaitCursor;
            DoSearch();
            this.Cursor = Cursors.Default;
            //Save into preferences table
            SavePreferences();
        }

        // The main search method
        private void DoSearch()
        {
            // Reset before the rows are cleared. Clearing can raise SelectionChanged, which must
            // not treat the old rows as live results.
            m_bRecordExists = false;
            dgvSearch.Rows.Clear();
            POSearchData criteria = new POSearchData();

            #region reading the field

            //Purchase Order Number
            criteria.PONumber = txtPONumber.Text;

            //status
            if (comboAutoStatus.SelectedIndex > 0)
            {
                // Index 0 is the blank entry, so a status is only sent for later entries. The two
                // display strings are mapped back by exact text; every other entry is a boxed
                // PurchaseOrderStatus.
                if (comboAutoStatus.SelectedItem.ToString() == "Posted (Read Only)")
                {
                    criteria.SearchStatus = PurchaseOrderStatus.PostedReadOnly;
                }
                else if (comboAutoStatus.SelectedItem.ToString() == "Partially Received")
                {
                    criteria.SearchStatus = PurchaseOrderStatus.PartiallyReceived;
                }
                else
                {
                    criteria.SearchStatus = (PurchaseOrderStatus)comboAutoStatus.SelectedItem;
                }
            }
            else
            {
                // Index 0, or -1 after typing, means no status filter. Clearing the text and
                // reselecting blank keeps the visible filter in line with the criteria sent.
                comboAutoStatus.Text = string.Empty;
                comboAutoStatus.SelectedIndex = 0;
            }

            //type
            if (comboAutoType.SelectedIndex > 0)
            {
                criteria.PurchaseOrderType = (PurchaseOrderType)comboAutoType.SelectedItem;
            }
            else
            {
                // No type filter is sent explicitly as All. The combo is reset to its blank entry
                // in the same way as the status combo.
                criteria.PurchaseOrderType = PurchaseOrderType.All;
                comboAutoType.Text = string.Empty;
                comboAutoType.SelectedIndex = 0;
            }

            //part number
            criteria.PartNumber = txtPartNumber.Text;

            //branch ID
            if ((comboRcvLocation.SelectedIndex != -1) || (comboRcvLocation.SelectedItem != null))
            {

                // Choosing the blank first entry still takes this branch and sends ID 0.
                criteria.BranchID = ((NameInt)comboRcvLocation.SelectedItem).ID;
            }
            else
            {
                // With nothing selected, BranchID is left at its POSearchData default and the
                // typed text is cleared.
                comboRcvLocation.Text = string.Empty;
            }
            //vendor ID
            if ((comboAutoVendor.SelectedIndex != -1) || (comboAutoVendor.SelectedItem != null))
            {
                // The blank first vendor entry sends VendorID 0. When nothing is selected, the
                // else branch leaves VendorID at its default.
                criteria.VendorID = ((VendorLimitedInfo)comboAutoVendor.SelectedItem).ID;
            }
            else
            {
                comboAutoVendor.Text = string.Empty;
            }

            criteria.SONumber = txtSONumber.Text;
            criteria.WONumber = txtWONumber.Text;
            criteria.Comment = txtComment.Text;

            //purchase order date
            if (dtpPurchaseEndDate.Checked)
            {
                // An unchecked picker sends DateTime.MinValue as "no bound". The same rule applies
                // to each of the six date bounds below.
                criteria.EndDate = dtpPurchaseEndDate.Value;
            }
            else
            {
                criteria.EndDate = DateTime.MinValue;
            }
            if (dtpPurchaseStartDate.Checked)
            {
                criteria.StartDate = dtpPurchaseStartDate.Value;
            }
            else
            {
                criteria.StartDate = DateTime.MinValue;
            }

            //expected date
            if (dtpExpectedEndDate.Checked)
            {
                criteria.ExpectedEndDate = dtpExpectedEndDate.Value;
            }
            else
            {
                criteria.ExpectedEndDate = DateTime.MinValue;
            }
            if (dtpExpectedStartDate.Checked)
            {
                criteria.ExpectedStartDate = dtpExpectedStartDate.Value;
            }
            else
            {
                criteria.ExpectedStartDate = DateTime.MinValue;
            }

            //hold date
            if (dtpHoldEndDate.Checked)
            {
                criteria.HoldEndDate = dtpHoldEndDate.Value;
            }
            else
            {
                criteria.HoldEndDate = DateTime.MinValue;
            }
            if (dtpHoldStartDate.Checked)
            {
                criteria.HoldStartDate = dtpHoldStartDate.Value;
            }
            else
            {
                criteria.HoldStartDate = DateTime.MinValue;
            }

            //vendor Invoice Number
            criteria.VendorInvoiceNumber = txtVendorInvoice.Text;

            //client info
            criteria.ClientName = txtClientName.Text;
            criteria.ClientNumber = txtClientNumber.Text;

            //po comment
            criteria.POComment = txtPOComment.Text;

            //outstanding
            if (m_oSchedulerConfig.PurchaseOrderOutstandingFlag)
            {
                // Only read when the outstanding flag is on, matching the panel's visibility. The
                // constructor always fills this combo and selects its blank entry.
                if (cboOutstanding.SelectedItem.ToString() == string.Empty)
                {
                    criteria.IsOutstanding = OutstandingType.All;
                }
                else if (cboOutstanding.SelectedItem.ToString() == "Yes")
                {
                    criteria.IsOutstanding = OutstandingType.IsOutstanding;
                }
                else
                {
                    criteria.IsOutstanding = OutstandingType.NonOutstanding;
                }
            }

            //Purchase Order Branch filter options on left side of search form
            criteria.ParentBranchID = ((ListSelectionWrapper<DataRow>)chkcomboRcvBranch.DataSource).SelectedValues;
            // Each list sends the values of its checked branches, read from the same wrappers
            // LoadParentBranches created.
            criteria.ShippingBranches = ((ListSelectionWrapper<DataRow>)chkcomboShipBranch.DataSource).SelectedValues;
            criteria.ManufacturingBranches = ((ListSelectionWrapper<DataRow>)chkcomboMfgBranch.DataSource).SelectedValues;

            // vendor shipment number
            if (txtVendorShipment.Text.Trim() != string.Empty)
            {
                // Text that is empty after trimming is not sent; otherwise the untrimmed text is
                // passed.
                criteria.VendorShipment = txtVendorShipment.Text;
            }

            //Receiving Thresholds
            if (cboAwaitingAcceptance.SelectedItem != null)
            {
                // When cboAwaitingAcceptance has no entries, SelectedItem is null and
                // AwaitingAcceptance keeps its POSearchData default.
                if (cboAwaitingAcceptance.SelectedItem.ToString() == "Yes")
                {
                    criteria.AwaitingAcceptance = true;
                }
                else if (cboAwaitingAcceptance.SelectedItem.ToString() == "No")
                {
                    criteria.AwaitingAcceptance = false;
                }
                else
                {
                    criteria.AwaitingAcceptance = null;
                }
            }

            #region Confirmed

            // Receiving Confirmed
            if (string.IsNullOrEmpty(Convert.ToString(cboConfirmed.SelectedItem)))
                criteria.Confirmed = null;
            else if (cboConfirmed.SelectedItem.ToString() == "Yes")
                criteria.Confirmed = true;
            else if (cboConfirmed.SelectedItem.ToString() == "No")
                criteria.Confirmed = false;

            #endregion Confirmed

            #endregion

            // The returned list is changed in place below: duplicate PO rows are removed and
            // SONumber is rewritten on the rows kept.
            POLimitedInfoList searches = m_oDA.SearchForPONumber(criteria);
            if (searches != null && searches.Count > 0)
            {
                // Consecutive rows with the same PONumber are merged into the first row of the
                // run. For PO 100 with SOs 5, 7, 7 followed by PO 101 with no SO, the first PO 100
                // row gets "5; 7", and its second and third rows are dropped. An SO is skipped
                // when it repeats the one just appended.
                string prevVal = string.Empty;
                string strSO = string.Empty;
                string lastSO = string.Empty;
                POLimitedInfo poInfo = null;
                List<POLimitedInfo> poDel = new List<POLimitedInfo>();

                foreach (POLimitedInfo item in searches)
                {
                    if (prevVal == item.PONumber)
                    {
                        if (item.SONumber != string.Empty && item.SONumber != lastSO)
                        {
                            lastSO = item.SONumber;
                            strSO = strSO + "; " + lastSO;
                        }

                        // The extra rows of a run are only collected here and removed after the
                        // loop, since removing from searches during the foreach would break the
                        // enumeration.
                        poDel.Add(item);
                    }
                    else
                    {
                        // The run before this one gets its joined SO numbers.
                        if (poInfo != null && strSO.Length > 0)
                            poInfo.SONumber = strSO;
                        // The first row of a new run becomes the target for any SO numbers that
                        // later rows with the same PO number add.
                        prevVal = item.PONumber;
                        strSO = item.SONumber;
                        lastSO = item.SONumber;
                        poInfo = item;
                    }
                }

                // The last run has no following PO to trigger its write-back, so it is written
                // here. poInfo is set, because searches held at least one item.
                if (strSO.Length > 0)
                {
                    poInfo.SONumber = strSO;
                }

                foreach (POLimitedInfo eachPo in poDel)
                {
                    searches.Remove(eachPo);
                }

                // The counter i grows only when a row is added, so skipped OnApprovalHold POs
                // leave no gaps and i is always the index of the newest row.
                dgvSearch.Rows.Clear();
                int i = 0;

                foreach (POLimitedInfo eachPo in searches)
                {
                    bool skipApproval = false;

                    // Without approval tiers, OnApprovalHold POs are left out of the grid,
                    // matching their removal from the status filter.
                    if (m_bPOApprovalTiers == false)
                    {
                        if (eachPo.Status == PurchaseOrderStatus.OnApprovalHold)
                        {
                            skipApproval = true;
                        }
                    }

                    if (skipApproval == false)
                    {
                        // The grid was emptied above and rows are only appended, so the new row
                        // sits at index i.
                        dgvSearch.Rows.Add();
                        dgvSearch.Rows[i].Cells["chPONumber"].Value = eachPo.PONumber;

                        dgvSearch.Rows[i].Cells["chVendor"].Value = eachPo.Vendor;
                        dgvSearch.Rows[i].Cells["chVendorInvoice"].Value = eachPo.VendorInvoiceNumber;
                        dgvSearch.Rows[i].Cells["chReceivingLocation"].Value = eachPo.Branch;

                        dgvSearch.Rows[i].Cells["chReceivingBranch"].Value = eachPo.ReceivingBranch;

                        dgvSearch.Rows[i].Cells["chShipMethod"].Value = eachPo.ShippingMethod;

                        // DateTime.MinValue means no date and is shown as an empty cell. This
                        // column therefore holds a mix of DateTime and string values.
                        if (eachPo.ExpectedDate != System.DateTime.MinValue)
                            dgvSearch.Rows[i].Cells["chExpDate"].Value = eachPo.ExpectedDate;
                        else
                            dgvSearch.Rows[i].Cells["chExpDate"].Value = "";

                        // A null shipping cost is shown empty, which keeps it apart from a real
                        // cost of zero.
                        if (!eachPo.ShippingCostIsNull)
                        {
                            dgvSearch.Rows[i].Cells["chShipCost"].Value = eachPo.ShippingCost;
                        }

                        else
                        {
                            dgvSearch.Rows[i].Cells["chShipCost"].Value = "";
                        }

                        dgvSearch.Rows[i].Cells["chFOB"].Value = eachPo.FOBName;

                        //processed purchase orders are displayed as Closed
                        if (eachPo.Status != PurchaseOrderStatus.Processed)
                        {
                            // This text is what SelectionChanged later compares to
                            // OnApprovalHold.ToString(), so that status has to keep falling
                            // through to the plain enum name.
                            if (eachPo.Status == PurchaseOrderStatus.PostedReadOnly)
                            {
                                dgvSearch.Rows[i].Cells["chStatus"].Value = "Posted (Read Only)";
                            }
                            else if (eachPo.Status == PurchaseOrderStatus.PartiallyReceived)
                            {
                                dgvSearch.Rows[i].Cells["chStatus"].Value = "Partially Received";
                            }
                            else
                            {
                                dgvSearch.Rows[i].Cells["chStatus"].Value = eachPo.Status.ToString();
                            }
                        }
                        else
                        {
                            dgvSearch.Rows[i].Cells["chStatus"].Value = "Closed";
                        }

                        // Set Toolstrip Buttons to false if the PO has the status of OnApprovalHold, and true of any other status.
                        if (eachPo.Status == PurchaseOrderStatus.OnApprovalHold)
                        {
                            // Runs for each row added, so after the loop the toolbar reflects the
                            // last added row until the selection changes.
                            EnableDisable(false);
                        }
                        else
                        {
                            EnableDisable(true);
                        }

                        if (eachPo.PurchaseDate != System.DateTime.MinValue)
                            dgvSearch.Rows[i].Cells["chPurchaseDate"].Value = eachPo.PurchaseDate;
                        else
                            dgvSearch.Rows[i].Cells["chPurchaseDate"].Value = "";

                        string soNumber = eachPo.SONumber;
                        if (soNumber.Length > 0)
                        {
                            if (soNumber.StartsWith(";"))
                            {
                                // A run whose first row had no SO produces text like "; 7".
                                // Dropping the two leading characters turns it into "7".
                                soNumber = soNumber.Substring(2);
                            }
                        }

                        dgvSearch.Rows[i].Cells["chSONumber"].Value = soNumber;
                        dgvSearch.Rows[i].Cells["chType"].Value = eachPo.Type.ToString();

                        dgvSearch.Rows[i].Cells["chClientName"].Value = eachPo.ClientName;
                        dgvSearch.Rows[i].Cells["chClientNumber"].Value = eachPo.ClientNumber;
                        dgvSearch.Rows[i].Cells["chComment"].Value = eachPo.ViewComment;
                        dgvSearch.Rows[i].Cells["chPOComment"].Value = eachPo.POComment;

                        // A null IsSent leaves the Sent cell empty instead of showing "No".
                        if (eachPo.IsSent != null)
                            dgvSearch.Rows[i].Cells["chSent"].Value = (bool)eachPo.IsSent ? "Yes" : "No";

                        dgvSearch.Rows[i].Cells["chVendorShipment"].Value = eachPo.VendorShipment;

                        // Unlike the other dates, a missing hold date leaves the cell null rather
                        // than "".
                        if (eachPo.HoldDate != System.DateTime.MinValue)
                            dgvSearch.Rows[i].Cells["chVendorHoldDate"].Value = eachPo.HoldDate;

                        dgvSearch.Rows[i].Cells["chAwaitingAcceptance"].Value = eachPo.AwaitingAcceptance ? "Yes" : "No";
                        dgvSearch.Rows[i].Cells[chConfirmed.Index].Value = eachPo.Confirmed ? "Yes" : "No";

                        dgvSearch.Rows[i].Cells["chShippingBranch"].Value = eachPo.ShippingBranch;
                        dgvSearch.Rows[i].Cells["chManufacturingBranch"].Value = eachPo.ManufacturingBranch;

                        // Edit, print, part print and EDI all read the selected row's
                        // POLimitedInfo back from Tag.
                        dgvSearch.Rows[i].Tag = eachPo;
                        i++;

                        m_bRecordExists = true;
                    }
                }

                dgvSearch.Refresh();
            }
            else
            {
                // The placeholder row has no Tag or status value, and m_bRecordExists stays false,
                // so SelectionChanged ignores it.
                dgvSearch.Rows.Clear();
                dgvSearch.Rows.Add();
                dgvSearch.Rows[0].Cells["chPONumber"].Value = "No PO is found";
                dgvSearch.Refresh();
            }
        }

        #endregion Main Search Function
        #region Print and Fax Methods

        /// <summary>
        /// Prints the Purchase Orders selected in the search results.
        /// This method will open the reports chooser dialog, allowing the user to select a report other than the default.
        /// </summary>
        private void PrintSelected(PurchaseOrderSearchPrintType PrintType)
        {
            // Offers the user's purchase order reports together with the default ones. Each
            // selected row is loaded as a full PurchaseOrder. The report chooser's print and view
            // events are forwarded to a PurchasingReportingLogicRevised built from those orders.
            List<PurchaseOrder> pos = new List<PurchaseOrder>();
            //get reports
            ArrayList alReports = new ArrayList();

            //added to use active reports
            alReports.AddRange(m_oDA.GetAllScheduleActiveReports(true, m_clsAppObject.User, SchedulerActiveReportTypes.PurchaseOrder));
            alReports.AddRange(m_oDA.GetAllScheduleDefaultActiveReports(m_clsAppObject.User, SchedulerActiveReportTypes.PurchaseOrder));

            if (dgvSearch.SelectedRows != null && dgvSearch.SelectedRows.Count > 0)
            {
                for (int i = 0; i < dgvSearch.SelectedRows.Count; i++)
                {
                    // Every selected row is expected to hold a POLimitedInfo in Tag, as DoSearch
                    // sets for real result rows.
                    POLimitedInfo eachPO = (POLimitedInfo)dgvSearch.SelectedRows[i].Tag;

                    PurchaseOrder eachBuild = m_oDA.LoadPurchaseOrder(eachPO.ID, true);
                    pos.Add(eachBuild);
                }
            }

            // With no orders loaded, no dialog is shown.
            if (pos.Count > 0)
            {
                ReportChooser reportChooser = new ReportChooser(alReports);

                PurchasingReportingLogicRevised print = new PurchasingReportingLogicRevised(m_oDA, pos, sAppPath, m_oSchedulerConfig, m_clsAppObject);
                // Only the Combined type sets PrintCombined; Individual, whether from the menu or
                // the configured default, leaves it false.
                print.PrintCombined = PrintType == PurchaseOrderSearchPrintType.Combined;
                reportChooser.PrintReports += print.PrintReports;
                reportChooser.ViewReport += print.ViewReport;
                reportChooser.ShowDialog(this);
                // The chooser is modal, so it is disposed only after the user closes it.
                reportChooser.Dispose();
                reportChooser.Close();
            }
            pos = null;
            alReports = null;
        }

        private void dgvSearch_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            // A RowIndex of -1 is the column header. Double-click also needs edit permission,
            // because it does not go through the disabled btnEdit.
            if (e.RowIndex > -1)
            {
                if (m_bEdit)
                    EditUnit();
            }
        }

        private void btnEdit_Click(object sender, EventArgs e)
        {
            EditUnit();
        }

        private void EditUnit()
        {
            // Works only when exactly one row is selected, and only when a subscriber to
            // DisplayPurchaseOrder exists.
            if (dgvSearch.SelectedRows != null && dgvSearch.SelectedRows.Count == 1)
            {
                POLimitedInfo po = (POLimitedInfo)dgvSearch.SelectedRows[0].Tag;
                if (this.DisplayPurchaseOrder != null)
                {
                    // Computed before the field is overwritten: FormClosed is attached only when
                    // no edit form was being tracked, so a tracked form is not hooked twice.
                    bool isNeedToAddHandler = m_frmPurchaseOrder == null;

                    bool forInternalRequisition = false;
                    // The internal requisition lookup runs only for stock POs; for all others the
                    // flag stays false.
                    if (po.IsStock)
                    {
                        forInternalRequisition = m_oDA.IsPurchaseOrderForInternalRequisition(Convert.ToInt32(po.ID));
                    }

                    DisplayPurchaseOrderEventInfo eventInfo = new DisplayPurchaseOrderEventInfo(po.ID, po.IsStock, forInternalRequisition, po.Vendor, po.Branch, null, null);
                    // The subscriber decides which form to show and may return null, in which case
                    // nothing is hooked.
                    m_frmPurchaseOrder = this.DisplayPurchaseOrder(eventInfo);

                    if (isNeedToAddHandler && m_frmPurchaseOrder != null)
                    {
                        m_frmPurchaseOrder.FormClosed += CurrentPurchaseOrder_FormClosed;
                    }
                }
            }
        }

        /// <summary>
        /// An OK result reruns DoSearch with the current filter values. The handler is then
        /// removed, the form disposed and the field cleared, so the next EditUnit hooks a fresh
        /// form.
        /// </summary>
        private void CurrentPurchaseOrder_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (m_frmPurchaseOrder != null)
            {
                if (m_frmPurchaseOrder.DialogResult == DialogResult.OK)
                    this.DoSearch();

                m_frmPurchaseOrder.FormClosed -= CurrentPurchaseOrder_FormClosed;
                m_frmPurchaseOrder.Dispose();
                m_frmPurchaseOrder = null;
            }
        }

        #endregion Print and Fax Methods

        #region Print and Print Part methods

        /// <summary>
        /// The split button's main part uses the configured default print type. Its two dropdown
        /// items force Combined or Individual.
        /// </summary>
        private void btnPrint_Click(object sender, EventArgs e)
        {
            PrintSelected(m_oSchedulerConfig.PurchaseOrderSearchDefaultPrintOption);
        }

        /// <summary>
        /// The menu entries are shown only when at least one row is selected, and the edit entry
        /// also needs edit permission.
        /// </summary>
        private void cmPrint_Popup(object sender, EventArgs e)
        {
            if (dgvSearch.SelectedRows != null && dgvSearch.SelectedRows.Count > 0)
            {
                miEdit.Visible = m_bEdit;
                miPrint.Visible = true;
                miPrintPart.Visible = true;
            }
            else
            {
                miEdit.Visible = false;
                miPrint.Visible = false;
                miPrintPart.Visible = false;
            }
        }

        private void miPrint_Click(object sender, EventArgs e)
        {
            PrintSelected(m_oSchedulerConfig.PurchaseOrderSearchDefaultPrintOption);
        }

        /// <summary>
        /// Works like PrintSelected but with the PurchasePart report type. It uses the constructor
        /// overload that takes true in place of the scheduler configuration and has no combined
        /// setting. btnPrintParts also calls this handler.
        /// </summary>
        private void miPrintPart_Click(object sender, EventArgs e)
        {
            List<PurchaseOrder> pos = new List<PurchaseOrder>();
            //get reports
            ArrayList alReports = new ArrayList();
            //added to use active reports
            alReports = m_oDA.GetReports(SchedulerActiveReportTypes.PurchasePart, m_clsAppObject.User);

            if (dgvSearch.SelectedRows != null && dgvSearch.SelectedRows.Count > 0)
            {
                for (int i = 0; i < dgvSearch.SelectedRows.Count; i++)
                {
                    POLimitedInfo eachPO = (POLimitedInfo)dgvSearch.SelectedRows[i].Tag;

                    PurchaseOrder eachBuild = m_oDA.LoadPurchaseOrder(eachPO.ID, true);
                    pos.Add(eachBuild);
                }
            }

            if (pos.Count > 0)
            {
                ReportChooser reportChooser = new ReportChooser(alReports);

                // The chooser's print and view events are forwarded to this instance, which holds
                // the loaded orders.
                PurchasingReportingLogicRevised print = new PurchasingReportingLogicRevised(m_oDA, pos, sAppPath, true, m_clsAppObject);
                reportChooser.PrintReports += print.PrintReports;
                reportChooser.ViewReport += print.ViewReport;
                reportChooser.ShowDialog(this);
                reportChooser.Dispose();
                reportChooser.Close();
            }
            pos = null;
            alReports = null;
        }

        #endregion Print and Print Part methods

        #region User Preference

        /// <summary>
        /// Save the search preferences
        /// </summary>
        private void SavePreferences()
        {
            // The list is saved under the BuildProject key, which LoadPreference reads back. Every
            // Name written here must match the key LoadPreference looks up. txtWONumber,
            // txtVendorShipment and the three branch check lists are not saved.
            ScanPreferencesList scanPrefList = new ScanPreferencesList();
            scanPrefList.ScanPreferencesEnum = ScanPreferencesEnum.BuildProject;
            ScanPreferences scanpref = new ScanPreferences();

            scanpref.Name = "PONumber"; scanpref.Value = txtPONumber.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            // The display text is stored, and LoadPreference restores it by setting Text rather
            // than SelectedIndex.
            scanpref.Name = "Status"; scanpref.Value = comboAutoStatus.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "Type"; scanpref.Value = comboAutoType.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "PartNumber"; scanpref.Value = txtPartNumber.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            // Booleans are stored as "true" or "false", which Convert.ToBoolean in LoadPreference
            // parses back.
            scanpref.Name = "StartChecked"; scanpref.Value = dtpPurchaseStartDate.Checked.ToString().ToLower();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "EndChecked"; scanpref.Value = dtpPurchaseEndDate.Checked.ToString().ToLower();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            // Only the long date text is stored, so the time of day is lost; LoadPreference parses
            // it with Convert.ToDateTime.
            scanpref.Name = "StartDate"; scanpref.Value = dtpPurchaseStartDate.Value.ToLongDateString();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "EndDate"; scanpref.Value = dtpPurchaseEndDate.Value.ToLongDateString();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "Branch"; scanpref.Value = comboRcvLocation.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "Vendor"; scanpref.Value = comboAutoVendor.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "SONumber"; scanpref.Value = txtSONumber.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "Comment"; scanpref.Value = txtComment.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "VendorInvoiceNumber"; scanpref.Value = txtVendorInvoice.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "ClientName"; scanpref.Value = txtClientName.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "ClientNumber"; scanpref.Value = txtClientNumber.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "POComment"; scanpref.Value = txtPOComment.Text;
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "ExpectedStartChecked"; scanpref.Value = dtpExpectedStartDate.Checked.ToString().ToLower();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "ExpectedEndChecked"; scanpref.Value = dtpExpectedEndDate.Checked.ToString().ToLower();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "ExpectedStartDate"; scanpref.Value = dtpExpectedStartDate.Value.ToLongDateString();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "ExpectedEndDate"; scanpref.Value = dtpExpectedEndDate.Value.ToLongDateString();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "HoldStartChecked"; scanpref.Value = dtpHoldStartDate.Checked.ToString().ToLower();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "HoldEndChecked"; scanpref.Value = dtpHoldEndDate.Checked.ToString().ToLower();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "HoldStartDate"; scanpref.Value = dtpHoldStartDate.Value.ToLongDateString();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            scanpref.Name = "HoldEndDate"; scanpref.Value = dtpHoldEndDate.Value.ToLongDateString();
            scanPrefList.Add(scanpref);

            scanpref = new ScanPreferences();
            // cboOutstanding always has a selection at this point, because the constructor fills
            // it and selects its blank entry.
            scanpref.Name = "Outstanding"; scanpref.Value = cboOutstanding.SelectedItem.ToString();
            scanPrefList.Add(scanpref);

            // Saved only when the list has a selection, which requires the permission-dependent
            // entries added in the constructor.
            if (cboAwaitingAcceptance.SelectedItem != null)
            {
                scanpref = new ScanPreferences();
                scanpref.Name = "AwaitingAcceptance"; scanpref.Value = cboAwaitingAcceptance.SelectedItem.ToString();
                scanPrefList.Add(scanpref);
            }

            if (cboConfirmed.SelectedItem != null)
            {
                scanpref = new ScanPreferences();
                scanpref.Name = "Confirmed"; scanpref.Value = cboConfirmed.SelectedItem.ToString();
                scanPrefList.Add(scanpref);
            }

            // Preferences are stored together with the configured application path, the same path
            // LoadPreference reads from.
            m_oDA.SavePreferencesScanning(scanPrefList, m_oSchedulerConfig.ApplicationPath);
        }

        //Load the saved preferences
        private void LoadPreference()
        {
            // Restores each saved filter by its key. Any exception, for example a date that cannot
            // be parsed, is caught silently and stops the remaining keys from being applied;
            // values restored before it stay in place.
            ScanPreferencesList prefList = m_oDA.LoadPreferencesScanning(ScanPreferencesEnum.BuildProject, m_oSchedulerConfig.ApplicationPath);

            try
            {
                if (prefList != null && prefList.Count > 0)
                {
                    ScanPreferences pref = null;

                    // PONumber and Status are applied only when not empty; the other keys apply
                    // even an empty value.
                    pref = prefList["PONumber"];
                    if (pref != null && pref.Value != string.Empty)
                        txtPONumber.Text = pref.Value;

                    pref = prefList["Status"];
                    if (pref != null && pref.Value != string.Empty)
                        comboAutoStatus.Text = pref.Value;

                    pref = prefList["Type"];
                    if (pref != null) comboAutoType.Text = pref.Value;


                    pref = prefList["PartNumber"];
                    if (pref != null) txtPartNumber.Text = pref.Value;

                    pref = prefList["StartChecked"];
                    if (pref != null) dtpPurchaseStartDate.Checked = Convert.ToBoolean(pref.Value);

                    pref = prefList["EndChecked"];
                    if (pref != null) dtpPurchaseEndDate.Checked = Convert.ToBoolean(pref.Value);

                    pref = prefList["StartDate"];
                    // Setting Value raises the clamp handlers. Restoring start S and then end E,
                    // with S no later than E, leaves both pickers exactly at S and E.
                    if (pref != null) dtpPurchaseStartDate.Value = Convert.ToDateTime(pref.Value);

                    pref = prefList["EndDate"];
                    if (pref != null) dtpPurchaseEndDate.Value = Convert.ToDateTime(pref.Value);

                    pref = prefList["ExpectedStartChecked"];
                    if (pref != null) dtpExpectedStartDate.Checked = Convert.ToBoolean(pref.Value);

                    pref = prefList["ExpectedEndChecked"];
                    if (pref != null) dtpExpectedEndDate.Checked = Convert.ToBoolean(pref.Value);

                    pref = prefList["ExpectedStartDate"];
                    if (pref != null) dtpExpectedStartDate.Value = Convert.ToDateTime(pref.Value);

                    pref = prefList["ExpectedEndDate"];
                    if (pref != null) dtpExpectedEndDate.Value = Convert.ToDateTime(pref.Value);

                    pref = prefList["HoldStartChecked"];
                    if (pref != null) dtpHoldStartDate.Checked = Convert.ToBoolean(pref.Value);

                    pref = prefList["HoldEndChecked"];
                    if (pref != null) dtpHoldEndDate.Checked = Convert.ToBoolean(pref.Value);

                    pref = prefList["HoldStartDate"];
                    if (pref != null) dtpHoldStartDate.Value = Convert.ToDateTime(pref.Value);

                    pref = prefList["HoldEndDate"];
                    if (pref != null) dtpHoldEndDate.Value = Convert.ToDateTime(pref.Value);

                    pref = prefList["Branch"];
                    if (pref != null) comboRcvLocation.Text = pref.Value;

                    pref = prefList["Vendor"];
                    if (pref != null) comboAutoVendor.Text = pref.Value;

                    pref = prefList["SONumber"];
                    if (pref != null) txtSONumber.Text = pref.Value;

                    pref = prefList["Comment"];
                    if (pref != null) txtComment.Text = pref.Value;

                    pref = prefList["VendorInvoiceNumber"];
                    if (pref != null) txtVendorInvoice.Text = pref.Value;

                    pref = prefList["ClientName"];
                    if (pref != null) txtClientName.Text = pref.Value;

                    pref = prefList["ClientNumber"];
                    if (pref != null) txtClientNumber.Text = pref.Value;

                    pref = prefList["POComment"];
                    if (pref != null) txtPOComment.Text = pref.Value;

                    pref = prefList["Outstanding"];
                    // SelectedItem matches by Equals, so a stored "Yes" selects the "Yes" entry
                    // added in the constructor.
                    if (pref != null) cboOutstanding.SelectedItem = pref.Value;

                    pref = prefList["AwaitingAcceptance"];
                    // The guard skips the filter when the list was left empty because the user
                    // lacks permission.
                    if (pref != null && (cboAwaitingAcceptance.Items.Count > 0))
                        cboAwaitingAcceptance.SelectedItem = pref.Value;

                    pref = prefList["Confirmed"];
                    if (pref != null && (cboConfirmed.Items.Count > 0))
                        cboConfirmed.SelectedItem = pref.Value;
                }
            }
            catch
            {
            }
            prefList = null;
        }

        #endregion User Preference
        #region Other Events and Functions

        // This method will clear all values which is specified in the search form 
        private void btnClear_Click(object sender, EventArgs e)
        {
            // Resets the filters only; the grid and its rows stay as they are, and no new search
            // runs.
            txtPONumber.Text = "";
            comboAutoStatus.Text = "";
            comboAutoType.Text = "";
            txtPartNumber.Text = "";
            comboRcvLocation.Text = "";

            //select the user's default branch
            if (m_clsAppObject.User.ParentBranchDefault > 0)
            {
                chkcomboRcvBranch.ClearSelection();
                foreach (CheckBoxComboBoxItem item in chkcomboRcvBranch.CheckBoxItems)
                {
                    if (((ObjectSelectionWrapper<DataRow>)item.ComboBoxItem).Value == m_clsAppObject.User.ParentBranchDefault.ToString())
                    {
                        item.Checked = true;
                    }
                }
            }
            else
            {
                chkcomboRcvBranch.ClearSelection();
            }

            comboAutoVendor.Text = "";
            txtSONumber.Text = "";
            txtWONumber.Text = "";
            txtComment.Text = "";

            txtPOComment.Text = "";
            txtVendorInvoice.Text = "";
            txtVendorShipment.Text = "";
            txtClientName.Text = "";
            txtClientNumber.Text = "";

            // Each guard skips a combo that has no entries, which only the permission-dependent
            // awaiting list can lack.
            if (cboConfirmed.Items.Count > 0)
            {
                cboConfirmed.SelectedIndex = 0;
            }

            if (cboOutstanding.Items.Count > 0)
            {
                cboOutstanding.SelectedIndex = 0;
            }

            if (cboAwaitingAcceptance.Items.Count > 0)
            {
                cboAwaitingAcceptance.SelectedIndex = 0;
            }

            chkcomboShipBranch.ClearSelection();
            chkcomboMfgBranch.ClearSelection();

            // Both pickers are set to the same date before being unchecked, so the clamp handlers
            // make no further change.
            dtpPurchaseStartDate.Value = System.DateTime.Now.Date;
            dtpPurchaseEndDate.Value = System.DateTime.Now.Date;
            dtpPurchaseStartDate.Checked = false;
            dtpPurchaseEndDate.Checked = false;

            dtpExpectedStartDate.Value = System.DateTime.Now.Date;
            dtpExpectedEndDate.Value = System.DateTime.Now.Date;
            dtpExpectedStartDate.Checked = false;
            dtpExpectedEndDate.Checked = false;

            dtpHoldStartDate.Value = System.DateTime.Now.Date;
            dtpHoldEndDate.Value = System.DateTime.Now.Date;
            dtpHoldStartDate.Checked = false;
            dtpHoldEndDate.Checked = false;

            // Grid rows remain, but with the flag false, SelectionChanged stops adjusting the
            // toolbar until the next search.
            m_bRecordExists = false;
        }

        //datetimepicker functions
        private void dtStartDate_ValueChanged(object sender, EventArgs e)
        {
            // Keeps end no earlier than start by moving the end picker. For example, start 15 Mar
            // and end 10 Mar gives end 15 Mar. The comparison includes time of day. The handler
            // this assignment raises then finds the pair in order and changes nothing.
            if (dtpPurchaseEndDate.Value.CompareTo(dtpPurchaseStartDate.Value) < 0)
            {
                dtpPurchaseEndDate.Value = dtpPurchaseStartDate.Value;
            }
        }
        private void dtEndDate_ValueChanged(object sender, EventArgs e)
        {
            // The mirror rule: an end earlier than the start pulls the start back to the end.
            if (dtpPurchaseEndDate.Value.CompareTo(dtpPurchaseStartDate.Value) < 0)
            {
                dtpPurchaseStartDate.Value = dtpPurchaseEndDate.Value;
            }
        }
        /// <summary>
        /// Same start-pushes-end rule for the expected date pair.
        /// </summary>
        private void dtpExpectedStartDate_ValueChanged(object sender, EventArgs e)
        {
            if (dtpExpectedEndDate.Value.CompareTo(dtpExpectedStartDate.Value) < 0)
            {
                dtpExpectedEndDate.Value = dtpExpectedStartDate.Value;
            }
        }

        /// <summary>
        /// Same end-pulls-start rule for the expected date pair.
        /// </summary>
        private void dtpExpectedEndDate_ValueChanged(object sender, EventArgs e)
        {
            if (dtpExpectedEndDate.Value.CompareTo(dtpExpectedStartDate.Value) < 0)
            {
                dtpExpectedStartDate.Value = dtpExpectedEndDate.Value;
            }
        }

        /// <summary>
        /// Same start-pushes-end rule for the hold date pair.
        /// </summary>
        private void dtpHoldStartDate_ValueChanged(object sender, EventArgs e)
        {
            if (dtpHoldEndDate.Value.CompareTo(dtpHoldStartDate.Value) < 0)
            {
                dtpHoldEndDate.Value = dtpHoldStartDate.Value;
            }
        }

        /// <summary>
        /// Same end-pulls-start rule for the hold date pair.
        /// </summary>
        private void dtpHoldEndDate_ValueChanged(object sender, EventArgs e)
        {
            if (dtpHoldEndDate.Value.CompareTo(dtpHoldStartDate.Value) < 0)
            {
                dtpHoldStartDate.Value = dtpHoldEndDate.Value;
            }
        }

        // makes sure that the selected row is the same as the row that the mouse right clicked
        private void dgvSearch_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Right-clicking a row that is not selected makes it the only selection.
            // Right-clicking a row already selected keeps a multi-row selection for the context
            // menu.
            if (e.Button == MouseButtons.Right && e.RowIndex > -1 && !dgvSearch.Rows[e.RowIndex].Selected)
            {
                dgvSearch.ClearSelection();
                dgvSearch.Rows[e.RowIndex].Selected = true;
            }
        }

        /// <summary>
        /// Makes the return key click the linked search button
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void Generic_KeyDown(object sender, KeyEventArgs e)
        {
            // Enter runs the full button path, including saving preferences. SuppressKeyPress
            // stops the key from also reaching the control.
            switch (e.KeyData)
            {
                case Keys.Enter:
                    btnSearch_Click(sender, e);
                    e.SuppressKeyPress = true;
                    break;
            }
        }

        private void miEdit_Click(object sender, EventArgs e)
        {
            EditUnit();
        }

        /// <summary>
        /// The blank first entry is a string, not a PurchaseOrderType, so type stays All. The
        /// client filters show only for External or All. Hiding them clears their text so they
        /// cannot filter unseen.
        /// </summary>
        private void comboAutoType_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (comboAutoType.SelectedItem != null)
            {
                PurchaseOrderType type = PurchaseOrderType.All;

                if (comboAutoType.SelectedItem.GetType() == typeof(PurchaseOrderType))
                {
                    type = (PurchaseOrderType)comboAutoType.SelectedItem;
                }

                bool visible = type == PurchaseOrderType.External || type == PurchaseOrderType.All;
                pnlClientFilterOptions.Visible = visible;
                if (!visible)
                {
                    txtClientName.Text = "";
                    txtClientNumber.Text = "";
                }
            }
            else
            {
                pnlClientFilterOptions.Visible = true;
            }
        }

        /// <summary>
        /// Opens the Print/Fax Purchase Orders dialog
        /// </summary>
        private void btnPrintFaxPurchaseOrders_Click(object sender, EventArgs e)
        {
            // Opens a separate dialog that does not read the grid selection.
            var frm = new FormPrintFaxPurchaseOrders();
            frm.Initialize(this.Icon, this.m_oDA, this.m_clsAppObject);
            frm.ShowDialog();
        }

        //Prints the selected purchase orders combined.
        private void tsmiPrintCombined_Click(object sender, EventArgs e)
        {
            PrintSelected(PurchaseOrderSearchPrintType.Combined);
        }

        //Prints the selected purchase orders individually.
        private void tsmiPrintIndividual_Click(object sender, EventArgs e)
        {
            PrintSelected(PurchaseOrderSearchPrintType.Individual);
        }

        /// <summary>
        /// This creates vendor integration files (EDI) for all selected Purchase Orders in the results.
        /// </summary>
        private void CreatePurchaseOrderIntegrationFiles(object sender, EventArgs e)
        {
            // Both btnVendorEDI and miVendorEDI call this handler. Rows whose Tag is not a
            // POLimitedInfo, such as the placeholder, are skipped. With no selected rows,
            // allSuccess stays true and the success message still appears; a failure shows no
            // message here.
            if (dgvSearch.SelectedRows != null)
            {
                Cursor = Cursors.WaitCursor;
                bool allSuccess = true;
                foreach (DataGridViewRow row in dgvSearch.SelectedRows)
                {
                    POLimitedInfo info = row.Tag as POLimitedInfo;
                    if (info != null)
                    {
                        // Unlike &&, &= calls the method for every row even after an earlier one
                        // has failed.
                        allSuccess &= PurchasingClassLibrary.CreatePurchaseOrderIntegrationFile(info.ID, info.VendorID, info.PONumber, true, false, this.m_oDA);
                    }
                }
                Cursor = Cursors.Default;
                if (allSuccess)
                {
                    MessageBox.Show("All available vendor EDI's have been processed successfully.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
        }

        /// <summary>
        /// This method will be call when the form is resize
        /// it records whether this form is maximized
        /// </summary>
        private void FormPurchaseOrderSearch_Resize(object sender, EventArgs e)
        {
            // Minimized matches neither branch, so the previous value is kept.
            if (this.WindowState == FormWindowState.Maximized)
            {
                WasMaximized = true;
            }
            else if (this.WindowState == FormWindowState.Normal)
            {
                WasMaximized = false;
            }
        }

        private void dgvSearch_SortCompare(object sender, DataGridViewSortCompareEventArgs e)
        {
            // PO number, SO number and ship cost sort numerically when both cells parse as double:
            // "99" comes before "100", where text order would put "100" first. A numeric cell
            // sorts after one that does not parse, such as "" or a joined "5; 7". Two cells that
            // do not parse compare as text. Other columns use the grid's default sort.
            if (e.Column.Name == "chPONumber" || e.Column.Name == "chSONumber" || e.Column.Name == "chShipCost")
            {
                double valX;
                if (double.TryParse(e.CellValue1.ToString(), out valX))
                {
                    double valY;
                    if (double.TryParse(e.CellValue2.ToString(), out valY))
                    {
                        e.SortResult = valX.CompareTo(valY);
                    }
                    else
                    {
                        e.SortResult = 1;
                    }
                }
                else
                {
                    double valY;
                    if (double.TryParse(e.CellValue2.ToString(), out valY))
                    {
                        e.SortResult = -1;
                    }
                    else
                    {
                        e.SortResult = e.CellValue1.ToString().CompareTo(e.CellValue2.ToString());
                    }
                }
                // Without Handled, the grid would ignore SortResult and use its default
                // comparison.
                e.Handled = true;
            }
        }

        /// <summary>
        /// bFlag combines with the stored permission for EDI and print. Parts and fax depend on
        /// bFlag alone, and edit is never changed here.
        /// </summary>
        private void EnableDisable(bool bFlag)
        {
            btnVendorEDI.Enabled = (bFlag && m_bVendorEDIEnabled);
            btnPrint.Enabled = bFlag && m_bPrint;
            btnPrintFaxPurchaseOrders.Enabled = bFlag;
            btnPrintParts.Enabled = bFlag;
        }

        /// <summary>
        /// Checks the status of the selected PO when a row is selected, and if it is in OnApprovalHold, it disables the print/fax
        /// and print all parts from the toolstrip.
        /// </summary>
        private void dgvSearch_SelectionChanged(object sender, EventArgs e)
        {
            // Only a single selected row from a real search changes the toolbar; a multi-row
            // selection leaves the current state. The status is compared as text, which works
            // because DoSearch writes OnApprovalHold under its enum name.
            if (dgvSearch.SelectedRows != null && dgvSearch.SelectedRows.Count == 1 && m_bRecordExists)
            {
                if (!string.IsNullOrEmpty(dgvSearch.SelectedRows[0].Cells[chStatus.Index].Value.ToString()))
                {
                    if (dgvSearch.SelectedRows[0].Cells[chStatus.Index].Value.ToString() == PurchaseOrderStatus.OnApprovalHold.ToString())
                    {
                        EnableDisable(false);
                    }
                    else
                    {
                        EnableDisable(true);
                    }
                }
            }
        }

        #endregion //Other Events and Functions
    }
}
