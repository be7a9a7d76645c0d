/*
 * CompleteControl stacks a toolbar docked at the top over a list view and acts as a single facade
 * for both. Initialize stores the application objects, data access, configuration, edit mode and
 * view type, then hands them to the children and subscribes to their events. Most public methods
 * pass straight through to the list view, while child events are re-raised through this control's
 * own events, each only when a subscriber is attached. The report buttons are wired in
 * InitializeComponent, but the other child events are forwarded only after Initialize has run.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.View;


using ZALDETIA.InventoryManager;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for CompleteControl.
	/// </summary>
	public class CompleteControl : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Null until Initialize; InitializeControls passes it to both the list view and the
		/// toolbar.
		/// </summary>
		private ZALDETIA.ApplicationObject.clsApplicationObject				m_clsAppObject                      = null;
		private ZALDETIA.InventoryManager.ApplicationObject			m_InvAppObject                      = null;

		public event ChangeViewEventHandler				                   ChangeView                           = null;
		public event ZALDETIAColumnClickEventHandler 			               ColumnClick                          = null;        
        /// <summary>
        /// Raised from the toolbar's report XML button, which InitializeComponent wires, so it can
        /// fire even if Initialize was never called.
        /// </summary>
        public event ExportReportXmlEventHandler                           ExportReportXml                          = null;
        public event DisplayReportsEventHandler                            DisplayReports                         = null;
		public event ViewEditWorkOrderEventHandler      	               ViewEditWorkOrder                    = null;
		public event SearchFilterEventHandler			                   SearchFilter                     = null;
		public event OnSortHandler						                   Sort								= null;
		public event OnRemoveOverridenSortHandler		                   RemoveOverridenSort				= null;
		public event ShowModelEventHandler                                 DisplayModel                     = null;        
		/// <summary>
		/// Refresh and Barcoding hand on the toolbar's sender and EventArgs unchanged, so
		/// subscribers see the toolbar as the sender.
		/// </summary>
		public event System.EventHandler                                   Refresh                          = null;
		public event System.EventHandler                                   Barcoding                        = null;        



		//**************************************************************************
		//*** NON-VISUAL COMPONENTS
		//**************************************************************************
		#region Predefined code

        private BaseDataAccess							            m_oDataAccess                          = null;
        /// <summary>
        /// Stored by Initialize but not read elsewhere in this class.
        /// </summary>
        private SchedulerConfiguration                              m_oConfig                        = null;
		private bool                                                m_bEditMode                          = false;
        /// <summary>
        /// Cached copy of the list view's View, taken at the end of InitializeControls and of each
        /// RefreshListView; the View property returns this cache rather than asking the list view
        /// again.
        /// </summary>
        private ZALDETIA.View.IView                                      m_oView                            = null;
        private ZALDETIA.View.ViewTypes                                  m_eViewType                          = ViewTypes.Undefined;
        /// <summary>
        /// Set to Current by the constructor and passed to the list view during InitializeControls.
        /// </summary>
        private AssemblyStatus                                      m_eCurrentStatus                     = AssemblyStatus.Undefined;
        /// <summary>
        /// Null until RefreshListView supplies items, so the list view's Initialize receives null
        /// when Initialize is called before any refresh.
        /// </summary>
        private System.Collections.ArrayList                        m_alViewItems                        = null;

        private BaseListViewControl                                 baseListViewControl1;
        private BaseToolBarControl                                  baseToolBarControl1;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		#endregion

		/// <summary>
		/// Pass On event
		/// </summary>
		public event OnViewEditFilterEventHandler ViewEditFilter=null;

	
	
		/// <summary> 
		/// Get the current view preferences
		/// </summary>
		/// <returns>IView</returns>
		public ZALDETIA.View.IView GetViewPreference(string gScheduleID)
		{
			// Same as the two-argument overload with Status set to true.
			return baseListViewControl1.GetViewPreference(gScheduleID, true);
		}

		/// <summary> 
		/// Get the current view preferences
		/// </summary>
		/// <param name="gScheduleID"></param>
		/// <param name="Status"></param>
		/// <returns>IView</returns>
		public ZALDETIA.View.IView GetViewPreference(string gScheduleID, bool Status)
		{

			return baseListViewControl1.GetViewPreference(gScheduleID, Status);
		}
		/// <summary>
		/// disable menu display
		/// </summary>
	
			public void DisableMenuDisplay()
			{
				baseListViewControl1.DisableMenu();
			}

		/// <summary>
		/// enable menu display
		/// </summary>
	
		public void EnableMenuDisplay()
		{
			baseListViewControl1.EnableMenu();
		}


        #region Constructor/Destructor

        public CompleteControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();            
            // Set after InitializeComponent so the status is in place before Initialize hands it
            // to the list view.
            m_eCurrentStatus = AssemblyStatus.Current;
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Only a managed dispose releases the components container; the two child controls are
            // in Controls and are disposed through the base class.
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }
        #endregion Constructor/Destructor

		#region INITIALIZATION FUNCTIONS
		
		
		//=========================================================================
		/// <summary>
		/// Initialize the control.
		/// </summary>
		/// <param name="ClsAppObject">ZALDETIA.ApplicationObject.clsApplicationObject</param>
        /// <param name="oDataAccess">BaseDataAccess</param>
        /// <param name="oConfig">SchedulerConfiguration</param>
        /// <param name="editMode">bool</param>
        /// <param name="viewType">ZALDETIA.View.ViewType</param>
		/// <param name="InvAppObject">ZALDETIA.InventoryManager.ApplicationObject</param>
        /// <returns>void</returns>
        public void Initialize(ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject, BaseDataAccess oDataAccess, SchedulerConfiguration oConfig, bool editMode, ViewTypes viewType, ZALDETIA.InventoryManager.ApplicationObject InvAppObject)
        {
            // References are stored before InitializeControls runs because that method reads these
            // fields to initialize the children.
            m_clsAppObject = ClsAppObject;
            m_oDataAccess = oDataAccess;
            m_oConfig = oConfig;
            m_bEditMode = editMode;
            m_eViewType = viewType;

			m_InvAppObject = InvAppObject;

			// Each call adds the child event handlers again with +=, so calling Initialize twice
			// would raise every forwarded event twice; call it once.
			InitializeControls();
		}

		
		//=========================================================================
		/// <param name="scheduleID">string</param>
		/// <param name="scheduleViewID">string</param>
		/// <returns>void</returns>
		public void RefreshControl(string scheduleID, string scheduleViewID)
		{
		
		}
		
		/// <summary>
		/// Clear the list items
		/// </summary>
		public void ClearItems()
		{
			baseListViewControl1.ClearItems();
		
		
		}

		/// <summary>
		/// Set focus on the list items
		/// </summary>
		public void SetFocusItems()
		{
			baseListViewControl1.SetFocusItems();
		}

		/// <summary>
		/// Refresh the list view
		/// </summary>
		public void RefreshListView(System.Collections.ArrayList alViewItems, ViewTypes viewType, string scheduleID, string scheduleViewID)
		{
			// The items and view type are kept so the fields stay in step with what the list view
			// is showing.
			m_alViewItems = alViewItems;
            m_eViewType = viewType;

			baseListViewControl1.RefreshListView(m_alViewItems, m_eViewType, scheduleID, scheduleViewID);

			// Read only after the list view has rebuilt itself, so the cached view matches the new
			// items and view type.
			m_oView = baseListViewControl1.View;
		}


		/// <summary>
		/// current view
		/// </summary>
        public ZALDETIA.View.IView View
        {
            get{ return m_oView;}
        }

		/// <summary>
		/// start the search
		/// </summary>
		public void StartSearch()
		{

			baseListViewControl1.StartSearch();
		}

		/// <summary>
		/// Get selected item
		/// </summary>
		/// <returns>ArrayList</returns>
		public System.Collections.ArrayList GetSelectedItems()
		{
			return baseListViewControl1.GetSelectedItems();
		}
		
		/// <summary>
		/// Get all items
		/// </summary>
		/// <returns>ArrayList</returns>
		public System.Collections.ArrayList GetAllItems()
		{
			return baseListViewControl1.GetAllItems();
		}

		/// <summary>
		/// Set Current view
		/// </summary>
		/// <param name="currentView"></param>
		public void SetCurrentView(string currentView)
		{
            baseListViewControl1.SetCurrentView(currentView);
		}

		/// <summary>
		/// Update the Menu item
		/// </summary>
		/// <param name="showMoveItem"></param>
		public void UpdateMenuItem(bool showMoveItem)
		{
			baseListViewControl1.UpdateMenuItem(showMoveItem);
		}
		/// <summary>
		/// Save user preferences
		/// </summary>
		/// <param name="alColumns"></param>
		public void SaveUserPreferences(System.Collections.ArrayList alColumns)
		{
			baseListViewControl1.SaveUserPreferences(alColumns);
		}

		/// <summary>
		/// Get the sorter list
		/// </summary>
		public System.Collections.ArrayList SorterObjects
		{
			get{ return baseListViewControl1.SorterObjects;}
		}


		//=========================================================================
		/// <summary>
		/// Initialize the child controls.
		/// </summary>
		/// <returns>void</returns>
        private void InitializeControls()
        {
			// The children are initialized before any handlers are attached, so events raised
			// during their own setup are not forwarded.
			baseListViewControl1.Initialize(m_clsAppObject, m_oDataAccess, m_alViewItems, m_eCurrentStatus, m_eViewType,  m_InvAppObject);
			baseToolBarControl1.Initialize(m_clsAppObject);

			// Each child event is routed to a private handler that re-raises the public event of
			// the same kind.
			baseListViewControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(OnViewEditWorkOrder);
			baseListViewControl1.Sort += new OnSortHandler(OnSort);
			baseListViewControl1.RemoveOverridenSort += new OnRemoveOverridenSortHandler(OnRemoveOverridenSort);
			baseListViewControl1.ViewEditFilter += new OnViewEditFilterEventHandler(OnViewEditFilter);

          // The toolbar's refresh and barcoding clicks arrive here as plain EventHandler events.
          baseToolBarControl1.RefreshClick += new System.EventHandler(OnRefresh);
		  baseToolBarControl1.BarcodingClick += new System.EventHandler(OnScanBarcode);

			baseListViewControl1.SearchFilter += new SearchFilterEventHandler(OnSearchFilter);
            // Caches the list view's initial View so the View property works before the first
            // RefreshListView.
            m_oView = baseListViewControl1.View;
        }
		#endregion


        #region EVENT HANDLERS
          //*****************************Report TOOLBAR **************************************
        /// <summary>
        /// ReportXmlButtonClick Event
        /// </summary>
        private void OnExportReportXml()
        {
            // Raising an event with no subscribers would throw a NullReferenceException, so every
            // forwarder checks for null first.
            if (ExportReportXml != null)
            {
                ExportReportXml();
            }
        }

		/// <summary>
		/// ReportButtonClick Event
		/// </summary>
		private void OnDisplayReports()
		{
			if (DisplayReports != null)
			{
				DisplayReports();
			}
		}
		#region Predefined code

        /// <summary>
        /// The toolbar is docked at the top with a height of 48, and the list view starts at y 52,
        /// anchored on all four sides so it grows with the control beneath the toolbar.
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
            this.baseToolBarControl1.ReportXmlButtonClick += new ExportReportXmlEventHandler(this.OnExportReportXml);
            this.baseToolBarControl1.ReportButtonClick += new DisplayReportsEventHandler(this.OnDisplayReports);
            // 
            // CompleteControl
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.baseToolBarControl1,
                                                                          this.baseListViewControl1});
            this.Name = "CompleteControl";
            this.Size = new System.Drawing.Size(912, 528);
            this.ResumeLayout(false);
        }
		#endregion
		#endregion EVENT HANDLERS

	
		//*******************************SEARCH*********************************
		/// <summary>
		/// set the list items
		/// </summary>
		/// 
		public void SetItems(System.Collections.ArrayList ItemID)
		{
			// Passes the item list through unchanged for the list view to display.
			baseListViewControl1.SetItems(ItemID);

		}

		/// <summary>
		/// SearchFilter Event - Handles the Ok button click
		/// or the Filter button click
		/// </summary>
		/// <param name="Object"></param>
		/// <param name="Button"></param>
		private void OnSearchFilter(object Object, ref byte Button)
		{
			// Button is passed by ref, so a value a subscriber assigns flows back to the list view
			// that raised the event; if no one subscribes, Button keeps the value the list view
			// sent.
			if (SearchFilter != null)
			{
				SearchFilter(Object, ref Button);
			}
		}

		//************************VIEW EDIT WORKORDER******************************
		private void OnViewEditWorkOrder(IViewTag Tag)
		{
			// Hands on the list view's tag for the item to view or edit, without inspecting it.
			if (ViewEditWorkOrder != null)
			{
				ViewEditWorkOrder(Tag);
			}
		}
	

		//************************SORT====================*************************
		/// <summary>
		/// Delegate the Sort event
		/// </summary>
		private void OnSort()
		{
			// Sort and RemoveOverridenSort carry no arguments; subscribers read any sorter state
			// through SorterObjects.
			if (Sort != null)
			{
				Sort();
			}
		}

		/// <summary>
		/// Delegate the remove Sort in mainschedule event
		/// </summary>
		/// 
		private void OnRemoveOverridenSort()
		{
			if (RemoveOverridenSort != null)
			{
				RemoveOverridenSort();
			}
		}


		/// <summary>
		/// Forwards the toolbar's refresh click; reloading the data is left to the subscriber.
		/// </summary>
		private void OnRefresh(object sender, System.EventArgs e)
		{
			if (Refresh != null)
			{
				Refresh(sender, e);
			}
		}

		/// <summary>
		/// Forwards the toolbar's barcoding click to the Barcoding event.
		/// </summary>
		private void OnScanBarcode(object sender, System.EventArgs e)
		{
			if (Barcoding != null)
			{
				Barcoding(sender, e);
			}
		}

		/// <summary>
		/// Like OnSearchFilter, the ref Button lets the ViewEditFilter subscriber report its choice
		/// back to the list view through this relay.
		/// </summary>
		private void OnViewEditFilter(System.Collections.ArrayList oView, ref byte Button)
		{
			if (ViewEditFilter != null)
			{
				ViewEditFilter(oView, ref Button);
			}
			
		}


    }
}
