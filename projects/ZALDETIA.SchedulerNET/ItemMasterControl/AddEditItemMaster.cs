/*
 * Edits one inventory item master inside a WinForms user control. The host calls Initialize with
 * the item, its groups and a data-access object; Initialize fills the pick lists, clones the item
 * into a working copy and loads every field from the untouched original. User edits raise
 * DirtyInput or DirtyGroups. Save runs ValidateInput, copies the controls back into the working
 * copy through SaveInput, stores labor costing and change reasons, hands the original and edited
 * items to the host through SaveControl, and then reloads both from the database. Each branch that
 * stocks the item gets a tab holding an ItemLocationControl, cached by branch ID and kept in step
 * with the working copy's ItemLocations. Dialogs for costing, BOM editing, units of measure,
 * adjustments and labels hang off the toolbars, and the hide-empty-locations choice and BOM viewer
 * size persist in a small hidden XML file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using TormeVex;
using ZALDETIA.Controls;
using ZALDETIA.InventoryManager;
using ZALDETIA.InventoryManager.CommonLibrary;
using ZALDETIA.SchedulerNET;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Errorhandler;
using ZALDETIA.View;
using Convert = System.Convert;

namespace ZALDETIA.ItemMasterControl
{
    public partial class AddEditItemMaster : UserControl
    {
        /// <summary>
        /// True only when the working copy exists and has at least one item location; a null item,
        /// a null list or an empty list all give false.
        /// </summary>
        public bool isHaveLocation
        {
            get
            {
                if (this.m_oItemMaster != null)
                {
                    if (this.m_oItemMaster.ItemLocations != null)
                    {
                        if (this.m_oItemMaster.ItemLocations.Count > 0)
                            return true;
                    }
                }

                return false;
            }
        }

        /// <summary>
        /// Carries the original item and the edited item to the host; raised by Save(true) and by
        /// the units-of-measure button.
        /// </summary>
        public event SaveItemMasterHandler SaveControl;
        /// <summary>
        /// Raised only from btnClose_Click.
        /// </summary>
        public event EventHandler CloseControl;
        /// <summary>
        /// Raised on every user edit outside loading mode, while DirtyGroups fires only when the
        /// group selection changes.
        /// </summary>
        public event EventHandler DirtyInput;
        public event EventHandler DirtyGroups;
        /// <summary>
        /// ShowJournal and ShowChart forward requests from the location tabs with a summary of the
        /// original item attached.
        /// </summary>
        public event ShowJournalHandler ShowJournal;
        public event ShowChartHandler ShowChart;
        /// <summary>
        /// Raised from SaveInput when more than one location is flagged as default, with that count
        /// and the branch name of the original default, or an empty string when there was none.
        /// </summary>
        public event SelectedDefaultLocationHandler SelectedDefaultLocation;
        /// <summary>
        /// Set in Initialize whenever the item has a nonzero SourceItemMasterID. A copy is cloned
        /// without quantities, has its reorder points zeroed and skips the units-of-measure step in
        /// ValidateInput.
        /// </summary>
        public bool isCopy = false;
        /// <summary>
        /// Stored by Initialize, where it also enables the units-of-measure button for items that
        /// are not yet in edit mode.
        /// </summary>
        public bool isCopyLocation = false;

        /// <summary>
        /// Groups shown in cbxGroups. The combo index is used to index straight back into this list
        /// in LoadInput and SaveInput, so both must stay in the same order.
        /// </summary>
        private List<InventoryItemGroup> m_alGroups = new List<InventoryItemGroup>();
        private bool m_bIsEdit;
        /// <summary>
        /// While true, most change handlers return early, so filling the controls in code does not
        /// mark the form dirty. Clicks and key presses clear it.
        /// </summary>
        private bool m_bIsLoading;
        private bool m_bIsDirtyInput;
        /// <summary>
        /// Both dirty flags are cleared at the end of Initialize and set after a successful save;
        /// IsDirty reports their OR.
        /// </summary>
        private bool m_bIsDirtyGroups;
        /// <summary>
        /// BOM XML that checkPTO shows for items that are not special order, and that Save uses for
        /// BOM costing.
        /// </summary>
        private string m_sBOMXML = string.Empty;
        /// <summary>
        /// Stays true while every edit since the last save came from the product code box. Any
        /// other change clears it, and a successful save sets it again.
        /// </summary>
        private bool m_bFindTextChanged = true;
        /// <summary>
        /// Controls are loaded from this original, while edits are written only to m_oItemMaster.
        /// When a location is added, the same ItemLocation object goes into both lists.
        /// </summary>
        private InventoryItem m_oOrigItemMaster;     // item master before edit
        private clsLaborCosting m_LaborCosting = null;
        private InventoryItem m_oItemMaster;         // item master after edit
        /// <summary>
        /// Labor costing as read from the database. Save compares it with m_LaborCosting to list
        /// changed labor cost, overhead percentage and overhead method as transaction reasons.
        /// </summary>
        private clsLaborCosting m_OriginalLaborCosting = null; //original labor costing
        private BranchList m_alAllBranches;
        /// <summary>
        /// Wraps the brands table with a filter that keeps active brands plus the item's own brand.
        /// </summary>
        BindingSource m_oBrandBindingSourceFiltered;  // Implicit binding between brandbindingsource and datatable.
        /// <summary>
        /// Tab index remembered across rebuilds of the location tabs so the same tab can be
        /// selected again.
        /// </summary>
        private int SelectedLocation = 0;
        /// <summary>
        /// BOM XML generated for a special-order item from its own code. It is built once and
        /// reused on later checkPTO calls.
        /// </summary>
        private String m_sChildOfSelfBomXML = "";
        private String m_sOriginalBomXML = "";

        /// <summary>
        /// Configuration that switches features on or off, such as lot control, replacement parts
        /// and linked parts; it is read from the constructor onwards.
        /// </summary>
        private SchedulerConfiguration m_oSchedulerConfig;
        private BaseDataAccess m_oDataAccess;
        private clsApplicationObject m_clsAppObject;

        /// <summary>
        /// Permission flags filled by SetUserSecurity; all of them stay false when there is no
        /// application object.
        /// </summary>
        private bool m_bSave = false;
        private bool m_bCostingView = false;
        private bool m_bEditMBOM = false;
        private AutoCompleteComboBox cbxCategory;

        /// <summary>
        /// One ItemLocationControl per branch ID. Controls are reused whenever the tabs are
        /// rebuilt, so their journal, chart and default-location handlers are subscribed only once.
        /// </summary>
        private Dictionary<int, ItemLocationControl> m_ctlItemLocations = new Dictionary<int, ItemLocationControl>();

        private bool m_bInventoryItemView;
        /// <summary>
        /// Set when the obsolete date or replacement part is changed outside loading mode.
        /// ValidateInput checks the replacement part only while this or the input dirty flag is
        /// set.
        /// </summary>
        private bool m_bDirtyReplacementPart = false;
        private bool m_CanAdjustQuantity = false;

        private string m_sPreferenceFile = string.Empty;
        /// <summary>
        /// Name of the preference file. Initialize decides which folder it goes in.
        /// </summary>
        private const string PREFERENCE_FILE_NAME = "AddEditItemMaster.xml";

        /// <summary>
        /// BOM viewer window state. LoadPreferences and btnBOM_Click read it from the preference
        /// file, and btnBOM_Click writes it back after each BOM edit.
        /// </summary>
        private bool _bomViewerMaximized = false;
        private int _bomViewerWidth;
        private int _bomViewerHeight;

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="clsAppObject">Application Object</param>
        /// <param name="SchConfig">SchedulerConfiguration object</param>
        public AddEditItemMaster(clsApplicationObject clsAppObject, SchedulerConfiguration SchConfig)
        {
            // initialize user controls
            InitializeComponent();

            // The configuration and application object must be assigned before SetUserSecurity and
            // InitializeControls run, because both read them.
            m_oSchedulerConfig = SchConfig;
            m_clsAppObject = clsAppObject;

            // set user's security
            SetUserSecurity();

            // Both dirty flags start clear; Initialize clears them again after loading an item.
            m_bIsLoading = false;
            m_bIsDirtyInput = false;
            m_bIsDirtyGroups = false;

            InitializeControls();
        }

        /// <summary>
        /// Reads five permission keys for the current user. With no application object every flag
        /// stays false, so SetSecurityToControl turns off saving, costing, BOM editing, item view
        /// and adjustments.
        /// </summary>
        private void SetUserSecurity()
        {
            if (m_clsAppObject != null)
            {
                m_bSave = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPInventoryItemEdit");
                m_bCostingView = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPInventoryItemCostingView");
                m_bEditMBOM = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPInventoryItemBOM");
                m_bInventoryItemView = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPInventoryItemView");
                m_CanAdjustQuantity = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "TPInventoryAdjustment");
            }
            SetSecurityToControl();
        }

        /// <summary>
        /// Applies the permission flags to the toolbars and BOM controls. Initialize later sets
        /// chkEdit.Enabled and the adjustment button's Enabled from edit mode, while the adjustment
        /// button's Visible stays tied to the adjustment permission.
        /// </summary>
        private void SetSecurityToControl()
        {
            tsbtnSave.Enabled = m_bSave;
            tsmnuLaborOverheadCosts.Enabled = m_bCostingView;
            tbbAddLocation.Enabled = m_bSave;
            btnBOM.Enabled = m_bEditMBOM;
            richTextBoxBOM.Enabled = m_bEditMBOM;
            chkEdit.Enabled = m_bInventoryItemView;
            tsSepAdjustment.Visible = m_CanAdjustQuantity;
            tsbtnAdjustment.Visible = m_CanAdjustQuantity;
        }

        /// <summary>
        /// Initialize DataSource
        /// </summary>
        /// <param name="EditItemMaster">Is Item Master Edit Mode</param>
        /// <param name="itemMaster">Current Item Master.</param>
        /// <param name="groups">All Inventory Item Groups</param>
        /// <param name="DataAccess">Data Access Object</param>
        public void Initialize(bool editItemMaster, InventoryItem itemMaster, List<InventoryItemGroup> groups, BaseDataAccess DataAccess)
        {
            // Same as the five-argument overload with location copying off.
            Initialize(editItemMaster, itemMaster, groups, DataAccess, false);
        }

        /// <summary>
        /// Initialize DataSource
        /// </summary>
        /// <param name="EditItemMaster">Is Item Master Edit Mode</param>
        /// <param name="itemMaster">Current Item Master.</param>
        /// <param name="groups">All Inventory Item Groups</param>
        /// <param name="DataAccess">Data Access Object</param>
        /// <param name="IsCopyLocation">Whether the locations are being copied</param>
        public void Initialize(bool editItemMaster, InventoryItem itemMaster, List<InventoryItemGroup> groups, BaseDataAccess DataAccess, bool IsCopyLocation)
        {
            // An empty group list leaves any earlier m_alGroups in place rather than clearing it.
            m_bIsEdit = editItemMaster;

            if (groups.Count > 0)
            {
                m_alGroups = groups;
            }

            m_oOrigItemMaster = itemMaster;
            // A nonzero source ID marks the item as a copy of another item master.
            isCopy = m_oOrigItemMaster.SourceItemMasterID != 0;
            m_oDataAccess = DataAccess;
            // For a copy, the labor costing is read for the source item; otherwise it is read for
            // the item's own ID.
            m_OriginalLaborCosting = isCopy && m_oOrigItemMaster.SourceItemMasterID != 0 ? m_oDataAccess.GetLaborCosting(m_oOrigItemMaster.SourceItemMasterID) : m_oDataAccess.GetLaborCosting(m_oOrigItemMaster.ItemID);

            // A copy's working item drops quantities. An edit keeps them, so the location tabs
            // show stock.
            m_oItemMaster = isCopy ? (InventoryItem)m_oOrigItemMaster.CloneWithOutQuantities() : (InventoryItem)m_oOrigItemMaster.CloneWithQuantities();

            // reset reorder point when copying the item master
            if (isCopy)
            {
                // A copied item starts every location with a reorder point of zero.
                foreach (var dr in m_oItemMaster.ItemLocations.Where(il => il.ReorderPoint != 0))
                    dr.ReorderPoint = 0;
            }

            // The internal branches are cached here; GetLocationsWithoutItem uses them when a
            // location is added.
            m_alAllBranches = m_oDataAccess.GetAllLocation(false, LocationType.Internal);

            // Groups are added as name and ID objects in the same order as m_alGroups, so
            // SelectedIndex matches the list index.
            cbxGroups.Items.Clear();
            for (int x = 0; x < m_alGroups.Count; x++)
            {
                InventoryItemGroupLimitedInfo ssiGroup = new InventoryItemGroupLimitedInfo();
                ssiGroup.Name = m_alGroups[x].Name;
                ssiGroup.GroupID = m_alGroups[x].GroupID;
                cbxGroups.Items.Add(ssiGroup);
            }

            cbxCategory.Items.Clear();
            List<string> categories = m_oDataAccess.GetCategories();
            // A blank first entry lets the category be left empty.
            cbxCategory.Items.Add("");
            foreach (string category in categories)
            {
                cbxCategory.Items.Add(category);
            }

            cbxItemTypes.Items.Clear();
            foreach (InventoryItemType itemType in m_oDataAccess.GetItemTypesToList())
            {
                cbxItemTypes.Items.Add(itemType);
            }
            // The items are InventoryItemType objects. LoadInput and SaveInput compare their ID
            // with the item's ItemType.
            cbxItemTypes.DisplayMember = "Name";
            cbxItemTypes.ValueMember = "ID";

            InitializePlanner();

            tbbVendorsByLocation.Enabled = m_bIsEdit;
            btnResetScrap.Enabled = m_bIsEdit;
            tsbtnLinkedParts.Enabled = m_bIsEdit;
            tsbtnUnitsOfMeasure.Enabled = IsCopyLocation || m_bIsEdit;
            tsbtnAdjustment.Enabled = m_bIsEdit;
            // The part tree button needs a configured parts connection string plus either tools
            // access or the part tree permission, and it works only for saved items.
            btnPartTreeInfo.Visible = !string.IsNullOrEmpty(m_oDataAccess.SchedulerConfiguration.ParadigmPlusPartsConnectionString) && (m_oDataAccess.UserCanAccessPKTools || BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPEditPartTreeInfo"));
            btnPartTreeInfo.Enabled = m_bIsEdit;

            //If it is edit mode, uncheck the edit checkbox, so that the users will not accidentally change the 
            //part number.
            chkEdit.Checked = txtProductCode.Enabled = !m_bIsEdit;
            chkEdit.Enabled = m_bIsEdit;

            // Brands
            DataSet dsBrands = m_oDataAccess.GetAllBrands(false);

            // brands tool is hidden
            if ((dsBrands == null) || (dsBrands.Tables.Count == 0) || (dsBrands.Tables[0].Rows.Count == 0))
            {
                // With no brands at all, the brand picker is hidden and the bin location box is
                // made taller to fill the space.
                cboBrands.Visible = false;
                lblBrand.Visible = false;
                txtLocation.Height = 42; //Gives a little more room, we just removed the Brands, should take up space...
            }
            else
            {
                // A blank row with status 1 is inserted first, so it passes the filter and gives a
                // no-brand choice. SaveInput maps its DBNull value to BrandID -1.
                DataRow drNew = dsBrands.Tables[0].NewRow();
                drNew["BrandStatus"] = 1;
                dsBrands.Tables[0].Rows.InsertAt(drNew, 0);

                //filter the brand base on item master brand id
                m_oBrandBindingSourceFiltered = new BindingSource();
                m_oBrandBindingSourceFiltered.DataSource = dsBrands.Tables[0];
                // Example: with the item on brand 7, rows with BrandStatus 1 or BrandID 7 remain,
                // so a current brand that is no longer active can still be shown.
                m_oBrandBindingSourceFiltered.Filter = "BrandStatus = '" + 1.ToString() + "' OR BrandID = '" + m_oOrigItemMaster.BrandID.ToString() + "'";
                cboBrands.DataSource = m_oBrandBindingSourceFiltered;
                cboBrands.DisplayMember = "DisplayName";
                cboBrands.ValueMember = "BrandID";
            }

            // discounts
            DataTable dtDiscounts = m_oDataAccess.GetDiscounts();

            // there might be no discounts configured, disable the drop down box
            if (dtDiscounts == null || dtDiscounts.Rows.Count == 0)
            {
                // With no discounts configured the picker stays disabled and unbound, and
                // SaveInput then stores a null DiscountID.
                cboDiscount.Enabled = false;
            }
            else
            {
                // A blank first row gives a no-discount choice, which SaveInput stores as a null
                // DiscountID.
                DataRow drNew = dtDiscounts.NewRow();
                dtDiscounts.Rows.InsertAt(drNew, 0);
                cboDiscount.DataSource = dtDiscounts;
                cboDiscount.DisplayMember = "DisplayName";
                cboDiscount.ValueMember = "DiscountID";
            }

            this.isCopyLocation = IsCopyLocation;
            // The working labor costing is a clone, so dialogs can change it while the original
            // stays available for the change reasons in Save.
            m_LaborCosting = m_OriginalLaborCosting.Clone();

            // The cost method list depends on Manufactured, so it must be filled before LoadInput
            // selects the current method.
            LoadCostMethodsComboBox(m_oItemMaster.Manufactured, m_oItemMaster.CostMethod);
            // New items load with the loading flag off, so events raised while filling the
            // controls count as edits; edits load with it on. Either way, both dirty flags are
            // cleared once the location tabs are built.
            if (!m_bIsEdit)
            {
                m_bIsLoading = false;
                LoadInput();
            }
            else
            {
                m_bIsLoading = true;
                LoadInput();
                m_bIsLoading = false;
            }

            InitializeItemLocationsControl();
            m_bIsDirtyInput = false;
            m_bIsDirtyGroups = false;

            // With a shared app folder inside a terminal session, the file lives in the configured
            // database directory; otherwise it sits beside this assembly.
            if (m_oSchedulerConfig.SharedAppFolderForTerminalServices && TormeVex.TerminalServer.TerminalServer.IsTerminalSession())
            {
                m_sPreferenceFile = m_clsAppObject.AppConfig.TerminalServerDatabaseDirectory + @"\" + PREFERENCE_FILE_NAME;
            }
            else
            {
                string path = typeof(AddEditItemMaster).Assembly.Location;
                m_sPreferenceFile = Path.Combine(Path.GetDirectoryName(path), PREFERENCE_FILE_NAME);
            }

            // Loaded last, because applying a stored hide-empty-locations value of true raises
            // CheckedChanged, which rebuilds the tabs just created.
            LoadPreferences();
        }

        /// <summary>
        /// Save Input.
        /// </summary>
        /// <returns>True, Save Successfully, False, Save unsuccessfully.</returns>
        public bool Save()
        {
            // Saves without raising SaveControl. Labor costing, reasons and BOM mappings are
            // therefore not written, and the control is not reloaded.
            return Save(false);
        }

        /// <summary>
        /// Save Input.
        /// </summary>
        /// <returns>True, Save Successfully, False, Save unsuccessfully.</returns>
        public bool Save(bool sendEvent)
        {
            bool result = false;

            try
            {
                // With multilevel BOM costing, material cost is recomputed from the BOM text
                // before validation, and the total is the labor costing total that includes it.
                // Example: a BOM cost of 12.5 shows as 12.50.
                if (m_oItemMaster.CostMethod == CostMethods.MultilevelBOM)
                {
                    m_sBOMXML = richTextBoxBOM.Text;
                    double bomCost = GetCostFromBOM(m_sBOMXML);
                    m_LaborCosting.MaterialCost = bomCost;
                    m_oItemMaster.MaterialCost = bomCost;
                    m_oItemMaster.Cost = m_LaborCosting.GetTotal();
                    txtCost.Text = bomCost.ToString("0.00##");
                    txtTotalCost.Text = m_oItemMaster.Cost.ToString("0.00##");
                }
                else if (m_oOrigItemMaster.CostMethod == CostMethods.MultilevelBOM)
                {
                    // Switching away from BOM costing removes the part's BOM mapping by its
                    // original code, even if validation fails afterwards.
                    m_oDataAccess.RemoveBomPartMapping(m_oOrigItemMaster.Code);
                }

                // SaveInput runs ValidateInput first. It returns false on any invalid field and
                // also when several default locations were found.
                if (SaveInput())
                {
                    // After a successful transfer both dirty flags are set, so IsDirty reports
                    // true until the host resets it.
                    m_bIsDirtyInput = true;
                    m_bIsDirtyGroups = true;
                    if (SaveControl != null && sendEvent)
                    {
                        // Labor costing is stored only for items that already have an ID.
                        if (m_oItemMaster.ItemID != 0)
                        {
                            m_oDataAccess.SaveLaborCosting(m_LaborCosting, m_oItemMaster.ItemID);
                        }

                        // record the labor costing changes made during the edit
                        List<string> reasons = new List<string>();
                        // Each changed labor setting becomes one reason line; an empty list is
                        // still passed to SaveInventoryTransactionReason.
                        if (m_LaborCosting.LaborCost != m_OriginalLaborCosting.LaborCost)
                            reasons.Add("Labor cost changed from " + m_OriginalLaborCosting.LaborCost + " to " + m_LaborCosting.LaborCost);
                        if (m_OriginalLaborCosting.OverheadPercentage != m_LaborCosting.OverheadPercentage)
                            reasons.Add("Overhead percentage changed from " + m_OriginalLaborCosting.OverheadPercentage + " to " + m_LaborCosting.OverheadPercentage);
                        if (m_OriginalLaborCosting.OverheadCostMethod != m_LaborCosting.OverheadCostMethod)
                        {
                            var originalMethodString = GetOverheadMethodString(m_OriginalLaborCosting.OverheadCostMethod);
                            var newMethodString = GetOverheadMethodString(m_LaborCosting.OverheadCostMethod);
                            reasons.Add("Overhead method changed from " + originalMethodString + " to " + newMethodString);
                        }
                        m_oDataAccess.SaveInventoryTransactionReason(m_oItemMaster.ItemID, reasons);

                        // The BOM mapping is written by the item's current code with the BOM text
                        // read at the top of this method.
                        if (m_oItemMaster.CostMethod == CostMethods.MultilevelBOM)
                        {
                            m_oDataAccess.UpdateItemMasterBomPartMapping(m_oItemMaster.Code, m_sBOMXML);
                        }

                        // The host receives the original and edited items, and RefreshAll then
                        // reloads both from the database.
                        SaveControl(this, m_oOrigItemMaster, m_oItemMaster);
                        RefreshAll();
                    }

                    result = true;
                    // After any successful transfer the control treats the item as existing, so
                    // IsNewItem becomes false.
                    m_bIsEdit = true;
                    m_bFindTextChanged = true;
                }
                else
                {
                    result = false;
                }
            }
            catch (Exception excExceptioin)
            {
                // Any exception is reported through the error dialog and makes the method return
                // false.
                result = false;
                ErrorHandler oErrorHandle = new ErrorHandler(excExceptioin);
                oErrorHandle.ShowDialog(this);
            }
            return result;
        }

        /// <summary>
        /// Property for dirty input.
        /// </summary>
        public bool IsDirty
        {
            // Dirty when either the fields or the group changed; setting the property sets or
            // clears both flags together.
            get { return m_bIsDirtyInput || m_bIsDirtyGroups; }
            set
            {
                m_bIsDirtyInput = value;
                m_bIsDirtyGroups = value;
            }
        }

        /// <summary>
        /// Property of old Inventory Item.
        /// </summary>
        public InventoryItem OriginalItem
        {
            get { return m_oOrigItemMaster; }
        }

        /// <summary>
        /// Property of new Inventory Item.
        /// </summary>
        public InventoryItem ModifiedItem
        {
            get { return m_oItemMaster; }
        }

        /// <summary>
        /// Property for IsEdit.
        /// </summary>
        public bool IsNewItem
        {
            // The inverse of edit mode; setting it changes only the flag, not the enabled state of
            // controls.
            get { return !m_bIsEdit; }
            set { m_bIsEdit = !value; }
        }

        /// <summary>
        /// Property for UserCanSave
        /// </summary>
        public bool UserCanSave
        {
            // The setter changes only the flag; controls already enabled or disabled by
            // SetSecurityToControl are not updated.
            get { return m_bSave; }
            set { m_bSave = value; }
        }

        /// <summary>
        /// Maps the overhead method to the wording used in change reasons. Any value outside the
        /// four listed gives "Unknown".
        /// </summary>
        private string GetOverheadMethodString(OverheadMethod overheadMethod)
        {
            var overheadMethodTypes = new Dictionary<OverheadMethod, string>();
            overheadMethodTypes[OverheadMethod.LaborOnly] = "Labor";
            overheadMethodTypes[OverheadMethod.MaterialOnly] = "Material";
            overheadMethodTypes[OverheadMethod.Both] = "Both";
            overheadMethodTypes[OverheadMethod.Manual] = "Manual";

            if (overheadMethodTypes.ContainsKey(overheadMethod))
                return overheadMethodTypes[overheadMethod];

            return "Unknown";
        }

        #endregion

        #region Controls' Data Binding and Initializing

        /// <summary>
        /// Fills the fixed enum lists and applies configuration switches. It runs once from the
        /// constructor, before any item is loaded.
        /// </summary>
        private void InitializeControls()
        {
            cbxItemTypes.Items.Clear();

            cbxSalesTax.Items.Clear();
            // Tax types are added in enum order, and LoadInput and SaveInput cast between
            // SelectedIndex and the enum. The list position must therefore equal each value's
            // number.
            foreach (SalesTaxTypes value in Enum.GetValues(typeof(SalesTaxTypes)))
            {
                cbxSalesTax.Items.Add(value.ToString());
            }

            cbxPurchaseTax.Items.Clear();
            foreach (PurchaseTaxTypes value in Enum.GetValues(typeof(PurchaseTaxTypes)))
            {
                cbxPurchaseTax.Items.Add(value.ToString());
            }

            cboManufactured.Items.Clear();
            // Unknown is left out of the list; SaveInput stores Unknown for items that are not
            // manufactured.
            foreach (var value in Enum.GetValues(typeof(ManufacturedType)))
            {
                if (((ManufacturedType)value) != ManufacturedType.Unknown)
                {
                    cboManufactured.Items.Add(value);
                }
            }

            chkAutoGenerated.Visible = this.m_oSchedulerConfig.ShowAutoGeneratedItemMasterField;
            // Product codes are limited to 100 characters at entry.
            txtProductCode.MaxLength = 100;

            // Linked parts can be hidden by configuration, and their caption and tooltip come from
            // configuration.
            tsbtnLinkedParts.Visible = m_oSchedulerConfig.EnableLinkedParts;
            tsbtnLinkedParts.Text = m_oSchedulerConfig.LinkedPartsDisplayName;
            tsbtnLinkedParts.ToolTipText = m_oSchedulerConfig.LinkedPartsDisplayName;

            // The depletion type controls exist only with advanced lot control, which offers FIFO
            // and LIFO; otherwise the type combo, its label and the lot-controlled box are hidden.
            if (m_oSchedulerConfig.EnableAdvancedLotControl)
            {
                cboLotStockDepletionTypes.Items.Add(LotStockDepletionType.FIFO);
                cboLotStockDepletionTypes.Items.Add(LotStockDepletionType.LIFO);

                var lotStockDepleteTip = string.Format("If the part is lot-controlled, when inventory is relieved it will be taken from the {0}appropriate lots in order based on the stock depletion type (FIFO or LIFO).", Environment.NewLine);
                this.ttTooltip.SetToolTip(cboLotStockDepletionTypes, lotStockDepleteTip);
                this.ttTooltip.SetToolTip(lblStockDepletionType, lotStockDepleteTip);
                this.ttTooltip.SetToolTip(chkLotControlled, lotStockDepleteTip);
            }
            else
            {
                cboLotStockDepletionTypes.Visible = false;
                chkLotControlled.Visible = false;
                lblStockDepletionType.Visible = false;
            }
            
            // The obsolete date and replacement part group is shown only when replacement parts
            // are enabled.
            gbxExpiration.Visible = m_oSchedulerConfig.EnableReplacementParts;
        }

        /// <summary>
        /// Only manufactured items may use multilevel BOM costing; purchased ones get Standard and
        /// the three purchase-lot methods. BeginUpdate and EndUpdate keep the combo from repainting
        /// while its list is rebuilt.
        /// </summary>
        private void LoadCostMethodsComboBox(bool Manufactured, CostMethods currentMethod)
        {
            cbxCostMethods.BeginUpdate();
            cbxCostMethods.Items.Clear();
            if (!Manufactured)
            {
                cbxCostMethods.Items.Add(CostMethods.Standard);
                cbxCostMethods.Items.Add(CostMethods.PurchaseLotAverageCost);
                cbxCostMethods.Items.Add(CostMethods.PurchaseLotLIFO);
                cbxCostMethods.Items.Add(CostMethods.PurchaseLotFIFO);
            }
            else
            {
                cbxCostMethods.Items.Add(CostMethods.Standard);
                cbxCostMethods.Items.Add(CostMethods.MultilevelBOM);
                cbxCostMethods.Items.Add(CostMethods.PurchaseLotAverageCost);
                cbxCostMethods.Items.Add(CostMethods.PurchaseLotLIFO);
                cbxCostMethods.Items.Add(CostMethods.PurchaseLotFIFO);
            }
            try
            {
                // If selecting the stored method throws, Standard is selected instead.
                cbxCostMethods.SelectedItem = currentMethod;
            }
            catch 
            { 
                cbxCostMethods.SelectedItem = CostMethods.Standard;
            }
            cbxCostMethods.EndUpdate();
        }

        /// <summary>
        /// Initialize ItemLocationControls
        /// When m_oItemMaster.ItemLocations = 0, it will add a TabPage with empty data. otherwise, I will add ItemLocationControl to each Tab Page.
        /// </summary>
        private void InitializeItemLocationsControl()
        {
            // keep track of selected location when refreshing tabs.
            SelectedLocation = tcItemLocations.SelectedIndex;
            // Scrap is summed only over tabs that are shown, so locations hidden as empty do not
            // add to the total.
            double totalScrap = 0.0;

            if (m_oItemMaster.ItemLocations.Count > 0)
            {
                // The tabs are rebuilt from scratch, while AddItemLocationControl reuses cached
                // controls.
                tcItemLocations.TabPages.Clear();

                foreach (var itemLocation in m_oItemMaster.ItemLocations)
                {
                    if (this.ItemLocationShouldBeShown(itemLocation))
                    {
                        totalScrap += itemLocation.ScrapQuantity;
                        // Delete is enabled only while saving is allowed and at least one real
                        // location tab is shown.
                        if (this.tsbtnSave.Enabled)
                        {
                            this.tbbDeleteLocation.Enabled = true;
                        }else
                        {
                            this.tbbDeleteLocation.Enabled = false;
                        }
                        AddItemLocationControl(itemLocation);
                    }
                }
            }
            else
            {
                // With no locations a single placeholder tab is shown, filled with item-level
                // quantities and reorder point. Its control is not cached and gets no event
                // handlers.
                ItemLocation itemLocation = new ItemLocation();

                // An existing single tab is kept only if its Tag equals the Branch of a fresh
                // ItemLocation, which is how the placeholder is recognised; any other tabs are
                // cleared.
                if (tcItemLocations.TabPages.Count > 1 ||
                    tcItemLocations.TabPages.Count == 1 && tcItemLocations.TabPages[0].Tag.ToString() != itemLocation.Branch)
                {
                    tcItemLocations.TabPages.Clear();
                }

                if (tcItemLocations.TabPages.Count == 0)
                {
                    itemLocation.ItemMasterID = m_oItemMaster.ItemID;
                    itemLocation.QuantityAllocated = m_oItemMaster.AllocatedQuantity;
                    itemLocation.QuantityOnHand = m_oItemMaster.OnHandQuantity;
                    itemLocation.QuantityOnOrdered = m_oItemMaster.OrderedQuantity;
                    itemLocation.UsagePerWeek = m_oItemMaster.UsagePerWeek;
                    itemLocation.ReorderPoint = m_oItemMaster.ReorderPoint;

                    ItemLocationControl itemLocationControl = new ItemLocationControl(m_oDataAccess, m_clsAppObject);
                    itemLocationControl.IsEditable = m_bSave;
                    // The placeholder control is initialised with false, while
                    // AddItemLocationControl passes true for real locations.
                    itemLocationControl.Initialize(itemLocation, false,m_oItemMaster);

                    TabPage tabPageItemLocation = CreateItemLocationTab(itemLocation, itemLocationControl);
                    tcItemLocations.TabPages.Add(tabPageItemLocation);
                }
                // The placeholder tab cannot be deleted.
                tbbDeleteLocation.Enabled = false;
            }

            txtTotalScrap.Text = totalScrap.ToString();

            // Index 0 needs no action. An index past the new tab count, for example after hiding
            // empty locations, is ignored.
            if (SelectedLocation != 0 && SelectedLocation < tcItemLocations.TabPages.Count)
            {
                tcItemLocations.SelectedIndex = SelectedLocation;
            }
        }

        /// <summary>
        /// Add ItemLocation's Control and add Control to tab page. Also add ItemLocationControl to item location control cache to indiate a existing location.
        /// </summary>
        /// <param name="oItemLocation">Item Location Object</param>
        private void AddItemLocationControl(ItemLocation oItemLocation)
        {
            // add the item location control to cache if control does not exist in cache
            ItemLocationControl ctlItemLocation = null;
            // Controls are keyed by branch ID, so each branch subscribes once to the journal,
            // chart and default-location events and keeps its control across rebuilds.
            if (m_ctlItemLocations.ContainsKey(oItemLocation.BranchID))
                ctlItemLocation = m_ctlItemLocations[oItemLocation.BranchID];
            else
            {
                ctlItemLocation = new ItemLocationControl(m_oDataAccess, m_clsAppObject);
                ctlItemLocation.ShowJournal += new ShowJournalHandler(OnShowJournal);
                ctlItemLocation.ShowChart += new ShowChartHandler(OnShowChart);
                ctlItemLocation.DefaultLocationChanged += new DefaultLocationChangedHandler(OnDefaultLocationChanged);
                m_ctlItemLocations.Add(oItemLocation.BranchID, ctlItemLocation);
            }

            // Editability and data are refreshed on every call, even for a cached control.
            ctlItemLocation.IsEditable = m_bSave;
            ctlItemLocation.Initialize(oItemLocation, true,m_oItemMaster);

            TabPage tabPageItemLocation = CreateItemLocationTab(oItemLocation, ctlItemLocation);

            TabPage tabPageTemp;
            // Tabs are kept sorted by text, ignoring one leading '*'. Example: with tabs Alpha,
            // *Main and Zulu, inserting Beta compares greater than Alpha and less than Main, so it
            // goes in at index 1; a text that sorts last is appended.
            string newTabText = tabPageItemLocation.Text;
            if (newTabText[0] == '*') newTabText = newTabText.Substring(1, newTabText.Length - 1);
            bool bInserted = false;
            for (int i=0; i < tcItemLocations.TabPages.Count; i++)
            {
                tabPageTemp = tcItemLocations.TabPages[i];
                if (tabPageTemp != null)
                {
                    string curTabText = tabPageTemp.Text;
                    if (curTabText[0] == '*') curTabText = curTabText.Substring(1, curTabText.Length - 1);
                    // string.Compare with two strings uses the current culture's ordering.
                    if (string.Compare(newTabText, curTabText) < 0)
                    {
                        tcItemLocations.TabPages.Insert(i, tabPageItemLocation);
                        bInserted = true;
                        break;
                    }
                }
            }

            if (!bInserted)
            {
                tcItemLocations.TabPages.Add(tabPageItemLocation);
            }

            // Pushes the current manufactured and purchased state into every tab, including the
            // new one.
            UpdateItemLocations();
        }

        /// <summary>
        /// Remove ItemLocation Control, also remove ItemLocation from item location control chache to indicate the 
        /// location is deleted. At last, delete the tab page.
        /// </summary>
        /// <param name="oItemLocation">Item Location Object</param>
        private void RemoveItemLocationControl(ItemLocation oItemLocation)
        {
            // Looks up the cached control for the branch, drops it from the cache, unsubscribes
            // its handlers, removes the first tab showing that branch and disposes the control.
            ItemLocationControl ctlItemLocation = null;
            // remove the control from cache
            if (m_ctlItemLocations.ContainsKey(oItemLocation.BranchID))
            {
                ctlItemLocation = m_ctlItemLocations[oItemLocation.BranchID];
                m_ctlItemLocations.Remove(oItemLocation.BranchID);
            }
            ctlItemLocation.ShowJournal -= new ShowJournalHandler(OnShowJournal);
            ctlItemLocation.ShowChart -= new ShowChartHandler(OnShowChart);
            ctlItemLocation.DefaultLocationChanged -= new DefaultLocationChangedHandler(OnDefaultLocationChanged);

            // delete the control from tab page
            for (int j = 0; j < tcItemLocations.TabPages.Count; j++)
            {
                // Each location tab holds its ItemLocationControl as the first child, and tabs are
                // matched on that control's branch ID.
                if (((ItemLocationControl)(tcItemLocations.TabPages[j].Controls[0])).ItemLocationObj.BranchID == oItemLocation.BranchID)
                {
                    tcItemLocations.TabPages.RemoveAt(j);
                    break;
                }
            }
            ctlItemLocation.Dispose();
            UpdateItemLocations();
        }
        #endregion

        #region Load/Save Preferences

        /// <summary>
        /// The default is to show all locations. If the button is already unchecked, no
        /// CheckedChanged fires and the tabs are left as they are.
        /// </summary>
        private void LoadDefaultPreferences()
        {
            this.SetHideEmptyLocationsChecked(false);
        }

        private void LoadPreferences()
        {
            // A missing file means the defaults apply.
            if (!File.Exists(m_sPreferenceFile))
            {
                this.LoadDefaultPreferences();
                return;
            }

            try
            {
                XmlNode elemnt;
                XmlTextReader reader = new XmlTextReader(m_sPreferenceFile);
                // DTD processing is prohibited when reading the preference file.
                reader.DtdProcessing = DtdProcessing.Prohibit;
                XmlDocument xmlDocument = new XmlDocument();
                try { xmlDocument.Load(reader); } finally { reader.Close(); }
                XmlElement root = xmlDocument.DocumentElement;

                // A missing hideemptylocations node leaves the current state, and a value that
                // fails to parse counts as false. A state change rebuilds the tabs and rewrites
                // the file through tsbHideEmptyLocations_CheckedChanged.
                elemnt = root.SelectSingleNode("hideemptylocations");
                if (elemnt != null)
                {
                    bool value = false;
                    bool.TryParse(elemnt.InnerText, out value);
                    this.SetHideEmptyLocationsChecked(value);
                }

                elemnt = root.SelectSingleNode("BomViewerMaximized");
                // Missing or unparsable viewer settings come out as false and 0; btnBOM_Click then
                // ignores a size below the viewer's minimum.
                bool.TryParse(elemnt?.InnerText, out _bomViewerMaximized);
                elemnt = root.SelectSingleNode("BomViewerWidth");
                int.TryParse(elemnt?.InnerText, out _bomViewerWidth);
                elemnt = root.SelectSingleNode("BomViewerHeight");
                int.TryParse(elemnt?.InnerText, out _bomViewerHeight);

                reader.Close();
            }
            catch (Exception exc)
            {
                // Any read or parse failure is written to the console, and the defaults are
                // applied.
                Console.WriteLine(exc.Message);
                LoadDefaultPreferences();
            }
        }

        private void SavePreferences()
        {
            try
            {
                // A file left by an earlier save, which that save marked Hidden, is deleted before
                // the new one is written.
                if (File.Exists(m_sPreferenceFile))
                {
                    File.Delete(m_sPreferenceFile);
                }

                // Writes UTF-8 without a byte order mark, indented. The root element
                // AddEditItemMasterPreferences holds four value elements, which LoadPreferences
                // and btnBOM_Click read back by name.
                XmlTextWriter xtwMain = new XmlTextWriter(m_sPreferenceFile, new UTF8Encoding(false))
                {
                    Formatting = Formatting.Indented
                };

                xtwMain.WriteStartDocument();
                xtwMain.WriteStartElement("AddEditItemMasterPreferences");

                xtwMain.WriteElementString("hideemptylocations", tsbHideEmptyLocations.Checked.ToString());
                xtwMain.WriteElementString("BomViewerMaximized", _bomViewerMaximized.ToString());
                xtwMain.WriteElementString("BomViewerWidth", _bomViewerWidth.ToString());
                xtwMain.WriteElementString("BomViewerHeight", _bomViewerHeight.ToString());
               
                xtwMain.WriteEndElement();
                xtwMain.WriteEndDocument();

                xtwMain.Close();

                // The file is marked Hidden after it has been written and closed.
                File.SetAttributes(m_sPreferenceFile, FileAttributes.Hidden);
            }
            catch (Exception exc)
            {
                // Write failures are only logged to the console, and the preferences are then not
                // stored.
                Console.WriteLine(exc.Message);
            }
        }
        #endregion

        #region Handle Controls' UI

        private void ShowOrHideNoLotTemporaryCost(CostMethods CostMethod)
        {
            // show or hide the no lot temporary cost

            // item is using multi purchase and in edit mode therefore don't need the temp cost
            bool bIsCostMethodStandard = CostMethod == CostMethods.Standard;
            // The purchase-lot lookup hits the database only for non-standard methods in edit
            // mode, so new items are treated as having no lots.
            bool bItemHasPurchaseLot = (!bIsCostMethodStandard && m_bIsEdit && m_oDataAccess.ItemHasAnyPurchaseLots(m_oOrigItemMaster.ItemID));


            // we need to show the temp cost if we are not using Standard cost and there are no lots for the part
            bool bShowTempCost = (!bIsCostMethodStandard) && (!bItemHasPurchaseLot);

            // bottom control for the group box
            Control ctlBottom;
            // The costs group box is resized to end 6 pixels below its last needed control.
            // Example: PurchaseLotFIFO on an edited item with lots hides the temporary cost, so
            // the box ends under the cutoff date picker; with no lots it ends under the temporary
            // cost box.
            if (bShowTempCost)
                ctlBottom = this.txtCostingNoLotTemporaryCost;
            else
                ctlBottom = this.dtCostingCutoffDate;

            // hide the controls when not required
            this.txtCostingNoLotTemporaryCost.Visible = bShowTempCost;
            this.txtCostingNoLotTemporaryCost.Enabled = bShowTempCost;
            this.lblCostingNoLotTempCost.Visible = bShowTempCost;

            gbxCosts.Height = ctlBottom.Top + ctlBottom.Height + 6;

            //hide the controls when standard cost
            this.lblCostingCutoffDate.Visible = CostMethod != CostMethods.Standard;
            this.dtCostingCutoffDate.Visible = CostMethod != CostMethods.Standard;
        }

        private void ShiftRightHandSideGroupBoxUI()
        {
            // Stacks the right-hand group boxes downward with a 6-pixel gap, starting under the
            // costs box. It must run after ShowOrHideNoLotTemporaryCost, which can change that
            // box's height.
            this.groupBox3.Top = gbxCosts.Top + gbxCosts.Height + 6;

            this.grpOptions.Top = this.groupBox3.Top + this.groupBox3.Height + 6;
            this.grpOrderEntryForecasting.Top = this.grpOptions.Top + this.grpOptions.Height + 6;
            this.gbxOther.Top = this.grpOrderEntryForecasting.Top + this.grpOrderEntryForecasting.Height + 6;

            this.grpScrapQuantity.Top = this.gbxOther.Top + this.gbxOther.Height + 6;
            // The expiration group sits level with the scrap group rather than below it.
            this.gbxExpiration.Top = this.grpScrapQuantity.Top;
        }

        #endregion
        #region Preparing Data for UI Contols

        /// <summary>
        /// load data to a input control.
        /// </summary>
        private void LoadInput()
        {
            // Every control is loaded from the original item, not the working copy. The temporary
            // cost visibility is set first, from the original cost method.
            ShowOrHideNoLotTemporaryCost(m_oOrigItemMaster.CostMethod);

            // product code
            txtProductCode.Text = m_oOrigItemMaster.Code;

            // group
            for (int i = 0; i < m_alGroups.Count; i++)
            {
                // Selects the group whose ID matches the item's; with no match, cbxGroups keeps
                // whatever it had selected.
                InventoryItemGroupLimitedInfo ssiGroup = new InventoryItemGroupLimitedInfo();
                ssiGroup.Name = m_alGroups[i].Name;
                ssiGroup.GroupID = m_alGroups[i].GroupID;

                if (ssiGroup.GroupID == m_oOrigItemMaster.GroupID)
                {
                    cbxGroups.SelectedIndex = i;
                    break;
                }
            }

            // category
            cbxCategory.Text = m_oOrigItemMaster.Category;

            // description
            txtDescription.Text = m_oOrigItemMaster.ItemMasterDescription;

            // item type
            cbxItemTypes.SelectedIndex = 0;
            // Defaults to the first type, then selects the one whose ID equals the item's
            // ItemType.
            foreach (object o in cbxItemTypes.Items)
            {
                if (o is InventoryItemType && (o as InventoryItemType).ID == m_oOrigItemMaster.ItemType)
                {
                    cbxItemTypes.SelectedItem = o;
                    break;
                }
            }

            //bin location
            txtLocation.Text = m_oOrigItemMaster.BinLocation;

            // costing method
            cbxCostMethods.SelectedItem = m_oOrigItemMaster.CostMethod;
            // cost

            if (m_oOrigItemMaster.CostMethod == CostMethods.Standard)
            {
                txtCost.Text = m_LaborCosting.MaterialCost.ToString("0.00##");
                txtTotalCost.Text = m_LaborCosting.GetTotal().ToString("0.00##");
                txtPurchaseCost.Text = m_oOrigItemMaster.PurchaseCost.ToString();
                txtPreparationCost.Text = m_oOrigItemMaster.PreparationCost.ToString();

                txtCost.ReadOnly = false;
                txtPurchaseCost.ReadOnly = false;
                txtPreparationCost.ReadOnly = false;
            }
            else if (m_oOrigItemMaster.CostMethod == CostMethods.MultilevelBOM)
            {
                txtCost.Text = m_oOrigItemMaster.MaterialCost.ToString("0.00##");
                txtTotalCost.Text = m_oOrigItemMaster.Cost.ToString("0.00##");
                txtPurchaseCost.Text = m_oOrigItemMaster.PurchaseCost.ToString();
                txtPreparationCost.Text = m_oOrigItemMaster.PreparationCost.ToString();

                txtCost.ReadOnly = true;
                txtPurchaseCost.ReadOnly = true;
                txtPreparationCost.ReadOnly = true;
            }
            else
            {
                txtCost.Text = m_LaborCosting.MaterialCost.ToString("0.00##");
                txtTotalCost.Text = m_LaborCosting.GetTotal().ToString("0.00##");
                txtPurchaseCost.Text = m_oOrigItemMaster.PurchaseCost.ToString();
                txtPreparationCost.Text = m_oOrigItemMaster.PreparationCost.ToString();

                txtCost.ReadOnly = true;
                txtPurchaseCost.ReadOnly = true;
                txtPreparationCost.ReadOnly = true;
            }

            // costing cutoff date - only the date part of the stored value is shown
            DateTime cutOffDate = m_oOrigItemMaster.CostingCutoffDate;
            // DateTime.MinValue marks no cutoff date and unticks the picker. SaveInput maps an
            // unticked picker back to MinValue and keeps only the date part.
            bool isCutOffDateSet = cutOffDate != DateTime.MinValue;
            this.dtCostingCutoffDate.Checked = isCutOffDateSet;
            if (isCutOffDateSet)
            {
                this.dtCostingCutoffDate.Value = cutOffDate.Date;
            }

            // no lot temporary cost
            decimal tempCost = m_oOrigItemMaster.CostingNoLotTemporaryCost;
            // decimal.MinValue marks no temporary cost and shows as an empty box; SaveInput maps
            // an empty box back to it.
            this.txtCostingNoLotTemporaryCost.Text = tempCost != decimal.MinValue ? tempCost.ToString() : string.Empty;

            // sales tax 
            cbxSalesTax.SelectedIndex = (int)m_oOrigItemMaster.SalesTax;

            // purchase tax 
            cbxPurchaseTax.SelectedIndex = (int)m_oOrigItemMaster.PurchaseTax;

            // typical lot qty
            txtLotQty.Text = m_oOrigItemMaster.TypicalLotQuantity.ToString();

            // lead time
            txtLeadTime.Text = m_oOrigItemMaster.PurchaseLeadTime.ToString();

            // A brand-new item that is not a copy starts as perpetual; edits and copies keep the
            // stored flag.
            if (!m_bIsEdit && m_oOrigItemMaster.SourceItemMasterID == 0)
            {
                checkBoxPerpetual.Checked = true;
            }
            else
            {
                checkBoxPerpetual.Checked = m_oOrigItemMaster.Perpetual;
            }

            // resell
            checkBoxResell.Checked = m_oOrigItemMaster.Resell;

            // has owner
            checkBoxHasOwner.Checked = m_oOrigItemMaster.HasOwner;
            // The owner name box is editable only when the item has an owner.
            if (checkBoxHasOwner.Checked)
            {
                textBoxOwnerName.Enabled = true;
            }
            else
            {
                textBoxOwnerName.Enabled = false;
            }
            textBoxOwnerName.Text = m_oOrigItemMaster.OwnerName;

            // resell price
            textBoxResellPrice.Text = m_oOrigItemMaster.ResellPrice.ToString();

            // resell lead time
            textBoxLeadTime.Text = m_oOrigItemMaster.ResellLeadTime.ToString();

            // allow decimal qty for Resell
            checkBoxAllowDecimalQty.Checked = m_oOrigItemMaster.AllowDecimalInResellQty;

            // manufactured/Purchased
            if (m_oOrigItemMaster.Manufactured)
            {
                radioButtonManufactured.Checked = true;
                grpNotPurchased.Enabled = true;
            }
            else if (!m_oOrigItemMaster.Purchase)
            {
                radioButtonNotPurchased.Checked = true;
                grpNotPurchased.Enabled = true;
            }
            else if (m_oOrigItemMaster.Purchase && !m_oOrigItemMaster.SpecialOrder)
            {
                radioButtonPurchased.Checked = true;
                grpNotPurchased.Enabled = true;
            }
            else if (m_oOrigItemMaster.Purchase && m_oOrigItemMaster.SpecialOrder)
            {
                radioButtonSpecialOrder.Checked = true;
            }
            else
            {
                radioButtonPurchased.Checked = true;
            }

            // extra1
            txtExtra1.Text = m_oOrigItemMaster.ExtraField1;

            // extra2
            txtExtra2.Text = m_oOrigItemMaster.ExtraField2;

            // length
            textLength.Text = m_oOrigItemMaster.Length.ToString();

            // waste
            txtWaste.Text = m_oOrigItemMaster.WasteFactor.ToString();

            // volume
            txtVolume.Text = m_oOrigItemMaster.Volume.ToString();

            // weight
            txtWeight.Text = m_oOrigItemMaster.Weight.ToString();

            // purchase description 1
            txtPDescription1.Text = m_oOrigItemMaster.PurchaseDescription1.ToString();

            // purchase description 2
            txtPDescription2.Text = m_oOrigItemMaster.PurchaseDescription2.ToString();

            // planner
            cbxPlanner.Text = m_oOrigItemMaster.Planner.ToString();

            // class
            txtClass.Text = m_oOrigItemMaster.Class.ToString();

            // Inventory method radios and the stored BOM apply only to items that are not special
            // order; a special-order item clears all three radios.
            if (!m_oOrigItemMaster.SpecialOrder)
            {
                //Inventory Method / Internal Inventory Method
                switch (m_oOrigItemMaster.InventoryMethod)
                {
                    case ZALDETIA.InventoryManager.InventoryMethods.NONE:
                        radioButtonNone.Checked = true;
                        break;
                    case ZALDETIA.InventoryManager.InventoryMethods.MRP:
                        radioButtonMRP.Checked = true;
                        break;
                    case ZALDETIA.InventoryManager.InventoryMethods.KANBAN:
                        radioButtonKanBan.Checked = true;
                        break;
                }

                // bom
                m_sOriginalBomXML = m_oOrigItemMaster.MultilevelBOM;

                m_sBOMXML = m_sOriginalBomXML;
            }
            else
            {
                radioButtonNone.Checked = false;
                radioButtonMRP.Checked = false;
                radioButtonKanBan.Checked = false;
            }

            // bom
            this.richTextBoxBOM.Enabled = this.m_bEditMBOM;
            // The BOM box is first filled with the stored BOM, then checkPTO replaces it with
            // either the generated special-order BOM or m_sBOMXML.
            this.richTextBoxBOM.Text = m_oOrigItemMaster.MultilevelBOM;

            // checkPTO!
            this.checkPTO();

            this.chkTaxable.Checked = m_oOrigItemMaster.Taxable;

            //unit drawing
            if (m_oOrigItemMaster.UnitDrawing != null && m_oOrigItemMaster.UnitDrawing != string.Empty)
            {
                // The unit drawing is stored as base64 image bytes; SaveInput writes it back as
                // PNG.
                Bitmap bmp = new Bitmap(new MemoryStream(System.Convert.FromBase64String(m_oOrigItemMaster.UnitDrawing)));
                pbUnitDrawing.Image = bmp;
            }
            else
            {
                pbUnitDrawing.Image = null;
            }


            chkInternal.Checked = m_oOrigItemMaster.Internal;

            if (radioButtonManufactured.Checked)
            {
                // The manufactured type is shown only for manufactured items; index -1 clears the
                // selection otherwise.
                cboManufactured.SelectedItem = m_oOrigItemMaster.ItemManufacturedType;
            }
            else
            {
                cboManufactured.SelectedIndex = -1;
            }

            // Brand and discount are selected only when the item has one; otherwise the combos
            // keep their current selection.
            if (m_oOrigItemMaster.BrandID > 0)
            {
                cboBrands.SelectedValue = m_oOrigItemMaster.BrandID;
            }

            if (m_oOrigItemMaster.DiscountID != null && m_oOrigItemMaster.DiscountID.Length > 0)
            {
                cboDiscount.SelectedValue = m_oOrigItemMaster.DiscountID;
            }

            // auto generated is only loaded when its field is shown
            if (chkAutoGenerated.Visible)
            {
                // Auto Generated
                chkAutoGenerated.Checked = m_oOrigItemMaster.AutoGenerated;
            }

            // The depletion type is shown only for lot-controlled items, and its combo is enabled
            // to match.
            if (m_oOrigItemMaster.IsLotControlled)
            {
                cboLotStockDepletionTypes.SelectedItem = m_oOrigItemMaster.LotStockDepletionType;
            }
            else
            {
                cboLotStockDepletionTypes.SelectedItem = null;
            }
            this.chkLotControlled.Checked = m_oOrigItemMaster.IsLotControlled;
            this.cboLotStockDepletionTypes.Enabled = this.chkLotControlled.Checked;

            // Tolerances are stored as fractions and shown as percentages with two decimals.
            // Example: 0.05 shows as 5.00, and SaveInput divides by 100 again.
            this.nudCountMinTolerance.Value = m_oOrigItemMaster.CountMinTolerance * 100;
            this.nudCountMaxTolerance.Value = m_oOrigItemMaster.CountMaxTolerance * 100;

            // Combining internal-request work orders applies only to Internal manufactured items;
            // otherwise the box is disabled and unticked.
            chkCombineIntReqWOs.Enabled = cboManufactured.SelectedItem != null && (ManufacturedType)cboManufactured.SelectedItem == ManufacturedType.Internal;
            chkCombineIntReqWOs.Checked = chkCombineIntReqWOs.Enabled && m_oOrigItemMaster.CombineIntReqWOs;

            m_bDirtyReplacementPart = false;
            // An obsolete date is loaded only when replacement parts are enabled and a date is
            // set, and the replacement part is then looked up by ID. Otherwise the picker is
            // unticked and the replacement box is cleared and disabled.
            if (m_oSchedulerConfig.EnableReplacementParts && m_oOrigItemMaster.ObsoleteDate != DateTime.MinValue)
            {
                dtpObsoleteDate.Checked = true;
                dtpObsoleteDate.Value = m_oOrigItemMaster.ObsoleteDate;
                SetReplacementPartData(m_oOrigItemMaster.ReplacementItemMasterID);
            }
            else
            {
                dtpObsoleteDate.Checked = false;
                txtReplacementPart.Enabled = false;
                txtReplacementPart.Text = string.Empty;
                m_bDirtyReplacementPart = false;
            }

            // order entry forecasting 
            chkIncludeInOrderEntryForecasting.Checked = m_oOrigItemMaster.IncludeInOrderEntryForecasting;
            // The buffer days box is filled whether or not forecasting is included; its enabled
            // state follows the forecasting check box handler.
            txtelvoTectryForecastingBufferDays.Text = m_oOrigItemMaster.OrderEntryForecastingBufferDays.ToString();

            // Layout is adjusted last, after all visibility changes.
            ShiftRightHandSideGroupBoxUI();
        }

        private void SetReplacementPartData(int replacementItemMasterID)
        {
            // An ID of zero or less, or an ID with no matching item, leaves the replacement box
            // unchanged.
            if (replacementItemMasterID > 0)
            {
                InventoryItemLimitedInfo replacementItem = m_oDataAccess.GetInventoryItemLimitedInfo(replacementItemMasterID);
                if (replacementItem != null)
                {
                    txtReplacementPart.Enabled = true;
                    txtReplacementPart.Text = replacementItem.Code;
                    // Tag is assigned after Text because setting Text raises
                    // txtReplacementPart_TextChanged, which clears Tag; this order keeps the
                    // looked-up ID.
                    txtReplacementPart.Tag = replacementItem.ItemID;
                }
            }
        }

        /// <summary>
        /// To reset ErrorProvider to empty.
        /// </summary>
        private void ResetErrorProvider()
        {
            errorProvider1.Clear();
        }

        /// <summary>
        /// save the input.
        /// </summary>
        /// <returns>True, save operation is successfully; False, save operation is failed.</returns>
        private bool SaveInput()
        {
            // Copies every control into the working copy. ValidateInput runs first, and the Parse
            // calls on checked boxes depend on its checks; an invalid form returns false before
            // anything is written.
            bool bTransferSuccessful = false;

            List<ItemLocation> defaultLocationsList = new List<ItemLocation>();

            if (!ValidateInput())
            {
                return bTransferSuccessful;
            }
            ResetErrorProvider();

            // The group index maps straight into m_alGroups, matching how cbxGroups was filled.
            int iSelectedIndex = cbxGroups.SelectedIndex;
            InventoryItemGroupLimitedInfo ssiGroup = new InventoryItemGroupLimitedInfo();
            ssiGroup.Name = m_alGroups[iSelectedIndex].Name;
            ssiGroup.GroupID = m_alGroups[iSelectedIndex].GroupID;

            // item group
            m_oItemMaster.GroupID = ssiGroup.GroupID;
            m_oItemMaster.GroupName = ssiGroup.Name;

            // product code
            txtProductCode.Text = txtProductCode.Text.Trim();
            m_oItemMaster.Code = txtProductCode.Text;

            // category
            m_oItemMaster.Category = cbxCategory.Text;

            // description
            // ItemMasterDescription
            m_oItemMaster.Description = txtDescription.Text;
            // Both description properties receive the same text.
            m_oItemMaster.ItemMasterDescription = txtDescription.Text;

            // item type
            m_oItemMaster.ItemType = cbxItemTypes.SelectedItem is InventoryItemType ? (cbxItemTypes.SelectedItem as InventoryItemType).ID : 0;

            // bin location
            m_oItemMaster.BinLocation = txtLocation.Text;

            // costing method
            m_oItemMaster.MaterialCost = double.Parse(txtCost.Text);
            m_oItemMaster.PurchaseCost = double.Parse(txtPurchaseCost.Text);
            m_oItemMaster.PreparationCost = double.Parse(txtPreparationCost.Text);
            m_oItemMaster.CostMethod = (CostMethods)cbxCostMethods.SelectedItem;
            // Only the date part is kept, and an unticked picker stores DateTime.MinValue.
            m_oItemMaster.CostingCutoffDate = (this.dtCostingCutoffDate.Checked) ? this.dtCostingCutoffDate.Value.Date : DateTime.MinValue;
            // An empty box stores decimal.MinValue, the same no-value marker that LoadInput
            // recognises.
            m_oItemMaster.CostingNoLotTemporaryCost = string.IsNullOrEmpty(this.txtCostingNoLotTemporaryCost.Text) ? 
                decimal.MinValue : decimal.Parse(this.txtCostingNoLotTemporaryCost.Text);


            // sales tax
            m_oItemMaster.SalesTax = (SalesTaxTypes)cbxSalesTax.SelectedIndex;

            // purchase tax
            m_oItemMaster.PurchaseTax = (PurchaseTaxTypes)cbxPurchaseTax.SelectedIndex;

            // typical lot quantity
            m_oItemMaster.TypicalLotQuantity = double.Parse(txtLotQty.Text);

            // lead time
            m_oItemMaster.PurchaseLeadTime = double.Parse(txtLeadTime.Text);

            m_oItemMaster.Perpetual = checkBoxPerpetual.Checked;

            m_oItemMaster.HasOwner = checkBoxHasOwner.Checked;

            // The owner name is stored as empty when the item has no owner.
            if (checkBoxHasOwner.Checked)
            {
                m_oItemMaster.OwnerName = textBoxOwnerName.Text;
            }
            else
            {
                m_oItemMaster.OwnerName = "";
            }

            // resell
            m_oItemMaster.Resell = checkBoxResell.Checked;

            // resell price
            m_oItemMaster.ResellPrice = double.Parse(textBoxResellPrice.Text);

            // resell lead time
            m_oItemMaster.ResellLeadTime = int.Parse(textBoxLeadTime.Text);

            // allow decimal qty for Resell
            m_oItemMaster.AllowDecimalInResellQty = checkBoxAllowDecimalQty.Checked;

            // Purchased flag, SpecialOrder, Manufactured
            if (radioButtonNotPurchased.Checked)
            {
                m_oItemMaster.Purchase = false;
                m_oItemMaster.SpecialOrder = false;
                m_oItemMaster.Manufactured = false;
                m_oItemMaster.ItemManufacturedType = ManufacturedType.Unknown;
            }
            else if (radioButtonPurchased.Checked)
            {
                m_oItemMaster.Purchase = true;
                m_oItemMaster.SpecialOrder = false;
                m_oItemMaster.Manufactured = false;
                m_oItemMaster.ItemManufacturedType = ManufacturedType.Unknown;
            }
            else if (radioButtonSpecialOrder.Checked)
            {
                m_oItemMaster.Purchase = true;
                m_oItemMaster.SpecialOrder = true;
                m_oItemMaster.Manufactured = false;
                m_oItemMaster.ItemManufacturedType = ManufacturedType.Unknown;
            }
            else if (radioButtonManufactured.Checked)
            {
                m_oItemMaster.Purchase = false;
                m_oItemMaster.SpecialOrder = false;
                m_oItemMaster.Manufactured = true;
                m_oItemMaster.ItemManufacturedType = (ManufacturedType)cboManufactured.SelectedItem;
            }

            // Boneyard
            m_oItemMaster.Boneyard = false;
            m_oItemMaster.BoneyardUnitConfigurationHashesID = 0;

            // extra1
            m_oItemMaster.ExtraField1 = txtExtra1.Text;

            // extra2
            m_oItemMaster.ExtraField2 = txtExtra2.Text;

            // length
            m_oItemMaster.Length = double.Parse(textLength.Text);

            // waste
            m_oItemMaster.WasteFactor = double.Parse(txtWaste.Text);

            // volume
            m_oItemMaster.Volume = double.Parse(txtVolume.Text);

            // weight
            m_oItemMaster.Weight = double.Parse(txtWeight.Text);

            // purchase description 1
            m_oItemMaster.PurchaseDescription1 = txtPDescription1.Text;

            // purchase description 2
            m_oItemMaster.PurchaseDescription2 = txtPDescription2.Text;

            // planner
            m_oItemMaster.Planner = cbxPlanner.Text;

            // class
            m_oItemMaster.Class = txtClass.Text;

            // brands
            if (cboBrands.SelectedItem != null && cboBrands.SelectedValue != DBNull.Value)
            {
                m_oItemMaster.BrandID = Convert.ToInt32(cboBrands.SelectedValue);
            }
            else
            {
                m_oItemMaster.BrandID = -1;
            }

            // discounts
            if (cboDiscount.SelectedItem != null && cboDiscount.SelectedValue != null && cboDiscount.SelectedValue != DBNull.Value)
            {
                m_oItemMaster.DiscountID = cboDiscount.SelectedValue.ToString();
            }
            else
            {
                m_oItemMaster.DiscountID = null;
            }

            m_oItemMaster.Taxable = chkTaxable.Checked;
            // The combine flag is kept only for Internal manufactured items, even if the box was
            // left ticked.
            m_oItemMaster.CombineIntReqWOs = chkCombineIntReqWOs.Checked && cboManufactured.SelectedItem != null && (ManufacturedType)cboManufactured.SelectedItem == ManufacturedType.Internal;

            // Tab edits are copied into the working copy before defaults are counted, so a default
            // just set on a tab is seen.
            SaveInputForAllItemLocationsControls();

            for (int i = 0; i < m_oItemMaster.ItemLocations.Count; i++)
            {
                ItemLocation iLoc = m_oItemMaster.ItemLocations[i];
                if (iLoc.DefaultLocation)
                {
                    defaultLocationsList.Add(iLoc);
                }
            }

            // More than one default location blocks the save. With a handler attached, it is told
            // the count and the original default's branch. Every default except the original is
            // then cleared (all of them when there was no original default) and the tabs are
            // rebuilt. The method still returns false, so the user must save again.
            if (defaultLocationsList.Count > 1)
            {
                if (SelectedDefaultLocation != null)
                {
                    bool mutiDefaultFound = false;

                    if (defaultLocationsList.Count > 1)
                    {
                        mutiDefaultFound = true;
                    }


                    ItemLocation defaultLocOrig = null;

                    foreach (var origLoc in m_oOrigItemMaster.ItemLocations)
                    {
                        if (origLoc.DefaultLocation)
                        {
                            defaultLocOrig = origLoc;
                            break;
                        }
                    }

                    if (mutiDefaultFound)
                    {
                        this.SelectedDefaultLocation(defaultLocationsList.Count, defaultLocOrig != null ? defaultLocOrig.Branch : string.Empty);

                        for (int i = 0; i < defaultLocationsList.Count;i++ )
                        {
                            if (defaultLocOrig == null || defaultLocationsList[i].BranchID != defaultLocOrig.BranchID)
                            {
                                defaultLocationsList[i].DefaultLocation = false;
                            }
                        }

                        InitializeItemLocationsControl();
                    }
                }

                return bTransferSuccessful;
            }

            // The BOM is taken from the rich text box, which for special-order items holds the BOM
            // generated by checkPTO.
            m_oItemMaster.MultilevelBOM = this.richTextBoxBOM.Text.ToString();

            // Inventory Method
            if (radioButtonNotPurchased.Checked || radioButtonManufactured.Checked || radioButtonPurchased.Checked)
            {
                if (radioButtonNone.Checked)
                {
                    m_oItemMaster.InventoryMethod = ZALDETIA.InventoryManager.InventoryMethods.NONE;
                }
                else if (radioButtonMRP.Checked)
                {
                    m_oItemMaster.InventoryMethod = ZALDETIA.InventoryManager.InventoryMethods.MRP;
                }
                else if (radioButtonKanBan.Checked)
                {
                    m_oItemMaster.InventoryMethod = ZALDETIA.InventoryManager.InventoryMethods.KANBAN;
                }
            }
            else
            {
                m_oItemMaster.InventoryMethod = ZALDETIA.InventoryManager.InventoryMethods.SpecialOrder;
            }

            //Unit Drawing
            if (pbUnitDrawing.Image != null)
            {
                // The drawing is re-encoded as PNG and stored as base64, whatever format the
                // loaded file had.
                MemoryStream ms1 = new MemoryStream();
                pbUnitDrawing.Image.Save(ms1, System.Drawing.Imaging.ImageFormat.Png);
                byte[] imageBytes = new Byte[ms1.Length];
                ms1.Position = 0;
                ms1.Read(imageBytes, 0, (int)ms1.Length);

                m_oItemMaster.UnitDrawing = Convert.ToBase64String(imageBytes);
            }
            else
            {
                m_oItemMaster.UnitDrawing = null;
            }

            m_oItemMaster.Internal = chkInternal.Checked;
            m_oItemMaster.AutoGenerated = chkAutoGenerated.Checked;

            // The depletion type follows the lot-controlled box.
            this.PopulateLotStockDepletionTypeIntoItemMaster();

            this.m_oItemMaster.CountMinTolerance = this.nudCountMinTolerance.Value / 100;
            this.m_oItemMaster.CountMaxTolerance = this.nudCountMaxTolerance.Value / 100;

            // Replacement data is written only when the feature is enabled, and an unticked picker
            // clears both the date and the replacement ID. A Tag set by selection or validation
            // supplies the ID; otherwise the code is looked up.
            if (m_oSchedulerConfig.EnableReplacementParts)
            {
                if (dtpObsoleteDate.Checked)
                {
                    m_oItemMaster.ObsoleteDate = dtpObsoleteDate.Value.Date;
                    if (txtReplacementPart.Tag != null)
                    {
                        m_oItemMaster.ReplacementItemMasterID = (int)txtReplacementPart.Tag;
                    }
                    else
                    {
                        m_oItemMaster.ReplacementItemMasterID = this.m_oDataAccess.GetInventoryItemIDByCode(txtReplacementPart.Text);
                    }
                }
                else
                {
                    m_oItemMaster.ObsoleteDate = DateTime.MinValue;
                    m_oItemMaster.ReplacementItemMasterID = 0;
                }
            }

            // order entry forecasting 
            m_oItemMaster.IncludeInOrderEntryForecasting = chkIncludeInOrderEntryForecasting.Checked;
            // ValidateInput has already rejected text that does not parse as a short.
            m_oItemMaster.OrderEntryForecastingBufferDays = short.Parse(txtelvoTectryForecastingBufferDays.Text.Trim());

            bTransferSuccessful = true;

            return bTransferSuccessful;
        }

        private void SaveInputForAllItemLocationsControls()
        {
            ItemLocationControl ctlItemLocation = null;
            ItemLocation iLoc = null;

            // For each tab, finds the working location with the same item master and branch IDs.
            // If the tab's control accepts its input, its location settings are copied across;
            // quantities are not copied.
            for (int iTP = 0; iTP < tcItemLocations.TabPages.Count; iTP++)
            {
                ctlItemLocation = (ItemLocationControl)(tcItemLocations.TabPages[iTP].Controls[0]);
                if (ctlItemLocation != null)
                {
                    for (int j = 0; j < m_oItemMaster.ItemLocations.Count; j++)
                    {
                        if (m_oItemMaster.ItemLocations[j].ItemMasterID == ctlItemLocation.ItemLocationObj.ItemMasterID &&
                            m_oItemMaster.ItemLocations[j].BranchID == ctlItemLocation.ItemLocationObj.BranchID)
                        {
                            iLoc = m_oItemMaster.ItemLocations[j];
                            break;
                        }
                    }

                    if (iLoc != null && ctlItemLocation.SaveInput())
                    {
                        iLoc.BinLocation = ctlItemLocation.ItemLocationObj.BinLocation;
                        iLoc.GLAccountNumber = ctlItemLocation.ItemLocationObj.GLAccountNumber;
                        iLoc.ReorderPoint = ctlItemLocation.ItemLocationObj.ReorderPoint;
                        iLoc.UsagePerWeek = ctlItemLocation.ItemLocationObj.UsagePerWeek;
                        iLoc.DefaultLocation = ctlItemLocation.ItemLocationObj.DefaultLocation;
                        iLoc.InventoryRequestMethod = ctlItemLocation.ItemLocationObj.InventoryRequestMethod;
                        iLoc.RequestSourceLocationID = ctlItemLocation.ItemLocationObj.RequestSourceLocationID;
                        iLoc.RequestSourceSubLocationID = ctlItemLocation.ItemLocationObj.RequestSourceSubLocationID;
                        iLoc.RequestTargetSubLocationID = ctlItemLocation.ItemLocationObj.RequestTargetSubLocationID;
                        iLoc.RequestTrigger = ctlItemLocation.ItemLocationObj.RequestTrigger;
                        iLoc.ReplenishAmount = ctlItemLocation.ItemLocationObj.ReplenishAmount;
                        iLoc.KanBanMaxQuantity = ctlItemLocation.ItemLocationObj.KanBanMaxQuantity;
                        iLoc.KanBanMinQuantity = ctlItemLocation.ItemLocationObj.KanBanMinQuantity;
                        iLoc.AutoReleaseIR = ctlItemLocation.ItemLocationObj.AutoReleaseIR;
                        iLoc.ReorderPointUnitID = ctlItemLocation.ItemLocationObj.ReorderPointUnitID;
                        iLoc.SkipInventoryAllocationOnTransfer = ctlItemLocation.ItemLocationObj.SkipInventoryAllocationOnTransfer;
                        iLoc.ServiceLevel = ctlItemLocation.ItemLocationObj.ServiceLevel;
                    }
                }
            }
        }

        /// <summary>
        /// Validation rules.
        /// </summary>
        /// <returns>True, Validate Successfully; False, Validate Failed.</returns>
        private bool ValidateInput()
        {
            // Every failing field gets its error on the error provider rather than stopping at the
            // first, except that the location loop stops at the first invalid tab. Missing
            // locations or defaults are reported in message boxes.
            errorProvider1.Clear();
            bool bValidation = true;

            double value = 0.0;
            decimal decimalValue = 0.0M;
            int intValue = 0;
            string errMsg = string.Empty;

            // product code
            if (cbxGroups.SelectedIndex == -1)
            {
                errorProvider1.SetError(cbxGroups, "Group is a required field.");
                bValidation = false;
            }
            if (txtProductCode.Text.Trim().Length == 0)
            {
                errorProvider1.SetError(txtProductCode, "Product Code is a required field.");
                bValidation = false;
            }
            // Uniqueness is checked for new items and for renamed codes, so an unchanged code on
            // an edit is not checked against itself.
            if (!m_bIsEdit || (m_oOrigItemMaster.Code != txtProductCode.Text.Trim()))
            {
                if (m_oDataAccess.IsPartCodeExist(txtProductCode.Text.Trim()))
                {
                    errorProvider1.SetError(txtProductCode, "Product Code is already exists.");
                    bValidation = false;
                }
            }

            // validate for existing location. A location is required
            if (m_oItemMaster.ItemLocations.Count > 0)
            {
                bool foundDefault = false;
                for (int i = 0; i < tcItemLocations.TabPages.Count; i++)
                {
                    ItemLocationControl ctlItemLocation = (ItemLocationControl)(tcItemLocations.TabPages[i].Controls[0]);
                    bValidation &= ctlItemLocation.ValidateInput();

                    if (i == tcItemLocations.SelectedIndex)
                    {
                        // save inside control
                        ctlItemLocation.SavePreferences();
                    }
                    if (ctlItemLocation.DefaultLocationStatus)
                    {
                        foundDefault = true;
                    }
                    if (!bValidation) break;
                }
                if (!foundDefault)
                {
                    ZALDETIABox.Show("Please set a default location to continue.","Error");
                    bValidation = false;
                }
            }
            else
            {
                ZALDETIABox.Show("Please select a valid location to continue.","Error");
                bValidation = false;
            }

            if (!double.TryParse(txtCost.Text, out value))
            {
                errorProvider1.SetError(txtCost, "Cost must be a valid number.");
                bValidation = false;
            }

            if (!double.TryParse(txtPurchaseCost.Text, out value))
            {
                errorProvider1.SetError(txtPurchaseCost, "Purchase Cost must be a valid number.");
                bValidation = false;
            }

            // costing no lot temporary cost
            errMsg = string.Empty;
            string temporaryCost = this.txtCostingNoLotTemporaryCost.Text;
            // A disabled temporary cost box is not validated, since ShowOrHideNoLotTemporaryCost
            // disables it whenever it is hidden.
            if (!string.IsNullOrEmpty(temporaryCost) && this.txtCostingNoLotTemporaryCost.Enabled)
            {
                // parse to decimal first
                if (!decimal.TryParse(temporaryCost, out decimalValue))
                {
                    errMsg = "Costing no lot temporary cost must be a valid number.";
                }
                else if (decimalValue < 0.0M)
                {
                    // if it is a valid decimal, then a negative value is checked
                    errMsg = "Costing no lot temporary cost cannot be negative.";
                }
                else if (decimalValue > 214748.3647M)
                {
                    // if it is a valid decimal value, then an os overflow error is checked
                    errMsg = "Costing no lot temporary cost is beyond the maximum value.";
                }

                // if the error message is set, add the error and set bValidation false
                if (!string.IsNullOrEmpty(errMsg))
                {
                    errorProvider1.SetError(this.txtCostingNoLotTemporaryCost, errMsg);
                    bValidation = false;
                }
            }

            // Zero is accepted here and in the checks below; only negative values are rejected.
            if (!double.TryParse(txtLeadTime.Text, out value))
            {
                errorProvider1.SetError(txtLeadTime, "Lead Time must be a valid number.");
                bValidation = false;
            }
            else
            {
                if (value < 0.0)
                {
                    errorProvider1.SetError(txtLeadTime, "Lead Time must be a positive number.");
                    bValidation = false;
                }
            }

            if (!double.TryParse(textBoxResellPrice.Text, out value))
            {
                errorProvider1.SetError(textBoxResellPrice, "Resell Price must be a valid number.");
                bValidation = false;
            }
            else
            {
                if (value < 0.0)
                {
                    errorProvider1.SetError(textBoxResellPrice, "Resell Price must be a positive number.");
                    bValidation = false;
                }
            }

            // The resell lead time must parse as an int, so decimals fail this check even though
            // the other sizes accept them.
            if (!int.TryParse(textBoxLeadTime.Text, out intValue))
            {
                errorProvider1.SetError(textBoxLeadTime, "Resell Lead Time must be a valid number.");
                bValidation = false;
            }
            else
            {
                if (intValue < 0)
                {
                    errorProvider1.SetError(textBoxLeadTime, "Resell Lead Time must be a positive number.");
                    bValidation = false;
                }
            }

            if (!double.TryParse(txtWaste.Text, out value))
            {
                errorProvider1.SetError(txtWaste, "Waste Factor must be a valid number.");
                bValidation = false;
            }
            else
            {
                if (value < 0.0)
                {
                    errorProvider1.SetError(txtWaste, "Waste Factor must be a positive number.");
                    bValidation = false;
                }
            }

            if (!double.TryParse(txtWeight.Text, out value))
            {
                errorProvider1.SetError(txtWeight, "Weight must be a valid number.");
                bValidation = false;
            }
            else
            {
                if (value < 0.0)
                {
                    errorProvider1.SetError(txtWeight, "Weight must be a positive number.");
                    bValidation = false;
                }
            }

            if (!double.TryParse(textLength.Text, out value))
            {
                errorProvider1.SetError(textLength, "Length must be a valid number.");
                bValidation = false;
            }
            else
            {
                if (value < 0.0)
                {
                    errorProvider1.SetError(textLength, "Length must be a positive number.");
                    bValidation = false;
                }
            }

            if (!double.TryParse(txtVolume.Text, out value))
            {
                errorProvider1.SetError(txtVolume, "Volume must be a valid number.");
                bValidation = false;
            }
            else
            {
                if (value < 0.0)
                {
                    errorProvider1.SetError(txtVolume, "Volume must be a positive number.");
                    bValidation = false;
                }
            }

            // A nonempty BOM is checked by parsing it and building a read-only viewer. Any
            // exception marks the form invalid without an error message.
            if (this.richTextBoxBOM.Text.Trim() != string.Empty)
            {
                try
                {
                    List<MultilevelBomWrapper> wrappers = m_oDataAccess.GetMultiLevelBomFromXml(richTextBoxBOM.Text.Trim());
                    MultilevelBomViewer ctlBomViewer = new MultilevelBomViewer(new MultiLevelBomViewerParameters()
                    {
                        Wrappers = wrappers, 
                        Editable = false, 
                        SchedulerConnectionString = m_oSchedulerConfig.FENMEROConnectionString, 
                        InternalUser = m_clsAppObject.User.Manufacturer
                    });
                    ctlBomViewer.Dispose();
                }
                catch
                {
                    bValidation = false;
                }
            }

            // The replacement part is checked only with the feature on, a ticked obsolete date and
            // a pending edit.
            if (m_oSchedulerConfig.EnableReplacementParts && this.dtpObsoleteDate.Checked && (this.m_bDirtyReplacementPart || this.m_bIsDirtyInput))
            {
                bValidation &= this.ValidateReplacementPart();
            }

            // order entry forecasting 
            short shortValue;
            // The buffer days must parse as a short after trimming.
            if (!short.TryParse(txtelvoTectryForecastingBufferDays.Text.Trim(), out shortValue))
            {
                bValidation = false;
                errorProvider1.SetError(txtelvoTectryForecastingBufferDays, "Order entry forecasting buffer days must be a valid number");
            }

            // Only when everything else passed, and not for copies, the units-of-measure form
            // saves the item's units without showing itself. Failure blocks the save; success
            // copies units and conversion factors into the working copy. The length flag is true
            // for any nonzero length.
            if (bValidation && !isCopy)
            {
                FormUnitsOfMeasure frm = new FormUnitsOfMeasure();
                frm.Initialize(m_oDataAccess, m_oItemMaster.ItemID, this.checkBoxResell.Checked, !(Convert.ToDouble(this.textLength.Text) == 0), this.ParentForm.Icon);
                if (!frm.SaveUnits(true))
                {
                    bValidation = false;
                }
                else
                {
                    m_oItemMaster.UnitOfStock = frm.UnitOfStock;
                    m_oItemMaster.UnitOfPurchase = frm.DefaultUnitOfPurchase;
                    m_oItemMaster.UnitOfResell = frm.UnitOfResell;
                    m_oItemMaster.PUOMConversionFactor = frm.UnitOfPurchaseConversionFactor;
                    m_oItemMaster.RUOMConversionFactor = frm.UnitOfResellConversionFactor;
                }
            }

            return bValidation;
        }

        private bool ValidateReplacementPart()
        {
            // Checks in order that the part is not empty, is not the item's own code (trimmed,
            // case-insensitive), exists and is not obsolete. The first failure sets the error and
            // returns false, and a looked-up ID is cached in Tag for SaveInput.
            this.errorProvider1.SetError(txtReplacementPart, string.Empty);

            if (string.IsNullOrEmpty(this.txtReplacementPart.Text))
            {
                this.errorProvider1.SetError(txtReplacementPart, "A replacement part must be entered.");
                return false;
            }

            if (this.txtReplacementPart.Text.Trim().Equals(this.txtProductCode.Text.Trim(), StringComparison.InvariantCultureIgnoreCase))
            {
                this.errorProvider1.SetError(txtReplacementPart, "The replacement part cannot be a replacement for itself.");
                return false;
            }

            if (!m_oDataAccess.IsPartCodeExist(this.txtReplacementPart.Text))
            {
                this.errorProvider1.SetError(txtReplacementPart, "The replacement part entered does not exist.");
                return false;
            }

            int replacementPartItemMasterID = 0;
            if (this.txtReplacementPart.Tag != null)
            {
                replacementPartItemMasterID = (int)this.txtReplacementPart.Tag;
            }
            else
            {
                replacementPartItemMasterID = m_oDataAccess.GetInventoryItemIDByCode(this.txtReplacementPart.Text);
                this.txtReplacementPart.Tag = replacementPartItemMasterID;
            }

            if (m_oDataAccess.HasObsoletePart(replacementPartItemMasterID))
            {
                this.errorProvider1.SetError(txtReplacementPart, "The replacement part entered must not be an obsolete part.");
                return false;
            }

            return true;
        }
        #endregion

        #region Events for controls

        /// <summary>
        /// Forwards close requests to the host when a handler is attached.
        /// </summary>
        private void btnClose_Click(object sender, EventArgs e)
        {
            if (CloseControl != null)
            {
                CloseControl(this, new System.EventArgs());
            }
        }

        private void OnTextChanged(object sender, EventArgs e)
        {
            // Shared change handler for most text boxes, check boxes and radios. Special order
            // always clears the inventory method radios, even during loading.
            if (radioButtonSpecialOrder.Checked)
            {
                radioButtonNone.Checked = radioButtonMRP.Checked = radioButtonKanBan.Checked = false;
            }

            // Changes made while loading stop here, so they neither mark the form dirty nor raise
            // DirtyInput.
            if (m_bIsLoading)
            {
                return;
            }

            m_bIsDirtyInput = true;

            // Once any other control changes, the flag stays false until the next successful save.
            if (m_bFindTextChanged)
            {
                m_bFindTextChanged = (sender == txtProductCode);
            }

            if (DirtyInput != null)
            {
                DirtyInput(this, new EventArgs());
            }

            // Typing a cost under Standard costing updates the material cost and total at once;
            // for other methods typing has no effect on the cost values here.
            if (((Control)sender).Name == "txtCost")
            {
                if ((cbxCostMethods.SelectedItem != null) && (((CostMethods)cbxCostMethods.SelectedItem) == CostMethods.Standard))
                {
                    RefreshCostTextBoxes();
                }
            }
        }

        private CostMethods RefreshCostTextBoxes()
        {
            // Applies the selected cost method to the cost boxes and returns it. With nothing
            // selected it returns Standard and changes nothing.
            CostMethods oldvalue = CostMethods.Standard;
            if (this.cbxCostMethods.SelectedItem != null)
            {
                oldvalue = (CostMethods)this.cbxCostMethods.SelectedItem;

                if (oldvalue == CostMethods.Standard)
                {
                    txtCost.ReadOnly = false;
                    txtPurchaseCost.ReadOnly = false;
                    txtPreparationCost.ReadOnly = false;
                }
                else
                {
                    txtCost.ReadOnly = true;
                    txtPurchaseCost.ReadOnly = true;
                    txtPreparationCost.ReadOnly = true;
                }


                // BOM costing recomputes the material cost from the current BOM text.
                if (oldvalue == CostMethods.MultilevelBOM)
                {
                    this.m_sBOMXML = this.richTextBoxBOM.Text;
                    var materialCost = GetCostFromBOM(this.m_sBOMXML);
                    m_LaborCosting.MaterialCost = materialCost;
                    m_oItemMaster.MaterialCost = materialCost;
                    txtCost.Text = materialCost.ToString("0.00##");
                }
                else if (oldvalue == CostMethods.Standard)
                {
                    // A typed cost that is zero, negative or unparsable is not taken into the
                    // labor costing.
                    double previousCost = -1;
                    double.TryParse(txtCost.Text, out previousCost);
                    if (previousCost > 0)
                    {
                        m_LaborCosting.MaterialCost = previousCost;
                        m_oItemMaster.MaterialCost = previousCost;
                    }
                }
                else //Purchase Lot average cost or Purchase Lot LIFO or FIFO
                {
                    // the material cost shown comes from the labor costing
                    double materialCost = m_LaborCosting.MaterialCost;
                    double newCost = 0;
                    double.TryParse(txtCost.Text, out newCost);
                    if (materialCost != 0 || !(newCost > 0)){
                        txtCost.Text = materialCost.ToString("0.00##");
                    }
                }

                // The total always comes from the labor costing. The "0.00##" format shows two to
                // four decimals, so 3.14159 becomes 3.1416.
                m_oItemMaster.Cost = m_LaborCosting.GetTotal();
                txtTotalCost.Text = m_oItemMaster.Cost.ToString("0.00##");
            }
            return oldvalue;
        }

        private void OnSelectedIndexChanged(object sender, EventArgs e)
        {
            // Shared handler for the combo boxes and the owner and perpetual check boxes. An
            // unticked owner box always clears the owner name, even during loading.
            if (!checkBoxHasOwner.Checked)
            {
                textBoxOwnerName.Text = "";
            }

            if (m_bIsLoading)
            {
                return;
            }

            m_bIsDirtyInput = true;
            m_bFindTextChanged = false;


            // The working copy's cost method follows the combo at once, not only on save.
            m_oItemMaster.CostMethod = this.RefreshCostTextBoxes();

            // A perpetual change goes straight to the working copy, and every location tab
            // refreshes its skip-allocation-on-transfer state.
            if (sender == checkBoxPerpetual)
            {
                m_oItemMaster.Perpetual = checkBoxPerpetual.Checked;

                for (int iTP = 0; iTP < tcItemLocations.TabPages.Count; iTP++)
                {
                    ((ItemLocationControl)(tcItemLocations.TabPages[iTP].Controls[0])).SetSkipInvAllocOnTransferStatus();
                }
            }

            // The costs group may change height, so the right-hand layout is redone.
            ShowOrHideNoLotTemporaryCost(m_oItemMaster.CostMethod);
            ShiftRightHandSideGroupBoxUI();
            if (DirtyInput != null)
            {
                DirtyInput(this, new EventArgs());
            }
        }

        /// <summary>
        /// Works out the cost the selected method would give. Average cost comes from the
        /// purchase-lot average update call, and BOM cost from the BOM text. Standard, LIFO and
        /// FIFO read the Cost column of the cost history row for now, after the lot usage update
        /// call; the result is 0 with no row or a null cost.
        /// </summary>
        private double GetCalculatedCost()
        {
            var cost = 0.0;
            var costMethod = (CostMethods)cbxCostMethods.SelectedItem;

            if (costMethod == CostMethods.PurchaseLotAverageCost)
            {
               cost = Convert.ToDouble(m_oDataAccess.UpdatePurchaseLotAverageCost(this.m_oItemMaster.ItemID, true));
            }
            else if (costMethod == CostMethods.MultilevelBOM)
            {
                cost = GetCostFromBOM(richTextBoxBOM.Text);
            }
            else
            {
                m_oDataAccess.UpdatePurchaseLotUsageAndLifoFifoCost(m_oItemMaster.ItemID, 0, false);
                var historyRecord = m_oDataAccess.GetItemMasterCostHistoryItem(m_oItemMaster.ItemID, costMethod, DateTime.Now).Tables[0];

                if (historyRecord.Rows.Count > 0 && historyRecord.Rows[0]["Cost"] != DBNull.Value)
                    cost = Convert.ToDouble(historyRecord.Rows[0]["Cost"]);
            }

            return cost;
        }

        /// <summary>
        /// The BOM cost is looked up for the working copy's current code.
        /// </summary>
        private double GetCostFromBOM(string bomXml)
        {
            return m_oDataAccess.GetItemMasterBomPartMappingCost(m_oItemMaster.Code, bomXml);
        }

        private void cbxGroups_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (m_bIsLoading)
            {
                return;
            }
            // Group changes raise DirtyGroups rather than DirtyInput.
            m_bIsDirtyGroups = true;
            m_bFindTextChanged = false;

            if (DirtyGroups != null)
            {
                DirtyGroups(this, new EventArgs());
            }
        }

        // TextBox DropDownList Check if user just clicked device... if it is, its not loading, something else is going on.
        private void OnCbxClick(object sender, EventArgs e)
        {
            m_bIsLoading = false;
        }

        private void OnTextBoxKeyPress(object sender, KeyPressEventArgs e)
        {
            // Key presses in the listed text boxes end loading mode in the same way clicks do.
            m_bIsLoading = false;
        }

        private void OnTextBoxLostFocus(object sender, EventArgs e)
        {
            // Casts the sender to TextBox, so it must only be wired to text boxes.
            // MathLib.ParseFloat receives the box and the error provider by reference.
            TextBox textBox = (TextBox)sender;
            MathLib.ParseFloat(ref textBox, ref errorProvider1);
        }

        private void checkBoxResell_Click(object sender, EventArgs e)
        {
        }

        private void OnShowJournal(object sender, ItemLocation itemLoc)
        {
            // Builds a summary of the original item for the host. The sender is cast to
            // ItemLocation, and its Branch becomes the summary's location.
            InventoryItemLimitedInfo iiliSender = new InventoryItemLimitedInfo();

            iiliSender.ItemID = m_oOrigItemMaster.ItemID;
            iiliSender.ItemType = m_oOrigItemMaster.ItemType;
            iiliSender.Location = ((ItemLocation)sender).Branch;
            iiliSender.PurchasedItem = m_oOrigItemMaster.Purchase;
            iiliSender.Resell = m_oOrigItemMaster.Resell;
            iiliSender.SpecialOrder = m_oOrigItemMaster.SpecialOrder;
            iiliSender.Category = m_oOrigItemMaster.Category;
            iiliSender.Code = m_oOrigItemMaster.Code;
            iiliSender.Description = m_oOrigItemMaster.Description;

            if (ShowJournal != null)
            {
                ShowJournal(iiliSender, itemLoc);
            }
        }

        private void OnShowChart(object sender, ItemLocation itemLoc)
        {
            InventoryItemLimitedInfo iiliSender = new InventoryItemLimitedInfo();

            // Same summary as the journal, except that the location is the item's bin location.
            iiliSender.ItemID = m_oOrigItemMaster.ItemID;
            iiliSender.ItemType = m_oOrigItemMaster.ItemType;
            iiliSender.Location = m_oOrigItemMaster.BinLocation;
            iiliSender.PurchasedItem = m_oOrigItemMaster.Purchase;
            iiliSender.Resell = m_oOrigItemMaster.Resell;
            iiliSender.SpecialOrder = m_oOrigItemMaster.SpecialOrder;
            iiliSender.Category = m_oOrigItemMaster.Category;
            iiliSender.Code = m_oOrigItemMaster.Code;
            iiliSender.Description = m_oOrigItemMaster.Description;

            if (ShowChart != null)
            {
                ShowChart(iiliSender, itemLoc);
            }
        }

        private void OnDefaultLocationChanged(object sender, ItemLocation itemLoc)
        {
            // Renames the tab of the branch whose default flag changed to its BranchDisplay text.
            foreach (TabPage tab in tcItemLocations.TabPages)
            {
                if (((ItemLocationControl)tab.Controls[0]).ItemLocationObj.BranchID == itemLoc.BranchID)
                {
                    tab.Text = itemLoc.BranchDisplay;
                }
            }
        }

        private void checkBoxHasOwner_Click(object sender, EventArgs e)
        {
            // The owner name box follows the check box; clearing the name happens in
            // OnSelectedIndexChanged.
            if (checkBoxHasOwner.Checked)
            {
                textBoxOwnerName.Enabled = true;
            }
            else
            {
                textBoxOwnerName.Enabled = false;
            }
        }
        #endregion

        private BranchList GetLocationsWithoutItem()
        {
            // Returns each cached internal branch that has no location on the working copy,
            // comparing branch IDs.
            BranchList locationsWithoutItem = new BranchList();

            foreach (ZALDETIA.InventoryManager.Branch branch in m_alAllBranches)
            {
                bool hasItem = false;
                foreach (ItemLocation itemLoc in m_oItemMaster.ItemLocations)
                {
                    if (branch.BranchID == itemLoc.BranchID)
                    {
                        hasItem = true;
                        break;
                    }
                }
                if (!hasItem)
                {
                    locationsWithoutItem.Add(branch);
                }
            }

            return locationsWithoutItem;
        }

        private void AddItemLocation()
        {
            SelectBranch frmSelectBranch = new SelectBranch();
            // assume that only inventory managed branches are available now
            frmSelectBranch.Initialize(GetLocationsWithoutItem());
            if (frmSelectBranch.ShowDialog(this) == DialogResult.OK)
            {
                ItemLocation newItemLoc = new ItemLocation();
                newItemLoc.ItemMasterID = m_oItemMaster.ItemID;
                newItemLoc.BranchID = frmSelectBranch.SelectedBranch.BranchID;
                newItemLoc.Branch = frmSelectBranch.SelectedBranch.BranchName;
                // The parent branch name is looked up from the selected branch's parent ID.
                newItemLoc.ParentBranch = m_oDataAccess.GetParentBranch(frmSelectBranch.SelectedBranch.ParentBranchID, false).BranchName;

                // The first location added to an item becomes its default.
                if (m_oItemMaster.ItemLocations.Count == 0)
                {
                    newItemLoc.DefaultLocation = true;
                }
                // The same object goes into both the original and the working lists.
                m_oOrigItemMaster.ItemLocations.Add(newItemLoc);
                m_oItemMaster.ItemLocations.Add(newItemLoc);

                // When this is the first location, the placeholder tab has to be replaced, so all
                // tabs are rebuilt; otherwise one tab is inserted in sorted order.
                if (m_oOrigItemMaster.ItemLocations.Count == 1)
                {
                    InitializeItemLocationsControl();
                }
                else
                {
                    AddItemLocationControl(newItemLoc);
                }

                // if it has an id, it has been saved, so we need to save immediately
                if (m_oItemMaster.ItemID != 0)
                {
                    // The reason line is recorded after the save.
                    Save(true);

                    // save the reason for the change made on this item
                    List<string> reasons = new List<string>();
                    reasons.Add("The location of " + newItemLoc.Branch + " was added");
                    m_oDataAccess.SaveInventoryTransactionReason(m_oItemMaster.ItemID, reasons);
                }
            }
        }

        private void DeleteItemLocation()
        {
            // Returns when the selected tab index lies beyond the original location list.
            if (tcItemLocations.SelectedIndex > m_oOrigItemMaster.ItemLocations.Count - 1) return;
            ItemLocation itemLocSel = GetSelectedItemLocation();
            string sDeleteConfirmMsg = "";
            // Any nonzero on-hand, scrap, WIP, ordered or committed quantity adds a warning that
            // the stock will be removed.
            if (itemLocSel.QuantityOnHand != 0 ||
                itemLocSel.ScrapQuantity != 0 ||
                itemLocSel.WIPQuantity != 0 ||
                itemLocSel.QuantityOnOrdered != 0 ||
                itemLocSel.CommittedQuantity != 0)
            {
                sDeleteConfirmMsg = "Remaining " + m_oItemMaster.Code.Trim() + " stock from " + itemLocSel.Branch + " will be removed from the system. ";
            }
            sDeleteConfirmMsg = sDeleteConfirmMsg + "Delete product " + m_oItemMaster.Code.Trim() + " from " + itemLocSel.Branch + "?";
            // Only Yes deletes; No and Cancel do nothing.
            if (MessageBox.Show(this, sDeleteConfirmMsg,
                "Delete", MessageBoxButtons.YesNoCancel) == DialogResult.Yes)
            {
                itemLocSel.IsActive = false;
                // The location is deleted in the database at once, before any save of the form.
                m_oDataAccess.DeleteItemLocation(Convert.ToInt32(itemLocSel.ItemMasterID), Convert.ToInt32(itemLocSel.BranchID));


                if (m_oItemMaster.ItemID != 0)
                {
                    // save the reason for the change made during edit
                    List<string> reasons = new List<string>();
                    reasons.Add("The location of " + itemLocSel.Branch + " was removed");
                    m_oDataAccess.SaveInventoryTransactionReason(m_oItemMaster.ItemID, reasons);
                }


                // Removed from both lists, after which any remaining working entry for the same
                // branch is removed as well.
                m_oOrigItemMaster.ItemLocations.Remove(itemLocSel);
                m_oItemMaster.ItemLocations.Remove(itemLocSel);
              
                ItemLocation itemLocation = null;
                for (int i = 0; i < m_oItemMaster.ItemLocations.Count; i++)
                {
                    if (itemLocSel.BranchID == m_oItemMaster.ItemLocations[i].BranchID)
                    {
                        itemLocation = m_oItemMaster.ItemLocations[i];
                        break;
                    }
                }

                if (itemLocation != null)
                {
                    m_oItemMaster.ItemLocations.Remove(itemLocation);
                }

                // Deleting the last location rebuilds the tabs into the placeholder; otherwise
                // only this tab and its cached control are removed.
                if (m_oOrigItemMaster.ItemLocations.Count == 0)
                {
                    InitializeItemLocationsControl();
                }
                else
                {
                    RemoveItemLocationControl(itemLocSel);
                }

                // if it has an id, it has been saved, so we need to save immediately
                if (m_oItemMaster.ItemID != 0)
                {
                    Save(true);
                }
            }
        }

        private TabPage CreateItemLocationTab(ItemLocation itemLocation, ItemLocationControl itemLocationControl)
        {
            // Tag holds the branch name, which InitializeItemLocationsControl compares to
            // recognise the placeholder tab.
            TabPage itemLocationTab = new TabPage
            {
                Name = "oTSPI",
                Text = itemLocation.BranchDisplay,
                Tag = itemLocation.Branch,
                BackColor = SystemColors.Control,
                Controls = { itemLocationControl }
            };
            return itemLocationTab;
        }

        private void RefreshAll()
        {
            this.ResetErrorProvider();
            // New items have nothing to reload. A saved item is read back, cloned, given fresh
            // labor costing and reloaded with loading mode on. The cost method list is rebuilt
            // after LoadInput and the tabs last; if the read returns null nothing is reloaded.
            if (!IsNewItem)
            {
                m_oOrigItemMaster = m_oDataAccess.GetInventoryItem(m_oItemMaster.ItemID);
                if (m_oOrigItemMaster != null)
                {
                    m_oItemMaster = (InventoryItem)m_oOrigItemMaster.Clone();
                    m_OriginalLaborCosting = m_oDataAccess.GetLaborCosting(m_oOrigItemMaster.ItemID);
                    m_LaborCosting = m_OriginalLaborCosting.Clone();
                    m_bIsLoading = true;
                    LoadInput();
                    m_bIsLoading = false;
                    LoadCostMethodsComboBox(m_oItemMaster.Manufactured, m_oItemMaster.CostMethod);
                    InitializeItemLocationsControl();
                }
            }
        }

        private void checkPTO()
        {
            // Showing a BOM for PTO...
            if (this.radioButtonSpecialOrder.Checked)
            {
                if (String.IsNullOrEmpty(this.m_sChildOfSelfBomXML))
                {
                    this.m_sChildOfSelfBomXML = InventoryHelper.CreateBomXMLforPTO(this.txtProductCode.Text.Trim());
                }
                this.richTextBoxBOM.Text = this.m_sChildOfSelfBomXML;
            }
            else
            {
                this.richTextBoxBOM.Text = this.m_sBOMXML;
            }
         
            this.richTextBoxBOM.Enabled = !this.radioButtonSpecialOrder.Checked;
            this.btnBOM.Enabled = !this.radioButtonSpecialOrder.Checked;
        }

        private void radioButtonNotPurchased_CheckedChanged(object sender, EventArgs e)
        {
            // Each source radio sets the not-purchased group from its own state. Switching radios
            // raises one event for the radio being unchecked and one for the radio being checked,
            // so the newly checked one decides. Switching to special order leaves the group as the
            // unchecked radio set it, which is disabled.
            grpNotPurchased.Enabled = radioButtonNotPurchased.Checked;
            OnTextChanged(sender, e);
            checkPTO();
        }

        private void radioButtonPurchased_CheckedChanged(object sender, EventArgs e)
        {
            grpNotPurchased.Enabled = radioButtonPurchased.Checked;
            OnTextChanged(sender, e);
            checkPTO();
            UpdateItemLocations();
        }

        private void radioButtonManufactured_CheckedChanged(object sender, EventArgs e)
        {
            // Turning manufactured on restores the original manufactured type, or the first type
            // when there is none. Turning it off clears the selection, which also clears the
            // combine box through cboManufactured_SelectedIndexChanged.
            grpNotPurchased.Enabled = radioButtonManufactured.Checked;
            cboManufactured.Enabled = radioButtonManufactured.Checked;
            if (cboManufactured.Enabled)
            {
                if (m_oOrigItemMaster.ItemManufacturedType != ManufacturedType.Unknown)
                {
                    cboManufactured.SelectedItem = m_oOrigItemMaster.ItemManufacturedType;
                }
                else
                {
                    cboManufactured.SelectedIndex = 0;
                }
            }
            else
            {
                cboManufactured.SelectedIndex = -1;
            }
            OnTextChanged(sender, e);
            checkPTO();
            UpdateItemLocations();
        }

        private void UpdateItemLocations()
        {
            // Each tab gets the manufactured and purchased state with the selected manufactured
            // type, or Unknown when none is selected, and then repopulates its combos.
            for (int iLcTabPage = 0; iLcTabPage < tcItemLocations.TabPages.Count; iLcTabPage++)
            {
                ItemLocationControl ilCtrl = (ItemLocationControl)(tcItemLocations.TabPages[iLcTabPage].Controls[0]);
                ManufacturedType mType = ManufacturedType.Unknown;
                if (cboManufactured.SelectedItem != null)
                {
                    mType = (ManufacturedType)cboManufactured.SelectedItem;
                }
                ilCtrl.SetItemMasterManufacturingTypeForAutoKanbanRefresh(radioButtonManufactured.Checked, radioButtonPurchased.Checked, mType);
                ilCtrl.PopulateComboBoxes();
            }
        }

        private void LaborCostingClick()
        {
            // The labor costing dialog needs a saved item whose shown material cost is not dirty,
            // as IsMaterialCostDirty decides.
            if (m_oItemMaster.ItemID == 0 || this.IsMaterialCostDirty())             
            {
                System.Windows.Forms.MessageBox.Show(
                    "You must save the current ItemMaster before " +
                    "opening the labor costing dialog.", "Warning",
                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            using (FormLaborCosting formLaborCosting = new FormLaborCosting(m_oItemMaster.ItemID, m_LaborCosting, m_oDataAccess, m_clsAppObject))
            {
                DialogResult result = formLaborCosting.ShowDialog(this);

                // The returned costing is kept whatever button closed the dialog; only None, OK or
                // Yes also refresh the cost boxes.
                m_LaborCosting = formLaborCosting.GetLaborCosting();

                if (result != DialogResult.None && result != DialogResult.OK && result != DialogResult.Yes)
                {
                    return;
                }

                this.RefreshCostTextBoxes();

                return;
            }
        }

        /// <summary>
        /// Checks if the UI represents a new Material Cost value.
        /// </summary>
        /// <returns>True,  The UI represents a new Material Cost value.  
        ///          False, The UI does not represent a new Material Cost value.</returns>
        private bool IsMaterialCostDirty()
        {
            double uiCost;
            // && binds tighter than ||, so the cost is dirty when the box does not parse, or when
            // it differs from the calculated cost, the original material cost and the working
            // material cost all at once. Example: box 5, calculated 4 and original 5 gives false.
            if (!double.TryParse(this.txtCost.Text, out uiCost) ||
                uiCost != GetCalculatedCost() &&
                uiCost != m_oOrigItemMaster.MaterialCost &&
                !(uiCost == m_oItemMaster.MaterialCost))
            {
                return true;
            }

            return false;
        }

        private void btnBOM_Click(object sender, EventArgs e)
        {
            // Load _preferences
            if (File.Exists(m_sPreferenceFile))
            {
                try
                {
                    XmlTextReader reader = new XmlTextReader(m_sPreferenceFile);
                    reader.DtdProcessing = DtdProcessing.Prohibit;
                    XmlDocument xmlDocument = new XmlDocument();
                    try { xmlDocument.Load(reader); } finally { reader.Close(); }
                    XmlElement root = xmlDocument.DocumentElement;

                    bool.TryParse(root.SelectSingleNode("BomViewerMaximized")?.InnerText, out _bomViewerMaximized);
                  
                    int.TryParse(root.SelectSingleNode("BomViewerWidth")?.InnerText, out _bomViewerWidth);
                  
                    int.TryParse(root.SelectSingleNode("BomViewerHeight")?.InnerText, out _bomViewerHeight);

                    reader.Close();
                }
                catch (Exception)
                {
                    // don't care
                }
            }

            try
            {
                string BomXml;
                if (string.IsNullOrEmpty(this.richTextBoxBOM.Text.Trim()))
                {
                    // An empty BOM opens as a blank multi-level skeleton whose value is a new
                    // GUID.
                    BomXml = @"<LineItemBOM Value=""" + Guid.NewGuid() + @""" Multi=""True""><CommonBOMS /><Windows /></LineItemBOM>";
                }
                else
                {
                    BomXml = this.richTextBoxBOM.Text.Trim();
                }

                List<MultilevelBomWrapper> wrappers = m_oDataAccess.GetMultiLevelBomFromXml(BomXml);
                MultilevelBomViewer formEditBom = new TormeVex.MultilevelBomViewer(new MultiLevelBomViewerParameters()
                { 
                    Wrappers = wrappers, 
                    Editable = true, 
                    SchedulerConnectionString = m_oSchedulerConfig.FENMEROConnectionString, 
                    InternalUser = m_clsAppObject.User.Manufacturer
                });

                // Maximized takes precedence. Otherwise a saved size is applied only when both
                // width and height reach the viewer's minimum.
                if (_bomViewerMaximized)
                {
                    formEditBom.WindowState = FormWindowState.Maximized;
                }
                else if (_bomViewerWidth >= formEditBom.MinimumSize.Width)
                {
                    if (_bomViewerHeight >= formEditBom.MinimumSize.Height)
                    {
                        formEditBom.Size = new System.Drawing.Size(_bomViewerWidth, _bomViewerHeight);
                    }
                }

                // The viewer's part search button opens the item search and passes back the chosen
                // code when the result is not null.
                formEditBom.SearchPartNamesButtonClick += delegate
                {
                    string result = this.SearchForPart();
                    if (result != null)
                    {
                        formEditBom.SearchPartNamesResult = result;
                    }
                };

                // Only OK with a nonempty BOM replaces the text and recomputes costs; the window
                // state and size are stored and saved whatever the result.
                if (formEditBom.ShowDialog(this) == DialogResult.OK)
                {
                    string tmpBomXml = formEditBom.GetBOMXml();

                    if (!String.IsNullOrEmpty(tmpBomXml))
                    {

                        this.richTextBoxBOM.Text = tmpBomXml;
                        this.RefreshCostTextBoxes();
                    }
                }

                _bomViewerMaximized = formEditBom.WindowState == FormWindowState.Maximized;
                _bomViewerWidth = formEditBom.Width;
                _bomViewerHeight = formEditBom.Height;

                formEditBom.Dispose();

                this.SavePreferences();
            }

            catch
            {
                // Any failure while parsing or showing the viewer is reported as an invalid BOM
                // format.
                MessageBox.Show("MBOM contents seems to be in invalid format. Please review it before you continue!",
                                "Invalid Format",
                                MessageBoxButtons.OK,
                                MessageBoxIcon.Error);
            }
        }

        private string SearchForPart()
        {
            // Returns the text of the chosen row, or an empty string when the search is cancelled
            // or returns nothing. Errors are shown and also give an empty string.
            string result = string.Empty;

            try
            {
                FormSearch formPartSearch = new FormSearch(this.m_oDataAccess, CallMenuTypes.ItemMaster)
                {
                    BehavioralState = FormSearchBehavioralStates.BomEdit
                };

                if (formPartSearch.ShowDialog(this) == DialogResult.OK)
                {
                    if (formPartSearch.ReturnListViewItem != null)
                    {
                        result = formPartSearch.ReturnListViewItem.Text;
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show("There was an error while loading the Part Search form: " + ex.ToString(), "Error Occurred");
            }

            return result;
        }

        private void CostHistoryClick()
        {
            // Shows the cost history for the working item; the dialog is disposed after it closes.
            FormCostHistory formCostHistory = new FormCostHistory();
            formCostHistory.Initialize(m_oItemMaster, m_oDataAccess);
            formCostHistory.ShowDialog(this);
            formCostHistory.Dispose();
        }

        private void OnAdjustInventory(QuantityAdjustType eAdjustType)
        {
            // Needs a selected real location with nonzero item and branch IDs, and at least one
            // variance reason defined.
            if (tcItemLocations.SelectedIndex > m_oOrigItemMaster.ItemLocations.Count - 1) return;
            ItemLocation iLocAdjust = GetSelectedItemLocation();
            SelectedLocation = tcItemLocations.SelectedIndex; // To keep track of selected tab   

            if (m_oDataAccess != null && iLocAdjust != null &&
               iLocAdjust.ItemMasterID != 0 && iLocAdjust.BranchID != 0)
            {
                List<VarianceType> varianceTypes = m_oDataAccess.GetAllReason();
                if (varianceTypes.Count == 0)
                {
                    ZALDETIABox.Show("No reason has been defined, please add reason first!","Reason",MessageBoxButtons.OK);
                    return;
                }

                using (FormAdjustItemLocation frmAdjust = new FormAdjustItemLocation(m_oItemMaster, iLocAdjust,
                    m_oDataAccess, m_clsAppObject, m_oSchedulerConfig, ParentForm.Icon, eAdjustType, varianceTypes))
                {
                    if (frmAdjust.ShowDialog(this) == DialogResult.OK)
                    {
                        // After an accepted adjustment, locations are reloaded from the database,
                        // cloned with quantities into the original item, and the tabs are rebuilt.
                        m_oItemMaster.ItemLocations = m_oDataAccess.GetItemLocation(m_oItemMaster.ItemID);
                        m_oOrigItemMaster.ItemLocations = m_oItemMaster.ItemLocations.CloneMeWithQuantities();
                        InitializeItemLocationsControl();
                    }
                }
            }
        }
        #region Events for menus

        private void btnResetScrap_Click(object sender, EventArgs e)
        {
            if (MessageBox.Show("Would you like to reset the scrap quantity for all locations on this item?",
                "Reset Scrap", MessageBoxButtons.YesNoCancel) == DialogResult.Yes)
            {
                
                // Works only for saved items. Scrap is reset in the database and on each working
                // location, the original gets a clone with quantities, and the rebuilt tabs show a
                // scrap total of 0.
                if (m_oItemMaster.ItemID > 0)
                {
                    m_oDataAccess.ResetScrapQuantity(m_oItemMaster.ItemID);
                    // Reset the Scrap Quantity in Item Locations!
                    if (m_oItemMaster.ItemLocations != null && m_oItemMaster.ItemLocations.Count > 0)
                    {
                        foreach (ItemLocation iLoc in m_oItemMaster.ItemLocations)
                        {
                            iLoc.ScrapQuantity = 0;
                        }
                    }
                    
                    m_oOrigItemMaster.ItemLocations = m_oItemMaster.ItemLocations.CloneMeWithQuantities();
                    InitializeItemLocationsControl();
                }



            }
        }

        private void PurchaseLotsClick()
        {
            FormPurchaseLotsEdit frmPL = new FormPurchaseLotsEdit();
            frmPL.Initialize(m_oDataAccess, m_oItemMaster);
            frmPL.Icon = ParentForm.Icon;
            frmPL.ShowDialog(this);
            frmPL.Dispose();
            // After the lots dialog, only average cost refreshes the boxes, using the labor
            // costing in memory. The method is matched by comparing name strings.
            if (cbxCostMethods.SelectedItem != null)
            {
                if (cbxCostMethods.SelectedItem.ToString() == CostMethods.PurchaseLotAverageCost.ToString())
                {
                    txtCost.Text = m_LaborCosting.MaterialCost.ToString("0.00##");
                    txtTotalCost.Text = m_LaborCosting.GetTotal().ToString("0.00##");
                }
            }
        }

        private void tsmiCostHistory_Click(object sender, EventArgs e)
        {
            CostHistoryClick();
        }

        private void tsmiPurchaseLots_Click(object sender, EventArgs e)
        {
            PurchaseLotsClick();
        }

        private void tsmiOverheadCosts_Click(object sender, EventArgs e)
        {
            LaborCostingClick();
        }

        private void tbbAddLocation_Click(object sender, EventArgs e)
        {
            AddItemLocation();
        }

        private void tbbDeleteLocation_Click(object sender, EventArgs e)
        {
            DeleteItemLocation();
        }

        private void standardCostsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.StandardCostsClick();
        }

        private void StandardCostsClick()
        {
            FormStandardCosting standardCosting = new FormStandardCosting();
            // Standard costs are opened for the original item's ID.
            standardCosting.Initialize(m_oOrigItemMaster.ItemID, m_oSchedulerConfig, m_oDataAccess);
            standardCosting.ShowDialog();
            standardCosting.Dispose();
        }

        #endregion

        #region Events for Toolbars

        private void tsbtnSave_Click(object sender, EventArgs e)
        {
            Cursor = Cursors.WaitCursor;
            // A changed, nonempty code is checked for uniqueness before saving. Otherwise the
            // stored item must already have a unit of measure, looked up by the original ItemID,
            // which is 0 for an unsaved item.
            if (m_oOrigItemMaster.Code != txtProductCode.Text && txtProductCode.Text.Length > 0)
            {
                bool bCodeExist = m_oDataAccess.IsPartCodeExist(txtProductCode.Text);
                if (!bCodeExist)
                {
                    Save(true);
                }
                else
                {
                    ZALDETIABox.Show("Product Code must be unique", "Error", MessageBoxButtons.OK);
                }
            }
            // all items need a unit of stock
            else if (this.m_oDataAccess.GetUnitsOfMeasureForItemMaster(this.m_oOrigItemMaster.ItemID).Rows.Count == 0)
            {
                ZALDETIABox.Show("A Unit of Measure is required", "Error", MessageBoxButtons.OK);
            }
            else
            {
                Save(true);
            }
            Cursor = Cursors.Default;
        }

        private void tsbtnRefresh_Click(object sender, EventArgs e)
        {
            RefreshAll();
        }

        private void tsbtnContainer_Click(object sender, EventArgs e)
        {
            FormAddDeleteContainer frmContainer = new FormAddDeleteContainer(m_oDataAccess, m_oOrigItemMaster.ItemID);
            frmContainer.ShowDialog(this);
            frmContainer.Dispose();
        }

        private void tsbtnPrintLabel_Click(object sender, EventArgs e)
        {
            // Writes the item's label XML, with its sublocations, to a GUID-named temporary file
            // beside the assembly. The user then picks reports through ReportChooser, and the file
            // is deleted when that closes.
            if (m_oOrigItemMaster != null)
            {
                // get current path of the assembly dll
                string curPath = typeof(AddEditItemMaster).Assembly.Location;
                curPath = Path.GetDirectoryName(curPath);

                // generate name for the temp xml file with GUID
                string xmlFilePath = Path.Combine(curPath, Guid.NewGuid() + ".xml");

                // write to the file using stream
                using (new ViewPerformanceTimer("tsbtnPrintLabel_Click", "Finished generating report XML"))
                {
                    using (StreamWriter sw = new StreamWriter(xmlFilePath, false))
                    {
                        List<SubLocationForItem> subLocationForIistem = m_oDataAccess.GetSubLocationsForItem( m_oOrigItemMaster.ItemID);
                        sw.Write("<ItemMasters>" + InventoryBusinessLogic.GetItemMasterLabelXml(m_oOrigItemMaster, subLocationForIistem) + "</ItemMasters>");
                        sw.Flush();
                        sw.Close();
                    }
                }

                // call generic report print routine
                ArrayList oAL = m_oDataAccess.GetReports(SchedulerActiveReportTypes.ItemMaster, m_oDataAccess.User);
                TransactionControl.Reporting oReports = new TransactionControl.Reporting(m_oDataAccess, xmlFilePath, m_clsAppObject.User);

                using (ReportChooser oRC = new ReportChooser(oAL))
                {

                    oRC.PrintReports += oReports.PrintReports;
                    oRC.ViewReport += oReports.ViewReport;

                    oRC.ShowDialog(this);

                }

                File.Delete(xmlFilePath);
            }
        }
        #endregion

        #region Events for Drawing's Toolbar

        private void tsbtnEditDrawing_Click(object sender, EventArgs e)
        {
            // The chosen file is loaded into a Bitmap and shown; it reaches the item only when
            // SaveInput re-encodes it.
            if (openFileDialog1.ShowDialog(this) == DialogResult.OK)
            {
                Bitmap b = new Bitmap(openFileDialog1.FileName);

                pbUnitDrawing.Image = b;
            }
        }

        private void tsbtnDeleteDrawing_Click(object sender, EventArgs e)
        {
            pbUnitDrawing.Image = null;
        }

        #endregion

        #region Events for Item's Toolbar

        private void tsbtnUnitsOfMeasure_Click(object sender, EventArgs e)
        {
            // Opens the units dialog for the working item. On OK the stored item is read again,
            // given the new units and conversion factors, and sent to the host through SaveControl
            // without going through SaveInput.
            FormUnitsOfMeasure frm = new FormUnitsOfMeasure();
            frm.Initialize(this.m_oDataAccess, this.m_oItemMaster.ItemID, this.checkBoxResell.Checked, !(this.m_oItemMaster.Length == 0), this.ParentForm.Icon);
            frm.ShowDialog();

            if (frm.DialogResult == DialogResult.OK)
            {
                InventoryItem item = this.m_oDataAccess.GetInventoryItem(this.m_oOrigItemMaster.ItemID);
                item.UnitOfStock = frm.UnitOfStock;
                item.UnitOfPurchase = frm.DefaultUnitOfPurchase;
                item.UnitOfResell = frm.UnitOfResell;
                item.PUOMConversionFactor = frm.UnitOfPurchaseConversionFactor;
                item.RUOMConversionFactor = frm.UnitOfResellConversionFactor;

                this.SaveControl(this, this.m_oOrigItemMaster, item);
            }
        }

        private void tbbVendorsByLocation_Click(object sender, EventArgs e)
        {
            // Opens the vendor list for the selected location, editable only when saving is
            // allowed.
            if (m_oItemMaster.ItemLocations.Count > 0)
            {
                ItemLocation sItemLoc = GetSelectedItemLocation();
                PartToVendorsList frmShowAll = new PartToVendorsList();
                frmShowAll.Initialize(this.m_oItemMaster, this.m_oDataAccess, this.tsbtnSave.Enabled, sItemLoc);
                frmShowAll.ShowDialog(this);
            }
        }

        private void tsbtnLinkedParts_Click(object sender, EventArgs e)
        {
            // Linked parts are edited in their own modal dialog for the working item's ID and
            // code.
            this.Cursor = Cursors.WaitCursor;
            FormLinkedParts frmLinkedParts = new FormLinkedParts();
            frmLinkedParts.Initialize(m_oItemMaster.ItemID, m_oItemMaster.Code, m_oDataAccess, m_clsAppObject, ParentForm.Icon);
            frmLinkedParts.ShowDialog();            
            frmLinkedParts.Dispose();
            
            this.Cursor = Cursors.Default;
        }

        private void tsbtnSubLocations_Click(object sender, EventArgs e)
        {
            // The dialog opens only when the item has sublocations; otherwise a message says so.
            using (FormItemSubLocations subLocForm = new FormItemSubLocations(this.m_oDataAccess, this.m_oItemMaster.ItemID, this.m_oSchedulerConfig, this.m_clsAppObject))
            {
                if (subLocForm.HasSubLocations())
                    subLocForm.ShowDialog(this);
                else
                    MessageBox.Show("This item is not associated with any sublocations.", "Item Sub Locations");
            }
        }

        private void chkLotControlled_CheckedChanged(object sender, EventArgs e)
        {
            // Ticking lot control without a depletion type picks FIFO, and unticking clears the
            // type. The working copy follows at once.
            if (!m_bIsLoading)
            {
                if (chkLotControlled.Checked && cboLotStockDepletionTypes.SelectedItem == null)
                {
                    cboLotStockDepletionTypes.SelectedItem = LotStockDepletionType.FIFO;
                }
                else if (!chkLotControlled.Checked)
                {
                    cboLotStockDepletionTypes.SelectedItem = null;
                }
                cboLotStockDepletionTypes.Enabled = chkLotControlled.Checked;
                PopulateLotStockDepletionTypeIntoItemMaster();
            }
        }

        private void tsmnuAdjustOnHand_Click(object sender, EventArgs e)
        {
            OnAdjustInventory(QuantityAdjustType.OnHandQuantity);
        }

        private void tsmnuScrapQty_Click(object sender, EventArgs e)
        {
            OnAdjustInventory(QuantityAdjustType.ScrapQuantity);
        }

        private void btnSelectReplacement_Click(object sender, EventArgs e)
        {
            // Takes the first selected item as the replacement, marks it pending and validates it
            // at once, so errors show straight away.
            using (FormSearch frmSearch = new FormSearch(this.m_oDataAccess, CallMenuTypes.ItemMaster))
            {
                frmSearch.AllowMultiSelect = false;
                if (frmSearch.ShowDialog() == DialogResult.OK && frmSearch.SelectedItemMasterIDs != null && frmSearch.SelectedItemMasterIDs.Count > 0)
                {
                    SetReplacementPartData(frmSearch.SelectedItemMasterIDs[0]);
                    m_bDirtyReplacementPart = true;
                    this.ValidateReplacementPart();
                }
            }
        }

        private void dtpObsoleteDate_ValueChanged(object sender, EventArgs e)
        {
            // The replacement box is usable only while an obsolete date is ticked. Changes made
            // outside loading mark the replacement pending until the next LoadInput.
            txtReplacementPart.Enabled = dtpObsoleteDate.Checked;
            this.m_bDirtyReplacementPart |= !this.m_bIsLoading;
        }

        private void txtReplacementPart_TextChanged(object sender, EventArgs e)
        {
            // Editing the text drops the cached ID, so the part is looked up again by code.
            txtReplacementPart.Tag = null;
            this.m_bDirtyReplacementPart |= !this.m_bIsLoading;
        }

        private void btnPartTreeInfo_Click(object sender, EventArgs e)
        {
            // Collects values from the current controls and stored units to prefill the part tree
            // form.
            string gasUoM = null, uomCutLength = null, discountName = null;
            float understockThreshold = 0.0f, lengthUomValue = -1.0f, resellPrice = 0.0f;
            DataRow[] drResult = null;

            DataTable dtItemUnits = m_oDataAccess.GetUnitsOfMeasureForItemMaster(m_oItemMaster.ItemID);
            if (dtItemUnits != null)
            {
                // Takes the names of the first active resell unit and the first active cut-length
                // unit.
                drResult = dtItemUnits.Select("IsResellUoM = 1 AND Status = 1");
                
                if (drResult.Length > 0)
                {
                    gasUoM = drResult[0]["UnitName"].ToString();
                }

                drResult = dtItemUnits.Select("IsCutLengthUoM = 1 AND Status = 1");

                if (drResult.Length > 0)
                {
                    uomCutLength = drResult[0]["UnitName"].ToString();
                }
            }

            if (cboDiscount.DataSource != null && cboDiscount.SelectedValue != null && cboDiscount.SelectedValue != DBNull.Value)
            {
                DataTable dtDiscounts = cboDiscount.DataSource as DataTable;
                if (dtDiscounts != null)
                {
                    // The discount name is found by the selected DiscountID in the bound table.
                    drResult = dtDiscounts.Select("DiscountID = '" + cboDiscount.SelectedValue.ToString() + "'");

                    if (drResult.Length > 0)
                    {
                        discountName = drResult[0]["DiscountName"].ToString();
                    }
                }
            }

            string replacementPartCode = null;
            if (m_oSchedulerConfig.EnableReplacementParts)
            {
                if (!string.IsNullOrEmpty(txtReplacementPart.Text.Trim()))
                {
                    replacementPartCode = txtReplacementPart.Text.Trim();
                }
            }

            // null = no value...
            float? lengthValue = null;

            // A length that is zero or fails to parse, which TryParse also reports as 0, is passed
            // as null.
            float.TryParse(textLength.Text.Trim(), out lengthUomValue);
            if (lengthUomValue != 0.0f)
            {
                lengthValue = lengthUomValue;
            }
            
            // The resell lead time box supplies the understock threshold argument.
            float.TryParse(textBoxResellPrice.Text.Trim(), out resellPrice);
            float.TryParse(textBoxLeadTime.Text.Trim(), out understockThreshold);

            PartSearchForm partSearchForm = new PartSearchForm(m_oDataAccess.SchedulerConfiguration.ParadigmPlusPartsConnectionString, 
                m_oDataAccess.SchedulerConfiguration.FENMEROConnectionString, ParentForm.Icon);
            // The obsolete date is passed only when ticked; otherwise DateTime.MinValue is passed.
            partSearchForm.InitializeFromTrackPoint(
                txtProductCode.Text.Trim(),
                txtDescription.Text.Trim(),
                resellPrice,
                understockThreshold,
                gasUoM,
                uomCutLength,
                lengthValue,
                discountName,
                replacementPartCode,
                dtpObsoleteDate.Checked ? dtpObsoleteDate.Value : DateTime.MinValue);
            partSearchForm.ShowDialog();
            partSearchForm.Dispose();
        }

        #endregion

        #region Order Entry Forecasting

        private void chkIncludeInOrderEntryForecasting_CheckedChanged(object sender, EventArgs e)
        {
            // Buffer days are editable only while the item is included in forecasting.
            this.txtelvoTectryForecastingBufferDays.Enabled = this.chkIncludeInOrderEntryForecasting.Checked;
        }

        private void InitializePlanner()
        {
            // A blank first entry allows the item to have no planner.
            cbxPlanner.Items.Clear();

            List<string> planners = m_oDataAccess.GetAvailablePlanners();

            // add blank
            cbxPlanner.Items.Add("");

            // add all planners
            foreach (string planner in planners)
            {
                cbxPlanner.Items.Add(planner);
            }
        }

        #endregion

        #region Item Location Control

        private bool ItemLocationShouldBeShown(ItemLocation itemLocation)
        {
            // With hiding off, every location shows. With it on, a location shows when any of its
            // quantities is nonzero or it is the default.
            if (!this.tsbHideEmptyLocations.Checked ||
                itemLocation.QuantityOnHand != 0 ||
                itemLocation.ScrapQuantity != 0 ||
                itemLocation.WIPQuantity != 0 ||
                itemLocation.QuantityOnOrdered != 0 ||
                itemLocation.CommittedQuantity != 0 ||
                itemLocation.DefaultLocation)
            {
                return true;
            }

            return false;
        }

        private ItemLocation GetSelectedItemLocation()
        {
            // Finds the working location by the selected tab's branch ID; Find returns null when
            // none matches. The index fallback is reached only when the tab's first child is null.
            ItemLocationControl ctlSelectedItemLocation = (ItemLocationControl)tcItemLocations.TabPages[tcItemLocations.SelectedIndex].Controls[0];
            if (ctlSelectedItemLocation != null)
            {
                return m_oItemMaster.ItemLocations.Find(x => x.BranchID == ctlSelectedItemLocation.ItemLocationObj.BranchID);
            }
            return m_oItemMaster.ItemLocations[tcItemLocations.SelectedIndex];
        }

        private void cboLotStockDepletionTypes_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Selection changes outside loading reach the working copy at once.
            if (!m_bIsLoading)
            {
                PopulateLotStockDepletionTypeIntoItemMaster();
            }
        }

        private void PopulateLotStockDepletionTypeIntoItemMaster()
        {
            // With lot control on but no type selected, the previous type is left as it was; with
            // it off, the type is None.
            if (this.chkLotControlled.Checked)
            {
                if (this.cboLotStockDepletionTypes.SelectedItem != null)
                {
                    this.m_oItemMaster.LotStockDepletionType = (LotStockDepletionType)this.cboLotStockDepletionTypes.SelectedItem;
                }
            }
            else
            {
                this.m_oItemMaster.LotStockDepletionType = LotStockDepletionType.None;
            }
        }

        private void tsbHideEmptyLocations_Click(object sender, EventArgs e)
        {
            try
            {
                // The button does not toggle itself on click. The state is flipped here, and
                // CheckedChanged does the rebuild.
                Cursor.Current = Cursors.WaitCursor;
                this.SetHideEmptyLocationsChecked(!this.tsbHideEmptyLocations.Checked);
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        /// <summary>
        /// Updates the button text, check state and toolbar text for the hide empty locations option.
        /// </summary>
        /// <param name="check">Whether empty locations are hidden</param>
        private void SetHideEmptyLocationsChecked(bool check)
        {
            // Setting Checked raises tsbHideEmptyLocations_CheckedChanged only when the value
            // actually changes.
            this.tsbHideEmptyLocations.Checked = check;
            if (check)
            {
                this.tsbHideEmptyLocations.Text = "Show Empty Locations";
            }
            else
            {
                this.tsbHideEmptyLocations.Text = "Hide Empty Locations";
            }
        }

        private void tsbHideEmptyLocations_CheckedChanged(object sender, EventArgs e)
        {
            try
            {
                // Tab edits are saved into the working copy first, because the rebuild
                // reinitialises every control from its location. The choice is then written to the
                // preference file.
                Cursor.Current = Cursors.WaitCursor;
                this.SaveInputForAllItemLocationsControls();
                this.InitializeItemLocationsControl();
                this.SavePreferences();
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        #endregion

        private void chkEdit_CheckedChanged(object sender, EventArgs e)
        {
            // The code box is editable only while chkEdit is ticked.
            this.txtProductCode.Enabled = this.chkEdit.Checked;
        }

        private void cboManufactured_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Only Internal manufactured items can combine internal-request work orders; any other
            // type, or none, unticks and disables the box. The location tabs are then refreshed.
            if (cboManufactured.SelectedItem == null || ((ManufacturedType)cboManufactured.SelectedItem) != ManufacturedType.Internal)
            {
                chkCombineIntReqWOs.Checked = false;
                chkCombineIntReqWOs.Enabled = false;
            }
            else
            {
                chkCombineIntReqWOs.Enabled = true;
            }

            UpdateItemLocations();
        }
    }
}
