/*
 * Lets the user decide what happens to work order groups whose loaded quantity differs from their
 * ship quantity when a shipment is completed: mark everything as loaded, remove the unloaded items
 * from the shipment, or move them into another open shipment. The AllowSplitAssemblies setting
 * picks one of two grids. One is a DataGridView bound to a DataTable of partially loaded groups.
 * The other is an iGrid tree of work orders and their assemblies, read from a stored procedure.
 * The back order reason control pushes its reason and comment into rows that are not fully loaded
 * or not checked, and the radio buttons decide which cells can be edited. On Accept, btnOK_Click
 * writes the choice, reasons and comments back into the WorkOrderGroup objects or into assembly
 * lists, runs the credit hold and required-reason checks, and closes with DialogResult.Yes;
 * callers then read the results through the public properties.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.ShippingRevised.Properties;
using ZALDETIA.SchedulerNET;
using System.Data.SqlClient;
using ZALDETIA.User;
using ZALDETIA.Errorhandler;
using TenTec.Windows.iGridLib;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    public class frmShipmentComplete : System.Windows.Forms.Form
    {
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        const string HELP_FILE_NAME = "CalnoVio.chm";
        const string HELP_FILE_TOPIC = @"CalnoVio/Shipping_Module/Complete_Shipment_Form.htm";
        private System.Windows.Forms.PictureBox picInfo;
        private System.Windows.Forms.Label lblSelect;
        private System.Windows.Forms.RadioButton rbtnRemoveFromShipment;
        private System.Windows.Forms.RadioButton rbtnMarkAllAsLoaded;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private WorkOrderGroupList m_WorkOrderGroupList;
        private System.Windows.Forms.ComboBox cbxMove;
        private System.Windows.Forms.RadioButton rbtnMoveToAnotherShipment;
        private BaseDataAccess m_DataAccess;
        private ShipmentList m_ShipmentList;
        /// <summary>
        /// True when the shipment status is PartiallyDelivered. The constructor then disables Mark
        /// All, and PopulateData picks Remove instead of Mark All as its fallback default.
        /// </summary>
        private bool m_bShipmentIsPartiallyDeliverd;
        private int m_ShipmentID;
        /// <summary>
        /// Filled from the user's "ShpCompleteMayMarkAllWO" security privilege in
        /// SetSecuritySetting.
        /// </summary>
        private bool m_bEnableMarkAllWOComplete;
        private SchedulerConfiguration m_oConfig;
        private DataGridView dgvWO;
        private BackOrderReasonControl backOrderReasonControl1;
        /// <summary>
        /// Backing table for dgvWO in non-split mode, with one row per group that has work orders
        /// and is not fully loaded. Its column names are the keys that the reason and comment
        /// propagation, AllRowsHaveBackOrderID and btnOK_Click use. It stays null in split mode.
        /// </summary>
        private DataTable m_DT;
        private Label lblInternalShipmentWarning;
        private DataGridViewComboBoxColumn colBackOrderReason;
        /// <summary>
        /// True only while LoadReasons runs. CommentChanged and ReasonChanged skip writing into
        /// m_DT while it is set.
        /// </summary>
        private bool m_bLoadingReasons;
        /// <summary>
        /// Maps each group ID in the shipment to its QuantityLoaded as read in PopulateData,
        /// including fully loaded groups, so lookups by any group ID find a key. SetColumnsReadOnly
        /// uses it to restore quantities, and btnOK_Click uses it to detect edited quantities. It
        /// is filled only in non-split mode.
        /// </summary>
        private Dictionary<Guid, double> m_alInitalLoadedQty;
        /// <summary>
        /// Maps a work order ID to the number of distinct assembly rows for that work order, built
        /// by GroupAssemblist. AfterCommitEdit compares these counts with the checked-row sums in
        /// m_selectWorkorder to decide when a work order's root row becomes checked.
        /// </summary>
        private Dictionary<int, int> m_groupWorkOrderCount;
        /// <summary>
        /// Set by dgvWO_CellValidating once a Load Qty value is accepted, and cleared by
        /// dgvWO_CellEndEdit after it recomputes which reason cells can be edited.
        /// </summary>
        private bool m_bRefreshReasonCodes;
        /// <summary>
        /// Rebuilt at Accept in non-split mode with the IDs of groups whose QuantityLoaded no
        /// longer equals the value recorded in m_alInitalLoadedQty.
        /// </summary>
        private List<Guid> m_alWorkOrderGroupsWithChangedLoadQty;
        /// <summary>
        /// Reason data kept from LoadReasons. LoadAssemblyShipments fills the iGrid reason
        /// drop-down from its first table, so LoadReasons must run before the assembly grid is
        /// built.
        /// </summary>
        private DataSet dsReasons;
        /// <summary>
        /// Assembly rows read from the stored procedure and de-duplicated. They drive the tree rows
        /// and the per-work-order counts.
        /// </summary>
        List<AssemblySequence> alAssemblies;
        /// <summary>
        /// Filled by CheckItems with the AssemblySequence of each checked assembly row.
        /// </summary>
        ArrayList partAssemblies;
        /// <summary>
        /// Filled by CheckItems with each unchecked assembly row, after its reason and comment are
        /// copied onto it.
        /// </summary>
        List<AssemblySequence> listAssemblyInstancesReasons;
        /// <summary>
        /// Filled by CheckItems with the work order IDs of checked root rows.
        /// </summary>
        private List<int> selectWorkOrederIds;
        private bool m_bIsFinishPlanning;
        /// <summary>
        /// Each entry pairs a work order ID with the number of rows checked in one action on an
        /// assembly row (the row plus its subtree). Sums per work order are compared with
        /// m_groupWorkOrderCount.
        /// </summary>
        List<KeyValuePair<int, int>> m_selectWorkorder = new List<KeyValuePair<int, int>>();
        ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
        /// <summary>
        /// Every work order ID of the groups that are not fully loaded, collected in split mode.
        /// SetUIState treats a non-empty list as a partially loaded shipment.
        /// </summary>
        List<int> sWOrkOrderIDs = new List<int>();
        /// <summary>
        /// Comma-separated list of the positive work order IDs, passed to the stored procedure.
        /// PartiallyLoadedWorkOrderGroupCount returns -1 while it is empty.
        /// </summary>
        string workorderIds = string.Empty;
        private TenTec.Windows.iGridLib.iGrid iGrid1;
        private ToolStrip tsAssembly;
        private ToolStripButton btnExpandAll;
        private ToolStripButton btnCollaspseAll;
        /// <summary>
        /// Despite its name, LoadAssemblyShipments fills this drop-down with back order reasons
        /// (BackOrderReasonID / Reason) plus a blank item -1. It is attached to every reason cell
        /// in the tree.
        /// </summary>
        private iGDropDownList ddlShipments;
        private iGCellStyleDesign iGCellStyleDesign1;
        private iGCellStyleDesign iGCellStyleDesign2;
        private iGCellStyleDesign iGCellStyleDesign3;
        private iGCellStyleDesign iGCellStyleDesign4;
        private Panel paneldgvsource;
        private Panel panel_Container;
        private Button btnUncheckAll;
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Becomes true once the user changes the reason in the control. RadioButtonHasBeenChanged
        /// then reapplies that reason after switching options.
        /// </summary>
        private bool m_bIsReasonChanges = false;
        /// <summary>
        /// Becomes true once the user edits the comment in the control, so
        /// RadioButtonHasBeenChanged can reapply it.
        /// </summary>
        private bool m_bIsCommentChanges = false;
        /// <summary>
        /// When true, the next click on btnUncheckAll checks every row. The button text is kept in
        /// step, showing "Check All" while this is true.
        /// </summary>
        private bool m_bIsCheckAll = false;
        /// <summary>
        /// Result of the last ReasonChanged call. It is false when a Remove or Move option is
        /// active with no reason chosen (ID below zero).
        /// </summary>
        private bool m_bIsReasonChanged = false;
        /// <summary>
        /// Builds the dialog for one shipment. The order matters: reasons are loaded before the
        /// grids use them, the grid for the configured mode is filled, the target shipments are
        /// loaded, and then the internal-shipment layout and partially-delivered overrides are
        /// applied last so they win over the defaults that PopulateData and SetUIState pick.
        /// </summary>
        public frmShipmentComplete(Shipment oShipment, BaseDataAccess DataAccess, ZALDETIA.ApplicationObject.clsApplicationObject AppObject, SchedulerConfiguration Config)
        {
            InitializeComponent();	// required by windows forms designer
            this.hpHelpProvider = new HelpProvider();
            this.HelpButton = true;

            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
            this.m_alInitalLoadedQty = new Dictionary<Guid, double>();
            m_alWorkOrderGroupsWithChangedLoadQty = new List<Guid>();
            // These handlers record that the user touched the reason or comment before reapplying
            // them, which lets a later change of radio button restore the user's choice.
            backOrderReasonControl1.ReasonChanged += new EventHandler(backOrderReasonControl1_ReasonChanged);
            backOrderReasonControl1.CommentChanged += new EventHandler(backOrderReasonControl1_CommentChanged);
            m_bShipmentIsPartiallyDeliverd = oShipment.Status == ShipmentStatus.PartiallyDelivered;
            m_oConfig = Config;
            // Reads the privilege from AppObject.User before the application object is stored in
            // m_oAppObject.
            SetSecuritySetting(AppObject);
            m_oAppObject = AppObject;
            m_DataAccess =  DataAccess;
            m_ShipmentID = oShipment.ID;

			// Must come before GetReasons below and before PopulateData or LoadAssemblyShipments,
			// which read the control's reasons and dsReasons.
			LoadReasons();
			List<BackOrderReason> reasonList =  this.backOrderReasonControl1.GetReasons();
			// A blank entry with ID -1 is placed first in the combo column's list. This gives rows
			// whose BackOrderReasonID is -1 (the value EnableDisableReasonCodes and
			// SetColumnsReadOnly write) a matching item that shows as a space.
			BackOrderReason backOrderReasonBlank = new BackOrderReason();
			backOrderReasonBlank.BackOrderReasonID = -1;
			backOrderReasonBlank.Reason = " ";
            if (reasonList.Count > 0)
            {
                reasonList.Insert(0, backOrderReasonBlank);
            }
            else
                reasonList.Add(backOrderReasonBlank);
			// Binds the designer's combo column to the DataTable's integer BackOrderReasonID
			// column, showing the Reason text for each ID.
			this.colBackOrderReason.DataPropertyName = "BackOrderReasonID";
			this.colBackOrderReason.DataSource = reasonList;
			this.colBackOrderReason.ValueMember = "BackOrderReasonID";
			this.colBackOrderReason.DisplayMember = "Reason";

			// In split mode this text is replaced a few lines below.
			this.rbtnRemoveFromShipment.Text = "Remove the unloaded work orders from this Shipment  \"" + oShipment.ShipmentNumber.ToString() + " - " + oShipment.Name + "\"";
			this.picInfo.Image = System.Drawing.SystemIcons.Information.ToBitmap();
			m_WorkOrderGroupList = oShipment.WorkOrderGroups;
            // Split mode builds the assembly tree in iGrid1 and hides the DataGridView panel.
            // Otherwise the DataGridView is filled and the tree panel is hidden. Both panels sit
            // at the same location.
            if (m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
            {
                rbtnRemoveFromShipment.Text = "Remove unchecked work orders/assemblies from this shipment ";
                rbtnMarkAllAsLoaded.Text = "Mark all work orders/assemblies as loaded";
                rbtnMoveToAnotherShipment.Text = "Move unchecked work orders/assemblies into shipment:";
                this.LoadAssemblyShipments();
                paneldgvsource.Visible = false;
                // Runs after LoadAssemblyShipments because it colours only the rows that already
                // exist.
                AlternatingRowsCellStyle();

                // Starts with every work order's assembly subtree collapsed.
                if (this.iGrid1.Rows != null && this.iGrid1.Rows.Count > 0)
                    iGrid1.Rows.CollapseAll();
            }
            else
            {
                panel_Container.Visible = false;

                // PopulateData also chooses the default radio button and sets the editable
                // columns.
                this.PopulateData(m_WorkOrderGroupList);
                DataGridViewCellStyle odgrvAlternatingRows = new DataGridViewCellStyle();
                odgrvAlternatingRows.BackColor = m_oConfig.AlternateRowColor;
                this.dgvWO.AlternatingRowsDefaultCellStyle = odgrvAlternatingRows;
            }
            // Fills cbxMove with the other open shipments, or disables the Move option if there
            // are none.
            this.LoadData();

            // btnOK_Click uses this with RequireBackOrderReasonForPlannedShipments to decide
            // whether a back order reason is mandatory.
            this.m_bIsFinishPlanning = oShipment.IsFinishPlanning;

            // Add an explanatory line to the text if this is an internal shipment
            if (oShipment.IsInternal)
            {
                this.lblInternalShipmentWarning.Text = "Are you sure Shipment " + oShipment.ShipmentNumber.ToString() + 
                    " has left " + oShipment.ShippingBranchName + " for " + oShipment.ReceivingBranchName + "?";
			    this.lblInternalShipmentWarning.Visible = true;
                this.picInfo.Top += 27;
                this.lblSelect.Top += 27;
                this.rbtnRemoveFromShipment.Top += 27;
                this.rbtnMoveToAnotherShipment.Top += 27;
                this.rbtnMarkAllAsLoaded.Top += 27;
                this.cbxMove.Top += 27;
                this.backOrderReasonControl1.Top += 27;
                this.paneldgvsource.Anchor = AnchorStyles.Top | AnchorStyles.Left;
                this.panel_Container.Anchor = AnchorStyles.Top | AnchorStyles.Left;
                this.btnOK.Anchor = AnchorStyles.Top | AnchorStyles.Left;
                this.btnCancel.Anchor = AnchorStyles.Top | AnchorStyles.Left;
                this.paneldgvsource.Top += 27;
                this.panel_Container.Top += 27;
                this.btnOK.Top += 27;
                this.btnCancel.Top += 27;
                this.Height += 27;
            }
            // Appends the shipment ID to the title.
            this.Text = this.Text + " - " + oShipment.ID.ToString();
            // A partially delivered shipment cannot be marked as fully loaded. This overrides
            // whatever default radio button was chosen earlier.
            if (m_bShipmentIsPartiallyDeliverd)
            {
                rbtnMarkAllAsLoaded.Enabled =  false;
                rbtnRemoveFromShipment.Checked = true;
            }

        }

        /// <summary>
        /// Pushes the control's comment into the rows. In split mode it is forced into every
        /// unchecked iGrid row. Otherwise it goes only into DataTable rows whose Ship Qty differs
        /// from Load Qty: for example a row with Ship 10 and Load 6 gets the comment, while a row
        /// with Ship 5 and Load 5 does not.
        /// </summary>
        private void CommentChanged()
        {
            if (m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
            {
                SetAssemblyBackOrderComments(true);
                return;
            }
            // Change all the rows to the same value
            if (!m_bLoadingReasons)
            {
                // Change all reason codes whose ship qty doesn't equal load qty
                foreach (DataRow dr in m_DT.Rows)
                {
                    if (Convert.ToInt32(dr["Ship Qty"]) != Convert.ToInt32(dr["Load Qty"]))
                        dr["Back Order Comment"] = backOrderReasonControl1.BackOrderComment;

                }
            }
        }

        /// <summary>
        /// Records the user's comment edit before applying it.
        /// </summary>
        void backOrderReasonControl1_CommentChanged(object sender, EventArgs e)
        {
            this.m_bIsCommentChanges = true;
            CommentChanged();
        }

        /// <summary>
        /// Applies the reason selected in the control. With Remove or Move active and an ID below
        /// zero, every tree row is unchecked and btnUncheckAll is disabled. Otherwise the button
        /// becomes "Check All". Row editability is then refreshed. In split mode the reason is
        /// forced into every unchecked row. In non-split mode it goes into rows with Ship Qty
        /// different from Load Qty.
        /// </summary>
        private void ReasonChanged()
        {
            if (!rbtnMarkAllAsLoaded.Checked && backOrderReasonControl1.BackOrderReasonID < 0)
            {
                // In non-split mode iGrid1 has no rows, so this and the other iGrid calls here
                // change nothing there.
                SetAllRowsChecked(false);
                btnUncheckAll.Enabled = false;
                m_bIsReasonChanged = false;
            }
            else
                m_bIsReasonChanged = true;
            EnableDisableRows();
            if (m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
            {
                // Passing true overwrites reasons the user typed into individual unchecked rows.
                SetAssemblyBackOrderReason(backOrderReasonControl1.BackOrderReasonID,true);
            }
            // Change all the rows to the same value
            else if (!m_bLoadingReasons)
            {
                // Change all reason codes whose ship qty doesn't equal load qty
                foreach (DataRow dr in m_DT.Rows)
                {
                    if (Convert.ToInt32(dr["Ship Qty"]) != Convert.ToInt32(dr["Load Qty"]))
                        dr["BackOrderReasonID"] = backOrderReasonControl1.BackOrderReasonID;
                }
            }

            if (m_bIsReasonChanged)
            {
                btnUncheckAll.Enabled = true;
                btnUncheckAll.Text = "Check All";
                this.m_bIsCheckAll = true;
            }
        }

        /// <summary>
        /// Records the user's reason change before applying it.
        /// </summary>
        void backOrderReasonControl1_ReasonChanged(object sender, EventArgs e)
        {
            this.m_bIsReasonChanges = true;
            ReasonChanged();
        }

        /// <summary>
        /// Sets up only the designer controls and the help link. No shipment, data access or
        /// configuration is loaded, so the methods that read those fields have nothing to work
        /// with.
        /// </summary>
        public frmShipmentComplete()
        {
            InitializeComponent();	// required by windows forms designer
            this.hpHelpProvider = new HelpProvider();
            this.HelpButton = true;

            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this,HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp (this,true);

            
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            TenTec.Windows.iGridLib.iGColPattern iGColPattern1 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern2 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern3 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern4 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern5 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern6 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern7 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern8 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern9 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern10 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern11 = new TenTec.Windows.iGridLib.iGColPattern();
            this.iGCellStyleDesign1 = new TenTec.Windows.iGridLib.iGCellStyleDesign();
            this.iGCellStyleDesign2 = new TenTec.Windows.iGridLib.iGCellStyleDesign();
            this.iGCellStyleDesign3 = new TenTec.Windows.iGridLib.iGCellStyleDesign();
            this.ddlShipments = new TenTec.Windows.iGridLib.iGDropDownList();
            this.picInfo = new System.Windows.Forms.PictureBox();
            this.lblSelect = new System.Windows.Forms.Label();
            this.rbtnRemoveFromShipment = new System.Windows.Forms.RadioButton();
            this.rbtnMarkAllAsLoaded = new System.Windows.Forms.RadioButton();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.cbxMove = new System.Windows.Forms.ComboBox();
            this.rbtnMoveToAnotherShipment = new System.Windows.Forms.RadioButton();
            this.dgvWO = new System.Windows.Forms.DataGridView();
            this.colBackOrderReason = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.lblInternalShipmentWarning = new System.Windows.Forms.Label();
            this.panel_Container = new System.Windows.Forms.Panel();
            this.btnUncheckAll = new System.Windows.Forms.Button();
            this.tsAssembly = new System.Windows.Forms.ToolStrip();
            this.btnExpandAll = new System.Windows.Forms.ToolStripButton();
            this.btnCollaspseAll = new System.Windows.Forms.ToolStripButton();
            this.iGrid1 = new TenTec.Windows.iGridLib.iGrid();
            this.iGCellStyleDesign4 = new TenTec.Windows.iGridLib.iGCellStyleDesign();
            this.paneldgvsource = new System.Windows.Forms.Panel();
            this.backOrderReasonControl1 = new ZALDETIA.SchedulerNET.BackOrderReasonControl();
            ((System.ComponentModel.ISupportInitialize)(this.picInfo)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvWO)).BeginInit();
            this.panel_Container.SuspendLayout();
            this.tsAssembly.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iGrid1)).BeginInit();
            this.paneldgvsource.SuspendLayout();
            this.SuspendLayout();
            // 
            // iGCellStyleDesign1
            // 
            this.iGCellStyleDesign1.Type = TenTec.Windows.iGridLib.iGCellType.Check;
            // 
            // iGCellStyleDesign3
            // 
            this.iGCellStyleDesign3.DropDownControl = this.ddlShipments;
            // 
            // picInfo
            // 
            this.picInfo.Location = new System.Drawing.Point(12, 12);
            this.picInfo.Name = "picInfo";
            this.picInfo.Size = new System.Drawing.Size(75, 52);
            this.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.picInfo.TabIndex = 14;
            this.picInfo.TabStop = false;
            // 
            // lblSelect
            // 
            this.lblSelect.AutoSize = true;
            this.lblSelect.Location = new System.Drawing.Point(93, 25);
            this.lblSelect.Name = "lblSelect";
            this.lblSelect.Size = new System.Drawing.Size(174, 13);
            this.lblSelect.TabIndex = 0;
            this.lblSelect.Text = "Select an action below to continue:";
            // 
            // rbtnRemoveFromShipment
            // 
            this.rbtnRemoveFromShipment.Location = new System.Drawing.Point(12, 90);
            this.rbtnRemoveFromShipment.Name = "rbtnMove";
            this.rbtnRemoveFromShipment.Size = new System.Drawing.Size(456, 17);
            this.rbtnRemoveFromShipment.TabIndex = 2;
            this.rbtnRemoveFromShipment.Text = "Remove unloaded work orders from this shipment ";
            this.rbtnRemoveFromShipment.CheckedChanged += new System.EventHandler(this.rbtnMove_CheckedChanged);
            // 
            // rbtnMarkAllAsLoaded
            // 
            this.rbtnMarkAllAsLoaded.Checked = true;
            this.rbtnMarkAllAsLoaded.Location = new System.Drawing.Point(12, 67);
            this.rbtnMarkAllAsLoaded.Name = "rbtnRemove";
            this.rbtnMarkAllAsLoaded.Size = new System.Drawing.Size(456, 17);
            this.rbtnMarkAllAsLoaded.TabIndex = 1;
            this.rbtnMarkAllAsLoaded.TabStop = true;
            this.rbtnMarkAllAsLoaded.Text = "Mark all work orders as loaded";
            this.rbtnMarkAllAsLoaded.CheckedChanged += new System.EventHandler(this.rbtnRemove_CheckedChanged);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(852, 406);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 8;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOK
            // 
            this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnOK.Location = new System.Drawing.Point(776, 406);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 7;
            this.btnOK.Text = "&Accept";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // cbxMove
            // 
            this.cbxMove.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxMove.Enabled = false;
            this.cbxMove.Location = new System.Drawing.Point(367, 109);
            this.cbxMove.Name = "cbxMove";
            this.cbxMove.Size = new System.Drawing.Size(232, 21);
            this.cbxMove.TabIndex = 4;
            // 
            // rbtnMoveToAnotherShipment
            // 
            this.rbtnMoveToAnotherShipment.Location = new System.Drawing.Point(12, 113);
            this.rbtnMoveToAnotherShipment.Name = "rbtnMoveWO";
            this.rbtnMoveToAnotherShipment.Size = new System.Drawing.Size(349, 17);
            this.rbtnMoveToAnotherShipment.TabIndex = 3;
            this.rbtnMoveToAnotherShipment.Text = "Move unloaded work orders into shipment:";
            this.rbtnMoveToAnotherShipment.CheckedChanged += new System.EventHandler(this.rbtnMoveWO_CheckedChanged);
            // 
            // dgvWO
            // 
            this.dgvWO.AllowUserToAddRows = false;
            this.dgvWO.AllowUserToDeleteRows = false;
            this.dgvWO.AllowUserToResizeRows = false;
            this.dgvWO.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.dgvWO.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvWO.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvWO.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colBackOrderReason});
            this.dgvWO.Location = new System.Drawing.Point(0, 0);
            this.dgvWO.Name = "dgvWO";
            this.dgvWO.RowHeadersVisible = false;
            this.dgvWO.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvWO.Size = new System.Drawing.Size(1036, 148);
            this.dgvWO.TabIndex = 6;
            this.dgvWO.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvWO_CellEndEdit);
            this.dgvWO.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvWO_CellValidating);
            this.dgvWO.DataBindingComplete += new System.Windows.Forms.DataGridViewBindingCompleteEventHandler(this.dgvWO_DataBindingComplete);
            // 
            // colBackOrderReason
            // 
            this.colBackOrderReason.DataPropertyName = "BackOrderReasonID";
            this.colBackOrderReason.HeaderText = "Back Order Reason";
            this.colBackOrderReason.Name = "colBackOrderReason";
            this.colBackOrderReason.Width = 120;
            // 
            // lblInternalShipmentWarning
            // 
            this.lblInternalShipmentWarning.AutoSize = true;
            this.lblInternalShipmentWarning.Location = new System.Drawing.Point(12, 9);
            this.lblInternalShipmentWarning.Name = "lblInternalShipmentWarning";
            this.lblInternalShipmentWarning.Size = new System.Drawing.Size(66, 13);
            this.lblInternalShipmentWarning.TabIndex = 15;
            this.lblInternalShipmentWarning.Text = "Are you sure";
            this.lblInternalShipmentWarning.Visible = false;
            // 
            // panel_Container
            // 
            this.panel_Container.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel_Container.Controls.Add(this.btnUncheckAll);
            this.panel_Container.Controls.Add(this.tsAssembly);
            this.panel_Container.Controls.Add(this.iGrid1);
            this.panel_Container.Location = new System.Drawing.Point(12, 240);
            this.panel_Container.Name = "panel_Container";
            this.panel_Container.Size = new System.Drawing.Size(910, 160);
            this.panel_Container.TabIndex = 0;
            // 
            // btnUncheckAll
            // 
            this.btnUncheckAll.Location = new System.Drawing.Point(12, 11);
            this.btnUncheckAll.Name = "btnUncheckAll";
            this.btnUncheckAll.Size = new System.Drawing.Size(88, 23);
            this.btnUncheckAll.TabIndex = 17;
            this.btnUncheckAll.Text = "Uncheck All";
            this.btnUncheckAll.UseVisualStyleBackColor = true;
            this.btnUncheckAll.Click += new System.EventHandler(this.btnUncheckAll_Click);
            // 
            // tsAssembly
            // 
            this.tsAssembly.Dock = System.Windows.Forms.DockStyle.None;
            this.tsAssembly.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnExpandAll,
            this.btnCollaspseAll});
            this.tsAssembly.Location = new System.Drawing.Point(154, 9);
            this.tsAssembly.Name = "tsAssembly";
            this.tsAssembly.Size = new System.Drawing.Size(183, 25);
            this.tsAssembly.TabIndex = 16;
            this.tsAssembly.Text = "toolStrip1";
            // 
            // btnExpandAll
            // 
            this.btnExpandAll.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPExpandTree;
            this.btnExpandAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnExpandAll.Name = "btnExpandAll";
            this.btnExpandAll.Size = new System.Drawing.Size(82, 22);
            this.btnExpandAll.Text = "Expand All";
            this.btnExpandAll.Click += new System.EventHandler(this.btnExpandAll_Click);
            // 
            // btnCollaspseAll
            // 
            this.btnCollaspseAll.Image = global::ZALDETIA.SchedulerNET.ShippingRevised.Properties.Resources.XPCollapseTree;
            this.btnCollaspseAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnCollaspseAll.Name = "btnCollaspseAll";
            this.btnCollaspseAll.Size = new System.Drawing.Size(89, 22);
            this.btnCollaspseAll.Text = "Collapse All";
            this.btnCollaspseAll.Click += new System.EventHandler(this.btnCollaspseAll_Click);
            // 
            // iGrid1
            // 
            this.iGrid1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.iGrid1.AutoResizeCols = true;
            iGColPattern1.CellStyle = this.iGCellStyleDesign1;
            iGColPattern1.Key = "colChecked";
            iGColPattern1.Text = "Loaded";
            iGColPattern1.Width = 68;
            iGColPattern2.Key = "colWorkOrderNumber";
            iGColPattern2.Text = "WO#";
            iGColPattern2.Width = 102;
            iGColPattern3.CellStyle = this.iGCellStyleDesign2;
            iGColPattern3.Key = "colSequenceNumber";
            iGColPattern3.Text = "Assemblies Sequence #";
            iGColPattern3.Width = 113;
            iGColPattern4.Key = "colName";
            iGColPattern4.Text = "Name";
            iGColPattern4.Width = 113;
            iGColPattern5.Key = "colStatus";
            iGColPattern5.Text = "Status";
            iGColPattern5.Width = 113;
            iGColPattern6.CellStyle = this.iGCellStyleDesign3;
            iGColPattern6.Key = "colBackOrderReason";
            iGColPattern6.Text = "Back Order Reason";
            iGColPattern6.Width = 113;
            iGColPattern7.Key = "colBackOrderComment";
            iGColPattern7.Text = "Back Order Comment";
            iGColPattern7.Width = 278;
            iGColPattern8.Key = "colWorkOrderGroupID";
            iGColPattern8.Visible = false;
            iGColPattern9.Key = "colWorkOrderID";
            iGColPattern9.Visible = false;
            iGColPattern10.Key = "colSkippedDeliveryBackOrderReasonID";
            iGColPattern10.Text = "Skipped Delivery Reason";
            iGColPattern10.Width = 180;
            iGColPattern11.Key = "colSkippedDeliveryComment";
            iGColPattern11.Text = "Skipped Delivery Comment";
            iGColPattern11.Width = 180;
            this.iGrid1.Cols.AddRange(new TenTec.Windows.iGridLib.iGColPattern[] {
            iGColPattern1,
            iGColPattern2,
            iGColPattern3,
            iGColPattern4,
            iGColPattern5,
            iGColPattern6,
            iGColPattern7,
            iGColPattern8,
            iGColPattern9,
            iGColPattern10,
            iGColPattern11});
            this.iGrid1.DefaultAutoGroupRow.Height = 20;
            this.iGrid1.DefaultCol.CellStyle = this.iGCellStyleDesign4;
            this.iGrid1.DefaultRow.Height = 20;
            this.iGrid1.DefaultRow.NormalCellHeight = 20;
            this.iGrid1.Header.Height = 20;
            this.iGrid1.Location = new System.Drawing.Point(3, 37);
            this.iGrid1.Name = "iGrid1";
            this.iGrid1.RowMode = true;
            this.iGrid1.SelectionMode = TenTec.Windows.iGridLib.iGSelectionMode.One;
            this.iGrid1.SingleClickEdit = true;
            this.iGrid1.Size = new System.Drawing.Size(904, 120);
            this.iGrid1.StretchComboButton = true;
            this.iGrid1.TabIndex = 7;
            this.iGrid1.TreeCol = this.iGrid1.Cols.FromIndex(2);
            this.iGrid1.TreeLines.Visible = true;
            this.iGrid1.AfterCommitEdit += new TenTec.Windows.iGridLib.iGAfterCommitEditEventHandler(this.iGrid1_AfterCommitEdit);
            // 
            // iGCellStyleDesign4
            // 
            this.iGCellStyleDesign4.Type = TenTec.Windows.iGridLib.iGCellType.Check;
            // 
            // paneldgvsource
            // 
            this.paneldgvsource.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.paneldgvsource.Controls.Add(this.dgvWO);
            this.paneldgvsource.Location = new System.Drawing.Point(12, 240);
            this.paneldgvsource.Name = "paneldgvsource";
            this.paneldgvsource.Size = new System.Drawing.Size(910, 160);
            this.paneldgvsource.TabIndex = 16;
            // 
            // backOrderReasonControl1
            // 
            this.backOrderReasonControl1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right)));
            this.backOrderReasonControl1.Location = new System.Drawing.Point(4, 140);
            this.backOrderReasonControl1.Name = "backOrderReasonControl1";
            this.backOrderReasonControl1.Size = new System.Drawing.Size(915, 93);
            this.backOrderReasonControl1.TabIndex = 5;
            // 
            // frmShipmentComplete
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(934, 437);
            this.Controls.Add(this.panel_Container);
            this.Controls.Add(this.lblInternalShipmentWarning);
            this.Controls.Add(this.backOrderReasonControl1);
            this.Controls.Add(this.paneldgvsource);
            this.Controls.Add(this.cbxMove);
            this.Controls.Add(this.rbtnMoveToAnotherShipment);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.picInfo);
            this.Controls.Add(this.lblSelect);
            this.Controls.Add(this.rbtnRemoveFromShipment);
            this.Controls.Add(this.rbtnMarkAllAsLoaded);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(950, 475);
            this.Name = "frmShipmentComplete";
            this.ShowIcon = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Complete Shipment ";
            ((System.ComponentModel.ISupportInitialize)(this.picInfo)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvWO)).EndInit();
            this.panel_Container.ResumeLayout(false);
            this.panel_Container.PerformLayout();
            this.tsAssembly.ResumeLayout(false);
            this.tsAssembly.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iGrid1)).EndInit();
            this.paneldgvsource.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion


        /// <summary>
        /// Stores whether the current user holds the "ShpCompleteMayMarkAllWO" privilege.
        /// </summary>
        private void SetSecuritySetting(ZALDETIA.ApplicationObject.clsApplicationObject AppObject)
        {
            m_bEnableMarkAllWOComplete = BaseDataAccess.GetUserSecurity(AppObject.User, "ShpCompleteMayMarkAllWO");            
        }

        /// <summary>
        /// Returns -1 when nothing was loaded. In split mode, when no positive work order ID was
        /// collected, the result is -1; otherwise it is the number of all groups in the shipment.
        /// In non-split mode it is -1 before PopulateData runs, and otherwise the number of table
        /// rows, which counts only the groups that are not fully loaded. For example, 4 groups with
        /// 1 partial give 4 in split mode but 1 in non-split mode.
        /// </summary>
        public int PartiallyLoadedWorkOrderGroupCount
        {
            get
            {
                if (m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
                {
                    if (string.IsNullOrEmpty(workorderIds))
                        return -1;
                    return this.m_WorkOrderGroupList.Count;
                }
                if (this.m_DT == null)
                    return -1;
                else
                    return m_DT.Rows.Count;
            }
        }

        /// <summary>
        /// Original loaded quantity per group. It is filled only in non-split mode.
        /// </summary>
        public Dictionary<Guid, double> WorkOrderGroupOriginalLoadQty
        {
            get { return m_alInitalLoadedQty; }
        }

        /// <summary>
        /// Meaningful after Accept with Remove or Move in non-split mode.
        /// </summary>
        public List<Guid> WorkOrderGroupsWithChangedLoadQty
        {
            get { return m_alWorkOrderGroupsWithChangedLoadQty; }
        }

        /// <summary>
        /// Starts as the shipment being completed. btnOK_Click replaces it with the selected target
        /// when Move is chosen and a target is selected.
        /// </summary>
        public int ShipmentID
        {
            get { return m_ShipmentID; }
            set { m_ShipmentID = value; }
        }

        /// <summary>
        /// Set by btnOK_Click from the checked radio button.
        /// </summary>
        public CompleteShipmentSelection CompleteShipmentSelection { get; private set; }

        /// <summary>
        /// Null until CheckItems runs at Accept, in split mode with Remove or Move.
        /// </summary>
        public List<AssemblySequence> olistAssemblysequenceReasons
        {
            get
            {
                return this.listAssemblyInstancesReasons;
            }
        }
        /// <summary>
        /// Set by GetAssemblyInformation. It stays null when split mode is off or the stored
        /// procedure call failed.
        /// </summary>
        public List<AssemblySequence> olistAssemblySequence
        {
            get
            {
                return this.alAssemblies;
            }
        }

        /// <summary>
        /// Null until CheckItems runs.
        /// </summary>
        public ArrayList oPartAssemblySequence
        {
            get
            {
                return this.partAssemblies;
            }
        }

        /// <summary>
        /// Work order IDs collected by LoadAssemblyShipments, including any that are zero or
        /// negative.
        /// </summary>
        public List<int> WorkOrderIds
        {
            get
            {
                return this.sWOrkOrderIDs;
            }
        }

        /// <summary>
        /// Null until CheckItems runs.
        /// </summary>
        public List<int> oCheckWorkOrderIds
        {
            get
            {
                return this.selectWorkOrederIds;
            }
        }
        #region PopulateData
        /// <summary>
        /// Builds m_DT from scratch and binds it to dgvWO. Only Load Qty and BackOrderReasonID are
        /// typed as integers; the other columns hold text, which is why the quantity comparisons
        /// elsewhere go through Convert.ToInt32. After binding it picks the default option or, with
        /// no rows, shrinks the dialog to a plain confirmation.
        /// </summary>
        private void PopulateData(WorkOrderGroupList oWorkOrderGroupList)
        {

            #region Populate Datatable

            m_DT = new DataTable();

            DataColumn WOGColumn = new DataColumn(); // don't delete this column! It is used when saving!
            WOGColumn.Caption = "";
            WOGColumn.ColumnName = "WorkOrderGroupID";
            m_DT.Columns.Add(WOGColumn);

            WOGColumn = new DataColumn();
            WOGColumn.Caption = "Order #";
            WOGColumn.ColumnName = "Order #";
            m_DT.Columns.Add(WOGColumn);

            WOGColumn = new DataColumn();
            WOGColumn.Caption = "WO #";
            WOGColumn.ColumnName = "WO #";
            m_DT.Columns.Add(WOGColumn);

            WOGColumn = new DataColumn();
            WOGColumn.Caption = "Customer";
            WOGColumn.ColumnName = "Customer";
            m_DT.Columns.Add(WOGColumn);

            WOGColumn = new DataColumn();
            WOGColumn.Caption = "PO #";
            WOGColumn.ColumnName = "PO #";
            m_DT.Columns.Add(WOGColumn);

            WOGColumn = new DataColumn();
            WOGColumn.Caption = "Ship Qty";
            WOGColumn.ColumnName = "Ship Qty";
            m_DT.Columns.Add(WOGColumn);

            WOGColumn = new DataColumn();
            WOGColumn.Caption = "Load Qty";
            WOGColumn.ColumnName = "Load Qty";
            WOGColumn.DataType = typeof(Int32);
            m_DT.Columns.Add(WOGColumn);

            WOGColumn = new DataColumn();
            WOGColumn.Caption = "Back Order Reason";
            WOGColumn.ColumnName = "BackOrderReasonID";
            WOGColumn.DataType = typeof(Int32);
            m_DT.Columns.Add(WOGColumn);


            WOGColumn = new DataColumn();
            WOGColumn.Caption = "Back Order Comment";
            WOGColumn.ColumnName = "Back Order Comment";
            m_DT.Columns.Add(WOGColumn);

            WOGColumn = new DataColumn();
            WOGColumn.Caption = "Skip Delivery Back Order Reason ID";
            WOGColumn.ColumnName = "Skipped Delivery Back Order Reason";
            m_DT.Columns.Add(WOGColumn);

            WOGColumn = new DataColumn();
            WOGColumn.Caption = "Skip Delivery Comment";
            WOGColumn.ColumnName = "Skipped Delivery Comment";
            m_DT.Columns.Add(WOGColumn);

            WOGColumn.Dispose();
            WOGColumn = null;

            #endregion Populate Datatable

            #region Populate Rows

            // The table is new, so this clears nothing; rows are then added one per qualifying
            // group.
            m_DT.Clear();

            for (int i = 0; i < oWorkOrderGroupList.Count; i++)
            {
                WorkOrderGroup oWOG = oWorkOrderGroupList[i];
                // Every group is recorded here, including those that get no row. A duplicate group
                // ID in the list would make Dictionary.Add throw.
                this.m_alInitalLoadedQty.Add(oWOG.ID, oWOG.QuantityLoaded);
                //find all work orders that haven't been fully loaded.
                // If you want to process all work order groups, regardless of load quantities, change it here
                if (oWOG.WorkOrders.Count > 0 && oWOG.QuantityLoaded != oWOG.Quantity)
                {
                    // The group is shown through its first work order.
                    WorkOrder oWo = oWOG.WorkOrders[0];

                    DataRow NewRow = m_DT.NewRow();

                    string[] sSplit = oWo.WorkOrderNumber.Split(' ');
                    // Keeps only the text before the first space of the trimmed number, so " 1234
                    // B" becomes "1234". btnOK_Click repeats the same cut to match rows back to
                    // groups.
                    string sWONumber = oWo.WorkOrderNumber.Trim();
                    int iLoc = sWONumber.IndexOf(" ");
                    if (iLoc > 0)
                    {
                        sWONumber = sWONumber.Substring(0, iLoc);
                        sWONumber = sWONumber.Trim();
                    }
                    NewRow["WorkOrderGroupID"] = oWOG.ID;
                    NewRow["Order #"] = oWo.QuoteNumber;
                    NewRow["WO #"] = sWONumber;
                    NewRow["Customer"] = oWo.BillName;
                    NewRow["PO #"] = oWo.PONumber;
                    NewRow["Ship Qty"] = oWOG.Quantity;
                    NewRow["Load Qty"] = oWOG.QuantityLoaded;
                    NewRow["BackOrderReasonID"] = oWOG.BackOrderReasonID;
                    NewRow["Back Order Comment"] = oWOG.BackOrderComment;

                    // Turns the skipped-delivery reason ID into its text using the control's
                    // reason list. An ID with no match shows "NOT FOUND".
                    BackOrderReason originalReason = backOrderReasonControl1.GetReasons().FirstOrDefault(x => x.BackOrderReasonID == oWOG.SkippedDeliveryBackOrderReasonID);
                    if (originalReason != null)
                        NewRow["Skipped Delivery Back Order Reason"] = originalReason.Reason;
                    else
                        NewRow["Skipped Delivery Back Order Reason"] = "NOT FOUND";//shouldn't happen

                    NewRow["Skipped Delivery Comment"] = oWOG.SkippedDeliveryComment;

                    m_DT.Rows.Add(NewRow);
                    NewRow = null;
                }
            }

            #endregion Populate Rows

            //dataGridView control
            this.dgvWO.DataSource = m_DT;
            // Column widths can only be set after binding, because the grid creates these columns
            // from the DataTable.
            dgvWO.Columns["Back Order Comment"].Width = 120;
            // SetUIState already picks a default option from configuration. The block below
            // repeats the choice with the extra partially-delivered rule.
            SetUIState();
            #region #15406 New fixes
            // No partially loaded groups: the options and grid are hidden and the form becomes a
            // small confirmation box.
            if (m_DT.Rows.Count == 0)
            {
                this.rbtnMarkAllAsLoaded.Visible = false;
                this.rbtnRemoveFromShipment.Visible = false;
                this.dgvWO.Visible = false;
                this.rbtnMoveToAnotherShipment.Visible = false;
                this.cbxMove.Visible = false;
                this.lblSelect.Text = "All work orders will be marked as loaded";
                this.ClientSize = new Size(390, 125);
            }
            else
            {
                // DefaultRadioButtonCompleteShipment selects Remove when it is 2 and Move when it
                // is 3. Any other value selects Mark All, or Remove for a partially delivered
                // shipment.
                if (m_oConfig.DefaultRadioButtonCompleteShipment == 2)
                {
                    rbtnRemoveFromShipment.Checked = true;
                }
                else if (m_oConfig.DefaultRadioButtonCompleteShipment == 3)
                {
                    rbtnMoveToAnotherShipment.Checked = true;
                }
                else
                {
                    if (!m_bShipmentIsPartiallyDeliverd)
                    {
                        rbtnMarkAllAsLoaded.Checked = true;
                    }
                    else
                    {
                        rbtnRemoveFromShipment.Checked = true;
                    }
                }

                // Called directly because CheckedChanged fires only when the state actually
                // changes, and the chosen button may already be checked.
                RadioButtonHasBeenChanged();

                EnableDisableReasonCodes();
            }
            #endregion #15406


        }

        #endregion
        #region frmShipmentCompleteEvent
        #region btnCancel_Click
        /// <summary>
        /// Cancel closes the dialog without changing any group.
        /// </summary>
        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
        }
        #endregion btnCancel_Click

        #region btnOK_Click
        /// <summary>
        /// Validates the user's choice and records it, then closes with DialogResult.Yes. Each
        /// early return leaves the dialog open with no result set. Mark All is first checked
        /// against client credit holds. Remove and Move copy the reasons and comments from the grid
        /// into the groups or the assembly lists, and then the back order reason requirement is
        /// enforced.
        /// </summary>
        private void btnOK_Click(object sender, System.EventArgs e)
        {

            if (this.rbtnMarkAllAsLoaded.Checked)
            {
                CompleteShipmentSelection = CompleteShipmentSelection.LoadAll;
                #region #60061- Issue fix
                List<string> lstOnCreditHoldWO = new List<string>();
                // The credit hold check runs only when PreventLoadForCreditHold is on and there
                // are groups to inspect.
                if (m_oConfig.PreventLoadForCreditHold &&
                    (this.m_WorkOrderGroupList != null && this.m_WorkOrderGroupList.Count > 0))
                {
                    // Caches the credit hold state per client, so each client is looked up once.
                    // For example, three groups of one client on hold cost one query and list all
                    // three work order numbers.
                    Dictionary<Guid, bool> dicClients = new Dictionary<Guid, bool>();
                    foreach (WorkOrderGroup wOG in m_WorkOrderGroupList)
                    {

                        // Groups with no work orders are not checked.
                        if (wOG.WorkOrders.Count > 0)
                        {
                            bool bSkip = false;

                            if (!dicClients.ContainsKey(wOG.ClientID))
                            {

                                bool bCreditHold = m_DataAccess.GetClientCreditHold(wOG.ClientID);
                                dicClients.Add(wOG.ClientID, bCreditHold);
                                if (bCreditHold)
                                    bSkip = true;
                            }
                            else if (dicClients[wOG.ClientID])
                                bSkip = true;

                            if (bSkip)
                            {
                                // Lists the same shortened work order number as the grid shows,
                                // with the text after the first space dropped.
                                WorkOrder wOrder = wOG.WorkOrders[0];
                                string[] sSplit = wOrder.WorkOrderNumber.Split(' ');
                                string sWONumber = wOrder.WorkOrderNumber.Trim();
                                int iLoc = sWONumber.IndexOf(" ");
                                if (iLoc > 0)
                                {
                                    sWONumber = sWONumber.Substring(0, iLoc);
                                    sWONumber = sWONumber.Trim();
                                }
                                lstOnCreditHoldWO.Add(sWONumber);

                            }
                        }

                    }
                    if (lstOnCreditHoldWO.Count > 0)
                    {
                        ZALDETIABox.Show("The following orders are on credit hold:" + Environment.NewLine + string.Join(",", lstOnCreditHoldWO.ToArray()) + Environment.NewLine +
                            "please remove them and try again. If issues continue please contact finance.", "Warning", MessageBoxButtons.OK);
                        // The dialog stays open so the user can remove the listed orders or choose
                        // another option.
                        return;
                    }

                }
                #endregion

            }
            else if (this.rbtnRemoveFromShipment.Checked)
            {
                CompleteShipmentSelection = CompleteShipmentSelection.RemoveFromShipment;
            }
            else if (this.rbtnMoveToAnotherShipment.Checked)
            {
                CompleteShipmentSelection = CompleteShipmentSelection.MoveToShipment;
                // With no target selected, ShipmentID stays at the current shipment. LoadData
                // disables the Move option when there are no targets.
                if (this.cbxMove.SelectedIndex != -1)
                {
                    Int32 iNewShipmentID = Convert.ToInt32(this.cbxMove.SelectedValue);
                    this.ShipmentID = iNewShipmentID;
                }
            }


            // Only Remove and Move carry back order data back to the groups.
            if (rbtnRemoveFromShipment.Checked || rbtnMoveToAnotherShipment.Checked)
            {
                if (m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
                {
                    // In split mode the tree rows are turned into the assembly and work order
                    // lists that the public properties expose.
                    CheckItems();
                }
                else
                {
                    // For each table row, finds the group with the same ID and, if its shortened
                    // work order number matches the row's "WO #", copies the row's reason and
                    // comment onto the group. DBNull values leave the group's values unchanged.
                    foreach (DataRow dr in m_DT.Rows)
                    {
                        for (int i = 0; i < m_WorkOrderGroupList.Count; i++)
                        {
                            foreach (WorkOrderGroup oWOG in m_WorkOrderGroupList)
                            {
                                if (dr["WorkOrderGroupID"].ToString() == oWOG.ID.ToString())
                                {
                                    //find all work orders that haven't been fully loaded.
                                    if (oWOG.WorkOrders.Count > 0 && oWOG.QuantityLoaded != oWOG.Quantity)
                                    {
                                        WorkOrder oWo = oWOG.WorkOrders[0];
                                        string[] sSplit = oWo.WorkOrderNumber.Split(' ');
                                        string sWONumber = oWo.WorkOrderNumber.Trim();
                                        int iLoc = sWONumber.IndexOf(" ");
                                        if (iLoc > 0)
                                        {
                                            sWONumber = sWONumber.Substring(0, iLoc);
                                            sWONumber = sWONumber.Trim();
                                        }

                                        if (sWONumber == Convert.ToString(dr["WO #"]))
                                        {
                                            if (dr["BackOrderReasonID"] != DBNull.Value)
                                                oWOG.BackOrderReasonID = (Int32)dr["BackOrderReasonID"];
                                            if (dr["Back Order Comment"] != DBNull.Value)
                                                oWOG.BackOrderComment = (string)dr["Back Order Comment"];
                                            break;
                                        }

                                    }
                                    break;
                                }
                            }
                        }
                    }

                    // Rebuilt on each Accept. It lists the groups whose QuantityLoaded was changed
                    // through the Load Qty column: for example, one recorded as 4 and edited to 7
                    // is added.
                    m_alWorkOrderGroupsWithChangedLoadQty.Clear();

                    foreach (WorkOrderGroup oWOG in m_WorkOrderGroupList)
                    {
                        if (m_alInitalLoadedQty[oWOG.ID] != oWOG.QuantityLoaded)
                            m_alWorkOrderGroupsWithChangedLoadQty.Add(oWOG.ID);
                    }
                }
            }


            #region #13444: cannot mark WO even with MPBackOrderReasonNotRequired security privilege (also fixes #9757)
            // Determines whether there is a check on the option MPBackReasonNotRequired for this user.
            Boolean bIsNotRequired = ZALDETIA.User.UserSecurityParser.ValidateSecurity(this.m_oAppObject.User.SecurityXML, "MPBackOrderReasonNotRequired");

            // A reason is required for Remove or Move when RequireBackOrderReason is on, or when
            // the shipment is finish-planned and RequireBackOrderReasonForPlannedShipments is on.
            // Users holding the override privilege skip the check. Otherwise both the control and
            // every affected row need a reason.
            if (rbtnRemoveFromShipment.Checked || rbtnMoveToAnotherShipment.Checked)
            {
                if (m_oConfig.RequireBackOrderReason ||
                    (this.m_bIsFinishPlanning &&m_oConfig.RequireBackOrderReasonForPlannedShipments))
                {
                    if (bIsNotRequired == false)  // There is no check for the option that grant overriding of back order reason, current user cannot override reason.
                    {
                        // A control ID of 0 or less counts as no reason, even if every row has one
                        // set.
                        if (backOrderReasonControl1.BackOrderReasonID <= 0 || !AllRowsHaveBackOrderID())
                        {
                            MessageBox.Show("A reason is required when back ordering these work orders / assemblies.", 
                                "Back Order", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            return;
                        }
                    }
                }
            }
            #endregion

            // Closes the modal dialog. The caller reads CompleteShipmentSelection, ShipmentID and
            // the list properties.
            this.DialogResult = DialogResult.Yes;

        }
        #endregion btnOK_Click
        #endregion frmShipmentCompleteEvent


        #region EnableDisableReasonCodes
        /// <summary>
        /// Sets per-row editability of the reason and comment cells in dgvWO. Fully loaded rows
        /// (Ship Qty equals Load Qty) are reset to reason -1 with an empty comment and locked.
        /// Other rows are unlocked unless Mark All is selected. The control is disabled when every
        /// row is fully loaded, which includes the case of a grid with no rows, such as split mode.
        /// </summary>
        private void EnableDisableReasonCodes()
        {
            // Enable / Disable if it's a splitted shipment
            bool bAllRowsFinished = true;

            foreach (DataGridViewRow oRow in dgvWO.Rows)
            {
                if (Convert.ToInt32(oRow.Cells["Ship Qty"].Value) == Convert.ToInt32(oRow.Cells["Load Qty"].Value))
                {// If the row is not a changed one, set Back Order reason to None, no editing.
                    // colBackOrderReason is bound to BackOrderReasonID, so -1 selects the blank
                    // item added in the constructor.
                    oRow.Cells[this.colBackOrderReason.Name].Value = -1;
                    oRow.Cells["Back Order Comment"].Value = string.Empty;
                    oRow.Cells[this.colBackOrderReason.Name].ReadOnly = true;
                    oRow.Cells["Back Order Comment"].ReadOnly = true;
                }
                else
                {
                    bAllRowsFinished = false;
                    // With Mark All selected, partial rows keep whatever ReadOnly state
                    // SetColumnsReadOnly gave them.
                    if (this.rbtnMarkAllAsLoaded.Checked == false)
                    {
                        // If there is a partial shipment, enable back order reason
                        oRow.Cells[this.colBackOrderReason.Name].ReadOnly = false;
                        oRow.Cells["Back Order Comment"].ReadOnly = false;
                    }
                }
            }
            // If every row is finished (100 hundred percent) then the radio button mark all WO complete is selected and no editing is possible.
            if (bAllRowsFinished)
            {
                this.backOrderReasonControl1.Enable = false;
            }
            else
            {
                // If mark all work orders as loaded is selected, no editing possible with back order reason.
                this.backOrderReasonControl1.Enable = (this.rbtnMarkAllAsLoaded.Checked == false);
            }
        }
        #endregion EnableDisableReasonCodes

        #region AllRowsHaveBackOrderID
        /// <summary>
        /// Checks that each row needing a reason has one. In split mode that means every unchecked
        /// tree row must have a non-empty reason cell. Otherwise every table row whose Ship Qty
        /// differs from Load Qty must have a BackOrderReasonID other than -1. The split flag is
        /// read from m_oConfig here, while the rest of the form reads
        /// m_DataAccess.SchedulerConfiguration.
        /// </summary>
        private Boolean AllRowsHaveBackOrderID()
        {
            Boolean bAllFilled = true;
            if (m_oConfig.AllowSplitAssemblies)
            {
                foreach (TenTec.Windows.iGridLib.iGRow row in iGrid1.Rows)
                {
                    // Reads the checkbox value as bool, so each tree row needs its colChecked cell
                    // set. PopulateAssembliesShip sets it on every row it adds.
                    if (!((bool)(row.Cells["colChecked"].Value)))
                    {
                        if ((row.Cells["colBackOrderReason"].Value == null) || (row.Cells["colBackOrderReason"].Value.ToString() == string.Empty))
                        {
                            bAllFilled = false;
                            break;
                        }
                    }
                }
            }
            else
            {
                foreach (DataRow dr in m_DT.Rows)
                {

                    if (Convert.ToInt32(dr["Ship Qty"]) != Convert.ToInt32(dr["Load Qty"]) &&
                        (Int32)dr["BackOrderReasonID"] == -1)
                    {
                        bAllFilled = false;
                        break;
                    }
                }
            }

            return bAllFilled;
        }
        #endregion AllRowNaveBackOrderID	

        #region Radio buttons
        /// <summary>
        /// Each radio button change is routed to the same handler. When the user switches options,
        /// both the old and the new button raise CheckedChanged, so the shared handler can run
        /// twice.
        /// </summary>
        private void rbtnRemove_CheckedChanged(object sender, System.EventArgs e)
        {
            RadioButtonHasBeenChanged();
        }

        private void rbtnMove_CheckedChanged(object sender, System.EventArgs e)
        {
            RadioButtonHasBeenChanged();
        }

        private void rbtnMoveWO_CheckedChanged(object sender, System.EventArgs e)
        {
            RadioButtonHasBeenChanged();
        }

        /// <summary>
        /// Applies the currently selected option to the grids. Mark All checks every tree row
        /// (clearing their reasons), and then either restores and locks the DataTable or locks the
        /// tree. Remove and Move uncheck every tree row, open the editable columns, and then
        /// reapply any reason or comment the user already chose, so switching options does not lose
        /// them.
        /// </summary>
        private void RadioButtonHasBeenChanged()
        {
            this.cbxMove.Enabled = this.rbtnMoveToAnotherShipment.Checked;
            this.backOrderReasonControl1.Enable = !this.rbtnMarkAllAsLoaded.Checked;
            // Stays disabled until ReasonChanged or an edit in the tree enables it again.
            btnUncheckAll.Enabled = false;
            if (this.rbtnMarkAllAsLoaded.Checked)
            {
                SetAllRowsChecked(true);
                if (!m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
                    SetColumnsReadOnly(true);
                else
                    EnableDisableRows();
                return;
            }

            SetAllRowsChecked(false);
            if (!m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
                SetColumnsReadOnly(false);
            else
                EnableDisableRows();

            // Reapply the reason and comment already chosen by the user
            if (m_bIsReasonChanges)
                ReasonChanged();
            if (m_bIsCommentChanges)
                CommentChanged();
        }

        /// <summary>
        /// With allColumns true (Mark All), every group's QuantityLoaded and its row's Load Qty are
        /// restored from m_alInitalLoadedQty, reasons reset to -1 and comments cleared, and every
        /// column is locked. For example, a row with Ship 10 loaded at 6 and edited to 8 goes back
        /// to 6. With false, only the reason, comment and Load Qty columns can be edited.
        /// EnableDisableReasonCodes then locks the reason cells of fully loaded rows.
        /// </summary>
        private void SetColumnsReadOnly(bool allColumns)
        {
            if (allColumns)
            {
                dgvWO.SelectionMode = DataGridViewSelectionMode.FullRowSelect;

                // Restore the original load quantities
                foreach (DataRow dr in m_DT.Rows)
                {
                    for (int i = 0; i < m_WorkOrderGroupList.Count; i++)
                    {
                        WorkOrderGroup oWOG = m_WorkOrderGroupList[i];
                        // A group ID that fails to parse becomes Guid.Empty, so no group matches
                        // it and the row is left as it is.
                        if (oWOG.ID == GuidParse(dr["WorkOrderGroupID"].ToString()))
                        {
                            oWOG.QuantityLoaded = m_alInitalLoadedQty[oWOG.ID];
                            dr["Load Qty"] = m_alInitalLoadedQty[oWOG.ID];
                            break;
                        }
                    }
                }

                foreach (DataRow dr in m_DT.Rows)
                {
                    dr["BackOrderReasonID"] = -1;
                    dr["Back Order Comment"] = string.Empty;
                }
            }
            else
            {
                dgvWO.SelectionMode = DataGridViewSelectionMode.CellSelect;
            }

            foreach (DataGridViewColumn oColumn in dgvWO.Columns)
            {
                if (allColumns)
                {
                    oColumn.ReadOnly = true;
                }
                else
                {
                    string sPropertyName = oColumn.DataPropertyName;
                    if (sPropertyName == "BackOrderReasonID" || sPropertyName == "Back Order Comment" || sPropertyName == "Load Qty")
                        oColumn.ReadOnly = false;
                    else
                        oColumn.ReadOnly = true;
                }
            }

            EnableDisableReasonCodes();
        }
        #endregion Radio buttons

        #region GuidParse
        /// <summary>
        /// Returns Guid.Empty instead of throwing when the text is not a valid GUID.
        /// </summary>
        private Guid GuidParse(string s)
        {
            Guid gResult = Guid.Empty;
            try
            {
                gResult = new Guid(s);
            }
            catch
            {
            }
            return gResult;
        }
        #endregion GuidParse

        #region LoadData
        /// <summary>
        /// Loads the shipments in status New, Planned or Scheduled as possible Move targets,
        /// skipping the shipment being completed. The ID column is untyped, so btnOK_Click converts
        /// SelectedValue with Convert.ToInt32. The first target is preselected. With no targets the
        /// Move option and its combo are disabled.
        /// </summary>
        private void LoadData()
        {
            ShipmentStatus[] aStatus = new ShipmentStatus[3];
            aStatus[0] = ShipmentStatus.New;
            aStatus[1] = ShipmentStatus.Planned;
            aStatus[2] = ShipmentStatus.Scheduled;
            m_ShipmentList = m_DataAccess.GetShipments(aStatus);

            DataTable dtShipments = new DataTable();
            DataColumn oColumn = new DataColumn();
            oColumn.Caption = "ID";
            oColumn.ColumnName = "ID";
            dtShipments.Columns.Add(oColumn);

            oColumn = new DataColumn();
            oColumn.Caption = "Description";
            oColumn.ColumnName = "Description";
            dtShipments.Columns.Add(oColumn);

            oColumn.Dispose();
            oColumn = null;

            foreach (Shipment oShipment in m_ShipmentList)
            {
                // The current shipment can't be a target
                if (oShipment.ID != m_ShipmentID)
                {
                    DataRow NewRow = dtShipments.NewRow();
                    NewRow["Description"] = oShipment.ShipmentNumber.ToString() + " - " + oShipment.Name;
                    NewRow["ID"] = oShipment.ID;
                    dtShipments.Rows.Add(NewRow);
                    NewRow = null;
                }
            }

            cbxMove.BeginUpdate();
            cbxMove.ValueMember = "ID";
            cbxMove.DisplayMember = "Description";
            cbxMove.DataSource = dtShipments;
            cbxMove.EndUpdate();

            if (cbxMove.Items.Count > 0)
            {
                cbxMove.SelectedIndex = 0;
            }
            else
            {
                rbtnMoveToAnotherShipment.Enabled = false;
                cbxMove.Enabled = false;
            }
        }
        #endregion LoadData

        #region LoadReasons
        /// <summary>
        /// Initializes the reason control with the data access object and hands it the list read
        /// from the "BackOrderReasons" table. The control receives no list when the dataset or
        /// table is missing. The dataset is kept for the tree's drop-down, and m_bLoadingReasons is
        /// set for the duration so the reason and comment handlers do not write into m_DT.
        /// </summary>
        private void LoadReasons()
        {
            m_bLoadingReasons = true;
            backOrderReasonControl1.Initialize(m_DataAccess);
            List<BackOrderReason> reasons = new List<BackOrderReason>();
            dsReasons = m_DataAccess.LoadAllBackOrderReasons();
            if (dsReasons != null && dsReasons.Tables["BackOrderReasons"] != null)
            {
                foreach (DataRow dr in dsReasons.Tables["BackOrderReasons"].Rows)
                {
                    BackOrderReason oReason = new BackOrderReason();
                    oReason.BackOrderReasonID = Convert.ToInt32(dr["BackOrderReasonID"]);
                    oReason.Reason = dr["Reason"].ToString();
                    reasons.Add(oReason);
                }
                backOrderReasonControl1.SetReasons(reasons);
            }
            m_bLoadingReasons = false;
        }
        #endregion LoadReasons

        #region dgvWO_DataBindingComplete
        /// <summary>
        /// Hides the group ID column and fixes the display order of the visible columns. The
        /// designer's reason combo column is slotted in at position 6, and the comment column fills
        /// the remaining width. Auto generation is turned off so any later rebinding does not add
        /// columns again.
        /// </summary>
        private void dgvWO_DataBindingComplete(object sender, DataGridViewBindingCompleteEventArgs e)
        {
            dgvWO.AutoGenerateColumns = false;
            dgvWO.Columns["WorkOrderGroupID"].Visible = false;
            dgvWO.Columns["Order #"].DisplayIndex = 0;
            dgvWO.Columns["WO #"].DisplayIndex = 1;
            dgvWO.Columns["Customer"].DisplayIndex = 2;
            dgvWO.Columns["PO #"].DisplayIndex = 3;
            dgvWO.Columns["Ship Qty"].DisplayIndex = 4;
            dgvWO.Columns["Load Qty"].DisplayIndex = 5;
            dgvWO.Columns[this.colBackOrderReason.Name].DisplayIndex = 6;
            dgvWO.Columns["Back Order Comment"].DisplayIndex = 7;

            dgvWO.Columns["Back Order Comment"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
        }
        #endregion dgvWO_DataBindingComplete

        #region dgvWO_CellValidating
        /// <summary>
        /// Validates a Load Qty edit. The value must parse as an integer from 0 up to the row's
        /// Ship Qty inclusive; anything else shows a message and keeps the cell in edit mode. For
        /// example, with Ship 10, "7" is accepted and "12", "-1" or "abc" are rejected. An accepted
        /// value is written straight into the matching group's QuantityLoaded, and the reason cells
        /// are flagged for refresh.
        /// </summary>
        private void dgvWO_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Load Quantity must be a positive number, greater than 0 and less then the ship qty
            if (e.ColumnIndex == dgvWO.Columns["Load Qty"].Index)
            {
                Int32 iNewQty = 0;
                if (Int32.TryParse(Convert.ToString(e.FormattedValue), out iNewQty))
                {
                    if (iNewQty < 0 || iNewQty > Convert.ToInt32(dgvWO.Rows[e.RowIndex].Cells["Ship Qty"].Value))
                    {
                        MessageBox.Show(this, "Load quantity must be greater than zero and less than or equal to the shipped quantity.", this.Text);
                        e.Cancel = true;
                        return;
                    }

                    // load quantity is valid, set it in the quantity loaded data
                    for (int i = 0; i < m_WorkOrderGroupList.Count; i++)
                    {
                        WorkOrderGroup oWOG = m_WorkOrderGroupList[i];
                        if (oWOG.ID == GuidParse(dgvWO.Rows[e.RowIndex].Cells["WorkOrderGroupID"].Value.ToString()))
                        {
                            // The group is updated during validation, before the cell value is
                            // committed to the table row.
                            oWOG.QuantityLoaded = Convert.ToDouble(iNewQty);
                            break;
                        }
                    }
                }
                else
                {
                    MessageBox.Show(this, "Load quantity must be a numeric value.", this.Text);
                    e.Cancel = true;
                    return;
                }

                // rebind to back order reason controls
                this.m_bRefreshReasonCodes = true;
            }
        }
        #endregion dgvWO_CellValidating

        #region dgvWO_CellEndEdit
        /// <summary>
        /// After a validated Load Qty edit, recomputes which rows need a reason. A row edited up to
        /// its Ship Qty gets its reason cleared and locked; one edited below it becomes editable.
        /// </summary>
        private void dgvWO_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (m_bRefreshReasonCodes)
            {
                EnableDisableReasonCodes();
                m_bRefreshReasonCodes = false;
            }
        }
        #endregion dgvWO_CellEndEdit

        #region btnExpandAll_Click
        private void btnExpandAll_Click(object sender, EventArgs e)
        {
            if (this.iGrid1.Rows != null && this.iGrid1.Rows.Count > 0)
                iGrid1.Rows.ExpandAll();
        }
        #endregion btnExpandAll_Click

        #region btnCollaspseAll_Click
        private void btnCollaspseAll_Click(object sender, EventArgs e)
        {
            if (this.iGrid1.Rows != null && this.iGrid1.Rows.Count > 0)
                iGrid1.Rows.CollapseAll();
        }
        #endregion btnCollaspseAll_Click

        #region iGrid1_AfterCommitEdit
        /// <summary>
        /// Keeps the tree consistent after a cell edit. The checked column spreads a root row's
        /// state to every row of the same work order, and an assembly row's state to its subtree.
        /// Checked rows lose their reason and comment and become read-only. The reason and comment
        /// columns copy a root row's value to the unchecked rows of the same work order. Finally
        /// the check-all button is updated from whether any row is checked.
        /// </summary>
        private void iGrid1_AfterCommitEdit(object sender, iGAfterCommitEditEventArgs e)
        {
            if (e.ColIndex == iGrid1.Cols["colChecked"].Index)
            {
                bool newValue = (Boolean)iGrid1.Rows[e.RowIndex].Cells[e.ColIndex].Value;


                // Root rows are the work order rows, which have no sequence number.
                if (iGrid1.Rows[e.RowIndex].Cells["colSequenceNumber"].Value == null)//Work Order Root Level
                {
                    //Check for all rows with the same work order number.
                    for (int rowcount = 0; rowcount < iGrid1.Rows.Count; rowcount++)
                    {
                        if (iGrid1.Rows[rowcount].Cells["colWorkOrderNumber"].Value.ToString()
                            == iGrid1.Rows[e.RowIndex].Cells["colWorkOrderNumber"].Value.ToString())
                        {
                            //set the value to all work order.
                            iGrid1.Rows[rowcount].Cells["colChecked"].Value = newValue;
                            if (newValue)
                            {
                                iGrid1.Rows[rowcount].Cells["colBackOrderComment"].Value = string.Empty;
                                iGrid1.Rows[rowcount].Cells["colBackOrderReason"].Value = string.Empty;
                                iGrid1.Rows[rowcount].Cells["colBackOrderReason"].ReadOnly = iGBool.True;
                                iGrid1.Rows[rowcount].Cells["colBackOrderComment"].ReadOnly = iGBool.True;
                            }
                            else
                            {
                                iGrid1.Rows[rowcount].Cells["colBackOrderReason"].ReadOnly = iGBool.False;
                                iGrid1.Rows[rowcount].Cells["colBackOrderComment"].ReadOnly = iGBool.False;
                            }
                        }
                    }
                    // Refills empty reason and comment cells of the rows that are now unchecked
                    // from the control, without overwriting values already entered.
                    SetAssemblyBackOrderReason(backOrderReasonControl1.BackOrderReasonID,false);
                    SetAssemblyBackOrderComments(false);
                    if (!newValue)
                    {
                        // Unchecking a root row clears the recorded assembly selections of every
                        // work order, not just this one.
                        m_selectWorkorder.Clear();
                    }
                }
                else //Assemblies child rows
                {
                    // The subtree of an assembly row is the run of following rows with a deeper
                    // Level. validLoop counts the row itself plus that run. For example, a level 0
                    // row followed by level 1 and level 2 rows and then another level 0 row gives
                    // validLoop 3.
                    int prevLevel = iGrid1.Rows[e.RowIndex].Level;
                    int validLoop = 1;
                    if (newValue == true)
                    {
                        iGrid1.Rows[e.RowIndex].Cells["colBackOrderComment"].Value = string.Empty;
                        iGrid1.Rows[e.RowIndex].Cells["colBackOrderReason"].Value = string.Empty;
                        iGrid1.Rows[e.RowIndex].Cells["colBackOrderReason"].ReadOnly = iGBool.True;
                        iGrid1.Rows[e.RowIndex].Cells["colBackOrderComment"].ReadOnly = iGBool.True;
                    }
                    else
                    {
                        iGrid1.Rows[e.RowIndex].Cells["colBackOrderReason"].ReadOnly = iGBool.False;
                        iGrid1.Rows[e.RowIndex].Cells["colBackOrderComment"].ReadOnly = iGBool.False;
                        this.SetAssemblyBackOrderReason(backOrderReasonControl1.BackOrderReasonID, false);
                        this.SetAssemblyBackOrderComments(false);
                    }
                    for (int rowcount = e.RowIndex + 1;
                        rowcount < iGrid1.Rows.Count && iGrid1.Rows[rowcount].Level > prevLevel;
                        rowcount++)
                    {
                        iGrid1.Rows[rowcount].Cells[e.ColIndex].Value = newValue;
                        if (newValue == true)
                        {
                            iGrid1.Rows[rowcount].Cells["colBackOrderComment"].Value = string.Empty;
                            iGrid1.Rows[rowcount].Cells["colBackOrderReason"].Value = string.Empty;
                            // Replacing the row style drops any alternating background colour on
                            // checked descendants.
                            iGrid1.Rows[rowcount].CellStyle = new iGCellStyle();
                            iGrid1.Rows[rowcount].Cells["colBackOrderReason"].ReadOnly = iGBool.True;
                            iGrid1.Rows[rowcount].Cells["colBackOrderComment"].ReadOnly = iGBool.True;
                        }
                        else
                        {
                            iGrid1.Rows[rowcount].Cells["colBackOrderReason"].ReadOnly = iGBool.False;
                            iGrid1.Rows[rowcount].Cells["colBackOrderComment"].ReadOnly = iGBool.False;
                        }
                        validLoop++;
                    }
                    SetAssemblyBackOrderReason(backOrderReasonControl1.BackOrderReasonID, false);
                    SetAssemblyBackOrderComments(false);
                    if (newValue == true)
                    {
                        // Records how many rows this check covered and sums the records per work
                        // order. When a sum equals the work order's assembly count, its root row
                        // is checked. For example, with 5 assemblies, checking a subtree of 3 and
                        // then a subtree of 2 sums to 5.
                        m_selectWorkorder.Add(new KeyValuePair<int, int>(Convert.ToInt32(iGrid1.Rows[e.RowIndex].Cells["colWorkOrderID"].Value), validLoop));
                        var selectWorkorder = (from item in m_selectWorkorder
                                               group item by item.Key into GRP
                                               select new
                                               {
                                                   Key = GRP.Key,
                                                   Num = GRP.Sum(obj => obj.Value)
                                               });
                        foreach (KeyValuePair<int, int> workOrderAssemblyCount in m_groupWorkOrderCount)
                        {
                            foreach (var workOrderCheckedCount in selectWorkorder)
                            {
                                if ((workOrderAssemblyCount.Key == workOrderCheckedCount.Key) && (workOrderAssemblyCount.Value == workOrderCheckedCount.Num))
                                {
                                    for (int rowcount = 0; rowcount < iGrid1.Rows.Count; rowcount++)
                                    {
                                        if (iGrid1.Rows[rowcount].Cells["colSequenceNumber"].Value == null
                                            && Convert.ToInt32(iGrid1.Rows[rowcount].Cells["colWorkOrderID"].Value) == workOrderAssemblyCount.Key)
                                        {
                                            iGrid1.Rows[rowcount].Cells["colChecked"].Value = true;
                                        }
                                    }
                                }
                            }
                        }                        
                    }
                    else
                    {
                        // Removes the first recorded pair with the same work order ID and the same
                        // row count, if there is one.
                        m_selectWorkorder.Remove(new KeyValuePair<int, int>(Convert.ToInt32(iGrid1.Rows[e.RowIndex].Cells["colWorkOrderID"].Value), validLoop));
                    }
                }
            }
            else if (e.ColIndex == iGrid1.Cols["colBackOrderComment"].Index)
            {
                // Only an unchecked root row spreads its comment. It is copied to each unchecked
                // row with the same work order number, and setPartRowReadonly then recomputes
                // those rows' read-only flags.
                if (iGrid1.Rows[e.RowIndex].Cells["colSequenceNumber"].Value == null
                    && !(bool)iGrid1.Rows[e.RowIndex].Cells["colChecked"].Value)
                {
                    //Check for all rows with the same work order number.
                    for (int rowcount = 0; rowcount < iGrid1.Rows.Count; rowcount++)
                    {
                        if (iGrid1.Rows[rowcount].Cells["colWorkOrderNumber"].Value.ToString()
                            == iGrid1.Rows[e.RowIndex].Cells["colWorkOrderNumber"].Value.ToString()
                            && !Convert.ToBoolean(iGrid1.Rows[rowcount].Cells["colChecked"].Value))
                        {
                            iGrid1.Rows[rowcount].Cells["colBackOrderComment"].Value = iGrid1.Rows[e.RowIndex].Cells["colBackOrderComment"].Value;

                            if (rowcount != e.RowIndex && iGrid1.Rows[rowcount].Key != "colChecked")
                            {
                                if (iGrid1.Rows[e.RowIndex].Cells["colBackOrderComment"].Value != null)
                                {
                                    setPartRowReadonly(iGrid1.Rows[rowcount], iGBool.True);
                                }
                                else
                                {
                                    if (iGrid1.Rows[rowcount].Cells["colBackOrderComment"].ReadOnly != iGBool.True)
                                    {
                                        setPartRowReadonly(iGrid1.Rows[rowcount], iGBool.False);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else if (e.ColIndex == iGrid1.Cols["colBackOrderReason"].Index)
            {
                // Same propagation as for the comment, applied to the reason value.
                if (iGrid1.Rows[e.RowIndex].Cells["colSequenceNumber"].Value == null
                    && !(bool)iGrid1.Rows[e.RowIndex].Cells["colChecked"].Value)
                {
                    //Check for all rows with the same work order number.
                    for (int rowcount = 0; rowcount < iGrid1.Rows.Count; rowcount++)
                    {
                        if (iGrid1.Rows[rowcount].Cells["colWorkOrderNumber"].Value.ToString()
                            == iGrid1.Rows[e.RowIndex].Cells["colWorkOrderNumber"].Value.ToString()
                            && !Convert.ToBoolean(iGrid1.Rows[rowcount].Cells["colChecked"].Value))
                        {
                            iGrid1.Rows[rowcount].Cells["colBackOrderReason"].Value = iGrid1.Rows[e.RowIndex].Cells["colBackOrderReason"].Value;

                            if (rowcount != e.RowIndex)
                            {
                                if (iGrid1.Rows[e.RowIndex].Cells["colBackOrderReason"].Value != null)
                                {
                                    if (iGrid1.Rows[rowcount].Key != "colChecked")
                                    {
                                        setPartRowReadonly(iGrid1.Rows[rowcount], iGBool.True);
                                    }
                                }
                                else
                                {
                                    if (iGrid1.Rows[rowcount].Cells["colBackOrderReason"].ReadOnly != iGBool.True)
                                    {
                                        setPartRowReadonly(iGrid1.Rows[rowcount], iGBool.False);
                                    }
                                }
                            }
                        }
                    }
                }
            }
            // With at least one row checked, the button offers "Check All". With none checked it
            // is disabled and shows "Uncheck All".
            if (IsItemsCheck() == true)
            {
                this.btnUncheckAll.Enabled = true;
                m_bIsCheckAll = true;
                btnUncheckAll.Text = "Check All";
            }
            else
            {
                btnUncheckAll.Enabled = false;
                m_bIsCheckAll = false;
                btnUncheckAll.Text = "Uncheck All";
            }


        }
        #endregion iGrid1_AfterCommitEdit


        /// <summary>
        /// Collects the work orders of the groups that are not fully loaded, then calls the
        /// "GetAssembliesShipments" stored procedure with the shipment ID and a comma list of their
        /// positive IDs. For example, IDs 12, 0 and 15 add all three to sWOrkOrderIDs but send
        /// "12,15". The reader builds the tree, and the reason drop-down is then filled from
        /// dsReasons with a blank -1 item first. Any exception is shown in an ErrorHandler dialog,
        /// and the form opens with whatever was loaded.
        /// </summary>
        private void LoadAssemblyShipments()
        {
            SqlConnection cnx = null;
            SqlDataReader oReader = null;
            try
            {
                string sWTScon = m_oConfig.FENMEROConnectionString;
                for (int i = 0; i < m_WorkOrderGroupList.Count; i++)
                {
                    WorkOrderGroup oWOG = m_WorkOrderGroupList[i];
                    //find all work orders that haven't been fully loaded.
                    if (oWOG.WorkOrders.Count > 0 && oWOG.QuantityLoaded != oWOG.Quantity)
                    {
                        foreach (WorkOrder oWo in oWOG.WorkOrders)
                        {

                            sWOrkOrderIDs.Add(oWo.WorkOrderID);
                            if (oWo.WorkOrderID > 0)
                                workorderIds = workorderIds + oWo.WorkOrderID.ToString() + ",";


                        }
                    }

                }
                using (cnx = new SqlConnection(sWTScon))
                {
                    cnx.Open();
                    SqlCommand cmd = new SqlCommand("GetAssembliesShipments", cnx);
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandTimeout = m_oConfig.CommandTimeOut;
                    // Strips the trailing comma left by the loop; an empty list is sent as an
                    // empty string.
                    workorderIds = workorderIds == string.Empty ? string.Empty : workorderIds.Substring(0, workorderIds.LastIndexOf(','));
                    cmd.Parameters.Add(new SqlParameter("@ShipmentID", m_ShipmentID));
                    SqlParameter param = new SqlParameter("@WorkOrderIDs", workorderIds);
                    cmd.Parameters.Add(param);
                    oReader = cmd.ExecuteReader();
                    GetAssemblyInformation(oReader);
                    // The rows already point at this drop-down object, so filling it afterwards
                    // still gives every reason cell its items.
                    this.ddlShipments.FillWithData(dsReasons.Tables[0], "BackOrderReasonID", "Reason");
                    ddlShipments.Items.Insert(0, new iGDropDownListItem(-1, string.Empty));
                }
            }

            catch (Exception ex)
            {
                ErrorHandler errorHandler = new ErrorHandler(ex);
                errorHandler.ShowDialog();
                errorHandler.Dispose();
            }

        }

        /// <summary>
        /// Reads each result row into an AssemblySequence. Missing IDs become 0 and a missing group
        /// ID becomes Guid.Empty; a missing ShipmentID marks the assembly as AddToNewShipment. The
        /// list is then de-duplicated with the Compare comparer and counted per work order, and the
        /// tree is built only when work order IDs were collected.
        /// </summary>
        private void GetAssemblyInformation(SqlDataReader oReader)
        {

            alAssemblies = new List<AssemblySequence>();
            AssemblySequence assemblySequence = new AssemblySequence();
            while (oReader.Read())
            {
                assemblySequence = new AssemblySequence();
                assemblySequence.WorkOrderID = oReader["WorkOrderID"] != DBNull.Value ? Convert.ToInt32(oReader["WorkOrderID"]) : 0;
                assemblySequence.WorkOrderNumber = DBNullValue(oReader["WorkOrderNumber"]);
                assemblySequence.AssemblyName = DBNullValue(oReader["AssemblyName"]);
                // SequenceNumber keeps its default when the column is null.
                if (DBNullValue(oReader["SequenceNumber"]) != null)
                    assemblySequence.SequenceNumber = Convert.ToInt32(oReader["SequenceNumber"]);
                if (oReader["Status"] != DBNull.Value)
                    assemblySequence.Status = (AssemblyStatus)Convert.ToInt32(oReader["Status"]);
                assemblySequence.AssemblySequenceID = oReader["AssemblySequenceID"] != DBNull.Value ? Convert.ToInt32(oReader["AssemblySequenceID"]) : 0;
                assemblySequence.WorkOrderGroupID = oReader["WorkOrderGroupID"] != DBNull.Value ? (Guid)oReader["WorkOrderGroupID"] : (Guid)Guid.Empty;
                if (oReader["ShipmentID"] != DBNull.Value)
                    assemblySequence.CurrentShipmentID = Convert.ToInt32(oReader["ShipmentID"]);
                else
                    assemblySequence.AddToNewShipment = true;
                assemblySequence.CurrentShipmentNumber = DBNullValue(oReader["ShipmentNumber"]);
                assemblySequence.CurrentShipmentName = DBNullValue(oReader["ShipmentName"]);
                assemblySequence.AssemblyID = oReader["AssemblyID"] != DBNull.Value ? Convert.ToInt32(oReader["AssemblyID"]) : 0;
                assemblySequence.ParentAssemblyID = oReader["ParentAssemblyID"] != DBNull.Value ? Convert.ToInt32(oReader["ParentAssemblyID"]) : 0;

                object SkippedDeliveryBackOrderReasonID = oReader["SkippedDeliveryBackOrderReasonID"];
                object SkippedDeliveryComment = oReader["SkippedDeliveryComment"];
                if (SkippedDeliveryBackOrderReasonID != DBNull.Value)
                {
                    assemblySequence.SkippedDeliveryBackOrderReasonID = Convert.ToInt32(SkippedDeliveryBackOrderReasonID);
                }
                if (SkippedDeliveryComment != DBNull.Value)
                {
                    assemblySequence.SkippedDeliveryComment = Convert.ToString(SkippedDeliveryComment);
                }

                alAssemblies.Add(assemblySequence);
            }
            alAssemblies = (from m in alAssemblies
                            select m).Distinct(new Compare()).ToList();
            GroupAssemblist();
            if (sWOrkOrderIDs.Count > 0)
                PopulateAssembliesShip();
        }

        #region DBNullValue(object oValue)
        /// <summary>
        /// Turns DBNull into null and any other value into its string form.
        /// </summary>
        private static string DBNullValue(object oValue)
        {
            return (oValue == DBNull.Value ? null : oValue.ToString());
        }
        #endregion

        /// <summary>
        /// Rebuilds iGrid1 with one root row per group that is not fully loaded, all checked. Under
        /// each root go the assemblies with the same work order number, in SequenceNumber order.
        /// Each assembly's Level comes from its ParentAssemblyID, with a stack of parent IDs
        /// tracking the current branch. Rows are keyed by AssemblyID so a parent can be found
        /// later.
        /// </summary>
        private void PopulateAssembliesShip()
        {
            iGrid1.Rows.Clear();
            Stack<int> st = new Stack<int>();
            int level = 0;
            int previousParentAssemblyID = 0;
            #region General
            // level, st and previousParentAssemblyID carry over from one work order to the next.
            foreach (WorkOrderGroup oWOG in m_WorkOrderGroupList)
            {
                if (oWOG.WorkOrders.Count > 0 && oWOG.QuantityLoaded != oWOG.Quantity)
                {
                    iGRow workOrderRow = iGrid1.Rows.Add();

                    workOrderRow.Cells["colChecked"].Value = true;
                    // The root row shows the full work order number, while the DataTable view
                    // shows it cut at the first space.
                    workOrderRow.Cells["colWorkOrderNumber"].Value = oWOG.WorkOrders[0].WorkOrderNumber;
                    workOrderRow.Cells["colWorkOrderGroupID"].Value = oWOG.ID;
                    workOrderRow.Cells["colWorkOrderID"].Value = oWOG.WorkOrders[0].WorkOrderID;
                    workOrderRow.Cells["colBackOrderReason"].DropDownControl = ddlShipments;

                    foreach (AssemblySequence ie in alAssemblies.OrderBy(m => m.SequenceNumber))
                    {
                        if (ie.WorkOrderNumber == oWOG.WorkOrders[0].WorkOrderNumber)
                        {
                            iGRow assemblyRow = iGrid1.Rows.Add();
                            assemblyRow.TreeButton = iGTreeButtonState.Hidden;
                            assemblyRow.Tag = ie;
                            assemblyRow.Key = ie.AssemblyID.ToString();
                            assemblyRow.Cells["colChecked"].Value = true;
                            assemblyRow.Cells["colWorkOrderNumber"].Value = ie.WorkOrderNumber;
                            assemblyRow.Cells["colSequenceNumber"].Value = ie.SequenceNumber;
                            assemblyRow.Cells["colName"].Value = ie.AssemblyName;
                            assemblyRow.Cells["colStatus"].Value = ie.Status.ToString();
                            assemblyRow.Cells["colBackOrderReason"].DropDownControl = ddlShipments;
                            assemblyRow.Cells["colWorkOrderID"].Value = ie.WorkOrderID;

                            BackOrderReason originalReason = backOrderReasonControl1.GetReasons().FirstOrDefault(x => x.BackOrderReasonID == ie.SkippedDeliveryBackOrderReasonID);
                            if (originalReason != null)
                                assemblyRow.Cells["colSkippedDeliveryBackOrderReasonID"].Value = originalReason.Reason;
                            else
                                assemblyRow.Cells["colSkippedDeliveryBackOrderReasonID"].Value = "NOT FOUND";

                            assemblyRow.Cells["colSkippedDeliveryComment"].Value = ie.SkippedDeliveryComment;

                            // A top-level assembly resets the branch to level 0.
                            if (ie.ParentAssemblyID == 0)
                            {
                                level = 0;
                                assemblyRow.Level = level;
                                st.Clear();
                            }
                            else if (previousParentAssemblyID == ie.ParentAssemblyID)
                            {
                                assemblyRow.Level = ++level;
                                st.Push(ie.ParentAssemblyID);
                            }
                            else if (st.Count == 0)
                            {
                                level = 0;
                                assemblyRow.Level = level;
                            }
                            else if (ie.ParentAssemblyID == st.Peek())
                            {
                                assemblyRow.Level = level;
                            }
                            else
                            {
                                // Otherwise the stack is popped, one level per step, until the
                                // parent is found. If it is never found, the stack is restored
                                // from the copy, and the row is placed one level below its parent
                                // row (looked up by key) and moved to just after that parent's
                                // existing subtree.
                                Stack<int> tempStack = new Stack<int>(st);
                                bool haveStask = false;
                                while (st.Count > 0)
                                {
                                    --level;
                                    if (ie.ParentAssemblyID == st.Peek())
                                    {
                                        assemblyRow.Level = level;
                                        haveStask = true;
                                        break;
                                    }
                                    st.Pop();
                                }
                                if (!haveStask)
                                {
                                    st = tempStack;
                                    if (iGrid1.Rows.KeyExists(ie.ParentAssemblyID.ToString()))
                                    {
                                        TenTec.Windows.iGridLib.iGRow presRow = iGrid1.Rows[ie.ParentAssemblyID.ToString()];
                                        assemblyRow.Level = presRow.Level + 1;
                                        haveStask = true;
                                        int presIndex = presRow.Index + 1;
                                        // If the scan runs past the last row, the new row is
                                        // already at the end, after the parent's subtree, so it is
                                        // not moved.
                                        while (iGrid1.Rows[presIndex].Level > presRow.Level)
                                        {
                                            ++presIndex;
                                            if (presIndex > iGrid1.Rows.Count - 1)
                                            {
                                                haveStask = false;
                                                break;
                                            }
                                        }
                                        if (haveStask == true)
                                            assemblyRow.Move(presIndex);

                                    }
                                }
                            }
                            // The row above gets a tree button when this row is its child
                            if (assemblyRow.Index > 0 && iGrid1.Rows[assemblyRow.Index - 1].Level < assemblyRow.Level)
                            {
                                iGrid1.Rows[assemblyRow.Index - 1].TreeButton = iGTreeButtonState.Visible;
                            }
                            previousParentAssemblyID = ie.AssemblyID;
                        }
                    }
                }
            }

            #endregion General

            // Picks the default option now that the tree rows exist.
            SetUIState();

        }
        /// <summary>
        /// Decides whether anything is partially loaded: in split mode, any collected work order
        /// ID; otherwise, any table row. If so, it selects the configured default option (2 Remove,
        /// 3 Move, any other value Mark All) and applies it. If not, it hides the options and
        /// shrinks the form to a confirmation box. The constructor later overrides the default for
        /// partially delivered shipments.
        /// </summary>
        private bool SetUIState()
        {
            // If the shipment is "fully" loaded
            // it can be marked as such
            bool bIsShipmentPartiallyLoaded = false;
            if (m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
            {
                if (sWOrkOrderIDs.Count > 0)
                    bIsShipmentPartiallyLoaded = true;
            }
            else if (m_DT.Rows.Count > 0)
                bIsShipmentPartiallyLoaded = true;

            

            if (bIsShipmentPartiallyLoaded)
            {
                if (m_oConfig.DefaultRadioButtonCompleteShipment == 2)
                {
                    rbtnRemoveFromShipment.Checked = true;
                }
                else if (m_oConfig.DefaultRadioButtonCompleteShipment == 3)
                {
                    rbtnMoveToAnotherShipment.Checked = true;
                }
                else
                {
                    rbtnMarkAllAsLoaded.Checked = true;
                        
                }

                RadioButtonHasBeenChanged();

                backOrderReasonControl1.Enable = !this.rbtnMarkAllAsLoaded.Checked;

            }
            else
            {
                rbtnMarkAllAsLoaded.Visible = false;
                rbtnRemoveFromShipment.Visible = false;
                this.panel_Container.Visible = false;
                rbtnMoveToAnotherShipment.Visible = false;
                cbxMove.Visible = false;
                lblSelect.Text = "All work orders will be marked as loaded";
                ClientSize = new Size(390, 125);
                // dgvWO has no rows in split mode, so this ends up disabling the reason control.
                if (m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
                    this.EnableDisableReasonCodes();

            }
            return bIsShipmentPartiallyLoaded;
        }

        /// <summary>
        /// Unchecked rows get the control's reason when forced, when the control has no valid
        /// reason (ID 0 or less), or when the cell is empty. For example, with force off and
        /// control reason 5, a row already holding 3 keeps 3 and an empty row gets 5, while a
        /// control ID of 0 or below clears every unchecked row. Checked rows are always cleared.
        /// setPartRowReadonly then sets the row's read-only flags from its check state and the
        /// control's reason.
        /// </summary>
        private void SetAssemblyBackOrderReason(int selectvalue, bool forceReassignmentToUncheckedRows)
        {
            foreach (TenTec.Windows.iGridLib.iGRow item in this.iGrid1.Rows)
            {
                if (Convert.ToBoolean(item.Cells["colChecked"].Value) == false)
                {
                    if (forceReassignmentToUncheckedRows || selectvalue <= 0 || item.Cells["colBackOrderReason"].Value == null ||
                        string.IsNullOrEmpty(item.Cells["colBackOrderReason"].Value.ToString()))
                    {
                        if (selectvalue > 0)
                            item.Cells["colBackOrderReason"].Value = Convert.ToInt32(selectvalue);
                        else
                            item.Cells["colBackOrderReason"].Value = string.Empty;
                    }
                    setPartRowReadonly(item, iGBool.True);
                }
                else
                {
                    item.Cells["colBackOrderReason"].Value = string.Empty;
                    setPartRowReadonly(item, iGBool.False);
                }
            }
        }

        /// <summary>
        /// Unchecked rows get the control's comment when forced, or when their comment cell holds
        /// an empty string; a null cell stays null unless forced. Checked rows are cleared.
        /// </summary>
        private void SetAssemblyBackOrderComments(bool forceReassignmentToUncheckedRows)
        {
            foreach (TenTec.Windows.iGridLib.iGRow item in this.iGrid1.Rows)
            {
                if (Convert.ToBoolean(item.Cells["colChecked"].Value) == false)
                {
                    if (forceReassignmentToUncheckedRows || (item.Cells["colBackOrderComment"].Value != null &&
                        string.IsNullOrEmpty(item.Cells["colBackOrderComment"].Value.ToString())))
                        item.Cells["colBackOrderComment"].Value = this.backOrderReasonControl1.BackOrderComment;

                    setPartRowReadonly(item, iGBool.True);
                }
                else
                {
                    item.Cells["colBackOrderComment"].Value = string.Empty;
                    setPartRowReadonly(item, iGBool.False);
                }
            }
        }

        /// <summary>
        /// Turns the tree into the result lists at Accept. btnOK_Click calls it only when Remove or
        /// Move is selected, so the LoadAll tests never exclude a row. Checked roots add their work
        /// order ID, and checked assemblies add their AssemblySequence. Unchecked roots copy their
        /// reason and comment onto the matching group. Unchecked assemblies carry their reason and
        /// comment on the AssemblySequence into listAssemblyInstancesReasons.
        /// </summary>
        private void CheckItems()
        {
            this.listAssemblyInstancesReasons = new List<AssemblySequence>();
            this.selectWorkOrederIds = new List<int>();
            partAssemblies = new ArrayList();
            foreach (TenTec.Windows.iGridLib.iGRow item in iGrid1.Rows)
            {
                AssemblySequence oAssemblySequence = new AssemblySequence();
                // Assembly rows carry their AssemblySequence in Tag; root rows have none, which is
                // how the two kinds are told apart.
                oAssemblySequence = item.Tag as AssemblySequence;
                if (Convert.ToBoolean(item.Cells["colChecked"].Value) == true && CompleteShipmentSelection != CompleteShipmentSelection.LoadAll)
                {
                    if (oAssemblySequence != null)
                        this.partAssemblies.Add(oAssemblySequence);
                    else
                    {
                        if (item.Cells["colWorkOrderID"].Value != null)
                            this.selectWorkOrederIds.Add(Convert.ToInt32(item.Cells["colWorkOrderID"].Value));
                    }
                }
                else if (Convert.ToBoolean(item.Cells["colChecked"].Value) == false && CompleteShipmentSelection != CompleteShipmentSelection.LoadAll)
                {
                    if (oAssemblySequence == null)
                    {
                        foreach (WorkOrderGroup oWOG in m_WorkOrderGroupList)
                        {

                            // The group must match both the row's group ID and its full work order
                            // number.
                            if (item.Cells["colWorkOrderGroupID"].Value != null &&
                                GuidParse(item.Cells["colWorkOrderGroupID"].Value.ToString()) == oWOG.ID &&
                                oWOG.WorkOrders[0].WorkOrderNumber == (string)item.Cells["colWorkOrderNumber"].Value)
                            {
                                if (item.Cells["colBackOrderReason"].Value != null &&
                                    !String.IsNullOrEmpty(item.Cells["colBackOrderReason"].Value.ToString()))
                                {
                                    Int16 backOrderReasonId = 0;
                                    // The reason text is parsed as a 16-bit number. "7" gives 7,
                                    // and text that does not parse leaves 0.
                                    Int16.TryParse(item.Cells["colBackOrderReason"].Value.ToString(), out backOrderReasonId);
                                    oWOG.BackOrderReasonID = Convert.ToInt32(backOrderReasonId);
                                }
                                // A null comment leaves the group's existing comment in place.
                                if (item.Cells["colBackOrderComment"].Value == null)
                                {
                                    break;
                                }
                                oWOG.BackOrderComment = item.Cells["colBackOrderComment"].Value.ToString();
                                break;


                            }

                        }
                    }
                    else
                    {
                        if (item.Cells["colBackOrderReason"].Value != null &&
                            !String.IsNullOrEmpty(item.Cells["colBackOrderReason"].Value.ToString()))
                        {
                            Int16 backOrderReasonId = 0;
                            Int16.TryParse(item.Cells["colBackOrderReason"].Value.ToString(), out backOrderReasonId);
                            oAssemblySequence.AssemblyInstanceBackOrderReasonID = Convert.ToInt32(backOrderReasonId);
                        }
                        if (item.Cells["colBackOrderComment"].Value != null)
                        {
                            oAssemblySequence.AssemblyInstanceBackOrderComment = item.Cells["colBackOrderComment"].Value.ToString();
                        }
                        this.listAssemblyInstancesReasons.Add(oAssemblySequence);
                    }
                }
            }
        }

        /// <summary>
        /// Toggles between checking every row, which clears and locks the reasons, and unchecking
        /// every row, which unlocks them and forgets the recorded assembly selections. The text
        /// always names the next action.
        /// </summary>
        private void btnUncheckAll_Click(object sender, EventArgs e)
        {
            if (m_bIsCheckAll)
            {
                SetAllRowsChecked(true);
                SetRowReadonly(iGBool.True, iGBool.True);
                this.btnUncheckAll.Enabled = true;
                btnUncheckAll.Text = "Uncheck All";
                this.m_bIsCheckAll = false;
            }
            else
            {
                SetAllRowsChecked(false);
                SetRowReadonly(iGBool.False, iGBool.False);
                this.m_selectWorkorder.Clear();
                this.btnUncheckAll.Enabled = true;
                btnUncheckAll.Text = "Check All";
                this.m_bIsCheckAll = true;
            }
        }

        /// <summary>
        /// Gives odd-indexed rows the configured alternate colour and even ones white. For example,
        /// rows 0, 1 and 2 become white, alternate, white.
        /// </summary>
        private void AlternatingRowsCellStyle()
        {
            for (int i = 0; i < iGrid1.Rows.Count; i++)
            {
                iGrid1.Rows[i].CellStyle = new iGCellStyle();
                if ((i % 2) == 1)
                {
                    iGrid1.Rows[i].CellStyle.BackColor = this.m_oConfig.AlternateRowColor;
                }
                else
                {
                    iGrid1.Rows[i].CellStyle.BackColor = System.Drawing.Color.White;
                }
                
            }
        }

        /// <summary>
        /// Under Mark All in split mode, every check and reason cell is locked. Under Remove or
        /// Move, rows stay locked until the control holds a reason above 0, so the user must choose
        /// a reason before unchecking items.
        /// </summary>
        private void EnableDisableRows()
        {
            if (this.rbtnMarkAllAsLoaded.Checked == true)
            {
                if (this.m_DataAccess.SchedulerConfiguration.AllowSplitAssemblies)
                {
                    SetRowReadonly(iGBool.True, iGBool.True);
                    return;
                }
            }
            else
            {
                if (backOrderReasonControl1.BackOrderReasonID > 0)
                {
                    SetRowReadonly(iGBool.False, iGBool.False);
                }
                else
                {
                    SetRowReadonly(iGBool.True, iGBool.True);
                }
            }
        }

        /// <summary>
        /// The work order number, sequence, name and status cells are read-only on every row
        /// whatever the arguments.
        /// </summary>
        private void SetRowReadonly(iGBool checkedColumnReadOnly, iGBool backOrderInfoColumnReadOnly)
        {
            foreach (TenTec.Windows.iGridLib.iGRow item in this.iGrid1.Rows)
            {
                item.Cells["colChecked"].ReadOnly = checkedColumnReadOnly;
                item.Cells["colWorkOrderNumber"].ReadOnly = iGBool.True;
                item.Cells["colSequenceNumber"].ReadOnly = iGBool.True;
                item.Cells["colName"].ReadOnly = iGBool.True;
                item.Cells["colStatus"].ReadOnly = iGBool.True;
                item.Cells["colBackOrderReason"].ReadOnly = backOrderInfoColumnReadOnly;
                item.Cells["colBackOrderComment"].ReadOnly = backOrderInfoColumnReadOnly;
            }
        }
        /// <summary>
        /// Checking clears each row's reason and comment. Unchecking keeps them, and the control's
        /// reason and comment are then filled into any unchecked rows left empty.
        /// </summary>
        private void SetAllRowsChecked(bool bvalue)
        {
            foreach (TenTec.Windows.iGridLib.iGRow item in iGrid1.Rows)
            {
                item.Cells["colChecked"].Value = bvalue;
                if (bvalue == true)
                {
                    item.Cells["colBackOrderReason"].Value = String.Empty;
                    item.Cells["colBackOrderComment"].Value = String.Empty; 
                }
            }
            this.SetAssemblyBackOrderReason(backOrderReasonControl1.BackOrderReasonID, false);
            this.SetAssemblyBackOrderComments(false);
        }

        /// <summary>
        /// Returns true as soon as one row is checked, and false when none is or the grid has no
        /// rows.
        /// </summary>
        private bool IsItemsCheck()
        {
            bool bCheckBoxValue = false;
            foreach (TenTec.Windows.iGridLib.iGRow item in this.iGrid1.Rows)
            {
                bCheckBoxValue = (bool)item.Cells["colChecked"].Value;
                if (bCheckBoxValue == true)
                {
                    bCheckBoxValue = true;
                    break;
                }
            }
            return bCheckBoxValue;
        }

        /// <summary>
        /// bReadonly applies only to the display cells. The reason and comment cells are locked
        /// when the row is checked, or when Remove or Move is active without a control reason above
        /// 0. For example, an unchecked row with control reason 4 under Remove stays editable.
        /// </summary>
        private void setPartRowReadonly(iGRow iRow, iGBool bReadonly)
        {
            iGBool isreadonly = iGBool.False;
            if ((bool)iRow.Cells["colChecked"].Value || (this.rbtnMarkAllAsLoaded.Checked == false && backOrderReasonControl1.BackOrderReasonID <= 0))
            {
                isreadonly = iGBool.True;
            }
            iRow.Cells["colWorkOrderNumber"].ReadOnly = bReadonly;
            iRow.Cells["colSequenceNumber"].ReadOnly = bReadonly;
            iRow.Cells["colName"].ReadOnly = bReadonly;
            iRow.Cells["colStatus"].ReadOnly = bReadonly;
            iRow.Cells["colBackOrderReason"].ReadOnly = isreadonly;
            iRow.Cells["colBackOrderComment"].ReadOnly = isreadonly;
        }

        /// <summary>
        /// Counts the de-duplicated assemblies per work order ID. For example, three assemblies of
        /// work order 42 give 42 → 3, the total that AfterCommitEdit checks against.
        /// </summary>
        private void GroupAssemblist()
        {
            m_groupWorkOrderCount = new Dictionary<int, int>();
            var groupCount = (from m in alAssemblies
                              group m by m.WorkOrderID into newGroupCount
                              select new
                              {
                                  Key = newGroupCount.Key,
                                  Num = newGroupCount.Count()
                              }
                                  );
            foreach (var item in groupCount)
            {
                m_groupWorkOrderCount.Add(item.Key, item.Num);
            }
        }
    }
}
