/*
 * A WinForms user control for editing one vendor. Initialize stores the caller's vendor and works
 * on a clone of it, loads the lookup lists, fills the controls through InitializeControls and
 * LoadInput, and then shows or hides the landed cost and discount grids. Save runs ValidateInput
 * and SaveInput to copy the fields back into the clone. When asked to, it raises SaveControl and
 * then writes the vendor's landed cost and discount template links. Vendor part add, edit and
 * delete work differently: each one writes to the data access layer as soon as its dialog or
 * confirmation completes, without waiting for Save, and then reloads the parts list. Text box
 * edits set the dirty flag and raise DirtyInput unless the loading flag is on.
 */
using System;
using System.Windows.Forms;
using TormeVex.Inventory;
using ZALDETIA.InventoryManager;
using ZALDETIA.ItemMasterControl;
using ZALDETIA.SchedulerNET;
using ZALDETIA.VendorControl.Properties;

namespace ZALDETIA.VendorControl
{
    public partial class AddEditVendor : UserControl
    {
        /// <summary>
        /// Builds the designer controls first, because WireTextBoxes walks the control tree and
        /// needs the text boxes to exist. Both flags start false, so text changes count as edits
        /// until Initialize turns loading on for an existing vendor.
        /// </summary>
        public AddEditVendor()
        {
            InitializeComponent();
            WireTextBoxes(this);

            m_bIsLoading = false;
            m_bIsDirtyInput = false;
        }

        /// <summary>Each text box of the control reports its edits through the OnTextBox handlers below.</summary>
        private void WireTextBoxes(Control parent)
        {
            // Recurses through every child, so text boxes nested inside group boxes and panels are
            // reached too. Only TextBox controls are wired. Changes to combo boxes, check boxes
            // and grids do not pass through these handlers and do not raise DirtyInput.
            foreach (Control control in parent.Controls)
            {
                TextBox box = control as TextBox;
                if (box != null)
                {
                    // TextChanged marks the control dirty. KeyPress and KeyDown only switch
                    // loading off, so the first key the user presses in a text box turns dirty
                    // tracking back on.
                    box.TextChanged += OnTextBoxTextChanged;
                    box.KeyPress += OnTextBoxKeyPress;
                    box.KeyDown += OnTextBoxKeyDown;
                }
                WireTextBoxes(control);
            }
        }

        /// <summary>
        /// Raised by Save(true) with the edited clone, the dealer vendor definition built by
        /// SaveInput, and the current DealerVendorAction. The host is expected to persist the
        /// vendor in response.
        /// </summary>
        public event SaveVendorHandler SaveControl;

        /// <summary>
        /// Raised by the Close button. The control does not close or dispose itself.
        /// </summary>
        public event EventHandler CloseControl;

        /// <summary>
        /// Raised when a text box changes while loading is off, and after a vendor part is deleted.
        /// Adding or editing a part does not raise it.
        /// </summary>
        public event EventHandler DirtyInput;

        /// <summary>
        /// True when an existing vendor is being edited. It decides whether the part buttons start
        /// enabled, whether PopulateDealerVendorInfo looks up an existing association, and whether
        /// LoadInput runs with loading on.
        /// </summary>
        private bool m_bIsEdit;
        /// <summary>
        /// While true, OnTextBoxTextChanged ignores changes. For an edit it stays true after
        /// LoadInput until the first key press in any text box.
        /// </summary>
        private bool m_bIsLoading;
        /// <summary>
        /// Backs IsDirty. Text changes, a part delete and a change of dealer vendor association set
        /// it. A successful SaveInput also sets it to true rather than clearing it.
        /// </summary>
        private bool m_bIsDirtyInput;
        /// <summary>
        /// Holds the terms entries in the same order as cbxTermsCode, shifted by one: list index i
        /// is combo index i + 1, because combo index 0 is the blank entry.
        /// </summary>
        private System.Collections.Generic.List<ZALDETIA.InventoryManager.VendorTermsLimitedInfo> m_alTermsCode;
        /// <summary>
        /// The clone that LoadInput reads from and SaveInput writes to. It is what SaveControl and
        /// ModifiedVendor hand out.
        /// </summary>
        private TormeVex.Inventory.Vendor m_oVendor;
        /// <summary>
        /// The caller's object. Its ID keys the vendor part queries and the dealer vendor lookup,
        /// and its terms code drives the initial terms selection.
        /// </summary>
        private TormeVex.Inventory.Vendor m_oOrigVendor;
        /// <summary>
        /// Rebuilt by PopulateListView in the same order as the list view rows. The edit handlers
        /// index into it with the list view's selected index, so the two must stay aligned.
        /// </summary>
        private System.Collections.Generic.List<ZALDETIA.InventoryManager.VendorPart> m_alVendorParts;
        private BaseDataAccess m_oDataAccess;
        private bool m_bUseMultipleCurrencies;
        /// <summary>
        /// Holds only the dealer vendors read from the database. The None and New placeholder rows
        /// are added to the bound table afterwards and are not in this list.
        /// </summary>
        private TormeVex.DealerVendor.DealerVendorDefinitionList m_alDealerVendors;
        /// <summary>
        /// Replaced with a new definition on every SaveInput while the dealer group is visible.
        /// </summary>
        private TormeVex.DealerVendor.DealerVendorDefinition m_oDealerVendor;
        /// <summary>
        /// Set while cbxDealerVendors is being rebound, so that its SelectedIndexChanged handler
        /// does nothing during binding.
        /// </summary>
        private bool m_IsLoadingDealerVendorInfo;
        /// <summary>
        /// The association ID found when an existing vendor was loaded. It stays 0 for a new
        /// vendor. The selection handler compares against it to decide whether the association
        /// changed.
        /// </summary>
        private int m_iDealerVendorID;
        private SchedulerConfiguration m_oSchedulerConfig;

        /// <summary>
        /// Write-only switch that enables or disables Save and the three part buttons together.
        /// Because listView1_ItemActivate checks tsbtnSave.Enabled, setting this to false also
        /// blocks editing by activating a row.
        /// </summary>
        public bool EnabledSave
        {
            set
            {
                tsbtnSave.Enabled = value;
                tsbtnVendorPartAdd.Enabled = value;
                tsbtnVendorPartEdit.Enabled = value;
                tsbtnVendorPartDelete.Enabled = value;
            }
        }

        /// <summary>
        /// Must run before the control loads, because AddEditVendor_Load reads the configuration
        /// stored here. The order of steps matters: combo boxes are filled before LoadInput selects
        /// values in them, and the grids are populated last.
        /// </summary>
        public void Initialize(bool editVendor, TormeVex.Inventory.Vendor vendor, System.Collections.Generic.List<ZALDETIA.InventoryManager.VendorTermsLimitedInfo> alVendorTerms, BaseDataAccess dataAccess, SchedulerConfiguration oSchedulerConfig)
        {
            m_oSchedulerConfig = oSchedulerConfig;
            m_bIsEdit = editVendor;
            m_oOrigVendor = vendor;
            // All edits go to the object Clone returns. The caller's vendor stays available
            // through OriginalVendor.
            m_oVendor = m_oOrigVendor.Clone();
            m_alTermsCode = alVendorTerms;
            m_oDataAccess = dataAccess;

            // Retrieve whether multiple currencies are in use
            m_bUseMultipleCurrencies = m_oSchedulerConfig.UseMultipleCurrencies;

            m_alVendorParts = m_oDataAccess.GetVendorPartLocationsForVendor(m_oOrigVendor.ID);
            // InitializeControls fills cbbPOFaxEmailMethod and cbxTermsCode. LoadInput then sets
            // SelectedIndex on them, and that would throw on an empty combo box.
            InitializeControls();
            // Runs before LoadInput. For a new vendor PopulateDealerVendorInfo sets m_oVendor.ID
            // to 0 before it queries dealer vendors.
            if (m_oDataAccess.SchedulerConfiguration.DealerSystem)
            {
                PopulateDealerVendorInfo();
            }

            // The groups are added before LoadInput selects the vendor's group. If that group is
            // not among them, nothing is selected, and a later save writes string.Empty.
            System.Collections.Generic.List<string> integrationGroups = m_oDataAccess.GetIntegrationGroups();
            if (integrationGroups != null && integrationGroups.Count > 0)
            {
                cboIntegrationGroups.Items.AddRange(integrationGroups.ToArray());
            }

            // For a new vendor, loading is off while LoadInput fills the boxes, so any non-empty
            // value it writes marks the control dirty and raises DirtyInput. For an edit, those
            // writes are ignored.
            if (!m_bIsEdit)
            {
                m_bIsLoading = false;
                LoadInput();
            }
            else
            {
                m_bIsLoading = true;
                LoadInput();
            }

            if (m_oSchedulerConfig.LandedCosts)
            {
                PopulateLandedCosts();
            }
            else
            {
                // Hiding a group would leave a gap, so pnlOptions shrinks by the hidden group's
                // height. With the designer sizes, hiding landed costs takes pnlOptions from 450
                // to 328.
                grpLandedCosts.Visible = false;
                pnlOptions.Height -= grpLandedCosts.Height;

                if (m_oSchedulerConfig.VendorDiscounts)
                {
                    // Moves the discounts group into the freed space. With the designer layout its
                    // top goes from 296 to 174, which puts it just under vendor parts, which end
                    // at 166.
                    grpDiscounts.Top -= grpLandedCosts.Height;
                }
            }

            if (m_oSchedulerConfig.VendorDiscounts)
            {
                PopulateDiscounts();
            }
            else
            {
                // If both grids are hidden, pnlOptions ends at 450 - 122 - 120 = 208.
                grpDiscounts.Visible = false;
                pnlOptions.Height -= grpDiscounts.Height;
            }
        }

