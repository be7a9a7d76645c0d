/*
 * A WinForms user control that pairs a toolbar with a list view of pending schedule items and
 * mostly relays calls and events between them and its host. Initialize must run after
 * construction: it stores the application object, data access and configuration, wires the list
 * view and toolbar events, then applies the release permission. List view and toolbar events are
 * re-raised as this control's own events when a subscriber exists. Refresh and release go straight
 * to m_oMainSchedulesControl, which is used without a null check, so the host has to assign it
 * before those buttons are clicked.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.View;
using TormeVex;
using TormeVex.Scheduling;
using TenTec.Windows.iGridLib;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
	/// <summary>
	/// Summary description for PendingControl.
	/// </summary>
	public class PendingControl : UserControl
	{
		private ApplicationObject.clsApplicationObject m_clsAppObject = null;
		/// <summary>
		/// Whether the user may release to WIP. It stays false until SetUserSecurity looks it up,
		/// and EnabledButton combines it with the caller's flag.
		/// </summary>
		private bool m_bbtnRelease;
		private BaseDataAccess m_oDataAccess;
		SchedulerConfiguration m_oConfig;
		private bool m_bEditMode;
        public event ZALDETIA.View.ChangeLocationEventHandler ChangeLocation;
		public event ZALDETIA.View.ViewPurchasedPartsEventHandler ViewPurchasedParts;
		public event ExportReportXmlEventHandler ExportReportXml;
		public event DisplayReportsEventHandler DisplayReports;
		public event ViewEditWorkOrderEventHandler ViewEditWorkOrder;
		public event ShowModelEventHandler DisplayModel;
		public event ZALDETIA.View.OnAddItemEventHandler AddItem;
		public event EventHandler Barcoding;
		public event ZALDETIA.View.LoadBalanceEventHandler LoadBalance;
        public event ZALDETIA.View.MarkAsBackOrderEventHandler MarkAsBackOrder;
        public event RunMachinesEventHandler RunMachinesEvent;
		public event CancelEventHandler ContextMenuScriptOpen;
		private ViewTypes m_eViewType;
		/// <summary>
		/// Set to None in the constructor and handed to the list view in InitializeControls.
		/// </summary>
		private AssemblyStatus m_eCurrentStatus;

		private BaseToolBarControl baseToolBarControl1;
		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.Panel pnlMain;
		private System.Windows.Forms.Panel pnlListView;
		internal BaseListViewControl baseListViewControl1;
		private System.Windows.Forms.Panel pnlToolBar;
		internal MainSchedulesControl m_oMainSchedulesControl;


		#region Constructor
		public PendingControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			this.m_eCurrentStatus = AssemblyStatus.None;

		}
		#endregion

		#region Dispose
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

		#region Initialize
		/// <summary>
		/// Fields are stored before InitializeControls because that step reads m_oConfig and passes
		/// the other values on; a null oConfig throws there. Security is applied last, once the
		/// toolbar is initialized.
		/// </summary>
		public void Initialize( ApplicationObject.clsApplicationObject ClsAppObject ,BaseDataAccess oDataAccess, SchedulerConfiguration oConfig, bool editMode, ViewTypes viewType)
		{
			m_clsAppObject = ClsAppObject;
			m_oDataAccess = oDataAccess;
			m_oConfig = oConfig;
			m_bEditMode = editMode;
			m_eViewType = viewType;
			InitializeControls();
			SetUserSecurity();

		}
		#endregion

		#region ViewType
		/// <summary>
		/// The setter pushes the new type to the list view when it exists. RefreshListView writes
		/// the field directly and does not use this setter.
		/// </summary>
		public ViewTypes ViewType
		{
			get { return m_eViewType;}
			set 
			{
				m_eViewType = value;
				if(this.baseListViewControl1 != null)
				{
					this.baseListViewControl1.ViewType = this.m_eViewType;
				}
			}
		}
		#endregion

        #region LastUsedSchedule
        public MasterSchedule LastUsedSchedule { get; set; }
        #endregion

		#region HasData
		public bool HasData()
		{
			// True once the list view holds a view, for example after RefreshListView has supplied
			// one.
			return this.baseListViewControl1.View != null;
		}
		#endregion

		#region SetUserSecurity
		/// <summary>
		/// The first SetSecurityToControl applies the current flag, which is false on the first
		/// run, so release starts disabled. With no application object the lookup is skipped and
		/// the flag keeps its earlier value. The second call applies the looked-up permission.
		/// </summary>
		private void SetUserSecurity()
		{
			SetSecurityToControl();
			if(m_clsAppObject != null)
			{
				m_bbtnRelease = (BaseDataAccess.GetUserSecurity(
					m_clsAppObject.User, "MPSchReleaseToWIPBatch"));
			}
			SetSecurityToControl();
		}

		private void SetSecurityToControl()
		{
			baseToolBarControl1.SetReleaseEnabled(m_bbtnRelease);
		}
		#endregion

		#region SetFocusItems
		public void SetFocusItems()
		{
			this.baseListViewControl1.SetFocusItems();
		}
		#endregion
		#region GetViewPreference
		/// <summary>
		/// Both overloads without a Status argument pass true to the list view; the three-argument
		/// overload passes Status through unchanged.
		/// </summary>
		public IView GetViewPreference (int gScheduleID)
		{
			return this.baseListViewControl1.GetViewPreference(gScheduleID, true);
		}
		public IView GetViewPreferenceRelatedSchedule(int gScheduleID)
		{
			return this.baseListViewControl1.GetViewPreferenceRelatedSchedule(gScheduleID, true);
		}
		// Function to get Views related to the release or true views
		public IView GetViewPreference (int gScheduleID,bool Status)
		{
			return this.baseListViewControl1.GetViewPreference(gScheduleID,Status);
		}
		#endregion

		#region EnableMenuDisplay
		public void EnableMenuDisplay()
		{
			this.baseListViewControl1.EnableMenu();
		}
		#endregion
		#region EnabledButton
		/// <summary>
		/// The flag is inverted. Passing true disables release. Passing false enables it only if
		/// the user has the release permission. Example: enabled false and m_bbtnRelease true gives
		/// release on; enabled false and no permission gives release off.
		/// </summary>
		public void EnabledButton(bool enabled)
		{
			baseToolBarControl1.SetReleaseEnabled(!enabled && m_bbtnRelease);
		}
		#endregion
		#region RefreshListView
		/// <summary>
		/// The view type is stored here as well, so the ViewType getter reports the type of the
		/// last refresh.
		/// </summary>
		public void RefreshListView( IView oIView, ViewTypes viewType, int scheduleID, int scheduleViewID, bool CreateDummy,int PageNumber)
		{
			this.m_eViewType = viewType;
			this.baseListViewControl1.RefreshListView( oIView, this.m_eViewType, scheduleID, scheduleViewID, CreateDummy,PageNumber);
		}
		#endregion
		#region StartSearch
		public void StartSearch()
		{
			this.baseListViewControl1.StartSearch();
		}
		#endregion
		#region GetSelectedItems
		public List<IViewTag> GetSelectedItems()
		{
			return this.baseListViewControl1.GetSelectedItems();
		}
		#endregion
		#region SetCurrentView

		public void SetCurrentView(string currentView)
		{
			this.baseListViewControl1.SetCurrentView(currentView);
		}
		#endregion
		#region SaveUserPreferences
		public void SaveUserPreferences(ArrayList alColumns)
		{
			this.baseListViewControl1.SaveUserPreferences(alColumns);
		}
		#endregion

		public ArrayList SorterObjects {get {return this.baseListViewControl1.SorterObjects;} }

		#region InitializeControls

		/// <summary>
		/// The list view is initialized before its events are hooked and before its tool strip
		/// items are moved onto the toolbar. Handlers are added and never removed, so each call to
		/// Initialize attaches another set.
		/// </summary>
		private void InitializeControls()
		{
			this.baseListViewControl1.Initialize(m_clsAppObject, this.m_oDataAccess, this.m_eCurrentStatus, this.m_eViewType, this.m_oConfig);
            this.baseListViewControl1.ChangeLocation += new ZALDETIA.View.ChangeLocationEventHandler(this.OnChangeLocation);
			this.baseListViewControl1.ViewPurchasedParts += new ZALDETIA.View.ViewPurchasedPartsEventHandler(this.OnViewPurchasedParts);
			this.baseListViewControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(OnViewEditWorkOrder);
			this.baseListViewControl1.AddItem += new ZALDETIA.View.OnAddItemEventHandler(OnAddItem);
			this.baseListViewControl1.LoadBalance += new ZALDETIA.View.LoadBalanceEventHandler(OnLoadBalance);
            this.baseListViewControl1.MarkAsBackOrder += new ZALDETIA.View.MarkAsBackOrderEventHandler(OnMarkAsBackOrder);
			this.baseToolBarControl1.Initialize(m_clsAppObject);
			this.baseToolBarControl1.ReportXmlButtonClick += new ExportReportXmlEventHandler( OnExportReportXml );
			this.baseToolBarControl1.ReportButtonClick += new DisplayReportsEventHandler( OnDisplayReports );
			this.baseToolBarControl1.ModelButtonClick += new ModelEventHandler(OnDisplayModel);
			this.baseToolBarControl1.RefreshClick +=  new EventHandler( OnRefresh);
			this.baseToolBarControl1.BarcodingClick +=new EventHandler(OnScanBarcode);
			this.baseToolBarControl1.ReleaseClick +=  new EventHandler( OnReleaseClick);
			this.baseToolBarControl1.MoveUpClick += new EventHandler(baseToolBarControl1_MoveUpClick);
            this.baseToolBarControl1.MoveDownClick += new EventHandler(baseToolBarControl1_MoveDownClick);
			this.baseListViewControl1.ContextMenuScriptOpen += new CancelEventHandler(baseListViewControl1_ContextMenuScriptOpen);
            this.baseToolBarControl1.RunMachinesEvent += baseToolBarControl1_RunMachinesEvent;
			this.baseToolBarControl1.SetMachinesVisibility(true);
			this.baseToolBarControl1.SetReleaseVisibility(true);
			// The server-refresh button is shown only when background views for pending schedules
			// are enabled (count above zero). The same threshold gates the cache update in
			// OnReleaseClick.
			if (m_oConfig.MaxNumberOfBackgroundViewsSchedulesPending > 0 )
			{
				baseToolBarControl1.SetServerRefreshVisibility(true);
			}
			this.baseToolBarControl1.SetMoveUpVisibility(true);
			this.baseToolBarControl1.SetMoveDownVisibility(true);
			this.baseToolBarControl1.AddItems(this.baseListViewControl1.GetToolStripItems());
		}

        /// <summary>
        /// Like the other relays, this raises the public event only if something subscribed;
        /// otherwise the list view's request is dropped.
        /// </summary>
        private void OnMarkAsBackOrder(List<IViewTag> viewItems)
        {
            if (MarkAsBackOrder != null)
            {
                MarkAsBackOrder(viewItems);
            }
        }

        /// <summary>
        /// The incoming source is ignored; subscribers always receive SchedulerBar.
        /// </summary>
        void baseToolBarControl1_RunMachinesEvent(ScheduleControlSource source)
        {
            if (RunMachinesEvent != null)
            {
                RunMachinesEvent(ScheduleControlSource.SchedulerBar);
            }
        }

		/// <summary>
		/// Move up and move down act on the list view directly and raise no event from this
		/// control.
		/// </summary>
		void baseToolBarControl1_MoveDownClick(object sender, EventArgs e)
		{
			this.baseListViewControl1.MoveDown();
		}

		void baseToolBarControl1_MoveUpClick(object sender, EventArgs e)
		{
			this.baseListViewControl1.MoveUp();
		}

		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			pnlMain = new System.Windows.Forms.Panel();
			pnlToolBar = new System.Windows.Forms.Panel();
			pnlListView = new System.Windows.Forms.Panel();
			this.baseListViewControl1 = new BaseListViewControl();
			this.baseToolBarControl1 = new BaseToolBarControl();
			pnlMain.SuspendLayout();
			pnlToolBar.SuspendLayout();
			pnlListView.SuspendLayout();
			SuspendLayout();
			// 
			// pnlMain
			// 
			pnlMain.Controls.Add(pnlListView);
			pnlMain.Controls.Add(pnlToolBar);
			pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			pnlMain.Location = new System.Drawing.Point(0, 0);
			pnlMain.Name = "pnlMain";
			pnlMain.Size = new System.Drawing.Size(910, 531);
			pnlMain.TabIndex = 17;
			// 
			// pnlToolBar
			// 
			pnlToolBar.Controls.Add(this.baseToolBarControl1);
			pnlToolBar.Dock = System.Windows.Forms.DockStyle.Top;
			pnlToolBar.Location = new System.Drawing.Point(0, 0);
			pnlToolBar.Name = "pnlToolBar";
			pnlToolBar.Size = new System.Drawing.Size(910, 28);
			pnlToolBar.TabIndex = 0;
			// 
			// pnlListView
			// 
			pnlListView.Controls.Add(this.baseListViewControl1);
			pnlListView.Dock = System.Windows.Forms.DockStyle.Fill;
			pnlListView.Location = new System.Drawing.Point(0, 28);
			pnlListView.Name = "pnlListView";
			pnlListView.Size = new System.Drawing.Size(910, 503);
			pnlListView.TabIndex = 1;
			// 
			// baseListViewControl1
			// 
			this.baseListViewControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.baseListViewControl1.Location = new System.Drawing.Point(0, 0);
			this.baseListViewControl1.Name = "baseListViewControl1";
			this.baseListViewControl1.Size = new System.Drawing.Size(910, 503);
			this.baseListViewControl1.TabIndex = 11;
			this.baseListViewControl1.ViewType = ViewTypes.PENDING;
			// 
			// baseToolBarControl1
			// 
			this.baseToolBarControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.baseToolBarControl1.Location = new System.Drawing.Point(0, 0);
			this.baseToolBarControl1.Name = "baseToolBarControl1";
			this.baseToolBarControl1.Size = new System.Drawing.Size(910, 28);
			this.baseToolBarControl1.TabIndex = 16;
			// 
			// PendingControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(pnlMain);
			this.Name = "PendingControl";
			this.Size = new System.Drawing.Size(910, 531);

			pnlMain.ResumeLayout(false);
			pnlToolBar.ResumeLayout(false);
			pnlListView.ResumeLayout(false);
			ResumeLayout(false);
		}
		#endregion

		#region SetItems
		public void SetItems(List<int> ItemID)
		{
			this.baseListViewControl1.SetItems(ItemID);
		}
		#endregion

		#region OnChangeLocation
        /// <summary>
        /// Protected, so a derived control can override the relay of list view location changes.
        /// </summary>
        protected void OnChangeLocation(List<IViewTag> items)
		{
            if (this.ChangeLocation != null)
			{
				this.ChangeLocation(items);
			}
		}
		#endregion

		#region OnDisplayModel
		/// <summary>
		/// The model is always requested with AssemblyStatus.None, whatever is selected.
		/// </summary>
		private void OnDisplayModel()
		{
            if (this.DisplayModel != null)
            {
                this.DisplayModel(AssemblyStatus.None);
            }
		}
		#endregion

		#region OnAddItem
		private void OnAddItem(List<IViewTag> items)
		{
			if(this.AddItem != null)
			{
				this.AddItem(items);
			}
		}
		#endregion

		#region OnViewPurchasedParts
		private void OnViewPurchasedParts(List<IViewTag> items)
		{
			if (this.ViewPurchasedParts != null)
			{
				this.ViewPurchasedParts(items);
			}
		}
		#endregion

		#region On Display Reports
		private void OnExportReportXml()
		{
			if (this.ExportReportXml != null)
			{
				this.ExportReportXml();
			}	
		}

		private void OnDisplayReports()
		{
			if (this.DisplayReports != null)
			{
				this.DisplayReports();
			}	
		}
		#endregion

		#region OnViewEditWorkOrder
		private void OnViewEditWorkOrder(IViewTag Tag)
		{
			if ( this.ViewEditWorkOrder != null)
			{
				this.ViewEditWorkOrder(Tag);
			}
		}
		#endregion

		#region Toolbar Events

		#region OnRefresh
		/// <summary>
		/// When the toolbar's RefreshFromServer flag is set, the main control is told to refresh
		/// from the server. The flag is then cleared, so the next refresh is local unless the flag
		/// is set again. Both cases end in the main control's OnRefresh.
		/// </summary>
		private void OnRefresh(object sender, System.EventArgs e)
		{
			if (this.baseToolBarControl1.RefreshFromServer)
			{
				m_oMainSchedulesControl.SetRefreshFromServer();
				baseToolBarControl1.RefreshFromServer = false;
			}
			m_oMainSchedulesControl.OnRefresh(sender, e);
		}
		#endregion

		#region OnReleaseClick
		/// <summary>
		/// With no selection, a warning shows unless the list view is in StatusHold. In StatusHold
		/// an empty selection neither warns nor releases.
		/// </summary>
		private void OnReleaseClick(object sender, EventArgs e)
		{
			List<IViewTag> selectedItemList = this.baseListViewControl1.GetSelectedItems();

			if(selectedItemList.Count == 0 
				&& !this.baseListViewControl1.StatusHold)
			{
                ZALDETIABox.Show("Please select at least one item !", "Warning", MessageBoxButtons.OK);
				return;
			}

			// When background caching is on and the current pending view has a non-zero ID, the
			// cached entry, if present, is marked as just used. The selected rows are then removed
			// from the local cache, matched on AssemblyInstanceID by their SequenceID values.
			// Example: sequence IDs 5 and 9 become "5" and "9". Release to WIP follows in either
			// case.
			if (selectedItemList.Count > 0)
			{
				if (m_oConfig.MaxNumberOfBackgroundViewsSchedulesPending > 0 && m_oDataAccess.CurrentSchedulesViewPending != null && m_oDataAccess.CurrentSchedulesViewPending.ID != 0)
				{
					if (m_oDataAccess.GetCachedViewListBySourceModule(CacheViewSource.Scheduler).Keys.Contains(m_oDataAccess.CurrentSchedulesViewPending.ID))
					{
						m_oDataAccess.GetCachedViewListBySourceModule(CacheViewSource.Scheduler)[m_oDataAccess.CurrentSchedulesViewPending.ID].LastUsedTime = DateTime.Now;
					}
					List<string> viewItemIds = new List<string>(selectedItemList.Select(x => x.SequenceID.ToString()));
					m_oDataAccess.DeleteRowFromLocalCacheDB(m_oDataAccess.CurrentSchedulesViewPending.ID,"AssemblyInstanceID", viewItemIds, CacheViewSource.Scheduler);
				}
				this.m_oMainSchedulesControl.OnReleaseToWIP(selectedItemList);
			}
		}
		#endregion
		#region OnScanBarcode
		/// <summary>
		/// The toolbar's sender and arguments are passed on unchanged.
		/// </summary>
		private void OnScanBarcode(object sender, EventArgs e)
		{
			if (this.Barcoding != null)
			{
				this.Barcoding(sender, e);
			}
		}
		#endregion

		/// <summary>
		/// The text is passed straight to the list view's progress display.
		/// </summary>
		public void ProgressBar(string Value)
		{
			baseListViewControl1.ProgressBar(Value);
		}
		#region OnLoadBalance
		private void OnLoadBalance(List<IViewTag> items)
		{
			if(this.LoadBalance !=null)
			{
				this.LoadBalance(items);
			}
		}
		#endregion

		#endregion

		/// <summary>
		/// The original sender and CancelEventArgs are forwarded, so a subscriber that sets Cancel
		/// acts on the list view's own arguments.
		/// </summary>
		private void baseListViewControl1_ContextMenuScriptOpen(object sender, CancelEventArgs e)
		{
			if (ContextMenuScriptOpen != null)
			{
				ContextMenuScriptOpen(sender, e);
			}
		}
	}
}
