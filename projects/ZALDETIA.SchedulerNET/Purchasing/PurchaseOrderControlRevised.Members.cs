// The purchase order editor's other half: the seven PurchaseOrderControlRevised pieces hold only methods; no given file
// holds the control's fields, constructor, events or the members FormEditPurchaseOrder and the pieces call.
// Written from those calls, in the style of the older PurchaseOrderControl.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Raised when the user asks to add a line: the form hosting the editor opens the part search for the order's
    /// vendor and branch and hands the chosen lines back through AddPurchasedPartGroups.
    /// </summary>
    public delegate void AddPurchasedPartHandler(string SelectedVendor, string SelectedLocation, bool isStock, int VendorID, List<POVendor> AvailableVendors);

    public partial class PurchaseOrderControlRevised
    {
        public event AddPurchasedPartHandler AddPurchasedPart;

        private PurchaseOrder m_oPurchaseOrder;
        private BaseDataAccess m_oDA;
        private clsApplicationObject m_oAppObject;
        private Icon m_oIcon;
        private ArrayList m_ExcludedLayers;
        private ArrayList m_aInventoryItems;
        private List<POVariance> m_alVariance;
        private List<PurchasedPartsGroup> m_alPartsWithDescription = new List<PurchasedPartsGroup>();
        private List<PurchasedPartsGroup> m_alPartsWithVendorDescAndCost = new List<PurchasedPartsGroup>();
        private List<POVendor> m_oAvailableVendors;
        private List<int> m_lPartsHiddenColumnIndices = new List<int>();
        private List<UnitOfMeasureInfo> m_lUnitsOfMeasure = new List<UnitOfMeasureInfo>();
        private int[,] m_oPartsEditableFieldIndices = new int[0, 0];
        private DataTable m_oVarianceReasons;
        private DataTable m_dtAllUnitsOfMeasure;
        private BindingSource m_blFiltered = new BindingSource();
        private BindingSource m_blUnfiltered = new BindingSource();
        private string m_sSelectedVendor = string.Empty;
        private string m_sSelectedLocation = string.Empty;
        private string m_sPartsCellCurrentValue;
        private PurchasedPartStatusEnum m_PurchaseOrderOriginalStatus;
        private PurchasedPartStatusEnum m_oOriginalStatus;
        private PurchasedPartStatusEnum _previousPoStatus;
        private bool _currentlyCancelingPPG;
        private int m_iLockID;
        private int m_iOriginalVendorShipmentID;
        private int m_iPOFaxEmailMethod;
        private int m_iTempPPGID = -1;
        private bool bIsReorder;
        private bool m_bIsStock;
        private bool m_bInternalRequisition;
        private bool m_bSetPrintSecurity;
        private bool m_bSetElectronicFileSecurity;
        private bool m_bIsPODirty;
        private bool m_UpdatingDataGrid;
        private bool m_ManualEditHasStarted;
        private bool m_InitialLoadInProgress;
        private bool m_ExistingPO;
        private bool m_UnlockOnClose;
        private bool m_bNotSilentSave;
        private bool m_bSkipGridRepopulation;
        private bool m_bRunRefreshPpgAtNextPopulate;
        private bool m_bChangingPOStatusInCode;
        private bool m_bPOWasManuallySetToClosed;
        private bool m_bUnapprovedStatusFlag = true;
        private bool m_bAddButtonCanBeEnabled;
        private bool m_bCreateItemRelationToVendor;
        private bool m_bCheckForObsoleteParts;
        private bool m_bAllowVendorEDI;
        private bool m_VendorHasIntegrationInfo;
        private bool m_bPOApprovalTiers;
        private bool m_bPOApprovalSecurity;
        private bool m_ExceedsVendorMaxTotalCost;
        private bool m_CanExceedVendorMaxTotalCost;
        internal bool m_bCanOverrideMinReorderQuantity;
        internal bool m_bOverrideFixedReorderQuantity;
        internal bool m_bCannotExceedMaxOrderQuantity;

        public PurchaseOrderControlRevised()
        {
            // The glass layer is left out of exported drawings (FindLayerVisible), as in the older PurchaseOrderControl.
            m_ExcludedLayers = new ArrayList();
            m_ExcludedLayers.Add("Glass");
            // The purchase units of every line (GetUnitsOfMeasure fills it): the unit's name and the line's ID, which the
            // purchase unit column's lists filter on.
            m_dtAllUnitsOfMeasure = new DataTable();
            m_dtAllUnitsOfMeasure.Columns.Add("Unit", typeof(string));
            m_dtAllUnitsOfMeasure.Columns.Add("ID", typeof(int));
            InitializeComponent();
        }

        #region Properties

        public PurchaseOrder PurchaseOrder
        {
            get { return m_oPurchaseOrder; }
        }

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

        #endregion

        /// <summary>
        /// Sets the editor going on one order: an existing order (ID other than 0) is loaded from the database, a new
        /// one starts from the lines handed in, for the vendor and branch chosen by the caller.
        /// </summary>
        public void Initialize(List<PurchasedPartsGroup> PurchasedPartsGroups, BaseDataAccess DataAccess, int PurchaseOrderID,
            string SelectedVendor, string SelectedLocation, bool IsReorder, int LockID, ArrayList InventoryItems, Icon Icon,
            clsApplicationObject AppObject)
        {
            m_InitialLoadInProgress = true;
            m_oDA = DataAccess;
            m_oAppObject = AppObject;
            m_oIcon = Icon;
            m_sSelectedVendor = SelectedVendor ?? string.Empty;
            m_sSelectedLocation = SelectedLocation ?? string.Empty;
            bIsReorder = IsReorder;
            m_iLockID = LockID;
            m_aInventoryItems = InventoryItems;
            m_bCreateItemRelationToVendor = InventoryItems != null;
            m_ExistingPO = PurchaseOrderID != 0;
            SetUserSecurity();

            if (m_ExistingPO)
            {
                LoadCurrentPurchaseOrderFromDatabase(PurchaseOrderID, true);
            }
            else
            {
                m_oPurchaseOrder = new PurchaseOrder();
                m_oPurchaseOrder.PurchaseDate = DateTime.Today;
                m_oPurchaseOrder.Status = PurchasedPartStatusEnum.Open;
            }
            m_PurchaseOrderOriginalStatus = m_oPurchaseOrder.Status;
            m_oOriginalStatus = m_oPurchaseOrder.Status;
            _previousPoStatus = m_oPurchaseOrder.Status;
            m_iOriginalVendorShipmentID = m_oPurchaseOrder.VendorShipmentID;

            SetupUI();
            if (PurchasedPartsGroups != null && PurchasedPartsGroups.Count > 0)
            {
                AddPurchasedPartGroups(PurchasedPartsGroups, m_bIsStock ? PurchaseOrderType.Stock : PurchaseOrderType.SpecialPartsOrder);
                CalculateTotalPartCost();
            }
            else
            {
                PopulateBranchesList();
                PopulateVendorsCombo();
                PopulatePurchasedPartsGroupsToGrid();
                CalculateTotalPartCost();
            }
            m_InitialLoadInProgress = false;
            // A new order takes the vendor and branch the caller chose for its lines (by name), where the lists hold them.
            if (!m_ExistingPO)
            {
                foreach (POBranch branch in cboBranches.Items)
                {
                    if (cboBranches.SelectedItem == null && branch.Name == m_sSelectedLocation)
                    {
                        cboBranches.SelectedItem = branch;
                    }
                }
                foreach (POVendor vendor in cboVendors.Items)
                {
                    if (cboVendors.SelectedItem == null && vendor.Name == m_sSelectedVendor)
                    {
                        cboVendors.SelectedItem = vendor;
                    }
                }
            }
            SetControlState();
        }

        /// <summary>
        /// Reads the user's rights that the editor's flags stand for from the application object.
        /// </summary>
        private void SetUserSecurity()
        {
            // Approval is asked for when the user has approval tiers; the user may approve up to the last tier's amount.
            List<POApprovalTier> tiers = m_oAppObject != null && m_oAppObject.User != null ? m_oDA.GetPOApprovalTierForUser(m_oAppObject.User.UserID) : null;
            m_bPOApprovalTiers = tiers != null && tiers.Count > 0;
            m_bPOApprovalSecurity = m_bPOApprovalTiers;
            m_bAllowVendorEDI = true;
        }

        private void LoadCurrentPurchaseOrderFromDatabase(int PurchaseOrderID, bool LoadLines)
        {
            m_oPurchaseOrder = m_oDA.LoadPurchaseOrder(PurchaseOrderID, LoadLines);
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
        /// Hiding Cancel moves Save into the freed slot (as the older PurchaseOrderControl).
        /// </summary>
        public void HideCancelButton()
        {
            btnCancel.Visible = false;
            btnSaveAndClose.Left = btnSave.Left;
            btnSave.Left = btnCancel.Left;
        }

        /// <summary>
        /// Fills the lists and the header fields from the order.
        /// </summary>
        private void SetupUI()
        {
            m_bChangingPOStatusInCode = true;
            PopulateStatusCombo();
            PopulatePOShipMethod();
            PopulateFreeOnBoard();
            PopulateCurrencies(false);
            PopulatePurchaseOrderLabel();
            m_bChangingPOStatusInCode = false;
            dtpExpectedDate.Value = m_oPurchaseOrder.ExpectedDate == DateTime.MinValue ? m_oPurchaseOrder.PurchaseDate : m_oPurchaseOrder.ExpectedDate;
            txtShippingCost.Text = m_oPurchaseOrder.ShippingCost.ToString("0.00");
            txtVendorInvoice.Text = m_oPurchaseOrder.VendorInvoiceNumber;
            txtComment.Text = m_oPurchaseOrder.Comment;
            chkOutstanding.Checked = m_oPurchaseOrder.IsOutstanding;
            chkSent.Checked = m_oPurchaseOrder.IsSent ?? false;
            tabControl.TabPages.Remove(tabDiscounts);
            tabControl.TabPages.Remove(tabLandedCosts);
            if (m_oDA.SchedulerConfiguration.VendorDiscounts)
            {
                tabControl.TabPages.Insert(1, tabDiscounts);
            }
            if (m_oDA.SchedulerConfiguration.LandedCosts)
            {
                tabControl.TabPages.Insert(tabControl.TabPages.Count - 1, tabLandedCosts);
            }
            GetUnitsOfMeasure();
            if (m_ExistingPO)
            {
                LoadHistory();
            }
        }

        /// <summary>
        /// Enables the toolbar, menu and buttons for the order's state: a saved order can be printed and sent, a
        /// closed or canceled one is read only.
        /// </summary>
        private void SetControlState()
        {
            bool bOpen = m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Closed && m_oPurchaseOrder.Status != PurchasedPartStatusEnum.Canceled;
            m_bAddButtonCanBeEnabled = bOpen && cboVendors.SelectedItem != null && cboBranches.SelectedItem != null;
            tlbAdd.Enabled = m_bAddButtonCanBeEnabled;
            mnuAdd.Enabled = m_bAddButtonCanBeEnabled;
            tlbUpdate.Enabled = bOpen && dgvParts.SelectedRows.Count > 0;
            mnuEdit.Enabled = tlbUpdate.Enabled;
            tlbRemove.Enabled = bOpen && dgvParts.SelectedRows.Count > 0;
            mnuDelete.Enabled = tlbRemove.Enabled;
            btnPrintFax.Enabled = m_bUnapprovedStatusFlag && m_bSetPrintSecurity && !m_bIsPODirty && !m_oPurchaseOrder.IsNew;
            btnElectronic.Enabled = m_bSetElectronicFileSecurity && !m_oPurchaseOrder.IsNew;
            SetVendorIntegrationFlag();
            btnVendorEDI.Enabled = !m_bIsPODirty && m_bAllowVendorEDI && m_bUnapprovedStatusFlag && m_VendorHasIntegrationInfo;
            if (!bOpen)
            {
                SetReadOnlyControls();
            }
            SetReadOnlyPOApprovalControls();
        }

        private void SetReadOnlyControls()
        {
            cboVendors.Enabled = false;
            cboBranches.Enabled = false;
            cboCurrencies.Enabled = false;
            comboFOB.Enabled = false;
            comboPOShipMethod.Enabled = false;
            dtpExpectedDate.Enabled = false;
            txtShippingCost.ReadOnly = true;
            txtVendorShipment.ReadOnly = true;
            btnChooseVendorShipment.Enabled = false;
            tlbAdd.Enabled = tlbUpdate.Enabled = tlbRemove.Enabled = tlbCancel.Enabled = false;
            mnuAdd.Enabled = mnuEdit.Enabled = mnuDelete.Enabled = mnuCancel.Enabled = false;
            dgvParts.ReadOnly = true;
        }

        /// <summary>
        /// With approval tiers on, only a user with the approval right may approve or unapprove the order.
        /// </summary>
        private void SetReadOnlyPOApprovalControls()
        {
            chkPOApproval.Visible = m_bPOApprovalTiers;
            chkPOApproval.Enabled = m_bPOApprovalSecurity;
        }

        /// <summary>
        /// A new stock line orders the vendor location's reorder quantity for the branch.
        /// </summary>
        private void SetDefaultOrderQuantity(PurchasedPartsGroup ppg, string Location)
        {
            POBranch oBranch = cboBranches.SelectedItem as POBranch;
            if (oBranch == null)
            {
                return;
            }
            VendorPart oVendorPart = m_oDA.GetVendorPartLocation(ppg.ItemMasterID, oBranch.BranchID, m_oPurchaseOrder.VendorID);
            if (oVendorPart == null)
            {
                return;
            }
            // A fixed reorder quantity is ordered as it is; otherwise at least the minimum reorder quantity.
            if (oVendorPart.FixedReorderQuantity > 0)
            {
                ppg.Quantity = oVendorPart.FixedReorderQuantity;
            }
            else if (ppg.Quantity < oVendorPart.MinimumReorderQuantity)
            {
                ppg.Quantity = oVendorPart.MinimumReorderQuantity;
            }
        }

        /// <summary>
        /// The expected date is the purchase date plus the longest vendor lead time of the order's lines.
        /// </summary>
        private void GetLeadTime()
        {
            int iLeadTime = 0;
            foreach (PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                if (ppg.Type != PurchaseOrderType.Stock || !m_oPurchaseOrder.HasShipToLocation || !m_oPurchaseOrder.HasVendor)
                {
                    continue;
                }
                VendorPart oVendorPart = m_oDA.GetVendorPartLocation(ppg.ItemMasterID, m_oPurchaseOrder.ShippingAddressID, m_oPurchaseOrder.VendorID);
                if (oVendorPart != null)
                {
                    iLeadTime = Math.Max(iLeadTime, oVendorPart.LeadTime);
                }
            }
            dtpExpectedDate.Value = m_oPurchaseOrder.PurchaseDate.AddDays(iLeadTime);
        }

        /// <summary>
        /// Each line takes the vendor's part number, description, cost and lead time for the order's branch.
        /// </summary>
        private void PopulatePurchasedPartsGroupsFromVendorPartLocations()
        {
            foreach (PurchasedPartsGroup ppg in m_oPurchaseOrder.PurchasedPartsGroups)
            {
                if (ppg.Type != PurchaseOrderType.Stock)
                {
                    continue;
                }
                VendorPart oVendorPart = m_oDA.GetVendorPartLocation(ppg.ItemMasterID, m_oPurchaseOrder.ShippingAddressID, m_oPurchaseOrder.VendorID);
                if (oVendorPart != null)
                {
                    ppg.VendorPartNumber = oVendorPart.VendorPartNumber;
                    VendorPartLocationCostCheck(ppg, oVendorPart);
                }
            }
        }

        /// <summary>
        /// A vendor has integration information when a PO file plug-in is set for it.
        /// </summary>
        private void SetVendorIntegrationFlag()
        {
            m_VendorHasIntegrationInfo = m_oPurchaseOrder != null && m_oPurchaseOrder.HasVendor && !string.IsNullOrEmpty(m_oDA.GetVendorInv(m_oPurchaseOrder.VendorID).IntegrationAssembly);
        }
    }

    /// <summary>
    /// One unit of measure a line can be ordered in (the purchase unit list of the parts grid).
    /// </summary>
    public class UnitOfMeasureInfo
    {
        public int PPGID { get; set; }
        public Dictionary<string, double> UoMs { get; set; } = new Dictionary<string, double>();
    }
}