        /// <summary>
        /// Commits a check box click at once instead of when the cell loses focus. Without this, a
        /// box just ticked could still be uncommitted when Save reads the cell's Value.
        /// </summary>
        private void dgvLandedCosts_CurrentCellDirtyStateChanged(object sender, System.EventArgs e)
        {
            if (dgvLandedCosts.IsCurrentCellDirty)
                dgvLandedCosts.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        private void dgvDiscounts_CurrentCellDirtyStateChanged(object sender, System.EventArgs e)
        {
            if (dgvDiscounts.IsCurrentCellDirty)
                dgvDiscounts.CommitEdit(DataGridViewDataErrorContexts.Commit);
        }

        /// <summary>
        /// Updates the clone only. It raises no SaveControl event and writes no template links.
        /// </summary>
        public void Save()
        {
            Save(false);
        }

        /// <summary>
        /// Any exception from validation, the SaveControl handler or the data access calls is shown
        /// in the error dialog and is not rethrown, so the caller cannot tell whether saving
        /// succeeded.
        /// </summary>
        public void Save(bool sendEvent)
        {
            try
            {
                if (SaveInput())
                {
                    m_bIsDirtyInput = true;
                    // The host save and the template writes below happen only when sendEvent is
                    // true and a handler is attached.
                    if (SaveControl != null & sendEvent)
                    {
                        // The template updates that follow use m_oVendor.ID after this handler has
                        // returned.
                        this.SaveControl(this, this.m_oVendor, this.m_oDealerVendor, this.DealerVendorAction);

                        // Rebinds the dealer vendor combo after the host has saved, so its list
                        // reflects the saved state.
                        if (grpDealerVendor.Visible)
                        {
                            PopulateDealerVendorInfo();
                        }

                        if (m_oSchedulerConfig.LandedCosts)
                        {
                            // Builds a comma-separated list of ticked template IDs. Read-only
                            // rows, which are the always-apply templates, are left out even though
                            // they show ticked. For example, ticked rows with IDs A and B give
                            // "A,B" once the trailing comma is trimmed, and no ticked rows give an
                            // empty string.
                            string templateIds = "";
                            foreach (DataGridViewRow row in dgvLandedCosts.Rows)
                            {
                                // Reads the cell value with a plain cast to bool.
                                if ((bool)row.Cells["LandedCostUse"].Value && !row.Cells["LandedCostUse"].ReadOnly)
                                {
                                    templateIds += row.Cells["LandedCostTemplateID"].Value.ToString() + ",";
                                }
                            }
                            if (templateIds.Length > 0)
                            {
                                templateIds = templateIds.Substring(0, templateIds.Length - 1);
                            }
                            m_oDataAccess.UpdateVendorsToLandedCostTemplates(m_oVendor.ID, templateIds);
                        }

                        if (m_oSchedulerConfig.VendorDiscounts)
                        {
                            // Discount links are passed as a list of integers rather than a joined
                            // string. As with landed costs, rows fixed as read-only by
                            // FormatDiscountsGrid are excluded.
                            System.Collections.Generic.List<int> templateIds = new System.Collections.Generic.List<int>();
                            foreach (DataGridViewRow row in dgvDiscounts.Rows)
                            {
                                // The value is read through Convert.ToBoolean rather than a cast,
                                // because this column declares TrueValue "1" and FalseValue "0".
                                if (Convert.ToBoolean(row.Cells["chDiscountUse"].Value) && !row.Cells["chDiscountUse"].ReadOnly)
                                {
                                    templateIds.Add(Convert.ToInt32(row.Cells["chDiscountTemplateID"].Value));
                                }
                            }

                            m_oDataAccess.UpdateVendorsToDiscountTemplates(m_oVendor.ID, templateIds);
                        }
                    }
                }
            }
            catch (System.Exception ex)
            {
                ZALDETIA.Errorhandler.ErrorHandler oErrorHandler = new ZALDETIA.Errorhandler.ErrorHandler(ex);
                oErrorHandler.ShowDialog(this);
            }
        }

        public TormeVex.DealerVendor.DealerVendorDefinition DealerVendor
        {
            get
            {
                return m_oDealerVendor;
            }
        }

        /// <summary>
        /// Works from the row positions PopulateDealerVendorInfo creates: index 0 is the None row
        /// (ID -1) and index 1 is the New row (ID 0). Any other index, including -1 when no row is
        /// selected, falls through to AssociationExists.
        /// </summary>
        public DealerVendorAction DealerVendorAction
        {
            get
            {
                if (cbxDealerVendors.SelectedIndex == 0) //None
                {
                    return DealerVendorAction.None;
                }
                else if (cbxDealerVendors.SelectedIndex == 1) //New
                {
                    return DealerVendorAction.AddNewDealerVendor;
                }
                else
                {
                    return DealerVendorAction.AssociationExists;
                }
            }
        }

        /// <summary>
        /// The inverse of m_bIsEdit. Setting it after Initialize does not reload the controls or
        /// change the part buttons.
        /// </summary>
        public bool IsNewItem
        {
            get { return !m_bIsEdit; }
            set { m_bIsEdit = !value; }
        }

        public bool IsDirty
        {
            get
            {
                return m_bIsDirtyInput;
            }
            set
            {
                m_bIsDirtyInput = value;
            }
        }

        public TormeVex.Inventory.Vendor OriginalVendor
        {
            get { return m_oOrigVendor; }
        }

        public TormeVex.Inventory.Vendor ModifiedVendor
        {
            get { return m_oVendor; }
        }

        /// <summary>
        /// Reflects the last PopulateListView call, so it changes after every part add, edit or
        /// delete.
        /// </summary>
        public System.Collections.Generic.List<ZALDETIA.InventoryManager.VendorPart> VendorParts
        {
            get { return m_alVendorParts; }
        }

        #region Private Functions

        /// <summary>
        /// Fills the lists and combo boxes, hides the dealer and currency sections when they are
        /// not used, binds the PTO purchase order dropdowns, and finally applies the PTO enable
        /// rules. It does not select any vendor values; LoadInput does that.
        /// </summary>
        private void InitializeControls()
        {
            PopulateListView();

            for (int i = 0; i < lvVendorParts.Columns.Count; ++i)
            {
                // A ColumnHeader width of -2 makes the column size itself to fit its header text.
                lvVendorParts.Columns[i].Width = -2;
            }

            // The combo holds the enum values in the order Enum.GetValues returns them, which is
            // sorted by underlying value. LoadInput and SaveInput exchange POFaxEmailMethod with
            // this combo by SelectedIndex, so the stored integer is the position in this list.
            foreach (TormeVex.Purchasing.POFaxEmailMethods method in Enum.GetValues(typeof(TormeVex.Purchasing.POFaxEmailMethods)))
                cbbPOFaxEmailMethod.Items.Add(method);

            // Populate terms code combobox
            if (cbxTermsCode.Items.Count == 0)
            {
                // The blank entry at index 0 stands for "no terms code". The Count check keeps a
                // second call from adding the entries twice.
                cbxTermsCode.Items.Add(string.Empty);
                for (int i = 0; i < m_alTermsCode.Count; ++i)
                {
                    cbxTermsCode.Items.Add(m_alTermsCode[i]);
                }
            }

            // Populate currency combobox
            if (m_bUseMultipleCurrencies)
            {
                // The currency label and combo are hidden in the designer and appear only when
                // multiple currencies are in use.
                lblCurrency.Visible = true;
                cbxCurrency.Visible = true;

                PopulateCurrencies();
            }

            if (!m_oDataAccess.SchedulerConfiguration.DealerSystem)
            {
                // On non-dealer systems the dealer group is hidden and the accounts payable group
                // is stretched to 439 pixels to take up its space.
                grpDealerVendor.Visible = false;
                grpAccountPayable.Height = 439;
            }

            // Populate purchase order shipping dropdowns
            cboAutoPTOPurchaseOrdersShippingMethod.DataSource = m_oDataAccess.GetAllPOShipMethod(true);
            // ValueMember for these combos comes from the designer: ShipMethodID for shipping and
            // FOBID for free on board. SaveInput reads them back through SelectedValue.
            cboAutoPTOPurchaseOrdersFreightOnBoard.DataSource = m_oDataAccess.GetAllFreeOnBoard(true);

            // Populate auto-generated purchase order report dropdown
            System.Collections.ArrayList reports = m_oDataAccess.GetReports(SchedulerActiveReportTypes.AutoGenerateInterCompanyPurchaseOrders, null);
            // A blank report with ID "0" is put at the top only when at least one report exists.
            // If the user chooses it, SaveInput stores report ID 0, not null.
            if (reports.Count > 0)
            {
                SchedulerActiveReport blankReport = new SchedulerActiveReport();
                blankReport.ID = "0";
                blankReport.Name = string.Empty;
                reports.Insert(0, blankReport);
            }
            cboAutoPTOPurchaseOrdersReport.DataSource = reports;

            // This runs while the check boxes still hold their designer state, so the PTO
            // dropdowns start disabled with no selection. LoadInput's check box assignments then
            // apply the rules again through the CheckedChanged handlers.
            SetAutoPTOControls();
        }

        /// <summary>
        /// Binds the currency dictionary through a BindingSource, so each item is a KeyValuePair:
        /// Value is shown and Key is the ID. With an empty dictionary nothing is bound,
        /// SelectedValue stays null, and SaveInput leaves CurrencyID unchanged.
        /// </summary>
        private void PopulateCurrencies()
        {
            int defaultCurrencyID = 0;
            System.Collections.Generic.Dictionary<int, string> currencies = m_oDataAccess.GetCurrencies(ref defaultCurrencyID);
            if (currencies.Count > 0)
            {
                cbxCurrency.DataSource = new BindingSource(currencies, null);
                cbxCurrency.DisplayMember = "Value";
                cbxCurrency.ValueMember = "Key";
                cbxCurrency.SelectedValue = m_oVendor.CurrencyID;
            }
        }

        /// <summary>
        /// Reloads the parts from the data access layer each time and rebuilds every row from them,
        /// so list view row i and m_alVendorParts[i] refer to the same part. Each row's Tag also
        /// holds that part.
        /// </summary>
        private void PopulateListView()
        {
            m_alVendorParts = m_oDataAccess.GetVendorPartLocationsForVendor(m_oOrigVendor.ID);

            lvVendorParts.Items.Clear();
            this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
            // BeginUpdate and EndUpdate stop the list view from redrawing after each row is added.
            lvVendorParts.BeginUpdate();
            for (int i = 0; i < m_alVendorParts.Count; i++)
            {
                VendorPart oVendorPart = (VendorPart)m_alVendorParts[i];
                ListViewItem oNewItem = new ListViewItem();
                oNewItem.Tag = oVendorPart;
                oNewItem.Text = oVendorPart.VendorPartNumber;
                oNewItem.SubItems.Add(oVendorPart.VendorPartDescription);
                // The "C" format uses the current culture's currency symbol and decimal places.
                oNewItem.SubItems.Add(oVendorPart.Cost.ToString("C"));
                oNewItem.SubItems.Add(oVendorPart.ProductCode);
                oNewItem.SubItems.Add(oVendorPart.Group);
                oNewItem.SubItems.Add(oVendorPart.Category);
                oNewItem.SubItems.Add(oVendorPart.Branch);
                lvVendorParts.Items.Add(oNewItem);
            }
            lvVendorParts.EndUpdate();
            this.Cursor = System.Windows.Forms.Cursors.Default;
        }

        /// <summary>
        /// Copies the clone's values into the controls. It relies on InitializeControls having
        /// filled the combo boxes first.
        /// </summary>
        private void LoadInput()
        {
            txtName.Text = m_oVendor.Name;
            txtContactName.Text = m_oVendor.ContactName;
            txtAddress1.Text = m_oVendor.Address1;
            txtAddress2.Text = m_oVendor.Address2;
            txtCity.Text = m_oVendor.City;
            txtState.Text = m_oVendor.State;
            txtZip.Text = m_oVendor.Zip;
            txtCountry.Text = m_oVendor.Country;
            txtPhone.Text = m_oVendor.Phone;
            txtFax.Text = m_oVendor.Fax;
            txtEmail.Text = m_oVendor.Email;
            // POFaxEmailMethod must lie between -1 and the number of method entries minus one. The
            // value -1 clears the selection, and any value outside that range makes SelectedIndex
            // throw.
            cbbPOFaxEmailMethod.SelectedIndex = m_oVendor.POFaxEmailMethod;
            txtVendorNumber.Text = m_oVendor.VendorNumber;
            txtAPName.Text = m_oVendor.APVendorName;
            txtAPAddress1.Text = m_oVendor.APAddress1;
            txtAPAddress2.Text = m_oVendor.APAddress2;
            txtAPCity.Text = m_oVendor.APCity;
            txtAPState.Text = m_oVendor.APState;
            txtAPZip.Text = m_oVendor.APZip;
            txtAPCountry.Text = m_oVendor.APCountry;
            txtAPPhone.Text = m_oVendor.APPhone;
            txtAPFax.Text = m_oVendor.APFax;
            txtAPVendorNumber.Text = m_oVendor.APVendorNumber;
            txtAPIntegrationAssembly.Text = m_oVendor.IntegrationAssembly;
            txtAPIntegrationClass.Text = m_oVendor.IntegrationClass;
            txtAPIntegrationFilePath.Text = m_oVendor.IntegrationFilePath;
            cboIntegrationGroups.SelectedItem = m_oVendor.IntegrationGroup;

            // decimal.MaxValue means "no limit" and leaves the box empty. SaveInput turns an empty
            // box back into MaxValue. A limit of 1500 shows as "1,500.00" under an en-US culture,
            // and the decimal parsing in ValidateInput and SaveInput accepts that grouping.
            if (m_oVendor.MaxTotalPOCost != decimal.MaxValue)
            {
                txtMaxPOTotalCost.Text = m_oVendor.MaxTotalPOCost.ToString("N");
            }

            // Auto-Generate PTO Purchase Orders
            chkAutoCreatePTOPurchaseOrders.Checked = m_oVendor.AutoCreatePTOPurchaseOrders;
            // The create check box is set first. Its CheckedChanged enables these controls before
            // they receive the vendor's values, and setting the send box then re-evaluates whether
            // the report combo is enabled.
            chkSeparateAutoPTOPurchaseOrdersBySalesOrder.Checked = m_oVendor.SeparateAutoPTOPurchaseOrdersBySalesOrder;
            chkSendAutoPTOPurchaseOrders.Checked = m_oVendor.SendAutoPTOPurchaseOrders;

            // The dropdowns are selected only when the vendor has an ID. Otherwise they keep
            // whatever selection they already had.
            if (m_oVendor.AutoPTOPurchaseOrderShippingMethodID.HasValue)
                cboAutoPTOPurchaseOrdersShippingMethod.SelectedValue = m_oVendor.AutoPTOPurchaseOrderShippingMethodID;

            if (m_oVendor.AutoPTOPurchaseOrderFreightOnBoardID.HasValue)
                cboAutoPTOPurchaseOrdersFreightOnBoard.SelectedValue = m_oVendor.AutoPTOPurchaseOrderFreightOnBoardID;

            // The report ID is converted to a string because the report IDs used in this combo are
            // strings, as with the blank report's "0".
            if (m_oVendor.AutoPTOPurchaseOrderReportID.HasValue)
                cboAutoPTOPurchaseOrdersReport.SelectedValue = m_oVendor.AutoPTOPurchaseOrderReportID.ToString();

            // Set vendor part item buttons enabled state
            if (!m_bIsEdit)
            {
                // New vendors start with the part buttons disabled. Parts are created with
                // m_oVendor.ID as their vendor ID, as the add handler shows. EnabledSave can
                // change these buttons later.
                tsbtnVendorPartAdd.Enabled = false;
                tsbtnVendorPartEdit.Enabled = false;
                tsbtnVendorPartDelete.Enabled = false;
            }
            else
            {
                tsbtnVendorPartAdd.Enabled = true;
                tsbtnVendorPartEdit.Enabled = true;
                tsbtnVendorPartDelete.Enabled = true;
            }

            // Matches on the original vendor's terms code and shifts by one for the blank entry.
            // For example, a match at list position 1 selects combo index 2. With no match the
            // selection is left as it was.
            for (int i = 0; i < m_alTermsCode.Count; ++i)
            {
                if (m_alTermsCode[i].VendorTermsCode == m_oOrigVendor.VendorTermsCode)
                {
                    cbxTermsCode.SelectedIndex = i + 1;
                    break;
                }
            }
        }

        /// <summary>
        /// Returns false without changing m_oVendor when validation fails. Otherwise it writes
        /// every field into the clone and returns true.
        /// </summary>
        private bool SaveInput()
        {
            bool bReturn = false;

            if (!ValidateInput())
                return bReturn;

            m_oVendor.Name = txtName.Text;
            m_oVendor.ContactName = txtContactName.Text;
            m_oVendor.Address1 = txtAddress1.Text;
            m_oVendor.Address2 = txtAddress2.Text;
            m_oVendor.City = txtCity.Text;
            m_oVendor.State = txtState.Text;
            m_oVendor.Zip = txtZip.Text;
            m_oVendor.Country = txtCountry.Text;
            m_oVendor.Phone = txtPhone.Text;
            m_oVendor.Fax = txtFax.Text;
            m_oVendor.Email = txtEmail.Text;
            m_oVendor.POFaxEmailMethod = cbbPOFaxEmailMethod.SelectedIndex;
            m_oVendor.VendorNumber = txtVendorNumber.Text;
            m_oVendor.APVendorName = txtAPName.Text;
            m_oVendor.APAddress1 = txtAPAddress1.Text;
            m_oVendor.APAddress2 = txtAPAddress2.Text;
            m_oVendor.APCity = txtAPCity.Text;
            m_oVendor.APState = txtAPState.Text;
            m_oVendor.APZip = txtAPZip.Text;
            m_oVendor.APCountry = txtAPCountry.Text;
            m_oVendor.APPhone = txtAPPhone.Text;
            m_oVendor.APFax = txtAPFax.Text;
            m_oVendor.APVendorNumber = txtAPVendorNumber.Text;
            m_oVendor.IntegrationAssembly = txtAPIntegrationAssembly.Text;
            m_oVendor.IntegrationClass = txtAPIntegrationClass.Text;
            m_oVendor.IntegrationFilePath = txtAPIntegrationFilePath.Text;
            if (cboIntegrationGroups.SelectedItem != null)
            {
                m_oVendor.IntegrationGroup = cboIntegrationGroups.SelectedItem.ToString();
            }
            else
            {
                m_oVendor.IntegrationGroup = string.Empty;
            }

            // ValidateInput has already checked this text with decimal.TryParse, so the conversion
            // here gets a number that parses. Whitespace-only text counts as empty and stores
            // decimal.MaxValue.
            if (txtMaxPOTotalCost.Text.Trim() != string.Empty)
            {
                m_oVendor.MaxTotalPOCost = System.Convert.ToDecimal(txtMaxPOTotalCost.Text);
            }
            else
            {
                m_oVendor.MaxTotalPOCost = decimal.MaxValue;
            }

            // CurrencyID is written only when multiple currencies are in use. Otherwise the value
            // from the clone is kept.
            if (m_bUseMultipleCurrencies && cbxCurrency.SelectedValue != null)
            {
                m_oVendor.CurrencyID = System.Convert.ToInt32(cbxCurrency.SelectedValue);
            }

            // Index 0, the blank entry, and -1, no selection, both store an empty terms code. Any
            // other index looks up the VendorTermsLimitedInfo item.
            int iIndex = cbxTermsCode.SelectedIndex;
            if (iIndex > 0)
            {
                m_oVendor.VendorTermsCode = ((ZALDETIA.InventoryManager.VendorTermsLimitedInfo)cbxTermsCode.Items[iIndex]).VendorTermsCode;
            }
            else
            {
                m_oVendor.VendorTermsCode = string.Empty;
            }

            // InitializeControls hides this group on non-dealer systems. The Visible property also
            // reads false whenever the control or one of its parents is not shown.
            if (grpDealerVendor.Visible)
            {
                // For the None action the definition keeps its default values. Otherwise it is
                // filled from the dealer controls.
                m_oDealerVendor = new TormeVex.DealerVendor.DealerVendorDefinition();
                if (this.DealerVendorAction != DealerVendorAction.None)
                {


                    if (this.DealerVendorAction == DealerVendorAction.AssociationExists)
                    {
                        // An existing association takes its name from the combo text. A New
                        // association takes the vendor's name.
                        m_oDealerVendor.Name = cbxDealerVendors.Text;
                    }
                    else
                    {
                        m_oDealerVendor.Name = m_oVendor.Name;
                    }

                    // The ID is 0 for the New row and the stored dealer vendor ID for an existing
                    // one.
                    m_oDealerVendor.ID = Convert.ToInt32(cbxDealerVendors.SelectedValue);
                    m_oDealerVendor.Type = (TormeVex.DealerVendor.DealerVendorType)cbxType.SelectedItem;
                    m_oDealerVendor.Status = (TormeVex.DealerVendor.DealerVendorStatus)cbxStatus.SelectedItem;
                    // The definition is given pctIcon.Image, which is either the icon picked
                    // through btnSelectIcon or the one loaded for an existing dealer vendor.
                    m_oDealerVendor.Icon = pctIcon.Image;
                }
            }

            // Auto-Generate PTO Purchase Orders
            m_oVendor.AutoCreatePTOPurchaseOrders = chkAutoCreatePTOPurchaseOrders.Checked;
            m_oVendor.SendAutoPTOPurchaseOrders = chkSendAutoPTOPurchaseOrders.Checked;
            m_oVendor.SeparateAutoPTOPurchaseOrdersBySalesOrder = chkSeparateAutoPTOPurchaseOrdersBySalesOrder.Checked;

            // SelectedValue is null when nothing is selected, for example after SetAutoPTOControls
            // has cleared the combo. That stores a null ID.
            if (cboAutoPTOPurchaseOrdersShippingMethod.SelectedValue != null)
                m_oVendor.AutoPTOPurchaseOrderShippingMethodID = Convert.ToInt32(cboAutoPTOPurchaseOrdersShippingMethod.SelectedValue);
            else
                m_oVendor.AutoPTOPurchaseOrderShippingMethodID = null;

            // Set FOB ID to null if selected FOB is "(None)" or "(Default)"
            if (cboAutoPTOPurchaseOrdersFreightOnBoard.SelectedValue != null && Convert.ToString(cboAutoPTOPurchaseOrdersFreightOnBoard.SelectedValue) != "0")
                m_oVendor.AutoPTOPurchaseOrderFreightOnBoardID = Convert.ToInt32(cboAutoPTOPurchaseOrdersFreightOnBoard.SelectedValue);
            else
                m_oVendor.AutoPTOPurchaseOrderFreightOnBoardID = null;

            // Unlike free on board, the report value "0", the blank report, is stored as 0 rather
            // than null.
            if (cboAutoPTOPurchaseOrdersReport.SelectedValue != null)
                m_oVendor.AutoPTOPurchaseOrderReportID = Convert.ToInt32(cboAutoPTOPurchaseOrdersReport.SelectedValue);
            else
                m_oVendor.AutoPTOPurchaseOrderReportID = null;

            bReturn = true;

            return bReturn;
        }

        /// <summary>
        /// Sets or clears error provider messages as it checks. The terms code and max cost checks
        /// run only after the name check passes, so a missing name hides any other errors.
        /// </summary>
        private bool ValidateInput()
        {
            bool validated = true;
            if (txtName.Text.Trim().Length == 0)
            {
                validated = false;
                errorProvider1.SetError(txtName, "Vendor Name is a required field");
            }
            else
            {
                errorProvider1.SetError(txtName, "");
            }

            if (validated)
            {
                // On failure this also resets the terms box to the blank entry, so validation
                // itself changes the selection.
                if (cbxTermsCode.SelectedIndex == -1 && !cbxTermsCode.Text.Equals(string.Empty))
                {
                    validated = false;
                    errorProvider1.SetError(cbxTermsCode, "Vendor Term Code is invalid !");
                    cbxTermsCode.SelectedIndex = 0;
                    cbxTermsCode.Text = string.Empty;
                }
                else
                {
                    errorProvider1.SetError(cbxTermsCode, "");
                }

                if (txtMaxPOTotalCost.Text.Trim() != string.Empty)
                {
                    decimal maxPOCost = 0;
                    // TryParse uses the current culture. For example, "abc" fails with an error
                    // message, and "1,500.00" passes under en-US.
                    if (!decimal.TryParse(txtMaxPOTotalCost.Text, out maxPOCost))
                    {
                        validated = false;
                        errorProvider1.SetError(txtMaxPOTotalCost, "The max cost entered is not a valid number.");
                    }
                    else
                    {
                        errorProvider1.SetError(txtMaxPOTotalCost, string.Empty);
                    }
                }
            }
            return validated;
        }

        /// <summary>
        /// Opens the vendor part dialog. On OK it replaces the stored part, updates the default
        /// vendor, writes template links, handles the case where "all locations" was switched off,
        /// and then reloads the list. Every write happens here, before and independently of Save.
        /// </summary>
        private void EditVendorPart(VendorPart vendorPart)
        {
            m_oDataAccess.GetAllInventoryItemGroupsTreeView();

            // The dialog's changes are read back from vendorPart itself, so this clone and the
            // flag below keep the values from before the dialog.
            VendorPart oldVendorPart = vendorPart.Clone();

            bool oldAppliedToAllLocations = vendorPart.ApplyToAllLocations;
            ItemLocationList itemLocationList = new ItemLocationList();

            ItemMasterControl.AddEditVendorPart oEditVendorPart = new ItemMasterControl.AddEditVendorPart();

            //get item location
            ItemLocation itemLocation = m_oDataAccess.GetItemLocation(vendorPart.BranchID, vendorPart.ItemID);
            oEditVendorPart.Initialize(true, true, vendorPart, m_oDataAccess, Resources.AppIcon, itemLocation);
            oEditVendorPart.ShowDialog(this);

            if (oEditVendorPart.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                // The old row is deleted using the clone's values, because the dialog may have
                // changed the fields in vendorPart.
                m_oDataAccess.DeleteVendorPartLocation(oldVendorPart);

                // delete the vendor part for the item from all locations
                if (vendorPart.ApplyToAllLocations)
                {
                    // When "all locations" is set, every row for this item and vendor is removed
                    // before the single save below.
                    VendorPartList vendorPartList = m_oDataAccess.GetVendorPartLocationsForItemAndVendor(vendorPart.ItemID, vendorPart.VendorID);
                    foreach (VendorPart oVendorPart in vendorPartList)
                    {
                        m_oDataAccess.DeleteVendorPartLocation(oVendorPart);
                    }
                }

                m_oDataAccess.SaveVendorPartLocation(vendorPart);

                #region Update new default vendor if specified

                // update the default vendor for the item
                bool updateDefaultVendor = false;
                bool applyDefaultVendortoAllLocations = false;

                // Works out the default vendor. Example: a location's default is vendor 7 and this
                // part's vendor is 12. If the dialog marks it as default, the default becomes 12,
                // and if the part applies to all locations, every location is updated. If the
                // dialog does not mark it and the default was already 12, the default becomes 0.
                if (!oEditVendorPart.IsDefaultForVendor)
                {
                    if (vendorPart.VendorID == itemLocation.DefaultVendorID)
                    {
                        updateDefaultVendor = true;
                        itemLocation.DefaultVendorID = 0;
                    }
                }
                else
                {
                    if (itemLocation.DefaultVendorID != vendorPart.VendorID)
                    {
                        updateDefaultVendor = true;
                        itemLocation.DefaultVendorID = vendorPart.VendorID;

                        // check if changed vendor should be applied to all locations
                        if (vendorPart.ApplyToAllLocations)
                            applyDefaultVendortoAllLocations = true;
                    }
                }

                if (updateDefaultVendor)
                {
                    // update the default vendor for all locations
                    if (applyDefaultVendortoAllLocations)
                    {
                        // Kept in itemLocationList so the cleanup further down can reuse it
                        // instead of querying again.
                        itemLocationList = m_oDataAccess.GetItemLocation(vendorPart.ItemID);
                        foreach (ItemLocation oItemLocation in itemLocationList)
                        {
                            oItemLocation.DefaultVendorID = vendorPart.VendorID;
                            m_oDataAccess.SaveItemLocationDefaultVendor(oItemLocation);
                        }
                    }
                    else
                    {
                        m_oDataAccess.SaveItemLocationDefaultVendor(itemLocation);
                    }
                }

                #endregion Update new default vendor if specified

                // The template links are written for the edited location using the IDs the dialog
                // collected.
                if (this.m_oSchedulerConfig.LandedCosts)
                {
                    m_oDataAccess.UpdateVendorPartLocationsToLandedCostTemplates(vendorPart.VendorID, vendorPart.ItemID, vendorPart.BranchID, oEditVendorPart.LandedCostTemplateIDs);
                }

                if (this.m_oSchedulerConfig.VendorDiscounts)
                {
                    m_oDataAccess.UpdateVendorPartLocationsToDiscountTemplates(vendorPart.VendorID, vendorPart.ItemID, vendorPart.BranchID, oEditVendorPart.VendorDiscountTemplateIDs);
                }

                #region Finish with updating all other locations if applyToAllLocations option was originally chosen

                //clean up any remaining locations where this vendor part has not yet been associated
                if (oldAppliedToAllLocations && !vendorPart.ApplyToAllLocations && oldVendorPart.ItemID == vendorPart.ItemID)
                {
                    //if items locations have not yet been got from Database - get them now
                    if (itemLocationList.Count <= 0)
                        itemLocationList = m_oDataAccess.GetItemLocation(vendorPart.ItemID);

                    // This block runs only when "all locations" was on before the dialog, is now
                    // off, and the item is unchanged. If the user chose to keep the part at the
                    // other locations, it is saved at each of them with the same template links.
                    // Otherwise each other location whose default vendor is this vendor loses that
                    // default, and the change is logged.
                    if (oEditVendorPart.KeepVendorPartAtOtherLocations)
                    {
                        //associate the current vendor part with all locations at which is has been neglected to be associated

                        VendorPart vendorPartToclone = vendorPart.Clone();

                        // A single clone is reused for every location. Only BranchID and Branch
                        // change from one save to the next.
                        foreach (ItemLocation oItemLocation in itemLocationList)
                        {
                            //we are not interested in the current location - we already handled it
                            if (oItemLocation.BranchID != vendorPart.BranchID)
                            {
                                //save the vendor part association for the specifies location
                                vendorPartToclone.BranchID = oItemLocation.BranchID;
                                vendorPartToclone.Branch = oItemLocation.Branch;
                                m_oDataAccess.SaveVendorPartLocation(vendorPartToclone);

                                if (this.m_oDataAccess.SchedulerConfiguration.LandedCosts)
                                {
                                    this.m_oDataAccess.UpdateVendorPartLocationsToLandedCostTemplates(vendorPartToclone.VendorID, vendorPartToclone.ItemID, vendorPartToclone.BranchID, oEditVendorPart.LandedCostTemplateIDs);
                                }

                                if (this.m_oDataAccess.SchedulerConfiguration.VendorDiscounts)
                                {
                                    this.m_oDataAccess.UpdateVendorPartLocationsToDiscountTemplates(vendorPartToclone.VendorID, vendorPartToclone.ItemID, vendorPartToclone.BranchID, oEditVendorPart.VendorDiscountTemplateIDs);
                                }
                            }
                        }
                    }
                    else
                    {
                        // One connection serves every transaction reason written in the loop, and
                        // the using block disposes it afterwards.
                        using (System.Data.SqlClient.SqlConnection oConn = m_oDataAccess.GetFENMEROConn())
                        {
                            foreach (ItemLocation oItemLocation in itemLocationList)
                            {
                                //we are not interested in the current location - we already handled it
                                if (oItemLocation.BranchID == vendorPart.BranchID)
                                    continue;

                                //check if this item location has default vendor allocated as the one it was previously associated with
                                if (oItemLocation.DefaultVendorID == vendorPart.VendorID)
                                {
                                    //set the default vendor for the specified location to be undefined
                                    oItemLocation.DefaultVendorID = 0;
                                    m_oDataAccess.SaveItemLocationDefaultVendor(oItemLocation);

                                    //save inventory transaction reason
                                    string InvTranReason = string.Format("Default vendor for location changed from {0} to <no default>", vendorPart.VendorName);
                                    m_oDataAccess.SaveInventoryTransactionReason(oItemLocation.ItemMasterID, oItemLocation.BranchID, InvTranReason, oConn);
                                }
                            }
                        }
                    }
                }
                #endregion Finish with updating all other locations if applyToAllLocations option was originally chosen
                // Reloads the list so the list view rows and m_alVendorParts reflect what was just
                // saved.
                PopulateListView();
            }
        }

        /// <summary>
        /// Rebuilds the type and status combos from their enums and reads the dealer vendors into
        /// m_alDealerVendors. It then binds a table with two rows put in front: None (ID -1) at
        /// index 0 and New (ID 0) at index 1, positions that DealerVendorAction relies on. Last, it
        /// selects the current association.
        /// </summary>
        private void PopulateDealerVendorInfo()
        {
            cbxType.Items.Clear();
            cbxStatus.Items.Clear();
            foreach (TormeVex.DealerVendor.DealerVendorType type in Enum.GetValues(typeof(TormeVex.DealerVendor.DealerVendorType)))
                cbxType.Items.Add(type);
            foreach (TormeVex.DealerVendor.DealerVendorStatus status in Enum.GetValues(typeof(TormeVex.DealerVendor.DealerVendorStatus)))
                cbxStatus.Items.Add(status);

            m_alDealerVendors = new TormeVex.DealerVendor.DealerVendorDefinitionList();

            m_IsLoadingDealerVendorInfo = true;

            // For a new vendor the clone's ID is reset to 0 before the query.
            if (!m_bIsEdit)
                m_oVendor.ID = 0;

            System.Data.DataTable dt = m_oDataAccess.GetDealerVendors(m_oVendor.ID);
            foreach (System.Data.DataRow row in dt.Rows)
            {
                TormeVex.DealerVendor.DealerVendorDefinition def = new TormeVex.DealerVendor.DealerVendorDefinition();
                if (row["ID"] != System.DBNull.Value) def.ID = Convert.ToInt32(row["ID"]);
                if (row["Name"] != System.DBNull.Value) def.Name = row["Name"].ToString();
                // Status and type are stored as bytes and cast back to their enums.
                if (row["Status"] != System.DBNull.Value) def.Status = (TormeVex.DealerVendor.DealerVendorStatus)Convert.ToByte(row["Status"]);
                if (row["VendorType"] != System.DBNull.Value) def.Type = (TormeVex.DealerVendor.DealerVendorType)Convert.ToByte(row["VendorType"]);
                if (row["IconComp"] != System.DBNull.Value) def.IconComp = (byte[])row["IconComp"];
                m_alDealerVendors.Add(def);
            }

            // The placeholder rows are added to the table only after the loop, so
            // m_alDealerVendors never contains them.
            System.Data.DataRow noneRow = dt.NewRow();
            noneRow["ID"] = -1;
            noneRow["Name"] = "";
            noneRow["Status"] = System.DBNull.Value;
            noneRow["VendorType"] = System.DBNull.Value;
            dt.Rows.InsertAt(noneRow, 0);

            System.Data.DataRow newRow = dt.NewRow();
            newRow["ID"] = 0;
            newRow["Name"] = "<New>";
            newRow["Status"] = TormeVex.DealerVendor.DealerVendorStatus.Active;
            newRow["VendorType"] = TormeVex.DealerVendor.DealerVendorType.Supplier;
            dt.Rows.InsertAt(newRow, 1);


            cbxDealerVendors.DataSource = dt;
            cbxDealerVendors.DisplayMember = "Name";
            cbxDealerVendors.ValueMember = "ID";


            // The guard is lifted before SelectedValue is set below, so that assignment runs
            // cbxDealerVendors_SelectedIndexChanged and fills the status, type and icon for an
            // existing association.
            m_IsLoadingDealerVendorInfo = false;


            if (!m_bIsEdit)
            {
                cbxDealerVendors.SelectedValue = -1;
                DisableDealerVendorControls(true);
            }
            else
            {
                m_iDealerVendorID = this.m_oDataAccess.GetDealerVendorAssocation(Convert.ToInt32(m_oOrigVendor.ID), null, false);
                // Only a positive ID counts as an association. With 0 or less, the combo stays on
                // the None row and the detail controls are disabled.
                if (Convert.ToInt32(m_iDealerVendorID) > 0)
                {
                    DisableDealerVendorControls(false);
                    cbxDealerVendors.SelectedValue = m_iDealerVendorID;
                }
                else
                {
                    DisableDealerVendorControls(true);
                }
            }
        }

        /// <summary>
        /// Passing true disables the status, type and icon controls and clears their values.
        /// Passing false only enables them and leaves the values to the caller.
        /// </summary>
        private void DisableDealerVendorControls(bool disable)
        {
            cbxStatus.Enabled = !disable;
            cbxType.Enabled = !disable;
            btnSelectIcon.Enabled = !disable;
            if (disable)
            {
                cbxStatus.SelectedIndex = -1;
                cbxType.SelectedIndex = -1;
                pctIcon.Image = null;
            }
        }

        /// <summary>
        /// Binds the vendor's discount templates and then locks the rows that always apply.
        /// AddEditVendor_Load runs the same formatting again once the control loads.
        /// </summary>
        private void PopulateDiscounts()
        {
            System.Data.DataTable dtDiscountTemplates = m_oDataAccess.GetDiscountTemplatesForVendor(m_oVendor.ID);

            dgvDiscounts.DataSource = dtDiscountTemplates;
            FormatDiscountsGrid();

            // Configure alternating row color in grid
            dgvDiscounts.AlternatingRowsDefaultCellStyle.BackColor = this.m_oSchedulerConfig.AlternateRowColor;
        }

        private void PopulateLandedCosts()
        {
            // Turning off AutoGenerateColumns keeps only the designer columns, which are matched
            // to the table by DataPropertyName.
            dgvLandedCosts.AutoGenerateColumns = false;
            System.Data.DataTable dtLandedCostTemplates = m_oDataAccess.GetLandedCostTemplatesForVendorSetup(m_oVendor.ID);
            dgvLandedCosts.DataSource = dtLandedCostTemplates;

            SetupLandedCostGrid();

            // Configure alternating row color in grid
            dgvLandedCosts.AlternatingRowsDefaultCellStyle.BackColor = this.m_oSchedulerConfig.AlternateRowColor;
        }

        /// <summary>
        /// With create unchecked, every PTO control is disabled and cleared. With create checked
        /// and send unchecked, the report combo is disabled and cleared. With both checked,
        /// everything is enabled. Clearing the send box here raises its CheckedChanged, which runs
        /// this method once more; both boxes are unchecked by then, so that nested call changes
        /// nothing further.
        /// </summary>
        private void SetAutoPTOControls()
        {
            bool enableAutoPO = chkAutoCreatePTOPurchaseOrders.Checked,
                enableSend = chkSendAutoPTOPurchaseOrders.Checked;
            chkSeparateAutoPTOPurchaseOrdersBySalesOrder.Enabled = enableAutoPO;
            chkSendAutoPTOPurchaseOrders.Enabled = enableAutoPO;
            cboAutoPTOPurchaseOrdersShippingMethod.Enabled = enableAutoPO;
            cboAutoPTOPurchaseOrdersFreightOnBoard.Enabled = enableAutoPO;
            cboAutoPTOPurchaseOrdersReport.Enabled = enableAutoPO && enableSend;

            if (!enableAutoPO)
            {
                chkSeparateAutoPTOPurchaseOrdersBySalesOrder.Checked = false;
                chkSendAutoPTOPurchaseOrders.Checked = false;
                cboAutoPTOPurchaseOrdersShippingMethod.SelectedIndex = -1;
                cboAutoPTOPurchaseOrdersFreightOnBoard.SelectedIndex = -1;
                cboAutoPTOPurchaseOrdersReport.SelectedIndex = -1;
            }
            if (!enableSend)
            {
                cboAutoPTOPurchaseOrdersReport.SelectedIndex = -1;
            }
        }
        #endregion

        #region Events
        private void tsbtnClose_Click(object sender, EventArgs e)
        {
            if (CloseControl != null)
                this.CloseControl(this, new EventArgs());
        }

        /// <summary>
        /// Ignored while loading is on. Otherwise it sets the dirty flag and notifies the host on
        /// every change, not just the first.
        /// </summary>
        private void OnTextBoxTextChanged(object sender, EventArgs e)
        {
            if (m_bIsLoading)
                return;

            m_bIsDirtyInput = true;
            if (DirtyInput != null)
                DirtyInput(this, new EventArgs());
        }

        /// <summary>
        /// KeyPress and KeyDown fire before the text changes, so the user's first keystroke already
        /// counts as dirty.
        /// </summary>
        private void OnTextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            m_bIsLoading = false;
        }

