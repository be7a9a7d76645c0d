/*
 * A WinForms user control that shows the line items of a view (IView) in a checkable details
 * ListView, with a status bar for the view name, checked count and total count. Initialize must
 * run first: it stores the application object, data access and scheduler configuration, resolves
 * the preference file path, restores the saved view and applies user rights to the context menu.
 * UpdateViewItems then reloads the view's items from data access with the given configurator types
 * and filters. Sorting, checking, printing and order lookup all work on m_oView and on ListView
 * items whose Tag is a LineItemViewTag. Each tag's Checked flag is copied from the checkboxes only
 * when SaveViewCheckedState runs. Label printing and view changes are reported to the host through
 * the PrintLabel and ChangeCurrentView events.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Xml;
using System.IO;
using System.Text;
using System.Linq;
using System.Drawing.Printing;
using System.Reflection.Emit;
using System.Runtime.Remoting;
using System.Runtime.Remoting.Activation;

using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.TerminalServer;
using ZALDETIA.View;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.Tracking;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Each ListView row built from view data carries a LineItemViewTag in Tag; placeholder rows
	/// such as the search prompt carry none, so code reading tags checks for null.
	/// </summary>
	public class ComponentsListViewControl : System.Windows.Forms.UserControl
	{
		private System.Windows.Forms.ContextMenu cmListView;
		private System.Windows.Forms.ListView lvComponents;
		private System.Windows.Forms.MenuItem miChangeCurrentView;
		private System.Windows.Forms.StatusBar sbListView;
		private System.Windows.Forms.StatusBarPanel sbpCheckedItems;
		private System.Windows.Forms.StatusBarPanel sbpEmpty;
		private System.Windows.Forms.StatusBarPanel sbpAllItems;

		#region class variables
		/// <summary>
		/// Array produced by the view in RefreshListViewItems and added to the ListView;
		/// UpdateCount reads its Length for the total shown in the status bar.
		/// </summary>
		private ListViewItem[] m_oListViewItemList = null;

		/// <summary>
		/// Permission flags start false, so their menu items stay disabled until SetUserSecurity
		/// reads the user's rights.
		/// </summary>
		private bool m_bPrintLabel = false;
		private bool m_bChangeCurrentView = false;
        private bool m_bSalesOrderNumber = false;
        private clsApplicationObject m_clsAppObject;

		/// <summary>
		/// Index of the last sorted column; -1 means none, so the first click on any column sorts
		/// ascending.
		/// </summary>
		private int m_iLastColumnClick = -1;

		private SortOrder m_eSortOrder = System.Windows.Forms.SortOrder.None;
		
		private ComponentDataAccess m_oDataAccess;

		/// <summary>
		/// Current view; set by SetView or InitializeView during Initialize, and other methods
		/// assume it is non-null after that.
		/// </summary>
		private IView m_oView = null;

		private ViewTypes m_eViewType;

		/// <summary>
		/// Criteria from the last UpdateViewItems call; while the types list is null, RefreshView
		/// shows the search prompt instead of querying.
		/// </summary>
		private System.Collections.Generic.List<ConfiguratorTypes> m_oConfiguratorTypes = null;
		/// <summary>
		/// Filled once in Initialize with six statuses and passed unchanged to every items query.
		/// </summary>
		private System.Collections.Generic.List<ScheduledStatus> m_oScheduledStatus = null;
		private FilterList m_oFilters = null;

		#region Preference Class Variables

		/// <summary>
		/// Full path resolved in Initialize; LoadPreferences reads it and SavePreferences rewrites
		/// it.
		/// </summary>
		private string m_sPreferenceFile;
		private const string PREFERENCE_FILE_NAME = "BaseComponentModule.xml";
		#endregion

		private System.Windows.Forms.Panel panel_upper;
		private System.Windows.Forms.CheckBox chkCheckAllItems;
		private System.Windows.Forms.Panel panel_lower;
		private System.Windows.Forms.MenuItem miPrintLabel;
		private System.Windows.Forms.MenuItem menuItem2;
		private System.Windows.Forms.MenuItem menuItemViewOrder;
        private SchedulerConfiguration m_SchedulerConfigurationObject;
        #endregion

		#region Events
		
		public event OnChangeCurrentViewHandler ChangeCurrentView;
		public event PrintLabelEventHandler PrintLabel;

		#endregion

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		#region Constructor/Initializations

		public ComponentsListViewControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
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

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.lvComponents = new System.Windows.Forms.ListView();
            this.cmListView = new System.Windows.Forms.ContextMenu();
            this.miPrintLabel = new System.Windows.Forms.MenuItem();
            this.menuItem2 = new System.Windows.Forms.MenuItem();
            this.miChangeCurrentView = new System.Windows.Forms.MenuItem();
            this.menuItemViewOrder = new System.Windows.Forms.MenuItem();
            this.sbListView = new System.Windows.Forms.StatusBar();
            this.sbpEmpty = new System.Windows.Forms.StatusBarPanel();
            this.sbpCheckedItems = new System.Windows.Forms.StatusBarPanel();
            this.sbpAllItems = new System.Windows.Forms.StatusBarPanel();
            this.panel_upper = new System.Windows.Forms.Panel();
            this.chkCheckAllItems = new System.Windows.Forms.CheckBox();
            this.panel_lower = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.sbpEmpty)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.sbpCheckedItems)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.sbpAllItems)).BeginInit();
            this.panel_upper.SuspendLayout();
            this.panel_lower.SuspendLayout();
            this.SuspendLayout();
            // 
            // lvComponents
            // 
            this.lvComponents.CheckBoxes = true;
            this.lvComponents.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvComponents.FullRowSelect = true;
            this.lvComponents.Name = "lvComponents";
            this.lvComponents.Size = new System.Drawing.Size(504, 322);
            this.lvComponents.TabIndex = 0;
            this.lvComponents.View = System.Windows.Forms.View.Details;
            this.lvComponents.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvComponents_ColumnClick);
            this.lvComponents.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lvComponents_ItemCheck);
            // 
            // cmListView
            // 
            this.cmListView.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuItemViewOrder,
            this.miPrintLabel,
            this.menuItem2,
            this.miChangeCurrentView});
            this.cmListView.Popup += new System.EventHandler(this.ContextMenu_Popup);
            // 
            // miPrintLabel
            // 
            this.miPrintLabel.Index = 1;
            this.miPrintLabel.Text = "Print Label...";
            this.miPrintLabel.Click += new System.EventHandler(this.miPrintLabel_Click);
            // 
            // menuItem2
            // 
            this.menuItem2.Index = 2;
            this.menuItem2.Text = "-";
            // 
            // miChangeCurrentView
            // 
            this.miChangeCurrentView.Index = 3;
            this.miChangeCurrentView.Text = "Change Current View...";
            this.miChangeCurrentView.Click += new System.EventHandler(this.miChangeCurrentView_Click);
            // 
            // menuItemViewOrder
            // 
            this.menuItemViewOrder.Index = 0;
            this.menuItemViewOrder.Text = "View Order...";
            this.menuItemViewOrder.Click += new System.EventHandler(this.menuItemViewOrder_Click);
            // 
            // sbListView
            // 
            this.sbListView.Location = new System.Drawing.Point(0, 346);
            this.sbListView.Name = "sbListView";
            this.sbListView.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.sbpEmpty,
            this.sbpCheckedItems,
            this.sbpAllItems});
            this.sbListView.ShowPanels = true;
            this.sbListView.Size = new System.Drawing.Size(504, 22);
            this.sbListView.SizingGrip = false;
            this.sbListView.TabIndex = 1;
            // 
            // sbpEmpty
            // 
            this.sbpEmpty.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
            this.sbpEmpty.Text = "Current View : Default";
            this.sbpEmpty.Width = 284;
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
            // panel_upper
            // 
            this.panel_upper.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.chkCheckAllItems});
            this.panel_upper.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel_upper.Name = "panel_upper";
            this.panel_upper.Size = new System.Drawing.Size(504, 24);
            this.panel_upper.TabIndex = 2;
            // 
            // chkCheckAllItems
            // 
            this.chkCheckAllItems.AutoCheck = false;
            this.chkCheckAllItems.Name = "chkCheckAllItems";
            this.chkCheckAllItems.TabIndex = 0;
            this.chkCheckAllItems.Text = "Select All";
            this.chkCheckAllItems.Click += new System.EventHandler(this.chkCheckAllItems_Click);
            // 
            // panel_lower
            // 
            this.panel_lower.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.lvComponents});
            this.panel_lower.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel_lower.Location = new System.Drawing.Point(0, 24);
            this.panel_lower.Name = "panel_lower";
            this.panel_lower.Size = new System.Drawing.Size(504, 322);
            this.panel_lower.TabIndex = 3;
            // 
            // ComponentsListViewControl
            // 
            this.ContextMenu = this.cmListView;
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.panel_lower,
            this.panel_upper,
            this.sbListView});
            this.Name = "ComponentsListViewControl";
            this.Size = new System.Drawing.Size(504, 368);
            ((System.ComponentModel.ISupportInitialize)(this.sbpEmpty)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.sbpCheckedItems)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.sbpAllItems)).EndInit();
            this.panel_upper.ResumeLayout(false);
            this.panel_lower.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion
		#endregion

		/// <summary>
		/// Order matters: LoadPreferences needs the data access object and the preference path set
		/// above, and SetUserSecurity needs the application object.
		/// </summary>
		public void Initialize(clsApplicationObject ClsAppObject, ComponentDataAccess da, SchedulerConfiguration SchedulerConfigurationObject)
		{
			m_clsAppObject = ClsAppObject;
			m_oDataAccess = da;

			// Resetting sort state makes the first column click after re-initialization sort
			// ascending.
			m_iLastColumnClick = -1;
			m_eSortOrder = System.Windows.Forms.SortOrder.None;

            m_SchedulerConfigurationObject = SchedulerConfigurationObject;

			m_oScheduledStatus = new System.Collections.Generic.List<ScheduledStatus>();

            m_oScheduledStatus.Add(TormeVex.Scheduling.ScheduledStatus.NotScheduled);
            m_oScheduledStatus.Add(TormeVex.Scheduling.ScheduledStatus.Active);
            m_oScheduledStatus.Add(TormeVex.Scheduling.ScheduledStatus.Complete);
            m_oScheduledStatus.Add(TormeVex.Scheduling.ScheduledStatus.InActive);
            m_oScheduledStatus.Add(TormeVex.Scheduling.ScheduledStatus.InProgress); 
            m_oScheduledStatus.Add(TormeVex.Scheduling.ScheduledStatus.Paused);

            // In a terminal session with a shared application folder, preferences live in the
            // terminal server database directory; otherwise they sit beside the assembly that
            // contains BaseComponentsModule.
            if (m_SchedulerConfigurationObject.SharedAppFolderForTerminalServices == true && TormeVex.TerminalServer.TerminalServer.IsTerminalSession() == true)
            {
                this.m_sPreferenceFile = m_clsAppObject.AppConfig.TerminalServerDatabaseDirectory + @"\" + ComponentsListViewControl.PREFERENCE_FILE_NAME;
            }
            else
            {
                string configDir = typeof(BaseComponentsModule).Assembly.Location;
                this.m_sPreferenceFile = Path.GetDirectoryName(configDir) + @"\" + ComponentsListViewControl.PREFERENCE_FILE_NAME;
            }
			
			this.LoadPreferences();

            this.SetUserSecurity();
		}

		private void LoadDefaultPreferences()
		{
			this.InitializeView();
		}

		/// <summary>
		/// A missing file gives the default view. Otherwise view/id is read under the root element
		/// and handed to SetView, and any exception, such as an absent id node or non-numeric text,
		/// falls back to the default view. In all cases the columns are rebuilt and the prompt row
		/// is shown, then RefreshListViewItems replaces it with whatever items the view already
		/// holds.
		/// </summary>
		private void LoadPreferences()
		{
			if (File.Exists(m_sPreferenceFile) == false)
				LoadDefaultPreferences();
			else
			{
				XmlTextReader xmlReader = null;
				try
				{
					XmlDocument xmlDoc = new XmlDocument();
					xmlReader = new XmlTextReader(m_sPreferenceFile);
					// With DTD processing prohibited, a file containing a document type definition
					// throws and takes the default-view path.
					xmlReader.DtdProcessing = DtdProcessing.Prohibit;
					xmlDoc.Load(xmlReader);

					// The expected shape matches what SavePreferences writes: a view element
					// holding id and name. The root element's name is not checked.
					XmlNode viewNode = xmlDoc.DocumentElement.SelectSingleNode("view");

					if (viewNode != null)
					{
						int ViewID = Convert.ToInt32(viewNode.SelectSingleNode("id").InnerText);
						viewNode.SelectSingleNode("name");
						this.SetView(ViewID);
					}

					xmlReader.Close();
				}
				catch (Exception ex)
				{
					Console.WriteLine(ex.Message);
					this.LoadDefaultPreferences();
				}
				finally
				{
					if (xmlReader != null)
						xmlReader.Close();
				}
			}			

			this.RefreshListViewColumns();
			this.InitializeListViewItems();
			this.RefreshListViewItems();
		}

		/// <summary>
		/// Id 0 keeps the default view. A non-zero id is looked up, and an unknown id also leaves
		/// the default. A view whose data type is Edit is rejected unless the user holds the right
		/// read at the top of this method.
		/// </summary>
		private void SetView(int ViewID)
		{
			m_oView = LineItemView.GenerateDefaultView();

			if (ViewID != 0)
			{
				bool seeAllDataViews = BaseDataAccess.GetUserSecurity(this.m_clsAppObject.User, "MPDoNotExcludeDataViews");

				IView view = this.m_oDataAccess.BaseDataAccess.GetViewByID(ViewID);
				// for those cannot see all views, cannot see view which only apply for edit beside view it self.
				if (view != null && seeAllDataViews == false && view.DataType == ViewDataType.Edit)
				{
					view = null;
				}

				if (view != null)
					m_oView = view;
			}

			// The cached view type is kept in step with whichever view was chosen.
			this.m_eViewType = m_oView.ViewType;
		}

        /// <summary>
        /// Without an application object the flags keep their current values, which start as false,
        /// so the menu items are applied disabled.
        /// </summary>
        private void SetUserSecurity()
        {
            SetSecurityToControl();
            if (m_clsAppObject != null)
            {
                m_bPrintLabel = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPPickPrintLabel"); // Print Label By Right Click
                m_bChangeCurrentView = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPPickChgCurVw");
                m_bSalesOrderNumber = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPTrackSearchSO");
            }
            SetSecurityToControl();
        }

        private void SetSecurityToControl()
        {
            miPrintLabel.Enabled = m_bPrintLabel;
            miChangeCurrentView.Enabled = m_bChangeCurrentView;
            menuItemViewOrder.Enabled = m_bSalesOrderNumber;
        }

		private void InitializeView()
		{
			m_oView = LineItemView.GenerateDefaultView();
			this.m_eViewType = m_oView.ViewType;

			this.RefreshListViewColumns();
			this.InitializeListViewItems();
		}

		/// <summary>
		/// Precondition: the ListView needs at least one column, since column 0 is widened to fit
		/// the prompt; RefreshListViewColumns runs first on every call path shown. Checkboxes and
		/// Select All are turned off so the prompt row cannot be checked.
		/// </summary>
		private void InitializeListViewItems()
		{
			lvComponents.BeginUpdate();
			this.lvComponents.Items.Clear();
			this.lvComponents.Columns[0].Width = 200;
			ListViewItem item = new ListViewItem("Enter search criteria to begin.");
			this.lvComponents.Items.Add(item);

			this.lvComponents.CheckBoxes = false;
			this.chkCheckAllItems.Enabled = false;
			this.sbListView.Panels[1].Text = "Checked Items: 0";
			this.sbListView.Panels[2].Text = "Total Items: 0";
			lvComponents.EndUpdate();
		}

		/// <summary>
		/// Shows a single "Searching..." row; it has the same column 0 precondition and leaves the
		/// checkbox settings as they were.
		/// </summary>
		public void IndicateStartSearching()
		{
			lvComponents.BeginUpdate();
			this.lvComponents.Items.Clear();
			ListViewItem item = new ListViewItem("Searching...");
			this.lvComponents.Columns[0].Width = 170;
			this.lvComponents.Items.Add(item);
			lvComponents.EndUpdate();
		}

		/// <summary>
		/// The view definition is reloaded by id so changes to a stored view are picked up. Id 0,
		/// or a lookup that returns null, gives the default view. RefreshView then queries with the
		/// new criteria.
		/// </summary>
		public void UpdateViewItems(System.Collections.Generic.List<ConfiguratorTypes> types, FilterList filters)
		{
			m_oConfiguratorTypes = types;
			m_oFilters = filters;

			if (m_oView.ID == 0)
				m_oView = LineItemView.GenerateDefaultView();
			else
			{
				m_oView = m_oDataAccess.BaseDataAccess.GetViewByID(m_oView.ID);				
			}

			if (m_oView == null)
			{
				m_oView = LineItemView.GenerateDefaultView();
			}

			this.RefreshView();
		}

		/// <summary>
		/// Reads the view's own items rather than the ListView, so with CheckedItemsOnly true the
		/// result reflects the tag flags from the last SaveViewCheckedState, not necessarily the
		/// live checkboxes.
		/// </summary>
		public List<int> GetWorkOrderIdOfSelectedItems(Boolean CheckedItemsOnly)
		{
			List<int> workOrderIdCollection = new List<int>();

                foreach (IViewItem vItem in m_oView.ViewItems)
                {
                    if (CheckedItemsOnly == false || vItem.Tag.Checked)
                    {
                        workOrderIdCollection.Add(vItem.Tag.SequenceID);
                    }
                }

            return workOrderIdCollection;
        }

		/// <summary>
		/// Rebuilds ReportView from a fresh query filtered by work order id. The ids of checked
		/// rows, or of all rows, are joined as quoted, comma-separated values; ids 12 and 15 give
		/// '12','15'. It returns an empty string when checkedItemsOnly is set and nothing is
		/// checked, null when the query finds no items, and report XML otherwise.
		/// </summary>
		public string GenerateViewXML(bool checkedItemsOnly, ZALDETIA.View.IView ReportView)
        {
            // Syncs the tag flags with the checkboxes and supplies the checked count used for the
            // early return below.
            int iCheckedCount = SaveViewCheckedState();

            TormeVex.Scheduling.FilterList filters = null; ;

            ReportView.ViewItems.Clear();

            filters = new TormeVex.Scheduling.FilterList();
            filters.Clear();
            TormeVex.Scheduling.Filter filter = new TormeVex.Scheduling.Filter();
            filter.Type = TormeVex.Scheduling.FilterType.WorkOrderId;
			string workOrderIds = string.Empty;

			LineItemViewTag tag;

			if (checkedItemsOnly)
			{
				if (iCheckedCount == 0)
				{
					return string.Empty;
				}

				if (this.lvComponents.CheckedIndices.Count > 0)
				{
					foreach (int i in this.lvComponents.CheckedIndices)
					{
						tag = (LineItemViewTag)this.lvComponents.Items[i].Tag;
						workOrderIds += "'" + tag.WorkOrderID.ToString() + "',";
					}

					// Drops the trailing comma; at least one id was appended, because the checked
					// count above is positive.
					workOrderIds = workOrderIds.Remove(workOrderIds.LastIndexOf(","));
				}
			}
			else
			{
				if (this.lvComponents.Items.Count > 0)
				{
                    for (int i = 0; i < this.lvComponents.Items.Count; i++)
					{
                        tag = (LineItemViewTag)this.lvComponents.Items[i].Tag;
                        // Tagless placeholder rows are skipped, so the Length check below keeps
                        // Remove from receiving -1 when no id was appended.
                        if (tag != null)
                            workOrderIds += "'" + tag.WorkOrderID.ToString() + "',";
					}

					if (workOrderIds.Length > 0)
						workOrderIds = workOrderIds.Remove(workOrderIds.LastIndexOf(","));
				}
			}

			filter.Value = workOrderIds;
            filters.Add(filter);
            
            this.m_oDataAccess.BaseDataAccess.GetPickListViewItems(ReportView, this.m_oConfiguratorTypes, this.m_oScheduledStatus, filters);

            // Every fetched item is marked checked so the report built with checkedItemsOnly
            // includes all of them.
            if (ReportView.ViewItems.Count > 0)
            {
                foreach (ViewItem v in ReportView.ViewItems)
                {
                    // Labels sent to the printer should always be checked.
                    ((LineItemViewTag)v.Tag).Checked = true;
                }
            }

            if ((ReportView.ViewItems == null) || (ReportView.ViewItems.Count == 0))
            {
                return null;
            }

            // The view's list items are regenerated from the fetched items before the report XML
            // is produced from them.
            ReportView.GenerateToListViewItemCollection();
            
			return ReportView.GenerateReportXml(checkedItemsOnly);
		}

		#region Refresh View functions

        public delegate void RefreshViewDelegate();

		/// <summary>
		/// Marshals onto the control's UI thread when called from another thread; Invoke blocks
		/// until the redraw finishes there.
		/// </summary>
		private void RefreshListView()
		{
			if (this.InvokeRequired) {
				RefreshViewDelegate d = new RefreshViewDelegate(RefreshListView);
				this.Invoke(d);
			} else {
				this.RefreshListViewColumns();
				this.RefreshListViewItems();
			}
		}

		/// <summary>
		/// Items are cleared along with columns because existing rows would not match a new column
		/// set.
		/// </summary>
		private void RefreshListViewColumns()
		{
			lvComponents.Columns.Clear();
			lvComponents.Items.Clear();

			if (m_oView != null)
			{
				lvComponents.Columns.AddRange(m_oView.GetColumnHeaders());
			}
		}

        /// <summary>
        /// Fills m_oView's items from data access using the stored criteria, then rebuilds columns
        /// and rows.
        /// </summary>
        private void GenerateListViewItems2()
        {
            m_oDataAccess.BaseDataAccess.GetPickListViewItems(m_oView, m_oConfiguratorTypes, m_oScheduledStatus, m_oFilters);
            RefreshListView();
        }

		/// <summary>
		/// Select All is reset and the checked count is shown as 0. Checkboxes and Select All are
		/// enabled only when the view produced at least one item.
		/// </summary>
		private void RefreshListViewItems()
		{
			chkCheckAllItems.Checked = false;
			lvComponents.BeginUpdate();
            m_oListViewItemList = m_oView.GenerateToListViewItemCollection();

            lvComponents.Items.Clear();
            
            lvComponents.Items.AddRange(m_oListViewItemList);

			String viewName = m_oView.Name;

			if (m_oListViewItemList != null && m_oListViewItemList.Length > 0)
			{
				this.lvComponents.CheckBoxes = true;

				this.chkCheckAllItems.Enabled = true;

				this.sbListView.Panels[0].Text = "Current View : " + viewName;
				this.sbListView.Panels[1].Text = "Checked Items: 0";
				this.sbListView.Panels[2].Text = "Total Items: " + this.lvComponents.Items.Count.ToString();
			} 
			else
			{
				this.lvComponents.CheckBoxes = false;

				this.chkCheckAllItems.Enabled = false;

				this.sbListView.Panels[0].Text = "Current View : " + viewName;
				this.sbListView.Panels[1].Text = "Checked Items: 0";
				this.sbListView.Panels[2].Text = "Total Items: 0";
			}

			lvComponents.EndUpdate();
		}

		/// <summary>
		/// A null types list means no search has been run yet, so only the prompt row is shown.
		/// </summary>
		private void RefreshView()
		{
			if (m_oConfiguratorTypes == null)
			{
				this.InitializeListViewItems();
			}
			else
			{
				this.GenerateListViewItems2();
			}
		}
		#endregion		

		#region Components Event Handling
		/// <summary>
		/// Track checkbox state for each item
		/// </summary>
		public void UpdateViewCheckState()
		{
			SaveViewCheckedState();
		}

		/// <summary>
		/// All tag flags are cleared first, so rows unchecked since the last sync end up false. It
		/// returns the number of checked rows.
		/// </summary>
		private int SaveViewCheckedState()
		{
			ClearSavedViewCheckedState();

			int cntChecked = 0;
			if (lvComponents.Items != null)
			{
				foreach (int i in this.lvComponents.CheckedIndices)
				{
					((LineItemViewTag)lvComponents.Items[i].Tag).Checked = true;
					cntChecked++;
				}
			}
			return cntChecked;
		}

		private void ClearSavedViewCheckedState()
		{
			if (lvComponents.Items != null)
			{
				for (int i = 0; i < lvComponents.Items.Count; i++)
				{
					LineItemViewTag itemTag = (LineItemViewTag)lvComponents.Items[i].Tag;
					if (itemTag != null)
						itemTag.Checked = false;
				}
			}
		}
		#endregion

		/// <summary>
		/// The file is deleted and written again, then marked hidden. Deleting first matters
		/// because opening an existing hidden file in create mode fails on Windows. Errors only go
		/// to the console, so a failed save leaves no preference file and the default view loads
		/// next time.
		/// </summary>
		private void SavePreferences()
		{
			XmlTextWriter writer = null;
			try
			{
				if (File.Exists(m_sPreferenceFile) == true)
					File.Delete(m_sPreferenceFile);

				writer = new XmlTextWriter(m_sPreferenceFile, new UTF8Encoding(false));
				writer.Formatting = Formatting.Indented;

				writer.WriteStartDocument();

				writer.WriteStartElement("PickListPreferences");

				//save view
				writer.WriteStartElement("view");
				writer.WriteElementString("id", m_oView.ID.ToString());
				writer.WriteElementString("name", m_oView.Name);
				writer.WriteEndElement();

				writer.WriteEndElement();
				writer.WriteEndDocument();

				writer.Close();
				File.SetAttributes(m_sPreferenceFile, FileAttributes.Hidden);
			}
			catch (Exception ex)
			{
				Console.WriteLine(ex.Message);
			}
			finally
			{
				if (writer != null)
					writer.Close();
			}
		}        

		#region Components Event Handling

		/// <summary>
		/// Sort the column
		/// </summary>
		private void lvComponents_ColumnClick(object sender, ColumnClickEventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;
			if (lvComponents.Items.Count > 1)
			{
				//preserve the state of current View, just in case
				SaveViewCheckedState();

				if (m_iLastColumnClick == e.Column)
				{
					if (m_eSortOrder == System.Windows.Forms.SortOrder.Ascending)
						m_eSortOrder = System.Windows.Forms.SortOrder.Descending;
					else
						m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
				}
				else
				{
					m_eSortOrder = System.Windows.Forms.SortOrder.Ascending;
				}
				m_iLastColumnClick = e.Column;

				// Clearing first makes the clicked column the only sort key.
				m_oView.ClearSortColumns();
				System.Collections.IComparer comparer = m_oView.GetFieldIComparer(e.Column, m_eSortOrder == SortOrder.Ascending);
				m_oView.AddSortColumn(comparer);

                RefreshListViewItems();
            }
			this.Cursor = Cursors.Default;
		}
								
		/// <summary>
		/// The total comes from the generated item array rather than the ListView, and the checked
		/// count is also stored for the CheckedItemCount property.
		/// </summary>
		private void UpdateCount(int numberChecked)
		{
			this.sbpAllItems.Text = "Total Items: " + this.m_oListViewItemList.Length.ToString();
			this.m_iCheckedItemCount = numberChecked;
			this.sbpCheckedItems.Text = "Checked Items: " + numberChecked.ToString();
		}

        private int m_iCheckedItemCount;
        public int CheckedItemCount
        {
            get { return m_iCheckedItemCount; }
            set { m_iCheckedItemCount = value; }
        }

        /// <summary>
        /// ItemCheck fires before the item's state changes, so CheckedIndices still holds the old
        /// count; with 3 rows checked, checking one more reports 4. Changes to or from
        /// Indeterminate are ignored.
        /// </summary>
        private void lvComponents_ItemCheck(object sender, ItemCheckEventArgs e)
		{						
			if (e.CurrentValue == CheckState.Unchecked && e.NewValue == CheckState.Checked)
			{
				this.UpdateCount(this.lvComponents.CheckedIndices.Count + 1);
			}
			else if (e.CurrentValue == CheckState.Checked && e.NewValue == CheckState.Unchecked)
			{
				this.UpdateCount(this.lvComponents.CheckedIndices.Count - 1);
			}
		}

		/// <summary>
		/// Acts only when rows are selected and a handler is attached. The selected rows, not the
		/// checked ones, are flagged, and report XML for them is raised through PrintLabel. The
		/// flags are then restored from the checkboxes.
		/// </summary>
		private void miPrintLabel_Click(object sender, EventArgs e)
		{
			if (lvComponents.SelectedIndices.Count > 0)
			{
				if (PrintLabel != null)
				{
					ClearSavedViewCheckedState();

                    for (int iSelectedIndices = 0; iSelectedIndices < lvComponents.SelectedIndices.Count; iSelectedIndices++)
                    {
                        LineItemViewTag selectedTag = (LineItemViewTag)lvComponents.Items[lvComponents.SelectedIndices[iSelectedIndices]].Tag;
                        if (selectedTag != null)
                            selectedTag.Checked = true;
                    }

					PrintLabel(sender, m_oView.GenerateReportXml(true), e);
					SaveViewCheckedState();
				}
			}
		}

		/// <summary>
		/// The list of views is filtered unless the user holds the right read here. On OK the
		/// choice is saved, reloaded by id (default for id 0 or a failed lookup) and queried again.
		/// ChangeCurrentView is raised with the current view's name even when the dialog is
		/// cancelled.
		/// </summary>
		private void miChangeCurrentView_Click(object sender, EventArgs e)
		{
			bool seeAllDataViews = BaseDataAccess.GetUserSecurity(this.m_clsAppObject.User, "MPDoNotExcludeDataViews");
			FormChangeView frmChangeView = new FormChangeView(this.m_oDataAccess.BaseDataAccess.GetAllViewsWithUserFiltering(this.m_clsAppObject.User, ! seeAllDataViews));

			frmChangeView.Text = "Change View";
			frmChangeView.SelectedView = m_oView;

			frmChangeView.ShowDialog(this);
			if (frmChangeView.DialogResult == DialogResult.OK)
			{
				this.Refresh();
				this.Cursor = Cursors.WaitCursor;
				this.m_oView = frmChangeView.SelectedView;

				SavePreferences();

                if (m_oView.ID == 0)
                    m_oView = LineItemView.GenerateDefaultView();
                else
                {
                    m_oView = m_oDataAccess.BaseDataAccess.GetViewByID(m_oView.ID);
                }

                if (m_oView == null)
                {
                    m_oView = LineItemView.GenerateDefaultView();
                }

				m_eViewType = m_oView.ViewType;

				RefreshView();
				this.Cursor = Cursors.Default;
			}

			if (ChangeCurrentView != null)
				ChangeCurrentView(m_oView.Name);

			frmChangeView.Close();
			frmChangeView.Dispose();
			frmChangeView = null;
		}

		/// <summary>
		/// AutoCheck is off, so this handler toggles the box itself. Setting each row's Checked
		/// raises ItemCheck, which updates the count row by row; the final UpdateCount sets the
		/// exact value.
		/// </summary>
		private void chkCheckAllItems_Click(object sender, EventArgs e)
		{
			this.Cursor = Cursors.WaitCursor;

			if (this.chkCheckAllItems.CheckState == CheckState.Checked) 
			{
				this.chkCheckAllItems.CheckState = CheckState.Unchecked;
				this.chkCheckAllItems.Checked = false;

				this.lvComponents.BeginUpdate();
				foreach(ListViewItem listViewItem in this.lvComponents.Items)
				{
					listViewItem.Checked = false;
				}
				this.lvComponents.EndUpdate();
				UpdateCount(0);
			}
			else 
			{
				this.chkCheckAllItems.CheckState = CheckState.Checked;
				this.chkCheckAllItems.Checked = true;

				this.lvComponents.BeginUpdate();
				foreach(ListViewItem listViewItem in this.lvComponents.Items)
				{
					listViewItem.Checked = true;
				}
				this.lvComponents.EndUpdate();
				UpdateCount(this.lvComponents.Items.Count);
			}

			this.Cursor = Cursors.Default;
			
		}

		private void ContextMenu_Popup(object sender, EventArgs e)
		{
			DisableContextMenu();
		}

		/// <summary>
		/// All commands are shown by default and hidden when the only row is the "No results
		/// found." placeholder; View Order is never hidden here.
		/// </summary>
		private void DisableContextMenu()
		{
			this.miPrintLabel.Visible = true;
			this.miChangeCurrentView.Visible = true;
			this.menuItem2.Visible = true;


			if (this.lvComponents.Items.Count == 1 && this.lvComponents.Items[0].Text == "No results found.")
			{
				this.miPrintLabel.Visible = false;
				this.miChangeCurrentView.Visible = false;
				this.menuItem2.Visible = false;
			}
		}

		/// <summary>
		/// Needs exactly one selected row with a tag. The tag's ID must parse as a Guid, or the
		/// constructor throws. The looked-up name opens the tracking form in view-by-order mode
		/// with that line item highlighted. ParentForm must be non-null because its icon is passed
		/// to the form.
		/// </summary>
		private void menuItemViewOrder_Click(object sender, EventArgs e)
		{
            if (this.lvComponents.SelectedIndices.Count == 1 && this.lvComponents.Items[lvComponents.SelectedIndices[0]].Tag != null)
            {
                LineItemViewTag tag = (LineItemViewTag)this.lvComponents.Items[lvComponents.SelectedIndices[0]].Tag;
                Guid lineItemId = new Guid(tag.ID);
                String lineItemName = this.m_oDataAccess.BaseDataAccess.GetQuoteNumberDForLineItemID(lineItemId);

                CompleteTrackingForm trackingForm = new CompleteTrackingForm();
                trackingForm.Initialize(this.m_oDataAccess.BaseDataAccess, m_SchedulerConfigurationObject, this.ParentForm.Icon, m_clsAppObject);

                trackingForm.SelectTrackingDisplay((int)TrackingScreenTypes.ViewByOrder, lineItemName);
                trackingForm.SelectHighlightedItemonListView(lineItemId);

                trackingForm.ShowDialog(this);
                trackingForm.Close();
                trackingForm.Dispose();
            }
            else
            {
                ZALDETIABox.Show("Please you need to select one item to view order.", "Validation Warning");
            }
		}
		#endregion
	}
}
