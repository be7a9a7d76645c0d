/*
 * Lets a user enter a batch of inventory quantity adjustments for one branch location, either to
 * on-hand or to scrap quantity, check them and post each one through the data access object. The
 * constructor fixes the location and adjustment kind, SetupGrid configures the grid columns, and
 * PrepareDataEntry builds the DataTable the grid is bound to once a location is known. Grid events
 * fill in item details and load lots and units of measure into shared in-memory tables, narrowing
 * them through filtered binding sources while a cell is edited and switching back to unfiltered
 * sources afterwards. Accept runs IsAllDataValid and then SaveNewQuantity per row, while Print
 * serializes the rows to a temporary XML file for the report chooser.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using Message = System.Windows.Forms.Message;

using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Form for entering several inventory adjustments at one location.
    /// </summary>
    public class FormMultipleAdjustment : System.Windows.Forms.Form
    {
        #region Help File Members - All This Help Stuff Should Be Added To Every New Form

        //Used for F1 Context-Sensitive Help
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        /// <summary>
        /// The help file is the HelpProvider's namespace, and the topic below is the page it opens
        /// when F1 is pressed on this form.
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/TrackPoint_Module/Multiple_Inventory_Adjustment_Form.htm";
        #endregion

        private System.Windows.Forms.Label lblLocation;
        private System.Windows.Forms.TextBox txtLocation;
        private System.Windows.Forms.Button btnAccept;
        /// <summary>
        /// Location every adjustment is posted against; its BranchID scopes item, lot and sub
        /// location lookups. SaveNewQuantity writes each row's item ID into this one object before
        /// calling AdjustInventory, so it is shared state across rows.
        /// </summary>
        private ItemLocation m_oItemLocation;
        private BaseDataAccess m_oDataAccess;
        private clsApplicationObject m_oAppObj;
        private System.Windows.Forms.Button btnCancel;
        /// <summary>
        /// Rows the grid is bound to; PrepareDataTable creates it, so it is null until data entry
        /// has been prepared for a chosen location.
        /// </summary>
        private System.Data.DataTable m_oRecords;
        private System.Windows.Forms.Label lblInstruction;
        private System.Windows.Forms.Button btnPickLocation;
        /// <summary>
        /// Set together with the enabled state of the entry controls; it gates Alt+A row adding and
        /// the data preparation done on Load.
        /// </summary>
        private bool m_ReadyToAcceptKey = false;
        private System.Windows.Forms.Button btnPrint;
        private SchedulerConfiguration m_oSchedulerConfig;
        private QuantityAdjustType m_eQuantityAdjustType;
        /// <summary>
        /// Per item master ID depletion type that, when present, replaces the row's own depletion
        /// type when lots are filtered for the lot cell.
        /// </summary>
        private Dictionary<int, LotStockDepletionType> m_dctInventoryItemLotStockDepletionOverrides = new Dictionary<int, LotStockDepletionType>();
        private MultipleAdjustmentDataGridView dgvAdjustments;
        /// <summary>
        /// Sub locations of the current branch, filled only for on-hand adjustments; they feed the
        /// sub location combo and map IDs to names when printing, and stay null for scrap.
        /// </summary>
        private List<SubLocation> m_oSubLocationsForTheCurrentLocation;

        /// <summary>
        /// Cache of lots for every item whose lot cell has been edited, loaded per item on first
        /// use; it exists only when advanced lot control is on, and validation and saving read
        /// stock and received dates from it.
        /// </summary>
        private System.Data.DataTable m_oPurchaseLotLocations;
        private System.Windows.Forms.DataGridViewTextBoxColumn chPartCode;
        private System.Windows.Forms.DataGridViewComboBoxColumn chAdjustmentType;
        private System.Windows.Forms.DataGridViewComboBoxColumn chReason;
        private System.Windows.Forms.DataGridViewTextBoxColumn chQuantity;
        private System.Windows.Forms.DataGridViewComboBoxColumn chUnitID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chCurQtyOnHand;
        private System.Windows.Forms.DataGridViewComboBoxColumn chPurchaseLotID;
        private System.Windows.Forms.DataGridViewComboBoxColumn chSubLocation;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemMasterID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chIsLotControlled;
        private System.Windows.Forms.DataGridViewTextBoxColumn chLotStockDepletionType;
        /// <summary>
        /// Two sources over separate views of the lot cache: a lot cell is bound to the filtered
        /// one only while it is edited and to the unfiltered one afterwards, so other rows' lot IDs
        /// still resolve to display text.
        /// </summary>
        private BindingSource m_bsUnfilteredLots;
        private BindingSource m_bsFilteredLots;

        /// <summary>
        /// Cache of units of measure per item, filled by FilterUnitsOfMeasure and read for
        /// conversion factors and unit names; its binding sources are used like the lot sources.
        /// </summary>
        private DataTable m_oUnitsOfMeasure;
        private BindingSource m_bsUnfilteredUnits;
        private BindingSource m_bsFilteredUnits;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// By passing quantityAdjustType, this class could be used for either On Hand or Scrap quantity
        /// </summary>
        /// <param name="DataAccess"></param>
        /// <param name="AppObject"></param>
        /// <param name="ItemLoc"></param>
        /// <param name="QtyAdjustType"></param>
        /// <param name="FormIcon"></param>
        public FormMultipleAdjustment(BaseDataAccess DataAccess, clsApplicationObject AppObject, ItemLocation ItemLoc, QuantityAdjustType QtyAdjustType, Icon FormIcon)
        {
            // Must run first: the help provider, columns and buttons used below are created here.
            InitializeComponent();

            // Must be after InitializeComponents
            #region Help File members - All This Help Stuff Should Be Added To Every New Form
            this.hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);
            #endregion

            // Scheduler settings are read from the data access object, so a null DataAccess would
            // fail here.
            this.m_oDataAccess = DataAccess;
            this.m_oSchedulerConfig = DataAccess.SchedulerConfiguration;
            this.m_oAppObj = AppObject;
            this.m_eQuantityAdjustType = QtyAdjustType;

            // Gives the grid subclass access to this form's columns and AddNewRow for its
            // Enter/Tab handling.
            this.dgvAdjustments.Initialize(this);

            // A null location means the user picks one with the picker; a fresh ItemLocation takes
            // its place so the picker can set its BranchID and Branch.
            if (ItemLoc != null)
                m_oItemLocation = ItemLoc;
            else
                m_oItemLocation = new ItemLocation();

            // Setup the location text box
            if (ItemLoc != null)
                txtLocation.Text = this.m_oItemLocation.Branch;

            // Default is visible - When passed a location from the item master, make it not visible
            if (ItemLoc != null)
            {
                // With a location supplied by the caller it cannot be changed here.
                btnPickLocation.Enabled = false;
                btnPickLocation.Visible = false;
            }

            // Sub Locations aren't tracked on scrap inventory
            chSubLocation.Visible = m_eQuantityAdjustType == QuantityAdjustType.OnHandQuantity;

            // Sub location combo items are SubLocation objects; the cell stores SubLocationIDValue
            // and shows Name.
            this.chSubLocation.ValueMember = "SubLocationIDValue";
            this.chSubLocation.DisplayMember = "Name";

            // BranchID 0 counts as no location chosen, so grid, Accept and Print stay disabled
            // until the picker sets one; otherwise the ready flag is set and the Load handler
            // prepares the data table.
            if (this.m_oItemLocation.BranchID == 0)
                // Initially make everything invisible until the user picks a location
                SetControlsBasedOnLocation(false);
            else
                SetControlsBasedOnLocation(true);

            // Setup the Adjust Type Column
            SetupGrid();

            // The caller's icon is used as the form icon, so a null FormIcon leaves the form
            // without a custom icon.
            this.Icon = FormIcon;
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                    components.Dispose();
            }

            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblLocation = new System.Windows.Forms.Label();
            this.txtLocation = new System.Windows.Forms.TextBox();
            this.btnAccept = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblInstruction = new System.Windows.Forms.Label();
            this.btnPickLocation = new System.Windows.Forms.Button();
            this.btnPrint = new System.Windows.Forms.Button();
            this.dgvAdjustments = new MultipleAdjustmentDataGridView();
            this.chPartCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chAdjustmentType = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chReason = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chUnitID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chCurQtyOnHand = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chPurchaseLotID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chSubLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chItemMasterID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chIsLotControlled = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chLotStockDepletionType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dgvAdjustments)).BeginInit();
            this.SuspendLayout();
            // 
            // lblLocation
            // 
            this.lblLocation.AutoSize = true;
            this.lblLocation.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLocation.Location = new System.Drawing.Point(5, 11);
            this.lblLocation.Name = "lblLocation";
            this.lblLocation.Size = new System.Drawing.Size(51, 13);
            this.lblLocation.TabIndex = 0;
            this.lblLocation.Text = "Location:";
            // 
            // txtLocation
            // 
            this.txtLocation.Location = new System.Drawing.Point(62, 8);
            this.txtLocation.Name = "txtLocation";
            this.txtLocation.ReadOnly = true;
            this.txtLocation.Size = new System.Drawing.Size(368, 20);
            this.txtLocation.TabIndex = 1;
            this.txtLocation.TabStop = false;
            // 
            // btnAccept
            // 
            this.btnAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAccept.Location = new System.Drawing.Point(810, 415);
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.Size = new System.Drawing.Size(75, 23);
            this.btnAccept.TabIndex = 6;
            this.btnAccept.Text = "Accept";
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.Location = new System.Drawing.Point(891, 415);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 7;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblInstruction
            // 
            this.lblInstruction.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.lblInstruction.Location = new System.Drawing.Point(5, 420);
            this.lblInstruction.Name = "lblInstruction";
            this.lblInstruction.Size = new System.Drawing.Size(295, 23);
            this.lblInstruction.TabIndex = 5;
            this.lblInstruction.Text = "Press Alt+A : Add New Row";
            // 
            // btnPickLocation
            // 
            this.btnPickLocation.Location = new System.Drawing.Point(436, 5);
            this.btnPickLocation.Name = "btnPickLocation";
            this.btnPickLocation.Size = new System.Drawing.Size(24, 24);
            this.btnPickLocation.TabIndex = 2;
            this.btnPickLocation.Text = "...";
            this.btnPickLocation.Click += new System.EventHandler(this.btnPickLocation_Click);
            // 
            // btnPrint
            // 
            this.btnPrint.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnPrint.Location = new System.Drawing.Point(886, 8);
            this.btnPrint.Name = "btnPrint";
            this.btnPrint.Size = new System.Drawing.Size(75, 23);
            this.btnPrint.TabIndex = 4;
            this.btnPrint.Text = "&Print...";
            this.btnPrint.Click += new System.EventHandler(this.btnPrint_Click);
            // 
            // dgvAdjustments
            // 
            this.dgvAdjustments.AllowUserToAddRows = false;
            this.dgvAdjustments.AllowUserToResizeRows = false;
            this.dgvAdjustments.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvAdjustments.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvAdjustments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvAdjustments.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chPartCode,
            this.chAdjustmentType,
            this.chReason,
            this.chQuantity,
            this.chUnitID,
            this.chCurQtyOnHand,
            this.chPurchaseLotID,
            this.chSubLocation,
            this.chItemMasterID,
            this.chIsLotControlled,
            this.chLotStockDepletionType});
            this.dgvAdjustments.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvAdjustments.Location = new System.Drawing.Point(12, 37);
            this.dgvAdjustments.MultiSelect = false;
            this.dgvAdjustments.Name = "dgvAdjustments";
            this.dgvAdjustments.Size = new System.Drawing.Size(958, 369);
            this.dgvAdjustments.TabIndex = 3;
            this.dgvAdjustments.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvAdjustments_CellBeginEdit);
            this.dgvAdjustments.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAdjustments_CellEndEdit);
            this.dgvAdjustments.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAdjustments_CellLeave);
            this.dgvAdjustments.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvAdjustments_ColumnHeaderMouseClick);
            this.dgvAdjustments.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvAdjustments_DataError);
            this.dgvAdjustments.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.dgvAdjustments_KeyPress);
            this.dgvAdjustments.MouseClick += new System.Windows.Forms.MouseEventHandler(this.dgvAdjustments_MouseClick);
            // 
            // chPartCode
            // 
            this.chPartCode.DataPropertyName = "PartNo";
            this.chPartCode.HeaderText = "Part #";
            this.chPartCode.Name = "chPartCode";
            // 
            // chAdjustmentType
            // 
            this.chAdjustmentType.DataPropertyName = "AdjType";
            this.chAdjustmentType.HeaderText = "Adjustment Type";
            this.chAdjustmentType.Name = "chAdjustmentType";
            this.chAdjustmentType.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chAdjustmentType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chAdjustmentType.Width = 120;
            // 
            // chReason
            // 
            this.chReason.DataPropertyName = "Reason";
            this.chReason.HeaderText = "Reason";
            this.chReason.Name = "chReason";
            this.chReason.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chReason.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chReason.Width = 120;
            // 
            // chQuantity
            // 
            this.chQuantity.DataPropertyName = "Quantity";
            this.chQuantity.HeaderText = "Quantity";
            this.chQuantity.Name = "chQuantity";
            // 
            // chUnitID
            // 
            this.chUnitID.DataPropertyName = "UnitID";
            this.chUnitID.HeaderText = "UoM";
            this.chUnitID.Name = "chUnitID";
            // 
            // chCurQtyOnHand
            // 
            this.chCurQtyOnHand.DataPropertyName = "Current";
            this.chCurQtyOnHand.HeaderText = "Current Quantity On Hand";
            this.chCurQtyOnHand.Name = "chCurQtyOnHand";
            this.chCurQtyOnHand.ReadOnly = true;
            this.chCurQtyOnHand.Width = 175;
            // 
            // chPurchaseLotID
            // 
            this.chPurchaseLotID.DataPropertyName = "PurchaseLotID";
            this.chPurchaseLotID.HeaderText = "Lot #";
            this.chPurchaseLotID.Name = "chPurchaseLotID";
            // 
            // chSubLocation
            // 
            this.chSubLocation.DataPropertyName = "SubLocationID";
            this.chSubLocation.HeaderText = "Sub Location";
            this.chSubLocation.Name = "chSubLocation";
            // 
            // chItemMasterID
            // 
            this.chItemMasterID.DataPropertyName = "ItemMasterID";
            this.chItemMasterID.HeaderText = "Item Master ID";
            this.chItemMasterID.Name = "chItemMasterID";
            this.chItemMasterID.Visible = false;
            // 
            // chIsLotControlled
            // 
            this.chIsLotControlled.DataPropertyName = "IsLotControlled";
            this.chIsLotControlled.HeaderText = "Lot Controlled";
            this.chIsLotControlled.Name = "chIsLotControlled";
            this.chIsLotControlled.Visible = false;
            // 
            // chLotStockDepletionType
            // 
            this.chLotStockDepletionType.DataPropertyName = "LotStockDepletionType";
            this.chLotStockDepletionType.HeaderText = "Lot Stock Depletion Type";
            this.chLotStockDepletionType.Name = "chLotStockDepletionType";
            this.chLotStockDepletionType.Visible = false;
            // 
            // FormMultipleAdjustment
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(974, 444);
            this.Controls.Add(this.dgvAdjustments);
            this.Controls.Add(this.btnPrint);
            this.Controls.Add(this.btnPickLocation);
            this.Controls.Add(this.lblInstruction);
            this.Controls.Add(this.btnAccept);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.lblLocation);
            this.Controls.Add(this.txtLocation);
            this.KeyPreview = true;
            this.MinimumSize = new System.Drawing.Size(792, 480);
            this.Name = "FormMultipleAdjustment";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Inventory Adjustment";
            this.Load += new System.EventHandler(this.FormMultipleAdjustment_Load);
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FormMultipleAdjustment_KeyDown);
            ((System.ComponentModel.ISupportInitialize)(this.dgvAdjustments)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        /// <summary>
        /// Sets up the settings for displaying the data grid view based on the passed in parameters through the constructor.
        /// </summary>
        private void SetupGrid()
        {
            // The lot column is shown only for on-hand adjustments with advanced lot control
            // enabled; this visibility also drives the fill column below and the row-ending column
            // in the grid's ProcessCmdKey.
            chPurchaseLotID.Visible = m_oSchedulerConfig.EnableAdvancedLotControl && m_eQuantityAdjustType == QuantityAdjustType.OnHandQuantity;

            // The rightmost visible column among sub location, lot and current quantity takes up
            // the remaining width.
            if (chSubLocation.Visible)
                chSubLocation.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            else if (chPurchaseLotID.Visible)
                chPurchaseLotID.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
            else
                chCurQtyOnHand.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;

            // Scrap mode relabels the current quantity column, and the title is suffixed with the
            // adjustment kind.
            if (m_eQuantityAdjustType == QuantityAdjustType.ScrapQuantity)
            {
                this.chCurQtyOnHand.HeaderText = "Current Scrap Quantity";
                this.Text = this.Text + " - Scrap";
            }
            else
                this.Text = this.Text + " - On Hand";

            // Setup the Adjust Type Column
            List<string> adjTypes = new List<string>();
            // Adjustment types are kept as enum names; validation, saving and row colouring all
            // compare against these same ToString values.
            adjTypes.Add(QuantityAdjustmentDirection.Add.ToString());
            adjTypes.Add(QuantityAdjustmentDirection.Subtract.ToString());
            this.chAdjustmentType.DataSource = adjTypes;

            // Setup Reason Column
            List<ZALDETIA.InventoryManager.VarianceType> reasons = this.m_oDataAccess.GetAllReason();

            // Without reasons nothing can be saved, so Accept is hidden and Cancel becomes Close;
            // the reason column keeps no data source.
            if (reasons.Count == 0)
            {
                MessageBox.Show("No adjustment reasons are setup in the system.", "Inventory Adjustment", MessageBoxButtons.OK);
                this.btnAccept.Visible = false;   // Don't allow them to try and save
                this.btnCancel.Text = "&Close";
            }
            else
            {
                // The reason name is both shown and stored in the row, and SaveNewQuantity later
                // looks the reason up again by that name.
                this.chReason.DataSource = reasons;
                this.chReason.DisplayMember = "VarianceName";
                this.chReason.ValueMember = "VarianceName";
            }

            if (this.m_oSchedulerConfig.EnableAdvancedLotControl)
            {
                // Schema of the lot cache; BranchID and ItemMasterID are strings, which is why lot
                // filters quote the IDs they compare.
                this.m_oPurchaseLotLocations = new DataTable("PurchaseLots");
                m_oPurchaseLotLocations.Columns.Add("PurchaseLotID", typeof(Int32));
                m_oPurchaseLotLocations.Columns.Add("BranchID", typeof(String));
                m_oPurchaseLotLocations.Columns.Add("ItemMasterID", typeof(String));
                m_oPurchaseLotLocations.Columns.Add("StockQuantity", typeof(Decimal));
                m_oPurchaseLotLocations.Columns.Add("DateTimeReceived", typeof(DateTime));
                m_oPurchaseLotLocations.Columns.Add("ReceivedQty", typeof(Decimal));
                m_oPurchaseLotLocations.Columns.Add("FirstInUsed", typeof(Decimal));
                m_oPurchaseLotLocations.Columns.Add("LastInUsed", typeof(Decimal));

                // Two separate views of the same table, so filtering one source does not narrow
                // the other.
                DataView dv = new DataView(m_oPurchaseLotLocations);
                DataView dv2 = new DataView(m_oPurchaseLotLocations);

                this.m_bsFilteredLots = new BindingSource();
                this.m_bsUnfilteredLots = new BindingSource();
                this.m_bsUnfilteredLots.DataSource = dv;
                this.m_bsFilteredLots.DataSource = dv2;

                this.chPurchaseLotID.DisplayMember = "PurchaseLotID";
                this.chPurchaseLotID.ValueMember = "PurchaseLotID";
            }

            // Units cache created empty for every mode; FilterUnitsOfMeasure adds an item's units
            // the first time that item needs them.
            this.m_oUnitsOfMeasure = new DataTable("Units");
            this.m_oUnitsOfMeasure.Columns.Add("UnitID", typeof(Int32));
            this.m_oUnitsOfMeasure.Columns.Add("UnitName", typeof(String));
            this.m_oUnitsOfMeasure.Columns.Add("ConversionFactor", typeof(Double));
            this.m_oUnitsOfMeasure.Columns.Add("ItemMasterID", typeof(String));

            // Filtered and unfiltered unit sources, each over its own view of the same table.
            this.m_bsFilteredUnits = new BindingSource();
            this.m_bsFilteredUnits.DataSource = new DataView(m_oUnitsOfMeasure);
            this.m_bsUnfilteredUnits = new BindingSource();
            this.m_bsUnfilteredUnits.DataSource = new DataView(m_oUnitsOfMeasure);

            this.chUnitID.DisplayMember = "UnitName";
            this.chUnitID.ValueMember = "UnitID";
        }

        /// <summary>
        /// Builds a new table and rebinds the grid, discarding rows entered for a previous
        /// location; Quantity and Current are strings, and IsAllDataValid checks Quantity as a
        /// number.
        /// </summary>
        private void PrepareDataTable()
        {
            this.m_oRecords = new System.Data.DataTable("Adjustment");

            this.m_oRecords.Columns.Add("PartNo", typeof(String));
            this.m_oRecords.Columns.Add("AdjType", typeof(String));
            this.m_oRecords.Columns.Add("Reason", typeof(String));
            this.m_oRecords.Columns.Add("Quantity", typeof(String));
            this.m_oRecords.Columns.Add("UnitID", typeof(int));
            this.m_oRecords.Columns.Add("Current", typeof(String));
            this.m_oRecords.Columns.Add("PurchaseLotID", typeof(int));
            this.m_oRecords.Columns.Add("IsLotControlled", typeof(bool));
            this.m_oRecords.Columns.Add("ItemMasterID", typeof(int));
            this.m_oRecords.Columns.Add("LotStockDepletionType", typeof(string));
            this.m_oRecords.Columns.Add("SubLocationID", typeof(int));

            // Designer columns map to these fields by DataPropertyName, so no extra columns are
            // generated from the table.
            this.dgvAdjustments.AutoGenerateColumns = false;
            this.dgvAdjustments.DataSource = this.m_oRecords;
        }

        /// <summary>
        /// Converts to a string and accepts whatever double.TryParse takes with any number style
        /// under the invariant culture, e.g. "2.5", "1,000" and "1e3" pass while "-" alone and
        /// "abc" fail.
        /// </summary>
        private bool IsNumeric(object Expression)
        {
            return double.TryParse(
                Convert.ToString(Expression),
                NumberStyles.Any,
                NumberFormatInfo.InvariantInfo,
                out _);
        }

        /// <summary>
        /// Overrides read by the lot cell filter; the getter recreates the dictionary when it has
        /// been set to null, so callers always receive a dictionary.
        /// </summary>
        public Dictionary<int, LotStockDepletionType> InventoryItemLotStockDepletionOverrides
        {
            get
            {
                if (m_dctInventoryItemLotStockDepletionOverrides == null)
                    m_dctInventoryItemLotStockDepletionOverrides = new Dictionary<int, LotStockDepletionType>();

                return m_dctInventoryItemLotStockDepletionOverrides;
            }
            set
            {
                m_dctInventoryItemLotStockDepletionOverrides = value;
            }
        }

        /// <summary>
        /// Checks every row, appends one line to message per problem and returns false if any check
        /// fails; it also removes blank rows from m_oRecords, so the table Accept saves is the
        /// trimmed one.
        /// </summary>
        private bool IsAllDataValid(StringBuilder message)
        {
            bool IsValid = true;
            bool AreValuesMissing = false;
            bool IsValidItem = false;

            //If there are no records, return False
            if (m_oRecords.Rows.Count <= 0)
            {
                IsValid = false;
                message.AppendLine("No adjustments have been entered.");
            }
            else
            {
                //Loop backward to remove blank records
                bool AllRecordsAreBlank = true;

                // Walking backward keeps indexes valid while removing; a row is blank when part,
                // quantity and current are all empty, and the last remaining row is kept, e.g.
                // three blank rows leave row 0 and fail with "No adjustments have been entered."
                for (int ctr = m_oRecords.Rows.Count - 1; ctr >= 0; ctr--)
                {
                    DataRow oRow = m_oRecords.Rows[ctr];

                    if (oRow["PartNo"].ToString() == "" && oRow["Quantity"].ToString() == "" && oRow["Current"].ToString() == "")
                    {
                        if (m_oRecords.Rows.Count > 1)//Only remove the record if the table contains more than 1 record.
                        {
                            m_oRecords.Rows.RemoveAt(ctr);
                        }
                    }
                    else
                    {
                        AllRecordsAreBlank = false;
                    }
                }

                //If all of the rows were blank(having no data...) then inform the user that there were no records/adjustments to save.
                if (AllRecordsAreBlank == true)
                {
                    IsValid = false;
                    message.AppendLine("No adjustments have been entered.");
                }
            }

            if (IsValid == true)
            {
                // Each row goes through every check, so one row can add several messages; the
                // missing-field message is added once after the loop.
                foreach (DataRow oRow in m_oRecords.Rows)
                {
                    if (oRow["PartNo"].ToString() == "" ||
                        oRow["AdjType"].ToString() == "" ||
                        oRow["Reason"].ToString() == "" ||
                        oRow["Quantity"].ToString() == "")
                    {
                        AreValuesMissing = true;
                        IsValid = false;
                    }
                    else if (!IsNumeric(oRow["Quantity"].ToString())
                        || oRow["Quantity"].ToString().Length > 10)
                    {
                        // Reached only when the required fields are present: the quantity must
                        // parse as a number and be at most 10 characters long.
                        message.AppendLine("Part " + oRow["PartNo"].ToString() +
                            " must have a valid quantity.\n");
                        IsValid = false;
                    }

                    if (oRow["PartNo"].ToString() != "")
                    {
                        // The part must exist and have an ItemLocation at this branch; an unknown
                        // code gets the same message as a part not stocked here.
                        InventoryItem oItem = m_oDataAccess.GetInventoryItemByCode(oRow["PartNo"].ToString());
                        if (oItem != null)
                        {
                            IsValidItem = false;
                            foreach (ItemLocation itemLoc in oItem.ItemLocations)
                            {
                                if (itemLoc.BranchID == m_oItemLocation.BranchID)
                                {
                                    IsValidItem = true;
                                    break;
                                }
                            }
                            if (IsValidItem == false)
                            {
                                IsValid = false;
                                message.AppendLine("Part " + oRow["PartNo"].ToString() + " is not available at " +
                                    m_oItemLocation.Branch + ".\n");
                            }
                        }
                        else
                        {
                            IsValid = false;
                            message.AppendLine("Part " + oRow["PartNo"].ToString() + " is not available at " +
                                m_oItemLocation.Branch + ".\n");
                        }
                    }

                    // Lot rules apply only to on-hand adjustments of lot-controlled items: a lot
                    // must be chosen, and a subtraction must not take that lot's stock at this
                    // branch below zero.
                    if (oRow["IsLotControlled"] != DBNull.Value && Convert.ToBoolean(oRow["IsLotControlled"])
                        && m_eQuantityAdjustType == QuantityAdjustType.OnHandQuantity)
                    {
                        if (oRow["PurchaseLotID"] == DBNull.Value)
                        {
                            IsValid = false;
                            message.AppendLine("Part " + oRow["PartNo"].ToString() + " does not have a lot selected.");
                        }
                        else
                            if (oRow["AdjType"].ToString() == QuantityAdjustmentDirection.Subtract.ToString()
                                && IsNumeric(oRow["Quantity"].ToString()))
                            {
                                // If the current stock quantity is less than the difference between the quantity
                                // adjusted and the stock quantity at the selected purchase lot ID,
                                // the user cannot continue because the stock quantity would be below 0.
                                DataRow[] stockQuantityRows =
                                    this.m_oPurchaseLotLocations.Select("PurchaseLotID = '" +
                                    oRow["PurchaseLotID"].ToString() + "' AND BranchID = '" +
                                    this.m_oItemLocation.BranchID.ToString() + "'");

                                // The lot holds stock units: the entered quantity is converted by its unit, as SaveNewQuantity does.
                                DataRow[] unitRows = oRow["UnitID"] == DBNull.Value ? new DataRow[0] : this.m_oUnitsOfMeasure.Select("UnitID = " + oRow["UnitID"].ToString());
                                // A unit not in the cache or with a null factor counts as 1; e.g.
                                // lot stock 10 and Subtract 3 in a unit with factor 4 gives 10 -
                                // 12 = -2, so the row fails.
                                decimal conversionFactor = unitRows.Length > 0 && unitRows[0]["ConversionFactor"] != DBNull.Value ? Convert.ToDecimal(unitRows[0]["ConversionFactor"]) : 1;
                                // If the lot is not cached for this branch, or its stock is null,
                                // no stock check is made.
                                if (stockQuantityRows.Length != 0)
                                {
                                    if (stockQuantityRows[0]["StockQuantity"] != DBNull.Value)
                                        if (Convert.ToDecimal(stockQuantityRows[0]["StockQuantity"]) -
                                            Convert.ToDecimal(oRow["Quantity"]) * conversionFactor < 0)
                                        {
                                            IsValid = false;
                                            message.AppendLine("Decreasing the on hand quantity of part " +
                                                oRow["PartNo"].ToString() +
                                                " by the entered amount would drop the stock quantity of the " +
                                                "selected lot at this location below 0.");
                                        }
                                }
                            }
                    }
                }

                // Reported once, however many rows lack a part, type, reason or quantity.
                if (AreValuesMissing == true)
                    message.AppendLine("A Part, Adjustment Type, Reason, and Quantity must be entered for each adjustment.\n");
            }

            return IsValid;
        }

        /// <summary>
        /// Returns the on-hand display string of the first ItemLocation at the branch, or an empty
        /// string when the item is null or not stocked there.
        /// </summary>
        private string GetQuantityOnHand(int branchId, InventoryItem item)
        {
            if (item != null)
            {
                foreach (ItemLocation itemlocation in item.ItemLocations)
                {
                    if (itemlocation.BranchID == branchId)
                        return itemlocation.QuantityOnHandDisplayString();
                }
            }
            return "";
        }

        /// <summary>
        /// Same lookup as GetQuantityOnHand but returning the scrap quantity display string.
        /// </summary>
        private string GetScrapQuantity(int branchId, InventoryItem item)
        {
            if (item != null)
            {
                foreach (ItemLocation itemlocation in item.ItemLocations)
                {
                    if (itemlocation.BranchID == branchId)
                        return itemlocation.ScrapQuantityDisplayString();
                }
            }
            return "";
        }

        /// <summary>
        /// Posts one row: converts the entered quantity to stock units, applies the sign of the
        /// adjustment type, looks up the reason and the lot's received date, and calls
        /// AdjustInventory on the shared item location.
        /// </summary>
        private void SaveNewQuantity(string newQty, string adjType, string reason, int itemMasterID, int? PurchaseLotID, int? UnitID, int? SubLocationID)
        {
            // Adjust qty is sign specific
            double adjustQty = Double.Parse(SQLHelper.MakeSQLStatementSafeNoQuotes(newQty));

            // The quantity is multiplied by the unit's conversion factor, e.g. 5 in a unit with
            // factor 12 becomes 60; an uncached unit or null factor leaves it as entered.
            if (UnitID.HasValue)
            {
                DataRow[] dr = this.m_oUnitsOfMeasure.Select("UnitID = " + UnitID.Value.ToString());

                if (dr.Length > 0)
                {
                    if (dr[0]["ConversionFactor"] != DBNull.Value)
                        adjustQty = adjustQty * Convert.ToDouble(dr[0]["ConversionFactor"]);
                }
            }

            // Example: Subtract with 60 becomes -60, while Add keeps it positive.
            if (adjType == QuantityAdjustmentDirection.Subtract.ToString())
                adjustQty = 0 - adjustQty;	// -(positive) qty is inventory decreased

            //Is the quantity being entered less than 0 for a reason that adjusts scrap?
            bool IsAdjustmentQtyLessThanZero = false;
            // The reason is fetched by its name; the less-than-zero flag is set only for a
            // negative quantity whose reason adjusts scrap.
            ZALDETIA.InventoryManager.VarianceType oVarianceType = this.m_oDataAccess.GetReason(reason);

            if (adjustQty < 0 && oVarianceType != null && oVarianceType.AdjustScrap == true)
                IsAdjustmentQtyLessThanZero = true;

            // Defaults to now and is replaced by the lot's DateTimeReceived when the lot is cached
            // for this branch.
            DateTime receivedDate = DateTime.Now;

            if (PurchaseLotID.HasValue)
            {
                DataRow[] purchaseLotRows =
                    this.m_oPurchaseLotLocations.Select("PurchaseLotID = " +
                        PurchaseLotID.Value.ToString() + " AND BranchID = " + this.m_oItemLocation.BranchID.ToString());

                if (purchaseLotRows.Length != 0)
                {
                    receivedDate = Convert.ToDateTime(purchaseLotRows[0]["DateTimeReceived"]);
                }
            }

            // The row's item is written into the shared location object, so each AdjustInventory
            // call sees its own item.
            this.m_oItemLocation.ItemMasterID = itemMasterID;

            // Without a lot, false and lot ID 0 are passed; the sub location ID travels wrapped in
            // UpdateSubLocationInfo.
            this.m_oDataAccess.AdjustInventory(adjustQty, this.m_eQuantityAdjustType, m_oItemLocation,
                PurchaseLotID.HasValue, PurchaseLotID.HasValue ? PurchaseLotID.Value : 0, IsAdjustmentQtyLessThanZero,
                receivedDate, reason, oVarianceType.VarianceTypeID, new UpdateSubLocationInfo(SubLocationID));
        }

        /// <summary>
        /// Rows enter the table only here, since the grid does not let the user add rows; callers
        /// are PrepareDataEntry, Alt+A and Enter/Tab from the last column of the last row.
        /// </summary>
        private void AddNewRow()
        {
            System.Data.DataRow Record = this.m_oRecords.NewRow();
            // New rows start as Add, so the adjustment type is never empty unless the user clears
            // it.
            Record["AdjType"] = QuantityAdjustmentDirection.Add.ToString();   // Default to an adjustment type
            this.m_oRecords.Rows.Add(Record);
        }

        /// <summary>
        /// Needs a chosen location: rebuilds the table with one empty row and shows the branch
        /// name.
        /// </summary>
        private void PrepareDataEntry()
        {
            PrepareDataTable();
            AddNewRow();
            txtLocation.Text = m_oItemLocation.Branch;
        }

        /// <summary>
        /// Lists locations open for business; on OK the chosen branch replaces the location's ID
        /// and name, controls are enabled, sub locations reloaded and rows entered so far dropped
        /// by the new table, while Cancel changes nothing.
        /// </summary>
        private void PopupLocationPicker()
        {
            SelectBranch oSelBranch = new SelectBranch();
            oSelBranch.Initialize(this.m_oDataAccess.GetAllLocation(false, LocationType.OpenForBusiness));

            if (oSelBranch.ShowDialog(this) == DialogResult.OK)
            {
                this.m_oItemLocation.BranchID = oSelBranch.SelectedBranch.BranchID;
                this.m_oItemLocation.Branch = oSelBranch.SelectedBranch.BranchName;

                SetControlsBasedOnLocation(true);

                PrepareDataEntry();
            }
        }
        /// <summary>
        /// Enables or disables entry controls and the Alt+A flag together; for on-hand adjustments
        /// it also reloads the sub location items for the current BranchID, with a blank entry
        /// first so a row can have no sub location.
        /// </summary>
        private void SetControlsBasedOnLocation(bool Enabled)
        {
            this.btnPrint.Enabled = Enabled;
            this.btnAccept.Enabled = Enabled;
            this.dgvAdjustments.Enabled = Enabled;

            m_ReadyToAcceptKey = Enabled;

            if (m_eQuantityAdjustType == QuantityAdjustType.OnHandQuantity)
            {
                // Get all the subLocations for the current location
                this.chSubLocation.Items.Clear();
                this.chSubLocation.Items.Add(SubLocation.GetBlankEntry());
                this.m_oSubLocationsForTheCurrentLocation = this.m_oDataAccess.GetSubLocationsSorted(this.m_oItemLocation.BranchID);
                foreach (SubLocation subLoc in this.m_oSubLocationsForTheCurrentLocation)
                    this.chSubLocation.Items.Add(subLoc);
            }
        }

        /// <summary>
        /// When the constructor received a location the table is prepared now; otherwise the picker
        /// does it after a choice.
        /// </summary>
        private void FormMultipleAdjustment_Load(object sender, System.EventArgs e)
        {
            if (m_ReadyToAcceptKey)
                PrepareDataEntry();
        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// EndEdit pushes the cell being edited into m_oRecords, so validation and saving see the
        /// typed value.
        /// </summary>
        private void btnAccept_Click(object sender, System.EventArgs e)
        {
            //Commit any changes before processing the adjustments.
            dgvAdjustments.EndEdit();

            StringBuilder errorMessage = new StringBuilder();
            if(IsAllDataValid(errorMessage) == true)
            {
                // Rows are posted one at a time in table order, each with its own AdjustInventory
                // call.
                foreach(DataRow oRow in this.m_oRecords.Rows)
                {
                    int? purchaseLotID = oRow["PurchaseLotID"] != DBNull.Value ? Convert.ToInt32(oRow["PurchaseLotID"]) : (int?)null;
                    int? unitID = oRow["UnitID"] != DBNull.Value ? Convert.ToInt32(oRow["UnitID"]) : (int?)null;
                    // Sub location IDs of zero or below are sent as no sub location.
                    int? subLocationID = oRow["SubLocationID"] != DBNull.Value ? Convert.ToInt32(oRow["SubLocationID"]) : (int?)null;
                    if (subLocationID.HasValue && subLocationID.Value <= 0)
                        subLocationID = null;

                    SaveNewQuantity(oRow["Quantity"].ToString(), oRow["AdjType"].ToString(),
                        oRow["Reason"].ToString(), Convert.ToInt32(oRow["ItemMasterID"]), purchaseLotID, unitID, subLocationID);                            
                }
                
                // The form closes with OK only after every row has been passed to SaveNewQuantity.
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
            else
            {
                // On failure nothing is saved; rows are recoloured by adjustment type and the
                // collected messages are shown together.
                ApplyColorOnGrid();
                MessageBox.Show(errorMessage.ToString(), "Inventory Adjustment", MessageBoxButtons.OK);
            }
        }
        /// <summary>
        /// KeyPreview is set on the form, so Alt+A reaches this handler even while the grid has
        /// focus.
        /// </summary>
        private void FormMultipleAdjustment_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.Alt && e.KeyCode == Keys.A && m_ReadyToAcceptKey)
                AddNewRow();
        }

        private void btnPickLocation_Click(object sender, System.EventArgs e)
        {
            PopupLocationPicker();
        }

        private void btnPrint_Click(object sender, System.EventArgs e)
        {
            Print();
        }

        /// <summary>
        /// Subtract rows get a red background with white text, and other rows white with black
        /// text.
        /// </summary>
        private void ApplyColorOnGrid()
        {
            foreach (DataGridViewRow r in dgvAdjustments.Rows)
            {
                if (r.Cells["chAdjustmentType"].Value.ToString() == QuantityAdjustmentDirection.Subtract.ToString())
                {
                    r.DefaultCellStyle.BackColor = Color.Red;
                    r.DefaultCellStyle.ForeColor = Color.White;
                }
                else
                {
                    r.DefaultCellStyle.BackColor = Color.White;
                    r.DefaultCellStyle.ForeColor = Color.Black;
                }
            }
        }

        /// <summary>
        /// Writes each row as an InventoryAdjustment element with code, type, reason, quantities,
        /// description, lot, unit name and sub location name; unit and sub location IDs are mapped
        /// to names from the caches, and an empty element is written when no value is found.
        /// </summary>
        private string GetSerialization()
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            writer.WriteStartElement("InventoryAdjustments");
            foreach (DataRow record in this.m_oRecords.Rows)
            {
                writer.WriteStartElement("InventoryAdjustment");

                //Code
                writer.WriteStartElement("Code");
                writer.WriteString(record["PartNo"].ToString());
                writer.WriteEndElement();

                //Adjustment Type
                writer.WriteStartElement("AdjustmentType");
                writer.WriteString(record["AdjType"].ToString());
                writer.WriteEndElement();

                //Reason
                writer.WriteStartElement("Reason");
                writer.WriteString(record["Reason"].ToString());
                writer.WriteEndElement();

                //Adjust Quantity
                writer.WriteStartElement("AdjustQuantity");
                writer.WriteString(record["Quantity"].ToString());
                writer.WriteEndElement();

                //Current Quantity
                writer.WriteStartElement("CurrentOnHandQuantity");
                writer.WriteString(record["Current"].ToString());
                writer.WriteEndElement();

                // The item is fetched again per row only for its description.
                InventoryItem item = m_oDataAccess.GetInventoryItemByCode(record["PartNo"].ToString());

                //Description
                writer.WriteStartElement("Description");
                if (item != null) writer.WriteString(item.Description);
                writer.WriteEndElement();

                // Purchase Lot ID
                writer.WriteStartElement("PurchaseLotID");
                if (record["PurchaseLotID"] != null && record["PurchaseLotID"] != DBNull.Value)
                    writer.WriteString(record["PurchaseLotID"].ToString());
                writer.WriteEndElement();

                // UoM Name
                writer.WriteStartElement("UoM");
                if (record["UnitID"] != DBNull.Value)
                {
                    // The unit name comes from the units cache, so it is found only for units
                    // loaded while editing.
                    DataRow[] drUoM = this.m_oUnitsOfMeasure.Select("UnitID = " + record["UnitID"].ToString());

                    if (drUoM.Length > 0)
                    {
                        if (drUoM[0]["UnitName"] != DBNull.Value)
                            writer.WriteString(drUoM[0]["UnitName"].ToString());
                    }
                }
                writer.WriteEndElement();

                // Sub Location Name, looked up by ID in the list of sub locations
                writer.WriteStartElement("SubLocation");
                // Sub locations are loaded only for on-hand adjustments, so for scrap the element
                // is always empty.
                if (this.m_oSubLocationsForTheCurrentLocation != null)
                {
                    object oSubLocationValue = record["SubLocationID"];
                    if (oSubLocationValue != null && oSubLocationValue != DBNull.Value)
                    {
                        int subLocationID = Convert.ToInt32(oSubLocationValue);
                        foreach (SubLocation subLoc in this.m_oSubLocationsForTheCurrentLocation)
                        {
                            if (subLoc.ID.Value == subLocationID)
                            {
                                writer.WriteString(subLoc.Name);
                                break;
                            }
                        }
                    }
                }

                writer.WriteEndElement(); //subLocation------------

                writer.WriteEndElement();
            }

            writer.WriteEndElement();
            // Flushing and closing the writer completes the document in the StringBuilder before
            // it is returned.
            writer.Flush();
            writer.Close();

            return sb.ToString();
        }

        /// <summary>
        /// Prints only when rows exist: the XML goes to a uniquely named file beside the assembly,
        /// the report chooser uses that path, and the file is deleted after the chooser closes.
        /// </summary>
        private void Print()
        {
            if (this.m_oRecords.Rows.Count > 0)
            {
                string assemblyPath = String.Empty;
                assemblyPath = typeof(FormMultipleAdjustment).Assembly.Location;
                assemblyPath = Path.GetDirectoryName(assemblyPath);

                string xmlPath = Path.Combine(assemblyPath, System.Guid.NewGuid().ToString() + ".xml");
                StreamWriter sw = new StreamWriter(xmlPath, false);

                // Times only the XML generation and write, not the report dialog.
                using (new ViewPerformanceTimer("Print", "Finished generating report XML for multiple adjustment"))
                { 
                    sw.Write(this.GetSerialization());
                }
                sw.Flush();
                sw.Close();
                sw = null;

                ArrayList oParam = new ArrayList();

                // If m_oDataAccess/m_oAppObj has a valid User, use that.
                // Otherwise, create a new User.
                clsUser oUser = GetUserOrCreateNewUserWithNameAndMachineID();

                // Report list is looked up for the multiple inventory adjustment type and the
                // chosen user.
                SchedulerActiveReportTypes type = SchedulerActiveReportTypes.MultipleInventoryAdjustments;
                ArrayList arrReports = this.m_oDataAccess.GetReports(type, oUser);

                TransactionControl.Reporting oReport = new TransactionControl.Reporting(this.m_oDataAccess, xmlPath, oUser);
                ReportChooser oChooser = new ReportChooser(arrReports);

                // The chooser raises print and view events that the Reporting object handles from
                // the XML file, so the file must exist until ShowDialog returns.
                oChooser.PrintReports += new ReportChooser.OnPrintReportsHandler(oReport.PrintReports);
                oChooser.ViewReport += new ReportChooser.OnViewReportHandler(oReport.ViewReport);

                oChooser.ShowDialog(this);
                oChooser.Dispose();

                File.Delete(xmlPath);
            }
        }

        /// <summary>
        /// Returns the user of the application object or the data access, or a new user
        /// built from whichever user name and machine ID are available.
        /// 
        /// Disregards clsUser.UserID!!!!
        /// </summary>
        /// <returns></returns>
        private clsUser GetUserOrCreateNewUserWithNameAndMachineID()
        {
            // Picks a whole user when a source has a non-blank name, app object first; e.g. a
            // blank name on the app object user but a named data access user returns the data
            // access user; with no user object anywhere it returns null.
            clsUser user = null;

            bool hasUsernameFromAppObj = (m_oAppObj != null && m_oAppObj.User != null && !String.IsNullOrWhiteSpace(m_oAppObj.User.UserName));
            // A machine ID counts as available whenever the user object exists; its value is not
            // checked.
            bool hasMachineFromAppObj = (m_oAppObj != null && m_oAppObj.User != null);

            bool hasUsernameFromDataAccess = (m_oDataAccess != null && m_oDataAccess.User != null && !String.IsNullOrWhiteSpace(m_oDataAccess.User.UserName));
            bool hasMachineFromDataAccess = (m_oDataAccess != null && m_oDataAccess.User != null);

            // PRIORITY GET REST OF USER FROM appObj
            if (hasUsernameFromAppObj && hasMachineFromAppObj)
            {
                user = m_oAppObj.User;
            }
            // PRIORITY GET REST OF USER FROM m_oDataAccess
            else if (hasUsernameFromDataAccess && hasMachineFromDataAccess)
            {
                user = m_oDataAccess.User;
            }
            // FINALLY ASSIGN USERNAME AND MACHINE ID FROM VARIABLES THAT LAST EXIST
            else if (hasUsernameFromAppObj || hasMachineFromAppObj || hasUsernameFromDataAccess || hasMachineFromDataAccess)
            {
                // Builds a new user, taking name and machine ID each from the app object first and
                // otherwise from the data access.
                user = new clsUser();

                if (hasUsernameFromAppObj)
                {
                    user.UserName = m_oAppObj.User.UserName;
                }
                else if (hasUsernameFromDataAccess)
                {
                    user.UserName = m_oDataAccess.User.UserName;
                }

                if (hasMachineFromAppObj)
                {
                    user.MachineID = m_oAppObj.User.MachineID;
                }
                else if (hasMachineFromDataAccess)
                {
                    user.MachineID = m_oDataAccess.User.MachineID;
                }
            }

            return user;
        }

        /// <summary>
        /// In the quantity columns, keys other than digits, the point and Backspace are swallowed;
        /// each key goes through IsNumeric as a single character, so '7' passes while 'x' and '-'
        /// are blocked.
        /// </summary>
        private void dgvAdjustments_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (dgvAdjustments.CurrentCell != null)
            {
                if (dgvAdjustments.CurrentCell.ColumnIndex == this.chQuantity.Index ||
                    dgvAdjustments.CurrentCell.ColumnIndex == this.chCurQtyOnHand.Index)
                {
                    e.Handled = !IsNumeric(e.KeyChar) && (e.KeyChar.ToString() != ".") && (e.KeyChar != (char)Keys.Back);
                }
            }
        }

        /// <summary>
        /// EndEdit commits first so CurrentCell.Value is current; leaving the part cell fills item
        /// facts into the row, and leaving the type cell recolours it.
        /// </summary>
        private void dgvAdjustments_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            if (dgvAdjustments.CurrentCell != null)
            {
                dgvAdjustments.EndEdit();
                if (dgvAdjustments.CurrentCell.ColumnIndex == this.chPartCode.Index &&
                    dgvAdjustments.CurrentCell.Value != null)
                {
                    // When the user has entered the part no, we should update the quantity on hand
                    InventoryItem item = this.m_oDataAccess.GetInventoryItemByCode(dgvAdjustments.CurrentCell.Value.ToString());

                    // A found item fills the current quantity for the adjustment kind, the hidden
                    // item facts and its units; an unknown code clears quantity, item ID and unit
                    // and locks the lot and unit cells.
                    if (item != null)
                    {
                        if (m_eQuantityAdjustType == QuantityAdjustType.OnHandQuantity)
                            dgvAdjustments.CurrentRow.Cells["chCurQtyOnHand"].Value = GetQuantityOnHand(m_oItemLocation.BranchID, item);
                        else
                            dgvAdjustments.CurrentRow.Cells["chCurQtyOnHand"].Value = GetScrapQuantity(m_oItemLocation.BranchID, item);
                        // Hidden cells carry the item facts that lot filtering, validation and
                        // saving read from the bound row.
                        dgvAdjustments.CurrentRow.Cells["chIsLotControlled"].Value = item.IsLotControlled;
                        dgvAdjustments.CurrentRow.Cells["chLotStockDepletionType"].Value = item.LotStockDepletionType.ToString();
                        dgvAdjustments.CurrentRow.Cells["chItemMasterID"].Value = item.ItemID;
                        // The lot cell is editable only for lot-controlled items.
                        dgvAdjustments.CurrentRow.Cells["chPurchaseLotID"].ReadOnly = !item.IsLotControlled;

                        // Load the available units of measures
                        FilterUnitsOfMeasure(dgvAdjustments.CurrentRow.Index, true);
                    }
                    else
                    {
                        dgvAdjustments.CurrentRow.Cells["chQuantity"].Value = string.Empty;
                        dgvAdjustments.CurrentRow.Cells["chIsLotControlled"].Value = false;
                        dgvAdjustments.CurrentRow.Cells["chLotStockDepletionType"].Value = LotStockDepletionType.None.ToString();
                        dgvAdjustments.CurrentRow.Cells["chItemMasterID"].Value = DBNull.Value;
                        dgvAdjustments.CurrentRow.Cells["chPurchaseLotID"].ReadOnly = true;
                        dgvAdjustments.CurrentRow.Cells["chUnitID"].Value = DBNull.Value;
                        dgvAdjustments.CurrentRow.Cells["chUnitID"].ReadOnly = true;
                    }
                }
                else if (dgvAdjustments.CurrentCell.ColumnIndex == this.chAdjustmentType.Index)
                {
                    // Leaving the type cell recolours the row the same way ApplyColorOnGrid does.
                    if (dgvAdjustments.CurrentCell.Value.ToString() == QuantityAdjustmentDirection.Subtract.ToString())
                    {
                        dgvAdjustments.CurrentRow.DefaultCellStyle.BackColor = Color.Red;
                        dgvAdjustments.CurrentRow.DefaultCellStyle.ForeColor = Color.White;
                    }
                    else
                    {
                        dgvAdjustments.CurrentRow.DefaultCellStyle.BackColor = Color.White;
                        dgvAdjustments.CurrentRow.DefaultCellStyle.ForeColor = Color.Black;
                    }
                }
            }
        }

        /// <summary>
        /// When the user begins editing the lot cell, query the database for any lots that
        /// are being used by the row's item.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void dgvAdjustments_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // Lot cell: loads and filters lots for the row's item; unit cell: filters units for
            // the row's item.
            if (e.ColumnIndex == this.chPurchaseLotID.Index)
            {
                // Reads the bound DataRow so hidden values are read directly.
                DataRow row = ((DataRowView)this.dgvAdjustments.CurrentRow.DataBoundItem).Row;

                DataGridViewComboBoxCell cbo = (DataGridViewComboBoxCell)dgvAdjustments[e.ColumnIndex, e.RowIndex];

                // ItemMasterID and IsLotControlled are set together by CellLeave when a part is
                // found.
                if (row["ItemMasterID"] != DBNull.Value &&
                    Convert.ToBoolean(row["IsLotControlled"]))
                {
                    int itemMasterID = Convert.ToInt32(row["ItemMasterID"]);

                    // Get the purchase lot details for the selected item master
                    // and add them to the list
                    if (this.m_oPurchaseLotLocations.Select("ItemMasterID = '" + itemMasterID.ToString() + "'").Length == 0)
                    {
                        // Lots are fetched from the database once per item and reused on later
                        // edits; columns are copied by position into the cache, with the source ID
                        // becoming PurchaseLotID.
                        DataSet lots = this.m_oDataAccess.GetPurchaseLotsByItem(itemMasterID);

                        if (lots.Tables["PurchaseLots"] != null)
                            foreach (DataRow dr in lots.Tables["PurchaseLots"].Rows)
                                this.m_oPurchaseLotLocations.Rows.Add(
                                    new object[] { dr["ID"], dr["BranchID"], dr["ItemID"], dr["StockQuantity"],
                                                    dr["DateTimeReceived"], dr["ReceivedQty"], 
                                                    dr["FirstInUsed"], dr["LastInUsed"] 
                                    });
                    }

                    // The cell uses the filtered source only during this edit; CellEndEdit
                    // switches it back.
                    cbo.DataSource = this.m_bsFilteredLots;

                    // Restricts to this item at this branch; both are compared as quoted strings
                    // because the cache stores them as strings.
                    string filterExpression = "ItemMasterID = '" + itemMasterID.ToString() + "' AND BranchID = '" +
                                    this.m_oItemLocation.BranchID.ToString() + "'";

                    string stockDepltionType = row["LotStockDepletionType"].ToString();

                    // An override for this item replaces the row's depletion type.
                    if (InventoryItemLotStockDepletionOverrides.ContainsKey(itemMasterID))
                    {
                        stockDepltionType = InventoryItemLotStockDepletionOverrides[itemMasterID].ToString();
                    }
                        // If they item is still under FIFO or LIFO, remove the lots that are fully
                        // depleted by adding in an extra filter
                        if (stockDepltionType == LotStockDepletionType.FIFO.ToString())
                            filterExpression += " AND (FirstInUsed < ReceivedQty OR ISNULL(FirstInUsed, 0) = 0) ";
                        else if (stockDepltionType == LotStockDepletionType.LIFO.ToString())
                            filterExpression += " AND (LastInUsed < ReceivedQty OR ISNULL(LastInUsed, 0) = 0) ";

                    // Under FIFO or LIFO a lot stays when its used amount is below ReceivedQty or
                    // null/zero, e.g. received 10 with 10 used is hidden and 4 used is shown;
                    // other depletion types list every lot at the branch.
                    this.m_bsFilteredLots.Filter = filterExpression;

                    // If there is only one lot in the filtered list, just insert that into the table
                    if (this.m_bsFilteredLots.DataSource != null)
                    {
                        // A single matching lot is written straight into the row.
                        DataView dv = this.m_bsFilteredLots.DataSource as DataView;
                        if (dv != null && dv.Count == 1)
                        {
                            row["PurchaseLotID"] = dv[0]["PurchaseLotID"];
                        }
                    }
                }
                else
                {
                    // No item or not lot-controlled: the cell is unbound, locked and the edit
                    // ended.
                    cbo.DataSource = null;
                    cbo.ReadOnly = true;
                    dgvAdjustments.EndEdit();
                }
            }
            else if (e.ColumnIndex == this.chUnitID.Index)
            {
                // Units are filtered without preselecting, so an already chosen unit is kept.
                FilterUnitsOfMeasure(e.RowIndex, false);
            }
        }

        /// <summary>
        /// Binds the row's unit cell to the item's units and unlocks or locks it; NewItem is true
        /// after a part is entered and allows preselecting a unit, and a negative RowIndex does
        /// nothing.
        /// </summary>
        private void FilterUnitsOfMeasure(int RowIndex, bool NewItem)
        {
            if (RowIndex > -1)
            {
                DataRow row =
                    ((DataRowView)this.dgvAdjustments.Rows[RowIndex].DataBoundItem).Row;

                DataGridViewComboBoxCell cboUnits =
                    (DataGridViewComboBoxCell)this.dgvAdjustments[this.chUnitID.Index, RowIndex];

                if (row["ItemMasterID"] != DBNull.Value && row["ItemMasterID"].ToString() != string.Empty)
                {

                    int itemMasterID = Convert.ToInt32(row["ItemMasterID"]);

                    DataTable dt = null;

                    DataRow[] drUnits = null;

                    // Fill in the unit table for the selected item master
                    if (this.m_oUnitsOfMeasure.Select("ItemMasterID = '" + itemMasterID.ToString() + "'").Length == 0)
                    {

                        // Units are fetched from the database only the first time an item needs
                        // them.
                        dt = this.m_oDataAccess.GetUnitsOfMeasureForItemMaster(itemMasterID);

                        foreach (DataRow dr in dt.Rows)
                        {
                            object[] oRow = new object[] { dr["UnitID"],
                                                           dr["UnitName"],
                                                           dr["ConversionFactor"],
                                                           dr["ItemMasterID"]};
                            this.m_oUnitsOfMeasure.Rows.Add(oRow);
                        }
                    }

                    cboUnits.DataSource = this.m_bsFilteredUnits;

                    this.m_bsFilteredUnits.Filter = "ItemMasterID = '" + itemMasterID.ToString() + "'";

                    // Unlocks the cell when the item has units; otherwise the filter is cleared
                    // and the cell locked.
                    if (this.m_bsFilteredUnits.DataSource != null &&
                        ((DataView)(this.m_bsFilteredUnits.DataSource)).Count > 0)
                    {
                        cboUnits.ReadOnly = false;
                        DataView dv = this.m_bsFilteredUnits.DataSource as DataView;

                        if (NewItem)
                        {
                            if (dt != null)
                            {
                                // IsStockUoM exists only in the freshly fetched table, so the
                                // stock unit is preselected on the item's first load; later, a
                                // unit is preselected only when the item has exactly one.
                                drUnits = dt.Select("IsStockUoM = 1");
                                if (drUnits.Length != 0)
                                    row["UnitID"] = drUnits[0]["UnitID"];
                            }
                            else if (dv != null && dv.Count == 1)
                            {
                                //If there's only one available Unit Of Measure for the selected item;
                                //we'll preselect that value.
                                row["UnitID"] = dv[0]["UnitID"];
                            }
                        }
                    }
                    else
                    {
                        this.m_bsFilteredUnits.RemoveFilter();
                        cboUnits.ReadOnly = true;
                    }
                }
                else
                {
                    cboUnits.ReadOnly = true;
                }

                // Ends any edit so the preselected value shows in the grid.
                this.dgvAdjustments.EndEdit();
            }
        }

        /// <summary>
        /// Returns the lot or unit cell to the unfiltered source and clears the filter, so the cell
        /// still shows its value and the filtered source is free for the next row.
        /// </summary>
        private void dgvAdjustments_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex == this.chPurchaseLotID.Index)
            {
                DataGridViewComboBoxCell cbo = (DataGridViewComboBoxCell)dgvAdjustments[e.ColumnIndex, e.RowIndex];

                cbo.DataSource = this.m_bsUnfilteredLots;
                this.m_bsFilteredLots.RemoveFilter();
            }

            if (e.ColumnIndex == this.chUnitID.Index)
            {
                DataGridViewComboBoxCell cbo = (DataGridViewComboBoxCell)dgvAdjustments[e.ColumnIndex, e.RowIndex];
                cbo.DataSource = this.m_bsUnfilteredUnits;
                this.m_bsFilteredUnits.RemoveFilter();
            }
        }

        /// <summary>
        /// A row header click switches to edit on keystroke or F2 so selecting a row opens no
        /// editor; any other click restores edit on enter.
        /// </summary>
        private void dgvAdjustments_MouseClick(object sender, MouseEventArgs e)
        {
            if (dgvAdjustments.HitTest(e.X, e.Y).Type == DataGridViewHitTestType.RowHeader)
            {
                dgvAdjustments.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
                dgvAdjustments.EndEdit();
            }
            else
                dgvAdjustments.EditMode = DataGridViewEditMode.EditOnEnter;
        }

        /// <summary>
        /// Points lot cells of lot-controlled rows and unit cells that hold a value at the
        /// unfiltered sources and clears both filters, so no cell stays on a filter set for another
        /// row; runs only when the lot column is visible.
        /// </summary>
        private void dgvAdjustments_ColumnHeaderMouseClick(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Unbind any extra lot comboBoxes
            if (this.chPurchaseLotID.Visible)
            {
                foreach (DataGridViewRow row in dgvAdjustments.Rows)
                {
                    if (row.Cells["chIsLotControlled"].Value != DBNull.Value && Convert.ToBoolean(row.Cells["chIsLotControlled"].Value))
                    {
                        DataGridViewComboBoxCell cbo = (DataGridViewComboBoxCell)row.Cells["chPurchaseLotID"];
                        cbo.DataSource = m_bsUnfilteredLots;
                    }
                    if (row.Cells["chUnitID"].Value != null && row.Cells["chUnitID"].Value != DBNull.Value)
                    {
                        DataGridViewComboBoxCell cbo = (DataGridViewComboBoxCell)row.Cells["chUnitID"];
                        cbo.DataSource = this.m_bsUnfilteredUnits;
                    }
                }
                this.m_bsFilteredLots.RemoveFilter();
                this.m_bsFilteredUnits.RemoveFilter();
            }
        }

        private void dgvAdjustments_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
        }

        /// <summary>
        /// Grid that handles Enter and Tab itself so the row-ending column moves to the next row,
        /// appending a row at the end.
        /// </summary>
        private class MultipleAdjustmentDataGridView : DataGridView
        {
            FormMultipleAdjustment m_oParentForm;

            /// <summary>
            /// Must be called before any key handling, since ProcessCmdKey reads the parent form's
            /// columns.
            /// </summary>
            internal void Initialize(FormMultipleAdjustment ParentForm)
            {
                this.m_oParentForm = ParentForm;
            }

            protected override bool ProcessCmdKey(ref Message msg, Keys keyData)
            {
                bool processed = false;

                if (keyData == Keys.Return || keyData == Keys.Tab)
                {
                    if (CurrentCell != null)
                    {
                        if (CurrentCell.ColumnIndex == this.m_oParentForm.chAdjustmentType.Index)
                        {
                            if (CurrentCell.Value.ToString() == QuantityAdjustmentDirection.Add.ToString())
                            {
                                CurrentRow.DefaultCellStyle.BackColor = Color.Red;
                                CurrentRow.DefaultCellStyle.ForeColor = Color.White;
                            }
                            else if (CurrentCell.Value.ToString() == QuantityAdjustmentDirection.Subtract.ToString())
                            {
                                CurrentRow.DefaultCellStyle.BackColor = Color.White;
                                CurrentRow.DefaultCellStyle.ForeColor = Color.Black;
                            }
                        }

                        // The row-ending column matches SetupGrid's fill choice: sub location,
                        // else lot, else current quantity.
                        int TabToColumnIndex;
                        // The last column in the data row is always the one they tab
                        // from to go to the next row
                        if (this.m_oParentForm.chSubLocation.Visible)
                            TabToColumnIndex = this.m_oParentForm.chSubLocation.Index;
                        else if (this.m_oParentForm.chPurchaseLotID.Visible)
                            TabToColumnIndex = this.m_oParentForm.chPurchaseLotID.Index;
                        else
                            TabToColumnIndex = this.m_oParentForm.chCurQtyOnHand.Index;

                        // From that column the key moves to the first cell of the next row; on the
                        // last row AddNewRow first appends to the bound table so index curRow + 1
                        // exists, e.g. on row 1 of two rows, row 2 is added and selected.
                        if (CurrentCell.ColumnIndex == TabToColumnIndex)
                        {
                            int curRow = CurrentRow.Index;
                            if (curRow == Rows.Count - 1)
                            {
                                this.m_oParentForm.AddNewRow();
                            }
                            CurrentCell = Rows[curRow + 1].Cells[0];
                            processed = true;
                        }
                    }
                }

                if (!processed)
                {
                    // Any other key, or Enter/Tab elsewhere, gets the grid's normal handling.
                    processed = base.ProcessCmdKey(ref msg, keyData);
                }

                return processed;
            }
        }
    }
}