        private void OnTextBoxKeyDown(object sender, KeyEventArgs e)
        {
            m_bIsLoading = false;
        }

        /// <summary>
        /// Creates a part for this vendor and opens the dialog in add mode. On OK it saves the
        /// part, updates the default vendor and template links the same way EditVendorPart does,
        /// and reloads the list.
        /// </summary>
        private void tsbtnVendorPartAdd_Click(object sender, EventArgs e)
        {
            this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

            VendorPart vendorPart = new VendorPart();
            vendorPart.VendorID = m_oVendor.ID;
            vendorPart.VendorName = m_oVendor.Name;
            m_oDataAccess.GetAllInventoryItemGroupsTreeView();

            ItemMasterControl.AddEditVendorPart oEditVendorPart = new ItemMasterControl.AddEditVendorPart();
            // Null is passed because a new part has no existing item location yet.
            oEditVendorPart.Initialize(false, true, vendorPart, m_oDataAccess, Resources.AppIcon, null); //new item so there is no existent vendor location
            this.Cursor = System.Windows.Forms.Cursors.Default;
            oEditVendorPart.ShowDialog(this);

            if (oEditVendorPart.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                //delete the vendor part for the item if the apply for all locations was ticked
                if (vendorPart.ApplyToAllLocations)
                {
                    VendorPartList vendorPartList = m_oDataAccess.GetVendorPartLocationsForItemAndVendor(vendorPart.ItemID, vendorPart.VendorID);
                    foreach (VendorPart oVendorPart in vendorPartList)
                    {
                        m_oDataAccess.DeleteVendorPartLocation(oVendorPart);
                    }
                }

                m_oDataAccess.SaveVendorPartLocation(vendorPart);

                #region Update new default vendor if specified

                // update the default vendor for the item
                bool updateDefaultVendor = false;
                bool applyDefaultVendortoAllLocations = false;

                // The location is fetched after the dialog, so it uses the branch and item the
                // user picked.
                ItemLocation oItemLocation = m_oDataAccess.GetItemLocation(vendorPart.BranchID, vendorPart.ItemID);

                if (!oEditVendorPart.IsDefaultForVendor)
                {
                    if (vendorPart.VendorID == oItemLocation.DefaultVendorID)
                    {
                        updateDefaultVendor = true;
                        oItemLocation.DefaultVendorID = 0;
                    }
                }
                else
                {
                    if (oItemLocation.DefaultVendorID != vendorPart.VendorID)
                    {
                        updateDefaultVendor = true;
                        oItemLocation.DefaultVendorID = vendorPart.VendorID;

                        // check if changed vendor should be applied to all locations
                        if (vendorPart.ApplyToAllLocations)
                            applyDefaultVendortoAllLocations = true;
                    }
                }

                if (updateDefaultVendor)
                {
                    // update the default vendor for all locations
                    if (applyDefaultVendortoAllLocations)
                    {
                        foreach (ItemLocation itemLocation in m_oDataAccess.GetItemLocation(vendorPart.ItemID))
                        {
                            itemLocation.DefaultVendorID = vendorPart.VendorID;
                            m_oDataAccess.SaveItemLocationDefaultVendor(itemLocation);
                        }
                    }
                    else
                    {
                        m_oDataAccess.SaveItemLocationDefaultVendor(oItemLocation);
                    }
                }

                #endregion Update new default vendor if specified

                if (this.m_oSchedulerConfig.LandedCosts)
                {
                    m_oDataAccess.UpdateVendorPartLocationsToLandedCostTemplates(vendorPart.VendorID, vendorPart.ItemID, vendorPart.BranchID, oEditVendorPart.LandedCostTemplateIDs);
                }

                if (this.m_oSchedulerConfig.VendorDiscounts)
                {
                    m_oDataAccess.UpdateVendorPartLocationsToDiscountTemplates(vendorPart.VendorID, vendorPart.ItemID, vendorPart.BranchID, oEditVendorPart.VendorDiscountTemplateIDs);
                }
                
                PopulateListView();
            }
        }

