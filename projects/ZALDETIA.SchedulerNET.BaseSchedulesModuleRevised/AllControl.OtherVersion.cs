/*
 * A Windows Forms user control that combines a list view control and a toolbar control into one
 * surface. Most public methods pass straight through to the list view. Initialize stores the
 * dependencies, hands them to both children and subscribes to their events. Each private On
 * handler then re-raises the matching public event with the same arguments. RefreshListView loads
 * new items into the list view and re-reads its View, which the View property returns from a
 * cached copy.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;


using ZALDETIA.InventoryManager;
using ZALDETIA.ApplicationObject;
using TormeVex.Scheduling;
using ZALDETIA.View;


namespace ZALDETIA.SchedulerNET
{


	public class AllControl : System.Windows.Forms.UserControl
	{
		public event ChangeViewEventHandler ChangeView;
		public event ZALDETIAColumnClickEventHandler ColumnClick;
		public event ExportReportXmlEventHandler ExportReportXml;
		public event DisplayReportsEventHandler DisplayReports;
		public event ViewEditWorkOrderEventHandler ViewEditWorkOrder;
		public event ShowModelEventHandler DisplayModel;
		public event System.EventHandler Refresh;
		public event System.EventHandler Barcoding;
		public event OnViewEditFilterEventHandler ViewEditFilter;
		public event SearchFilterEventHandler SearchFilter;
		public event OnSortHandler Sort;
		public event OnRemoveOverridenSortHandler RemoveOverridenSort;
        
		private clsApplicationObject m_clsAppObject;
		private InventoryManager.ApplicationObject m_InvAppObject;

		private BaseDataAccess	m_oDataAccess;
		private SchedulerConfiguration m_oConfig;
        
		private bool m_bEditMode ;
		
		
		private IView m_oView;

		private ViewTypes m_eViewType;

		private AssemblyStatus m_eCurrentStatus;

		private System.Collections.ArrayList m_alViewItems;

		#region Constructors and Destructors

		public AllControl()
		{
			InitializeComponent();
			// Both is the status handed to the list view when the controls are initialized, and
			// nothing in this control changes it afterwards.
			m_eCurrentStatus = AssemblyStatus.Both;
		}
		
		#endregion

		/// <summary>
		/// Set the schedule items into the list view
		/// </summary>
		public void SetItems(ArrayList ItemID)
		{ 
			baseListViewControl1.SetItems(ItemID);
		}

		public IView GetViewPreference(string gScheduleID)
		{
			// This overload always asks for the preference with the status flag set to true.
			return this.baseListViewControl1.GetViewPreference(gScheduleID,true);
		}

		public void ClearItems()
		{
			this.baseListViewControl1.ClearItems();
		}

		public void SetFocusItems()
		{
			this.baseListViewControl1.SetFocusItems();
		}

		public IView GetViewPreference(string gScheduleID,bool Status)
		{
			return this.baseListViewControl1.GetViewPreference(gScheduleID,Status);
		}

		public void DisableMenuDisplay()
		{
			this.baseListViewControl1.DisableMenu();
		}

		public void EnableMenuDisplay()
		{
			this.baseListViewControl1.EnableMenu();
		}

		#region Dispose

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

		#endregion

		/// <summary>
		/// Call this after the constructor, because InitializeComponent is what creates the two
		/// child controls used here. The items list given to the list view is whatever
		/// RefreshListView last cached, or null if it has not run yet.
		/// </summary>
		public void Initialize(clsApplicationObject ClsAppObject, BaseDataAccess oDataAccess, SchedulerConfiguration oConfig, bool editMode, ViewTypes viewType , InventoryManager.ApplicationObject InvAppObject)
		{
			m_clsAppObject = ClsAppObject;
			m_InvAppObject = InvAppObject;
			m_oDataAccess = oDataAccess;
			m_oConfig = oConfig;
			m_bEditMode = editMode;
			m_eViewType = viewType;
			InitializeControls();
		}

		public void RefreshControl(string scheduleID, string scheduleViewID)
		{
		}


		public void RefreshListView(System.Collections.ArrayList alViewItems , ViewTypes viewType , string scheduleID , string scheduleViewID)
		{
            // The items are kept so that a later Initialize hands the same list to the list view.
            m_alViewItems = alViewItems;
			m_eViewType = viewType;
			this.baseListViewControl1.RefreshListView(m_alViewItems,m_eViewType, scheduleID , scheduleViewID);
			// View is read again here because the View property serves this cached reference.
			// Without this line, callers would see the list view's View as it was at
			// initialization.
			m_oView = baseListViewControl1.View;
		}

		public IView View
		{
			get{return m_oView;}
		}

		
		public void StartSearch()
		{
			this.baseListViewControl1.StartSearch();
		}

		public System.Collections.ArrayList GetSelectedItems()
		{
			return baseListViewControl1.GetSelectedItems();
		}

		public System.Collections.ArrayList GetAllItems()
		{
			return baseListViewControl1.GetAllItems();
		}

		public void SetCurrentView(string currentView)
		{
			baseListViewControl1.SetCurrentView(currentView);
		}

		public void UpdateMenuItem(bool showMoveItem)
		{
			baseListViewControl1.UpdateMenuItem(showMoveItem);
		}

		private BaseListViewControl baseListViewControl1;
		private BaseToolBarControl baseToolBarControl1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public void SaveUserPreferences(System.Collections.ArrayList alColumns)
		{
			baseListViewControl1.SaveUserPreferences(alColumns);
		}

		public ArrayList SorterObjects
		{	
			get
			{
				return baseListViewControl1.SorterObjects;				
			}
		}

		/// <summary>
		/// Initialize all the controls on the form
		/// </summary>
		private void InitializeControls()
		{
			
			{
				// The list view receives the current status, view type and cached items as they
				// stand at this moment.
				baseListViewControl1.Initialize(m_clsAppObject,m_oDataAccess, m_alViewItems, m_eCurrentStatus, m_eViewType, m_InvAppObject);
				baseToolBarControl1.Initialize(m_clsAppObject);
			}

			// Subscriptions are added on every call. If Initialize runs twice, each child event
			// reaches its public event twice.
			baseListViewControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(OnViewEditWorkOrder);
			baseListViewControl1.ColumnClick += new ZALDETIAColumnClickEventHandler(OnColumnClick);
			baseListViewControl1.ViewEditFilter += new OnViewEditFilterEventHandler(OnViewEditFilter);

			baseToolBarControl1.ReportXmlButtonClick += new ExportReportXmlEventHandler(OnExportReportXml);
			baseToolBarControl1.ReportButtonClick +=new DisplayReportsEventHandler(OnDisplayReports);

			baseListViewControl1.Sort += new OnSortHandler(OnSort);
			baseListViewControl1.RemoveOverridenSort += new OnRemoveOverridenSortHandler(OnRemoveOverridenSort);

			baseToolBarControl1.RefreshClick +=new EventHandler(OnRefresh);
			baseToolBarControl1.BarcodingClick += new EventHandler(OnScanBarcode);
			baseListViewControl1.SearchFilter +=new SearchFilterEventHandler(OnSearchFilter);
			m_oView = baseListViewControl1.View;
		}

		#region Component Designer generated code
		
		/// <summary>
		/// The toolbar is docked at the top with a height of 48. The list view starts at y 52 and
		/// is anchored on all four sides. In the 912 by 528 control it spans x 8 to 856 and y 52 to
		/// 488. That keeps margins of 56 on the right and 40 at the bottom as the control is
		/// resized.
		/// </summary>
		private void InitializeComponent()
		{
			this.baseListViewControl1 = new BaseListViewControl();
			this.baseToolBarControl1 = new BaseToolBarControl();
			this.SuspendLayout();
			// 
			// baseListViewControl1
			// 
			this.baseListViewControl1.Anchor = ((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right;
			this.baseListViewControl1.Location = new System.Drawing.Point(8, 52);
			this.baseListViewControl1.Name = "baseListViewControl1";
			this.baseListViewControl1.Size = new System.Drawing.Size(848, 436);
			this.baseListViewControl1.TabIndex = 0;
			// 
			// baseToolBarControl1
			// 
			this.baseToolBarControl1.Dock = System.Windows.Forms.DockStyle.Top;
			this.baseToolBarControl1.Name = "baseToolBarControl1";
			this.baseToolBarControl1.Size = new System.Drawing.Size(912, 48);
			this.baseToolBarControl1.TabIndex = 1;
			// 
			// AllControl
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.baseToolBarControl1,
																		  this.baseListViewControl1});
			this.Name = "AllControl";
			this.Size = new System.Drawing.Size(912, 528);
			this.ResumeLayout(false);

		}
		#endregion


		
		void OnViewEditWorkOrder(IViewTag Tag)
		{
			// The event is raised only when something has subscribed; otherwise the list view's
			// request is dropped.
			if( ViewEditWorkOrder != null)
			{
				ViewEditWorkOrder(Tag);
			}
		}


		void OnSort()
		{
			if(Sort != null)
				Sort();
		}

		void OnRemoveOverridenSort()
		{
			if(RemoveOverridenSort != null)
				RemoveOverridenSort();
		}

		void OnColumnClick(int ColumnNumber, SortOrder Order)
		{
			// The column number and sort order pass through unchanged, so subscribers see the list
			// view's own values.
			if(ColumnClick != null)
				ColumnClick(ColumnNumber, Order);

		}

		void OnExportReportXml()
		{
			if(ExportReportXml != null)
				ExportReportXml();
		}

		void OnDisplayReports()
		{
			if(DisplayReports != null)
				DisplayReports();
		}

		private void OnRefresh(object sender, EventArgs e)
		{
			// The toolbar's sender and arguments are forwarded as they are, so handlers see the
			// toolbar as the sender rather than this control.
			if(Refresh != null)
				Refresh(sender, e);
		}

		private void OnScanBarcode(object sender, EventArgs e)
		{
			if(Barcoding != null)
				Barcoding(sender, e);
		}

		private void OnViewEditFilter(ArrayList oView, ref byte Button)
		{
			// Button is passed by reference through both handlers, so a value set by a subscriber
			// is what the list view reads after the call returns.
			if(ViewEditFilter != null)
				ViewEditFilter(oView, ref Button);
		}

		private void OnSearchFilter(object Object, ref byte Button)
		{
			// As with the filter handler, a subscriber's change to Button flows back to the list
			// view.
			if(SearchFilter != null)
				SearchFilter(Object, ref Button);
		}

	}
}
