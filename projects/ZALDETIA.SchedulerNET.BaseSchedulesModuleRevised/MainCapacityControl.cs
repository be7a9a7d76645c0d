/*
 * Shows a capacity view of scheduled work for one labor pool, or for all pools, over a date range,
 * and lets the user edit the selected rows. The grid itself is an embedded capacity control.
 * Initialize must run first: it stores the data access, configuration and application object,
 * loads the custom assembly-instruction columns once, wires the embedded control's events and
 * fills the labor pool tree. A search runs from a tree node through SearchWrapper to DoSearch.
 * DoSearch takes a view preference from the embedded control, fills it from the data access using
 * the shared date fields, date filter type and pool id, and hands it back for display. The hold,
 * start, load, plan ship and rush handlers write through the data access and then re-run DoSearch.
 */
#region Using directives

using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml;

using ZALDETIA.ApplicationObject;
using TormeVex.Purchasing;
using TormeVex.Scheduling;
using TormeVex.Security;
using TormeVex;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager.CommonLibrary;
using ZALDETIA.SchedulerNET.Preference;
using ZALDETIA.TrackingShared;
using ZALDETIA.View;
using TenTec.Windows.iGridLib;

#endregion

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised {
	/// <summary>
	/// The left panel holds the date filter, the toolbar, the labor pool tree and a collapsible
	/// legend. The right panel holds the embedded control that draws the capacity grid.
	/// </summary>
	public class MainCapacityControl : UserControl {

		/// <summary>
		/// Builds only the designer controls. Initialize must still be called before any search or
		/// edit can work.
		/// </summary>
		public MainCapacityControl() {
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}

		#region Private Data Members

		/// <summary>
		/// Handle to a background thread. AbortThreadAll stops it if it is alive and clears it
		/// before each search and each data write.
		/// </summary>
		private Thread m_Thread;
		/// <summary>
		/// Holds the snapshot built by the TabPreference getter, or the value supplied to its
		/// setter.
		/// </summary>
		private TabPreference m_TabPreference;
		private clsApplicationObject m_clsAppObject;

		private BaseDataAccess m_oDataAccess;
		private SchedulerConfiguration m_oConfig;
		private bool m_bEditMode;
		private IView m_oView;
		/// <summary>
		/// Set to Capacity in Initialize and in SearchWrapper, and passed to every data access
		/// update and to the embedded control.
		/// </summary>
		private ViewTypes m_eCurrentViewType;
		/// <summary>
		/// Null stands for the "All Labor Pools" root node. Searches then use pool id 0.
		/// </summary>
		private LaborPool m_oCurrentLaborPool;
		private List<LaborPool> m_alLaborPools;
		/// <summary>
		/// Cast from comboBoxTypeDate's selected index, so item 0 maps to enum value 0 and item 1
		/// to value 1. The combo item order must follow the enum order.
		/// </summary>
		private CapacityReportDate m_eDateFilterType;
		/// <summary>
		/// Copies of the picker values that DoSearch reads. The picker handlers, the combo handler
		/// and SetTabPreferences keep them current.
		/// </summary>
		private DateTime m_dtStartDate;
		private DateTime m_dtEndDate;

		/// <summary>
		/// The highlighted tree node. InitializeLaborPoolList finds it again in a rebuilt tree by
		/// its Name key, which holds the pool id.
		/// </summary>
		private TreeNode m_oSelectedNode;

		private DateTimePicker dtEndDate;
		private DateTimePicker dtStartDate;
		private ComboBox comboBoxTypeDate;
		private SplitContainer splitContainer1;
		private GroupBox grpDateFilter;
		private Label lblTo;
		private Label lblFrom;
		private ToolStrip toolStripFilters;
		private ToolStripButton btnFind;
		private ToolStripButton btnRefresh;
		private ToolStripButton btnLegend;
		private CapacityAllControl allControl1;
		private SplitContainer splitLaborPoolLegend;
		private GroupBox grpLaborPools;
		private TreeView tvLaborPools;
		private Label lblYellowExpl;
		private Label lblYellow;
		private Label lblBlackExpl;
		private Label lblBlack;
		private Label lblBlueExplanation;
		private Label lblBlue;
		private Label lblRushRework;
		private Label lblRework;
		private Label lblRush;
		private PictureBox picRushRework;
		private PictureBox picRework;
		private PictureBox picRush;

		/// <summary>
		/// Extra instruction columns parsed from configuration, in ascending order-index order.
		/// They are filled once and passed to every capacity fill.
		/// </summary>
		private Dictionary<int, ViewField> m_oCapacityAssemblyInstructions;

		#endregion

		#region Public Events

		public event UpdateMainTitleHandler UpdateTitle;

		public event DisplayPurchaseOrderHandler DisplayPurchaseOrder;

		#endregion

		#region Public Methods

		/// <summary>
		/// Stops the background thread before the base class tears down the child controls.
		/// </summary>
		protected override void Dispose(bool disposing) {
			AbortThreadAll();

			base.Dispose(disposing);
		}

		/// <summary>
		/// Order matters here. m_oConfig must be stored before
		/// LoadCustomCapacityAssemblyInstructions reads it, and the data access must be stored
		/// before IntializeControls loads the labor pools.
		/// </summary>
		public void Initialize(clsApplicationObject ClsAppObject, BaseDataAccess oDataAccess, SchedulerConfiguration oConfig, bool editMode) {
			m_clsAppObject = ClsAppObject;
			m_oDataAccess = oDataAccess;
			m_oConfig = oConfig;
			m_bEditMode = editMode;
			m_eCurrentViewType = ViewTypes.Capacity;
			m_oCurrentLaborPool = null;

			// An Enum.Parse failure on a bad PullFrom value propagates out of Initialize.
			LoadCustomCapacityAssemblyInstructions();

			IntializeControls();
		}

		/// <summary>
		/// Takes the same path as a Find click, so it searches with the node currently selected in
		/// the tree.
		/// </summary>
		public void RefreshControl() {
			btnFind_Click(this, new EventArgs());
		}

		#endregion

		#region Private Methods

		/// <summary>
		/// Pool id 0 requests the preference for the "All" case.
		/// </summary>
		private IView GetViewPreference() {
			int intLaborPoolId = 0;
			if (m_oCurrentLaborPool != null) {
				intLaborPoolId = m_oCurrentLaborPool.LaborPoolID;
			}

			return allControl1.GetViewPreference(intLaborPoolId);
		}

		/// <summary>
		/// Returns the index of the column with "start date" as its name. 
		/// If there is no matching column name, -1 is returned.
		/// </summary>
		private static int GetFontColor(IView View) {
			int intField = -1;

			// Each field's ToString is lowered before the compare, so "Start Date" matches. The
			// loop stops at the first match.
			for (int i = 0; i < View.Fields.Count; i++) {
				if (View.Fields[i].ToString().ToLower() == "start date") {
					intField = i;
					break;
				}
			}

			return intField;
		}

		private void IntializeControls() {
			// The embedded control receives Capacity as the view type here. The designer setting
			// of SalesOrder is replaced again on each pool change through SetViewType.
			allControl1.Initialize(m_clsAppObject, m_oDataAccess, m_oConfig, m_bEditMode, m_eCurrentViewType);

			// Register for Events
			allControl1.ChangeView += new ChangeViewEventHandler(OnChangeView);
			// These two events only show a message box. Nothing is displayed or exported.
			allControl1.DisplayReports += new DisplayReportsEventHandler(UnsupportedDisplayReportsEvent);
			allControl1.ExportReportXml += new ExportReportXmlEventHandler(UnsupportedOnExportReportXmlEvent);
			allControl1.Sort += new OnSortHandler(OnSort);
			allControl1.RemoveOverridenSort += new OnRemoveOverridenSortHandler(OnRemoveOverridenSort);
			allControl1.RefreshControl += new EventHandler(OnRefresh);
			allControl1.ViewPurchasedParts += new ViewPurchasedPartsEventHandler(OnViewPurchasedParts);
			allControl1.MarkViewItemsAsRushOrRemoveRush += new MarkViewItemsAsRushOrRemoveRush(OnMarkViewItemsAsRushOrRemoveRush);

			allControl1.MarkAsBackOrder += new MarkAsBackOrderEventHandler(OnMarkAsBackOrder);
			allControl1.ChangePlanShipDate += new ChangeDateEventHandler(OnChangePlanShipDate);
			allControl1.ChangeCompletion += new ChangeCompletionEventHandler(OnChangeCompletion);
			allControl1.ChangeLoad += new ChangeLoadDateEventHandler(OnChangeLoadDate);
			allControl1.ChangeStart += new ChangeStartEventHandler(OnChangeStart);

			// Initialize comboTypeDate
			comboBoxTypeDate.BeginUpdate();
			// The item order defines the CapacityReportDate values through the index cast.
			comboBoxTypeDate.Items.Clear();
			comboBoxTypeDate.Items.Add("Scheduler start date");
			comboBoxTypeDate.Items.Add("Workorder completion date");
			comboBoxTypeDate.EndUpdate();

			if (comboBoxTypeDate.Items.Count > 0) {
				// Clear leaves the index at -1, so setting 0 raises
				// comboxBoxTypeDate_SelectedIndexChanged. That handler copies both picker values
				// into m_dtStartDate and m_dtEndDate before any search runs.
				comboBoxTypeDate.SelectedIndex = 0;
				m_eDateFilterType = (CapacityReportDate)comboBoxTypeDate.SelectedIndex;
			}

			InitializeLaborPoolList();
			// The legend starts hidden. btnLegend_Click toggles it.
			splitLaborPoolLegend.Panel2Collapsed = true;
		}

		private void UnsupportedDisplayReportsEvent() {
			MessageBox.Show("DisplayReports event is not currently implemented");
		}

		private void UnsupportedOnExportReportXmlEvent() {
			MessageBox.Show("ExportReportXml event is not currently implemented");
		}

		/// <summary>
		/// Every tag must be an AssemblyToScheduleViewTag, because the foreach casts each one. The
		/// reason and comment come from the dialog. No search runs afterwards, and the dialog is
		/// disposed whether it was accepted or cancelled.
		/// </summary>
		private void OnMarkAsBackOrder(List<IViewTag> viewItems) {
			FormBackOrderReason frm = new FormBackOrderReason();
			frm.Initialize(m_oDataAccess);
			if (frm.ShowDialog() == DialogResult.OK) {
				List<int> workOrderIds = new List<int>();
				foreach (AssemblyToScheduleViewTag tag in viewItems) {
					workOrderIds.Add(tag.WorkOrderID);
				}

				m_oDataAccess.AddBackOrderReasonToWorkOrders(workOrderIds, frm.BackOrderReasonID, frm.BackOrderComment, 0);
			}

			frm.Dispose();
		}

		/// <summary>
		/// The title reads, for example, "Capacity - All" when no specific pool is current, or
		/// "Capacity - Welding" for a pool named Welding. Nothing is raised when no handler is
		/// attached.
		/// </summary>
		private void CallUpdateTitle() {
			if (UpdateTitle != null) {
				string cLaborPoolName = "All";
				if (m_oCurrentLaborPool != null) {
					cLaborPoolName = m_oCurrentLaborPool.Name;
				}

				UpdateTitle("Capacity - " + cLaborPoolName);
			}
		}

		/// <summary>
		/// Passes the request on to this control's own DisplayPurchaseOrder subscribers. It returns
		/// null when there are none.
		/// </summary>
		private FormEditPurchaseOrder OnDisplayPurchaseOrder(DisplayPurchaseOrderEventInfo purchaseOrderInfo) {
			if (DisplayPurchaseOrder != null) {
				return DisplayPurchaseOrder(purchaseOrderInfo);
			} else {
				return null;
			}
		}

		/// <summary>
		/// Rebuilds the tree as one root "All Labor Pools" node with a null Tag, plus one child for
		/// each distinct pool id. Null entries are skipped, and duplicates are skipped by id: pools
		/// with ids 3, 5, 3 give two children, "3" and "5". Each child's Name is its id string, so
		/// the selection can be found again after a rebuild.
		/// </summary>
		private void InitializeLaborPoolList() {
			try {
				tvLaborPools.BeginUpdate();
				tvLaborPools.Nodes.Clear();

				m_alLaborPools = m_oDataAccess.GetLaborPoolsList(null, false);

				List<int> laborPoolsAdded = new List<int>();

				// With no pools the tree stays empty. When nothing was selected before, Find is
				// disabled.
				if (m_alLaborPools.Count > 0) {
					TreeNode groupNode = new TreeNode();
					groupNode.Text = "All Labor Pools";
					groupNode.Tag = null;
					groupNode.Name = "All Labor Pools";

					foreach (LaborPool pool in m_alLaborPools) {
						if(pool != null) {
							if (!laborPoolsAdded.Contains(pool.LaborPoolID)) {
								TreeNode node = new TreeNode();
								node.Text = pool.Name;
								node.Tag = pool;
								node.Name = pool.LaborPoolID.ToString();

								groupNode.Nodes.Add(node);
								laborPoolsAdded.Add(pool.LaborPoolID);
							}
						}
					}

					tvLaborPools.Nodes.Add(groupNode);
				}

				#region Set the selected node
				// m_oSelectedNode still points to the node from before Clear. Its Parent.Name and
				// Name are used to look up the matching node in the new tree. This path leaves
				// m_oCurrentLaborPool and btnFind's enabled state unchanged.
				if (m_oSelectedNode != null) {
					TreeNode nodeToSelect = null;
					if (m_oSelectedNode.Parent != null) {
						TreeNode parentNode = tvLaborPools.Nodes[m_oSelectedNode.Parent.Name];
						if (parentNode != null) {
							nodeToSelect = parentNode.Nodes[m_oSelectedNode.Name];
						}

					} else {
						nodeToSelect = tvLaborPools.Nodes[m_oSelectedNode.Name];
					}

					if (nodeToSelect != null) {
						nodeToSelect.BackColor = Color.LightBlue;
						nodeToSelect.NodeFont = new Font(tvLaborPools.Font, FontStyle.Bold);
						m_oSelectedNode = nodeToSelect;
						tvLaborPools.SelectedNode = nodeToSelect;
					}
				} else if (tvLaborPools.Nodes != null && tvLaborPools.Nodes.Count > 0) {
					tvLaborPools.SelectedNode = tvLaborPools.Nodes[0];
					m_oCurrentLaborPool = (LaborPool)tvLaborPools.SelectedNode.Tag;
					m_eCurrentViewType = ViewTypes.Capacity;
					CallUpdateTitle();

					this.btnFind.Enabled = true;
				} else {
					this.btnFind.Enabled = false;
				}
				#endregion

				// Sort orders the nodes by their text, so the children appear alphabetically
				// rather than in data access order.
				tvLaborPools.Sort();

				#region Select the node again after sorting the treeview
				if (m_oSelectedNode != null && tvLaborPools.SelectedNode == null) {
					tvLaborPools.SelectedNode = m_oSelectedNode;
				}
				#endregion

				tvLaborPools.EndUpdate();
			} catch (Exception ex) {
				ErrorHandler handle = new ErrorHandler(ex);
				handle.ShowDialog();
				handle.Dispose();
			}
		}

		/// <summary>
		/// Designer layout. It wires the combo, both pickers, the tree's double-click and the three
		/// toolbar buttons. A plain single click on a tree node does not search; only a
		/// double-click or Find does.
		/// </summary>
		private void InitializeComponent() {
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainCapacityControl));
			this.comboBoxTypeDate = new System.Windows.Forms.ComboBox();
			this.dtEndDate = new System.Windows.Forms.DateTimePicker();
			this.dtStartDate = new System.Windows.Forms.DateTimePicker();
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.splitLaborPoolLegend = new System.Windows.Forms.SplitContainer();
			this.grpLaborPools = new System.Windows.Forms.GroupBox();
			this.tvLaborPools = new System.Windows.Forms.TreeView();
			this.lblYellowExpl = new System.Windows.Forms.Label();
			this.lblYellow = new System.Windows.Forms.Label();
			this.lblBlackExpl = new System.Windows.Forms.Label();
			this.lblBlack = new System.Windows.Forms.Label();
			this.lblBlueExplanation = new System.Windows.Forms.Label();
			this.lblBlue = new System.Windows.Forms.Label();
			this.lblRushRework = new System.Windows.Forms.Label();
			this.lblRework = new System.Windows.Forms.Label();
			this.lblRush = new System.Windows.Forms.Label();
			this.picRushRework = new System.Windows.Forms.PictureBox();
			this.picRework = new System.Windows.Forms.PictureBox();
			this.picRush = new System.Windows.Forms.PictureBox();
			this.toolStripFilters = new System.Windows.Forms.ToolStrip();
			this.btnFind = new System.Windows.Forms.ToolStripButton();
			this.btnRefresh = new System.Windows.Forms.ToolStripButton();
			this.btnLegend = new System.Windows.Forms.ToolStripButton();
			this.grpDateFilter = new System.Windows.Forms.GroupBox();
			this.lblTo = new System.Windows.Forms.Label();
			this.lblFrom = new System.Windows.Forms.Label();
			this.allControl1 = new ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.CapacityAllControl();
			((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitLaborPoolLegend)).BeginInit();
			this.splitLaborPoolLegend.Panel1.SuspendLayout();
			this.splitLaborPoolLegend.Panel2.SuspendLayout();
			this.splitLaborPoolLegend.SuspendLayout();
			this.grpLaborPools.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.picRushRework)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picRework)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.picRush)).BeginInit();
			this.toolStripFilters.SuspendLayout();
			this.grpDateFilter.SuspendLayout();
			this.SuspendLayout();
			// 
			// comboBoxTypeDate
			// 
			resources.ApplyResources(this.comboBoxTypeDate, "comboBoxTypeDate");
			this.comboBoxTypeDate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxTypeDate.Name = "comboBoxTypeDate";
			this.comboBoxTypeDate.SelectedIndexChanged += new System.EventHandler(this.comboxBoxTypeDate_SelectedIndexChanged);
			// 
			// dtEndDate
			// 
			resources.ApplyResources(this.dtEndDate, "dtEndDate");
			this.dtEndDate.Name = "dtEndDate";
			this.dtEndDate.ValueChanged += new System.EventHandler(this.dtEndDate_ValueChanged);
			// 
			// dtStartDate
			// 
			resources.ApplyResources(this.dtStartDate, "dtStartDate");
			this.dtStartDate.Name = "dtStartDate";
			this.dtStartDate.ValueChanged += new System.EventHandler(this.dtStartDate_ValueChanged);
			// 
			// splitContainer1
			// 
			resources.ApplyResources(this.splitContainer1, "splitContainer1");
			this.splitContainer1.Name = "splitContainer1";
			// 
			// splitContainer1.Panel1
			// 
			this.splitContainer1.Panel1.Controls.Add(this.splitLaborPoolLegend);
			this.splitContainer1.Panel1.Controls.Add(this.toolStripFilters);
			this.splitContainer1.Panel1.Controls.Add(this.grpDateFilter);
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.Controls.Add(this.allControl1);
			// 
			// splitLaborPoolLegend
			// 
			resources.ApplyResources(this.splitLaborPoolLegend, "splitLaborPoolLegend");
			this.splitLaborPoolLegend.Name = "splitLaborPoolLegend";
			// 
			// splitLaborPoolLegend.Panel1
			// 
			this.splitLaborPoolLegend.Panel1.Controls.Add(this.grpLaborPools);
			// 
			// splitLaborPoolLegend.Panel2
			// 
			this.splitLaborPoolLegend.Panel2.BackColor = System.Drawing.SystemColors.Window;
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.lblYellowExpl);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.lblYellow);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.lblBlackExpl);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.lblBlack);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.lblBlueExplanation);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.lblBlue);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.lblRushRework);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.lblRework);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.lblRush);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.picRushRework);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.picRework);
			this.splitLaborPoolLegend.Panel2.Controls.Add(this.picRush);
			// 
			// grpLaborPools
			// 
			this.grpLaborPools.Controls.Add(this.tvLaborPools);
			resources.ApplyResources(this.grpLaborPools, "grpLaborPools");
			this.grpLaborPools.Name = "grpLaborPools";
			this.grpLaborPools.TabStop = false;
			// 
			// tvLaborPools
			// 
			resources.ApplyResources(this.tvLaborPools, "tvLaborPools");
			this.tvLaborPools.FullRowSelect = true;
			this.tvLaborPools.HideSelection = false;
			this.tvLaborPools.Name = "tvLaborPools";
			this.tvLaborPools.NodeMouseDoubleClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.tvLaborPools_NodeMouseDoubleClick);
			// 
			// lblYellowExpl
			// 
			resources.ApplyResources(this.lblYellowExpl, "lblYellowExpl");
			this.lblYellowExpl.Name = "lblYellowExpl";
			// 
			// lblYellow
			// 
			this.lblYellow.BackColor = System.Drawing.Color.Yellow;
			resources.ApplyResources(this.lblYellow, "lblYellow");
			this.lblYellow.Name = "lblYellow";
			// 
			// lblBlackExpl
			// 
			resources.ApplyResources(this.lblBlackExpl, "lblBlackExpl");
			this.lblBlackExpl.Name = "lblBlackExpl";
			// 
			// lblBlack
			// 
			resources.ApplyResources(this.lblBlack, "lblBlack");
			this.lblBlack.Name = "lblBlack";
			// 
			// lblBlueExplanation
			// 
			resources.ApplyResources(this.lblBlueExplanation, "lblBlueExplanation");
			this.lblBlueExplanation.Name = "lblBlueExplanation";
			// 
			// lblBlue
			// 
			this.lblBlue.ForeColor = System.Drawing.Color.Blue;
			resources.ApplyResources(this.lblBlue, "lblBlue");
			this.lblBlue.Name = "lblBlue";
			// 
			// lblRushRework
			// 
			resources.ApplyResources(this.lblRushRework, "lblRushRework");
			this.lblRushRework.Name = "lblRushRework";
			// 
			// lblRework
			// 
			resources.ApplyResources(this.lblRework, "lblRework");
			this.lblRework.Name = "lblRework";
			// 
			// lblRush
			// 
			resources.ApplyResources(this.lblRush, "lblRush");
			this.lblRush.Name = "lblRush";
			// 
			// picRushRework
			// 
			this.picRushRework.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRushRework;
			resources.ApplyResources(this.picRushRework, "picRushRework");
			this.picRushRework.Name = "picRushRework";
			this.picRushRework.TabStop = false;
			// 
			// picRework
			// 
			this.picRework.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRework1;
			resources.ApplyResources(this.picRework, "picRework");
			this.picRework.Name = "picRework";
			this.picRework.TabStop = false;
			// 
			// picRush
			// 
			this.picRush.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRush;
			resources.ApplyResources(this.picRush, "picRush");
			this.picRush.Name = "picRush";
			this.picRush.TabStop = false;
			// 
			// toolStripFilters
			// 
			this.toolStripFilters.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.toolStripFilters.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnFind,
            this.btnRefresh,
            this.btnLegend});
			resources.ApplyResources(this.toolStripFilters, "toolStripFilters");
			this.toolStripFilters.Name = "toolStripFilters";
			this.toolStripFilters.Stretch = true;
			// 
			// btnFind
			// 
			this.btnFind.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPSearch;
			resources.ApplyResources(this.btnFind, "btnFind");
			this.btnFind.Name = "btnFind";
			this.btnFind.Click += new System.EventHandler(this.btnFind_Click);
			// 
			// btnRefresh
			// 
			this.btnRefresh.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRefresh;
			resources.ApplyResources(this.btnRefresh, "btnRefresh");
			this.btnRefresh.Name = "btnRefresh";
			this.btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
			// 
			// btnLegend
			// 
			this.btnLegend.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPHelp;
			resources.ApplyResources(this.btnLegend, "btnLegend");
			this.btnLegend.Name = "btnLegend";
			this.btnLegend.Click += new System.EventHandler(this.btnLegend_Click);
			// 
			// grpDateFilter
			// 
			resources.ApplyResources(this.grpDateFilter, "grpDateFilter");
			this.grpDateFilter.Controls.Add(this.lblTo);
			this.grpDateFilter.Controls.Add(this.lblFrom);
			this.grpDateFilter.Controls.Add(this.dtEndDate);
			this.grpDateFilter.Controls.Add(this.comboBoxTypeDate);
			this.grpDateFilter.Controls.Add(this.dtStartDate);
			this.grpDateFilter.Name = "grpDateFilter";
			this.grpDateFilter.TabStop = false;
			// 
			// lblTo
			// 
			resources.ApplyResources(this.lblTo, "lblTo");
			this.lblTo.Name = "lblTo";
			// 
			// lblFrom
			// 
			resources.ApplyResources(this.lblFrom, "lblFrom");
			this.lblFrom.Name = "lblFrom";
			// 
			// allControl1
			// 
			resources.ApplyResources(this.allControl1, "allControl1");
			this.allControl1.Name = "allControl1";
			this.allControl1.ViewType = ZALDETIA.View.ViewTypes.SalesOrder;
			// 
			// MainCapacityControl
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.splitContainer1);
			this.Name = "MainCapacityControl";
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel1.PerformLayout();
			this.splitContainer1.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
			this.splitContainer1.ResumeLayout(false);
			this.splitLaborPoolLegend.Panel1.ResumeLayout(false);
			this.splitLaborPoolLegend.Panel2.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.splitLaborPoolLegend)).EndInit();
			this.splitLaborPoolLegend.ResumeLayout(false);
			this.grpLaborPools.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.picRushRework)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picRework)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.picRush)).EndInit();
			this.toolStripFilters.ResumeLayout(false);
			this.toolStripFilters.PerformLayout();
			this.grpDateFilter.ResumeLayout(false);
			this.grpDateFilter.PerformLayout();
			this.ResumeLayout(false);

		}

		/// <summary>
		/// Delegates to the embedded control. DoSearch calls it after every search, including one
		/// whose error was handled.
		/// </summary>
		private void SetFocusItems() {
			allControl1.SetFocusItems();
		}

		/// <summary>
		/// The first non-blank hold comment found on an assembly-to-schedule or work order tag
		/// becomes the default text. Placing a hold asks for a comment, and cancelling writes
		/// nothing. Releasing a hold skips the dialog and passes the found comment straight to the
		/// update.
		/// </summary>
		protected void OnChangeToHold(List<IViewTag> items, bool bHold) {
			try {
				string strComment = string.Empty;

				foreach (IViewTag item in items) {
					if (item is AssemblyToScheduleViewTag || item is WorkOrderViewTag) {
						if (item.CommentHold.Trim().Length > 0) {
							strComment = item.CommentHold;
							break;
						}
					}
				}

				// Both branches abort the thread, write the hold status with the user and machine
				// ids, and then re-run the search.
				if (bHold == true) {
					FormComment frmComment = new FormComment(strComment);
					DialogResult Result = frmComment.ShowDialog(this);
					strComment = frmComment.Comment;
					frmComment.Close();
					frmComment.Dispose();

					this.Refresh();

					if (Result == DialogResult.OK) {
						AbortThreadAll();
						this.Cursor = Cursors.WaitCursor;
						m_oDataAccess.UpdateStatusToHold(items, strComment, bHold, m_clsAppObject.User.UserID, m_clsAppObject.User.MachineID);
						DoSearch();
						this.Cursor = Cursors.Default;
					}
				} else {
					AbortThreadAll();
					this.Cursor = Cursors.WaitCursor;
					m_oDataAccess.UpdateStatusToHold(items, strComment, bHold, m_clsAppObject.User.UserID, m_clsAppObject.User.MachineID);
					DoSearch();
					this.Cursor = Cursors.Default;
				}
			} catch (ViewNotReadyException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (UserNotPermittedException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (LockViolationException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (NetworkException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (GeneralException ex) {
				ExceptionHandler.ShowException(ex);
			}
		}

		/// <summary>
		/// The current plan ship date comes from the first item, which must be an
		/// AssemblyToScheduleViewTag. With no items the dialog opens at DateTime.MinValue.
		/// </summary>
		protected void OnChangePlanShipDate(List<IViewTag> items, DateTime oDateTime) {
			try {
				DateTime planShipDate = DateTime.MinValue;
				if (items.Count > 0) {
					AssemblyToScheduleViewTag tag = (AssemblyToScheduleViewTag)items[0];
					byte WOViewType = 2;
					planShipDate = m_oDataAccess.GetDateValueFromData(tag.SequenceID.ToString(), WOViewType, FilterTypeDateSchedule.PlanShipDate);
				}

				FormChangeCompletion frmChangePlanShipDate = new FormChangeCompletion(this.ParentForm.Icon,
					planShipDate,
					true,
					m_oConfig.SendShipDateCommunication,
					m_oDataAccess,
					m_oConfig);

				frmChangePlanShipDate.UpdatePlannedShipDateOnClick = true;
				frmChangePlanShipDate.AppOpbject = m_clsAppObject;
				// GetWorkOrderIdList supplies the ids of the assembly-to-schedule tags, in
				// selection order.
				frmChangePlanShipDate.WorkOrderIdList = this.GetWorkOrderIdList(items);
				frmChangePlanShipDate.SetText(FormChangeCompletion.NewPlanShipDate, FormChangeCompletion.NewPlanShipDateLabel);

				if (frmChangePlanShipDate.ShowDialog(this) == DialogResult.OK) {
					this.Refresh();
					AbortThreadAll();
					// Display a wait cursor while we process the update
					this.Cursor = Cursors.WaitCursor;

					WorkOrderList workOrders = new WorkOrderList();
					WorkOrder workOrder = null;
					Dictionary<int, int> dictWOIDAssemblySeqID = new Dictionary<int, int>();

					// Every item is cast to AssemblyToScheduleViewTag. A work order appears in
					// workOrders once per selected row.
					foreach (AssemblyToScheduleViewTag tag in items) {
						workOrder = new WorkOrder();
						workOrder.WorkOrderID = tag.WorkOrderID;
						workOrders.Add(workOrder);

						if (!dictWOIDAssemblySeqID.ContainsKey(tag.WorkOrderID)) {
							dictWOIDAssemblySeqID.Add(tag.WorkOrderID, tag.ScheduleID);
						}
					}

					// Only the work orders whose ship date would actually change are returned.
					// These are the ones queued for communication when SendShipDateCommunication
					// is on.
					WorkOrderList workOrdersWithDifferentShipDate =
						m_oDataAccess.GetWorkOrdersWithChangedShipDate(workOrders, frmChangePlanShipDate.SelectedDate);

					if (m_oConfig.SendShipDateCommunication) {
						m_oDataAccess.SendWorkOrdersToShipDateComQueue(workOrdersWithDifferentShipDate,
							frmChangePlanShipDate.CommunicationNotes);
					}

					// The date update runs only if at least one work order changes. When it runs,
					// it receives every selected item, not just the changed ones. For example,
					// with three rows of which two are already on the chosen date, one work order
					// is returned and all three items are passed to the update.
					if (workOrdersWithDifferentShipDate.Count > 0) {
						m_oDataAccess.UpdateDateValueFromData(items, m_eCurrentViewType,
							frmChangePlanShipDate.SelectedDate,
							FilterTypeDateSchedule.PlanShipDate,
							frmChangePlanShipDate.CommunicationNotes);
					}

					DoSearch();
					this.Cursor = Cursors.Default;
				}

				frmChangePlanShipDate.Close();
				frmChangePlanShipDate.Dispose();
				frmChangePlanShipDate = null;
			} catch (Exception ex) {
				using (ErrorHandler handle = new ErrorHandler(ex)) {
					handle.ShowDialog();
				}
			}
		}

		/// <summary>
		/// Returns the work order ids of the AssemblyToScheduleViewTag items only, keeping
		/// selection order and duplicates. Other tag types add nothing, and an empty selection
		/// gives an empty list.
		/// </summary>
		private List<int> GetWorkOrderIdList(List<IViewTag> items) {
			DateTime oCompletionDate = DateTime.MinValue;
			List<int> workOrders = new List<int>();

			if (items.Count > 0) {
				int intSequenceId = items[0].SequenceID;
				byte intType = 1;

				for (int i = 0; i < items.Count; i++) {
					IViewTag tag = items[i];
					if (tag is AssemblyToScheduleViewTag) {
						AssemblyToScheduleViewTag item = (AssemblyToScheduleViewTag)tag;

						workOrders.Add(item.WorkOrderID);

						DateTime tmpDT = m_oDataAccess.GetCompletionDate(item.WorkOrderID, intType);
						if (tmpDT > oCompletionDate) {
							oCompletionDate = tmpDT;
						}
					}
				}

				if (oCompletionDate == DateTime.MinValue) {
					oCompletionDate = m_oDataAccess.GetCompletionDate(intSequenceId, intType);
				}
			}

			return workOrders;
		}

		/// <summary>
		/// The dialog opens with DateTime.MinValue as its date and receives the work order ids and
		/// the application object. After OK this method makes no update call of its own; it only
		/// re-runs the search.
		/// </summary>
		private void OnChangeCompletion(List<IViewTag> items, DateTime completionDate) {
			try {
				DateTime oCompletionDate = DateTime.MinValue;
				bool bDisableShowHoliday = false;

				List<int> workOrders = this.GetWorkOrderIdList(items);

				FormChangeCompletion frmChangeCompletion = new FormChangeCompletion(this.ParentForm.Icon,
					oCompletionDate,
					m_oDataAccess,
					m_oConfig,
					m_clsAppObject,
					workOrders,
					true,
					null,
					bDisableShowHoliday);

				frmChangeCompletion.SetText(FormChangeCompletion.NewPlanCompletionDate, FormChangeCompletion.NewPlanCompletionDateLabel);

				if (frmChangeCompletion.ShowDialog(this) == DialogResult.OK) {
					this.Refresh();
					AbortThreadAll();
					// Display a wait cursor while we process the update
					this.Cursor = Cursors.WaitCursor;

					List<int> lstWorkOrderIds = new List<int>();
					foreach (IViewTag tag in items) {
						if (tag is AssemblyToScheduleViewTag) {
							if (!lstWorkOrderIds.Contains(tag.WorkOrderID)) {
								lstWorkOrderIds.Add(tag.WorkOrderID);
							}
						} else {
							if (!lstWorkOrderIds.Contains(tag.SequenceID)) {
								lstWorkOrderIds.Add(tag.SequenceID);
							}
						}
					}

					DoSearch();
				}

				frmChangeCompletion.Close();
				frmChangeCompletion.Dispose();
				frmChangeCompletion = null;
			} catch (Exception ex) {
				using (ErrorHandler handle = new ErrorHandler(ex)) {
					handle.ShowDialog();
				}
			} finally {
				// The cursor is restored in the finally block, so a failure inside the dialog or
				// the search cannot leave the wait cursor showing.
				this.Cursor = Cursors.Default;
			}
		}

		/// <summary>
		/// Every AssemblyToScheduleViewTag in the selection must belong to one master schedule,
		/// which is loaded from the first such tag. Schedules 7 and 7 pass; 7 and 9 stop with a
		/// message before any dialog opens. The default start date and shift come from the first
		/// item, whatever its type.
		/// </summary>
		private void OnChangeStart(List<IViewTag> items, DateTime startDate, int shiftID) {
			try {
				DateTime oStartDate = DateTime.MinValue;
				int oShiftID = 0;

				MasterSchedule oMasterSchedule = null;

				List<int> lstWorkOrderIds = new List<int>();

				if (items.Count > 0) {
					IViewTag tag = items[0];
					oStartDate = tag.StartDate;
					oShiftID = tag.ShiftID;

					for (int tagIndex = 0; tagIndex < items.Count; tagIndex++) {
						IViewTag tmpTag = items[tagIndex];
						if (tmpTag is AssemblyToScheduleViewTag) {
							if (oMasterSchedule == null) {
								oMasterSchedule = m_oDataAccess.GetMasterSchedule(((AssemblyToScheduleViewTag)tmpTag).ScheduleID);
							} else if (oMasterSchedule.ScheduleID != ((AssemblyToScheduleViewTag)tmpTag).ScheduleID) {
								MessageBox.Show("The selected lines are not all on the same Schedule.  The Start Date cannot be changed.", "");
								return;
							}
						}
						lstWorkOrderIds.Add(tmpTag.WorkOrderID);
					}
				}

				// This also covers an empty selection and a selection with no assembly-to-schedule
				// tags. The early returns still pass through the finally block that resets the
				// cursor.
				if (oMasterSchedule == null) {
					MessageBox.Show("The selected lines are not on a Schedule.  The Start Date cannot be changed.", "");
					return;
				}

				FormChangeStart frm = new FormChangeStart();
				this.Cursor = Cursors.WaitCursor;

				frm.Initialize(m_oDataAccess.GetAllCompanyShifts(), oStartDate, oShiftID, m_oConfig, m_oDataAccess, this.ParentForm.Icon, m_clsAppObject, oMasterSchedule, items, lstWorkOrderIds);

				DialogResult result = frm.ShowDialog(this);
				this.Cursor = Cursors.Default;

				if (result == DialogResult.OK) {
					this.Refresh();
					AbortThreadAll();
					this.Cursor = Cursors.WaitCursor;

					// Shift id 0 is sent when the dialog returns no shift.
					int shift_id = 0;
					if (frm.Shift != null) {
						shift_id = frm.Shift.ID;
					}

					m_oDataAccess.UpdateStartDate(items, m_eCurrentViewType,
						frm.StartDateOption,
						oMasterSchedule.ScheduleID,
						frm.StartDate,
						shift_id, lstWorkOrderIds,
						frm.ChildAssemblies,
						frm.DaysChangedByWO,
						m_oConfig.UseWorkCalendar);

					DoSearch();
				}

				frm.Close();
				frm.Dispose();
				frm = null;
			} catch (ViewNotReadyException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (UserNotPermittedException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (LockViolationException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (NetworkException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (GeneralException ex) {
				ExceptionHandler.ShowException(ex);
			} finally {
				this.Cursor = Cursors.Default;
			}
		}

		/// <summary>
		/// The load type depends on the first item only. Workcenter and schedule assembly tags read
		/// the Assembly load date; any other tag type reads the Predicted one. With no items the
		/// dialog opens at DateTime.MinValue.
		/// </summary>
		private void OnChangeLoadDate(List<IViewTag> items, DateTime loadDate) {
			try {
				DateTime oLoadDate = DateTime.MinValue;
				if (items.Count > 0) {
					IViewTag tag = items[0];
					int intSequenceId = 0;
					byte intType = (byte)WorkOrderLoadType.Predicted;

					if (tag is AssemblyToWorkcenterViewTag || tag is AssemblyToScheduleViewTag) {
						intType = (byte)WorkOrderLoadType.Assembly;
					}

					intSequenceId = tag.SequenceID;
					oLoadDate = m_oDataAccess.GetLoadDate(intSequenceId, intType);
				}

				FormChangeCompletion frmChangeLoad = new FormChangeCompletion(this.ParentForm.Icon, oLoadDate, false, false, m_oDataAccess, m_oConfig);
				frmChangeLoad.SetText("Load Date", "Load Date");

				if (frmChangeLoad.ShowDialog(this) == DialogResult.OK) {
					this.Refresh();
					AbortThreadAll();
					this.Cursor = Cursors.WaitCursor;

					m_oDataAccess.UpdateDateValueFromData(items, m_eCurrentViewType,
						frmChangeLoad.SelectedDate,
						FilterTypeDateSchedule.LoadDate);
					DoSearch();
					this.Cursor = Cursors.Default;
				}

				frmChangeLoad.Close();
				frmChangeLoad.Dispose();
				frmChangeLoad = null;
			} catch (ViewNotReadyException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (UserNotPermittedException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (LockViolationException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (NetworkException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (GeneralException ex) {
				ExceptionHandler.ShowException(ex);
			}
		}

		/// <summary>
		/// The prompt comes first. Declining it writes nothing and skips the search.
		/// </summary>
		private void OnMarkViewItemsAsRushOrRemoveRush(List<IViewTag> items, bool MarkAsRush) {
			if (TrackingBusinessLogic.PromptForMarkAsRushOrRemoveRush(MarkAsRush)) {

				try {
					AbortThreadAll();
					m_oDataAccess.UpdateAssemblyViewItemRush(items, m_eCurrentViewType, MarkAsRush);
					DoSearch();
				} catch (ViewNotReadyException ex) {
					ExceptionHandler.ShowException(ex);
				} catch (UserNotPermittedException ex) {
					ExceptionHandler.ShowException(ex);
				} catch (LockViolationException ex) {
					ExceptionHandler.ShowException(ex);
				} catch (NetworkException ex) {
					ExceptionHandler.ShowException(ex);
				} catch (GeneralException ex) {
					ExceptionHandler.ShowException(ex);
				}
			}
		}

		/// <summary>
		/// The purchased parts are fetched for all selected items under the current view type, and
		/// the list is shown modally.
		/// </summary>
		private void OnViewPurchasedParts(List<IViewTag> items) {
			try {
				FormViewPurchasedParts frm = new FormViewPurchasedParts(m_oDataAccess.GetPurchaseParts(items, m_eCurrentViewType));

				frm.ShowDialog(this);
				frm.Close();
				frm.Dispose();
			} catch (ViewNotReadyException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (UserNotPermittedException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (LockViolationException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (NetworkException ex) {
				ExceptionHandler.ShowException(ex);
			} catch (GeneralException ex) {
				ExceptionHandler.ShowException(ex);
			}
		}

		/// <summary>
		/// Looks up the Schedule Sequence records belonging to the same
		/// sales order as the selected items and selects them when they
		/// differ from the current selection.
		/// </summary>
		/// <returns>True when the related records differ from the selection.</returns>
		private bool GetAssemblySequenceBySalesOrder(List<IViewTag> items, ref string SO,
			int ScheduleID, AssemblyStatus oAssemblyStatus) {
			// Only assembly, assembly-to-schedule and assembly-to-workcenter tags contribute
			// sequence ids. The count check compares against all items, though. Two selected rows
			// whose sales order has five sequences give true, and SetItems selects those five in
			// the grid. The sales order number comes back through the ref parameter.
			bool bShow = false;
			List<IViewTag> SelectedItems = items;
			List<int> oAssembSequenceIDs = new List<int>();
			List<int> Ids = new List<int>();
			for (int Index = 0; Index < SelectedItems.Count; Index++) {
				IViewTag tag = (IViewTag)SelectedItems[Index];
				if (tag is AssemblyViewTag || tag is AssemblyToScheduleViewTag || tag is AssemblyToWorkcenterViewTag) {
					oAssembSequenceIDs.Add(tag.SequenceID);
				}
			}
			Ids = m_oDataAccess.GetAssemblySequenceBySalesOrder(oAssembSequenceIDs, ref SO, ScheduleID, oAssemblyStatus);
			if (items.Count != Ids.Count) {
				bShow = true;
				allControl1.SetItems(Ids);
			} else {
				bShow = false;
			}
			return bShow;
		}

		/// <summary>
		/// Runs only when ReleaseRelatedWOBySO is set. On Yes, the caller's list is replaced
		/// through ref by the grid's new selection. On No the grid selection has already been
		/// widened by SetItems, but the caller's list stays the same.
		/// </summary>
		private void MultiSelectRelated(ref List<IViewTag> items, int ScheduleId, AssemblyStatus oAssemblyStatus) {
			if (m_oConfig.ReleaseRelatedWOBySO == true) {
				string cTempStr1 = "";
				if (GetAssemblySequenceBySalesOrder(items, ref cTempStr1, ScheduleId, oAssemblyStatus)) {
					if (CommonLibrary.ZALDETIABox.Show(
						"Do you want to release all related WorkOrder for this Sales Order # : " + cTempStr1 + " ?"
						 , "Warning", MessageBoxButtons.YesNo) == DialogResult.Yes) {
						items = allControl1.GetSelectedItems();
					}
					this.Refresh();
				}
			}
		}

		/// <summary>
		/// In the SalesOrder view each item's Number expands to every assembly sequence on the
		/// given schedule. Other views use each item's own SequenceID. The result is true when
		/// there is nothing to check, when no warnings were found, or when the warning dialog ended
		/// with OK. Any failure gives false.
		/// </summary>
		private bool ShowInventoryWarnings(List<IViewTag> items, int MasterScheduleID) {
			DialogResult result = DialogResult.OK;
			if (items.Count > 0) {
				List<int> SequenceIDs = new List<int>();
				foreach (IViewTag item in items) {
					if (m_eCurrentViewType == ViewTypes.SalesOrder) {
						foreach (AssemblySequence assemblySeq in m_oDataAccess.GetAssemblySequence(item.Number, MasterScheduleID)) {
							SequenceIDs.Add(Convert.ToInt32(assemblySeq.AssemblySequenceID));
						}
					} else
						SequenceIDs.Add(Convert.ToInt32(item.SequenceID));
				}

				if (SequenceIDs.Count > 0) {
					Guid oInstanceID = Guid.Empty;
					try {
						string cBackendName = "AssemblyInstanceID";
						// The ids are stored as session values under a new instance id, which the
						// warning form reads. The finally block deletes them whatever the outcome.
						oInstanceID = m_oDataAccess.AddSessionSpecificValues(SequenceIDs, cBackendName);

						FormShowInventoryWarning frmViewInventory = new FormShowInventoryWarning();
						frmViewInventory.DisplayPurchaseOrder += new DisplayPurchaseOrderHandler(
							OnDisplayPurchaseOrder);

						frmViewInventory.Initialize(oInstanceID, m_oConfig, m_oDataAccess, MasterScheduleID, m_clsAppObject);
						frmViewInventory.AppObject = m_clsAppObject;
						frmViewInventory.Icon = this.ParentForm.Icon;

						if (frmViewInventory.WarningsFound) {
							frmViewInventory.ShowDialog();
							result = frmViewInventory.DialogResult;
							frmViewInventory.Dispose();
						}
					} catch (Exception ex) {
						result = DialogResult.Cancel;
						ErrorHandler handle = new ErrorHandler(ex);
						handle.ShowDialog();
						handle.Dispose();
					} finally {
						m_oDataAccess.DeleteSessionSpecificValues(oInstanceID);
					}
				}
			}
			return result == DialogResult.OK;
		}

		/// <summary>
		/// The search is re-run only when the release succeeded and the caller asked for a refresh.
		/// </summary>
		private bool ReleaseToComplete(ArrayList SequenceIDs, ScheduleTypes oScheduleTypes, int ScheduleID, bool RefreshOnSuccess) {
			bool bResult = m_oDataAccess.ReleaseScheduleToComplete(SequenceIDs, m_clsAppObject.User.UserID,
				m_clsAppObject.User.MachineID,
				oScheduleTypes, ScheduleID);
			if (bResult && RefreshOnSuccess) {
				DoSearch();
			}
			return bResult;
		}

		/// <summary>
		/// The new view is kept only briefly, because DoSearch replaces m_oView with a fresh view
		/// preference.
		/// </summary>
		private void OnChangeView(IView view) {
			m_oView = view;

			DoSearch();
		}

		private void OnSort() {
			// This requires m_oView to be non-null. After a confirmed sort the page resets to 1,
			// so the new order starts from the first page.
			FormSort form = new FormSort(m_oView.GenerateSorterStructs(), m_oView.ViewSortFields);
			DialogResult result = form.ShowDialog(this);
			form.Close();
			form.Dispose();
			if (result == DialogResult.OK) {
				m_oView.Paging.PageNo = 1;
				DoSearch();
			}
		}

		private void OnRemoveOverridenSort() {
			DoSearch();
		}

		/// <summary>
		/// Returns the embedded control's current selection.
		/// </summary>
		private List<IViewTag> GetSelectedItems() {
			List<IViewTag> items = new List<IViewTag>();

			return allControl1.GetSelectedItems();
		}

		private List<IViewTag> CreateViewWithSelectedItemsWithArrayList() {
			List<IViewTag> items = new List<IViewTag>();

			items = allControl1.GetSelectedItems();

			return items;
		}

		/// <summary>
		/// Clones the current view and replaces its items with the selected tags, each wrapped in a
		/// new ViewItem. The columns and settings of m_oView are kept. It requires m_oView to be
		/// non-null.
		/// </summary>
		private IView CreateViewWithSelectedItems() {
			IView iView = m_oView.CloneMe();
			iView.ViewItems.Clear();
			List<IViewTag> items = new List<IViewTag>();

			items = allControl1.GetSelectedItems();
			for (int i = 0; i < items.Count; i++) {
				IViewTag item = (IViewTag)items[i];
				IViewItem viewItem = new ViewItem();
				viewItem.Tag = item;
				iView.ViewItems.Add(viewItem);
			}
			return iView;
		}

		private void btnFind_Click(object sender, EventArgs e) {

			TreeNode selectedFindNode = tvLaborPools.SelectedNode;

			// Focus moves to the other picker and back, ending on the one that had it. The search
			// then reads m_dtStartDate and m_dtEndDate, which the ValueChanged handlers keep
			// current.
			if (dtStartDate.Focused == true) {
				dtEndDate.Focus();
				dtStartDate.Focus();
			} else if (dtEndDate.Focused == true) {
				dtStartDate.Focus();
				dtEndDate.Focus();
			}

			SearchWrapper(selectedFindNode);
		}

		/// <summary>
		/// A null node does nothing. The pool is switched, the view reset and the highlight moved
		/// whenever the current pool is "All", the new node is "All", or the ids differ.
		/// Double-clicking the pool that is already current, for example pool 4 again, skips the
		/// reset and only searches. The second clause short-circuits before laborPool.LaborPoolID
		/// is read when the new node is "All".
		/// </summary>
		private void SearchWrapper(TreeNode selectedNode) {
			if (selectedNode != null) {
				LaborPool laborPool = (LaborPool)selectedNode.Tag;
				if (m_oCurrentLaborPool == null ||
						(laborPool == null && m_oCurrentLaborPool != null) ||
						(m_oCurrentLaborPool != null && laborPool.LaborPoolID != m_oCurrentLaborPool.LaborPoolID)) {
					m_oCurrentLaborPool = laborPool;
					// Forces a refresh of the columns in the Capacity View control
					m_oView = null;
					m_eCurrentViewType = ViewTypes.Capacity;
					SetViewType();

					tvLaborPools.BeginUpdate();

					// Removes the bold and colour from the previously highlighted node before
					// marking the new one.
					if (m_oSelectedNode != null) {
						m_oSelectedNode.BackColor = tvLaborPools.BackColor;
						m_oSelectedNode.NodeFont = new Font(tvLaborPools.Font, FontStyle.Regular);
					}

					selectedNode.BackColor = Color.LightBlue;
					selectedNode.NodeFont = new Font(tvLaborPools.Font, FontStyle.Bold);
					m_oSelectedNode = selectedNode;

					tvLaborPools.EndUpdate();
				}

				DoSearch();
				CallUpdateTitle();
			}
		}

		/// <summary>
		/// Raised by the embedded control and re-runs the search with the current settings.
		/// </summary>
		private void OnRefresh(object sender, EventArgs e) {

			DoSearch();
		}

		/// <summary>
		/// The getter builds a new snapshot from the controls on each read. The setter applies the
		/// supplied value to the controls straight away.
		/// </summary>
		[Browsable(false)]
		public TabPreference TabPreference {
			get {
				GetTabPreferences();
				return m_TabPreference;
			}
			set {
				m_TabPreference = value;
				SetTabPreferences();
			}
		}

		/// <summary>
		/// This sets the TabPreferences
		/// </summary>
		private void SetTabPreferences() {
			try {
				if (m_TabPreference != null) {
					if (m_TabPreference.String.Trim().Length > 0) {
						comboBoxTypeDate.SelectedIndex = Convert.ToInt32(m_TabPreference.String);
						m_eDateFilterType = (CapacityReportDate)comboBoxTypeDate.SelectedIndex;
					}

					if (m_TabPreference.String1.Trim().Length > 0) {
						dtStartDate.Value = Convert.ToDateTime(m_TabPreference.String1);
						m_dtStartDate = dtStartDate.Value;
					}

					if (m_TabPreference.String2.Trim().Length > 0) {
						dtEndDate.Value = Convert.ToDateTime(m_TabPreference.String2);
						m_dtEndDate = dtEndDate.Value;
					}
				}
			} catch { }
		}

		/// <summary>
		/// This gets the TabPreferences
		/// </summary>
		private void GetTabPreferences() {
			try {
				m_TabPreference = new TabPreference();
				m_TabPreference.CurrentTab = CurrentTab.CapacityTab;

				if (comboBoxTypeDate.SelectedItem != null) {
					m_TabPreference.String = comboBoxTypeDate.SelectedIndex.ToString();
				}

				m_TabPreference.String1 = dtStartDate.Value.ToShortDateString();
				m_TabPreference.String2 = dtEndDate.Value.ToShortDateString();
			} catch { }
		}

		/// <summary>
		/// The timer is created with the view from before the search. Nothing happens when no tree
		/// node is selected. Only the five listed exception types are handled here; any other,
		/// including the wrapper thrown by AbortThreadAll, leaves DoSearch after the cursor is
		/// reset.
		/// </summary>
		private void DoSearch() {
			using (ViewPerformanceTimer timer = new ViewPerformanceTimer("DoSearch", "Capacity tab search completed",
				m_oView, null)) {
				if (tvLaborPools.SelectedNode == null) {
					return;
				}

				RefreshTabStripPanelProgressBar("Searching data  ...");

				try {
					this.Refresh();

					this.Cursor = Cursors.WaitCursor;
					AbortThreadAll();
					allControl1.EnableMenuDisplay();

					// Update Data
					IView NewView = GetViewPreference();

					// 0 for the "All" node, matching GetViewPreference.
					int intLaborPoolId = 0;
					if (m_oCurrentLaborPool != null) {
						intLaborPoolId = m_oCurrentLaborPool.LaborPoolID;
					}

					m_oDataAccess.FillCapacityViewItems(NewView, m_dtStartDate, m_dtEndDate, m_eDateFilterType, intLaborPoolId, m_oCapacityAssemblyInstructions);

					// The filled preference replaces the old view. RefreshTabStripPanel, called
					// with a null view and CreateDummy true, then displays m_oView.
					m_oView = NewView;
					if (m_oView != null) {
						RefreshTabStripPanel(true, 1, null);
					}
				} catch (ViewNotReadyException ex) {
					ExceptionHandler.ShowException(ex);
				} catch (UserNotPermittedException ex) {
					ExceptionHandler.ShowException(ex);
				} catch (LockViolationException ex) {
					ExceptionHandler.ShowException(ex);
				} catch (NetworkException ex) {
					ExceptionHandler.ShowException(ex);
				} catch (GeneralException ex) {
					ExceptionHandler.ShowException(ex);
				} finally {
					this.Cursor = Cursors.Default;
				}

				SetFocusItems();
			}
		}

		/// <summary>
		/// Runs only once, guarded by the non-null check. Each child element becomes one
		/// instruction column. Name, InstructionName, PullFrom and ColumnType must all be present;
		/// an entry that lacks one is reported in a message box and skipped.
		/// </summary>
		private void LoadCustomCapacityAssemblyInstructions() {
			if (m_oCapacityAssemblyInstructions != null) {
				return;
			}

			m_oCapacityAssemblyInstructions = new Dictionary<int, ViewField>();

			Dictionary<int, ViewField> custAssemInstr = new Dictionary<int, ViewField>();

			XmlNode node = m_oConfig.GetLoadedXML("CapacityViewAssemblyInstructions");

			if (node != null) {
				foreach (XmlNode child in node.ChildNodes) {
					ViewField assemInstr = new ViewField();

					int counter = 99999;
					int intValue = -1;

					bool pullFromFound = false;
					bool columnTypeFound = false;

					assemInstr.FieldType = ViewFieldType.Instruction;

					foreach (XmlNode childNode in child.ChildNodes) {
						switch (childNode.Name) {
							case "Name":
								assemInstr.Name = childNode.InnerText;
								break;
							case "AssemblyName":
								assemInstr.AssemblyName = childNode.InnerText;
								break;
							case "InstructionName":
								assemInstr.BackendName = childNode.InnerText;
								break;
							case "PullFrom":
								// The parse ignores case. An unknown value throws and ends the
								// whole load.
								assemInstr.PullFrom = (ViewPullFrom)Enum.Parse(typeof(ViewPullFrom), childNode.InnerText, true);
								pullFromFound = true;
								break;
							case "ColumnType":
								// ColumnType is counted as found even if Type.GetType returns null
								// for the text.
								assemInstr.ColumnType = Type.GetType(childNode.InnerText);
								columnTypeFound = true;
								break;
							case "ColumnWidth":
								intValue = 70;
								// A width that does not parse leaves ColumnWidth unset.
								if (!int.TryParse(childNode.InnerText, out intValue)) {
									break;
								}
								assemInstr.ColumnWidth = intValue;
								break;
							case "OrderIndex":
								// Entries without a parsable OrderIndex use 99999 as their
								// starting key.
								intValue = 99999;
								if (int.TryParse(childNode.InnerText, out intValue)) {
									counter = intValue;
								}
								break;
						}
					}

					if (string.IsNullOrEmpty(assemInstr.Name) ||
						string.IsNullOrEmpty(assemInstr.BackendName) ||
						pullFromFound == false ||
						columnTypeFound == false) {
						MessageBox.Show("There is data missing from the following custom capacity view assembly instruction:"
							+ System.Environment.NewLine + assemInstr.Name + System.Environment.NewLine + assemInstr.AssemblyName + System.Environment.NewLine
							+ assemInstr.BackendName,
							"Custom Capacity View Assembly Instruction");
						continue;
					}

					// Equal order indexes are moved to the next free key. Two entries with index 5
					// get keys 5 and 6, and a later entry with index 6 then gets 7.
					while (custAssemInstr.Keys.Contains(counter)) {
						counter++;
					}

					custAssemInstr.Add(counter, assemInstr);
				}
			}

			// The entries are copied in ascending key order, which gives the column order.
			foreach (KeyValuePair<int, ViewField> current in custAssemInstr.OrderBy(i => i.Key)) {
				m_oCapacityAssemblyInstructions.Add(current.Key, current.Value);
			}
		}

		/// <summary>
		/// Must run after m_eCurrentViewType changes so that the embedded control builds matching
		/// columns.
		/// </summary>
		private void SetViewType() {
			allControl1.ViewType = m_eCurrentViewType;
		}

		#region delegates

		/// <summary>
		/// A call from a worker thread is passed to the UI thread with a synchronous Invoke, which
		/// runs this same method again there.
		/// </summary>
		public void RefreshTabStripPanelProgressBar(string Value) {
			if (this.InvokeRequired) {
				RefreshTabStripPanelProgressBarDelegate d = new RefreshTabStripPanelProgressBarDelegate(RefreshTabStripPanelProgressBar);
				this.Invoke(d, new object[] { Value });
			} else {
				allControl1.ProgressBar(Value);
			}
		}

		/// <summary>
		/// With CreateDummy true and no view given, the stored m_oView is displayed. Otherwise only
		/// the given view is used. A null result leaves the grid as it is.
		/// </summary>
		public void RefreshTabStripPanel(bool CreateDummy, int PageNumber, IView iView) {
			if (this.InvokeRequired) {
				RefreshTabStripPanelDelegate d = new RefreshTabStripPanelDelegate(RefreshTabStripPanel);
				this.Invoke(d, new object[] { CreateDummy, PageNumber, iView });
			} else {
				IView oView_new = null;
				if (CreateDummy == true) {
					if (iView == null) {
						oView_new = m_oView;
					} else {
						oView_new = iView;
					}
				} else {
					oView_new = iView;
				}

				if (oView_new != null) {
					allControl1.RefreshListView(oView_new, m_eCurrentViewType);
				}
			}
		}

		#endregion

		#region Background Workers
		/// <summary>
		/// Any failure while aborting is wrapped in a plain Exception named "AbortThreadAll". That
		/// type is not among those caught by the handlers in this control.
		/// </summary>
		private void AbortThreadAll() {
			try {
				if (m_Thread != null) {
					if (m_Thread.IsAlive) {
						m_Thread.Abort();
					}
					m_Thread = null;
				}
			} catch (Exception ex) {
				throw new Exception("AbortThreadAll", ex);
			}
		}
		#endregion
		/// <summary>
		/// Takes the embedded control's current view, which must be non-null. It searches only when
		/// a specific labor pool is current.
		/// </summary>
		private void tabSchedules_SelectedIndexChanged(object sender, EventArgs e) {
			m_oView = allControl1.View;
			allControl1.SetCurrentView(m_oView.Name);
			if (m_oCurrentLaborPool != null) {
				DoSearch();
			}
		}

		/// <summary>
		/// Besides the filter type, this also copies both picker values into the shared fields.
		/// </summary>
		private void comboxBoxTypeDate_SelectedIndexChanged(object sender, EventArgs e) {
			m_dtStartDate = dtStartDate.Value;
			m_dtEndDate = dtEndDate.Value;
			m_eDateFilterType = (CapacityReportDate)comboBoxTypeDate.SelectedIndex;
		}

		/// <summary>
		/// Keeps the end date from falling before the start. Moving the end raises
		/// dtEndDate_ValueChanged, which updates m_dtEndDate. The dates are then equal, so the
		/// handlers do not keep calling each other.
		/// </summary>
		private void dtStartDate_ValueChanged(object sender, EventArgs e) {
			m_dtStartDate = dtStartDate.Value;

			if (dtEndDate.Value < dtStartDate.Value) {
				dtEndDate.Value = dtStartDate.Value;
			}
		}

		/// <summary>
		/// The mirror of the start handler: an end date before the start pulls the start back to
		/// the same value.
		/// </summary>
		private void dtEndDate_ValueChanged(object sender, EventArgs e) {
			m_dtEndDate = dtEndDate.Value;

			if (dtEndDate.Value < dtStartDate.Value) {
				dtStartDate.Value = dtEndDate.Value;
			}
		}

		/// <summary>
		/// Only rebuilds the pool tree. No search runs until Find is clicked or a node is
		/// double-clicked.
		/// </summary>
		private void btnRefresh_Click(object sender, EventArgs e) {
			InitializeLaborPoolList();
		}

		private void tvLaborPools_NodeMouseDoubleClick(object sender, TreeNodeMouseClickEventArgs e) {
			TreeNode clickedNode = e.Node;
			SearchWrapper(clickedNode);
		}
		/// <summary>
		/// Shows or hides the legend and keeps the button's checked state in step. When the legend
		/// is shown, the splitter is placed 265 pixels above the bottom, so the legend gets that
		/// height less the splitter width.
		/// </summary>
		private void btnLegend_Click(object sender, EventArgs e) {
			this.splitLaborPoolLegend.Panel2Collapsed = !this.splitLaborPoolLegend.Panel2Collapsed;
			this.btnLegend.Checked = !this.splitLaborPoolLegend.Panel2Collapsed;

			if (!this.splitLaborPoolLegend.Panel2Collapsed) {
				this.splitLaborPoolLegend.SplitterDistance = (this.splitLaborPoolLegend.Height - 265);
			}
		}
		#endregion
	}
}