        /// <summary>
        /// Deletes the selected part at once, logs the reason, clears the default vendor where this
        /// vendor held it, then reloads the list and marks the control dirty. If "all locations" is
        /// set, the user must confirm first, and Cancel aborts with nothing changed.
        /// </summary>
        private void tsbtnVendorPartDelete_Click(object sender, EventArgs e)
        {
            if (lvVendorParts.SelectedItems.Count <= 0)
                return;

            int iIndex = lvVendorParts.SelectedIndices[0];
            // Takes the part from the row's Tag. The edit handlers index m_alVendorParts instead,
            // and PopulateListView keeps the two aligned.
            VendorPart vendorPart = (VendorPart)lvVendorParts.Items[iIndex].Tag;

            if (vendorPart.ApplyToAllLocations)
            {
                if (TormeVex.ZALDETIABox.Show("'Use for all locations' is selected. If you delete this vendor part" +
                    " it will be deleted from all locations for this item. You may want to edit and uncheck" +
                    " 'Use for all locations' prior to deleting.\n• Click OK to proceed with deletion.\n• Click Cancel" +
                    " to go back without changing anything.",
                    "Delete Vendor Part In All Locations?", MessageBoxButtons.OKCancel, System.Drawing.SystemIcons.Warning) == DialogResult.Cancel)
                {
                    return;
                }
            }


            m_oDataAccess.DeleteVendorPartLocation(vendorPart);

            // update the inventory tran reason
            string reason = string.Format("Vendor '{0}' has been deleted for part '{1}'"
                , vendorPart.VendorName, vendorPart.VendorPartNumber);

            using (System.Data.SqlClient.SqlConnection oConn = m_oDataAccess.GetFENMEROConn())
            {
                m_oDataAccess.SaveInventoryTransactionReason(vendorPart.ItemID, vendorPart.BranchID, reason, oConn);
            }

            // update the default vendor for location if needed
            ItemLocationList itemLocations = m_oDataAccess.GetItemLocation(vendorPart.ItemID);

            // Without "all locations", only the part's own branch is considered. For example, with
            // branch 3 every other location is skipped. With "all locations", every location whose
            // default is this vendor is reset to 0 and logged on its own connection.
            foreach (ItemLocation location in itemLocations)
            {
                if (location.BranchID != vendorPart.BranchID && vendorPart.ApplyToAllLocations == false)
                {
                    continue;
                }
                else if (location.DefaultVendorID == vendorPart.VendorID)
                {
                    location.DefaultVendorID = 0;
                    m_oDataAccess.SaveItemLocationDefaultVendor(location);

                    // update the inventory tran reason
                    reason = String.Format("Default vendor for location changed from {0} to <no default>", vendorPart.VendorName);
                    using (System.Data.SqlClient.SqlConnection oConn = m_oDataAccess.GetFENMEROConn())
                    {
                        m_oDataAccess.SaveInventoryTransactionReason(location.ItemMasterID, location.BranchID, reason, oConn);
                    }
                }
            }


            PopulateListView();

            // Unlike add and edit, delete marks the control dirty and raises DirtyInput.
            m_bIsDirtyInput = true;
            if (DirtyInput != null)
                DirtyInput(this, new EventArgs());
        }

