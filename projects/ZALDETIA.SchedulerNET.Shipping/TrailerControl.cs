/*
 * Lists the trucks returned by GetAllTrucks in a six-column list view, with Add, Edit and Delete
 * toolbar buttons. Initialize must be called first: it stores the application and data-access
 * objects, loads the trucks into m_alTrucks, resets the sort state, fills the view and applies
 * user permissions. Add and edit go through the AddEditTrailer dialog. On OK the truck is saved
 * through the data layer, the cached list is updated, and the view is rebuilt from that list.
 * RefreshControl reloads the list from the data layer, and column clicks install a comparer that
 * flips direction when the same column is clicked again.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using TormeVex;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET;


namespace ZALDETIA.SchedulerNET.Shipping
{
	/// <summary>
	/// Summary description for TrailerControl.
	/// </summary>
	public class TrailerControl : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// These indexes follow the header order and the order in which PopulateListView adds
		/// subitems, and they also index m_oTypes.
		/// </summary>
		private const int NAME_COL		= 0;
		private const int VIN_NUMBER_COL	= 1;
		private const int PLATE_NUMBER_COL	= 2;
		private const int SIZE_COL		= 3;
		private const int TYPE_COL		= 4;
		private const int CAPACITY_COL	= 5;
		
        
		/// <summary>
		/// Permission flags start false, so the buttons stay disabled until SetUserSecurity reads
		/// the user's rights.
		/// </summary>
		private bool				m_bbtnAdd;
		private bool				m_bbtnEdit;
		private bool				m_bbtnDelete;
		private ZALDETIA.ApplicationObject.clsApplicationObject	m_clsAppObject;
		private ZALDETIA.SchedulerNET.BaseDataAccess		m_oDataAccess;
		private ZALDETIA.SchedulerNET.TruckList			m_alTrucks;

		/// <summary>
		/// The last sorted column and its direction, which lvTrailers_ColumnClick uses to decide
		/// whether to toggle or reset.
		/// </summary>
		private int				m_iColumn;
		private SortOrder		m_eSortOrder;
		/// <summary>
		/// Per-column value types passed to the comparer; only Capacity is typed as double.
		/// </summary>
		private Type[]			m_oTypes;

		private System.Windows.Forms.ToolBar	toolBar1;
		private System.Windows.Forms.ColumnHeader	columnHeader1;
		private System.Windows.Forms.ColumnHeader	columnHeader2;
		private System.Windows.Forms.ColumnHeader	columnHeader3;
		private System.Windows.Forms.ColumnHeader	columnHeader4;
		private System.Windows.Forms.ColumnHeader	columnHeader5;
		private System.Windows.Forms.ColumnHeader	columnHeader6;
		private System.Windows.Forms.ListView		lvTrailers;
		private System.Windows.Forms.ToolBarButton	btnAdd;
		private System.Windows.Forms.ToolBarButton	btnEdit;
		private System.Windows.Forms.ToolBarButton	btnDelete;

		
		private System.ComponentModel.Container components = null;

		// constructor
		public TrailerControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
        }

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


		public void Initialize(
			ZALDETIA.ApplicationObject.clsApplicationObject	ClsAppObject,
			ZALDETIA.SchedulerNET.BaseDataAccess		dataAccess)
		{
			
			m_clsAppObject = ClsAppObject;
			m_oDataAccess = dataAccess;
			// Initialize must run before RefreshControl or any toolbar action, since those use
			// m_oDataAccess and m_alTrucks directly.
			m_alTrucks = m_oDataAccess.GetAllTrucks();
			
			InitializeListView();
			PopulateListView();
			SetUserSecurity();

		}

		/// <summary>
		/// Set control's enable based on the application user security level
		/// </summary>
		private void SetUserSecurity()
		{	
			// When m_clsAppObject is null, the flags keep their current values, which are false on
			// the first call, and the buttons follow them.
			SetSecurityToControl();

			if(m_clsAppObject != null)
			{
				m_bbtnAdd= BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpAddTrail");
				m_bbtnEdit = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpEditTrail");
				m_bbtnDelete = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPShpDeleteTrail");
			}
			SetSecurityToControl();	
		}

		/// <summary>
		/// Set Security 
		/// </summary>
		private void SetSecurityToControl()
		{
			btnAdd.Enabled = m_bbtnAdd;
			btnEdit.Enabled = m_bbtnEdit;
			btnDelete.Enabled = m_bbtnDelete;
		}

		public void RefreshControl()
		{
			m_alTrucks = m_oDataAccess.GetAllTrucks();
			PopulateListView();
		}

		#region Initialization

		private void InitializeListView()
		{

			m_iColumn = NAME_COL;
			m_eSortOrder = SortOrder.Ascending;

			// Sized CAPACITY_COL+1 = 6, one type for each column.
			m_oTypes = new Type[CAPACITY_COL+1];
			m_oTypes[NAME_COL] = typeof(string);
			m_oTypes[VIN_NUMBER_COL] = typeof(string);
			m_oTypes[PLATE_NUMBER_COL] = typeof(string);
			m_oTypes[SIZE_COL] = typeof(string);
			m_oTypes[TYPE_COL] = typeof(string);
			m_oTypes[CAPACITY_COL] = typeof(double);

			lvTrailers.BeginUpdate();
            
			lvTrailers.Items.Clear();

			lvTrailers.EndUpdate();
		}
		private void PopulateListView()
		{
			
			lvTrailers.BeginUpdate();
            
			lvTrailers.Items.Clear();

			// An empty truck list leaves the view cleared and empty.
			if(m_alTrucks.Count>0)
			{
				foreach( Truck oTruck in m_alTrucks)
				{
					ListViewItem lvItem = new ListViewItem(oTruck.Name);
					lvItem.SubItems.Add(oTruck.VinNumber);
					lvItem.SubItems.Add(oTruck.PlateNumber);
					lvItem.SubItems.Add(oTruck.Size);
					lvItem.SubItems.Add(oTruck.Type);
					lvItem.SubItems.Add(oTruck.Capacity.ToString());
					// The Truck is kept in Tag so that edit and delete act on the same object
					// reference held in m_alTrucks.
					lvItem.Tag = oTruck;
					lvTrailers.Items.Add(lvItem);
				}

			}
			lvTrailers.EndUpdate();
		}

		#endregion

		#region Methods

		private void AddTrailer()
		{
			Truck oTruck = new Truck();
			AddEditTrailer dlgAddTrailer = new AddEditTrailer();
			dlgAddTrailer.Initialize(oTruck, false);

			DialogResult dlgResult = dlgAddTrailer.ShowDialog(this);

			if(dlgResult == DialogResult.OK)
			{
				// The cached list is changed only after AddSmartTruck returns, which keeps the
				// view in step with what was saved.
				m_oDataAccess.AddSmartTruck(oTruck);
				m_alTrucks.Add(oTruck);
				PopulateListView();
			}
		}

		private void EditTrailer()
		{
			if(lvTrailers.SelectedItems.Count <= 0) 
				return;
			ListViewItem lvItem = lvTrailers.SelectedItems[0];
			Truck oSelectedTruck = (Truck)lvItem.Tag;
			// The dialog edits a clone, so Cancel leaves the listed truck untouched; on OK the
			// clone replaces the original at its index.
			Truck oTruck = oSelectedTruck.CloneMe();

			AddEditTrailer dlgAddTrailer = new AddEditTrailer();
			dlgAddTrailer.Initialize(oTruck, true);

			DialogResult dlgResult = dlgAddTrailer.ShowDialog(this);

			if(dlgResult == DialogResult.OK)
			{
				m_oDataAccess.AddSmartTruck(oTruck);
				m_alTrucks[m_alTrucks.IndexOf(oSelectedTruck)] = oTruck;
				PopulateListView();
			}         
		}
		private void DeleteTrailer()
		{
			if(lvTrailers.SelectedItems.Count <= 0) 
				return;
			ListViewItem lvItem = lvTrailers.SelectedItems[0];
			Truck oTruck = (Truck)lvItem.Tag;
			DialogResult dlgResult = ZALDETIABox.Show( "Do you want to delete Trailer - " +oTruck.Name+ " ?", "Warning", MessageBoxButtons.YesNo);

			if(dlgResult == DialogResult.Yes)
			{	
				// The truck is deleted from the data layer first, then removed from the cache, and
				// the view is rebuilt.
				m_oDataAccess.DeleteTruck(oTruck);
				m_alTrucks.Remove(oTruck);
				PopulateListView();

			}
		}

		#endregion

		#region Windows Form Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.btnAdd = new System.Windows.Forms.ToolBarButton();
			this.btnEdit = new System.Windows.Forms.ToolBarButton();
			this.btnDelete = new System.Windows.Forms.ToolBarButton();
			this.lvTrailers = new System.Windows.Forms.ListView();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader6 = new System.Windows.Forms.ColumnHeader();
            this.SuspendLayout();
			// 
			// toolBar1
			// 
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.btnAdd,
																						this.btnEdit,
																						this.btnDelete});
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(592, 39);
			this.toolBar1.TabIndex = 4;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// btnAdd
			// 
			this.btnAdd.Text = "Add";
			// 
			// btnEdit
			// 
			this.btnEdit.Text = "Edit";
			// 
			// btnDelete
			// 
			this.btnDelete.Text = "Delete";
			// 
			// lvTrailers
			// 
			this.lvTrailers.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						 this.columnHeader1,
																						 this.columnHeader2,
																						 this.columnHeader3,
																						 this.columnHeader4,
																						 this.columnHeader5,
																						 this.columnHeader6});
			this.lvTrailers.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lvTrailers.FullRowSelect = true;
			this.lvTrailers.Location = new System.Drawing.Point(0, 39);
			this.lvTrailers.Name = "lvTrailers";
			this.lvTrailers.Size = new System.Drawing.Size(592, 481);
			this.lvTrailers.TabIndex = 5;
			this.lvTrailers.View = System.Windows.Forms.View.Details;
			this.lvTrailers.ItemActivate += new System.EventHandler(this.lvTrailers_ItemActivate);
			this.lvTrailers.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvTrailers_ColumnClick);
			// 
			// columnHeader1
			// 
			this.columnHeader1.Text = "Name";
			this.columnHeader1.Width = 100;
			// 
			// columnHeader2
			// 
			this.columnHeader2.Text = "VIN #";
			this.columnHeader2.Width = 100;
			// 
			// columnHeader3
			// 
			this.columnHeader3.Text = "Plate #";
			this.columnHeader3.Width = 80;
			// 
			// columnHeader4
			// 
			this.columnHeader4.Text = "Size";
			this.columnHeader4.Width = 80;
			// 
			// columnHeader5
			// 
			this.columnHeader5.Text = "Type";
			this.columnHeader5.Width = 80;
			// 
			// columnHeader6
			// 
			this.columnHeader6.Text = "Capacity";
			// 
			// TrailerControl
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.lvTrailers,
																		  this.toolBar1});
			this.Name = "TrailerControl";
			this.Size = new System.Drawing.Size(592, 520);
			this.ResumeLayout(false);

		}
		#endregion
	
		#region Events

		private void lvTrailers_ItemActivate(object sender, System.EventArgs e)
		{
			// Activating a row edits it only with edit permission, matching the state of the Edit
			// button.
			if(m_bbtnEdit)
			{
				EditTrailer();
			}
		}

		private void lvTrailers_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			// e.Column indexes m_oTypes, which has one entry for each of the six columns.
			Type oType = m_oTypes[e.Column];

			// For example, clicking Name twice sorts ascending, then descending; clicking Capacity
			// next resets to ascending on that column.
			if(e.Column != m_iColumn)
			{
				m_iColumn = e.Column;
				m_eSortOrder = SortOrder.Ascending;
			}
			else
			{
				if(m_eSortOrder == SortOrder.Ascending)
					m_eSortOrder = SortOrder.Descending;
				else  
					m_eSortOrder = SortOrder.Ascending;
			}

			// Assigning a new comparer makes the ListView re-sort its items at once.
			lvTrailers.ListViewItemSorter = new ListViewItemComparer(e.Column, m_eSortOrder, oType);
		}

		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{

			// Any button other than Add or Edit falls through to delete.
			if(e.Button == this.btnAdd )
			{
				//add new truck
				this.AddTrailer();
			}
			else if(e.Button == this.btnEdit )
			{
				// edit
				this.EditTrailer();
			}
			else
			{
				//delete
				this.DeleteTrailer();
			}
		}

		#endregion

	
	}
}
