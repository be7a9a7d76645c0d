/*
 * Edits one purchase order line in a modal dialog: ordered and received quantity and unit, cost,
 * dates, comment and location, plus tabs for receipt lots, landed costs and discounts. The caller
 * builds the form and must call Initialize before showing it; Load then drops unused tabs,
 * converts lot quantities into display units and subscribes to lot changes. Every unit switch is
 * converted through stock units using the factors in m_dcUnits. Apply and Accept both validate and
 * recompute the status; Apply pushes the values to the owning PurchaseOrderControlRevised, Accept
 * closes with OK, and Cancel puts back the lists cloned in Initialize.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET.Properties;

namespace ZALDETIA.SchedulerNET;

public class frmPurchasedPart : Form
{
    /// <summary>
    /// Created in the constructor and tied to this form, so F1 opens the purchased part topic in
    /// the help file.
    /// </summary>
    private HelpProvider hpHelpProvider;
    private const string HELP_FILE_NAME = "CalnoVio.chm";
    private const string HELP_FILE_TOPIC = "CalnoVio/Purchasing_Module/Purchased_Part_Form.htm";
    /// <summary>
    /// True when the form edits an existing line. It decides whether the Closed checkbox is shown
    /// and updated, and whether QuantityIsEditable applies its stricter rules.
    /// </summary>
    private bool m_Edit;
    /// <summary>
    /// The ordered unit currently chosen in cbOrderedUoM, returned by PurchaseUoM. It stays empty
    /// until the first selection, and that empty value tells cbOrderedUoM_SelectedIndexChanged to
    /// skip rescaling.
    /// </summary>
    private string m_sCurrentUoM = string.Empty;
    /// <summary>
    /// The received unit currently chosen in cbReceivedUoM. It is null until the first selection,
    /// so the first SelectedIndexChanged only records the unit and converts nothing.
    /// </summary>
    private string m_sCurrentReceivedUoM;
    /// <summary>
    /// Read from user security in SetUserSecurity. ValidateReceivingQuantity uses it to choose
    /// between a blocking message and a Yes/No prompt when more is received than ordered.
    /// </summary>
    private bool m_bAllowOverReceiving;
    /// <summary>
    /// Read from user security. When set, SetReadOnlyControls disables every editing control at the
    /// end of Initialize.
    /// </summary>
    private bool m_bReadOnlyForm;
    /// <summary>
    /// True when the line's group type is Stock. It gates the account code box, the vendor part
    /// number, the unit combos and the edit permission for the ordered quantity.
    /// </summary>
    private bool m_bIsStockPurchaseOrder;
    private PurchaseOrder m_oPurchaseOrder;
    /// <summary>
    /// The line status when the form opened. Cancel writes it back, and ValidateForm uses it to
    /// decide whether a zero ordered quantity is allowed.
    /// </summary>
    private PurchasedPartStatusEnum m_eExistingStatus;
    private PurchasedPartsGroup m_oPurchasedPartsGroup;
    private bool m_IsNewItem;
    /// <summary>
    /// The order's expected date, shown in dtpExpectedDate whenever the line has no overwritten
    /// date of its own.
    /// </summary>
    private DateTime m_orderExpectedDate;
    /// <summary>
    /// Stock units per ordered unit. It starts from the group's factor and is replaced from
    /// m_dcUnits whenever the ordered unit changes. It divides every stock-unit limit shown on the
    /// form.
    /// </summary>
    private double m_fConversionFactor;
    /// <summary>
    /// Maps each unit name to its factor in stock units. Its keys fill both unit combos and the
    /// grid's unit column, and an empty map hides all unit controls.
    /// </summary>
    private Dictionary<string, double> m_dcUnits;
    /// <summary>
    /// Stock units per received unit. Initialize starts it equal to the ordered factor, because
    /// both combos begin on the purchase unit. Switching the received unit replaces it.
    /// </summary>
    private double m_dReceivedConversionFactor = 1.0;
    private BaseDataAccess m_oDA;
    private clsApplicationObject m_oAppObject;
    private SchedulerConfiguration m_oSchedConfig;
    /// <summary>
    /// Set only when the user accepts the offer to mark the order Outstanding after an over-receive
    /// warning. It is passed on through IsOutstanding.
    /// </summary>
    private bool m_IsOutstanding;
    private VendorPart m_oVendorPartLoc;
    /// <summary>
    /// True only while Load adds or removes tabs.
    /// </summary>
    private bool m_LoadingLandedCostsAndDiscounts;
    private double m_dCostInStockUnit;
    private PurchaseLotList m_alOriginalPurchaseLots;
    /// <summary>
    /// The total on-hand quantity of the item over all its locations, summed in Initialize. It is
    /// handed to every new lot created by Add.
    /// </summary>
    private double m_dItemMasterOnHandQuantity;
    /// <summary>
    /// The branch that lots are filtered and created under. It stays 0 unless advanced lot control
    /// applies to this item.
    /// </summary>
    private int m_iBranchIDForLot;
    private LandedCostList m_alOriginalLandedCosts;
    private VendorDiscountList m_alOriginalVendorDiscounts;
    private System.ComponentModel.IContainer components;
    private Label lblCost;
    private Label lblDescription;
    private TextBox txtCost;
    private TextBox txtDescription;
    private Button btnUpdate;
    private Button btnCancel;
    private Label lblStatusLabel;
    private Label lblReceivedQuantity;
    private TextBox txtVendorPartNumber;
    private Label lblVendorPartNumber;
    private TextBox textQtyReceived;
    private Label lblOrderQty;
    private Label lblAccountCode;
    private TextBox txtAccCode;
    private Label lblUoM;
    private Label lblReceivedUoM;
    private ComboBox cbOrderedUoM;
    private ComboBox cbReceivedUoM;
    private Label lblComment;
    private TextBox txtComment;
    private CheckBox chkUpdateAllComment;
    private NumericUpDown nudOrderQuantity;
    private DateTimePicker dtpExpectedDate;
    private Label lblExpectedDate;
    private Label lblWorkOrderNumber;
    private TextBox txtWorkOrderNumber;
    private Label lblConversion;
    private Label lblStatus;
    private Label lblPromisedDate;
    private DateTimePicker dtpPromisedDate;
    private Label lblExpectedDateNote;
    private Label lblMaxOrderQtyValue;
    private Label lblMaxOrderQty;
    private Label lblMinReorderQty;
    private Label lblMinReorderQtyValue;
    private SplitContainer splitContainer1;
    private Panel pnlPart;
    private LandedCostControl landedCostControl1;
    private Button btnApply;
    private PurchaseOrderControlRevised m_oPurchaseOrderControlRevised;
    private TabControl tcMain;
    private TabPage tpLandedCosts;
    private TabPage tpDiscounts;
    private DiscountControl discountControl1;
    private CheckBox chkClosed;
    private ToolTip ttToolTip;
    private Label lblFixedReorderQtyValue;
    private Label lblFixedReorderQuantity;
    private TextBox txtSlot;
    private Label lblSlot;
    private TextBox txtRack;
    private Label lblRack;
    private TabPage tpReceipts;
    private Panel pnlReceiptsMain;
    private Panel pnlReceiptsGrid;
    private DataGridView dgvReceipts;
    private Panel pnlReceiptsToolstrip;
    private ToolStrip tsReceipts;
    private ToolStripButton tsbtnAddReceipt;
    private ToolStripButton tsbtnDeleteReceipt;
    private DataGridViewTextBoxColumn chReceiptsReceivedQuantity;
    private DataGridViewComboBoxColumn chReceiptsUoM;
    private DataGridViewComboBoxColumn colSubLocation;
    private DataGridViewTextBoxColumn chReceiptsPurchaseLotID;
    private DataGridViewTextBoxColumn chReceiptsVendorInvoiceNumber;
    private CalendarWithTimeColumn chReceiptsDateTimeReceived;
    private DataGridViewTextBoxColumn chReceiptsLastModifiedUsername;

    /// <summary>
    /// Builds the controls, wires F1 help to the purchased part topic and sizes the window for the
    /// screen DPI. Initialize must still be called before the form is shown.
    /// </summary>
    public frmPurchasedPart()
    {
        InitializeComponent();
        hpHelpProvider = new HelpProvider();
        HelpButton = true;
        hpHelpProvider.HelpNamespace = "CalnoVio.chm";
        hpHelpProvider.SetHelpKeyword(this, "CalnoVio/Purchasing_Module/Purchased_Part_Form.htm");
        hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
        // SetShowHelp turns the provider on for this form, so the keyword and navigator set above
        // take effect when F1 is pressed.
        hpHelpProvider.SetShowHelp(this, true);
        using Graphics graphics = CreateGraphics();
        // The designer size of 928 x 585 at 96 DPI is scaled to the screen. At 144 DPI the width
        // becomes 1392. The height is also scaled by DpiX.
        Width = Convert.ToInt32((float)(928.0 * graphics.DpiX / 96.0));
        Height = Convert.ToInt32((float)(585.0 * graphics.DpiX / 96.0));
    }

    /// <summary>
    /// Copies the order, line, data access and owning control into fields, then fills and enables
    /// the controls. The order of the steps matters: security is read first, unit factors before
    /// the conversion text, controls before the unit combos, and the read-only pass last so it
    /// overrides every enabling decision made earlier. It also clones the lot, landed cost and
    /// discount lists so Cancel can restore them.
    /// </summary>
    public void Initialize(Icon Icon, bool Edit, bool IsNewItem, DateTime OrderExpectedDate, PurchaseOrder PurchaseOrder, PurchasedPartsGroup PurchasedPartsGroup, clsApplicationObject AppObject, BaseDataAccess DataAccess, PurchaseOrderControlRevised oPurchaseOrderControlRevised, VendorPart VendorPartLoc)
    {
        m_oPurchaseOrderControlRevised = oPurchaseOrderControlRevised;
        this.Icon = Icon;
        m_oDA = DataAccess;
        m_oSchedConfig = m_oDA.SchedulerConfiguration;
        m_oPurchasedPartsGroup = PurchasedPartsGroup;
        m_oPurchaseOrder = PurchaseOrder;
        m_bIsStockPurchaseOrder = PurchasedPartsGroup.Type == PurchaseOrderType.Stock;
        m_orderExpectedDate = OrderExpectedDate;
        m_Edit = Edit;
        m_IsNewItem = IsNewItem;
        m_oVendorPartLoc = VendorPartLoc;
        m_oAppObject = AppObject;
        // Security has to be read before SetReadOnlyControls runs at the end of this method and
        // before QuantityIsEditable is consulted.
        SetUserSecurity();
        m_fConversionFactor = m_oPurchasedPartsGroup.ConversionFactor;
        // A blank entry is placed first so a lot can be left without a sub location. The grid
        // column binds each lot's SubLocationID to an entry's ID and shows its Name.
        List<SubLocation> items = m_oDA.GetSubLocationsSorted(m_oPurchaseOrder.ShippingAddressID);
        items.Insert(0, SubLocation.GetBlankEntry());
        colSubLocation.DataSource = items;
        colSubLocation.DisplayMember = "Name";
        colSubLocation.ValueMember = "ID";
        colSubLocation.DataPropertyName = "SubLocationID";
        // The unit map is loaded before the combos are filled. PopulateComboUoM and every
        // conversion in the handlers look units up in it.
        m_dcUnits = m_oDA.GetUnitOfMeasureConversionFactors(m_oPurchasedPartsGroup.ItemMasterID, m_oPurchasedPartsGroup.PurchaseUoM, m_oPurchasedPartsGroup.ConversionFactor);
        if (cbOrderedUoM.SelectedIndex != -1)
        {
            m_fConversionFactor = m_dcUnits[cbOrderedUoM.SelectedItem.ToString()];
        }
        if (m_oVendorPartLoc != null)
        {
            // This is the vendor cost per stock unit. For example, a cost of 12 with a base factor
            // of 12 gives 1. cbOrderedUoM_SelectedIndexChanged multiplies it back up by the chosen
            // unit's factor.
            m_dCostInStockUnit = m_oVendorPartLoc.Cost / m_oVendorPartLoc.BaseCostUnitConversionFactor;
        }
        // The status is captured before any handler can change the group, so Cancel and
        // ValidateForm see the value the line had when the form opened.
        m_eExistingStatus = m_oPurchasedPartsGroup.Status;
        lblStatus.Text = m_oPurchasedPartsGroup.Status.ToString();
        FillPurchasedPartDataToControl();
        txtAccCode.Enabled = !m_bIsStockPurchaseOrder;
        // The received quantity is editable only once the line has left New. On non-stock orders,
        // the deciding rule is instead whether the line is new.
        textQtyReceived.Enabled = lblStatus.Text != PurchasedPartStatusEnum.New.ToString();
        if (!m_bIsStockPurchaseOrder)
        {
            textQtyReceived.Enabled = !m_IsNewItem;
        }
        cbReceivedUoM.Enabled = textQtyReceived.Enabled;
        // The vendor part number is shown only on stock orders. The VendorPartNumber property
        // still returns the hidden box's text on other orders.
        txtVendorPartNumber.Visible = m_bIsStockPurchaseOrder;
        lblVendorPartNumber.Visible = m_bIsStockPurchaseOrder;
        nudOrderQuantity.Enabled = QuantityIsEditable;
        // The Closed checkbox appears only when an existing line is edited, and starts checked
        // when that line was already Closed.
        chkClosed.Visible = m_Edit;
        chkClosed.Checked = m_eExistingStatus == PurchasedPartStatusEnum.Closed;
        // The conversion text appears only when both units are known and differ. For example, a
        // purchase unit of Box with a factor of 12 and a stock unit of Each gives "1 Box = 12
        // Each".
        if (m_oPurchasedPartsGroup.PurchaseUoM.Length > 0 && m_oPurchasedPartsGroup.StockUoM.Length > 0 && m_oPurchasedPartsGroup.PurchaseUoM != m_oPurchasedPartsGroup.StockUoM)
        {
            lblConversion.Text = "1 {0} = {1} {2}";
            lblConversion.Text = string.Format(lblConversion.Text, m_oPurchasedPartsGroup.PurchaseUoM, m_fConversionFactor, m_oPurchasedPartsGroup.StockUoM);
        }
        else
        {
            lblConversion.Text = "";
        }
        DisplayMinMaxFixedReorderQuantities(m_oPurchasedPartsGroup.PurchaseUoM);
        // The ordered unit can be changed only when the quantity can. PopulateComboUoM later
        // disables it again on non-stock orders.
        cbOrderedUoM.Enabled = nudOrderQuantity.Enabled;
        // This must run after FillPurchasedPartDataToControl. Selecting the purchase unit here
        // raises cbOrderedUoM_SelectedIndexChanged. Because m_sCurrentUoM is still empty, that
        // handler only records the unit and does not rescale the quantity already loaded. This
        // call also rewrites txtCost from BaseCost.
        PopulateComboUoM();
        SetClosedCheckboxEnabled(ReceivedQuantity, Quantity);
        // Turning this off keeps the grid to the designer columns bound by DataPropertyName,
        // instead of one column for each PurchaseLot property.
        dgvReceipts.AutoGenerateColumns = false;
        dgvReceipts.AlternatingRowsDefaultCellStyle.BackColor = m_oDA.SchedulerConfiguration.AlternateRowColor;
        m_dReceivedConversionFactor = m_fConversionFactor;
        // When there is no inventory item, the on-hand total stays 0.
        InventoryItem inventoryItem = m_oDA.GetInventoryItem(m_oPurchasedPartsGroup.ItemMasterID);
        if (inventoryItem != null)
        {
            foreach (ItemLocation itemLocation in inventoryItem.ItemLocations)
            {
                m_dItemMasterOnHandQuantity += itemLocation.QuantityOnHand;
            }
        }
        // Lots are tied to the shipping branch only when advanced lot control is on and the item
        // is lot-controlled. Otherwise the branch stays 0.
        if (m_oDA.SchedulerConfiguration.EnableAdvancedLotControl && m_oDA.IsItemMasterLotControlled(m_oPurchasedPartsGroup.ItemMasterID))
        {
            m_iBranchIDForLot = m_oPurchaseOrder.ShippingAddressID;
        }
        // Each list is cloned before the form changes it, so Cancel can put the originals back on
        // the order.
        m_alOriginalPurchaseLots = m_oPurchaseOrder.PurchaseLots.Clone();
        // The grid binds to the live filtered list for this line, item and branch. FormClosed
        // turns this mode off again.
        m_oPurchaseOrder.PurchaseLots.MaintainCurrentFilteredList = true;
        m_oPurchaseOrder.PurchaseLots.FilteredList(m_oPurchasedPartsGroup.ItemMasterID, m_oPurchasedPartsGroup.PurchasedPartsGroupID, m_iBranchIDForLot);
        dgvReceipts.DataSource = m_oPurchaseOrder.PurchaseLots.CurrentFilteredList;
        m_alOriginalLandedCosts = m_oPurchaseOrder.LandedCosts.Clone();
        // The order's landed cost and discount lists are pointed at this line. FormClosed later
        // clears the landed cost one.
        m_oPurchaseOrder.LandedCosts.CurrentPurchasedPartsGroup = m_oPurchasedPartsGroup;
        m_alOriginalVendorDiscounts = m_oPurchaseOrder.Discounts.Clone();
        m_oPurchaseOrder.Discounts.CurrentPurchasedPartsGroup = m_oPurchasedPartsGroup;
        SetReadOnlyControls();
        // Receipts cannot be added to a cancelled order. Existing lots remain visible.
        if (m_oPurchaseOrder.Status == PurchasedPartStatusEnum.Cancelled)
        {
            tsbtnAddReceipt.Enabled = false;
        }
    }

    /// <summary>
    /// Rewrites the three limit labels from the vendor part. Each stock-unit limit is divided by
    /// the current ordered factor and rounded to 4 decimals, then followed by the given unit name.
    /// </summary>
    private void DisplayMinMaxFixedReorderQuantities(string PurchaseUoM)
    {
        double minimumReorderQuantityUnconverted = VendorPart.GetMinimumReorderQuantityUnconverted(m_oVendorPartLoc);
        double maximumReorderQuantityUnconverted = VendorPart.GetMaximumReorderQuantityUnconverted(m_oVendorPartLoc);
        double fixedReorderQuantityUnconverted = VendorPart.GetFixedReorderQuantityUnconverted(m_oVendorPartLoc);
        // A minimum or fixed value of 0, and a maximum of double.MaxValue, mean that no limit is
        // set. Stock-unit limits are shown in the purchase unit. For example, 120 at factor 12
        // shows as 10.
        lblMinReorderQtyValue.Text = ((minimumReorderQuantityUnconverted != 0.0) ? (Math.Round(minimumReorderQuantityUnconverted / m_fConversionFactor, 4).ToString() + " " + PurchaseUoM) : "None");
        lblMaxOrderQtyValue.Text = ((maximumReorderQuantityUnconverted != double.MaxValue) ? (Math.Round(maximumReorderQuantityUnconverted / m_fConversionFactor, 4).ToString() + " " + PurchaseUoM) : "None");
        lblFixedReorderQtyValue.Text = ((fixedReorderQuantityUnconverted != 0.0) ? (Math.Round(fixedReorderQuantityUnconverted / m_fConversionFactor, 4).ToString() + " " + PurchaseUoM) : "None");
    }

    /// <summary>
    /// Sets the spinner step from the vendor part's fixed reorder quantity. It is called when the
    /// form is filled and after each ordered unit change, so the step follows the current factor.
    /// </summary>
    private void SetOrderedQuantityIncrement()
    {
        double fixedReorderQuantityUnconverted = VendorPart.GetFixedReorderQuantityUnconverted(m_oVendorPartLoc);
        // The spinner steps by the fixed reorder quantity in purchase units only when that
        // quantity exceeds 1. For example, 24 at factor 12 steps by 2.
        if (fixedReorderQuantityUnconverted > 1.0)
        {
            nudOrderQuantity.Increment = Convert.ToDecimal(fixedReorderQuantityUnconverted / m_fConversionFactor);
        }
        else
        {
            nudOrderQuantity.Increment = 1m;
        }
    }

    /// <summary>
    /// Disables editing for users with read-only purchase order access. Cancel and the two tab
    /// controls are then turned back on, because the walk disables any control that is not a
    /// container.
    /// </summary>
    private void SetReadOnlyControls()
    {
        if (m_bReadOnlyForm)
        {
            DisableAllEditingControls();
            btnCancel.Enabled = true;
            landedCostControl1.Enabled = true;
            discountControl1.Enabled = true;
        }
    }

    /// <summary>
    /// Walks the form's top-level controls. Each control is enabled only if
    /// ControlShouldBeEnabledHelper accepts it, and the walk then recurses into its children.
    /// </summary>
    private void DisableAllEditingControls()
    {
        foreach (Control control in Controls)
        {
            // Containers stay enabled. Disabling them would also disable everything inside,
            // including the tabs and grid that must stay usable for viewing.
            control.Enabled = ControlShouldBeEnabledHelper(control);
            DisableAllEditingChildControls(control);
        }
    }

    /// <summary>
    /// In the read-only walk, tool strip buttons are disabled and grid columns become read-only,
    /// while the strip and grid themselves stay enabled so they can still be scrolled and viewed.
    /// Every nested control is then handled the same way.
    /// </summary>
    private void DisableAllEditingChildControls(Control parent)
    {
        if (parent is ToolStrip)
        {
            foreach (object item in ((ToolStrip)parent).Items)
            {
                ((ToolStripItem)item).Enabled = false;
            }
        }
        if (parent is DataGridView)
        {
            foreach (object column in ((DataGridView)parent).Columns)
            {
                ((DataGridViewColumn)column).ReadOnly = true;
            }
        }
        foreach (Control control in parent.Controls)
        {
            control.Enabled = ControlShouldBeEnabledHelper(control);
            DisableAllEditingChildControls(control);
        }
    }

    /// <summary>
    /// Returns true only for layout containers, tab pages, grids and tool strips. Any other
    /// control, including buttons and user controls, returns false.
    /// </summary>
    private bool ControlShouldBeEnabledHelper(Control c)
    {
        return c is TabControl || c is TabPage || c is Panel || c is GroupBox || c is TableLayoutPanel || c is DataGridView || c is ToolStrip || c is SplitContainer;
    }

    public string VendorPartNumber => txtVendorPartNumber.Text;
    public string Cost => txtCost.Text;
    public string GLAccountNumber => txtAccCode.Text;
    public string Description => txtDescription.Text;
    public bool IsOutstanding => m_IsOutstanding;
    /// <summary>
    /// Reads the status from lblStatus rather than from the group. ChangeComboStatus can show
    /// Closed or Partial on the label without writing it to the group. An empty label gives New.
    /// </summary>
    public PurchasedPartStatusEnum Status
    {
        get
        {
            PurchasedPartStatusEnum result = PurchasedPartStatusEnum.New;
            if (lblStatus.Text.Length > 0)
            {
                // "Closed" is matched directly. Any other label text must be an enum name, or
                // Enum.Parse throws.
                return (lblStatus.Text == "Closed") ? PurchasedPartStatusEnum.Closed : ((PurchasedPartStatusEnum)Enum.Parse(typeof(PurchasedPartStatusEnum), lblStatus.Text));
            }
            return result;
        }
    }
    public string WorkOrderNumber => txtWorkOrderNumber.Text;
    /// <summary>
    /// Setter only. It shows or hides the work order box together with its label, and ValidateForm
    /// checks the number only while the box is visible.
    /// </summary>
    public bool WorkOrderNumberVisible
    {
        set
        {
            txtWorkOrderNumber.Visible = value;
            lblWorkOrderNumber.Visible = value;
        }
    }
    /// <summary>
    /// The result is in the ordered unit when the received and ordered units differ. The exception
    /// is a Partial line on a non-stock order, where the typed value is returned as entered. Text
    /// that is not a number reads as 0.
    /// </summary>
    public double ReceivedQuantity
    {
        get
        {
            if (IsNumeric(textQtyReceived.Text))
            {
                double receivedQuantity = double.Parse(textQtyReceived.Text);
                if (m_oPurchasedPartsGroup.Status != PurchasedPartStatusEnum.Partial)
                {
                    // The selected items are compared as strings, so two different units trigger
                    // the conversion to the ordered unit through CalculateReceivedQuantity.
                    if ((string)cbReceivedUoM.SelectedItem != (string)cbOrderedUoM.SelectedItem)
                    {
                        return CalculateReceivedQuantity(receivedQuantity);
                    }
                    return receivedQuantity;
                }
                if (m_bIsStockPurchaseOrder)
                {
                    if ((string)cbReceivedUoM.SelectedItem != (string)cbOrderedUoM.SelectedItem)
                    {
                        return CalculateReceivedQuantity(receivedQuantity);
                    }
                    return receivedQuantity;
                }
                return receivedQuantity;
            }
            return 0.0;
        }
    }
    public string Comment => txtComment.Text;
    public bool UpdateAllComments => chkUpdateAllComment.Checked;
    /// <summary>
    /// This is the picker's value even when its box is unchecked. IsOverwriteExpectedDate tells the
    /// caller whether that value was chosen on purpose.
    /// </summary>
    public DateTime PartExpectedDate => dtpExpectedDate.Value;
    public DateTime PartPromisedDate
    {
        get
        {
            if (dtpPromisedDate.Checked)
            {
                return dtpPromisedDate.Value;
            }
            // DateTime.MinValue stands for "no promised date" when the picker is unchecked.
            return DateTime.MinValue;
        }
    }
    public bool IsOverwriteExpectedDate => dtpExpectedDate.Checked;
    public string Rack => txtRack.Text;
    public string Slot => txtSlot.Text;

    /// <summary>
    /// Runs after Initialize. It initializes or removes the landed cost and discount tabs according
    /// to configuration, removes Receipts when it cannot apply, and converts lot quantities into
    /// display units. Only then does it subscribe to lot list changes.
    /// </summary>
    private void frmPurchasedPart_Load(object sender, EventArgs e)
    {
        // The flag suppresses grid refreshes in tcMain_SelectedIndexChanged while tabs are being
        // removed and the controls are not yet initialized.
        m_LoadingLandedCostsAndDiscounts = true;
        if (m_oDA.SchedulerConfiguration.LandedCosts)
        {
            landedCostControl1.Initialize(m_oDA, m_oAppObject, m_oPurchaseOrder, Icon, m_oPurchasedPartsGroup);
            landedCostControl1.RefreshGrid();
        }
        else if (tcMain.TabPages.Contains(tpLandedCosts))
        {
            tcMain.TabPages.Remove(tpLandedCosts);
        }
        if (m_oDA.SchedulerConfiguration.VendorDiscounts)
        {
            // The discount control is initialized without a refresh. Its grid is refreshed when
            // its tab is selected or after Apply.
            discountControl1.Initialize(m_oDA, m_oAppObject, m_oPurchaseOrder, Icon, m_oPurchasedPartsGroup);
        }
        else if (tcMain.TabPages.Contains(tpDiscounts))
        {
            tcMain.TabPages.Remove(tpDiscounts);
        }
        // Receipts need a saved order, an inventory item and a line past New. Otherwise the tab is
        // removed.
        bool flag = Status == PurchasedPartStatusEnum.New || m_oPurchaseOrder.PurchaseOrderID == 0 || m_oPurchasedPartsGroup.ItemMasterID == 0;
        if (flag && tcMain.TabPages.Contains(tpReceipts))
        {
            tcMain.TabPages.Remove(tpReceipts);
        }
        // For inventory items, the received total comes only from the receipts grid. Typing is
        // allowed only when the item master ID is 0.
        textQtyReceived.ReadOnly = m_oPurchasedPartsGroup.ItemMasterID != 0;
        // When no tab remains to show, the form shrinks by the tab control's height.
        if (!m_oDA.SchedulerConfiguration.LandedCosts && !m_oDA.SchedulerConfiguration.VendorDiscounts && flag)
        {
            splitContainer1.Height -= tcMain.Height;
            Height -= tcMain.Height;
            tcMain.Visible = false;
        }
        m_LoadingLandedCostsAndDiscounts = false;
        // The initial pass converts every lot's stored stock quantity into its display unit. It
        // does nothing when no received unit is selected, for example when the unit map was empty.
        UpdatePurchaseLotsReceivingDisplayUnit(InitialLoad: true, ReceivedQuantityUnitChange: false);
        // Lots already flagged for deletion by an earlier visit to this form are painted in the
        // deleted style.
        foreach (DataGridViewRow row in dgvReceipts.Rows)
        {
            if (row.DataBoundItem is PurchaseLot purchaseLot && purchaseLot.ToBeDeleted)
            {
                SetReceiptRowStyle(row.Index, ToBeDeleted: true);
            }
        }
        // This handler is attached only after the initial unit pass above. Any change
        // notifications raised by those property writes therefore do not rerun the status
        // calculation while the form is still loading.
        m_oPurchaseOrder.PurchaseLots.CurrentFilteredList.ListChanged += PurchaseLotsChanged;
    }

    /// <summary>
    /// With no application object, both flags keep their default of false. That means no
    /// over-receive permission and an editable form.
    /// </summary>
    private void SetUserSecurity()
    {
        if (m_oAppObject != null)
        {
            m_bAllowOverReceiving = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPAllowOverReceiving");
            m_bReadOnlyForm = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchaseOrderReadOnly");
        }
    }

    /// <summary>
    /// Fills both unit combos and the grid unit column from m_dcUnits, and selects the line's
    /// purchase unit in both combos, which raises their SelectedIndexChanged handlers. It then
    /// resets txtCost from BaseCost and locks the unit controls on non-stock orders.
    /// </summary>
    private void PopulateComboUoM()
    {
        // With no units at all, every unit control is hidden. The method returns before txtCost is
        // rewritten, so the cost from FillPurchasedPartDataToControl remains.
        if (m_dcUnits.Count == 0)
        {
            lblUoM.Visible = false;
            lblReceivedUoM.Visible = false;
            cbOrderedUoM.Visible = false;
            cbReceivedUoM.Visible = false;
            chReceiptsUoM.Visible = false;
            return;
        }
        cbOrderedUoM.Items.Clear();
        cbReceivedUoM.Items.Clear();
        if (m_dcUnits.Count > 0)
        {
            foreach (string key in m_dcUnits.Keys)
            {
                cbOrderedUoM.Items.Add(key);
                cbReceivedUoM.Items.Add(key);
                chReceiptsUoM.Items.Add(key);
            }
            // If the purchase unit is not in the map, nothing is selected. The selection handlers
            // then never run, and m_sCurrentUoM stays empty.
            if (m_dcUnits.ContainsKey(m_oPurchasedPartsGroup.PurchaseUoM))
            {
                cbOrderedUoM.SelectedItem = m_oPurchasedPartsGroup.PurchaseUoM;
                cbReceivedUoM.SelectedItem = m_oPurchasedPartsGroup.PurchaseUoM;
            }
        }
        txtCost.Text = m_oPurchasedPartsGroup.BaseCost.ToString("#.00##");
        // On non-stock orders the ordered and received units, including the unit column in the
        // receipts grid, cannot be changed.
        if (!m_bIsStockPurchaseOrder)
        {
            lblUoM.Enabled = false;
            lblReceivedUoM.Enabled = false;
            cbOrderedUoM.Enabled = false;
            cbReceivedUoM.Enabled = false;
            dgvReceipts.Columns[chReceiptsUoM.Index].ReadOnly = true;
        }
    }

    /// <summary>
    /// Keeps each lot's displayed quantity, unit and factor consistent with the received unit. With
    /// ReceivedQuantityUnitChange, lots in another unit are rescaled to the newly selected one.
    /// With InitialLoad, each lot's displayed quantity is derived from its stored ReceivedQuantity.
    /// Lots are changed in place through their properties.
    /// </summary>
    private void UpdatePurchaseLotsReceivingDisplayUnit(bool InitialLoad, bool ReceivedQuantityUnitChange)
    {
        if (cbReceivedUoM.SelectedItem != null)
        {
            string text = cbReceivedUoM.SelectedItem.ToString();
            if (m_oPurchaseOrder.PurchaseLots.CurrentFilteredList != null)
            {
                foreach (PurchaseLot item in m_oPurchaseOrder.PurchaseLots.CurrentFilteredList)
                {
                    // On a received-unit change, each lot's displayed quantity is rescaled from
                    // its old unit to the new one. The amount in stock units stays the same. For
                    // example, 2 of a unit with factor 12, switched to a unit with factor 6,
                    // becomes 2 * 12 / 6 = 4.
                    if (ReceivedQuantityUnitChange && item.DisplayedReceivedUnit != null && item.DisplayedReceivedUnit != text)
                    {
                        double oldUnitFactor = 1.0;
                        double newUnitFactor = 1.0;
                        // When the new unit is the stock unit, its factor is taken as 1, so only
                        // the old factor is applied. For example, 2 at factor 12 becomes 24.
                        if (text != m_oPurchasedPartsGroup.StockUoM)
                        {
                            m_dcUnits.TryGetValue(item.DisplayedReceivedUnit, out oldUnitFactor);
                            m_dcUnits.TryGetValue(text, out newUnitFactor);
                            item.DisplayedReceivedUnitConversionFactor = newUnitFactor;
                            item.DisplayedReceivedQuantity *= oldUnitFactor / newUnitFactor;
                        }
                        else
                        {
                            m_dcUnits.TryGetValue(item.DisplayedReceivedUnit, out oldUnitFactor);
                            item.DisplayedReceivedUnitConversionFactor = 1.0;
                            item.DisplayedReceivedQuantity *= oldUnitFactor;
                        }
                        item.DisplayedReceivedUnit = text;
                    }
                    else if (InitialLoad)
                    {
                        double unitFactor = 1.0;
                        if (item.DisplayedReceivedUnit != null)
                        {
                            m_dcUnits.TryGetValue(item.DisplayedReceivedUnit, out unitFactor);
                            item.DisplayedReceivedUnitConversionFactor = unitFactor;
                            // A lot's ReceivedQuantity is divided by the unit factor for display.
                            // For example, 36 at factor 12 shows as 3. Lots with no remembered
                            // unit are shown in the purchase unit.
                            item.DisplayedReceivedQuantity = item.ReceivedQuantity / unitFactor;
                        }
                        else
                        {
                            m_dcUnits.TryGetValue(m_oPurchasedPartsGroup.PurchaseUoM, out unitFactor);
                            item.DisplayedReceivedUnitConversionFactor = unitFactor;
                            item.DisplayedReceivedQuantity = item.ReceivedQuantity / unitFactor;
                        }
                        // A lot with no stored unit ID, or no unit name, takes the currently
                        // selected received unit as its display unit.
                        if (!item.DisplayedReceivedUnitID.HasValue)
                        {
                            item.DisplayedReceivedUnit = text;
                        }
                        if (item.DisplayedReceivedUnit == null)
                        {
                            item.DisplayedReceivedUnit = text;
                        }
                    }
                }
            }
            // The grid is repainted so the rescaled quantities and units appear at once.
            dgvReceipts.Refresh();
        }
    }

    /// <summary>
    /// Accept and Close. This runs the same validation as Apply, with the over-receive check
    /// skipped on unsaved orders. It then recomputes the status, honouring the Closed checkbox, and
    /// closes with OK. Unlike Apply, it does not call UpdateEditedPart itself.
    /// </summary>
    private void btnUpdate_Click(object sender, EventArgs e)
    {
        // An unsaved order, with ID 0, skips the over-receive check and goes straight to form
        // validation.
        if ((m_oPurchaseOrder.PurchaseOrderID == 0 || ValidateReceivingQuantity()) && ValidateForm())
        {
            ChangeComboStatus(calledFromEdit: false);
            DialogResult = DialogResult.OK;
            Close();
        }
    }

    public string PurchaseUoM => m_sCurrentUoM;
    public double ConversionFactor => m_fConversionFactor;
    /// <summary>
    /// New lines, and any line while not in edit mode, have an editable quantity. An existing line
    /// past New can be edited only on a stock order whose user has the ordered-quantity permission.
    /// </summary>
    public bool QuantityIsEditable
    {
        get
        {
            if (m_Edit && m_oPurchasedPartsGroup.Status != PurchasedPartStatusEnum.New)
            {
                if (m_bIsStockPurchaseOrder)
                {
                    return BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPPurchasingAllowEditingOrderedQuantity");
                }
                return false;
            }
            return true;
        }
    }
    /// <summary>
    /// Returns the spinner value in the currently selected ordered unit, unchanged on both stock
    /// and non-stock orders. A spinner always holds a decimal, so the fallback of 0 is reached only
    /// if that value fails to parse.
    /// </summary>
    public double Quantity
    {
        get
        {
            if (IsNumeric(nudOrderQuantity.Value.ToString()))
            {
                if (!m_bIsStockPurchaseOrder)
                {
                    _ = (string)cbOrderedUoM.SelectedItem == m_oPurchasedPartsGroup.PurchaseUoM;
                    return Convert.ToDouble(nudOrderQuantity.Value);
                }
                return Convert.ToDouble(nudOrderQuantity.Value);
            }
            return 0.0;
        }
    }

    /// <summary>
    /// This overload takes objects such as nudOrderQuantity.Value and parses them as decimal.
    /// String arguments resolve to the private overload, which parses them as double.
    /// </summary>
    public static bool IsNumeric(object dt)
    {
        try
        {
            // The parse uses the current culture, so a value that uses the culture's decimal
            // separator passes.
            decimal.Parse(dt.ToString());
            return true;
        }
        catch
        {
            return false;
        }
    }

    /// <summary>
    /// Raised when PopulateComboUoM selects the purchase unit and whenever the user picks another
    /// ordered unit. It rescales the quantity and cost, records the unit change on the group, then
    /// refreshes the step, decimals, conversion text and limit labels for the new factor.
    /// </summary>
    private void cbOrderedUoM_SelectedIndexChanged(object sender, EventArgs e)
    {
        string text = cbOrderedUoM.SelectedItem.ToString();
        // The first selection, while m_sCurrentUoM is empty, only records the unit. Later
        // selections rescale the quantity and cost.
        if (m_sCurrentUoM != null && m_sCurrentUoM != "" && text != m_sCurrentUoM)
        {
            if (cbOrderedUoM.SelectedIndex != -1)
            {
                m_fConversionFactor = m_dcUnits[cbOrderedUoM.SelectedItem.ToString()];
                // The quantity is re-expressed through stock units: quantity * old factor / new
                // factor. For example, 5 at factor 12 switched to factor 1 becomes 60.
                double val = Convert.ToDouble(nudOrderQuantity.Value);
                double oldUnitFactor = m_dcUnits[m_sCurrentUoM];
                val *= oldUnitFactor;
                val /= m_fConversionFactor;
                nudOrderQuantity.Value = (decimal)val;
                lblConversion.Visible = true;
                // Cost follows the unit: the per-stock-unit vendor cost times the new factor. For
                // example, 1.00 per stock unit at factor 12 gives 12.00.
                txtCost.Text = (m_dCostInStockUnit * m_fConversionFactor).ToString("#.00##");
                SetClosedCheckboxEnabled(ReceivedQuantity, val);
            }
            // The outgoing unit and factor are stored on the group. ValidateForm uses
            // PreviousConversionFactor to restore the quantity when the limit check rejects it.
            m_oPurchasedPartsGroup.PreviousPurchaseUoM = m_sCurrentUoM;
            m_oPurchasedPartsGroup.PreviousConversionFactor = m_dcUnits[m_sCurrentUoM];
            m_oPurchasedPartsGroup.PurchaseUoM = text;
            m_oPurchasedPartsGroup.ConversionFactor = m_fConversionFactor;
        }
        m_sCurrentUoM = text;
        // The step and decimal places are recomputed after m_fConversionFactor changes, because
        // the fixed reorder step is expressed in the ordered unit.
        SetOrderedQuantityIncrement();
        SetOrderedQuantityDecimalPlaces();
        // Choosing the stock unit hides the conversion text, since one stock unit always equals
        // itself.
        if (m_sCurrentUoM != m_oPurchasedPartsGroup.StockUoM)
        {
            lblConversion.Text = "1 {0} = {1} {2}";
            lblConversion.Text = string.Format(lblConversion.Text, text, m_fConversionFactor, m_oPurchasedPartsGroup.StockUoM);
        }
        else
        {
            lblConversion.Visible = false;
        }
        DisplayMinMaxFixedReorderQuantities(text);
    }

    /// <summary>
    /// Copies the stored line into the controls. Quantities are rounded to 4 decimals for display,
    /// the expected date falls back to the order's date, and an unset promised date leaves the
    /// picker unchecked.
    /// </summary>
    private void FillPurchasedPartDataToControl()
    {
        // All bits set with scale 0 is decimal.MaxValue. This lifts the designer's cap of
        // 1,000,000 before the stored quantity is loaded.
        nudOrderQuantity.Maximum = new decimal(-1, -1, -1, isNegative: false, 0);
        txtCost.Text = m_oPurchasedPartsGroup.BaseCost.ToString("#.00##");
        txtDescription.Text = m_oPurchasedPartsGroup.Description;
        // The shown received quantity is the current amount plus the amount received earlier.
        textQtyReceived.Text = Math.Round(m_oPurchasedPartsGroup.QuantityReceived + m_oPurchasedPartsGroup.PreviousQuantityReceived, 4).ToString();
        txtVendorPartNumber.Text = m_oPurchasedPartsGroup.VendorPartNumber;
        lblStatus.Text = m_oPurchasedPartsGroup.Status.ToString();
        // The stored quantity is rounded to 4 decimals by formatting it before it is converted to
        // decimal.
        nudOrderQuantity.Value = Convert.ToDecimal(m_oPurchasedPartsGroup.Quantity.ToString("0.####"));
        // The account number is converted with ToString, so the box shows whatever text form the
        // stored value has.
        txtAccCode.Text = m_oPurchasedPartsGroup.GLAccountNumber.ToString();
        txtComment.Text = m_oPurchasedPartsGroup.Comment;
        // The expected-date box is checked only when the line has its own date and that date was
        // overwritten. Otherwise the order's expected date is shown.
        dtpExpectedDate.Checked = ((m_oPurchasedPartsGroup.ExpectedDate != DateTime.MinValue) ? m_oPurchasedPartsGroup.HasOverwrittenExpectedDate : false);
        dtpExpectedDate.Value = ((m_oPurchasedPartsGroup.ExpectedDate != DateTime.MinValue) ? (dtpExpectedDate.Checked ? m_oPurchasedPartsGroup.ExpectedDate : m_orderExpectedDate) : m_orderExpectedDate);
        if (m_oPurchasedPartsGroup.PromisedDate != DateTime.MinValue)
        {
            dtpPromisedDate.Checked = true;
            dtpPromisedDate.Value = m_oPurchasedPartsGroup.PromisedDate;
        }
        else
        {
            dtpPromisedDate.Checked = false;
            // An unset promised date leaves the picker unchecked but showing today, so checking it
            // starts from the current date.
            dtpPromisedDate.Value = DateTime.Today;
        }
        // The spinner step is based on the group's stored factor at this point. The unit selection
        // in PopulateComboUoM sets it again.
        SetOrderedQuantityIncrement();
        SetOrderedQuantityDecimalPlaces();
        txtWorkOrderNumber.Text = m_oPurchasedPartsGroup.WorkOrderNumber;
        txtRack.Text = m_oPurchasedPartsGroup.Rack;
        txtSlot.Text = m_oPurchasedPartsGroup.Slot;
    }

    /// <summary>
    /// Runs the checks in order and stops at the first failure, usually moving focus to the
    /// offending control and showing a message. The checks cover cost and quantity formats, reorder
    /// limits when the quantity is editable, non-negative receipts on Partial or Closed lines, the
    /// comment length, the work order number, a non-zero ordered quantity for existing lines, and
    /// every receipt lot.
    /// </summary>
    private bool ValidateForm()
    {
        if (txtCost.Text.Length == 0)
        {
            txtCost.Focus();
            ZALDETIABox.Show("Cost is not specified !", Text);
            return false;
        }
        if (!IsNumeric(txtCost.Text))
        {
            txtCost.Focus();
            ZALDETIABox.Show("Cost is not a valid number !", Text);
            return false;
        }
        if (textQtyReceived.Text.Length == 0)
        {
            textQtyReceived.Focus();
            ZALDETIABox.Show("Qty is not specified !", Text);
            return false;
        }
        if (!IsNumeric(textQtyReceived.Text))
        {
            textQtyReceived.Focus();
            ZALDETIABox.Show("Quantity Received is not a valid number !", Text);
            return false;
        }
        try
        {
            double.Parse(textQtyReceived.Text);
        }
        catch
        {
            textQtyReceived.Focus();
            ZALDETIABox.Show("Please enter a valid number to continue !", Text);
            return false;
        }
        // The spinner value is a decimal, so this call resolves to the public object overload,
        // which parses with decimal.Parse.
        if (!IsNumeric(nudOrderQuantity.Value))
        {
            nudOrderQuantity.Focus();
            ZALDETIABox.Show("Quantity Ordered is not a valid number !", Text);
            return false;
        }
        try
        {
            double.Parse(nudOrderQuantity.Value.ToString());
        }
        catch
        {
            nudOrderQuantity.Focus();
            ZALDETIABox.Show("Please enter a valid number to continue !", Text);
            return false;
        }
        if (nudOrderQuantity.Enabled)
        {
            List<string> warnings = new List<string>();
            List<string> errors = new List<string>();
            // Reorder limits are checked only when the ordered quantity is editable. A locked
            // quantity is never re-validated here.
            PurchaseOrderControlRevised.CheckMinMaxFixedQuantitiesForPurchasedPartLine(Convert.ToDouble(nudOrderQuantity.Value), m_oPurchasedPartsGroup, warnings, errors, null, m_oDA, 0, 0, m_oPurchaseOrderControlRevised.m_bCanOverrideMinReorderQuantity, m_oPurchaseOrderControlRevised.m_bOverrideFixedReorderQuantity, m_oPurchaseOrderControlRevised.m_bCannotExceedMaxOrderQuantity, m_oVendorPartLoc, false);
            string partsLineValidationMessage = PurchaseOrderControlRevised.GetPartsLineValidationMessage(warnings, errors);
            if (!string.IsNullOrEmpty(partsLineValidationMessage))
            {
                bool hasErrors = errors.Count > 0;
                string text;
                if (hasErrors)
                {
                    text = "Invalid quantity.";
                }
                else
                {
                    text = "The quantity generated the following warnings. Continue anyway?";
                }
                // Errors offer only OK and always block. Warnings offer OK/Cancel, and only OK
                // lets validation continue.
                if (MessageBox.Show(this, text + Environment.NewLine + Environment.NewLine + partsLineValidationMessage, "Quantity Validation", hasErrors ? MessageBoxButtons.OK : MessageBoxButtons.OKCancel) != DialogResult.OK)
                {
                    return false;
                }
                if (hasErrors)
                {
                    // After an error, the quantity is restored from the group's stored quantity.
                    // That quantity is re-expressed from the previous factor into the current one.
                    // For example, 10 at previous factor 12 with current factor 1 shows 120.
                    nudOrderQuantity.Value = Convert.ToDecimal((m_oPurchasedPartsGroup.Quantity * m_oPurchasedPartsGroup.PreviousConversionFactor / m_fConversionFactor).ToString("0.####"));
                    return false;
                }
            }
        }
        if (m_oPurchasedPartsGroup.Status == PurchasedPartStatusEnum.Partial || m_oPurchasedPartsGroup.Status == PurchasedPartStatusEnum.Closed)
        {
            double receivedQuantity = double.Parse(textQtyReceived.Text);
            double orderedQuantity = Convert.ToDouble(nudOrderQuantity.Value);
            if ((string)cbReceivedUoM.SelectedItem == m_oPurchasedPartsGroup.StockUoM)
            {
                receivedQuantity /= m_dReceivedConversionFactor;
            }
            if ((string)cbOrderedUoM.SelectedItem == m_oPurchasedPartsGroup.StockUoM)
            {
                orderedQuantity /= m_fConversionFactor;
            }
            // A negative received quantity is reset to 0 and rejected. This applies only to
            // Partial and Closed lines.
            if (decimal.Parse(textQtyReceived.Text) < decimal.Zero)
            {
                ZALDETIABox.Show("Quantity received can not be negative!", Text);
                textQtyReceived.Text = "0";
                textQtyReceived.Focus();
                return false;
            }
        }
        // Comments are cut to 1000 characters, the same as the text box MaxLength.
        if (txtComment.Text.Length > 1000)
        {
            txtComment.Text = txtComment.Text.Substring(0, 1000);
        }
        // Once a work order number is stored, it can be changed but not cleared.
        if (!string.IsNullOrWhiteSpace(m_oPurchasedPartsGroup.WorkOrderNumber) && string.IsNullOrWhiteSpace(txtWorkOrderNumber.Text))
        {
            ZALDETIABox.Show("Work Order Number can not be removed!", Text);
            txtWorkOrderNumber.Text = m_oPurchasedPartsGroup.WorkOrderNumber;
            txtWorkOrderNumber.Focus();
            return false;
        }
        // The work order number is trimmed and checked against the database only while its box is
        // visible and not blank.
        if (txtWorkOrderNumber.Visible && txtWorkOrderNumber.Text.Trim().Length > 0)
        {
            txtWorkOrderNumber.Text = txtWorkOrderNumber.Text.Trim();
            if (!ValidateWorkOrderNumber())
            {
                return false;
            }
        }
        // A zero ordered quantity is accepted only for lines that were New when the form opened.
        // Other lines must be cancelled instead.
        if (Quantity <= 0.0 && m_eExistingStatus != PurchasedPartStatusEnum.New)
        {
            MessageBox.Show("The part may not have an Ordered quantity of 0. The part should be cancelled if necessary.", Text);
            return false;
        }
        // Every receipt lot for this line must pass, except lots flagged for deletion. The first
        // lot that fails stops the save.
        foreach (PurchaseLot item in m_oPurchaseOrder.PurchaseLots.CurrentFilteredList)
        {
            if (!item.ToBeDeleted)
            {
                if (item.DisplayedReceivedQuantity <= 0.0)
                {
                    MessageBox.Show("The Received Quantity for each Receipt must be greater than 0.", Text);
                    return false;
                }
                // Displayed quantity times its factor gives stock units. A lot may not drop below
                // what production has already drawn from it. Lots marked for deletion are skipped.
                if (Convert.ToDecimal(item.DisplayedReceivedQuantity * item.DisplayedReceivedUnitConversionFactor) < item.StockQuantityUsed)
                {
                    MessageBox.Show("The Received Quantity for lot # " + item.ID.ToString() + " must not be less than the Used Quantity of " + item.StockQuantityUsed.ToString() + ".", Text);
                    return false;
                }
            }
        }
        return true;
    }

    /// <summary>
    /// Looks the entered work order number up and accepts it only when exactly one row comes back.
    /// Zero rows and duplicate rows are both rejected.
    /// </summary>
    private bool ValidateWorkOrderNumber()
    {
        if (m_oDA != null)
        {
            // The number must match exactly one work order row. Without data access, the check
            // passes.
            if (m_oDA.GetWorkOrderDataFromNumber(WorkOrderNumber).Tables[0].Rows.Count == 1)
            {
                return true;
            }
            ZALDETIABox.Show("Work Order Number is not valid.", Text);
            return false;
        }
        return true;
    }

    /// <summary>
    /// The Cancel button closes with DialogResult.Cancel. Before that, the order's lots, landed
    /// costs and discounts and the line's status are restored from the copies taken in Initialize.
    /// </summary>
    private void btnCancel_Click(object sender, EventArgs e)
    {
        if (m_alOriginalPurchaseLots != null)
        {
            m_oPurchaseOrder.PurchaseLots = m_alOriginalPurchaseLots;
        }
        // The status is restored whether or not the lists were cloned, because ChangeComboStatus
        // may already have written Closed or Outstanding to the group.
        m_oPurchasedPartsGroup.Status = m_eExistingStatus;
        if (m_alOriginalLandedCosts != null)
        {
            m_oPurchaseOrder.LandedCosts = m_alOriginalLandedCosts;
        }
        if (m_alOriginalVendorDiscounts != null)
        {
            m_oPurchaseOrder.Discounts = m_alOriginalVendorDiscounts;
        }
    }

    /// <summary>
    /// Sets lblStatus from the received and ordered quantities, which are compared in the purchase
    /// unit. The checkbox Closed and Outstanding results are also written to the group.
    /// Closed-by-quantity and Partial results change only the label, and the Status property later
    /// reads that label. Finally it re-evaluates whether Closed can be ticked.
    /// </summary>
    private void ChangeComboStatus(bool calledFromEdit)
    {
        // Status is recomputed only for lines that are past New. The Closed checkbox wins, unless
        // the call came from a receipt grid change. A full receipt, compared after rounding both
        // sides to 4 decimals, shows Closed. Zero received gives Outstanding, and anything in
        // between shows Partial.
        if (m_oPurchasedPartsGroup.Status != PurchasedPartStatusEnum.New)
        {
            double receivedQuantity = double.Parse(textQtyReceived.Text);
            // A received quantity entered in the stock unit is brought back to the purchase unit
            // before it is compared with the ordered quantity. For example, 24 with a factor of 12
            // gives 2.
            if ((string)cbReceivedUoM.SelectedItem == m_oPurchasedPartsGroup.StockUoM && m_dcUnits.ContainsKey(m_oPurchasedPartsGroup.PurchaseUoM))
            {
                receivedQuantity /= m_dcUnits[m_oPurchasedPartsGroup.PurchaseUoM];
            }
            if (textQtyReceived.Text.Length == 0)
            {
                return;
            }
            if (!IsNumeric(textQtyReceived.Text))
            {
                textQtyReceived.Focus();
                ZALDETIABox.Show("Quantity Received is not a valid number!", Text);
                return;
            }
            else if (chkClosed.Checked && !calledFromEdit)
            {
                lblStatus.Text = PurchasedPartStatusEnum.Closed.ToString();
                m_oPurchasedPartsGroup.Status = PurchasedPartStatusEnum.Closed;
            }
            else if (Math.Round(receivedQuantity, 4) >= Math.Round(Convert.ToDouble(nudOrderQuantity.Value), 4))
            {
                lblStatus.Text = PurchasedPartStatusEnum.Closed.ToString();
                chkClosed.Checked = true;
            }
            else if (decimal.Parse(receivedQuantity.ToString()) == decimal.Zero)
            {
                lblStatus.Text = PurchasedPartStatusEnum.Outstanding.ToString();
                m_oPurchasedPartsGroup.Status = PurchasedPartStatusEnum.Outstanding;
                chkClosed.Checked = false;
            }
            else
            {
                lblStatus.Text = PurchasedPartStatusEnum.Partial.ToString();
                chkClosed.Checked = false;
            }
            SetClosedCheckboxEnabled(ReceivedQuantity, Quantity);
        }
    }

    /// <summary>
    /// Returns false when the received text cannot be parsed. Otherwise it converts the received
    /// quantity to the ordered unit when the received unit differs from the group's purchase unit,
    /// and compares the result with the group's stored Quantity rather than the spinner. It returns
    /// true when there is no over-receipt, or when the warning is turned off or the user answers
    /// Yes.
    /// </summary>
    private bool ValidateReceivingQuantity()
    {
        double receivedQuantity = 0.0;
        try
        {
            receivedQuantity = double.Parse(textQtyReceived.Text);
            if ((string)cbReceivedUoM.SelectedItem != m_oPurchasedPartsGroup.PurchaseUoM)
            {
                receivedQuantity = CalculateReceivedQuantity(receivedQuantity);
            }
        }
        catch
        {
            return false;
        }
        // The over-receive prompt appears only when the configuration asks for it. Without the
        // permission, the user sees OK only and the save is blocked. With the permission, Yes
        // proceeds and No blocks.
        if (receivedQuantity > m_oPurchasedPartsGroup.Quantity && m_oSchedConfig.PurchasingWarningForOverReceiving)
        {
            DialogResult dialogResult = DialogResult.None;
            dialogResult = ((!m_bAllowOverReceiving) ? MessageBox.Show("You do not have permission to over receive a part.", "Over Receive", MessageBoxButtons.OK, MessageBoxIcon.Hand) : MessageBox.Show("Are you sure you want to over receive the part?", "Over Receive", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation));
            if (dialogResult == DialogResult.OK)
            {
                // DialogResult is set to None so that, for example, a pending OK does not close
                // the form after a blocked over-receipt.
                DialogResult = DialogResult.None;
                return false;
            }
            if (dialogResult == DialogResult.No)
            {
                // Both answers to the outstanding prompt keep the dialog open. Yes only sets the
                // flag exposed by IsOutstanding, which the next Apply passes on.
                if (m_oSchedConfig.PromptPurchaseOrderOutstandingWhenOverReceiving)
                {
                    dialogResult = MessageBox.Show("Do you want to mark the Purchase Order as Outstanding?", "Mark as Outstanding?", MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation);
                    if (dialogResult == DialogResult.Yes)
                    {
                        m_IsOutstanding = true;
                        DialogResult = DialogResult.None;
                        return false;
                    }
                    DialogResult = DialogResult.None;
                    return false;
                }
                DialogResult = DialogResult.None;
                return false;
            }
        }
        return true;
    }

    /// <summary>
    /// Relabels the delete button for the selected lot: Undelete for a flagged lot, Delete for any
    /// other. With no selection the label is left as it is.
    /// </summary>
    private void SetDeleteReceiptsButtonBehavior()
    {
        if (dgvReceipts.SelectedRows == null || dgvReceipts.SelectedRows.Count <= 0)
        {
            return;
        }
        PurchaseLot purchaseLot = dgvReceipts.SelectedRows[0].DataBoundItem as PurchaseLot;
        if (purchaseLot != null)
        {
            if (purchaseLot.ToBeDeleted)
            {
                tsbtnDeleteReceipt.Text = "Undelete";
                tsbtnDeleteReceipt.ToolTipText = "Undelete the selected receipt that was to be deleted";
            }
            else
            {
                tsbtnDeleteReceipt.Text = "Delete";
                tsbtnDeleteReceipt.ToolTipText = "Mark the selected receipt to be deleted";
            }
        }
    }

    /// <summary>
    /// Paints a receipt row as flagged, in light coral with an explanatory tooltip on every cell,
    /// or restores its normal look. An index outside the grid is ignored.
    /// </summary>
    private void SetReceiptRowStyle(int RowIndex, bool ToBeDeleted)
    {
        if (RowIndex <= -1 || RowIndex >= dgvReceipts.Rows.Count)
        {
            return;
        }
        DataGridViewRow dataGridViewRow = dgvReceipts.Rows[RowIndex];
        if (ToBeDeleted)
        {
            dataGridViewRow.DefaultCellStyle.BackColor = Color.LightCoral;
            {
                foreach (DataGridViewCell cell in dataGridViewRow.Cells)
                {
                    cell.ToolTipText = "This receipt will be deleted and lot inventory will be rolled back when the purchase order is saved.";
                }
                return;
            }
        }
        // Non-deleted rows go back to the grid's alternating colors.
        dataGridViewRow.DefaultCellStyle.BackColor = ((RowIndex % 2 == 0) ? SystemColors.Window : m_oDA.SchedulerConfiguration.AlternateRowColor);
        foreach (DataGridViewCell cell2 in dataGridViewRow.Cells)
        {
            cell2.ToolTipText = string.Empty;
        }
    }

    private double CalculateReceivedQuantity(double fQtyReceived)
    {
        // This converts a received quantity into the ordered unit. For example, 24 entered at
        // received factor 1 with an ordered factor of 12 gives 2.
        return fQtyReceived * m_dReceivedConversionFactor / m_fConversionFactor;
    }

    private bool IsNumeric(string num)
    {
        try
        {
            Convert.ToDouble(num);
            return true;
        }
        catch
        {
            return false;
        }
    }

    /// <summary>
    /// Outside edit mode the checkbox is hidden and its enabled state is left untouched.
    /// </summary>
    private void SetClosedCheckboxEnabled(double ReceivedQuantity, double OrderedQuantity)
    {
        if (m_Edit)
        {
            // Closing by hand is possible only while the received quantity is below the ordered
            // quantity.
            chkClosed.Enabled = ReceivedQuantity < OrderedQuantity;
        }
    }

    /// <summary>
    /// Converts the received quantity text and every lot's display quantity into the newly chosen
    /// received unit, keeping the stock-unit amount the same. m_dReceivedConversionFactor becomes
    /// the new unit's factor.
    /// </summary>
    private void cbReceivedUoM_SelectedIndexChanged(object sender, EventArgs e)
    {
        string text = cbReceivedUoM.SelectedItem.ToString();
        // The old received factor is held here because TryGetValue below overwrites the field with
        // the new unit's factor.
        double oldReceivedFactor = m_dReceivedConversionFactor;
        if (!string.IsNullOrEmpty(m_sCurrentReceivedUoM) && text != m_sCurrentReceivedUoM)
        {
            if (cbReceivedUoM.SelectedIndex != -1)
            {
                double receivedQuantity = Convert.ToDouble(textQtyReceived.Text);
                if (text == m_oPurchasedPartsGroup.StockUoM)
                {
                    // Switching to the stock unit multiplies by the old factor and resets the
                    // factor to 1. For example, 2 at factor 12 becomes 24.
                    receivedQuantity *= m_dReceivedConversionFactor;
                    m_dReceivedConversionFactor = 1.0;
                    textQtyReceived.Text = Math.Round(receivedQuantity, 4).ToString();
                }
                else
                {
                    // Switching between purchase units goes through stock units. For example, 4 at
                    // factor 6 becomes 24, and then 24 / 12 = 2.
                    receivedQuantity *= oldReceivedFactor;
                    m_dcUnits.TryGetValue(text, out m_dReceivedConversionFactor);
                    receivedQuantity /= m_dReceivedConversionFactor;
                    textQtyReceived.Text = Math.Round(receivedQuantity, 4).ToString();
                }
                // The ordered quantity is re-expressed in the new received unit so both arguments
                // use the same unit.
                SetClosedCheckboxEnabled(receivedQuantity, Quantity * oldReceivedFactor / m_dReceivedConversionFactor);
            }
            // The lots are rescaled even when no index is selected, as long as the unit text
            // changed from a previously recorded one.
            UpdatePurchaseLotsReceivingDisplayUnit(InitialLoad: false, ReceivedQuantityUnitChange: true);
        }
        m_sCurrentReceivedUoM = text;
    }

    /// <summary>
    /// Validates exactly as Accept does, recomputes the status and sends every edited value to the
    /// owning control while the form stays open. The current ordered unit then becomes the new
    /// rollback baseline, and any configured landed cost and discount grids are refreshed.
    /// </summary>
    private void btnApply_Click(object sender, EventArgs e)
    {
        if ((m_oPurchaseOrder.PurchaseOrderID == 0 || ValidateReceivingQuantity()) && ValidateForm())
        {
            ChangeComboStatus(calledFromEdit: false);
            // The arguments are read from the public properties, so the status comes from
            // lblStatus and the received quantity is already converted to the ordered unit.
            m_oPurchaseOrderControlRevised.UpdateEditedPart(m_oPurchasedPartsGroup, Cost, Description, Status, PartPromisedDate, PurchaseUoM, ConversionFactor, IsOutstanding, UpdateAllComments, Comment, WorkOrderNumber, ReceivedQuantity, PartExpectedDate, IsOverwriteExpectedDate, VendorPartNumber, Quantity, QuantityIsEditable, GLAccountNumber, Rack, Slot);
            // After a successful Apply, the current unit becomes the baseline for the next
            // rollback in ValidateForm.
            m_oPurchasedPartsGroup.PreviousPurchaseUoM = cbOrderedUoM.SelectedItem.ToString();
            m_oPurchasedPartsGroup.PreviousConversionFactor = m_dcUnits[cbOrderedUoM.SelectedItem.ToString()];
            if (m_oSchedConfig.LandedCosts)
            {
                landedCostControl1.RefreshGrid();
            }
            if (m_oSchedConfig.VendorDiscounts)
            {
                discountControl1.RefreshGrid();
            }
        }
    }

    /// <summary>
    /// Refreshes the grid of the landed cost or discount tab when it is selected. The tabs are told
    /// apart by name, so a tab removed in Load never matches.
    /// </summary>
    private void tcMain_SelectedIndexChanged(object sender, EventArgs e)
    {
        if (!m_LoadingLandedCostsAndDiscounts)
        {
            if (tcMain.SelectedTab.Name == tpDiscounts.Name)
            {
                discountControl1.RefreshGrid();
            }
            if (tcMain.SelectedTab.Name == tpLandedCosts.Name)
            {
                landedCostControl1.RefreshGrid();
            }
        }
    }

    /// <summary>
    /// Leaving the received box re-evaluates whether Closed can be ticked, using the converted
    /// received quantity.
    /// </summary>
    private void textQtyReceived_Leave(object sender, EventArgs e)
    {
        SetClosedCheckboxEnabled(ReceivedQuantity, Quantity);
    }

    /// <summary>
    /// Creates a new lot on the order for this line. It is given the received unit selected in the
    /// combo and that unit's factor, so its displayed quantity is typed in the same unit as the
    /// received box.
    /// </summary>
    private void tsbtnAddReceipt_Click(object sender, EventArgs e)
    {
        // New lots are stamped with the server date and the current user. They are tied to this
        // line and the lot branch.
        PurchaseLot purchaseLot = m_oPurchaseOrder.PurchaseLots.Create(m_oPurchaseOrder.PurchaseOrderID, m_oPurchasedPartsGroup.ItemMasterID, m_dItemMasterOnHandQuantity, m_oDA.GetServerDate(), m_oPurchasedPartsGroup.PurchasedPartsGroupID, m_iBranchIDForLot, m_oDA.User.UserID, m_oDA.User.UserName);
        if (cbReceivedUoM.SelectedItem != null)
        {
            // A new lot starts in the currently selected received unit and that unit's factor.
            purchaseLot.DisplayedReceivedUnit = cbReceivedUoM.SelectedItem.ToString();
            double value = 1.0;
            m_dcUnits.TryGetValue(purchaseLot.DisplayedReceivedUnit, out value);
            purchaseLot.DisplayedReceivedUnitConversionFactor = value;
        }
        // The last row's first cell, the received quantity, is made current so the new lot can be
        // typed in at once.
        if (dgvReceipts.Rows.Count > 0)
        {
            dgvReceipts.Focus();
            dgvReceipts.CurrentCell = dgvReceipts.Rows[dgvReceipts.Rows.Count - 1].Cells[0];
        }
    }

    private void tsbtnDeleteReceipt_Click(object sender, EventArgs e)
    {
        if (dgvReceipts.SelectedRows == null || dgvReceipts.SelectedRows.Count <= 0)
        {
            return;
        }
        if (dgvReceipts.SelectedRows[0].DataBoundItem is PurchaseLot purchaseLot)
        {
            // A lot that has never been saved is removed outright. A saved lot is only flagged,
            // and its rollback happens when the order is saved. A lot already used in production
            // cannot be deleted.
            if (purchaseLot.IsNew())
            {
                m_oPurchaseOrder.PurchaseLots.Remove(purchaseLot);
            }
            else if (purchaseLot.ToBeDeleted)
            {
                purchaseLot.ToBeDeleted = false;
                SetReceiptRowStyle(dgvReceipts.SelectedRows[0].Index, ToBeDeleted: false);
            }
            else if (purchaseLot.HasUsedPartSequence || purchaseLot.StockQuantityUsed > decimal.Zero)
            {
                MessageBox.Show("This receipt may not be deleted, as parts from the lot have already been used in production.", Text, MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            else if (MessageBox.Show("Are you sure you want to delete this receipt (lot # " + purchaseLot.ID.ToString() + ")?", Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                // Deleting a receipt lowers the received total, so the Closed checkbox is cleared.
                chkClosed.Checked = false;
                purchaseLot.ToBeDeleted = true;
                SetReceiptRowStyle(dgvReceipts.SelectedRows[0].Index, ToBeDeleted: true);
            }
        }
        // The button label is refreshed so it matches the selected lot's new state.
        SetDeleteReceiptsButtonBehavior();
    }

    private void dgvReceipts_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
    {
        if (e.Button == MouseButtons.Left && e.Clicks == 1 && e.RowIndex >= 0 && e.ColumnIndex == -1)
        {
            // A single left click on the row header selects the row without opening an editor in
            // the first cell. Any pending edit is committed.
            dgvReceipts.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
            dgvReceipts.EndEdit();
        }
        else
        {
            dgvReceipts.EditMode = DataGridViewEditMode.EditOnEnter;
        }
    }

    private void dgvReceipts_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
    {
        // A lot ID of 0 marks a lot that has not been saved yet.
        if (e.ColumnIndex == chReceiptsPurchaseLotID.Index && e.Value != null && e.Value.ToString() == "0")
        {
            e.Value = "(New)";
        }
    }

    private void dgvReceipts_SelectionChanged(object sender, EventArgs e)
    {
        SetDeleteReceiptsButtonBehavior();
    }

    /// <summary>
    /// Only errors in the quantity column show a message. Because this handler is attached, the
    /// grid does not show its own error dialog, so errors in other columns pass silently.
    /// </summary>
    private void dgvReceipts_DataError(object sender, DataGridViewDataErrorEventArgs e)
    {
        if (e.ColumnIndex == chReceiptsReceivedQuantity.Index)
        {
            MessageBox.Show("Received Quantity must be a valid number.", Text);
        }
    }

    /// <summary>
    /// Keeps the received box, the lot's audit fields and the status in step with edits in the
    /// receipts grid. Only ItemChanged and ItemDeleted are handled, so a lot that was just added
    /// changes the total only once it is edited.
    /// </summary>
    private void PurchaseLotsChanged(object sender, ListChangedEventArgs e)
    {
        if (e.ListChangedType == ListChangedType.ItemChanged || e.ListChangedType == ListChangedType.ItemDeleted)
        {
            // The received text box mirrors the lot total, shown in the current received unit by
            // dividing by its factor.
            textQtyReceived.Text = Math.Round(m_oPurchaseOrder.PurchaseLots.CurrentFilteredList.TotalReceivedQuantity / m_dReceivedConversionFactor, 4).ToString();
            // A change can be reported for an index that is no longer in the filtered list, so the
            // index is range-checked before the row is stamped with the current user.
            if (e.ListChangedType == ListChangedType.ItemChanged && e.NewIndex < m_oPurchaseOrder.PurchaseLots.CurrentFilteredList.Count)
            {
                m_oPurchaseOrder.PurchaseLots.CurrentFilteredList[e.NewIndex].LastModifiedUserID = m_oDA.User.UserID;
                m_oPurchaseOrder.PurchaseLots.CurrentFilteredList[e.NewIndex].LastModifiedUsername = m_oDA.User.UserName;
            }
            // Passing true here means grid edits recompute the status from quantities alone and
            // ignore the Closed checkbox.
            ChangeComboStatus(calledFromEdit: true);
        }
    }

    private void frmPurchasedPart_FormClosed(object sender, FormClosedEventArgs e)
    {
        // This leaves the order's lists in their normal mode and detaches the handler, so later
        // list changes no longer reach this closed form.
        m_oPurchaseOrder.PurchaseLots.MaintainCurrentFilteredList = false;
        m_oPurchaseOrder.LandedCosts.CurrentPurchasedPartsGroup = null;
        if (m_oPurchaseOrder.PurchaseLots.CurrentFilteredList != null)
        {
            m_oPurchaseOrder.PurchaseLots.CurrentFilteredList.ListChanged -= PurchaseLotsChanged;
        }
    }

    /// <summary>
    /// Runs only for the unit column of a real row. It rescales that lot's displayed quantity from
    /// its old factor to the newly written unit, and resets the factor to 1 when the stock unit is
    /// chosen.
    /// </summary>
    private void dgvReceipts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
    {
        if (e.ColumnIndex != chReceiptsUoM.Index || e.RowIndex <= -1)
        {
            return;
        }
        PurchaseLot purchaseLot = dgvReceipts.Rows[e.RowIndex].DataBoundItem as PurchaseLot;
        if (purchaseLot != null)
        {
            // The lot's old factor is captured before it is overwritten, so the quantity can be
            // rescaled. The grid has already written the new unit, so the lookup uses it. For
            // example, 3 at factor 12 switched to a unit of factor 4 becomes 9.
            double displayedReceivedUnitConversionFactor = purchaseLot.DisplayedReceivedUnitConversionFactor;
            if (purchaseLot.DisplayedReceivedUnit != m_oPurchasedPartsGroup.StockUoM)
            {
                double value = 1.0;
                m_dcUnits.TryGetValue(purchaseLot.DisplayedReceivedUnit, out value);
                purchaseLot.DisplayedReceivedUnitConversionFactor = value;
                purchaseLot.DisplayedReceivedQuantity *= displayedReceivedUnitConversionFactor / value;
            }
            else
            {
                purchaseLot.DisplayedReceivedUnitConversionFactor = 1.0;
                purchaseLot.DisplayedReceivedQuantity *= displayedReceivedUnitConversionFactor;
            }
        }
    }

    /// <summary>
    /// The spinner shows as many decimals as the increment or the value needs, capped at 4. For
    /// example, an increment of 0.25 and a value of 3.5 give 2. Decimal keeps trailing zeros, so
    /// 1.50 counts as 2.
    /// </summary>
    private void SetOrderedQuantityDecimalPlaces()
    {
        int incrementDecimals = 0;
        // The decimals are counted from the text after the first ".", so this count depends on the
        // culture using a period as its separator. For example, "2.5" has length 3, minus 2,
        // giving 1.
        if (Math.Round(nudOrderQuantity.Increment) != nudOrderQuantity.Increment && nudOrderQuantity.Increment.ToString().IndexOf(".") != -1)
        {
            incrementDecimals = nudOrderQuantity.Increment.ToString().Length - (nudOrderQuantity.Increment.ToString().IndexOf(".") + 1);
        }
        int valueDecimals = 0;
        if (Math.Round(nudOrderQuantity.Value) != nudOrderQuantity.Value && nudOrderQuantity.Value.ToString().IndexOf(".") != -1)
        {
            valueDecimals = nudOrderQuantity.Value.ToString().Length - (nudOrderQuantity.Value.ToString().IndexOf(".") + 1);
        }
        if (incrementDecimals < 4 && valueDecimals < 4)
        {
            nudOrderQuantity.DecimalPlaces = Math.Max(incrementDecimals, valueDecimals);
        }
        else
        {
            nudOrderQuantity.DecimalPlaces = 4;
        }
    }

    /// <summary>
    /// Recomputes the decimal places each time the value changes, so typed or rescaled values that
    /// have more decimals are not cut off by the display.
    /// </summary>
    private void nudOrderQuantity_ValueChanged(object sender, EventArgs e)
    {
        SetOrderedQuantityDecimalPlaces();
    }

    /// <summary>
    /// Disposes the container that owns the tool tip, then lets the base form dispose its controls.
    /// </summary>
    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    /// <summary>
    /// Builds the layout. A split container holds the part panel and the tab control above, and the
    /// Apply, Accept and Cancel buttons below. Event handlers are wired here, and the grid columns
    /// are bound to PurchaseLot properties. The Cancel button carries DialogResult.Cancel, so the
    /// form closes after btnCancel_Click finishes its restore. The received box starts read-only,
    /// and the quantity spinner starts capped at 1,000,000 until FillPurchasedPartDataToControl
    /// lifts the cap.
    /// </summary>
    private void InitializeComponent()
    {
        components = new System.ComponentModel.Container();
        System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ZALDETIA.SchedulerNET.frmPurchasedPart));
        lblCost = new System.Windows.Forms.Label();
        lblDescription = new System.Windows.Forms.Label();
        txtCost = new System.Windows.Forms.TextBox();
        txtDescription = new System.Windows.Forms.TextBox();
        btnUpdate = new System.Windows.Forms.Button();
        btnCancel = new System.Windows.Forms.Button();
        lblStatusLabel = new System.Windows.Forms.Label();
        lblReceivedQuantity = new System.Windows.Forms.Label();
        textQtyReceived = new System.Windows.Forms.TextBox();
        lblVendorPartNumber = new System.Windows.Forms.Label();
        txtVendorPartNumber = new System.Windows.Forms.TextBox();
        lblOrderQty = new System.Windows.Forms.Label();
        txtAccCode = new System.Windows.Forms.TextBox();
        lblAccountCode = new System.Windows.Forms.Label();
        lblUoM = new System.Windows.Forms.Label();
        cbOrderedUoM = new System.Windows.Forms.ComboBox();
        cbReceivedUoM = new System.Windows.Forms.ComboBox();
        lblReceivedUoM = new System.Windows.Forms.Label();
        txtComment = new System.Windows.Forms.TextBox();
        lblComment = new System.Windows.Forms.Label();
        chkUpdateAllComment = new System.Windows.Forms.CheckBox();
        nudOrderQuantity = new System.Windows.Forms.NumericUpDown();
        dtpExpectedDate = new System.Windows.Forms.DateTimePicker();
        lblExpectedDate = new System.Windows.Forms.Label();
        lblWorkOrderNumber = new System.Windows.Forms.Label();
        txtWorkOrderNumber = new System.Windows.Forms.TextBox();
        lblConversion = new System.Windows.Forms.Label();
        lblStatus = new System.Windows.Forms.Label();
        lblPromisedDate = new System.Windows.Forms.Label();
        dtpPromisedDate = new System.Windows.Forms.DateTimePicker();
        lblExpectedDateNote = new System.Windows.Forms.Label();
        lblMaxOrderQtyValue = new System.Windows.Forms.Label();
        lblMaxOrderQty = new System.Windows.Forms.Label();
        lblMinReorderQty = new System.Windows.Forms.Label();
        lblMinReorderQtyValue = new System.Windows.Forms.Label();
        splitContainer1 = new System.Windows.Forms.SplitContainer();
        tcMain = new System.Windows.Forms.TabControl();
        tpReceipts = new System.Windows.Forms.TabPage();
        pnlReceiptsMain = new System.Windows.Forms.Panel();
        pnlReceiptsGrid = new System.Windows.Forms.Panel();
        dgvReceipts = new System.Windows.Forms.DataGridView();
        pnlReceiptsToolstrip = new System.Windows.Forms.Panel();
        tsReceipts = new System.Windows.Forms.ToolStrip();
        tsbtnAddReceipt = new System.Windows.Forms.ToolStripButton();
        tsbtnDeleteReceipt = new System.Windows.Forms.ToolStripButton();
        tpLandedCosts = new System.Windows.Forms.TabPage();
        landedCostControl1 = new ZALDETIA.SchedulerNET.LandedCostControl();
        tpDiscounts = new System.Windows.Forms.TabPage();
        discountControl1 = new ZALDETIA.SchedulerNET.DiscountControl();
        pnlPart = new System.Windows.Forms.Panel();
        txtSlot = new System.Windows.Forms.TextBox();
        lblSlot = new System.Windows.Forms.Label();
        txtRack = new System.Windows.Forms.TextBox();
        lblRack = new System.Windows.Forms.Label();
        lblFixedReorderQtyValue = new System.Windows.Forms.Label();
        lblFixedReorderQuantity = new System.Windows.Forms.Label();
        chkClosed = new System.Windows.Forms.CheckBox();
        btnApply = new System.Windows.Forms.Button();
        ttToolTip = new System.Windows.Forms.ToolTip(components);
        chReceiptsReceivedQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
        chReceiptsUoM = new System.Windows.Forms.DataGridViewComboBoxColumn();
        colSubLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
        chReceiptsPurchaseLotID = new System.Windows.Forms.DataGridViewTextBoxColumn();
        chReceiptsVendorInvoiceNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
        chReceiptsDateTimeReceived = new TormeVex.CalendarWithTimeColumn();
        chReceiptsLastModifiedUsername = new System.Windows.Forms.DataGridViewTextBoxColumn();
        ((System.ComponentModel.ISupportInitialize)nudOrderQuantity).BeginInit();
        ((System.ComponentModel.ISupportInitialize)splitContainer1).BeginInit();
        splitContainer1.Panel1.SuspendLayout();
        splitContainer1.Panel2.SuspendLayout();
        splitContainer1.SuspendLayout();
        tcMain.SuspendLayout();
        tpReceipts.SuspendLayout();
        pnlReceiptsMain.SuspendLayout();
        pnlReceiptsGrid.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)dgvReceipts).BeginInit();
        pnlReceiptsToolstrip.SuspendLayout();
        tsReceipts.SuspendLayout();
        tpLandedCosts.SuspendLayout();
        tpDiscounts.SuspendLayout();
        pnlPart.SuspendLayout();
        SuspendLayout();
        // 
        // lblCost
        // 
        lblCost.Location = new System.Drawing.Point(12, 112);
        lblCost.Name = "lblCost";
        lblCost.Size = new System.Drawing.Size(56, 23);
        lblCost.TabIndex = 9;
        lblCost.Text = "Cost:";
        // 
        // lblDescription
        // 
        lblDescription.Location = new System.Drawing.Point(12, 165);
        lblDescription.Name = "lblDescription";
        lblDescription.Size = new System.Drawing.Size(72, 23);
        lblDescription.TabIndex = 13;
        lblDescription.Text = "Description:";
        // 
        // txtCost
        // 
        txtCost.Location = new System.Drawing.Point(132, 110);
        txtCost.Name = "txtCost";
        txtCost.Size = new System.Drawing.Size(310, 20);
        txtCost.TabIndex = 10;
        // 
        // txtDescription
        // 
        txtDescription.Location = new System.Drawing.Point(132, 162);
        txtDescription.MaxLength = 2000;
        txtDescription.Multiline = true;
        txtDescription.Name = "txtDescription";
        txtDescription.Size = new System.Drawing.Size(310, 52);
        txtDescription.TabIndex = 14;
        // 
        // btnUpdate
        // 
        btnUpdate.Location = new System.Drawing.Point(726, 8);
        btnUpdate.Name = "btnUpdate";
        btnUpdate.Size = new System.Drawing.Size(106, 23);
        btnUpdate.TabIndex = 1;
        btnUpdate.Text = "Accept and Close";
        btnUpdate.Click += new System.EventHandler(btnUpdate_Click);
        // 
        // btnCancel
        // 
        btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        btnCancel.Location = new System.Drawing.Point(838, 8);
        btnCancel.Name = "btnCancel";
        btnCancel.Size = new System.Drawing.Size(75, 23);
        btnCancel.TabIndex = 2;
        btnCancel.Text = "Cancel";
        btnCancel.Click += new System.EventHandler(btnCancel_Click);
        // 
        // lblStatusLabel
        // 
        lblStatusLabel.Location = new System.Drawing.Point(462, 217);
        lblStatusLabel.Name = "lblStatusLabel";
        lblStatusLabel.Size = new System.Drawing.Size(72, 17);
        lblStatusLabel.TabIndex = 34;
        lblStatusLabel.Text = "Status:";
        // 
        // lblReceivedQuantity
        // 
        lblReceivedQuantity.Location = new System.Drawing.Point(462, 243);
        lblReceivedQuantity.Name = "lblReceivedQuantity";
        lblReceivedQuantity.Size = new System.Drawing.Size(104, 23);
        lblReceivedQuantity.TabIndex = 36;
        lblReceivedQuantity.Text = "Received quantity:";
        // 
        // textQtyReceived
        // 
        textQtyReceived.Location = new System.Drawing.Point(604, 240);
        textQtyReceived.MaxLength = 10;
        textQtyReceived.Name = "textQtyReceived";
        textQtyReceived.ReadOnly = true;
        textQtyReceived.Size = new System.Drawing.Size(128, 20);
        textQtyReceived.TabIndex = 37;
        textQtyReceived.Leave += new System.EventHandler(textQtyReceived_Leave);
        // 
        // lblVendorPartNumber
        // 
        lblVendorPartNumber.Location = new System.Drawing.Point(12, 139);
        lblVendorPartNumber.Name = "lblVendorPartNumber";
        lblVendorPartNumber.Size = new System.Drawing.Size(112, 23);
        lblVendorPartNumber.TabIndex = 11;
        lblVendorPartNumber.Text = "Vendor part number:";
        // 
        // txtVendorPartNumber
        // 
        txtVendorPartNumber.Location = new System.Drawing.Point(132, 136);
        txtVendorPartNumber.MaxLength = 100;
        txtVendorPartNumber.Name = "txtVendorPartNumber";
        txtVendorPartNumber.Size = new System.Drawing.Size(310, 20);
        txtVendorPartNumber.TabIndex = 12;
        // 
        // lblOrderQty
        // 
        lblOrderQty.Location = new System.Drawing.Point(12, 9);
        lblOrderQty.Name = "lblOrderQty";
        lblOrderQty.Size = new System.Drawing.Size(100, 23);
        lblOrderQty.TabIndex = 0;
        lblOrderQty.Text = "Order quantity:";
        // 
        // txtAccCode
        // 
        txtAccCode.Location = new System.Drawing.Point(132, 84);
        txtAccCode.Name = "txtAccCode";
        txtAccCode.Size = new System.Drawing.Size(310, 20);
        txtAccCode.TabIndex = 8;
        // 
        // lblAccountCode
        // 
        lblAccountCode.Location = new System.Drawing.Point(12, 87);
        lblAccountCode.Name = "lblAccountCode";
        lblAccountCode.Size = new System.Drawing.Size(104, 23);
        lblAccountCode.TabIndex = 7;
        lblAccountCode.Text = "Account code:";
        // 
        // lblUoM
        // 
        lblUoM.Location = new System.Drawing.Point(279, 9);
        lblUoM.Name = "lblUoM";
        lblUoM.Size = new System.Drawing.Size(54, 23);
        lblUoM.TabIndex = 2;
        lblUoM.Text = "UoM:";
        // 
        // cbOrderedUoM
        // 
        cbOrderedUoM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        cbOrderedUoM.Location = new System.Drawing.Point(339, 6);
        cbOrderedUoM.Name = "cbOrderedUoM";
        cbOrderedUoM.Size = new System.Drawing.Size(103, 21);
        cbOrderedUoM.TabIndex = 3;
        cbOrderedUoM.SelectedIndexChanged += new System.EventHandler(cbOrderedUoM_SelectedIndexChanged);
        // 
        // cbReceivedUoM
        // 
        cbReceivedUoM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        cbReceivedUoM.Location = new System.Drawing.Point(807, 240);
        cbReceivedUoM.Name = "cbReceivedUoM";
        cbReceivedUoM.Size = new System.Drawing.Size(103, 21);
        cbReceivedUoM.TabIndex = 39;
        cbReceivedUoM.SelectedIndexChanged += new System.EventHandler(cbReceivedUoM_SelectedIndexChanged);
        // 
        // lblReceivedUoM
        // 
        lblReceivedUoM.Location = new System.Drawing.Point(750, 243);
        lblReceivedUoM.Name = "lblReceivedUoM";
        lblReceivedUoM.Size = new System.Drawing.Size(40, 23);
        lblReceivedUoM.TabIndex = 38;
        lblReceivedUoM.Text = "UoM:";
        // 
        // txtComment
        // 
        txtComment.Location = new System.Drawing.Point(132, 220);
        txtComment.MaxLength = 1000;
        txtComment.Multiline = true;
        txtComment.Name = "txtComment";
        txtComment.Size = new System.Drawing.Size(310, 40);
        txtComment.TabIndex = 16;
        // 
        // lblComment
        // 
        lblComment.Location = new System.Drawing.Point(12, 223);
        lblComment.Name = "lblComment";
        lblComment.Size = new System.Drawing.Size(72, 23);
        lblComment.TabIndex = 15;
        lblComment.Text = "Comment:";
        // 
        // chkUpdateAllComment
        // 
        chkUpdateAllComment.Location = new System.Drawing.Point(266, 262);
        chkUpdateAllComment.Name = "chkUpdateAllComment";
        chkUpdateAllComment.Size = new System.Drawing.Size(176, 24);
        chkUpdateAllComment.TabIndex = 18;
        chkUpdateAllComment.Text = "Update all line items comment";
        // 
        // nudOrderQuantity
        // 
        nudOrderQuantity.DecimalPlaces = 4;
        nudOrderQuantity.Increment = new decimal(new int[] { 15, 0, 0, 65536 });
        nudOrderQuantity.Location = new System.Drawing.Point(132, 6);
        nudOrderQuantity.Maximum = new decimal(new int[] { 1000000, 0, 0, 0 });
        nudOrderQuantity.Name = "nudOrderQuantity";
        nudOrderQuantity.Size = new System.Drawing.Size(131, 20);
        nudOrderQuantity.TabIndex = 1;
        nudOrderQuantity.ValueChanged += new System.EventHandler(nudOrderQuantity_ValueChanged);
        // 
        // dtpExpectedDate
        // 
        dtpExpectedDate.Checked = false;
        dtpExpectedDate.Location = new System.Drawing.Point(604, 87);
        dtpExpectedDate.Name = "dtpExpectedDate";
        dtpExpectedDate.ShowCheckBox = true;
        dtpExpectedDate.Size = new System.Drawing.Size(306, 20);
        dtpExpectedDate.TabIndex = 26;
        // 
        // lblExpectedDate
        // 
        lblExpectedDate.Location = new System.Drawing.Point(462, 87);
        lblExpectedDate.Name = "lblExpectedDate";
        lblExpectedDate.Size = new System.Drawing.Size(104, 23);
        lblExpectedDate.TabIndex = 25;
        lblExpectedDate.Text = "Expected date:";
        // 
        // lblWorkOrderNumber
        // 
        lblWorkOrderNumber.Location = new System.Drawing.Point(12, 61);
        lblWorkOrderNumber.Name = "lblWorkOrderNumber";
        lblWorkOrderNumber.Size = new System.Drawing.Size(114, 23);
        lblWorkOrderNumber.TabIndex = 5;
        lblWorkOrderNumber.Text = "Work order number:";
        // 
        // txtWorkOrderNumber
        // 
        txtWorkOrderNumber.Location = new System.Drawing.Point(132, 58);
        txtWorkOrderNumber.Name = "txtWorkOrderNumber";
        txtWorkOrderNumber.Size = new System.Drawing.Size(310, 20);
        txtWorkOrderNumber.TabIndex = 6;
        // 
        // lblConversion
        // 
        lblConversion.Location = new System.Drawing.Point(129, 32);
        lblConversion.Name = "lblConversion";
        lblConversion.Size = new System.Drawing.Size(313, 23);
        lblConversion.TabIndex = 4;
        // 
        // lblStatus
        // 
        lblStatus.Location = new System.Drawing.Point(604, 214);
        lblStatus.Name = "lblStatus";
        lblStatus.Size = new System.Drawing.Size(306, 20);
        lblStatus.TabIndex = 35;
        // 
        // lblPromisedDate
        // 
        lblPromisedDate.Location = new System.Drawing.Point(462, 139);
        lblPromisedDate.Name = "lblPromisedDate";
        lblPromisedDate.Size = new System.Drawing.Size(104, 20);
        lblPromisedDate.TabIndex = 28;
        lblPromisedDate.Text = "Promised date:";
        // 
        // dtpPromisedDate
        // 
        dtpPromisedDate.Checked = false;
        dtpPromisedDate.Location = new System.Drawing.Point(604, 136);
        dtpPromisedDate.Name = "dtpPromisedDate";
        dtpPromisedDate.ShowCheckBox = true;
        dtpPromisedDate.Size = new System.Drawing.Size(306, 20);
        dtpPromisedDate.TabIndex = 29;
        // 
        // lblExpectedDateNote
        // 
        lblExpectedDateNote.Location = new System.Drawing.Point(604, 112);
        lblExpectedDateNote.Name = "lblExpectedDateNote";
        lblExpectedDateNote.Size = new System.Drawing.Size(306, 16);
        lblExpectedDateNote.TabIndex = 27;
        lblExpectedDateNote.Text = "Check to overwrite the expected date";
        // 
        // lblMaxOrderQtyValue
        // 
        lblMaxOrderQtyValue.AutoSize = true;
        lblMaxOrderQtyValue.Location = new System.Drawing.Point(601, 32);
        lblMaxOrderQtyValue.Name = "lblMaxOrderQtyValue";
        lblMaxOrderQtyValue.Size = new System.Drawing.Size(33, 13);
        lblMaxOrderQtyValue.TabIndex = 22;
        lblMaxOrderQtyValue.Text = "None";
        // 
        // lblMaxOrderQty
        // 
        lblMaxOrderQty.AutoSize = true;
        lblMaxOrderQty.Location = new System.Drawing.Point(462, 32);
        lblMaxOrderQty.Name = "lblMaxOrderQty";
        lblMaxOrderQty.Size = new System.Drawing.Size(97, 13);
        lblMaxOrderQty.TabIndex = 21;
        lblMaxOrderQty.Text = "Max order quantity:";
        // 
        // lblMinReorderQty
        // 
        lblMinReorderQty.AutoSize = true;
        lblMinReorderQty.Location = new System.Drawing.Point(462, 61);
        lblMinReorderQty.Name = "lblMinReorderQty";
        lblMinReorderQty.Size = new System.Drawing.Size(100, 13);
        lblMinReorderQty.TabIndex = 23;
        lblMinReorderQty.Text = "Min reorder quanity:";
        // 
        // lblMinReorderQtyValue
        // 
        lblMinReorderQtyValue.AutoSize = true;
        lblMinReorderQtyValue.Location = new System.Drawing.Point(601, 61);
        lblMinReorderQtyValue.Name = "lblMinReorderQtyValue";
        lblMinReorderQtyValue.Size = new System.Drawing.Size(33, 13);
        lblMinReorderQtyValue.TabIndex = 24;
        lblMinReorderQtyValue.Text = "None";
        // 
        // splitContainer1
        // 
        splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
        splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
        splitContainer1.Location = new System.Drawing.Point(0, 0);
        splitContainer1.Name = "splitContainer1";
        splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
        // 
        // splitContainer1.Panel1
        // 
        splitContainer1.Panel1.Controls.Add(tcMain);
        splitContainer1.Panel1.Controls.Add(pnlPart);
        // 
        // splitContainer1.Panel2
        // 
        splitContainer1.Panel2.Controls.Add(btnApply);
        splitContainer1.Panel2.Controls.Add(btnUpdate);
        splitContainer1.Panel2.Controls.Add(btnCancel);
        splitContainer1.Size = new System.Drawing.Size(922, 544);
        splitContainer1.SplitterDistance = 494;
        splitContainer1.TabIndex = 37;
        // 
        // tcMain
        // 
        tcMain.Controls.Add(tpReceipts);
        tcMain.Controls.Add(tpLandedCosts);
        tcMain.Controls.Add(tpDiscounts);
        tcMain.Dock = System.Windows.Forms.DockStyle.Fill;
        tcMain.Location = new System.Drawing.Point(0, 292);
        tcMain.Name = "tcMain";
        tcMain.SelectedIndex = 0;
        tcMain.Size = new System.Drawing.Size(922, 202);
        tcMain.TabIndex = 1;
        tcMain.SelectedIndexChanged += new System.EventHandler(tcMain_SelectedIndexChanged);
        // 
        // tpReceipts
        // 
        tpReceipts.Controls.Add(pnlReceiptsMain);
        tpReceipts.Location = new System.Drawing.Point(4, 22);
        tpReceipts.Name = "tpReceipts";
        tpReceipts.Size = new System.Drawing.Size(914, 176);
        tpReceipts.TabIndex = 2;
        tpReceipts.Text = "Receipts";
        tpReceipts.UseVisualStyleBackColor = true;
        // 
        // pnlReceiptsMain
        // 
        pnlReceiptsMain.Controls.Add(pnlReceiptsGrid);
        pnlReceiptsMain.Controls.Add(pnlReceiptsToolstrip);
        pnlReceiptsMain.Dock = System.Windows.Forms.DockStyle.Fill;
        pnlReceiptsMain.Location = new System.Drawing.Point(0, 0);
        pnlReceiptsMain.Name = "pnlReceiptsMain";
        pnlReceiptsMain.Size = new System.Drawing.Size(914, 176);
        pnlReceiptsMain.TabIndex = 1;
        // 
        // pnlReceiptsGrid
        // 
        pnlReceiptsGrid.Controls.Add(dgvReceipts);
        pnlReceiptsGrid.Dock = System.Windows.Forms.DockStyle.Fill;
        pnlReceiptsGrid.Location = new System.Drawing.Point(0, 27);
        pnlReceiptsGrid.Name = "pnlReceiptsGrid";
        pnlReceiptsGrid.Size = new System.Drawing.Size(914, 149);
        pnlReceiptsGrid.TabIndex = 2;
        // 
        // dgvReceipts
        // 
        dgvReceipts.AllowUserToAddRows = false;
        dgvReceipts.AllowUserToDeleteRows = false;
        dgvReceipts.AllowUserToResizeRows = false;
        dgvReceipts.BackgroundColor = System.Drawing.SystemColors.Window;
        dgvReceipts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
        dgvReceipts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { chReceiptsReceivedQuantity, chReceiptsUoM, colSubLocation, chReceiptsPurchaseLotID, chReceiptsVendorInvoiceNumber, chReceiptsDateTimeReceived, chReceiptsLastModifiedUsername });
        dgvReceipts.Dock = System.Windows.Forms.DockStyle.Fill;
        dgvReceipts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
        dgvReceipts.Location = new System.Drawing.Point(0, 0);
        dgvReceipts.MultiSelect = false;
        dgvReceipts.Name = "dgvReceipts";
        dgvReceipts.Size = new System.Drawing.Size(914, 149);
        dgvReceipts.TabIndex = 0;
        dgvReceipts.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(dgvReceipts_CellFormatting);
        dgvReceipts.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(dgvReceipts_CellMouseClick);
        dgvReceipts.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(dgvReceipts_CellValueChanged);
        dgvReceipts.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(dgvReceipts_DataError);
        dgvReceipts.SelectionChanged += new System.EventHandler(dgvReceipts_SelectionChanged);
        // 
        // pnlReceiptsToolstrip
        // 
        pnlReceiptsToolstrip.Controls.Add(tsReceipts);
        pnlReceiptsToolstrip.Dock = System.Windows.Forms.DockStyle.Top;
        pnlReceiptsToolstrip.Location = new System.Drawing.Point(0, 0);
        pnlReceiptsToolstrip.Name = "pnlReceiptsToolstrip";
        pnlReceiptsToolstrip.Size = new System.Drawing.Size(914, 27);
        pnlReceiptsToolstrip.TabIndex = 1;
        // 
        // tsReceipts
        // 
        tsReceipts.Dock = System.Windows.Forms.DockStyle.Fill;
        tsReceipts.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
        tsReceipts.Items.AddRange(new System.Windows.Forms.ToolStripItem[] { tsbtnAddReceipt, tsbtnDeleteReceipt });
        tsReceipts.Location = new System.Drawing.Point(0, 0);
        tsReceipts.Name = "tsReceipts";
        tsReceipts.Size = new System.Drawing.Size(914, 27);
        tsReceipts.TabIndex = 1;
        tsReceipts.Text = "toolStrip1";
        // 
        // tsbtnAddReceipt
        // 
        tsbtnAddReceipt.Image = Resources.XPNew;
        tsbtnAddReceipt.ImageTransparentColor = System.Drawing.Color.Magenta;
        tsbtnAddReceipt.Name = "tsbtnAddReceipt";
        tsbtnAddReceipt.Size = new System.Drawing.Size(49, 24);
        tsbtnAddReceipt.Text = "Add";
        tsbtnAddReceipt.ToolTipText = "Add a receipt";
        tsbtnAddReceipt.Click += new System.EventHandler(tsbtnAddReceipt_Click);
        // 
        // tsbtnDeleteReceipt
        // 
        tsbtnDeleteReceipt.Image = Resources.XPDelete;
        tsbtnDeleteReceipt.ImageTransparentColor = System.Drawing.Color.Magenta;
        tsbtnDeleteReceipt.Name = "tsbtnDeleteReceipt";
        tsbtnDeleteReceipt.Size = new System.Drawing.Size(60, 24);
        tsbtnDeleteReceipt.Text = "Delete";
        tsbtnDeleteReceipt.ToolTipText = "Delete a receipt and adjust inventory";
        tsbtnDeleteReceipt.Click += new System.EventHandler(tsbtnDeleteReceipt_Click);
        // 
        // tpLandedCosts
        // 
        tpLandedCosts.Controls.Add(landedCostControl1);
        tpLandedCosts.Location = new System.Drawing.Point(4, 22);
        tpLandedCosts.Name = "tpLandedCosts";
        tpLandedCosts.Padding = new System.Windows.Forms.Padding(3);
        tpLandedCosts.Size = new System.Drawing.Size(914, 176);
        tpLandedCosts.TabIndex = 0;
        tpLandedCosts.Text = "Landed Costs";
        tpLandedCosts.UseVisualStyleBackColor = true;
        // 
        // landedCostControl1
        // 
        landedCostControl1.CurrentPurchaseOrder = null;
        landedCostControl1.Dock = System.Windows.Forms.DockStyle.Fill;
        landedCostControl1.Location = new System.Drawing.Point(3, 3);
        landedCostControl1.Name = "landedCostControl1";
        landedCostControl1.RightToLeft = System.Windows.Forms.RightToLeft.No;
        landedCostControl1.Size = new System.Drawing.Size(908, 170);
        landedCostControl1.TabIndex = 0;
        // 
        // tpDiscounts
        // 
        tpDiscounts.Controls.Add(discountControl1);
        tpDiscounts.Location = new System.Drawing.Point(4, 22);
        tpDiscounts.Name = "tpDiscounts";
        tpDiscounts.Padding = new System.Windows.Forms.Padding(3);
        tpDiscounts.Size = new System.Drawing.Size(914, 176);
        tpDiscounts.TabIndex = 1;
        tpDiscounts.Text = "Discounts";
        tpDiscounts.UseVisualStyleBackColor = true;
        // 
        // discountControl1
        // 
        discountControl1.CurrentPurchaseOrder = null;
        discountControl1.Dock = System.Windows.Forms.DockStyle.Fill;
        discountControl1.Location = new System.Drawing.Point(3, 3);
        discountControl1.Name = "discountControl1";
        discountControl1.Size = new System.Drawing.Size(908, 170);
        discountControl1.TabIndex = 0;
        // 
        // pnlPart
        // 
        pnlPart.Controls.Add(txtSlot);
        pnlPart.Controls.Add(lblSlot);
        pnlPart.Controls.Add(txtRack);
        pnlPart.Controls.Add(lblRack);
        pnlPart.Controls.Add(lblFixedReorderQtyValue);
        pnlPart.Controls.Add(lblFixedReorderQuantity);
        pnlPart.Controls.Add(chkClosed);
        pnlPart.Controls.Add(lblComment);
        pnlPart.Controls.Add(lblMinReorderQty);
        pnlPart.Controls.Add(txtComment);
        pnlPart.Controls.Add(lblUoM);
        pnlPart.Controls.Add(cbReceivedUoM);
        pnlPart.Controls.Add(lblMinReorderQtyValue);
        pnlPart.Controls.Add(chkUpdateAllComment);
        pnlPart.Controls.Add(lblCost);
        pnlPart.Controls.Add(lblReceivedUoM);
        pnlPart.Controls.Add(lblMaxOrderQty);
        pnlPart.Controls.Add(cbOrderedUoM);
        pnlPart.Controls.Add(lblDescription);
        pnlPart.Controls.Add(nudOrderQuantity);
        pnlPart.Controls.Add(lblMaxOrderQtyValue);
        pnlPart.Controls.Add(txtAccCode);
        pnlPart.Controls.Add(txtCost);
        pnlPart.Controls.Add(dtpExpectedDate);
        pnlPart.Controls.Add(lblExpectedDateNote);
        pnlPart.Controls.Add(lblAccountCode);
        pnlPart.Controls.Add(txtDescription);
        pnlPart.Controls.Add(lblExpectedDate);
        pnlPart.Controls.Add(lblPromisedDate);
        pnlPart.Controls.Add(lblOrderQty);
        pnlPart.Controls.Add(lblStatusLabel);
        pnlPart.Controls.Add(lblWorkOrderNumber);
        pnlPart.Controls.Add(dtpPromisedDate);
        pnlPart.Controls.Add(txtVendorPartNumber);
        pnlPart.Controls.Add(lblReceivedQuantity);
        pnlPart.Controls.Add(txtWorkOrderNumber);
        pnlPart.Controls.Add(lblStatus);
        pnlPart.Controls.Add(lblVendorPartNumber);
        pnlPart.Controls.Add(textQtyReceived);
        pnlPart.Controls.Add(lblConversion);
        pnlPart.Dock = System.Windows.Forms.DockStyle.Top;
        pnlPart.Location = new System.Drawing.Point(0, 0);
        pnlPart.Name = "pnlPart";
        pnlPart.Size = new System.Drawing.Size(922, 292);
        pnlPart.TabIndex = 0;
        // 
        // txtSlot
        // 
        txtSlot.Location = new System.Drawing.Point(604, 188);
        txtSlot.MaxLength = 50;
        txtSlot.Name = "txtSlot";
        txtSlot.Size = new System.Drawing.Size(306, 20);
        txtSlot.TabIndex = 33;
        // 
        // lblSlot
        // 
        lblSlot.Location = new System.Drawing.Point(462, 191);
        lblSlot.Name = "lblSlot";
        lblSlot.Size = new System.Drawing.Size(56, 17);
        lblSlot.TabIndex = 32;
        lblSlot.Text = "Slot:";
        // 
        // txtRack
        // 
        txtRack.Location = new System.Drawing.Point(604, 162);
        txtRack.MaxLength = 50;
        txtRack.Name = "txtRack";
        txtRack.Size = new System.Drawing.Size(306, 20);
        txtRack.TabIndex = 31;
        // 
        // lblRack
        // 
        lblRack.Location = new System.Drawing.Point(462, 165);
        lblRack.Name = "lblRack";
        lblRack.Size = new System.Drawing.Size(56, 17);
        lblRack.TabIndex = 30;
        lblRack.Text = "Rack:";
        // 
        // lblFixedReorderQtyValue
        // 
        lblFixedReorderQtyValue.AutoSize = true;
        lblFixedReorderQtyValue.Location = new System.Drawing.Point(601, 6);
        lblFixedReorderQtyValue.Name = "lblFixedReorderQtyValue";
        lblFixedReorderQtyValue.Size = new System.Drawing.Size(33, 13);
        lblFixedReorderQtyValue.TabIndex = 20;
        lblFixedReorderQtyValue.Text = "None";
        // 
        // lblFixedReorderQuantity
        // 
        lblFixedReorderQuantity.AutoSize = true;
        lblFixedReorderQuantity.Location = new System.Drawing.Point(462, 6);
        lblFixedReorderQuantity.Name = "lblFixedReorderQuantity";
        lblFixedReorderQuantity.Size = new System.Drawing.Size(111, 13);
        lblFixedReorderQuantity.TabIndex = 19;
        lblFixedReorderQuantity.Text = "Fixed reorder quantity:";
        // 
        // chkClosed
        // 
        chkClosed.AutoSize = true;
        chkClosed.Location = new System.Drawing.Point(132, 266);
        chkClosed.Name = "chkClosed";
        chkClosed.Size = new System.Drawing.Size(58, 17);
        chkClosed.TabIndex = 17;
        chkClosed.Text = "Closed";
        ttToolTip.SetToolTip(chkClosed, "Close the part even if it is not fully received.");
        chkClosed.UseVisualStyleBackColor = true;
        // 
        // btnApply
        // 
        btnApply.Location = new System.Drawing.Point(645, 8);
        btnApply.Name = "btnApply";
        btnApply.Size = new System.Drawing.Size(75, 23);
        btnApply.TabIndex = 0;
        btnApply.Text = "Apply";
        btnApply.UseVisualStyleBackColor = true;
        btnApply.Click += new System.EventHandler(btnApply_Click);
        // 
        // chReceiptsReceivedQuantity
        // 
        chReceiptsReceivedQuantity.DataPropertyName = "DisplayedReceivedQuantity";
        chReceiptsReceivedQuantity.HeaderText = "Received Quantity";
        chReceiptsReceivedQuantity.Name = "chReceiptsReceivedQuantity";
        chReceiptsReceivedQuantity.Width = 125;
        // 
        // chReceiptsUoM
        // 
        chReceiptsUoM.DataPropertyName = "DisplayedReceivedUnit";
        chReceiptsUoM.HeaderText = "UoM";
        chReceiptsUoM.Name = "chReceiptsUoM";
        // 
        // colSubLocation
        // 
        colSubLocation.HeaderText = "Sub location";
        colSubLocation.Name = "colSubLocation";
        colSubLocation.Resizable = System.Windows.Forms.DataGridViewTriState.True;
        colSubLocation.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
        // 
        // chReceiptsPurchaseLotID
        // 
        chReceiptsPurchaseLotID.DataPropertyName = "ID";
        chReceiptsPurchaseLotID.HeaderText = "Lot #";
        chReceiptsPurchaseLotID.Name = "chReceiptsPurchaseLotID";
        chReceiptsPurchaseLotID.ReadOnly = true;
        // 
        // chReceiptsVendorInvoiceNumber
        // 
        chReceiptsVendorInvoiceNumber.DataPropertyName = "VendorInvoiceNumber";
        chReceiptsVendorInvoiceNumber.HeaderText = "Vendor Invoice #";
        chReceiptsVendorInvoiceNumber.Name = "chReceiptsVendorInvoiceNumber";
        chReceiptsVendorInvoiceNumber.Width = 150;
        // 
        // chReceiptsDateTimeReceived
        // 
        chReceiptsDateTimeReceived.DataPropertyName = "ReceivedDateTime";
        chReceiptsDateTimeReceived.HeaderText = "Time Received";
        chReceiptsDateTimeReceived.MaxDate = new System.DateTime(2079, 6, 6, 23, 59, 0, 0);
        chReceiptsDateTimeReceived.MinDate = new System.DateTime(1900, 1, 1, 0, 0, 0, 0);
        chReceiptsDateTimeReceived.Name = "chReceiptsDateTimeReceived";
        chReceiptsDateTimeReceived.ShowCheckbox = false;
        chReceiptsDateTimeReceived.Width = 150;
        // 
        // chReceiptsLastModifiedUsername
        // 
        chReceiptsLastModifiedUsername.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
        chReceiptsLastModifiedUsername.DataPropertyName = "LastModifiedUsername";
        chReceiptsLastModifiedUsername.HeaderText = "Last Modified By";
        chReceiptsLastModifiedUsername.Name = "chReceiptsLastModifiedUsername";
        chReceiptsLastModifiedUsername.ReadOnly = true;
        // 
        // frmPurchasedPart
        // 
        AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        ClientSize = new System.Drawing.Size(922, 544);
        ControlBox = false;
        Controls.Add(splitContainer1);
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
        Icon = (System.Drawing.Icon)resources.GetObject("$this.Icon");
        MaximizeBox = false;
        MinimizeBox = false;
        Name = "frmPurchasedPart";
        ShowInTaskbar = false;
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
        Text = "Purchased Part";
        FormClosed += new System.Windows.Forms.FormClosedEventHandler(frmPurchasedPart_FormClosed);
        Load += new System.EventHandler(frmPurchasedPart_Load);
        ((System.ComponentModel.ISupportInitialize)nudOrderQuantity).EndInit();
        splitContainer1.Panel1.ResumeLayout(false);
        splitContainer1.Panel2.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)splitContainer1).EndInit();
        splitContainer1.ResumeLayout(false);
        tcMain.ResumeLayout(false);
        tpReceipts.ResumeLayout(false);
        pnlReceiptsMain.ResumeLayout(false);
        pnlReceiptsGrid.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)dgvReceipts).EndInit();
        pnlReceiptsToolstrip.ResumeLayout(false);
        pnlReceiptsToolstrip.PerformLayout();
        tsReceipts.ResumeLayout(false);
        tsReceipts.PerformLayout();
        tpLandedCosts.ResumeLayout(false);
        tpDiscounts.ResumeLayout(false);
        pnlPart.ResumeLayout(false);
        pnlPart.PerformLayout();
        ResumeLayout(false);
    }
}