        private void tsbtnVendorPartEdit_Click(object sender, EventArgs e)
        {
            if (lvVendorParts.SelectedItems.Count <= 0)
                return;

            int iIndex = lvVendorParts.SelectedIndices[0];
            VendorPart vendorPart = m_alVendorParts[iIndex];

            EditVendorPart(vendorPart);
        }

        /// <summary>
        /// Activating a row opens the editor only while Save is enabled, so EnabledSave(false)
        /// makes the list effectively read-only.
        /// </summary>
        private void listView1_ItemActivate(object sender, EventArgs e)
        {
            if (lvVendorParts.SelectedItems.Count <= 0)
                return;

            if (tsbtnSave.Enabled)
            {
                int iIndex = lvVendorParts.SelectedIndices[0];
                VendorPart vendorPart = (VendorPart)m_alVendorParts[iIndex];
                EditVendorPart(vendorPart);
            }
        }

        /// <summary>
        /// Does nothing while the combo is being bound. A positive ID loads that dealer vendor's
        /// status, type and icon from m_alDealerVendors. The value -1 (None) disables and clears
        /// the controls. The value 0 (New) enables them with Supplier and Active as defaults.
        /// </summary>
        private void cbxDealerVendors_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (!m_IsLoadingDealerVendorInfo)
            {
                // The control is marked dirty only when the selection differs from the association
                // found at load time.
                if (m_iDealerVendorID != Convert.ToInt32(cbxDealerVendors.SelectedValue))
                    this.IsDirty = true;

                if (Convert.ToInt32(cbxDealerVendors.SelectedValue) > 0)
                {
                    DisableDealerVendorControls(false);
                    TormeVex.DealerVendor.DealerVendorDefinition def = (TormeVex.DealerVendor.DealerVendorDefinition)m_alDealerVendors.GetVendor(Convert.ToInt32(cbxDealerVendors.SelectedValue));
                    cbxStatus.SelectedItem = def.Status;
                    cbxType.SelectedItem = def.Type;
                    pctIcon.Image = def.Icon;
                }
                else if (Convert.ToInt32(cbxDealerVendors.SelectedValue) == -1)  // None
                {
                    DisableDealerVendorControls(true);
                }
                else
                {
                    DisableDealerVendorControls(false);

                    //Set Defaults for new
                    cbxType.SelectedItem = TormeVex.DealerVendor.DealerVendorType.Supplier;
                    cbxStatus.SelectedItem = TormeVex.DealerVendor.DealerVendorStatus.Active;
                    btnSelectIcon.Enabled = true;
                }
            }
        }

