using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using TormeVex;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The purchase order editor: its fields, its layout, and how it is set up for one order.
    /// </summary>
    public partial class PurchaseOrderControlRevised : UserControl
    {
        /// <summary>Raised when the user asks for more parts; the hosting form opens its search.</summary>
        public event AddPurchasedPartHandler AddPurchasedPart;

        private BaseDataAccess m_oDA;
        private clsApplicationObject m_oAppObject;
        private Icon m_oIcon;
        private PurchaseOrder m_oPurchaseOrder;
        private ArrayList m_aInventoryItems;
        private ArrayList m_ExcludedLayers;
        private List<PurchasedPartsGroup> m_alPartsWithDescription = new List<PurchasedPartsGroup>();
        private List<PurchasedPartsGroup> m_alPartsWithVendorDescAndCost = new List<PurchasedPartsGroup>();
        private List<POVariance> m_alVariance;
        private List<POVendor> m_oAvailableVendors;
        private List<UnitOfMeasureInfo> m_lUnitsOfMeasure = new List<UnitOfMeasureInfo>();
        private List<int> m_lPartsHiddenColumnIndices = new List<int>();
        private int[,] m_oPartsEditableFieldIndices = new int[0, 0];
        private DataTable m_dtAllUnitsOfMeasure;
        private DataTable m_oVarianceReasons;
        private BindingSource m_blFiltered = new BindingSource();
        private BindingSource m_blUnfiltered = new BindingSource();
        private string m_sSelectedVendor = string.Empty;
        private string m_sSelectedLocation = string.Empty;
        private string m_sPartsCellCurrentValue = string.Empty;
        private int m_iLockID;
        private int m_iTempPPGID = -1;
        private int m_iOriginalVendorShipmentID;
        private POFaxEmailMethods m_iPOFaxEmailMethod;
        private PurchasedPartStatusEnum m_PurchaseOrderOriginalStatus;
        private PurchasedPartStatusEnum m_oOriginalStatus;
        private PurchasedPartStatusEnum _previousPoStatus;
        private bool _currentlyCancelingPPG;
        private bool bIsReorder;
        private bool m_bIsStock;
        private bool m_bInternalRequisition;
        private bool m_bSetPrintSecurity;
        private bool m_bSetElectronicFileSecurity;
        private bool m_bReadOnly;
        private bool m_ExistingPO;
        private bool m_InitialLoadInProgress;
        private bool m_UpdatingDataGrid;
        private bool m_ManualEditHasStarted;
        private bool m_UnlockOnClose;
        private bool m_bIsPODirty;
        private bool m_bNotSilentSave;
        private bool m_bSkipGridRepopulation;
        private bool m_bRunRefreshPpgAtNextPopulate;
        private bool m_bChangingPOStatusInCode;
        private bool m_bPOWasManuallySetToClosed;
        private bool m_bCreateItemRelationToVendor;
        private bool m_bAddButtonCanBeEnabled = true;
        private bool m_bUnapprovedStatusFlag = true;
        private bool m_bPOApprovalTiers;
        private bool m_bPOApprovalSecurity;
        private bool m_bAllowVendorEDI;
        private bool m_VendorHasIntegrationInfo;
        private bool m_ExceedsVendorMaxTotalCost;
        private bool m_CanExceedVendorMaxTotalCost;
        private bool m_bCheckForObsoleteParts = true;
        internal bool m_bCanOverrideMinReorderQuantity;
        internal bool m_bOverrideFixedReorderQuantity;
        internal bool m_bCannotExceedMaxOrderQuantity;

        private IContainer components;
        private ToolTip toolTip1;
        private ErrorProvider errorProvider1;
        private SaveFileDialog SaveDialog;
        private TextBox txtPurchaseOrderNumber;
        private ComboBox comboStatus;
        private ComboBox cboVendors;
        private ComboBox cboBranches;
        private ComboBox cboCurrencies;
        private ComboBox comboFOB;
        private ComboBox comboPOShipMethod;
        private DateTimePicker dtpExpectedDate;
        private DateTimePicker dtpVendorHoldDate;
        private TextBox txtVendorShipment;
        private Button btnChooseVendorShipment;
        private TextBox txtVendorInvoice;
        private TextBox txtComment;
        private CheckBox chkSent;
        private CheckBox chkConfirmed;
        private CheckBox chkOutstanding;
        private CheckBox chkPOApproval;
        private CheckBox chkReceptionsAccepted;
        private ToolStrip tlbParts;
        private ToolStripButton tlbAdd;
        private ToolStripButton tlbUpdate;
        private ToolStripButton tlbRemove;
        private ToolStripButton tlbCancel;
        private ToolStripButton tlbEditVariance;
        private ToolStripButton tlbRefresh;
        private ToolStripButton tlbMoveUp;
        private ToolStripButton tlbMoveDown;
        private ContextMenuStrip cmsParts;
        private ToolStripMenuItem mnuAdd;
        private ToolStripMenuItem mnuEdit;
        private ToolStripMenuItem mnuDelete;
        private ToolStripMenuItem mnuCancel;
        private ToolStripMenuItem mnuEditVariance;
        private DataGridView dgvParts;
        private DataGridViewTextBoxColumn chLineNumber;
        private DataGridViewTextBoxColumn chPartNumber;
        private DataGridViewTextBoxColumn chVendorPartNumber;
        private DataGridViewTextBoxColumn chDescription;
        private DataGridViewTextBoxColumn chAccountCode;
        private DataGridViewTextBoxColumn chQuantity;
        private DataGridViewComboBoxColumn chPurchaseUOM;
        private DataGridViewTextBoxColumn chCost;
        private DataGridViewTextBoxColumn chNetCost;
        private DataGridViewTextBoxColumn chExtendedCost;
        private DataGridViewTextBoxColumn chLandedCost;
        private DataGridViewTextBoxColumn chReceivedQty;
        private DataGridViewTextBoxColumn chReceivedUOM;
        private DataGridViewTextBoxColumn chStatus;
        private DataGridViewTextBoxColumn chExpectedReceiveDate;
        private DataGridViewTextBoxColumn chPromisedDate;
        private DataGridViewTextBoxColumn chActualReceiveDate;
        private DataGridViewTextBoxColumn chWONumber;
        private DataGridViewTextBoxColumn chSONumber;
        private DataGridViewTextBoxColumn chSalesOrderLine;
        private DataGridViewTextBoxColumn chSequence;
        private DataGridViewTextBoxColumn chComment;
        private DataGridViewTextBoxColumn chRack;
        private DataGridViewTextBoxColumn chSlot;
        private DataGridViewTextBoxColumn chVolume;
        private DataGridViewTextBoxColumn chWeight;
        private DataGridViewTextBoxColumn chType;
        private DataGridViewTextBoxColumn chItemMasterExtraField1;
        private DataGridViewTextBoxColumn chItemMasterExtraField2;
        private DataGridViewTextBoxColumn chGroupMethod;
        private DataGridViewTextBoxColumn chPartOrder;
        private DataGridViewTextBoxColumn chExceedsMaxCost;
        private TabControl tabDetails;
        private TabPage tabHistory;
        private TabPage tabLandedCosts;
        private TabPage tabDiscounts;
        private DataGridView dgvHistory;
        private DataGridViewTextBoxColumn dgvColDate;
        private DataGridViewTextBoxColumn dgvColUser;
        private DataGridViewTextBoxColumn dgvColAction;
        private DataGridViewTextBoxColumn dgvColStatus;
        private DataGridViewTextBoxColumn dgvColMessage;
        private LandedCostControl landedCostControl1;
        private DiscountControl discountControl1;
        private TextBox txtSubtotal;
        private TextBox txtShippingCost;
        private TextBox txtDiscount;
        private TextBox txtTotal;
        private Button btnPrintFax;
        private Button btnElectronic;
        private Button btnBrarerel;
        private Button btnVendorEDI;
        private Button btnSave;
        private Button btnSaveAndClose;
        private Button btnCancel;

        public PurchaseOrderControlRevised()
        {
            // The units of measure table holds one row per unit and line: the unit's name and the
            // line it is offered to, so the grid's unit list can be filtered by line.
            m_dtAllUnitsOfMeasure = new DataTable("UnitsOfMeasure");
            m_dtAllUnitsOfMeasure.Columns.Add("Unit", typeof(string));
            m_dtAllUnitsOfMeasure.Columns.Add("ID", typeof(int));
            m_ExcludedLayers = new ArrayList();
            m_ExcludedLayers.Add("Glass");
            InitializeComponent();
        }

        #region Properties

        public bool IsStock
        {
            get { return m_bIsStock; }
            set { m_bIsStock = value; }
        }

        public bool InternalRequisition
        {
            get { return m_bInternalRequisition; }
            set { m_bInternalRequisition = value; }
        }

        public bool SetPrintSecurity
        {
            get { return m_bSetPrintSecurity; }
            set { m_bSetPrintSecurity = value; }
        }

        public bool SetElectronicFileSecurity
        {
            get { return m_bSetElectronicFileSecurity; }
            set { m_bSetElectronicFileSecurity = value; }
        }

        public PurchaseOrder PurchaseOrder
        {
            get { return m_oPurchaseOrder; }
        }

        #endregion

        /// <summary>
        /// Sets the control up for one purchase order: an existing one (PurchaseOrderID not 0), or a
        /// new one built from the given part groups.
        /// </summary>
        public void Initialize(List<PurchasedPartsGroup> PurchasedPartsGroups, BaseDataAccess DataAccess, int PurchaseOrderID,
            string SelectedVendor, string SelectedLocation, bool IsReorder, int LockID, ArrayList InventoryItems,
            Icon Icon, clsApplicationObject AppObject)
        {
            m_InitialLoadInProgress = true;
            m_oDA = DataAccess;
            m_oAppObject = AppObject;
            m_oIcon = Icon;
            m_iLockID = LockID;
            m_UnlockOnClose = LockID != 0;
            m_sSelectedVendor = SelectedVendor ?? string.Empty;
            m_sSelectedLocation = SelectedLocation ?? string.Empty;
            bIsReorder = IsReorder;
            m_aInventoryItems = InventoryItems;
            m_ExistingPO = PurchaseOrderID != 0;
            SetUserSecurity();

            PopulatePOShipMethod();
            PopulateFreeOnBoard();
            PopulateCurrencies(m_ExistingPO);
            LoadCurrentPurchaseOrderFromDatabase(PurchaseOrderID, true);
            ACalnovioProgrammingPoints.Instance.AfterLoadPurchaseOrderFromDatabase(
                new AfterLoadPurchaseOrderFromDatabaseParams(m_oDA, m_oPurchaseOrder, m_oAppObject, m_ExistingPO));

            if (PurchasedPartsGroups != null && PurchasedPartsGroups.Count > 0)
            {
                // The order's type follows its parts; new lines are then merged into its groups.
                if (!m_ExistingPO)
                {
                    m_oPurchaseOrder.PurchaseOrderType = m_bIsStock ? PurchaseOrderType.Stock : PurchasedPartsGroups[0].Type;
                }
                AddPurchasedPartGroups(PurchasedPartsGroups, m_bIsStock ? PurchaseOrderType.Stock : PurchasedPartsGroups[0].Type);
            }
            else
            {
                PopulateBranchesList();
                PopulateVendorsCombo();
                PopulatePurchasedPartsGroupsToGrid();
            }

            SelectBranchAndVendorOfOrder();
            SetupUI();
            PopulateStatusCombo();
            LoadHistory();
            CalculateTotalPartCost();
            if (m_oDA.SchedulerConfiguration.LandedCosts)
            {
                landedCostControl1.Initialize(m_oDA, m_oAppObject, m_oPurchaseOrder, m_oIcon, null);
            }
            if (m_oDA.SchedulerConfiguration.VendorDiscounts)
            {
                discountControl1.Initialize(m_oDA, m_oAppObject, m_oPurchaseOrder, m_oIcon, null);
            }
            SetControlState();
            m_InitialLoadInProgress = false;

            // A new order with its ship-to and vendor already known takes the vendor's prices and
            // lead time at once.
            if (!m_ExistingPO && m_oPurchaseOrder.HasShipToLocation && m_oPurchaseOrder.HasVendor)
            {
                VendorChanged();
            }
            SetFlagIsDirty(!m_ExistingPO);
        }

        /// <summary>The user rights this control reads, taken from the signed-in user.</summary>
        private void SetUserSecurity()
        {
            m_bPOApprovalTiers = m_oDA.SchedulerConfiguration.EnablePOApprovalTiers;
            if (m_oAppObject == null)
            {
                return;
            }
            m_bSetPrintSecurity = m_bSetPrintSecurity || BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPPurchaseOrderPrint");
            m_bSetElectronicFileSecurity = m_bSetElectronicFileSecurity || BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPPurchaseOrderElectronicFile");
            m_bAllowVendorEDI = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchaseOrderVendorEDI");
            m_bReadOnly = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchaseOrderReadOnly");
            m_bPOApprovalSecurity = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchaseOrderApproval");
            m_CanExceedVendorMaxTotalCost = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchasingCanExceedVendorMaxTotalCost");
            m_bCanOverrideMinReorderQuantity = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchasingCanOverrideMinReorderQuantity");
            m_bOverrideFixedReorderQuantity = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchasingCanOverrideFixedReorderQuantity");
            m_bCannotExceedMaxOrderQuantity = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchasingCannotExceedMaxOrderQuantity");
        }

        /// <summary>
        /// Loads the order with this ID, or starts a new one for ID 0, and shows its header.
        /// </summary>
        public void LoadCurrentPurchaseOrderFromDatabase(int PurchaseOrderID, bool LoadEntireOrder)
        {
            PurchaseOrder oLoaded = PurchaseOrderID != 0 ? m_oDA.LoadPurchaseOrder(PurchaseOrderID, LoadEntireOrder) : null;
            if (oLoaded == null)
            {
                oLoaded = new PurchaseOrder();
                oLoaded.IsNew = true;
                oLoaded.Status = m_bPOApprovalTiers ? PurchasedPartStatusEnum.Pending : PurchasedPartStatusEnum.New;
                oLoaded.PurchaseDate = DateTime.Today;
                oLoaded.ExpectedDate = DateTime.Today;
                oLoaded.ShippingCost = double.MinValue;
                oLoaded.PurchaseOrderType = m_bIsStock ? PurchaseOrderType.Stock : PurchaseOrderType.Vendor;
                oLoaded.CreatedByUserID = m_oAppObject != null ? m_oAppObject.User.UserID : (Guid?)null;
                if (cboCurrencies.SelectedValue != null)
                {
                    oLoaded.CurrencyID = Convert.ToInt32(cboCurrencies.SelectedValue);
                    oLoaded.CurrencyName = cboCurrencies.Text;
                }
            }
            m_oPurchaseOrder = oLoaded;
            m_PurchaseOrderOriginalStatus = m_oPurchaseOrder.Status;
            m_oOriginalStatus = m_oPurchaseOrder.Status;
            m_iOriginalVendorShipmentID = m_oPurchaseOrder.VendorShipmentID;
            m_alVariance = null;

            bool wasLoading = m_InitialLoadInProgress;
            m_InitialLoadInProgress = true;
            PopulatePurchaseOrderLabel();
            if (m_oPurchaseOrder.ExpectedDate >= dtpExpectedDate.MinDate && m_oPurchaseOrder.ExpectedDate <= dtpExpectedDate.MaxDate)
            {
                dtpExpectedDate.Value = m_oPurchaseOrder.ExpectedDate;
            }
            comboPOShipMethod.Text = m_oPurchaseOrder.ShippingMethod;
            foreach (FreeOnBoard oFOB in comboFOB.Items)
            {
                if (oFOB.FOBID == m_oPurchaseOrder.FreeOnBoardID)
                {
                    comboFOB.SelectedItem = oFOB;
                }
            }
            txtShippingCost.Text = m_oPurchaseOrder.ShippingCost == double.MinValue ? string.Empty : m_oPurchaseOrder.ShippingCost.ToString("0.00");
            txtVendorShipment.Text = m_oPurchaseOrder.VendorShipmentName;
            txtVendorInvoice.Text = m_oPurchaseOrder.VendorInvoiceNumber;
            txtComment.Text = m_oPurchaseOrder.Comment;
            chkSent.Checked = m_oPurchaseOrder.IsSent.HasValue && m_oPurchaseOrder.IsSent.Value;
            chkConfirmed.Checked = m_oPurchaseOrder.Confirmed;
            chkOutstanding.Checked = m_oPurchaseOrder.IsOutstanding;
            dtpVendorHoldDate.Checked = m_oPurchaseOrder.HoldDate != DateTime.MinValue;
            if (dtpVendorHoldDate.Checked)
            {
                dtpVendorHoldDate.Value = m_oPurchaseOrder.HoldDate;
            }
            chkPOApproval.Checked = m_oPurchaseOrder.ApprovalUserID.HasValue;
            chkReceptionsAccepted.Checked = m_oPurchaseOrder.AcceptedReceptionsUserID.HasValue;
            if (m_oPurchaseOrder.CurrencyID != 0 && cboCurrencies.DataSource != null)
            {
                cboCurrencies.SelectedValue = m_oPurchaseOrder.CurrencyID;
            }
            m_InitialLoadInProgress = wasLoading;
        }

        /// <summary>Selects in the branch and vendor lists the ship-to and vendor the order holds.</summary>
        private void SelectBranchAndVendorOfOrder()
        {
            foreach (POBranch branch in cboBranches.Items)
            {
                if ((m_oPurchaseOrder.ShippingAddressID != 0 && branch.BranchID == m_oPurchaseOrder.ShippingAddressID)
                    || (m_oPurchaseOrder.ShippingAddressID == 0 && branch.Name == m_sSelectedLocation))
                {
                    cboBranches.SelectedItem = branch;
                    break;
                }
            }
            if (cboBranches.SelectedItem != null)
            {
                m_oPurchaseOrder.ShippingAddressID = ((POBranch)cboBranches.SelectedItem).BranchID;
                m_sSelectedLocation = ((POBranch)cboBranches.SelectedItem).Name;
            }
            foreach (POVendor vendor in cboVendors.Items)
            {
                if ((m_oPurchaseOrder.VendorID != 0 && vendor.VendorID == m_oPurchaseOrder.VendorID)
                    || (m_oPurchaseOrder.VendorID == 0 && vendor.Name == m_sSelectedVendor))
                {
                    cboVendors.SelectedItem = vendor;
                    break;
                }
            }
            SetFieldsFromSelectedVendor();
            btnChooseVendorShipment.Enabled = cboVendors.SelectedItem != null;
        }

        public bool HasVendors()
        {
            return cboVendors.Items.Count > 0;
        }

        public bool HasBranches()
        {
            return cboBranches.Items.Count > 0;
        }

        /// <summary>
        /// Hiding Cancel moves Save into the freed slot by copying Cancel's Left, so this must run
        /// after layout has placed btnCancel.
        /// </summary>
        public void HideCancelButton()
        {
            btnCancel.Visible = false;
            btnSave.Left = btnCancel.Left;
        }

        /// <summary>Shows the columns, tabs and totals that the configuration turns on.</summary>
        private void SetupUI()
        {
            SchedulerConfiguration config = m_oDA.SchedulerConfiguration;
            chLandedCost.Visible = config.LandedCosts;
            chNetCost.Visible = config.VendorDiscounts;
            txtShippingCost.ReadOnly = config.LandedCosts;
            txtDiscount.Visible = config.VendorDiscounts;
            chkOutstanding.Visible = config.PurchaseOrderOutstandingFlag;
            dtpVendorHoldDate.Visible = config.ShowPurchaseOrderHoldDate;
            chkPOApproval.Visible = m_bPOApprovalTiers;
            chkReceptionsAccepted.Visible = config.EnablePurchaseOrderReceivingThresholds && m_oPurchaseOrder.AwaitingAcceptance.HasValue;
            cboCurrencies.Enabled = config.UseMultipleCurrencies;
            if (!config.LandedCosts && tabDetails.TabPages.Contains(tabLandedCosts))
            {
                tabDetails.TabPages.Remove(tabLandedCosts);
            }
            if (!config.VendorDiscounts && tabDetails.TabPages.Contains(tabDiscounts))
            {
                tabDetails.TabPages.Remove(tabDiscounts);
            }
            txtDiscount.Text = Convert.ToDouble(m_oPurchaseOrder.TotalDiscount).ToString("$0.00");
        }

        /// <summary>Enables what the order's status, the user's rights and the selections allow.</summary>
        private void SetControlState()
        {
            bool bOpen = m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Closed
                && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Cancel
                && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Canceled;
            bool bChosen = cboVendors.SelectedItem != null && cboBranches.SelectedItem != null;
            m_bAddButtonCanBeEnabled = bOpen && bChosen && !m_bReadOnly;
            tlbAdd.Enabled = mnuAdd.Enabled = m_bAddButtonCanBeEnabled;
            cboVendors.Enabled = cboBranches.Enabled = bOpen && !m_bReadOnly;
            btnElectronic.Enabled = m_bSetElectronicFileSecurity && m_oPurchaseOrder.PurchaseOrderID != 0;
            SetVendorIntegrationFlag();
            btnVendorEDI.Enabled = m_VendorHasIntegrationInfo && m_bAllowVendorEDI && !m_bIsPODirty;
            UpdateUIForSelectedPart();
            SetReadOnlyControls();
            SetReadOnlyPOApprovalControls();
        }

        /// <summary>A user with read-only rights sees the order but cannot change or save it.</summary>
        private void SetReadOnlyControls()
        {
            if (!m_bReadOnly)
            {
                return;
            }
            dgvParts.ReadOnly = true;
            DisableControlsForMissingVendor();
            cboBranches.Enabled = false;
            cboCurrencies.Enabled = false;
            comboFOB.Enabled = false;
            comboPOShipMethod.Enabled = false;
            dtpExpectedDate.Enabled = false;
            txtShippingCost.ReadOnly = true;
            txtComment.ReadOnly = true;
        }

        /// <summary>
        /// Once an order is approved, only a user with approval rights may withdraw the approval;
        /// the approval box tells who approved it.
        /// </summary>
        private void SetReadOnlyPOApprovalControls()
        {
            if (!m_bPOApprovalTiers)
            {
                return;
            }
            chkPOApproval.Enabled = m_bPOApprovalSecurity && !m_bReadOnly;
            if (chkPOApproval.Checked && !string.IsNullOrEmpty(m_oPurchaseOrder.ApprovalUsername))
            {
                toolTip1.SetToolTip(chkPOApproval, ZALDETIA.SchedulerNET.Properties.Resources.Strings.POApprovalTooltip + m_oPurchaseOrder.ApprovalUsername
                    + (m_oPurchaseOrder.ApprovalDate.HasValue ? " (" + m_oPurchaseOrder.ApprovalDate.Value.ToString("MM/dd/yyyy") + ")." : "."));
            }
            else
            {
                toolTip1.SetToolTip(chkPOApproval, string.Empty);
            }
        }

        /// <summary>Whether the order's vendor takes purchase orders as an integration file.</summary>
        private void SetVendorIntegrationFlag()
        {
            m_VendorHasIntegrationInfo = m_oPurchaseOrder != null && m_oPurchaseOrder.VendorID != 0
                && m_oDA.GetVendorIntegration(m_oPurchaseOrder.VendorID) != null;
        }

        /// <summary>Moves the expected date to the purchase date plus the slowest line's lead time.</summary>
        private void GetLeadTime()
        {
            DateTime expected = PurchasingClassLibrary.GetExpectedDateForPurchaseOrder(m_oPurchaseOrder, m_oDA);
            if (expected >= dtpExpectedDate.MinDate && expected <= dtpExpectedDate.MaxDate)
            {
                dtpExpectedDate.Value = expected;
            }
        }

        /// <summary>
        /// Gives each line the vendor's part number, description and price at the ship-to
        /// location, once per line and vendor; after a deliberate vendor change the order's landed
        /// costs and discounts are rebuilt from the new vendor's templates.
        /// </summary>
        private void PopulatePurchasedPartsGroupsFromVendorPartLocations()
        {
            foreach (PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                if (ppg.ToBeDeleted || m_alPartsWithVendorDescAndCost.Contains(ppg))
                {
                    continue;
                }
                VendorPart match = m_oDA.GetVendorPartLocation(ppg.ItemMasterID, m_oPurchaseOrder.ShippingAddressID, m_oPurchaseOrder.VendorID);
                if (match != null)
                {
                    ppg.VendorPartNumber = match.VendorPartNumber;
                    ppg.VendorDescription = match.VendorPartDescription;
                    ppg.Description = GetDescription(ppg, match.VendorPartDescription, true);
                    PurchasingClassLibrary.SetPurchasedPartsGroupBaseCostFromVendorPartLocation(ppg, match, ppg.Type == PurchaseOrderType.Stock);
                }
                m_alPartsWithVendorDescAndCost.Add(ppg);
            }
            if (m_bRunRefreshPpgAtNextPopulate)
            {
                if (m_oDA.SchedulerConfiguration.LandedCosts)
                {
                    m_oPurchaseOrder.LandedCosts = PurchasingClassLibrary.CreateDefaultLandedCosts(m_oPurchaseOrder.VendorID, m_oPurchaseOrder, m_oDA);
                    landedCostControl1.RefreshGrid();
                }
                if (m_oDA.SchedulerConfiguration.VendorDiscounts)
                {
                    m_oPurchaseOrder.Discounts = PurchasingClassLibrary.CreateDefaultDiscounts(m_oPurchaseOrder.VendorID, m_oPurchaseOrder, m_oDA);
                    discountControl1.RefreshGrid();
                }
                m_bRunRefreshPpgAtNextPopulate = false;
            }
        }

        /// <summary>
        /// A new stock line with no quantity yet is ordered at the item's minimum reorder quantity
        /// at the ship-to location, in purchase units, and at least one.
        /// </summary>
        private void SetDefaultOrderQuantity(PurchasedPartsGroup Ppg, string SelectedLocation)
        {
            if (Ppg.Quantity > 0 || string.IsNullOrEmpty(SelectedLocation) || m_oPurchaseOrder.ShippingAddressID == 0)
            {
                return;
            }
            double quantity = 1;
            ItemLocation location = m_oDA.GetItemLocationWithParentBranch(Ppg.ItemMasterID, m_oPurchaseOrder.ShippingAddressID);
            if (location != null && location.MinimumReorderQuantity > 0)
            {
                double factor = Ppg.ConversionFactor > 0 ? Ppg.ConversionFactor : 1;
                quantity = Math.Ceiling(location.MinimumReorderQuantity / factor);
            }
            Ppg.Quantity = quantity;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Layout

        private static DataGridViewTextBoxColumn Column(string name, string header, int width)
        {
            DataGridViewTextBoxColumn column = new DataGridViewTextBoxColumn();
            column.Name = name;
            column.HeaderText = header;
            column.Width = width;
            return column;
        }

        private static Label Caption(Control parent, string text, int left, int top)
        {
            Label label = new Label();
            label.Text = text;
            label.AutoSize = true;
            label.Location = new Point(left, top + 3);
            parent.Controls.Add(label);
            return label;
        }

        private static T Place<T>(Control parent, T control, int left, int top, int width) where T : Control
        {
            control.Location = new Point(left, top);
            control.Width = width;
            parent.Controls.Add(control);
            return control;
        }

        private void InitializeComponent()
        {
            this.components = new Container();
            this.toolTip1 = new ToolTip(this.components);
            this.errorProvider1 = new ErrorProvider(this.components);
            this.SaveDialog = new SaveFileDialog();
            this.SuspendLayout();

            // Header: the order, its vendor, ship-to and terms.
            Panel pnlHeader = new Panel();
            pnlHeader.Dock = DockStyle.Top;
            pnlHeader.Height = 150;
            Caption(pnlHeader, "PO #:", 8, 8);
            this.txtPurchaseOrderNumber = Place(pnlHeader, new TextBox(), 90, 8, 110);
            this.txtPurchaseOrderNumber.ReadOnly = true;
            Caption(pnlHeader, "Status:", 8, 36);
            this.comboStatus = Place(pnlHeader, new ComboBox(), 90, 36, 150);
            this.comboStatus.DropDownStyle = ComboBoxStyle.DropDownList;
            Caption(pnlHeader, "Ship To:", 8, 64);
            this.cboBranches = Place(pnlHeader, new ComboBox(), 90, 64, 220);
            this.cboBranches.DropDownStyle = ComboBoxStyle.DropDownList;
            Caption(pnlHeader, "Vendor:", 8, 92);
            this.cboVendors = Place(pnlHeader, new ComboBox(), 90, 92, 220);
            this.cboVendors.DropDownStyle = ComboBoxStyle.DropDownList;
            Caption(pnlHeader, "Shipment:", 8, 120);
            this.txtVendorShipment = Place(pnlHeader, new TextBox(), 90, 120, 190);
            this.btnChooseVendorShipment = Place(pnlHeader, new Button(), 284, 119, 26);
            this.btnChooseVendorShipment.Text = "...";
            Caption(pnlHeader, "Expected:", 330, 8);
            this.dtpExpectedDate = Place(pnlHeader, new DateTimePicker(), 420, 8, 130);
            this.dtpExpectedDate.Format = DateTimePickerFormat.Short;
            Caption(pnlHeader, "Ship Method:", 330, 36);
            this.comboPOShipMethod = Place(pnlHeader, new ComboBox(), 420, 36, 130);
            Caption(pnlHeader, "FOB:", 330, 64);
            this.comboFOB = Place(pnlHeader, new ComboBox(), 420, 64, 130);
            this.comboFOB.DropDownStyle = ComboBoxStyle.DropDownList;
            Caption(pnlHeader, "Currency:", 330, 92);
            this.cboCurrencies = Place(pnlHeader, new ComboBox(), 420, 92, 130);
            this.cboCurrencies.DropDownStyle = ComboBoxStyle.DropDownList;
            Caption(pnlHeader, "Invoice #:", 330, 120);
            this.txtVendorInvoice = Place(pnlHeader, new TextBox(), 420, 120, 130);
            Caption(pnlHeader, "Comment:", 570, 8);
            this.txtComment = Place(pnlHeader, new TextBox(), 640, 8, 250);
            this.txtComment.Multiline = true;
            this.txtComment.Height = 48;
            Caption(pnlHeader, "Hold Until:", 570, 64);
            this.dtpVendorHoldDate = Place(pnlHeader, new DateTimePicker(), 640, 64, 130);
            this.dtpVendorHoldDate.Format = DateTimePickerFormat.Short;
            this.dtpVendorHoldDate.ShowCheckBox = true;
            this.chkSent = Place(pnlHeader, new CheckBox(), 570, 92, 80);
            this.chkSent.Text = "Sent";
            this.chkConfirmed = Place(pnlHeader, new CheckBox(), 650, 92, 90);
            this.chkConfirmed.Text = "Confirmed";
            this.chkOutstanding = Place(pnlHeader, new CheckBox(), 740, 92, 100);
            this.chkOutstanding.Text = "Outstanding";
            this.chkPOApproval = Place(pnlHeader, new CheckBox(), 570, 120, 90);
            this.chkPOApproval.Text = "Approved";
            this.chkReceptionsAccepted = Place(pnlHeader, new CheckBox(), 660, 120, 170);
            this.chkReceptionsAccepted.Text = "Receptions Accepted";

            // Parts: toolbar, context menu and grid.
            this.tlbAdd = new ToolStripButton("Add");
            this.tlbUpdate = new ToolStripButton("Edit");
            this.tlbRemove = new ToolStripButton("Remove");
            this.tlbCancel = new ToolStripButton("Cancel");
            this.tlbEditVariance = new ToolStripButton("Variance");
            this.tlbRefresh = new ToolStripButton("Refresh");
            this.tlbMoveUp = new ToolStripButton("Move Up");
            this.tlbMoveDown = new ToolStripButton("Move Down");
            this.tlbParts = new ToolStrip(new ToolStripItem[] { tlbAdd, tlbUpdate, tlbRemove, tlbCancel, tlbEditVariance, tlbRefresh, tlbMoveUp, tlbMoveDown });
            this.tlbParts.Dock = DockStyle.Top;
            this.mnuAdd = new ToolStripMenuItem("Add");
            this.mnuEdit = new ToolStripMenuItem("Edit");
            this.mnuDelete = new ToolStripMenuItem("Remove");
            this.mnuCancel = new ToolStripMenuItem("Cancel");
            this.mnuEditVariance = new ToolStripMenuItem("Edit Variance");
            this.cmsParts = new ContextMenuStrip(this.components);
            this.cmsParts.Items.AddRange(new ToolStripItem[] { mnuAdd, mnuEdit, mnuDelete, mnuCancel, mnuEditVariance });

            this.chLineNumber = Column("chLineNumber", "Line", 45);
            this.chPartNumber = Column("chPartNumber", "Part #", 100);
            this.chVendorPartNumber = Column("chVendorPartNumber", "Vendor Part #", 100);
            this.chDescription = Column("chDescription", "Description", 180);
            this.chAccountCode = Column("chAccountCode", "GL Account", 80);
            this.chQuantity = Column("chQuantity", "Qty Ord.", 60);
            this.chPurchaseUOM = new DataGridViewComboBoxColumn();
            this.chPurchaseUOM.Name = "chPurchaseUOM";
            this.chPurchaseUOM.HeaderText = "UoM";
            this.chPurchaseUOM.Width = 60;
            this.chPurchaseUOM.DisplayMember = "Unit";
            this.chPurchaseUOM.ValueMember = "Unit";
            this.chCost = Column("chCost", "Cost", 70);
            this.chNetCost = Column("chNetCost", "Net Cost", 70);
            this.chExtendedCost = Column("chExtendedCost", "Ext. Cost", 75);
            this.chLandedCost = Column("chLandedCost", "Landed Cost", 75);
            this.chReceivedQty = Column("chReceivedQty", "Qty Rcv.", 60);
            this.chReceivedUOM = Column("chReceivedUOM", "Rcv. UoM", 60);
            this.chStatus = Column("chStatus", "Status", 80);
            this.chExpectedReceiveDate = Column("chExpectedReceiveDate", "Expected", 80);
            this.chPromisedDate = Column("chPromisedDate", "Promised", 80);
            this.chActualReceiveDate = Column("chActualReceiveDate", "Received", 80);
            this.chWONumber = Column("chWONumber", "WO #", 70);
            this.chSONumber = Column("chSONumber", "SO #", 70);
            this.chSalesOrderLine = Column("chSalesOrderLine", "SO Line", 55);
            this.chSequence = Column("chSequence", "Sequence", 70);
            this.chComment = Column("chComment", "Comment", 120);
            this.chRack = Column("chRack", "Rack", 50);
            this.chSlot = Column("chSlot", "Slot", 50);
            this.chVolume = Column("chVolume", "Volume", 55);
            this.chWeight = Column("chWeight", "Weight", 55);
            this.chType = Column("chType", "Type", 45);
            this.chItemMasterExtraField1 = Column("chItemMasterExtraField1", "Extra 1", 70);
            this.chItemMasterExtraField2 = Column("chItemMasterExtraField2", "Extra 2", 70);
            this.chGroupMethod = Column("chGroupMethod", "Grouping", 70);
            this.chPartOrder = Column("chPartOrder", "Order", 40);
            this.chExceedsMaxCost = Column("chExceedsMaxCost", "Exceeds Max Cost", 40);
            this.dgvParts = new DataGridView();
            this.dgvParts.Dock = DockStyle.Fill;
            this.dgvParts.AllowUserToAddRows = false;
            this.dgvParts.AllowUserToDeleteRows = false;
            this.dgvParts.RowHeadersVisible = false;
            this.dgvParts.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.dgvParts.ContextMenuStrip = this.cmsParts;
            this.dgvParts.Columns.AddRange(new DataGridViewColumn[] {
                chLineNumber, chPartNumber, chVendorPartNumber, chDescription, chAccountCode, chQuantity, chPurchaseUOM,
                chCost, chNetCost, chExtendedCost, chLandedCost, chReceivedQty, chReceivedUOM, chStatus, chExpectedReceiveDate,
                chPromisedDate, chActualReceiveDate, chWONumber, chSONumber, chSalesOrderLine, chSequence, chComment, chRack,
                chSlot, chVolume, chWeight, chType, chItemMasterExtraField1, chItemMasterExtraField2, chGroupMethod,
                chPartOrder, chExceedsMaxCost });

            // Details: history, landed costs and discounts.
            this.dgvColDate = Column("dgvColDate", "Date", 130);
            this.dgvColUser = Column("dgvColUser", "User", 110);
            this.dgvColAction = Column("dgvColAction", "Action", 100);
            this.dgvColStatus = Column("dgvColStatus", "Status", 90);
            this.dgvColMessage = Column("dgvColMessage", "Message", 300);
            this.dgvHistory = new DataGridView();
            this.dgvHistory.Dock = DockStyle.Fill;
            this.dgvHistory.ReadOnly = true;
            this.dgvHistory.AllowUserToAddRows = false;
            this.dgvHistory.RowHeadersVisible = false;
            this.dgvHistory.Columns.AddRange(new DataGridViewColumn[] { dgvColDate, dgvColUser, dgvColAction, dgvColStatus, dgvColMessage });
            this.landedCostControl1 = new LandedCostControl();
            this.landedCostControl1.Dock = DockStyle.Fill;
            this.discountControl1 = new DiscountControl();
            this.discountControl1.Dock = DockStyle.Fill;
            this.tabHistory = new TabPage("History");
            this.tabHistory.Controls.Add(this.dgvHistory);
            this.tabLandedCosts = new TabPage("Landed Costs");
            this.tabLandedCosts.Controls.Add(this.landedCostControl1);
            this.tabDiscounts = new TabPage("Discounts");
            this.tabDiscounts.Controls.Add(this.discountControl1);
            this.tabDetails = new TabControl();
            this.tabDetails.Dock = DockStyle.Fill;
            this.tabDetails.TabPages.AddRange(new TabPage[] { tabHistory, tabLandedCosts, tabDiscounts });

            SplitContainer splitParts = new SplitContainer();
            splitParts.Dock = DockStyle.Fill;
            splitParts.Orientation = Orientation.Horizontal;
            splitParts.Panel1.Controls.Add(this.dgvParts);
            splitParts.Panel1.Controls.Add(this.tlbParts);
            splitParts.Panel2.Controls.Add(this.tabDetails);

            // Footer: totals and the order's actions.
            Panel pnlFooter = new Panel();
            pnlFooter.Dock = DockStyle.Bottom;
            pnlFooter.Height = 64;
            Caption(pnlFooter, "Subtotal:", 8, 6);
            this.txtSubtotal = Place(pnlFooter, new TextBox(), 70, 6, 90);
            this.txtSubtotal.ReadOnly = true;
            Caption(pnlFooter, "Shipping:", 170, 6);
            this.txtShippingCost = Place(pnlFooter, new TextBox(), 232, 6, 80);
            Caption(pnlFooter, "Discount:", 322, 6);
            this.txtDiscount = Place(pnlFooter, new TextBox(), 384, 6, 80);
            this.txtDiscount.ReadOnly = true;
            Caption(pnlFooter, "Total:", 474, 6);
            this.txtTotal = Place(pnlFooter, new TextBox(), 516, 6, 100);
            this.txtTotal.ReadOnly = true;
            this.btnPrintFax = Place(pnlFooter, new Button(), 8, 34, 90);
            this.btnPrintFax.Text = "Print/Fax";
            this.btnElectronic = Place(pnlFooter, new Button(), 104, 34, 90);
            this.btnElectronic.Text = "Electronic";
            this.btnBrarerel = Place(pnlFooter, new Button(), 200, 34, 90);
            this.btnBrarerel.Text = "DXF File";
            this.btnVendorEDI = Place(pnlFooter, new Button(), 296, 34, 90);
            this.btnVendorEDI.Text = "Vendor EDI";
            this.btnSaveAndClose = Place(pnlFooter, new Button(), 640, 34, 100);
            this.btnSaveAndClose.Text = "Save && Close";
            this.btnSave = Place(pnlFooter, new Button(), 746, 34, 80);
            this.btnSave.Text = "Save";
            this.btnCancel = Place(pnlFooter, new Button(), 832, 34, 80);
            this.btnCancel.Text = "Close";

            this.Controls.Add(splitParts);
            this.Controls.Add(pnlFooter);
            this.Controls.Add(pnlHeader);
            this.Name = "PurchaseOrderControlRevised";
            this.Size = new Size(920, 620);

            this.Load += new EventHandler(this.PurchaseOrderControl_Load);
            this.cboBranches.SelectedIndexChanged += new EventHandler(this.cboBranches_SelectedIndexChanged);
            this.cboVendors.SelectedIndexChanged += new EventHandler(this.cboVendors_SelectedIndexChanged);
            this.cboCurrencies.SelectedIndexChanged += new EventHandler(this.cboCurrencies_SelectedIndexChanged);
            this.comboStatus.SelectedIndexChanged += new EventHandler(this.comboStatus_SelectedIndexChanged);
            this.comboFOB.SelectedIndexChanged += new EventHandler(this.comboFOB_SelectedIndexChanged);
            this.comboPOShipMethod.SelectedIndexChanged += new EventHandler(this.comboPOShipMethod_SelectedIndexChanged);
            this.dtpExpectedDate.ValueChanged += new EventHandler(this.dtpExpectedDate_ValueChanged);
            this.dtpVendorHoldDate.ValueChanged += new EventHandler(this.dtpVendorHoldDate_ValueChanged);
            this.txtShippingCost.TextChanged += new EventHandler(this.txtShippingCost_TextChanged);
            this.txtVendorInvoice.TextChanged += new EventHandler(this.txtVendorInvoice_TextChanged);
            this.txtComment.TextChanged += new EventHandler(this.txtComment_TextChanged);
            this.txtVendorShipment.TextChanged += new EventHandler(this.txtVendorShipment_TextChanged);
            this.txtVendorShipment.Leave += new EventHandler(this.txtVendorShipment_Leave);
            this.btnChooseVendorShipment.Click += new EventHandler(this.btnChooseVendorShipment_Click);
            this.chkSent.CheckedChanged += new EventHandler(this.chkSent_CheckedChanged);
            this.chkConfirmed.CheckedChanged += new EventHandler(this.chkConfirmed_CheckedChanged);
            this.chkOutstanding.CheckedChanged += new EventHandler(this.chkOutstanding_CheckedChanged);
            this.chkPOApproval.CheckedChanged += new EventHandler(this.chkPOApproval_CheckedChanged);
            this.chkReceptionsAccepted.CheckedChanged += new EventHandler(this.chkReceptionsAccepted_CheckedChanged);
            this.tlbAdd.Click += new EventHandler(this.tlbAdd_Click);
            this.tlbUpdate.Click += new EventHandler(this.tlbUpdate_Click);
            this.tlbRemove.Click += new EventHandler(this.tlbRemove_Click);
            this.tlbCancel.Click += new EventHandler(this.tlbCancel_Click);
            this.tlbEditVariance.Click += new EventHandler(this.tlbEditVariance_Click);
            this.tlbRefresh.Click += new EventHandler(this.tlbRefresh_Click);
            this.tlbMoveUp.Click += new EventHandler(this.tlbMoveUp_Click);
            this.tlbMoveDown.Click += new EventHandler(this.tlbMoveDown_Click);
            this.mnuAdd.Click += new EventHandler(this.tlbAdd_Click);
            this.mnuEdit.Click += new EventHandler(this.tlbUpdate_Click);
            this.mnuDelete.Click += new EventHandler(this.tlbRemove_Click);
            this.mnuCancel.Click += new EventHandler(this.mnuCancel_Click);
            this.mnuEditVariance.Click += new EventHandler(this.mnuEditVariance_Click);
            this.dgvParts.SelectionChanged += new EventHandler(this.dgvParts_SelectionChanged);
            this.dgvParts.CellDoubleClick += new DataGridViewCellEventHandler(this.dgvParts_CellDoubleClick);
            this.dgvParts.CellMouseDown += new DataGridViewCellMouseEventHandler(this.dgvParts_CellMouseDown);
            this.dgvParts.CellBeginEdit += new DataGridViewCellCancelEventHandler(this.dgvParts_CellBeginEdit);
            this.dgvParts.CellEndEdit += new DataGridViewCellEventHandler(this.dgvParts_CellEndEdit);
            this.dgvParts.CellClick += new DataGridViewCellEventHandler(this.dgvParts_CellClick);
            this.dgvParts.CellFormatting += new DataGridViewCellFormattingEventHandler(this.dgvParts_CellFormatting);
            this.dgvParts.CellValueChanged += new DataGridViewCellEventHandler(this.dgvParts_CellValueChanged);
            this.dgvParts.SortCompare += new DataGridViewSortCompareEventHandler(this.dgvParts_SortCompare);
            this.landedCostControl1.LandedCostEdited += new LandedCostControl.LandedCostEditedHandler(this.LandedCostEdited);
            this.discountControl1.DiscountEdited += new DiscountControl.DiscountEditedHandler(this.DiscountEdited);
            this.btnPrintFax.Click += new EventHandler(this.btnPrintFax_Click);
            this.btnElectronic.Click += new EventHandler(this.btnElectronic_Click);
            this.btnBrarerel.Click += new EventHandler(this.btnBrarerel_Click);
            this.btnVendorEDI.Click += new EventHandler(this.btnVendorEDI_Click);
            this.btnSave.Click += new EventHandler(this.btnSave_Click);
            this.btnSaveAndClose.Click += new EventHandler(this.btnSaveAndClose_Click);
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            this.ResumeLayout(false);
        }

        #endregion
    }

    /// <summary>
    /// Reads and finds enum values by their Description attribute, the text the purchase order
    /// screens show; a value without one is shown by its name.
    /// </summary>
    public static class EnumDescriptionAttribute
    {
        public static string ToDescriptionString(Enum val)
        {
            System.Reflection.FieldInfo field = val.GetType().GetField(val.ToString());
            DescriptionAttribute[] attributes = field == null ? new DescriptionAttribute[0]
                : (DescriptionAttribute[])field.GetCustomAttributes(typeof(DescriptionAttribute), false);
            return attributes.Length > 0 ? attributes[0].Description : val.ToString();
        }

        public static T GetValueFromDescription<T>(string description)
        {
            foreach (Enum value in Enum.GetValues(typeof(T)))
            {
                if (ToDescriptionString(value) == description)
                {
                    return (T)(object)value;
                }
            }
            return (T)Enum.Parse(typeof(T), description);
        }
    }
}
