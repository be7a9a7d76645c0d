/*
 * A Windows Forms user control that lists shipping line items in a details list view whose columns
 * and rows come from an IView object. Initialize must be called once before anything else: it
 * stores the data access and configuration, fixes the configurator types, builds the default
 * shipping view and shows a placeholder row. UpdateViewItems stores the status, filter and
 * view-status criteria, shows a searching row, has the data access fill the view, then renders the
 * view's items with checkboxes. Checkbox state is copied into each item's LineItemViewTag so it
 * survives re-rendering when a column is sorted and is seen by the view when it builds report XML.
 * The context menu checks or unchecks all rows and swaps the current view for one chosen in a
 * dialog.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.Shipping
{
	public class BaseShippingListViewControl : System.Windows.Forms.UserControl
	{
		public event OnChangeStatusHandler ChangeStatus;
		public event OnChangeShipDateHandler ChangeShipDate;
		public event OnSplitWorkOrdersHandler SplitWorkOrders;
		public event OnRefreshWorkOrdersHandler RefreshWorkOrders;
		/// <summary>
		/// Raised with the current view's Name after the change-view dialog closes.
		/// </summary>
		public event OnChangeCurrentViewHandler ChangeCurrentView;

		//ApplicationObject
		private clsApplicationObject m_clsAppObject;

		//IView
		private ZALDETIA.View.IView m_oView;

		// ZALDETIA.SchedulerNET Members (Configurator Type is CimView MachineView PackView)
		private ArrayList m_oConfiguratorTypes;
		/// <summary>
		/// Null until UpdateViewItems runs; RefreshView treats null or empty as "no search yet" and
		/// shows the start placeholder instead of querying.
		/// </summary>
		private	ArrayList m_oScheduledStatus;
		/// <summary>
		/// Stored with the status list and view status so RefreshView can run the same query again.
		/// </summary>
		private FilterList m_oFilters;
		private ShipmentViewStatus m_oCurrentShipmentView;

		/// <summary>
		/// Set by Initialize; every query and view lookup goes through it, so it must be set before
		/// the list is used.
		/// </summary>
		private BaseDataAccess m_oDataAccess;
		private SchedulerConfiguration m_oConfig;

		//ListView
		private int m_iSortColumn;
		private SortOrder m_eSortOrder;

		private System.Windows.Forms.ListView lvWorkOrders;
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.ContextMenu cmListView;
		private System.Windows.Forms.MenuItem miSelectAll;
		private System.Windows.Forms.MenuItem miDeselectAll;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.StatusBar sbListView;
		private System.Windows.Forms.StatusBarPanel sbpEmpty;
		private System.Windows.Forms.StatusBarPanel sbpCheckedItems;
		private System.Windows.Forms.StatusBarPanel sbpAllItems;
		private System.Windows.Forms.MenuItem miChangeStatus;
		private System.Windows.Forms.MenuItem miChangeShipDate;
		private System.Windows.Forms.MenuItem miSplitWorkOrder;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.MenuItem miChangeCurrentView;
		private System.ComponentModel.IContainer components;

		#region Constructor/Destructor

		/// <summary>
		/// Only builds the child controls; Initialize must follow, because the list methods need
		/// the view and at least one column.
		/// </summary>
		public BaseShippingListViewControl()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{

				if (components != null) 
				{
					components.Dispose();
				}
				
			}
			base.Dispose( disposing );
		}

		#endregion
		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(BaseShippingListViewControl));
			this.lvWorkOrders = new System.Windows.Forms.ListView();
			this.cmListView = new System.Windows.Forms.ContextMenu();
			this.miSelectAll = new System.Windows.Forms.MenuItem();
			this.miDeselectAll = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.miChangeStatus = new System.Windows.Forms.MenuItem();
			this.miChangeShipDate = new System.Windows.Forms.MenuItem();
			this.miSplitWorkOrder = new System.Windows.Forms.MenuItem();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.sbListView = new System.Windows.Forms.StatusBar();
			this.sbpEmpty = new System.Windows.Forms.StatusBarPanel();
			this.sbpCheckedItems = new System.Windows.Forms.StatusBarPanel();
			this.sbpAllItems = new System.Windows.Forms.StatusBarPanel();
			this.panel1 = new System.Windows.Forms.Panel();
			this.menuItem2 = new System.Windows.Forms.MenuItem();
			this.miChangeCurrentView = new System.Windows.Forms.MenuItem();
			((System.ComponentModel.ISupportInitialize)(this.sbpEmpty)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sbpCheckedItems)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.sbpAllItems)).BeginInit();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// lvWorkOrders
			// 
			this.lvWorkOrders.AllowDrop = true;
			this.lvWorkOrders.CheckBoxes = true;
			this.lvWorkOrders.ContextMenu = this.cmListView;
			this.lvWorkOrders.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lvWorkOrders.FullRowSelect = true;
			this.lvWorkOrders.Name = "lvWorkOrders";
			this.lvWorkOrders.Size = new System.Drawing.Size(512, 258);
			this.lvWorkOrders.SmallImageList = this.imageList1;
			this.lvWorkOrders.TabIndex = 0;
			this.lvWorkOrders.View = System.Windows.Forms.View.Details;
			this.lvWorkOrders.DragDrop += new System.Windows.Forms.DragEventHandler(this.lvWorkOrders_DragDrop);
			this.lvWorkOrders.DragEnter += new System.Windows.Forms.DragEventHandler(this.lvWorkOrders_DragEnter);
			this.lvWorkOrders.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvWorkOrders_ColumnClick);
			this.lvWorkOrders.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lvWorkOrders_ItemDrag);
			// 
			// cmListView
			// 
			this.cmListView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.miSelectAll,
																					   this.miDeselectAll,
																					   this.menuItem1,
																					   this.miChangeStatus,
																					   this.miChangeShipDate,
																					   this.miSplitWorkOrder,
																					   this.menuItem2,
																					   this.miChangeCurrentView});
			// 
			// miSelectAll
			// 
			this.miSelectAll.Index = 0;
			this.miSelectAll.Text = "Select All";
			this.miSelectAll.Click += new System.EventHandler(this.miSelectAll_Click);
			// 
			// miDeselectAll
			// 
			this.miDeselectAll.Index = 1;
			this.miDeselectAll.Text = "Deselect All";
			this.miDeselectAll.Click += new System.EventHandler(this.miDeselectAll_Click);
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 2;
			this.menuItem1.Text = "-";
			// 
			// miChangeStatus
			// 
			this.miChangeStatus.Index = 3;
			this.miChangeStatus.Text = "Change Status... (Checked Items)";
			this.miChangeStatus.Click += new System.EventHandler(this.miChangeStatus_Click);
			// 
			// miChangeShipDate
			// 
			this.miChangeShipDate.Index = 4;
			this.miChangeShipDate.Text = "Change Ship Date... (Checked Items)";
			this.miChangeShipDate.Click += new System.EventHandler(this.miChangeShipDate_Click);
			// 
			// miSplitWorkOrder
			// 
			this.miSplitWorkOrder.Index = 5;
			this.miSplitWorkOrder.Text = "Split Work Order... (Checked Items)";
			this.miSplitWorkOrder.Click += new System.EventHandler(this.miSplitWorkOrder_Click);
			// 
			// imageList1
			// 
			this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// sbListView
			// 
			this.sbListView.Location = new System.Drawing.Point(0, 258);
			this.sbListView.Name = "sbListView";
			this.sbListView.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
																						  this.sbpEmpty,
																						  this.sbpCheckedItems,
																						  this.sbpAllItems});
			this.sbListView.ShowPanels = true;
			this.sbListView.Size = new System.Drawing.Size(512, 22);
			this.sbListView.SizingGrip = false;
			this.sbListView.TabIndex = 2;
			// 
			// sbpEmpty
			// 
			this.sbpEmpty.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
			this.sbpEmpty.Width = 292;
			// 
			// sbpCheckedItems
			// 
			this.sbpCheckedItems.Text = "Checked Items: 0";
			this.sbpCheckedItems.Width = 110;
			// 
			// sbpAllItems
			// 
			this.sbpAllItems.Text = "Total Items: 0";
			this.sbpAllItems.Width = 110;
			// 
			// panel1
			// 
			this.panel1.AutoScroll = true;
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.lvWorkOrders});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(512, 258);
			this.panel1.TabIndex = 3;
			// 
			// menuItem2
			// 
			this.menuItem2.Index = 6;
			this.menuItem2.Text = "-";
			// 
			// miChangeCurrentView
			// 
			this.miChangeCurrentView.Index = 7;
			this.miChangeCurrentView.Text = "Change Current View...";
			this.miChangeCurrentView.Click += new System.EventHandler(this.miChangeCurrentView_Click);
			// 
			// BaseShippingListViewControl
			// 
			this.AutoScroll = true;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel1,
																		  this.sbListView});
			this.Name = "BaseShippingListViewControl";
			this.Size = new System.Drawing.Size(512, 280);
			((System.ComponentModel.ISupportInitialize)(this.sbpEmpty)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sbpCheckedItems)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.sbpAllItems)).EndInit();
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		#region Initialization Functions

		/// <summary>
		/// Entry point for all initialization.
		/// </summary>
		/// <param name="ClsAppObject">ApplicationObject.</param>
		/// <param name="dataAccess">DataAccess.</param>
		/// <param name="config">Configuration.</param>
		public void Initialize(clsApplicationObject ClsAppObject, BaseDataAccess dataAccess, SchedulerConfiguration config)
		{
			m_clsAppObject = ClsAppObject;
			m_oDataAccess = dataAccess;
			m_oConfig = config;

			//Initialize ListView
			m_iSortColumn = -1;
			// A sort column of -1 matches no clicked column, so the first click on any column
			// always sorts ascending.
			m_eSortOrder = SortOrder.None;

			// This fixed list of configurator types is passed to every GetLineItemViewItems query.
			m_oConfiguratorTypes = new ArrayList();
			m_oConfiguratorTypes.Add(ConfiguratorTypes.CimView);
			m_oConfiguratorTypes.Add(ConfiguratorTypes.MachineView);
			m_oConfiguratorTypes.Add(ConfiguratorTypes.PackView);

			InitializeListView();
		}

		/// <summary>
		/// Initializes all components used by the list view.
		/// </summary>
		private void InitializeListView()
		{
			//Generate the default ShippingView
			m_oView = ShippingView.GenerateDefaultView(m_oDataAccess.SchedulerConfiguration.UseFENMEROSchema);			

			// Columns must exist before items, because InitializeListViewItems sets the width of
			// Columns[0].
			InitializeListViewColumns();
			InitializeListViewItems();
		}

		/// <summary>
		/// Initializes all Columns in the list view.
		/// </summary>
		private void InitializeListViewColumns()
		{
			lvWorkOrders.BeginUpdate();

			lvWorkOrders.Columns.Clear();

			// With no view the list is left without columns.
			if(m_oView != null)
			{
				lvWorkOrders.Columns.AddRange(m_oView.GetColumnHeaders());
			}

			lvWorkOrders.EndUpdate();
		}

		/// <summary>
		/// Initializes all items in the list view.
		/// </summary>
		private void InitializeListViewItems()
		{
			lvWorkOrders.BeginUpdate();

			lvWorkOrders.Items.Clear();

			// Widened so the placeholder text fits in the first column.
			lvWorkOrders.Columns[0].Width = 200;

			// New search requested first time - Should be empty
			ListViewItem oItemsFound = new ListViewItem("Enter search criteria to begin.");
			lvWorkOrders.Items.Add(oItemsFound);

			// Checkboxes are turned off so the placeholder row cannot be checked.
			lvWorkOrders.CheckBoxes = false;
			sbListView.Panels[1].Text = "Checked Items: 0";
			sbListView.Panels[2].Text = "Total Items: 0";

			lvWorkOrders.EndUpdate();
		}

		#endregion

		#region Update Functions

		/// <summary>
		/// Entry point for all item updates.
		/// </summary>
		/// <param name="status">List of statuses to show.</param>
		/// <param name="filters">List of filters to apply.</param>
		/// <param name="viewStatus">Shipping View Status to apply.</param>
		public void UpdateViewItems(ArrayList status, FilterList filters, ShipmentViewStatus viewStatus)
		{
			// The old rows are replaced by a "Searching..." row before the query runs.
			StartSearching();

			// Criteria are kept so RefreshView can repeat the same search later.
			m_oScheduledStatus = status;
			m_oFilters = filters;
			m_oCurrentShipmentView = viewStatus;

			GenerateListViewItems();
		}

		/// <summary>
		/// Function to generate a XML Report document based on current ListView.
		/// </summary>
		/// <param name="checkedItemsOnly">If true the XML report will be generated with checked items only.</param>
		public string GenerateViewXML(bool checkedItemsOnly)
		{
			// Checkbox state is pushed into the item tags first so the view sees the current
			// checks when checkedItemsOnly filters the report.
			SaveViewCheckedState();
			return m_oView.GenerateReportXml(checkedItemsOnly);			
		}

		public ArrayList GenerateViewItemsXML(bool checkedItemsOnly)
		{
			SaveViewCheckedState();
			return m_oView.GenerateReportXmlPerViewItem(checkedItemsOnly);
		}

		/// <summary>
		/// Function to refresh the current view.
		/// </summary>
		public void RefreshView()
		{
			// Reinitialize columns
			InitializeListViewColumns();

			// Refresh
			if(m_oScheduledStatus == null || m_oScheduledStatus.Count == 0)
			{
				InitializeListViewItems();
			}
			else		
			{
				// Queries data access again with the stored criteria, so the current view is
				// loaded before it is rendered.
				GenerateListViewItems();
			}
		}

		/// <summary>
		/// Function to show searching in the ListView.
		/// </summary>
		private void StartSearching()
		{
			lvWorkOrders.BeginUpdate();

			lvWorkOrders.Items.Clear();

			//Show Searching
			ListViewItem oItemsFound = new ListViewItem("Searching...");
			lvWorkOrders.Columns[0].Width = 170;
			lvWorkOrders.Items.Add(oItemsFound);

			lvWorkOrders.EndUpdate();
		}

		/// <summary>
		/// Function to update ListView in the main view.
		/// </summary>
		private void GenerateListViewItems()
		{
			// The data access fills m_oView in place; nothing is returned here, and the view is
			// then read back by RefreshListViewItems.
			m_oDataAccess.GetLineItemViewItems(m_oView, m_oConfiguratorTypes, m_oScheduledStatus, m_oCurrentShipmentView, m_oFilters);
			RefreshListViewItems();
		}

		/// <summary>
		/// Function to add the work orders found to the ListView.
		/// </summary>
		private void RefreshListViewItems()
		{
			// Rebuilt from the view each time, so any sort comparer added in
			// lvWorkOrders_ColumnClick decides the row order.
			ArrayList oViewItems = m_oView.GenerateListViewItemCollection();

			lvWorkOrders.BeginUpdate();

			// Restores the first column width from the view's own headers, undoing the 170 or 200
			// set for placeholder rows.
			lvWorkOrders.Columns[0].Width = m_oView.GetColumnHeaders()[0].Width;
			lvWorkOrders.Items.Clear();

			// A null or empty collection falls through to a "No results found." row with
			// checkboxes off.
			if(oViewItems != null  && oViewItems.Count > 0)
			{
				for(int i = 0; i < oViewItems.Count; i++)
				{
					lvWorkOrders.Items.Add((ListViewItem)oViewItems[i]);
				}
			
				lvWorkOrders.CheckBoxes = true;

				sbListView.Panels[1].Text = "Checked Items: 0";
				// For example, 25 items from the view give "Total Items: 25", while the checked
				// count restarts at 0.
				sbListView.Panels[2].Text = "Total Items: " + lvWorkOrders.Items.Count;
			}
			else
			{
				//No works orders found.
				ListViewItem oItemsFound = new ListViewItem("No results found.");
				lvWorkOrders.Items.Add(oItemsFound);
				lvWorkOrders.CheckBoxes = false;

				sbListView.Panels[1].Text = "Checked Items: 0";
				sbListView.Panels[2].Text = "Total Items: 0";
			}

			lvWorkOrders.EndUpdate();
		}

		/// <summary>
		/// Function to save the checked state of all items in the view.
		/// </summary>
		private void SaveViewCheckedState()
		{
			if(lvWorkOrders.Items != null)
			{
				foreach(ListViewItem lItem in lvWorkOrders.Items)
				{
					// A row's Tag is either null (placeholder rows) or a LineItemViewTag; any other
					// Tag type makes this cast throw.
					LineItemViewTag oViewTag = (LineItemViewTag)lItem.Tag;
					// Placeholder rows have a null Tag and are skipped.
					if(oViewTag != null)
					{
						oViewTag.Checked = lItem.Checked;
					}
				}
			}
		}

		/// <summary>
		/// Function to load the checked state of all items in the view.
		/// </summary>
		private void LoadViewCheckedState()
		{
			if(lvWorkOrders.Items != null)
			{
				foreach(ListViewItem lItem in lvWorkOrders.Items)
				{
					LineItemViewTag oViewTag = (LineItemViewTag)lItem.Tag;
					// Used after re-rendering on sort to copy each tag's saved state back onto its
					// checkbox.
					lItem.Checked = oViewTag.Checked;
				}
			}
		}

		/// <summary>
		/// Function to clear the saved checked state of all items in the view.
		/// </summary>
		private void ClearSavedViewCheckedState()
		{
			if(lvWorkOrders.Items != null)
			{
				foreach(ListViewItem lItem in lvWorkOrders.Items)
				{
					LineItemViewTag oViewTag = (LineItemViewTag)lItem.Tag;
					// Resets the saved state of every row to unchecked without touching the
					// visible checkboxes.
					oViewTag.Checked = false;
				}
			}
		}
		#endregion

		#region Batch Update Functions

		private void EditStatus()
		{
		}

		private void EditShipDate()
		{
		}

		private void SplitWorkOrder()
		{
			
		}


		#endregion

		#region Event Handlers

		private void lvWorkOrders_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			// Sorting only runs with two or more rows; a single row may be the placeholder, which
			// has no tag.
			if(lvWorkOrders.Items.Count > 1)
			{
				// Saved before re-rendering because RefreshListViewItems replaces all rows with
				// the view's items.
				SaveViewCheckedState();

				// Example: clicking column 2 three times gives Ascending, Descending, Ascending;
				// then clicking column 3 starts again at Ascending.
				if(m_iSortColumn == e.Column)
				{
					// Toggle sort order
					if(m_eSortOrder == SortOrder.Ascending)
					{
						m_eSortOrder = SortOrder.Descending;
					}
					else
					{
						m_eSortOrder = SortOrder.Ascending;
					}
				}
				else
				{
					m_eSortOrder = SortOrder.Ascending;
				}

				m_iSortColumn = e.Column;

				// Earlier sort columns are cleared, so only the last clicked column orders the
				// rows.
				m_oView.ClearSortColumns();

				// The comparer comes from the view for the clicked column index, with true meaning
				// ascending.
				IComparer oComparer = m_oView.GetFieldIComparer(e.Column, m_eSortOrder == SortOrder.Ascending);
				m_oView.AddSortColumn(oComparer);

				RefreshListViewItems();
				// Restores the checks saved before sorting onto the newly built rows.
				LoadViewCheckedState();
			}
		}
       
		private void lvWorkOrders_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
		{

		}

		private void lvWorkOrders_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{

		}

		private void lvWorkOrders_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
		{

		}
		#endregion

		#region Context Menu Handlers
		private void miSelectAll_Click(object sender, System.EventArgs e)
		{
			// Checks every row in the list, including a placeholder row if one is shown.
			for(int i = 0; i < lvWorkOrders.Items.Count; i++)
			{
				ListViewItem lItem = lvWorkOrders.Items[i];
				lItem.Checked = true;
			}
		}

		private void miDeselectAll_Click(object sender, System.EventArgs e)
		{
			for(int i = 0; i < lvWorkOrders.Items.Count; i++)
			{
				ListViewItem lItem = lvWorkOrders.Items[i];
				lItem.Checked = false;
			}		
		}

		private void miChangeStatus_Click(object sender, System.EventArgs e)
		{
			EditStatus();
		}

		private void miChangeShipDate_Click(object sender, System.EventArgs e)
		{
			EditShipDate();
		}

		private void miSplitWorkOrder_Click(object sender, System.EventArgs e)
		{
			SplitWorkOrder();
		}

		private void miChangeCurrentView_Click(object sender, System.EventArgs e)
		{
			// Only views of the Shipping type are offered in the dialog.
			ArrayList oViewCollection = m_oDataAccess.GetAllViews(ViewTypes.Shipping);

			ZALDETIA.SchedulerNET.FormChangeView oFormChangeView = new ZALDETIA.SchedulerNET.FormChangeView(oViewCollection);
			oFormChangeView.Text = "Change View";
			// The dialog opens with the current view selected.
			oFormChangeView.SelectedView = m_oView;
			oFormChangeView.ShowDialog(this);

			if(oFormChangeView.DialogResult == DialogResult.OK)
			{
				m_oView = oFormChangeView.SelectedView;

				// An ID equal to the empty GUID string marks the built-in default view, which is
				// generated rather than loaded.
				if(m_oView.ID == System.Guid.Empty.ToString())
				{
					m_oView = ShippingView.GenerateDefaultView(m_oDataAccess.SchedulerConfiguration.UseFENMEROSchema);
				}
				else
				{
					// Other views are loaded again by ID through the data access rather than used
					// as the dialog returned them.
					m_oView = m_oDataAccess.GetView(m_oView.ID);
				}

				// Rebuilds the columns for the new view and repeats the stored search, or shows
				// the start placeholder if none was run.
				RefreshView();
			}

			oFormChangeView.Dispose();

			// Raised whether the dialog ended with OK or not, passing the name of whichever view
			// is current.
			if(ChangeCurrentView != null)
			{
				ChangeCurrentView(m_oView.Name);
			}

		}
		#endregion


	}
}