        /// <summary>
        /// Loads the chosen file as an image. If its width or height differs from pctIcon.Width (22
        /// with the designer size), it is resized to 22 by 22 without keeping the aspect ratio, so
        /// a 64 by 32 image is stretched. The original is then disposed. Any exception shows an
        /// "invalid image" message, and the cursor is restored in every case.
        /// </summary>
        private void btnSelectIcon_Click(object sender, EventArgs e)
        {
            try
            {
                if (openFileDialogIcon.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                {
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

                    System.Drawing.Image selectedImage = System.Drawing.Image.FromFile(openFileDialogIcon.FileName);

                    int maxSize = pctIcon.Width;
                    bool maintainAspectRatio = false;
                    if (selectedImage.Height != maxSize || selectedImage.Width != maxSize)
                    {
                        System.Drawing.Image resizedImage = TormeVex.UIHelper.ResizeImage(selectedImage, maxSize, maintainAspectRatio);
                        selectedImage.Dispose();
                        selectedImage = resizedImage;
                    }

                    pctIcon.Image = selectedImage;
                }
            }
            catch
            {
                MessageBox.Show("The selected file is not a valid image.", "Invalid File", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                this.Cursor = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        /// Reads m_oSchedulerConfig, which Initialize sets, and reapplies the grid row locks once
        /// the control has loaded.
        /// </summary>
        private void AddEditVendor_Load(object sender, EventArgs e)
        {
            if (m_oSchedulerConfig.LandedCosts)
                SetupLandedCostGrid();

            if (m_oSchedulerConfig.VendorDiscounts)
                FormatDiscountsGrid();
        }

        /// <summary>
        /// Rows whose AlwaysApply value is true are forced ticked, made read-only and shaded. Save
        /// skips read-only rows, so these templates are never sent. The DBNull check comes before
        /// the cast to bool.
        /// </summary>
        private void SetupLandedCostGrid()
        {
            foreach (DataGridViewRow row in dgvLandedCosts.Rows)
            {
                //initialize template as read-only
                if (row.Cells["AlwaysApply"].Value != DBNull.Value && (bool)row.Cells["AlwaysApply"].Value)
                {
                    row.Cells["LandedCostUse"].ReadOnly = true;
                    row.Cells["LandedCostUse"].Value = true;
                    row.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
                    row.Cells["LandedCostUse"].ToolTipText = "This template is marked as always apply.";
                }
            }
        }

        /// <summary>
        /// Same locking as SetupLandedCostGrid, but the AlwaysApply value is read through
        /// Convert.ToBoolean instead of a DBNull check and a cast.
        /// </summary>
        private void FormatDiscountsGrid()
        {
            foreach (DataGridViewRow row in dgvDiscounts.Rows)
            {
                //initialize template as read-only if it always applies
                if (Convert.ToBoolean(row.Cells["chDiscountAlwaysApply"].Value))
                {
                    row.Cells["chDiscountUse"].ReadOnly = true;
                    row.Cells["chDiscountUse"].Value = true;
                    row.DefaultCellStyle.BackColor = System.Drawing.SystemColors.Control;
                    row.Cells["chDiscountUse"].ToolTipText = "This template applies to all vendors.";
                }
            }
        }

        /// <summary>
        /// Re-applies the PTO enable rules whenever the create box changes, whether the user or
        /// LoadInput changed it.
        /// </summary>
        private void chkAutoCreatePTOPurchaseOrders_CheckedChanged(object sender, EventArgs e)
        {
            SetAutoPTOControls();
        }
        #endregion

        /// <summary>
        /// The Save button is the only path in this control that calls Save(true), raises
        /// SaveControl and writes template links.
        /// </summary>
        private void tsbtnSave_Click(object sender, EventArgs e)
        {
            Save(true);
        }

        /// <summary>
        /// The send box also controls whether the report combo is enabled, so its changes re-run
        /// the same rules.
        /// </summary>
        private void chkSendAutoPTOPurchaseOrders_CheckedChanged(object sender, EventArgs e)
        {
            SetAutoPTOControls();
        }
    }

}
