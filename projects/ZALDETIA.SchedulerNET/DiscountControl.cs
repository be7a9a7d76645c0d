namespace ZALDETIA.SchedulerNET
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;

    using ZALDETIA.ApplicationObject;
    using TormeVex.Purchasing;

    /// <summary>
    /// Discount Control class
    /// </summary>
    public partial class DiscountControl : UserControl
    {
        /// <summary>
        /// Data access object
        /// </summary>
        private BaseDataAccess m_oDataAccess;

        /// <summary>
        /// Application object instance
        /// </summary>
        private clsApplicationObject m_oAppObject;

        /// <summary>
        /// The purchase order whose discounts are being edited
        /// </summary>
        private PurchaseOrder m_oPurchaseOrder = null;

        /// <summary>
        /// This is the program icon normally found on the top left of the program form
        /// </summary>
        private Icon m_oIcon;

        /// <summary>
        /// The purchased parts group to apply the discounts in this purchase order to
        /// </summary>
        private PurchasedPartsGroup m_oPurchasedPartsGroup;

        /// <summary>
        /// Whether the grid is currently refreshing
        /// </summary>
        private bool m_CurrentlyRefreshing = false;

        /// <summary>
        /// The value on the Enter event
        /// </summary>
        private string m_sValueOnEnter = string.Empty;

        /// <summary>
        /// Dictionary containing Part Instruction Errors for the VendorDiscounts 
        /// who contain the key value in their RelatedItemMasterIDs list in the DiscountGrid
        /// </summary>
        private Dictionary<VendorDiscount, string> m_dcDiscountPIErrors = new Dictionary<VendorDiscount, string>();

        /// <summary>
        /// The delegate definition for DiscountEdited event handler
        /// </summary>
        public delegate void DiscountEditedHandler();

        /// <summary>
        /// Discount edited event
        /// </summary>
        [Category("Action"), Description("Fires when a discount has been edited")]
        public event DiscountEditedHandler DiscountEdited;

        /// <summary>
        /// Grid cell style for the rows with the alternate row color
        /// </summary>
        private DataGridViewCellStyle m_oDGVCellStyle1 = new DataGridViewCellStyle();

        /// <summary>
        /// Grid cell style for the normal rows
        /// </summary>
        private DataGridViewCellStyle m_oDGVCellStyle2 = new DataGridViewCellStyle();

        /// <summary>
        /// The current discounts on this shipment
        /// </summary>
        private List<VendorDiscount> m_alCurrentDiscountsForShipment = new List<VendorDiscount>();

        /// <summary>
        /// Create a new instance of a DiscountControl class
        /// </summary>
        public DiscountControl()
        {
            this.InitializeComponent();
        }

        /// <summary>
        /// Sets or gets the PO attached to this control object
        /// </summary>
        public PurchaseOrder CurrentPurchaseOrder
        {
            get
            {
                return this.m_oPurchaseOrder;
            }

            set
            {
                this.m_oPurchaseOrder = value;
            }
        }

        #region Public Methods

        /// <summary>
        /// This subroutine initializes the form with the database connection and the
        /// purchase order so that the form can load and manipulate data.
        /// </summary>
        /// <param name="DataAccess">Database connection</param>
        /// <param name="appObject">The application object</param>
        /// <param name="PurchaseOrder">The purchase order to load</param>
        /// <param name="Icon">The Purchase Order entry programs icon</param>
        /// <param name="PurchasedPartsGroup">The parts group that we are editing discounts for</param>
        public void Initialize(BaseDataAccess DataAccess, 
            clsApplicationObject appObject,
            PurchaseOrder PurchaseOrder, 
            Icon Icon,
            PurchasedPartsGroup PurchasedPartsGroup)
        {
            this.m_oDataAccess = DataAccess;
            this.m_oAppObject = appObject;
            this.m_oPurchaseOrder = PurchaseOrder;
            this.m_oIcon = Icon;
            this.m_oPurchasedPartsGroup = PurchasedPartsGroup;

            // AutoGenerateColumns must be off before any binding, so only the columns built in
            // SetupGridColumns appear.
            this.dgvDiscounts.AutoGenerateColumns = false;

            // Columns must exist before RefreshGrid, because PopulateDiscounts and ToggleReadOnly
            // look cells up by column name.
            this.SetupGridColumns();

            this.RefreshGrid();

            // This runs after the columns are built so the read-only pass can mark every grid
            // column read-only.
            this.SetReadOnlyControls();            
        }

        /// <summary>
        /// Disable the ReadOnly controls lock them from changes
        /// </summary>
        private void SetReadOnlyControls()
        {
            // Users holding this security right get a view-only panel. The grid and its container
            // panels stay enabled so rows can still be scrolled and selected, while every column
            // and toolstrip button is locked.
            if (m_oAppObject.User.ValidateSecurity("MPPurchaseOrderReadOnly"))
            {
                this.DisableAllEditingControls();

                /////////////////////////////////////
                // reverse all specific tabs
                /////////////////////////////////////
                this.dgvDiscounts.Enabled = true;
                this.panel3.Enabled = true;
                this.panel1.Enabled = true;
                ///////////////////////////////////////
            }
        }

        /// <summary>
        /// Disables all the controls on this shipment object. NOTE: 
        /// To enable any specfic controls, please reverse them manually.
        /// </summary>
        private void DisableAllEditingControls()
        {
            foreach (Control ctrl in this.Controls)
            {
                // Containers stay enabled and leaf controls are disabled. The recursion then
                // reaches the controls nested inside each container.
                ctrl.Enabled = ControlShouldBeEnabledHelper(ctrl);

                DisableAllEditingChildControls(ctrl);
            }
        }

        /// <summary>
        /// Disables all the child controls obtained from the passed control. 
        /// NOTE: T enable any specfic controls, please reverse them manually.
        /// </summary>
        /// <param name="parent">Parent control of specified type to extract child controls</param>
        private void DisableAllEditingChildControls(Control parent)
        {
            // if it belongs to the ToolStrip, then iterate the control for the object model
            if (parent is ToolStrip)
            {
                // Enforcing Security on for all the Tool Strip Controls
                foreach (ToolStripItem toolStrip1 in ((ToolStrip)parent).Items)
                {
                    toolStrip1.Enabled = false;
                }
            }

            // if it belongs to the DataGridView, then iterate the control for the all the grid columns
            if (parent is DataGridView)
            {
                // Enforcing Security on all the Grid View Columns
                foreach (DataGridViewColumn column in ((DataGridView)parent).Columns)
                {
                    column.ReadOnly = true;
                }
            }

            foreach (Control ctrl in parent.Controls)
            {
                ctrl.Enabled = ControlShouldBeEnabledHelper(ctrl);

                // we need to reach the deepest child controls
                this.DisableAllEditingChildControls(ctrl);
            }
        }

        /// <summary>
        /// This is a helper method to determine whether the passed control should 
        /// be enabled or disabled
        /// </summary>
        /// <param name="c">control behind which has been setup on the parent container</param>
        /// <returns>true if one of the following controls is found, false otherwise</returns>
        private bool ControlShouldBeEnabledHelper(Control c)
        {
            // Only container types and the grid return true. Any other control type, including
            // buttons and text boxes, is disabled in read-only mode.
            if (c is TabControl || c is TabPage || c is Panel || c is GroupBox || c is TableLayoutPanel || 
                c is DataGridView || c is ToolStrip || c is SplitContainer)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// This method is called from ShipmentTabControl with a copy of the PO's discounts whenever
        /// the user clicks away from the PO tab. These discounts are then merged with the PO's existing
        /// discounts and saved to the PO.
        /// </summary>
        /// <param name="NewDiscounts">The discounts of the shipment</param>
        public void SetShipmentDiscounts(List<VendorDiscount> NewDiscounts)
        {
            List<VendorDiscount> oldDiscountsToRemove = new List<VendorDiscount>();

            // add the new discounts to the existing discounts in this shipment
            List<VendorDiscount> allShipments = m_alCurrentDiscountsForShipment;
            // allShipments is the same list object as m_alCurrentDiscountsForShipment, so AddRange
            // changes that field's list in place. The match set is therefore the previous
            // shipment's discounts plus the new ones.
            allShipments.AddRange(NewDiscounts);

            // Every PO discount whose template ID matches a previous or a new shipment discount is
            // removed, and then only NewDiscounts are added back. Example: the previous shipment
            // held template 5 and the new one holds template 7. PO discounts for templates 5 and 7
            // are removed, then the new template 7 discount is added, so template 5 drops off the
            // PO. A PO discount matching several entries is queued for removal once per match.
            foreach (VendorDiscount oldDiscount in m_oPurchaseOrder.Discounts)
            {
                foreach (VendorDiscount newDiscount in allShipments) 
                {
                    if (oldDiscount.VendorDiscountTemplateID == newDiscount.VendorDiscountTemplateID)
                    {
                        oldDiscountsToRemove.Add(oldDiscount);
                    }
                }
            }

            // remove old discounts
            foreach (VendorDiscount d in oldDiscountsToRemove)
            {
                m_oPurchaseOrder.Discounts.Remove(d);
            }

            // add new discounts from the shipment
            foreach (VendorDiscount d in NewDiscounts)
            {
                m_oPurchaseOrder.Discounts.Add(d);
            }

            // The field keeps a reference to the caller's list, not a copy, and that list is the
            // one extended by AddRange on the next call.
            m_alCurrentDiscountsForShipment = NewDiscounts;
            RefreshGrid();
        }

        /// <summary>
        /// Refresh the discount grid
        /// </summary>
        public void RefreshGrid()
        {
            // While this flag is true, CellEndEdit does not mark rows yellow and CellLeave does
            // not start another refresh. Changing CurrentCell during PopulateDiscounts raises
            // CellLeave, so without the flag a refresh started from CellLeave would trigger itself
            // again. PopulateDiscounts does not set the flag, so calling it directly does not
            // suppress these handlers.
            this.m_CurrentlyRefreshing = true;
            this.PopulateDiscounts();
            this.m_CurrentlyRefreshing = false;
        }

        /// <summary>
        /// Populate the discounts from the data base
        /// </summary>
        public void PopulateDiscounts()
        {
            // Making sure none of the cells are in edit mode before we try to add/populate/update data.
            if (this.dgvDiscounts.CurrentRow != null)
            {
                // Moving the current cell to the read-only TotalDiscount column ends any open
                // edit, so the pending value is committed or dropped before the data source is
                // replaced. This relies on the TotalDiscount column existing, so SetupGridColumns
                // must run first.
                this.dgvDiscounts.CurrentCell = this.dgvDiscounts[this.dgvDiscounts.Columns["TotalDiscount"].Index, this.dgvDiscounts.CurrentRow.Index];
            }

            // re-calculate the discounts so the ones with batch or invoice rate types are accurate
            this.m_oPurchaseOrder.CalculateDiscounts();

            BindingSource discounts = new BindingSource();
            discounts.DataSource = this.m_oPurchaseOrder.Discounts; 

            this.dgvDiscounts.DataSource = discounts;
            // Clearing the current cell after rebinding leaves no cell selected and none in edit
            // mode.
            this.dgvDiscounts.CurrentCell = null;

            this.m_oDGVCellStyle1.BackColor = SystemColors.Window;
            this.m_oDGVCellStyle2.BackColor = this.m_oDataAccess.SchedulerConfiguration.AlternateRowColor;

            // Set the grid row styles
            this.dgvDiscounts.DefaultCellStyle = this.m_oDGVCellStyle1;
            this.dgvDiscounts.AlternatingRowsDefaultCellStyle = this.m_oDGVCellStyle2;

            // iterate through the rows and format cells according to read only status
            bool positionAlt = false;
            foreach (DataGridViewRow dgvr in this.dgvDiscounts.Rows)
            {
                VendorDiscount discount = (VendorDiscount)dgvr.DataBoundItem;
                // Rows whose Override is unchecked get their editable cells locked. The cast
                // requires each bound Overridden value to be a non-null bool.
                this.ToggleReadOnly(dgvr, !(bool)dgvr.Cells["Override"].Value);

                // A row is hidden only when a parts group is set, the discount does not apply to
                // it, and the group's item master ID is not in the discount's
                // RelatedItemMasterIDs. Without a parts group every discount row stays visible.
                if (this.m_oPurchasedPartsGroup != null && 
                    !this.m_oPurchasedPartsGroup.DiscountApplies(discount, this.m_oPurchasedPartsGroup.Type == PurchaseOrderType.Repair) &&
                    !discount.RelatedItemMasterIDs.Contains(this.m_oPurchasedPartsGroup.ItemMasterID))
                {
                    this.dgvDiscounts.Rows[dgvr.Index].Visible = false; 
                }
                else if (this.m_oPurchasedPartsGroup != null)
                {
                    // alternate the row colors of the visible rows
                    if (positionAlt)
                    {
                        dgvr.DefaultCellStyle.BackColor = this.m_oDGVCellStyle2.BackColor;
                    }
                    else 
                    {
                        dgvr.DefaultCellStyle.BackColor = this.m_oDGVCellStyle1.BackColor;
                    }

                    positionAlt = !positionAlt;
                }                
            }

            // Shipment totals are recalculated only when the order has a vendor shipment name.
            if (this.m_oPurchaseOrder.VendorShipmentName != string.Empty)
            {
                this.RefreshTotalShipmentDiscounts();
            }

            // This runs after the striping so the salmon warning color replaces the alternating
            // color on affected rows.
            this.SetPartInstructionWarning();
            this.dgvDiscounts.Invalidate();

            // DiscountEdited is raised on every populate, including a plain Refresh click and the
            // initial load, not only after user edits.
            OnDiscountEdited();
        }

        /// <summary>
        /// Recalculates the total shipment discounts of the purchase order
        /// </summary>
        public void RefreshTotalShipmentDiscounts()
        {
            PurchasingClassLibrary.CalculateTotalShipmentDiscountsForPurchaseOrder(this.m_oPurchaseOrder, true, m_oDataAccess);
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Sets up the warnings for any part instructions that are missing
        /// </summary>
        private void SetPartInstructionWarning()
        {
            foreach (DataGridViewRow dgvr in this.dgvDiscounts.Rows)
            {
                VendorDiscount discount = (VendorDiscount)dgvr.DataBoundItem;
                // PartInstructionError is set when part instructions were not found for one or
                // more of the discount's related item master IDs.
                if (discount.PartInstructionError != null)
                {
                    // This discount has one or more RelatedItemMasterIDs that which part instructions 
                    // were not found..
                    dgvr.DefaultCellStyle.BackColor = Color.LightSalmon;
                    foreach (DataGridViewCell dgvc in dgvr.Cells)
                    {
                        // The error is put on every cell so the tooltip shows wherever the row is
                        // hovered.
                        dgvc.ToolTipText = discount.PartInstructionError;
                    }
                }
            }
        }

        /// <summary>
        /// Setup the grid Columns dynamically
        /// </summary>
        private void SetupGridColumns()
        {
            // setup the colums dynamically
            using (Graphics g = this.CreateGraphics())
            {
                // Checkbox column for Override
                DataGridViewCheckBoxColumn overRide = new DataGridViewCheckBoxColumn();
                overRide.Name = "Override";
                overRide.HeaderText = "Override";
                overRide.DataPropertyName = "Overridden";
                this.dgvDiscounts.Columns.Add(overRide);
                // Widths are given at 96 DPI and scaled to the screen. Example: 50 at 144 DPI
                // gives 75 pixels.
                this.dgvDiscounts.Columns["Override"].Width = Convert.ToInt32(50 * g.DpiX / 96);

                // Total Discount Column
                this.dgvDiscounts.Columns.Add("TotalDiscount", "Total Discount");
                this.dgvDiscounts.Columns["TotalDiscount"].DataPropertyName = "CalculatedAmount";
                this.dgvDiscounts.Columns["TotalDiscount"].ValueType = typeof(string);
                this.dgvDiscounts.Columns["TotalDiscount"].Width = Convert.ToInt32(60 * g.DpiX / 96);
                this.dgvDiscounts.Columns["TotalDiscount"].ReadOnly = true;
                this.dgvDiscounts.Columns["TotalDiscount"].DefaultCellStyle.Format = "c";

                // Total Shipment Discount Column
                this.dgvDiscounts.Columns.Add("TotalShipmentDiscount", "Total Shipment Discount");
                this.dgvDiscounts.Columns["TotalShipmentDiscount"].DataPropertyName = "TotalShipmentDiscount";
                this.dgvDiscounts.Columns["TotalShipmentDiscount"].ValueType = typeof(string);
                this.dgvDiscounts.Columns["TotalShipmentDiscount"].Width = Convert.ToInt32(55 * g.DpiX / 96);
                this.dgvDiscounts.Columns["TotalShipmentDiscount"].ReadOnly = true;
                this.dgvDiscounts.Columns["TotalShipmentDiscount"].DefaultCellStyle.Format = "c";

                //Discount Type Column
                Dictionary<VendorDiscountType, string> dctDiscountTypes = new Dictionary<VendorDiscountType, string>();
                // Maps each enum value to its description. With Key as the ValueMember, the cell
                // holds the enum value and shows the description.
                foreach (VendorDiscountType vdt in Enum.GetValues(typeof(VendorDiscountType)))
                {
                    dctDiscountTypes[vdt] = LandedCostLib.GetEnumDescription(vdt);
                }


                DataGridViewComboBoxColumn typeColumn = new DataGridViewComboBoxColumn();
                typeColumn.DataSource = new BindingSource(dctDiscountTypes, null);
                typeColumn.DisplayMember = "Value";
                typeColumn.ValueMember = "Key";
                typeColumn.Name = "DiscountType";
                typeColumn.HeaderText = "Discount Type";
                typeColumn.DataPropertyName = "DiscountType";

                this.dgvDiscounts.Columns.Add(typeColumn);
                this.dgvDiscounts.Columns["DiscountType"].Width = Convert.ToInt32(80 * g.DpiX / 96);
                this.dgvDiscounts.Columns["DiscountType"].ReadOnly = true;

                // Rate Column
                this.dgvDiscounts.Columns.Add("Amount", "Amount");
                this.dgvDiscounts.Columns["Amount"].DataPropertyName = "Amount";
                this.dgvDiscounts.Columns["Amount"].ValueType = typeof(string);
                this.dgvDiscounts.Columns["Amount"].Width = Convert.ToInt32(64 * g.DpiX / 96);
                this.dgvDiscounts.Columns["Amount"].ReadOnly = true;
                this.dgvDiscounts.Columns["Amount"].DefaultCellStyle.Format = "c4";

                //Discount Rate Type Column (Per Each/1,000/100 etc...)
                Dictionary<VendorDiscountRateType, string> dctDiscountRateTypes = new Dictionary<VendorDiscountRateType, string>();
                foreach (VendorDiscountRateType vdt in Enum.GetValues(typeof(VendorDiscountRateType)))
                {
                    dctDiscountRateTypes[vdt] = LandedCostLib.GetEnumDescription(vdt);
                }

                DataGridViewComboBoxColumn rateTypeColumn = new DataGridViewComboBoxColumn();
                rateTypeColumn.DataSource = new BindingSource(dctDiscountRateTypes, null);
                rateTypeColumn.DisplayMember = "Value";
                rateTypeColumn.ValueMember = "Key";
                rateTypeColumn.Name = "RateType";
                rateTypeColumn.HeaderText = "Per";
                rateTypeColumn.DataPropertyName = "RateType";

                this.dgvDiscounts.Columns.Add(rateTypeColumn);
                this.dgvDiscounts.Columns["RateType"].Width = Convert.ToInt32(120 * g.DpiX / 96);
                this.dgvDiscounts.Columns["RateType"].ReadOnly = true;

                // Part Instruction Column
                this.dgvDiscounts.Columns.Add("PartInstructionForRateType", "Rate Type Instruction");
                this.dgvDiscounts.Columns["PartInstructionForRateType"].DataPropertyName = "PartInstructionForRateType";
                this.dgvDiscounts.Columns["PartInstructionForRateType"].ValueType = typeof(string);
                this.dgvDiscounts.Columns["PartInstructionForRateType"].Width = Convert.ToInt32(100 * g.DpiX / 96);

                // Order Column
                this.dgvDiscounts.Columns.Add("Order", "Order");
                this.dgvDiscounts.Columns["Order"].DataPropertyName = "Order";
                this.dgvDiscounts.Columns["Order"].ValueType = typeof(string);
                this.dgvDiscounts.Columns["Order"].Width = Convert.ToInt32(50 * g.DpiX / 96);
                this.dgvDiscounts.Columns["Order"].ReadOnly = true;
                // In this custom format, positive values print without leading zeros, the empty
                // second section blanks negatives, and 0 also renders empty under "##". Example: 3
                // shows "3", while -1 and 0 show "".
                this.dgvDiscounts.Columns["Order"].DefaultCellStyle.Format = "##;''"; 

                // Template # Column
                this.dgvDiscounts.Columns.Add("TemplateNumber", "Template #");
                this.dgvDiscounts.Columns["TemplateNumber"].DataPropertyName = "VendorDiscountTemplateID";
                this.dgvDiscounts.Columns["TemplateNumber"].Width = Convert.ToInt32(70 * g.DpiX / 96);
                this.dgvDiscounts.Columns["TemplateNumber"].ReadOnly = true;

                // Calculate Across Shipment Column
                DataGridViewCheckBoxColumn dgvAcrossShipment = new DataGridViewCheckBoxColumn();
                dgvAcrossShipment.Name = "CalculateAcrossShipment";
                dgvAcrossShipment.HeaderText = "Calculate Across Shipment";
                dgvAcrossShipment.DataPropertyName = "CalculateAcrossShipment";

                this.dgvDiscounts.Columns.Add(dgvAcrossShipment);
                this.dgvDiscounts.Columns["CalculateAcrossShipment"].Width = Convert.ToInt32(80 * g.DpiX / 96);
                this.dgvDiscounts.Columns["CalculateAcrossShipment"].ReadOnly = true;
                
                // Name Column
                this.dgvDiscounts.Columns.Add("Name", "Name");
                this.dgvDiscounts.Columns["Name"].DataPropertyName = "Name";
                this.dgvDiscounts.Columns["Name"].Width = Convert.ToInt32(100 * g.DpiX / 96);
                this.dgvDiscounts.Columns["Name"].ReadOnly = true;

                // Description Column
                this.dgvDiscounts.Columns.Add("Description", "Description");
                this.dgvDiscounts.Columns["Description"].DataPropertyName = "Description";
                this.dgvDiscounts.Columns["Description"].Width = Convert.ToInt32(175 * g.DpiX / 96);
                this.dgvDiscounts.Columns["Description"].ReadOnly = true;

                // Filters Button Column
                DataGridViewButtonColumn dgvbcFilters = new DataGridViewButtonColumn();
                dgvbcFilters.HeaderText = "Filters";
                dgvbcFilters.Name = "Filters";
                dgvbcFilters.Text = "Filters...";
                dgvbcFilters.UseColumnTextForButtonValue = true;
                this.dgvDiscounts.Columns.Add(dgvbcFilters);
                this.dgvDiscounts.Columns["Filters"].Width = Convert.ToInt32(75 * g.DpiX / 96);
                this.dgvDiscounts.Columns["Filters"].Resizable = DataGridViewTriState.False;
            }
        }

        /// <summary>
        /// Toggles the read only status of certain cells in a row
        /// </summary>
        /// <param name="Row">The row to toggle the cell read only status of</param>
        /// <param name="ReadOnly">true to make read only, false otherwise</param>
        private void ToggleReadOnly(DataGridViewRow Row, bool ReadOnly)
        {
            Row.Cells["DiscountType"].ReadOnly = ReadOnly;
            Row.Cells["Order"].ReadOnly = ReadOnly;
            Row.Cells["Name"].ReadOnly = ReadOnly;
            Row.Cells["Description"].ReadOnly = ReadOnly;
            Row.Cells["RateType"].ReadOnly = ReadOnly;
            Row.Cells["Amount"].ReadOnly = ReadOnly;
            Row.Cells["PartInstructionForRateType"].ReadOnly = ReadOnly;
            Row.Cells["CalculateAcrossShipment"].ReadOnly = ReadOnly;

            if (ReadOnly)
            {
                // In a non-overridden row, Amount stays editable only for Markup discounts, and
                // every other type is locked.
                Row.Cells["Amount"].ReadOnly = !(Convert.ToByte(Row.Cells["DiscountType"].Value) == (byte)VendorDiscountType.Markup);
            }
            else
            {
                // In an overridden row, RateType can be edited only when the discount type is
                // Cost.
                Row.Cells["RateType"].ReadOnly = Convert.ToByte(Row.Cells["DiscountType"].Value) != (byte)VendorDiscountType.Cost;
                if (Row.Cells["RateType"].ReadOnly)
                {
                    Row.Cells["RateType"].ToolTipText = "";
                }
                else
                {
                    Row.Cells["RateType"].ToolTipText = "This field is only available when the cost type is Auto";
                }
            }
        }

        /// <summary>
        /// Returns whether this control has published valid data
        /// </summary>
        /// <returns>True if the form all required fields, False otherwise</returns>
        public bool ValidData()
        {
            bool valid = true;

            // Checking stops at the first part-instruction discount with an empty instruction, so
            // only one message is shown.
            foreach (VendorDiscount VD in this.m_oPurchaseOrder.Discounts)
            {
                if (VD.RateType == VendorDiscountRateType.PartInstruction &&
                    VD.PartInstructionForRateType == string.Empty)
                {
                    MessageBox.Show("All discounts with a part instruction rate type must have a part instruction set.",
                        "No Part Instruction Set",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Stop);
                    valid = false;
                    break;
                }
            }

            return valid;
        }

        /// <summary>
        /// Raises the DiscountEdited event
        /// </summary>
        protected virtual void OnDiscountEdited()
        {
            // The null check skips raising the event when no handler is attached.
            if (this.DiscountEdited != null)
            {
                this.DiscountEdited();
            }
        }

        #endregion

        #region Grid Events

        /// <summary>
        /// Click event for cells containing buttons.
        /// </summary>
        /// <param name="sender">The object which fired the event</param>
        /// <param name="e">Event arguments containing information about which cell was clicked</param>
        private void dgvDiscounts_CellContentClick(object sender, DataGridViewCellEventArgs e)
        {
            //make sure the currentrow is not null
            if (this.dgvDiscounts.CurrentRow != null)
            {
                // This checks CurrentCell rather than e.ColumnIndex, because a click on cell
                // content has already made that cell current.
                if (this.dgvDiscounts.CurrentCell.ColumnIndex == this.dgvDiscounts.Columns.IndexOf(
                    this.dgvDiscounts.Columns["Filters"]))
                {
                    // make sure they have overridden this row
                    if ((bool)this.dgvDiscounts.CurrentRow.Cells["Override"].Value)
                    {
                        // get the vendor discount from the databound object to the row
                        VendorDiscount discount = (VendorDiscount)this.dgvDiscounts.CurrentRow.DataBoundItem;
                        
                        FormVendorDiscountFilters discountFilters = new FormVendorDiscountFilters();
                        // The dialog receives the discount's own Filters collection. RefreshGrid
                        // afterwards recalculates the amounts with whatever filters the dialog
                        // left.
                        discountFilters.Initialize(m_oDataAccess, m_oIcon, discount.Filters);
                        discountFilters.ShowDialog();
                        discountFilters.Dispose();

                        this.RefreshGrid();
                    }
                    else
                    {
                        MessageBox.Show(Strings.PleaseCheckTheOverrideCheckBoxToApplyFilters, Strings.PurchaseOrder, 
                            MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                    }
                }
                else if (this.dgvDiscounts.CurrentCell.ColumnIndex == this.dgvDiscounts.Columns.IndexOf(
                    this.dgvDiscounts.Columns["Override"]))
                {
                    // A VendorID of 0 means no vendor has been chosen, and overriding is refused
                    // in that case.
                    if (this.m_oPurchaseOrder.VendorID != 0)
                    {
                        // EditedFormattedValue gives the checkbox's new, not yet committed state,
                        // so the row is locked or unlocked to match the click.
                        this.ToggleReadOnly(this.dgvDiscounts.CurrentRow,
                            !(bool)this.dgvDiscounts.CurrentCell.EditedFormattedValue);

                        // if we didn't just check the Override column, then we want to restore this discount to its original 
                        // state in the template
                        if (!(bool)this.dgvDiscounts.CurrentCell.EditedFormattedValue)
                        {
                            int templateID = Convert.ToInt32(this.dgvDiscounts.CurrentRow.Cells["TemplateNumber"].Value);
                            // Unchecking Override reloads the template and writes its values back
                            // into the row. If the template row is not found, the cells keep their
                            // overridden values.
                            DataSet dsForTemplate = this.m_oDataAccess.GetVendorDiscountTemplateByTemplateID(templateID);

                            if (dsForTemplate.Tables["Template"].Rows.Count > 0)
                            {
                                VendorDiscount vd = VendorDiscountLib.CreateDiscountFromDataRow(dsForTemplate.Tables["Template"].Rows[0], 
                                    dsForTemplate.Tables["Filters"], dsForTemplate.Tables["RelatedItemMasterIDs"]);
                                this.dgvDiscounts.CurrentRow.Tag = vd;
                                
                                this.dgvDiscounts.CurrentRow.Cells["DiscountType"].Value = (byte)vd.DiscountType;
                                // The template amount is written with its sign inverted. Example:
                                // a template Amount of 2.50 becomes -2.50 in the cell.
                                this.dgvDiscounts.CurrentRow.Cells["Amount"].Value = -1 * vd.Amount;
                                this.dgvDiscounts.CurrentRow.Cells["RateType"].Value = (byte)vd.RateType;
                                this.dgvDiscounts.CurrentRow.Cells["Order"].Value = vd.Order;
                                this.dgvDiscounts.CurrentRow.Cells["Name"].Value = vd.Name;
                                this.dgvDiscounts.CurrentRow.Cells["Description"].Value = vd.Description;
                                this.dgvDiscounts.CurrentRow.Cells["Override"].Value = false;
                                this.dgvDiscounts.CurrentRow.Cells["PartInstructionForRateType"].Value = vd.PartInstructionForRateType;
                                this.dgvDiscounts.CurrentRow.Cells["CalculateAcrossShipment"].Value = vd.CalculateAcrossShipment;

                                this.RefreshGrid();
                            }
                        }
                    }
                    else
                    {
                        // Without a vendor, the checkbox is forced back to unchecked before the
                        // message is shown.
                        this.dgvDiscounts.CurrentRow.Cells["Override"].Value = false;
                        MessageBox.Show("Please select a vendor first.", "Purchase Order", MessageBoxButtons.OK);
                    }
                }
            }
        }

        /// <summary>
        /// Click event for most cells in the grid
        /// </summary>
        /// <param name="sender">The object which fired the event</param>
        /// <param name="e">Event arguments containing information about which cell was clicked</param>
        private void dgvDiscounts_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (this.dgvDiscounts.CurrentRow != null)
            {
                // Clicking RateType in an overridden row re-evaluates whether the rate type may be
                // edited. For any type other than Cost, the rate type is reset to Auto and locked.
                if (Convert.ToBoolean(this.dgvDiscounts.CurrentRow.Cells["Override"].Value) &&
                    this.dgvDiscounts.CurrentCell.ColumnIndex == this.dgvDiscounts.Columns.IndexOf(this.dgvDiscounts.Columns["RateType"]))
                {
                    // if this is a cost type set the attribute so you can edit the rate type
                    if (this.dgvDiscounts.CurrentRow.Cells["DiscountType"].Value != null &&
                        this.dgvDiscounts.CurrentRow.Cells["DiscountType"].Value != DBNull.Value &&
                        Convert.ToByte(this.dgvDiscounts.CurrentRow.Cells["DiscountType"].Value) == (byte)VendorDiscountType.Cost)
                    {
                        this.dgvDiscounts.CurrentRow.Cells["RateType"].ReadOnly = false;
                        this.dgvDiscounts.CurrentRow.Cells["RateType"].ToolTipText = "";
                    }
                    else
                    {
                        // if its not set it to Auto
                        this.dgvDiscounts.CurrentRow.Cells["RateType"].Value = VendorDiscountRateType.Auto;
                        this.dgvDiscounts.CurrentRow.Cells["RateType"].ReadOnly = true;
                        this.dgvDiscounts.CurrentRow.Cells["RateType"].ToolTipText = "This field is only available when the cost type is Auto";
                    }
                }
                else if (!(bool)this.dgvDiscounts.CurrentRow.Cells["Override"].Value && 
                    this.dgvDiscounts.CurrentCell.ColumnIndex == this.dgvDiscounts.Columns["Amount"].Index)
                {
                    // For a non-overridden row, a click on Amount reapplies the rule that only
                    // Markup amounts are editable.
                    this.dgvDiscounts.CurrentRow.Cells["Amount"].ReadOnly = !(Convert.ToByte(this.dgvDiscounts.CurrentRow.Cells["DiscountType"].Value) == (byte)VendorDiscountType.Markup);
                }
            }
        }

        /// <summary>
        /// CellEndEdit event for the discount grid cells
        /// </summary>
        /// <param name="sender">The object which fired the event</param>
        /// <param name="e">Event arguments containing information about which cell was being edited</param>
        private void dgvDiscounts_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // After the discount type is edited, a type other than Cost forces RateType back to
            // Auto and locks it, keeping the two columns consistent.
            if (this.dgvDiscounts.CurrentCell.ColumnIndex == this.dgvDiscounts.Columns.IndexOf(this.dgvDiscounts.Columns["DiscountType"]))
            {
                // if this is a cost type set the attribute so you can edit the rate type
                if (this.dgvDiscounts.CurrentCell.Value != null &&
                    this.dgvDiscounts.CurrentCell.Value != DBNull.Value &&
                    Convert.ToByte(this.dgvDiscounts.CurrentCell.Value) != (byte)VendorDiscountType.Cost)
                {
                    // if its not, set it to Auto
                    this.dgvDiscounts.CurrentRow.Cells["RateType"].Value = VendorDiscountRateType.Auto;
                    this.dgvDiscounts.CurrentRow.Cells["RateType"].ReadOnly = true;
                    this.dgvDiscounts.CurrentRow.Cells["RateType"].ToolTipText = "This field is only available when the cost type is Auto";
                }
                else
                {
                    // if this is a cost type set the attribute so you can edit the rate type
                    this.dgvDiscounts.CurrentRow.Cells["RateType"].ReadOnly = false;
                    this.dgvDiscounts.CurrentRow.Cells["RateType"].ToolTipText = "";
                }
            }

            if (e.ColumnIndex == this.dgvDiscounts.Columns["Amount"].Index ||
                e.ColumnIndex == this.dgvDiscounts.Columns["RateType"].Index ||
                e.ColumnIndex == this.dgvDiscounts.Columns["DiscountType"].Index ||
                e.ColumnIndex == this.dgvDiscounts.Columns["Order"].Index)
            {
                // The row is marked yellow only when an editable cell's value differs, as text,
                // from the value recorded in CellEnter. The marker is skipped during refreshes.
                if (!this.dgvDiscounts[e.ColumnIndex, e.RowIndex].ReadOnly &&
                    !this.m_CurrentlyRefreshing &&
                    this.dgvDiscounts[e.ColumnIndex, e.RowIndex].Value != null &&
                    this.m_sValueOnEnter != this.dgvDiscounts[e.ColumnIndex, e.RowIndex].Value.ToString())
                {
                    // Resetting the stored value means a later end-edit without a matching
                    // CellEnter compares against an empty string.
                    this.m_sValueOnEnter = string.Empty;
                    this.dgvDiscounts.Rows[e.RowIndex].DefaultCellStyle.BackColor = Color.Yellow;
                }
            }
        }

        /// <summary>
        /// Tool strip button handler to remove a selected discount
        /// </summary>
        /// <param name="sender">The object which fired the event</param>
        /// <param name="e">Event arguments</param>
        private void tsbDeleteDiscount_Click(object sender, EventArgs e)
        {
            if (this.dgvDiscounts.CurrentRow != null && this.dgvDiscounts.CurrentRow.Index > -1)
            {
                // if there isn't a pp group, remove the row
                if (this.m_oPurchasedPartsGroup == null)
                {
                    this.dgvDiscounts.Rows.Remove(this.dgvDiscounts.CurrentRow);
                }
                else
                {
                    // if there is a pp group on this PO, we want to just set the filter back to remove this part from the discount
                    VendorDiscountFilter vdf = new VendorDiscountFilter();
                    vdf.Name = this.m_oPurchasedPartsGroup.PartCode;
                    vdf.FilterType = VendorDiscountFilterType.PPG;
                    vdf.PurchasedPartsGroupFilterInclusive = false;
                    // The filter holds a clone rather than the live parts group instance.
                    vdf.PurchasedPartsGroupFilter = (PurchasedPartsGroup)this.m_oPurchasedPartsGroup.Clone();
                    ((VendorDiscount)this.dgvDiscounts.CurrentRow.DataBoundItem).Filters.Add(vdf);
                }
                this.RefreshGrid();
            }
        }

        /// <summary>
        /// Event handler for the Add Discount button. Opens up the Discount Templates Page.
        /// </summary>
        /// <param name="sender">The object which fired the event</param>
        /// <param name="e">Event arguments</param>
        private void tsbAddDiscount_Click(object sender, EventArgs e)
        {
            // redraw the grid with the new discount added 
            FormVendorDiscountTemplateChooser VendorDiscountTemplateChooser = new FormVendorDiscountTemplateChooser();
            // The third argument is true for every purchase order type except Repair.
            VendorDiscountTemplateChooser.Initialize(this.m_oDataAccess,
                this.m_oIcon, m_oPurchaseOrder.PurchaseOrderType != PurchaseOrderType.Repair);

            if (VendorDiscountTemplateChooser.ShowDialog() == DialogResult.OK)
            {
                System.Data.DataRow oVendorDiscountTemplateRecord = VendorDiscountTemplateChooser.SelectedTemplateRow;

                DataTable filters, relatedPartMasters;
                // The cast assumes the selected template row holds an int
                // VendorDiscountTemplateID.
                this.m_oDataAccess.GetVendorDiscountTemplateFiltersAndRelatedItemMasterIDsForTemplate((int)oVendorDiscountTemplateRecord["VendorDiscountTemplateID"],
                    out filters, out relatedPartMasters);

                VendorDiscount vd = VendorDiscountLib.CreateDiscountFromDataRow(oVendorDiscountTemplateRecord, filters, relatedPartMasters);
                // These flags tie the new discount to this PO as a manual addition, not one
                // applied from a template match.
                vd.ManuallyAddedToPurchaseOrder = true;
                vd.PurchaseOrderID = this.m_oPurchaseOrder.PurchaseOrderID;

                // if there is a pp group on this PO, we want to set a filter so the discount only applies to this PO
                if (this.m_oPurchasedPartsGroup != null)
                {
                    // With a parts group, an inclusive PPG filter restricts the new discount to
                    // this group.
                    VendorDiscountFilter vdf = new VendorDiscountFilter();
                    vdf.Name = this.m_oPurchasedPartsGroup.PartCode;
                    vdf.FilterType = VendorDiscountFilterType.PPG;
                    vdf.PurchasedPartsGroupFilterInclusive = true;
                    vdf.PurchasedPartsGroupFilter = (PurchasedPartsGroup)this.m_oPurchasedPartsGroup.Clone();
                    vd.Filters.Add(vdf);
                }

                this.m_oPurchaseOrder.Discounts.Add(vd);

                this.RefreshGrid();
            }

            // The chooser is disposed whether the dialog was confirmed or cancelled.
            VendorDiscountTemplateChooser.Dispose();
            VendorDiscountTemplateChooser = null;
        }

        /// <summary>
        /// Refresh the grid whenever the refresh button is clicked
        /// </summary>
        /// <param name="sender">The object which fired the event</param>
        /// <param name="e">Event arguments</param>
        private void tsbRefresh_Click(object sender, EventArgs e)
        {
            this.RefreshGrid();
        }

        /// <summary>
        /// validate the edits to each cell
        /// </summary>
        /// <param name="sender">The Sender</param>
        /// <param name="e">Data Grid View Cell Validating Event Arguments</param>
        private void dgvDiscounts_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Because && binds tighter than ||, this reads as Override || (Amount column &&
            // Markup). Validation runs on every cell of an overridden row, and also on the Amount
            // cell of a Markup row, which can be edited without an override.
            if ((bool)this.dgvDiscounts.Rows[e.RowIndex].Cells["Override"].Value || 
                (e.ColumnIndex == this.dgvDiscounts.Columns["Amount"].Index) && 
                Convert.ToByte(this.dgvDiscounts.Rows[e.RowIndex].Cells["DiscountType"].Value) == (byte)VendorDiscountType.Markup)
            {
                // if its the rate column, then we need to verify that its numeric
                if (e.ColumnIndex == this.dgvDiscounts.Columns["Amount"].Index)
                {
                    // A single leading "$" is stripped before the numeric test, so "$1.25" passes
                    // and "$$1.25" fails.
                    string sVal = this.dgvDiscounts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                    if ((sVal.StartsWith("$") && !LandedCostLib.IsNumeric(sVal.Substring(1))) || 
                        (!sVal.StartsWith("$") && !LandedCostLib.IsNumeric(sVal)))
                    {
                        MessageBox.Show("Rate values must be numeric.", "Discount Error", 
                            MessageBoxButtons.OK, MessageBoxIcon.Stop);
                        
                        e.Cancel = true; 
                    }
                }

                // if its the name column, we need to validate that its not empty
                if (e.ColumnIndex == this.dgvDiscounts.Columns["Name"].Index && e.FormattedValue.ToString().Length == 0)
                {
                    MessageBox.Show("Please enter a name for each discount.", "Discount Error",
                        MessageBoxButtons.OK, MessageBoxIcon.Stop);

                    e.Cancel = true;
                }

                // if its the description column, we need to validate that its not empty
                if (e.ColumnIndex == this.dgvDiscounts.Columns["Description"].Index && e.FormattedValue.ToString().Length == 0)
                {
                    MessageBox.Show("Please enter a description for each discount.", "Discount Error",
                       MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    e.Cancel = true;
                }

                if (e.ColumnIndex == this.dgvDiscounts.Columns["Order"].Index)
                {
                    string val = e.FormattedValue.ToString();
                    int order = 0;
                    // A blank Order is stored as -1, meaning no order. The "##;''" format on the
                    // Order column shows -1 as an empty cell.
                    if (val == "")
                    {
                        this.dgvDiscounts[e.ColumnIndex, e.RowIndex].Value = -1;
                        return;
                    }
                    else if (!Int32.TryParse(val, out order) || order < 1)
                    {
                        MessageBox.Show("Order values must be positive integers (leave blank for no order)", "Discount Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Stop);
                        e.Cancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// Cell enter event - remembers the value of an editable cell and defaults empty type cells
        /// </summary>
        /// <param name="sender">The senter</param>
        /// <param name="e">Cell event arguments</param>
        private void dgvDiscounts_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex == this.dgvDiscounts.Columns["Amount"].Index ||
                e.ColumnIndex == this.dgvDiscounts.Columns["RateType"].Index ||
                e.ColumnIndex == this.dgvDiscounts.Columns["DiscountType"].Index ||
                e.ColumnIndex == this.dgvDiscounts.Columns["Order"].Index)
            {
                if (!this.dgvDiscounts[e.ColumnIndex, e.RowIndex].ReadOnly)
                {
                    // This records the starting value of an editable cell so CellEndEdit can
                    // detect a real change. Locked cells are not recorded.
                    this.m_sValueOnEnter = this.dgvDiscounts[e.ColumnIndex, e.RowIndex].Value.ToString();
                }
            }

            if (e.ColumnIndex == this.dgvDiscounts.Columns["DiscountType"].Index ||
                e.ColumnIndex == this.dgvDiscounts.Columns["RateType"].Index)
            {
                // An unset DiscountType or RateType in an editable cell is set to 0 on entry, so
                // the combo box and Convert.ToByte get a value.
                if (!this.dgvDiscounts[e.ColumnIndex, e.RowIndex].ReadOnly && 
                    this.dgvDiscounts[e.ColumnIndex, e.RowIndex].Value == DBNull.Value)
                {
                    this.dgvDiscounts[e.ColumnIndex, e.RowIndex].Value = 0;
                }
            }
        }

        /// <summary>
        /// Cell formatting event
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">DataGridView CellFormatting event arguments</param>
        private void dgvDiscounts_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex == this.dgvDiscounts.Columns["PartInstructionForRateType"].Index && 
                this.dgvDiscounts.Columns["PartInstructionForRateType"].Visible)
            {
                // The part instruction cell is grayed and locked when RateType is DBNull or any
                // value other than PartInstruction. A null RateType falls through to the override
                // check.
                if (this.dgvDiscounts.Rows[e.RowIndex].Cells["RateType"].Value == DBNull.Value ||
                    (this.dgvDiscounts.Rows[e.RowIndex].Cells["RateType"].Value != null &&
                    this.dgvDiscounts.Rows[e.RowIndex].Cells["RateType"].Value != DBNull.Value &&
                    Convert.ToByte(this.dgvDiscounts.Rows[e.RowIndex].Cells["RateType"].Value) != (byte)VendorDiscountRateType.PartInstruction))
                {
                    this.dgvDiscounts.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = true;
                    this.dgvDiscounts.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = Color.LightGray;
                }
                else if ((bool)this.dgvDiscounts.Rows[e.RowIndex].Cells["Override"].EditedFormattedValue)
                {
                    this.dgvDiscounts.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = false;

                    VendorDiscount vd = (VendorDiscount)this.dgvDiscounts.Rows[e.RowIndex].DataBoundItem;
                    // Discounts with an entry in m_dcDiscountPIErrors keep their current style
                    // instead of being reset to the normal row style.
                    if (!this.m_dcDiscountPIErrors.ContainsKey(vd))
                    {
                        this.dgvDiscounts.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = this.m_oDGVCellStyle1.BackColor;
                    }
                }
            }
        }

        /// <summary>
        /// Refresh the Discounts when moving off of one of the part instruction cells.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">Datagridview cell event argument</param>
        private void dgvDiscounts_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            // Leaving an editable part instruction cell triggers a full refresh, because the
            // instruction can change the calculated cost.
            if (!this.m_CurrentlyRefreshing &&
                !this.dgvDiscounts.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly &&
                e.ColumnIndex == this.dgvDiscounts.Columns["PartInstructionForRateType"].Index)
            {
                // the string has changed, so refresh the grid - could be a modified part instruction which affects the cost
                this.BeginInvoke(new MethodInvoker(this.RefreshGrid));
            }
        }

        /// <summary>
        /// Set the cell alignment to middle left on editing because ComboBoxes 
        /// default to middle right.
        /// </summary>
        /// <param name="sender">Sender</param>
        /// <param name="e">DataGrid view editing control event arguments</param>
        private void dgvDiscounts_EditingControlShowing(object sender, DataGridViewEditingControlShowingEventArgs e)
        {
            // Combo box editors default to right alignment. This forces left alignment and a white
            // background while a cell is being edited.
            e.CellStyle.BackColor = Color.White;
            e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft;
        }

        #endregion
    }
}
