/*
 * Lets a user pick a master schedule or a parent master schedule, loads its assemblies or work
 * orders into one of four status tabs (Pending, WIP, Completed, All), and runs status changes,
 * releases, report printing and machine file output on the chosen rows. Initialize hooks the four
 * child tab controls' events to handlers here, fills the selector combos, and then simulates a tab
 * click; that click sets m_bShowAll and m_eCurrentStatusView and calls DoSearch. Nearly every
 * helper uses those two fields to pick the one child control that matches the visible tab.
 * DoSearch fills the shared m_oView from the data access layer and RefreshTabStripPanel hands it
 * to that child for display. Most handlers that write to the database finish by calling DoSearch
 * to reload. Releasing to WIP first locks each assembly sequence, and the locks are freed in a
 * finally block.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Xml.Xsl;
using System.Xml.XPath;
using System.Threading;
using ZALDETIA.View;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.Data;
using ZALDETIA.SchedulerNET.Preference;
using ZALDETIA.SchedulerNET.BarCoding;
using ZALDETIA.InventoryManager;


namespace ZALDETIA.SchedulerNET
{
	public partial class MainSchedulesControl : System.Windows.Forms.UserControl
	{
		#region Variables

        private System.Windows.Forms.Label label1;
        /// <summary>
        /// When checked, date-range searches pass DateTime.MinValue for both bounds instead of the
        /// picker values, and cbxNull_Checked disables the pickers.
        /// </summary>
        private System.Windows.Forms.CheckBox cbxNull;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Button btnFind;
        /// <summary>
        /// Index 0 selects parent master schedules and index 1 selects master schedules;
        /// cbxSelect_SelectedIndexChanged relies on these positions.
        /// </summary>
        private System.Windows.Forms.ComboBox cbxSelect;
        /// <summary>
        /// Filled in the same order as m_alParentMasterSchedules or m_alMasterSchedules, so
        /// DoSearch and PopulateColor use its SelectedIndex and item positions directly as indexes
        /// into those lists.
        /// </summary>
        private ZALDETIA.Controls.AutoCompleteComboBox cbxList;
        /// <summary>
        /// Its items are Pending, WIP, Completed and All in that order; Initialize can remove the
        /// last two, so code matches tabs by their Text rather than by index.
        /// </summary>
        private ActiproSoftware.Controls.TabStripPanel tabStripPanel1;
        private ActiproSoftware.Controls.TabStripPanelItem tabStripItemBatched;
        private ZALDETIA.SchedulerNET.PendingControl pendingControl1;
        private ZALDETIA.SchedulerNET.WIPControl wipControl1;
        private ZALDETIA.SchedulerNET.CompleteControl completeControl1;
        private ZALDETIA.SchedulerNET.CalendarControl calendarControl1;
        private System.Windows.Forms.Button btnSearch;
        private System.Windows.Forms.DateTimePicker dtEndDate;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.DateTimePicker dtStartDate;
        private System.Windows.Forms.RadioButton rbFrom;
        private System.Windows.Forms.RadioButton rbAll;
        private System.Windows.Forms.ComboBox cbxView;
        private System.Windows.Forms.Label lblStep2;
        private System.Windows.Forms.Label lblStep3;
        private AllControl allControl1;
        private System.Windows.Forms.TextBox txbWorkOrderNumber;
        private System.Windows.Forms.CheckBox chkWorkOrderNumber;
        /// <summary>
        /// Filled with every FilterTypeDateSchedule value except None; its SelectedItem is cast
        /// back to that enum whenever a date-range search or count runs.
        /// </summary>
        private System.Windows.Forms.ComboBox comboxBoxTypeDate;
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Rebuilt by the TabPreference getter and applied to the date controls by its setter.
        /// </summary>
        private ZALDETIA.SchedulerNET.Preference.TabPreference m_TabPreference;

		/// <summary>
		/// Supplies the current user ID for schedule, report and view queries and for lock
		/// requests.
		/// </summary>
		private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject;
        /// <summary>
        /// Passed on to each child tab control in IntializeControls; it is not used otherwise here.
        /// </summary>
        private InventoryManager.ApplicationObject m_InvAppObject;
       
        /// <summary>
        /// Set to true in IntializeControls; until then the cbxSelect and cbxList handlers do no
        /// work, so designer-time index changes cannot reach the data layer before Initialize.
        /// </summary>
        private bool m_StatusLoad; //This refers to the loading of the original dataset
        /// <summary>
        /// DoSearch returns at once while this is true, so refilling cbxList inside a combo handler
        /// cannot start a search partway through.
        /// </summary>
        private bool m_StatusSelected;  //This is the status of the selected cbxSelected/cbxList
        /// <summary>
        /// Built in the master schedule branch of cbxSelect_SelectedIndexChanged with one entry per
        /// schedule, in cbxList order; GetCountSearch fills each entry's view and item count.
        /// </summary>
        private MasterScheduleViewList m_MasterScheduleViewList; //List of MS or PMS combined
        /// <summary>
        /// Read by PopulateColor(object); true means colors are set from parent schedule membership
        /// without a count query.
        /// </summary>
        private bool m_SkipLoadFromDatabase; // When true skips reading from database to load counts
        /// <summary>
        /// Re-entry guard for PopulateColor(object): while set, a nested call returns without doing
        /// anything.
        /// </summary>
        private bool m_PopulateColorLock;

        /// <summary>
        /// Every read and write to the schedule database goes through this object.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Settings read here include tab visibility, the schema flag UseFENMEROSchema, connection
        /// strings, report options and machine integration parameters.
        /// </summary>
        private SchedulerConfiguration m_oConfig;
        
        /// <summary>
        /// Handed unchanged to every child tab control in IntializeControls.
        /// </summary>
        private bool m_bEditMode;

        /// <summary>
        /// The view currently shown; tab clicks take it from the child control, OnChangeView
        /// replaces it, DoSearch may resolve a new one and the data layer fills its ViewItems.
        /// </summary>
        private IView m_oView;

        /// <summary>
        /// Chooses between the parent master schedule and master schedule paths in DoSearch, the
        /// release handlers and the refresh methods.
        /// </summary>
        private ScheduleViews m_eScheduleView;
        /// <summary>
        /// Set from the loaded schedule's ScheduleType in DoSearch; it decides between assembly and
        /// work order queries and default views.
        /// </summary>
        private ZALDETIA.View.ViewTypes m_eCurrentViewType;
        /// <summary>
        /// A fresh copy from the database set by DoSearch on the master schedule path; it is null
        /// while a parent master schedule is shown.
        /// </summary>
        private MasterSchedule m_oCurrentMasterSchedule;
        /// <summary>
        /// Set by DoSearch on the parent master schedule path; the master schedule path resets it
        /// only at startup.
        /// </summary>
        private ParentMasterSchedule m_oParentCurrentMasterSchedule;
        /// <summary>
        /// DoSearch sets this to null on both paths; handlers that fall into their work center
        /// branch read its ID.
        /// </summary>
        private Workstation m_oCurrentWorkCenter;
        /// <summary>
        /// Loaded by LoadSchedulesWorkcentersShifts; GetMasterSchedule searches it and the move and
        /// add dialogs list it.
        /// </summary>
        private MasterScheduleList m_alMasterSchedules;
        /// <summary>
        /// Loaded by LoadSchedulesWorkcentersShifts; PopulateColor walks it in cbxList order.
        /// </summary>
        private ParentMasterScheduleList m_alParentMasterSchedules;
        private ArrayList m_alWorkStations;
        /// <summary>
        /// Company shifts handed to the release dialogs.
        /// </summary>
        private NameGUIDList m_alShifts;

		
		#endregion Variables

		#region Events

		#region ViewEditFilter

		/// <summary>
		/// Raised from OnViewEditFilter with the list a child control sent; a subscriber that sets
		/// the byte to 1 makes this control search again.
		/// </summary>
		public event OnViewEditFilterEventHandler ViewEditFilter;

		#endregion ViewEditFilter
        #region SearchFilter

        /// <summary>
        /// Relayed unchanged from the child tab controls by OnSearchFilter.
        /// </summary>
        public event SearchFilterEventHandler SearchFilter;

        #endregion SearchFilter

	    #endregion Events

        #region Parameters

        //added for new version of release 
        private bool m_bOnChangeView;

        /// <summary>
        /// The status of the visible tab; the All tab sets it to AssemblyStatus.TestForAll, which
        /// none of the switch statements handle, so m_bShowAll is always tested first.
        /// </summary>
        private AssemblyStatus m_eCurrentStatusView;
        /// <summary>
        /// True only while the All tab is selected; it routes calls to allControl1 and shows the
        /// work order number search controls.
        /// </summary>
        private bool m_bShowAll;
        /// <summary>
        /// When true, All tab searches and counts filter by m_sWorkOrderNumber.
        /// </summary>
        private bool m_bSearchWorkOrderNumber;
        /// <summary>
        /// Copied from the text box only by btnSearch_Click, so typing alone does not change the
        /// search.
        /// </summary>
        private string m_sWorkOrderNumber;
        
        /// <summary>
        /// Set by both WIP release paths to the new batch name; CreateOutputMachine uses it as the
        /// file extension for one integration and as the batch list for another.
        /// </summary>
        private string m_sBatchName = "";

        /// <summary>
        /// Pairs of "sequenceID;workOrderNumber" built during a related schedule machine release
        /// and handed to the second integration interface in CreateOutputMachine.
        /// </summary>
        ArrayList AssBatchOrders;

        #endregion Parameters

        #region Constructor
        /// <summary>
        /// Only sets defaults; data access, configuration and child controls are not usable until
        /// Initialize runs.
        /// </summary>
        public MainSchedulesControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
            // Starts with the tab-specific path; the first tab click in Initialize sets the real
            // value.
            m_bShowAll = false;
            // Reads the check box built by InitializeComponent, so this must follow that call.
            m_bSearchWorkOrderNumber = this.chkWorkOrderNumber.Checked;
            m_sWorkOrderNumber = "";
		}
        #endregion Constructor

		#region Dispose

		/// <summary>
		/// Standard component disposal; child controls are disposed through the base class.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are released only on an explicit Dispose, not from a finalizer.
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			// The base call runs for both the explicit and the finalizer path.
			base.Dispose( disposing );
		}

		#endregion Dispose
		
		#region Initialize

        /// <summary>
        /// This does the initialization of MAIN Schedule Control
        /// </summary>
        /// <param name="ClsAppObject"></param>
        /// <param name="oDataAccess"></param>
        /// <param name="oConfig"></param>
        /// <param name="editMode"></param>
        public void Initialize(clsApplicationObject ClsAppObject,BaseDataAccess oDataAccess, SchedulerConfiguration oConfig, bool editMode, InventoryManager.ApplicationObject InvAppObject)
		{
            // Stores all collaborators before IntializeControls, because that method passes them
            // on to each child tab control.
            m_clsAppObject = ClsAppObject;
            m_InvAppObject = InvAppObject; 
			m_oDataAccess = oDataAccess;
            m_oConfig = oConfig;
            m_bEditMode = editMode;

			// Pending is the starting status; the tab click at the end of this method sets the
			// real one.
			m_eCurrentStatusView = AssemblyStatus.Pending;  //only used when all is checked
			// Child controls are initialised with this view type before any schedule has been
			// loaded.
			m_eCurrentViewType = ViewTypes.WorkOrder;

            // No schedule is chosen yet; GetViewPreference and the refresh methods check or
            // dereference these.
            m_oCurrentMasterSchedule = null;
            m_oCurrentWorkCenter = null;
            m_oParentCurrentMasterSchedule = null;

            // Wires the child controls and fills the combos; selecting cbxSelect index 1 inside it
            // also reloads the schedule lists.
            IntializeControls();

            #region Hide Tabs if set in Preferences and tabs still exist
            // Tabs start as Pending(0), WIP(1), Completed(2), All(3). If Completed is hidden,
            // RemoveAt(2) removes it and All shifts to index 2, so a second RemoveAt(2) removes
            // All. If only All is hidden it is still at index 3.
            if (!m_oConfig.ShowTabCompleteOnSchedule)
            {
                // Completed sits at index 2 because the designer adds the tabs in a fixed order.
                this.tabStripPanel1.Items.RemoveAt(2); //Tab: Completed
                if (!m_oConfig.ShowTabAllOnSchedule)
                {
                    // After Completed was removed, All has moved down to index 2.
                    this.tabStripPanel1.Items.RemoveAt(2); //Tab: All
                }
            }
            else if (!m_oConfig.ShowTabAllOnSchedule)
            {
                // Completed is still present here, so All remains at index 3.
                this.tabStripPanel1.Items.RemoveAt(3); //Tab: All
            }
            #endregion Hide Tabs

            //Get Preferences and Search()
            if (m_oView == null)
            {
                // Runs the tab click handler for the selected tab, which sets m_oView from that
                // child control and calls DoSearch; if no schedule has been picked in cbxList,
                // DoSearch stops at its selection check.
                this.tabStripPanel1_Click(null, new System.EventArgs());
            }
		}

        /// <summary>
        /// Redraws the current m_oView without reloading it from the database.
        /// </summary>
        public void RefreshControl()
        {
            RefreshTabStripPanel();
        }

        /// <summary>
        /// Tells the child control for the visible tab that a search is starting; DoSearch calls it
        /// before querying.
        /// </summary>
        private void StartSearch()
        {
            // The All tab is handled first because its status value has no case in the switch.
            if (m_bShowAll)
            {
                allControl1.StartSearch();
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        pendingControl1.StartSearch();
                        break;
                    case AssemblyStatus.WIP:
                        wipControl1.StartSearch();
                        break;
                    case AssemblyStatus.Complete:
                        completeControl1.StartSearch();
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Empties the filter list of every field in the view, so a following fill is not narrowed
        /// by saved field filters.
        /// </summary>
        private void ClearFilter(IView oView)
        {
            for (int i = 0; i < oView.Fields.Count; i++)
            {
                ViewField oViewField = (ViewField)oView.Fields[i];
                
                // Each field keeps its own filter list; only these lists are emptied, the fields
                // stay.
                oViewField.Filters.Clear();
            }
        }

        /// <summary>
        /// Empties the grid of the visible tab; used when the schedule type changes so old rows are
        /// not shown against a new list.
        /// </summary>
        private void ClearItems()
        {
            if (m_bShowAll)
            {
                allControl1.ClearItems();
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        pendingControl1.ClearItems();
                        break;
                    case AssemblyStatus.WIP:
                        wipControl1.ClearItems();
                        break;
                    case AssemblyStatus.Complete:
                        completeControl1.ClearItems();
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Asks the visible tab's child control for its stored view for the current master
        /// schedule; m_oCurrentMasterSchedule must be set, since its ScheduleID is read with no
        /// null check.
        /// </summary>
        private IView GetViewPreference()
        {
            if (m_bShowAll)
            {
                // The false argument is passed to every child here; the overload below passes a
                // caller-chosen value only to allControl1.
                return allControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID, false);
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        return pendingControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID, false);
                    case AssemblyStatus.WIP:
                        return wipControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID, false);
                    case AssemblyStatus.Complete:
                        return completeControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID, false);
                    default:
                        return null;
                }
            }
        }

        /// <summary>
        /// Same dispatch as the parameterless overload, but Status reaches only allControl1; the
        /// Pending, WIP and Completed controls get their one-argument overload.
        /// </summary>
        private IView GetViewPreference(bool Status)
        {
            if (m_bShowAll)
            {
                return allControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID, Status);
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        return pendingControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID);
                    case AssemblyStatus.WIP:
                        return wipControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID);
                    case AssemblyStatus.Complete:
                        return completeControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID);
                    default:
                        return null;
                }
            }
        }

        /// <summary>
        /// Same dispatch keyed on the parent master schedule's ID; m_oParentCurrentMasterSchedule
        /// must be set.
        /// </summary>
        private IView GetViewPreferenceParent()
        {
            if (m_bShowAll)
            {
                return allControl1.GetViewPreference(m_oParentCurrentMasterSchedule.ScheduleID);
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        return pendingControl1.GetViewPreference(m_oParentCurrentMasterSchedule.ScheduleID);
                    case AssemblyStatus.WIP:
                        return wipControl1.GetViewPreference(m_oParentCurrentMasterSchedule.ScheduleID);
                    case AssemblyStatus.Complete:
                        return completeControl1.GetViewPreference(m_oParentCurrentMasterSchedule.ScheduleID);
                    default:
                        return null;
                }
            }
        }

        /// <summary>
        /// Returns the index of the first field whose text, lowercased, equals "start date", or -1.
        /// With fields [WO Number, Start Date, Qty] the result is 1; with no such field it is -1.
        /// </summary>
        private int GetFontColor(IView View)
        {
            int Color = -1;

            for (int i = 0; i < View.Fields.Count; i++)
            {
                // The comparison uses the field's ToString, so it depends on how ViewField renders
                // itself.
                if (View.Fields[i].ToString().ToLower() == "start date")
                {
                    Color = i;
                    // Stops at the first match, so a later duplicate "Start Date" field is
                    // ignored.
                    break;
                }
            }

            return Color;
        }

       /// <summary>
       /// This method refreshes the assemblies'(left panel) grid ListView with the changes made to WorkCenter
       /// </summary>
        public void RefreshTabStripPanel()
        {
            // Column 0 is passed to GenerateListViewItemCollection on this path, whereas
            // RefreshTabStripPanelParent passes the index from GetFontColor.
            int FontColorCol = 0;

            // Clears the view's sort columns and then loads the child control's sorter objects, so
            // rows come back in the order that tab's grid uses.
            m_oView.ClearSortColumns();

            // Only one child control is refreshed: allControl1 on the All tab, otherwise the one
            // for m_eCurrentStatusView.
            if (m_bShowAll)
            {
                m_oView.AddSortColumns(allControl1.SorterObjects);
                // With no master schedule chosen the grid is filled with empty schedule and view
                // IDs.
                if (m_oCurrentMasterSchedule == null)
                {
                    // On the All tab, the schedule's DefaultViewID is always sent, whether or not
                    // m_oView is the default view.
                    allControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, string.Empty, string.Empty);
                }
                else
                {
                    allControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID, m_oCurrentMasterSchedule.DefaultViewID);
                }
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        m_oView.AddSortColumns(pendingControl1.SorterObjects);
                        if (m_oCurrentMasterSchedule == null)
                        {
                            pendingControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, string.Empty, string.Empty);
                        }
                        else
                        {
                            // A default view is reported under the schedule's DefaultViewID; a
                            // custom view under its own ID, so the child control records the view
                            // that is really shown.
                            if (m_oView.Default)
                            {
                                pendingControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID, m_oCurrentMasterSchedule.DefaultViewID);
                            }
                            else
                            {
                                pendingControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID, m_oView.ID);
                            }
                        }
                        break;
                    // Same pattern as Pending, using the WIP control's sorters and grid.
                    case AssemblyStatus.WIP:
                        m_oView.AddSortColumns(wipControl1.SorterObjects);
                        if (m_oCurrentMasterSchedule == null)
                        {
                            wipControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, string.Empty, string.Empty);
                        }
                        else
                        {
                            if (m_oView.Default)
                            {
                                wipControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID, m_oCurrentMasterSchedule.DefaultViewID);
                            }
                            else
                            {
                                wipControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID, m_oView.ID);
                            }
                        }

                        break;
                    // Same pattern as Pending, using the Completed control's sorters and grid.
                    case AssemblyStatus.Complete:
                        m_oView.AddSortColumns(completeControl1.SorterObjects);
                        if (m_oCurrentMasterSchedule == null)
                        {
                            completeControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, string.Empty, string.Empty);
                        }
                        else
                        {
                            if (m_oView.Default)
                            {
                                completeControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID, m_oCurrentMasterSchedule.DefaultViewID);
                            }
                            else
                            {
                                completeControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID, m_oView.ID);
                            }
                        }

                        break;
                    default:
                        break;
                }
            }
        }

	    /// <summary>
	    /// Parent master schedule version of RefreshTabStripPanel; it always passes the parent's
	    /// DefaultViewID and picks the colored column with GetFontColor.
	    /// </summary>
	    public void RefreshTabStripPanelParent()
	    {
	        // Column index of "Start Date" in the current view, or -1 when there is none.
	        int FontColorCol = GetFontColor(m_oView);
	        m_oView.ClearSortColumns();

            // Same tab dispatch as RefreshTabStripPanel, keyed on m_oParentCurrentMasterSchedule.
            if (m_bShowAll)
	        {
                m_oView.AddSortColumns(allControl1.SorterObjects);
                // Empty IDs are passed when no parent schedule is loaded.
                if (m_oParentCurrentMasterSchedule == null)
                {
                    allControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, string.Empty,
                        string.Empty);
                }
                else
                {
                    allControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType,
                        m_oParentCurrentMasterSchedule.ScheduleID, m_oParentCurrentMasterSchedule.DefaultViewID);
                }
	        }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        m_oView.AddSortColumns(pendingControl1.SorterObjects);
                        if (m_oParentCurrentMasterSchedule == null)
                        {
                            pendingControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, string.Empty,
                                string.Empty);
                        }
                        else
                        {
                            pendingControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType,
                                m_oParentCurrentMasterSchedule.ScheduleID, m_oParentCurrentMasterSchedule.DefaultViewID);
                        }
                        break;
                    case AssemblyStatus.WIP:
                        m_oView.AddSortColumns(wipControl1.SorterObjects);
                        if (m_oParentCurrentMasterSchedule == null)
                        {
                            wipControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, string.Empty,
                                string.Empty);
                        }
                        else
                        {
                            wipControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType,
                                m_oParentCurrentMasterSchedule.ScheduleID, m_oParentCurrentMasterSchedule.DefaultViewID);
                        }

                        break;
                    case AssemblyStatus.Complete:
                        m_oView.AddSortColumns(completeControl1.SorterObjects);
                        if (m_oParentCurrentMasterSchedule == null)
                        {
                            completeControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType, string.Empty,
                                string.Empty);
                        }
                        else
                        {
                            completeControl1.RefreshListView(m_oView.GenerateListViewItemCollection(FontColorCol), m_eCurrentViewType,
                                m_oParentCurrentMasterSchedule.ScheduleID, m_oParentCurrentMasterSchedule.DefaultViewID);
                        }

                        break;
                    default:
                        break;
                }
            }
	    }

        /// <summary>
        /// Reloads the master schedule, shift and parent master schedule lists from the database;
        /// cbxSelect_SelectedIndexChanged calls it each time the schedule type changes.
        /// </summary>
        private void LoadSchedulesWorkcentersShifts()
        {
            try
            {
                // The two true flags and the user ID are passed as given; the list order becomes
                // the order of items in cbxList.
                m_alMasterSchedules = m_oDataAccess.GetAllMasterSchedules(true, true, m_clsAppObject.User.UserID.ToString());
                // The result is cast through object to NameGUIDList, so a result of any other type
                // throws InvalidCastException, which none of the catch blocks handle.
                m_alShifts = (NameGUIDList)(object)m_oDataAccess.GetAllCompanyShifts();
                // Loaded last; if an earlier call throws, this list keeps its previous value.
                m_alParentMasterSchedules = m_oDataAccess.GetAllParentMasterSchedules(true);
            }
            catch (ViewNotReadyException vnrEx)
            {
                // Each listed exception type is shown to the user and swallowed; fields whose
                // assignment did not run keep their previous values, which are null on the first
                // load.
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

        /// <summary>
        /// This method initializes main user controls: PendingControl, WIPControl  
        /// CompleteControl, CalendarControl,AllControl
        /// </summary>
        private void IntializeControls()
        {
            // Enables the cbxSelect and cbxList handlers; it must be set before
            // cbxSelect.SelectedIndex is set below, or that change would do nothing.
            m_StatusLoad = true;
            // Each child control is initialised with the same collaborators before its events are
            // hooked.
            pendingControl1.Initialize(m_clsAppObject,m_oDataAccess, m_oConfig, m_bEditMode, m_eCurrentViewType,m_InvAppObject);
            // The Pending tab gets the largest set of handlers, including start date, hold, plan
            // ship date, move, remove and add.
            pendingControl1.ChangeStart +=new ChangeStartEventHandler(OnChangeStart);
            pendingControl1.ChangeCompletion += new ChangeCompletionEventHandler(OnChangeCompletion);
            pendingControl1.ChangePlanShipDate +=new ChangeDateEventHandler(OnChangePlanShipDate);
            pendingControl1.ChangeToHold += new ChangeHoldEventHandler(OnChangeToHold);
            pendingControl1.ChangeLoad += new ChangeLoadDateEventHandler(OnChangeLoadDate);
            pendingControl1.ViewEditFilter += new OnViewEditFilterEventHandler(OnViewEditFilter);
            pendingControl1.ChangeView += new ChangeViewEventHandler(OnChangeView);
            pendingControl1.MarkAsRush += new MarkAsRushEventHandler(OnMarkAsRush);
            pendingControl1.ViewPurchasedParts += new ViewPurchasedPartsEventHandler(OnViewPurchasedParts);
            pendingControl1.ReleaseToWIP += new ReleaseToWIPEventHandler(OnReleaseToWIP);
            pendingControl1.ColumnClick += new ZALDETIAColumnClickEventHandler(OnColumnClick);
            pendingControl1.DisplayReports += new DisplayReportsEventHandler(OnDisplayReports);
            pendingControl1.ExportReportXml += new ExportReportXmlEventHandler(OnExportReportXml);
            pendingControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(OnViewEditWorkOrder);
            // Sort, column click and sort removal events from every tab end in SaveUserPreferences
            // and a grid refresh.
            pendingControl1.Sort += new OnSortHandler(OnSort);
            pendingControl1.RemoveOverridenSort += new OnRemoveOverridenSortHandler(OnRemoveOverridenSort);
            pendingControl1.DisplayModel += new ShowModelEventHandler(DisplayModel); //Modeling
            pendingControl1.MoveItem += new OnMoveItemEventHandler(OnMoveItem);
            pendingControl1.RemoveItem += new OnRemoveItemEventHandler(OnRemoveItem);
            pendingControl1.AddItem += new OnAddItemEventHandler(OnAddItem);
            // Refresh and Barcoding are plain EventHandler events; both lead to handlers that
            // either search again or open the barcode form.
            pendingControl1.Refresh += new EventHandler(OnRefresh);
            pendingControl1.Barcoding += new EventHandler(OnScanBarcode);
            pendingControl1.SearchFilter += new SearchFilterEventHandler(OnSearchFilter);

            // WIP adds sort-order saving, bin location and the release back to Pending or on to
            // Complete, and has no start date, hold or move handlers.
            wipControl1.Initialize(m_clsAppObject, m_oDataAccess, m_oConfig, m_bEditMode, m_eCurrentViewType,m_InvAppObject);
            wipControl1.ChangeCompletion += new ChangeCompletionEventHandler(OnChangeCompletion);
            wipControl1.ChangeLoad += new ChangeLoadDateEventHandler(OnChangeLoadDate);
            wipControl1.ChangeView += new ChangeViewEventHandler(OnChangeView);
            wipControl1.SaveSortOrder += new SaveSortOrderEventHandler(OnSaveSortOrder);
            wipControl1.MarkAsRush += new MarkAsRushEventHandler(OnMarkAsRush);
            wipControl1.SetBinLocation += new SetBinLocationEventHandler(OnSetBinLocation);
            wipControl1.ReleaseToPending += new ReleaseToPendingEventHandler(OnReleaseToPending);
            wipControl1.ReleaseToComplete += new ReleaseToCompleteEventHandler(OnReleaseToComplete);
            wipControl1.ColumnClick += new ZALDETIAColumnClickEventHandler(OnColumnClick);
            wipControl1.DisplayReports += new DisplayReportsEventHandler(OnDisplayReports);
            wipControl1.ExportReportXml += new ExportReportXmlEventHandler(OnExportReportXml);
            wipControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(OnViewEditWorkOrder);
            wipControl1.Sort += new OnSortHandler(OnSort);
            wipControl1.RemoveOverridenSort += new OnRemoveOverridenSortHandler(OnRemoveOverridenSort);
            wipControl1.DisplayModel += new ShowModelEventHandler(DisplayModel); //Modeling
            wipControl1.Refresh += new EventHandler(OnRefresh);
            wipControl1.Barcoding += new EventHandler(OnScanBarcode);
            wipControl1.ViewEditFilter += new OnViewEditFilterEventHandler(OnViewEditFilter);
            wipControl1.SearchFilter += new SearchFilterEventHandler(OnSearchFilter);

            // The Completed tab only gets viewing, sorting, reporting, editing and filter
            // handlers.
            completeControl1.Initialize(m_clsAppObject, m_oDataAccess, m_oConfig, m_bEditMode, m_eCurrentViewType,m_InvAppObject);
            completeControl1.ChangeView += new ChangeViewEventHandler(OnChangeView);
            completeControl1.ColumnClick += new ZALDETIAColumnClickEventHandler(OnColumnClick);
            completeControl1.DisplayReports += new DisplayReportsEventHandler(OnDisplayReports);
            completeControl1.ExportReportXml += new ExportReportXmlEventHandler(OnExportReportXml);
            completeControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(OnViewEditWorkOrder);
            completeControl1.Sort += new OnSortHandler(OnSort);
            completeControl1.RemoveOverridenSort += new OnRemoveOverridenSortHandler(OnRemoveOverridenSort);
            completeControl1.DisplayModel += new ShowModelEventHandler(DisplayModel); //Modeling
            completeControl1.Refresh += new EventHandler(OnRefresh);
            completeControl1.Barcoding += new EventHandler(OnScanBarcode);
            completeControl1.ViewEditFilter += new OnViewEditFilterEventHandler(OnViewEditFilter);
            completeControl1.SearchFilter += new SearchFilterEventHandler(OnSearchFilter);

            // The All tab gets the same handler set as Completed.
            allControl1.Initialize(m_clsAppObject, m_oDataAccess, m_oConfig, m_bEditMode, m_eCurrentViewType,m_InvAppObject);
            allControl1.ChangeView += new ChangeViewEventHandler(OnChangeView);
            allControl1.ColumnClick += new ZALDETIAColumnClickEventHandler(OnColumnClick);
            allControl1.DisplayReports += new DisplayReportsEventHandler(OnDisplayReports);
            allControl1.ExportReportXml += new ExportReportXmlEventHandler(OnExportReportXml);
            allControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(OnViewEditWorkOrder);
            allControl1.Sort += new OnSortHandler(OnSort);
            allControl1.RemoveOverridenSort += new OnRemoveOverridenSortHandler(OnRemoveOverridenSort);
            allControl1.DisplayModel += new ShowModelEventHandler(DisplayModel); //Modeling
            allControl1.Refresh += new EventHandler(OnRefresh);
            allControl1.Barcoding += new EventHandler(OnScanBarcode);
            allControl1.ViewEditFilter += new OnViewEditFilterEventHandler(OnViewEditFilter);
            allControl1.SearchFilter += new SearchFilterEventHandler(OnSearchFilter);
            // The calendar panel and control are hidden at startup and are not shown anywhere in
            // this control.
            panel1.Visible = false; //Calendar Control
            calendarControl1.Visible = false;

            #region Setup Schedule Combobox
            //Setup Schedule Combobox
                cbxSelect.Items.Clear();
	            // Index 0; cbxSelect_SelectedIndexChanged treats it as the parent master schedule
	            // list.
	            cbxSelect.Items.Add("Choose Work Order Schedules...");
	            // Index 1; treated as the master schedule list.
	            cbxSelect.Items.Add("Choose Assembly Schedules...");
            #endregion Setup Schedule Combobox

            #region Setup List Combobox
            //Setup List Combobox
                cbxView.Items.Clear();
                // cbxView is hidden by ShowHideViewCBX(false) below and its change handler is
                // empty.
                cbxView.Items.Add("WorkOrder View");
                cbxView.Items.Add("Assembly View");
            #endregion Setup List Combobox

            #region Setup Date Type ComboBox
            // BeginUpdate and EndUpdate stop the combo from redrawing for each added item.
            this.comboxBoxTypeDate.BeginUpdate();
            this.comboxBoxTypeDate.Items.Clear();
            // Enum.GetValues returns the values in order of their underlying numbers, so combo
            // positions follow the enum; None is left out.
            foreach (FilterTypeDateSchedule oFilterTypeDateSchedule in Enum.GetValues(typeof(FilterTypeDateSchedule)))
            {
                if (oFilterTypeDateSchedule != FilterTypeDateSchedule.None)
                {
                    this.comboxBoxTypeDate.Items.Add(oFilterTypeDateSchedule);
                }
            }
            this.comboxBoxTypeDate.EndUpdate();
            // Selects the first date type only if the enum had a value besides None; later casts
            // of SelectedItem need a selection.
            if(this.comboxBoxTypeDate.Items.Count > 0)
            {
                this.comboxBoxTypeDate.SelectedIndex = 0;
            }

            #endregion Setup Date Type ComboBox

            // Loads all lists once; setting cbxSelect.SelectedIndex below triggers a second load
            // through its change handler.
            LoadSchedulesWorkcentersShifts();

            // Starts with the "ALL" dates option, which keeps the date pickers and the date type
            // combo disabled.
            this.rbAll.Checked = true;
            if (cbxSelect.Items.Count > 0)
            {
                // Raises cbxSelect_SelectedIndexChanged with m_StatusLoad already true, which
                // fills cbxList with master schedules and colors them by item count.
                cbxSelect.SelectedIndex = 1; //Choose Assembly Schedules
            }
            
            // Hides the arrow and the view type combo.
            ShowHideViewCBX(false);
        }

        /// <summary>
        /// Shows or hides the third step arrow and cbxView; showing also resets it to the WorkOrder
        /// View entry.
        /// </summary>
        private void ShowHideViewCBX(bool show)
        {
            if (show)
            {
                this.lblStep3.Visible = true;
                this.cbxView.Visible = true;
                this.cbxView.SelectedIndex = 0; //WorkOrder View
            }
            else
            {
                this.lblStep3.Visible = false;
                this.cbxView.Visible = false;
            }
        }

        /// <summary>
        /// This function update MenuItem 
        /// </summary>
        /// <param name="showMoveItem"></param>
        private void UpdateMenuItem(bool showMoveItem)
        {
            // Finds the selected tab by its index and then matches on the tab's Text, which stays
            // correct after Initialize removes tabs.
            ActiproSoftware.Controls.TabStripPanelItem oTabStripPanelItem = this.tabStripPanel1.Items[this.tabStripPanel1.SelectedIndex];

            // The null checks guard the child control fields; the designer creates all four
            // controls.
            if (oTabStripPanelItem.Text == "Pending")
            {
                if (pendingControl1 != null)
                {
                    pendingControl1.UpdateMenuItem(showMoveItem);
                }
            }
            else if (oTabStripPanelItem.Text == "WIP")
            {
                if (wipControl1 != null)
                {
                    wipControl1.UpdateMenuItem(showMoveItem);
                }
            }
            else if (oTabStripPanelItem.Text == "Completed")
            {
                if (completeControl1 != null)
                {
                    completeControl1.UpdateMenuItem(showMoveItem);
                }
            }
            else if (oTabStripPanelItem.Text == "All")
            {
                if (allControl1 != null)
                {
                    allControl1.UpdateMenuItem(showMoveItem);
                }
            }
        }

        /// <summary>
        /// This function updates the colors of Ms or PMS cbxList and loads count information
        /// </summary>
        private void GetCountSearch(ref ZALDETIA.View.MasterScheduleViewList oMasterScheduleViewList)
        {
            // Fills each master schedule entry with a view and then asks the data layer for item
            // counts; PopulateColor colors cbxList from the counts.
            try
            {
                //MS or PMS
                if (m_eScheduleView == ScheduleViews.MasterSchedule)
                {
                    // During OnChangeView the entries keep the views resolved earlier and only the
                    // counts are refreshed.
                    if (!m_bOnChangeView)
                    {    //Get View of every Master Schedule
                        // Collects every schedule's DefaultViewID so all default views can be
                        // fetched in one call.
                        ArrayList OriginalDefaultViewArrList = new ArrayList();
                        for (int i = 0; i < oMasterScheduleViewList.Count; i++)
                        {
                            ZALDETIA.View.MasterScheduleView MasterViewItem = oMasterScheduleViewList[i];
                            OriginalDefaultViewArrList.Add(MasterViewItem.DefaultViewID);
                        }
                        // The returned list replaces the ID list and holds view objects, which are
                        // matched back to schedules by ID below.
                        OriginalDefaultViewArrList = m_oDataAccess.GetView(OriginalDefaultViewArrList);

                        //Put the view in the MasterScheduleViewItem based on
                        //if its WorkOrder or Assembly View
                        for (int i = 0; i < oMasterScheduleViewList.Count; i++)
                        {
                            ZALDETIA.View.MasterScheduleView MasterViewItem = oMasterScheduleViewList[i];

                            //Get View of every Master Schedule
                            ZALDETIA.View.IView OriginalDefaultView = null;
                            if (OriginalDefaultView != null)
                            {
                                if (OriginalDefaultView.ID != Guid.Empty.ToString())
                                {   //Set when a new chosen view is selected
                                    OriginalDefaultView = GetViewPreference();
                                }
                            }
                            else if (MasterViewItem.DefaultViewID != Guid.Empty.ToString())
                            {   //Gets View from database
                                // Linear search of the fetched views by ID; with no match the
                                // entry's view stays null.
                                for (int j = 0; j < OriginalDefaultViewArrList.Count; j++)
                                {
                                    ZALDETIA.View.IView oView = (ZALDETIA.View.IView)OriginalDefaultViewArrList[j];
                                    if (oView.ID == MasterViewItem.DefaultViewID)
                                    {
                                        OriginalDefaultView = oView;
                                        break;
                                    }
                                }
                            }
                            else if (MasterViewItem.ScheduleType == ViewTypes.Assembly)
                            {
                                // With no stored default view, an assembly schedule gets a
                                // generated assembly view in the schema chosen by
                                // UseFENMEROSchema.
                                OriginalDefaultView = AssemblyView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                            }
                            else
                            {
                                // Every non-assembly schedule without a stored view gets a
                                // generated work order view.
                                OriginalDefaultView = WorkOrderView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                            }

                            //Put View into MasterScheduleViewItem
                            MasterViewItem.IView = OriginalDefaultView;
                        }
                    }

                    // Counts follow the same filter the grid would use: All tab with or without a
                    // work order number, status only when rbAll is checked, or status plus a date
                    // range of the chosen date type.
                    if (m_bShowAll)
                    {
                        if (m_bSearchWorkOrderNumber)
                        {
                            // The work order number comes from m_sWorkOrderNumber, which only
                            // btnSearch_Click copies from the text box.
                            this.m_oDataAccess.GetCountAssemblyViewItems(ref oMasterScheduleViewList, m_sWorkOrderNumber);
                        }
                        else
                        {
                            this.m_oDataAccess.GetCountAssemblyViewItems(ref oMasterScheduleViewList);
                        }
                    }
                    else
                    {
                        if (this.rbAll.Checked)
                        {
                            // Counts only items in the visible tab's status; rbAll here is the
                            // "ALL dates" option.
                            this.m_oDataAccess.GetCountAssemblyViewItems(ref oMasterScheduleViewList, m_eCurrentStatusView);
                        }
                        else
                        {
                            // The selected item is cast straight to the enum; the combo always
                            // holds enum values, added in IntializeControls.
                            FilterTypeDateSchedule eFilterTypeDateSchedule = (FilterTypeDateSchedule)this.comboxBoxTypeDate.SelectedItem;
                            // Picker values are passed even when cbxNull is checked; only the grid
                            // search switches to DateTime.MinValue.
                            this.m_oDataAccess.GetCountAssemblyViewItems(ref oMasterScheduleViewList, m_eCurrentStatusView, this.dtStartDate.Value, this.dtEndDate.Value, eFilterTypeDateSchedule);
                        }
                    }
                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

		/// <summary>
		///  DoSearch( )
		/// </summary>
		private void DoSearch()
		{
			//Stops if not currently in load phase
			if(m_StatusSelected) 
				return;

			//Checks Master Schedule ListBox and Workcenter 
			if(cbxSelect.SelectedIndex == -1 || cbxList.SelectedIndex == -1) 
				return;

			// Everything from the wait cursor to the grid refresh is inside the try, so the
			// finally block always restores the cursor.
			try
			{
                //Change Cursor
				Cursor = Cursors.WaitCursor;
				// Repaints at once so the wait cursor and cleared state show before the queries
				// start.
				Refresh();

                // Lets the visible child control prepare for new data before m_oView is refilled.
                StartSearch();

                #region Get what items are Sequence/WO List Schedule Type

                //PMS
                if (m_eScheduleView == ScheduleViews.ParentMasterSchedule)
                {
                    #region PMS

                    //Work Center Controls
                    wipControl1.DisableMenuDisplay();
                    // Parent schedules disable the child controls' menus; the master schedule
                    // branch enables them again.
                    completeControl1.DisableMenuDisplay();
                    pendingControl1.DisableMenuDisplay();
                    allControl1.DisableMenuDisplay();

                    // The work center and master schedule are cleared, so handlers that check for
                    // a master schedule see none.
                    m_oCurrentWorkCenter = null;
                    m_oCurrentMasterSchedule = null;
                    // cbxList was filled in the same order as m_alParentMasterSchedules, so the
                    // combo index selects the matching schedule.
                    m_oParentCurrentMasterSchedule = m_alParentMasterSchedules[cbxList.SelectedIndex];

                    //Get an updated carbon copy of Parent Master Schedule
                    m_oParentCurrentMasterSchedule = m_oDataAccess.GetParentMasterSchedule(m_oParentCurrentMasterSchedule.ScheduleID);

                    // The parent schedule's type decides how rows are queried and which default
                    // view applies.
                    m_eCurrentViewType = m_oParentCurrentMasterSchedule.ScheduleType;

                    //Get ViewID  from Correct Tab
                    if (!m_bOnChangeView)
                    {
                        // View resolution order: a tab-stored view with a real ID, then the
                        // parent's stored default view, then a generated work order view.
                        ZALDETIA.View.IView oView = GetViewPreferenceParent();
                        if (oView != null)
                        {
                            // A stored preference with the empty Guid as its ID means no saved
                            // view was chosen, so the fallbacks apply.
                            if (oView.ID != Guid.Empty.ToString())
                            {//Set when a new chosen view is selected
                                // A tab preference with a real ID wins over the schedule's default
                                // view.
                                m_oView = oView;
                            }
                            else if (m_oParentCurrentMasterSchedule.DefaultViewID != Guid.Empty.ToString())
                            {//Gets View from database
                                // Loads the parent schedule's saved default view by ID.
                                m_oView = m_oDataAccess.GetView(m_oParentCurrentMasterSchedule.DefaultViewID);
                            }
                            else
                            {
                                // Parent schedules fall back to a generated work order view
                                // whatever their type.
                                m_oView = WorkOrderView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                            }
                        }
                        else if (m_oParentCurrentMasterSchedule.DefaultViewID != Guid.Empty.ToString())
                        {//Gets View from database
                            m_oView = m_oDataAccess.GetView(m_oParentCurrentMasterSchedule.DefaultViewID);
                        }
                        else
                        {
                            m_oView = WorkOrderView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                        }
                    }

                    //Load item information grid: NEW WAY
                    if (m_bShowAll)
                    {
                        // An empty sequence ID string is passed on every parent schedule query
                        // here.
                        string SourceSequenceIDs = string.Empty;
                        if (this.m_bSearchWorkOrderNumber)
                        {
                            // The data layer fills m_oView's items directly; nothing is returned.
                            m_oDataAccess.GetWOViewItemsPMS(m_oView, m_oParentCurrentMasterSchedule, this.m_sWorkOrderNumber, SourceSequenceIDs);
                        }
                        else
                        {
                            // In place of a typed work order number, "%" is passed.
                            m_oDataAccess.GetWOViewItemsPMS(m_oView, m_oParentCurrentMasterSchedule, "%", SourceSequenceIDs);
                        }
                    }
                    else
                    {
                        // rbAll queries by status only; rbFrom adds the date range and date type.
                        if (rbAll.Checked)
                        {
                            string SourceSequenceIDs = string.Empty;
                            m_oDataAccess.GetWOViewItemsPMS(m_oView, m_oParentCurrentMasterSchedule, m_eCurrentStatusView, SourceSequenceIDs);
                        }
                        else
                        {
                            string SourceSequenceIDs = string.Empty;
                            FilterTypeDateSchedule FilterTypeDate = (FilterTypeDateSchedule)this.comboxBoxTypeDate.SelectedItem;
                            // When cbxNull is checked, DateTime.MinValue replaces both picker
                            // dates.
                            if (this.cbxNull.Checked == false)
                            {
                                m_oDataAccess.GetWOViewItemsPMS(m_oView, m_oParentCurrentMasterSchedule, m_eCurrentStatusView, "%", dtStartDate.Value, dtEndDate.Value, FilterTypeDate, SourceSequenceIDs);
                            }
                            else
                            {
                                m_oDataAccess.GetWOViewItemsPMS(m_oView, m_oParentCurrentMasterSchedule, m_eCurrentStatusView, "%", DateTime.MinValue,
                                DateTime.MinValue, FilterTypeDate, SourceSequenceIDs);
                            }
                        }
                    }
                    #endregion PMS
                }

                //MS
                else if (m_eScheduleView == ScheduleViews.MasterSchedule)
                {
                    #region MS

                    //Work Center Controls
                    wipControl1.EnableMenuDisplay();
                    completeControl1.EnableMenuDisplay();
                    pendingControl1.EnableMenuDisplay();
                    allControl1.EnableMenuDisplay();

                    m_oCurrentWorkCenter = null;
                    // cbxList was filled in m_alMasterSchedules order, so the index selects the
                    // schedule.
                    m_oCurrentMasterSchedule = m_alMasterSchedules[cbxList.SelectedIndex];

                    //Get an updated carbon copy of Master Schedule
                    m_oCurrentMasterSchedule = m_oDataAccess.GetMasterSchedule(m_oCurrentMasterSchedule.ScheduleID);

                    // Later handlers such as the release, start date and completion date changes
                    // use this type to choose assembly or work order updates.
                    m_eCurrentViewType = m_oCurrentMasterSchedule.ScheduleType;
                    //Only enable Release checkbox if not release locked
                    this.pendingControl1.EnabledButton(m_oCurrentMasterSchedule.ReleaseLocked);
                    this.wipControl1.EnabledButton(m_oCurrentMasterSchedule.ReleaseLocked);

                    //Get ViewID  from Correct Tab
                    if (!m_bOnChangeView)
                    {
                        // Same resolution order as the parent branch, except the generated
                        // fallback depends on the schedule type.
                        ZALDETIA.View.IView oView = GetViewPreference();
                        if (oView != null)
                        {
                            if (oView.ID != Guid.Empty.ToString())
                            {//Set when a new chosen view is selected
                                m_oView = oView;
                            }
                            else if (m_oCurrentMasterSchedule.DefaultViewID != Guid.Empty.ToString())
                            {//Gets View from database
                                m_oView = m_oDataAccess.GetView(m_oCurrentMasterSchedule.DefaultViewID);
                            }
                            else
                            {
                                // The two enum values are compared by their names.
                                if (m_eCurrentViewType.ToString() == ViewTypes.Assembly.ToString())
                                {
                                    m_oView = AssemblyView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                                }
                                else
                                {
                                    m_oView = WorkOrderView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                                }
                            }
                        }
                        else if (m_oCurrentMasterSchedule.DefaultViewID != Guid.Empty.ToString())
                        {//Gets View from database
                            m_oView = m_oDataAccess.GetView(m_oCurrentMasterSchedule.DefaultViewID);
                        }
                        else
                        {
                            if (m_eCurrentViewType.ToString() == ViewTypes.Assembly.ToString())
                            {
                                m_oView = AssemblyView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                            }
                            else
                            {
                                m_oView = WorkOrderView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                            }
                        }
                    }

                    // Four query forms: All tab with or without a work order number, status only,
                    // or status with a date range; each has an assembly and a work order variant
                    // chosen by m_eCurrentViewType.
                    if (m_bShowAll)
                    {
                        if (m_bSearchWorkOrderNumber)
                        {
                            if (m_eCurrentViewType == ViewTypes.Assembly)
                            {
                                m_oDataAccess.GetAssemblyViewItems(m_oView, m_oCurrentMasterSchedule.ScheduleID, this.m_sWorkOrderNumber);
                            }
                            else
                            {
                                m_oDataAccess.GetWOViewItemsByScheduleID(m_oView, m_oCurrentMasterSchedule.ScheduleID, this.m_sWorkOrderNumber);
                            }
                        }
                        else
                        {
                            if (m_eCurrentViewType == ViewTypes.Assembly)
                            {
                                m_oDataAccess.GetAssemblyViewItems(m_oView, m_oCurrentMasterSchedule.ScheduleID);
                            }
                            else
                            {
                                m_oDataAccess.GetWOViewItemsByScheduleID(m_oView, m_oCurrentMasterSchedule.ScheduleID);
                            }
                        }
                    }
                    else
                    {
                        // With "ALL" chosen, items are limited to the visible tab's status with no
                        // date filter.
                        if (rbAll.Checked)
                        {
                            if (m_eCurrentViewType == ViewTypes.Assembly)
                            {
                                m_oDataAccess.GetAssemblyViewItems(m_oView, m_oCurrentMasterSchedule.ScheduleID, m_eCurrentStatusView);
                            }
                            else
                            {
                                m_oDataAccess.GetWOViewItemsByScheduleID(m_oView, m_oCurrentMasterSchedule.ScheduleID, m_eCurrentStatusView);
                            }
                        }
                        else
                        {
                            // The date type decides which date column the range applies to.
                            FilterTypeDateSchedule FilterTypeDate = (FilterTypeDateSchedule)this.comboxBoxTypeDate.SelectedItem;
                            if (m_eCurrentViewType == ViewTypes.Assembly)
                            {
                                // cbxNull swaps both dates for DateTime.MinValue.
                                if (this.cbxNull.Checked == false)
                                {
                                    m_oDataAccess.GetAssemblyViewItems(m_oView, m_oCurrentMasterSchedule.ScheduleID, m_eCurrentStatusView,dtStartDate.Value, dtEndDate.Value, FilterTypeDate);
                                }
                                else
                                {
                                    m_oDataAccess.GetAssemblyViewItems(m_oView, m_oCurrentMasterSchedule.ScheduleID, m_eCurrentStatusView, DateTime.MinValue,
                                    DateTime.MinValue, FilterTypeDate);
                                }
                            }
                            else
                            {
                                if (this.cbxNull.Checked == false)
                                {
                                    m_oDataAccess.GetWOViewItemsByScheduleID(m_oView, m_oCurrentMasterSchedule.ScheduleID, m_eCurrentStatusView, dtStartDate.Value, dtEndDate.Value, FilterTypeDate);
                                }
                                else
                                {
                                    m_oDataAccess.GetWOViewItemsByScheduleID(m_oView, m_oCurrentMasterSchedule.ScheduleID, m_eCurrentStatusView, DateTime.MinValue,
                                    DateTime.MinValue, FilterTypeDate);
                                }
                            }
                        }
                    }

                    #endregion MS
                }

                #endregion Get what items are Seequence/WO List Schedule Type

                // Renders the newly filled m_oView into the visible tab's grid using that tab's
                // sort order.
                RefreshTabStripPanel();
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
            finally
            {
                // Restores the cursor whether the search succeeded, failed with a handled
                // exception, or threw another one.
                Cursor = Cursors.Default;
            }

            // Runs after the try block, so focus is set even when a handled exception was shown.
            SetFocusItems();
		}

        /// <summary>
        /// Turns quoted sequence IDs into plain ones and asks the data layer to fill the view with
        /// those sequences from the given schedule. From "'a', 'b'".Split(','), items "'a'" and "
        /// 'b'" become "a" and "b".
        /// </summary>
        private void GenerateDataMasterScheduleRelatedSchedule(ZALDETIA.View.IView view, AssemblyStatus assemblyStatus, ZALDETIA.View.IView viewSelected, string[] arData, String ScheduleID, string AssemblyInstruction)
        {
            ArrayList alIDs = new ArrayList();
            for (int i = 0; i < arData.Length; i++)
            {
                string strLocal;
                // Trim removes the space left after each comma by the split in
                // PrintReleaseReportsRelatedSchedule.
                string str = arData[i].Trim();
                // Every single quote is removed, not only the surrounding pair.
                strLocal = str.Replace("'", "");
                alIDs.Add(strLocal);
            }
            // viewSelected is not passed on; the sequence list and the AssemblyInstruction value
            // narrow the rows.
            m_oDataAccess.GetAssemblyViewItemsRelatedSchedule(view, ScheduleID, assemblyStatus, alIDs, AssemblyInstruction);
        }

        /// <summary>
        /// Fills a report view for one related schedule; callers pass the quoted, comma-separated
        /// sequence IDs already split into an array.
        /// </summary>
        private void DoRefreshViewRelatedSchedule(ZALDETIA.View.IView view, AssemblyStatus assenblyStatus, ZALDETIA.View.IView viewSelected, string[] arData, String ScheduleID, string AssemblyInstruction)
        {
            // Nothing is filled unless both selector combos have a selection.
            if (cbxSelect.SelectedIndex == -1 || cbxList.SelectedIndex == -1)
                return;
            try
            {
                // only master schedule here
                if (m_eScheduleView == ScheduleViews.MasterSchedule)
                {
                    // Master schedule view: rows come from the given related schedule and sequence
                    // IDs.
                    GenerateDataMasterScheduleRelatedSchedule(view, assenblyStatus, viewSelected, arData, ScheduleID, AssemblyInstruction);
                }
                else
                {
                    // Any other schedule view is filled through GenerateDataWorkStation, which
                    // ignores the sequence array and schedule ID.
                    GenerateDataWorkStation(view, assenblyStatus, viewSelected);
                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
            finally
            {
                // The cursor is reset even though this method never sets the wait cursor; callers
                // may have set it.
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Fills a report view from the current schedule so reports match the rows selected in
        /// viewSelected; nothing is filled while a parent master schedule is shown.
        /// </summary>
        private void DoRefreshView(ZALDETIA.View.IView view, AssemblyStatus assenblyStatus, ZALDETIA.View.IView viewSelected)
		{
			// No combo selection means no schedule context, so the view is left empty.
			if(cbxSelect.SelectedIndex == -1 || cbxList.SelectedIndex == -1)
				return;
			try
			{
				// Master schedules are filled by GenerateDataMasterSchedule, work centers by
				// GenerateDataWorkStation.
				if(m_eScheduleView == ScheduleViews.MasterSchedule)
				{
					GenerateDataMasterSchedule(view, assenblyStatus, viewSelected);
				}
				else if (m_eScheduleView != ScheduleViews.ParentMasterSchedule) //W_CENTER
				{
                    // Reached only for schedule views other than master and parent master
                    // schedules.
                    GenerateDataWorkStation(view, assenblyStatus, viewSelected);
				}
			}
			catch (ViewNotReadyException vnrEx)
			{
				ExceptionHandler.ShowException(vnrEx);
			}
			catch (UserNotPermittedException unpEx)
			{
				ExceptionHandler.ShowException(unpEx);
			}
			catch (LockViolationException lvEx)
			{
				ExceptionHandler.ShowException(lvEx);
			}
			catch (NetworkException nEx)
			{
				ExceptionHandler.ShowException(nEx);
			}
			catch (GeneralException gEx)
			{
				ExceptionHandler.ShowException(gEx);
			}
			finally
			{
				Cursor = Cursors.Default;
			}
		}

        /// <summary>
        /// Collects the sequence IDs of the rows in viewSelected and loads those sequences from one
        /// child schedule into view.
        /// </summary>
        private void GenerateDataMasterSchedulePMS(ZALDETIA.View.IView view, AssemblyStatus assemblyStatus, ZALDETIA.View.IView viewSelected,MasterSchedule Schedule)
        {
            ArrayList ids = new ArrayList();

            for (int i = 0; i < viewSelected.ViewItems.Count; i++)
            {
                // Each row's Tag is cast to AssemblyToScheduleViewTag, so a row with another tag
                // type throws InvalidCastException.
                ids.Add(((AssemblyToScheduleViewTag)viewSelected.ViewItems[i].Tag).SequenceID.ToString());
            }

            // Only sequences in the given status are requested.
            m_oDataAccess.GetAssemblyViewItems(view, Schedule.ScheduleID, assemblyStatus, ids);
        }

        /// <summary>
        /// Saves sort settings on the visible tab's child control; an empty list clears any
        /// overrides.
        /// </summary>
        private void SaveUserPreferences(ArrayList alColumns)
        {
            if (m_bShowAll)
            {
                this.allControl1.SaveUserPreferences(alColumns);
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        this.pendingControl1.SaveUserPreferences(alColumns);
                        break;
                    case AssemblyStatus.WIP:
                        this.wipControl1.SaveUserPreferences(alColumns);
                        break;
                    case AssemblyStatus.Complete:
                        this.completeControl1.SaveUserPreferences(alColumns);
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Builds the schedule's bin logic object by loading an assembly by name and creating a
        /// type from it by name; returns null after a message when either name is blank.
        /// </summary>
        private IBinLogic CreateBinLogicObject(string assemblyName, string className)
        {
            IBinLogic binLogic = null;

            // Blank names come from schedules without bin logic configured; the user is told and
            // null is returned.
            if (assemblyName.Length == 0 || className.Length == 0)
            {
                ZALDETIABox.Show("BinLogic's assembly and/or class fields are not set; please setup the BinLogic and try again.", 
                    "Error", MessageBoxButtons.OK);
            }
            else
            {
                // Assembly.Load resolves the name through normal assembly binding and throws if it
                // cannot be found.
                System.Reflection.Assembly oAssembly = System.Reflection.Assembly.Load(assemblyName);
                if (oAssembly != null)
                {
                    // The true argument makes the type name match case-insensitively; the result
                    // is cast to IBinLogic, so a type that does not implement it throws
                    // InvalidCastException.
                    binLogic = (IBinLogic)oAssembly.CreateInstance(className, true);
                }
                else
                {
                    ZALDETIABox.Show("Error occurred when attempting to create IBinLogic object " + 
                        assemblyName + "." + className, "Error", MessageBoxButtons.OK);
                }
            }

            return binLogic;
        }

        /// <summary>
        /// Same loading steps as CreateBinLogicObject, for machines that use
        /// ICreateMachineIntegrationFile.
        /// </summary>
        private ICreateMachineIntegrationFile CreateMachineIntegrationObject(string assemblyName, string className)
        {
            ICreateMachineIntegrationFile OutputMachine = null;

            // Both names come from the machine record.
            if (assemblyName.Length == 0 || className.Length == 0)
            {
                ZALDETIABox.Show("Machine's assembly and/or class fields are not set; please setup the machine and try again.", 
                    "Error", MessageBoxButtons.OK);
            }
            else
            {
                System.Reflection.Assembly oAssembly = System.Reflection.Assembly.Load(assemblyName);
                if (oAssembly != null)
                {
                    // Case-insensitive type lookup; the cast throws if the type does not implement
                    // the interface.
                    OutputMachine = (ICreateMachineIntegrationFile)oAssembly.CreateInstance(className, true);
                }
                else
                {
                    ZALDETIABox.Show("Error occurred when attempting to create ICreateMachineIntegrationFile object " + 
                        assemblyName + "." + className, "Error", MessageBoxButtons.OK);
                }
            }

            return OutputMachine;
        }

        /// <summary>
        /// Same loading steps, for machines that use ICreateMachineIntegrationFile2.
        /// </summary>
        private ICreateMachineIntegrationFile2 CreateMachineIntegrationObject2(string assemblyName, string className)
        {
            ICreateMachineIntegrationFile2 OutputMachine = null;

            if (assemblyName.Length == 0 || className.Length == 0)
            {
                ZALDETIABox.Show("Machine's assembly and/or class fields are not set; please setup the machine and try again.",
                    "Error", MessageBoxButtons.OK);
            }
            else
            {
                System.Reflection.Assembly oAssembly = System.Reflection.Assembly.Load(assemblyName);
                if (oAssembly != null)
                {
                    // The result is cast to the second integration interface.
                    OutputMachine = (ICreateMachineIntegrationFile2)oAssembly.CreateInstance(className, true);
                }
                else
                {
                    ZALDETIABox.Show("Error occurred when attempting to create ICreateMachineIntegrationFile object " +
                        assemblyName + "." + className, "Error", MessageBoxButtons.OK);
                }
            }

            return OutputMachine;
        }

        /// <summary>
        /// Prints the chosen paperwork, then cut lists, then labels for a released batch. A report
        /// tied to its own view gets that view refilled with the released rows; a report without
        /// one prints the passed view as is.
        /// </summary>
        private void PrintReleaseReports(ZALDETIA.View.IView view, AssemblyStatus assemblyStatus, ArrayList alSelectedPaperwork, ArrayList alSelectedLabels, ArrayList alSelectedCutList, ViewBatch oBatch)
        {
            for (int i = 0; i < alSelectedPaperwork.Count; i++)
            {
                ActiveReport oReport = (ActiveReport)alSelectedPaperwork[i];

                // A report whose ViewID is the empty Guid prints the passed view directly.
                if (oReport.ViewID != Guid.Empty.ToString()) // AW/WO view
                {
                    // Loads a fresh copy of the report's view so the view on screen is not
                    // changed.
                    IView oView = this.m_oDataAccess.GetView(oReport.ViewID);
                    // Starts from no rows so only the refill below decides the content.
                    oView.ViewItems.Clear();
                    // Refills with the rows that match the released selection in view; the status
                    // argument is WIP for a release.
                    this.DoRefreshView(oView, assemblyStatus, view);

                    // Applies the view's own sort before printing.
                    oView.SortMe();
                    // The batch object gives the report access to the batch's name and notes.
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, oView, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
                else
                {
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, view, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
            }

            // Cut list reports are refilled through DoRefreshCutListView instead of DoRefreshView.
            for (int i = 0; i < alSelectedCutList.Count; i++)
            {
                ActiveReport oReport = (ActiveReport)alSelectedCutList[i];

                if (oReport.ViewID != Guid.Empty.ToString()) // AW/WO view
                {
                    IView oView = this.m_oDataAccess.GetView(oReport.ViewID);
                    oView.ViewItems.Clear();
                    this.DoRefreshCutListView(oView, assemblyStatus, view);

                    oView.SortMe();
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, oView, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
                else
                {
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, view, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
            }

            // Labels print last and use the same refill as paperwork.
            for (int i = 0; i < alSelectedLabels.Count; i++)
            {
                ActiveReport oReport = (ActiveReport)alSelectedLabels[i];

                if (oReport.ViewID != Guid.Empty.ToString()) // AW/WO view
                {
                    IView oView = this.m_oDataAccess.GetView(oReport.ViewID);
                    oView.ViewItems.Clear();
                    this.DoRefreshView(oView, assemblyStatus, view);

                    oView.SortMe();
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, oView, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
                else
                {
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, view, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
            }
        }

        /// <summary>
        /// Prints paperwork, cut lists and labels for one related schedule's batch, limited to the
        /// sequences in AssemblySequenceIDsRelated and optionally reordered by work order.
        /// </summary>
        private void PrintReleaseReportsRelatedSchedule(ZALDETIA.View.IView view, AssemblyStatus assemblyStatus, 
            ArrayList alSelectedPaperwork, ArrayList alSelectedLabels,
            ArrayList alSelectedCutList, ViewBatch oBatch, 
            string AssemblySequenceIDsRelated,
            string ScheduleID,WOSortList oWOSortList, bool ApplyWOSort, string AssemblyInstruction)
        {
            // The IDs arrive quoted and joined with ", "; "'a', 'b'" splits into "'a'" and " 'b'",
            // which GenerateDataMasterScheduleRelatedSchedule trims and unquotes.
            string[] AssemblySequenceIDsArray =AssemblySequenceIDsRelated.Split(','); 

            for (int i = 0; i < alSelectedPaperwork.Count; i++)
            {
                ActiveReport oReport = (ActiveReport)alSelectedPaperwork[i];

                if (oReport.ViewID != Guid.Empty.ToString()) // AW/WO view
                {
                    IView oView = this.m_oDataAccess.GetView(oReport.ViewID);
                    oView.ViewItems.Clear();
                    // With work order sorting on, saved field filters are dropped so no released
                    // sequence is filtered out before the reorder.
                    if (ApplyWOSort)
                    {
                        ClearFilter(oView);
                    }
                    // Refills the report view with only this schedule's released sequences.
                    this.DoRefreshViewRelatedSchedule(oView, assemblyStatus, view, AssemblySequenceIDsArray, ScheduleID, AssemblyInstruction);

                    // The view's own sort runs first; the work order reorder below then replaces
                    // that order.
                    oView.SortMe();
                    if (ApplyWOSort)
                    {
                        // Returns a view whose rows follow the work order order built during the
                        // release.
                        oView = this.m_oDataAccess.SortAssemblySequenceByWorkOrderID(oView, oWOSortList);
                    }
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, oView, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
                else
                {
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, view, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
            }

            for (int i = 0; i < alSelectedCutList.Count; i++)
            {
                ActiveReport oReport = (ActiveReport)alSelectedCutList[i];

                if (oReport.ViewID != Guid.Empty.ToString()) // AW/WO view
                {
                    IView oView = this.m_oDataAccess.GetView(oReport.ViewID);
                    oView.ViewItems.Clear();
                    if (ApplyWOSort)
                    {
                        ClearFilter(oView);
                    }
                    // This call takes AssemblyInstruction before ScheduleID, the reverse of
                    // DoRefreshViewRelatedSchedule.
                    this.DoRefreshCutListViewRelatedSchedule(oView, assemblyStatus, view, AssemblySequenceIDsArray, AssemblyInstruction, ScheduleID);
                    
                    oView.SortMe();
                    if (ApplyWOSort)
                    {
                        oView = this.m_oDataAccess.SortAssemblySequenceByWorkOrderID(oView, oWOSortList);
                    }
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, oView, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
                else
                {
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, view, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
            }

            for (int i = 0; i < alSelectedLabels.Count; i++)
            {
                ActiveReport oReport = (ActiveReport)alSelectedLabels[i];

                if (oReport.ViewID != Guid.Empty.ToString()) // AW/WO view
                {
                    IView oView = this.m_oDataAccess.GetView(oReport.ViewID);
                    oView.ViewItems.Clear();
                    if (ApplyWOSort)
                    {
                        ClearFilter(oView);
                    }
                    // Labels follow the same refill, filter and sort steps as paperwork.
                    this.DoRefreshViewRelatedSchedule(oView, assemblyStatus, view, AssemblySequenceIDsArray, ScheduleID, AssemblyInstruction);

                    oView.SortMe();
                    if (ApplyWOSort)
                    {
                        oView = this.m_oDataAccess.SortAssemblySequenceByWorkOrderID(oView, oWOSortList);
                    }
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, oView, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
                else
                {
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, view, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
            }
        }

        /// <summary>
        /// Prints reports for a child schedule of a parent master schedule; unlike the other print
        /// methods it prints paperwork, labels, then cut lists, and does not pass a batch to the
        /// report.
        /// </summary>
        private void PrintReleaseReportsPMS(ZALDETIA.View.IView view, AssemblyStatus assemblyStatus, ArrayList alSelectedPaperwork,
            ArrayList alSelectedLabels, ArrayList alSelectedCutLists,MasterSchedule ChildSchedule, ViewBatch oBatch)
        {
            for (int i = 0; i < alSelectedPaperwork.Count; i++)
            {
                ActiveReport oReport = (ActiveReport)alSelectedPaperwork[i];

                if (oReport.ViewID != Guid.Empty.ToString()) // AW/WO view
                {
                    IView oView = this.m_oDataAccess.GetView(oReport.ViewID);
                    oView.ViewItems.Clear();
                    // Loads the child schedule's sequences that appear in the selected view.
                    this.DoRefreshViewPMS(oView, assemblyStatus, view, ChildSchedule);

                    // Keeps only the rows that match the user's selection in view.
                    oView = ZALDETIA.View.BaseView.FilterViewWithSelectedItems(oView, view);
                    // This report is built without a batch argument.
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, oView, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
                else
                {
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, view, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
            }

            for (int i = 0; i < alSelectedLabels.Count; i++)
            {
                ActiveReport oReport = (ActiveReport)alSelectedLabels[i];

                if (oReport.ViewID != Guid.Empty.ToString()) // AW/WO view
                {
                    IView oView = this.m_oDataAccess.GetView(oReport.ViewID);
                    oView.ViewItems.Clear();
                    // Same refill and filter as paperwork.
                    this.DoRefreshViewPMS(oView, assemblyStatus, view, ChildSchedule);

                    oView = ZALDETIA.View.BaseView.FilterViewWithSelectedItems(oView, view);
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, oView, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
                else
                {
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, view, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
            }

            for (int i = 0; i < alSelectedCutLists.Count; i++)
            {
                ActiveReport oReport = (ActiveReport)alSelectedCutLists[i];

                if (oReport.ViewID != Guid.Empty.ToString()) // AW/WO view
                {
                    IView oView = this.m_oDataAccess.GetView(oReport.ViewID);
                    oView.ViewItems.Clear();
                    // Cut lists use the same refill as paperwork here, not a cut-list specific
                    // one.
                    this.DoRefreshViewPMS(oView, assemblyStatus, view, ChildSchedule);

                    oView = ZALDETIA.View.BaseView.FilterViewWithSelectedItems(oView, view);
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, oView, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
                else
                {
                    ViewReporting vViewReporting = new ViewReporting(this.m_oDataAccess, view, m_oConfig.ViewTagUseColumnName, m_oConfig);
                    vViewReporting.PrintReport(oReport);
                }
            }
        }

        /// <summary>
        /// DoRefreshViewPMS
        /// </summary>
        /// <param name="view"></param>
        /// <param name="assenblyStatus"></param>
        /// <param name="viewSelected"></param>
        private void DoRefreshViewPMS(ZALDETIA.View.IView view, AssemblyStatus assenblyStatus, ZALDETIA.View.IView viewSelected, MasterSchedule ChildSchedule)
        {
            // Needs a selection in both combos, like the other refresh helpers.
            if (cbxSelect.SelectedIndex == -1 || cbxList.SelectedIndex == -1)
                return;
            try
            {
                // Exceptions from the data layer are shown and swallowed; the view stays as far as
                // it was filled.
                GenerateDataMasterSchedulePMS(view, assenblyStatus, viewSelected,ChildSchedule);
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
            finally
            {
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// Creates the integration object for one machine and writes its output files for the
        /// batch; returns false if a file dialog was cancelled or an output step failed. Machines
        /// without an assembly or class name are skipped and count as success.
        /// </summary>
        private bool CreateOutputMachine(Machine oM, ArrayList oID, string BatchID, string sCounter)
        {
            bool bSucceeded = true;
            // Both the assembly and the class name must be set, otherwise nothing is written.
            if (oM.Assembly.Length > 0 && oM.Class.Length > 0)
            {
                // Class names are compared in upper case; the four listed classes use the second
                // integration interface and every other class uses the first.
                if (oM.Class.ToUpper() != "ZALDETIA.SCHEDULERNET.WEGOMAINTEGRATION" &&
                    oM.Class.ToUpper() != "ZALDETIA.SCHEDULERNET.JOSEPHINTEGRATION" &&
                    oM.Class.ToUpper() != "ZALDETIA.SCHEDULERNET.DEMICHELE" && 
                    oM.Class.ToUpper() != "ZALDETIA.SCHEDULERNET.UrbanWelder".ToUpper())
                {
                    // A null result means creation failed after a message; then nothing is written
                    // and the result stays true.
                    ICreateMachineIntegrationFile OutputMachine = CreateMachineIntegrationObject(oM.Assembly, oM.Class);
                    if (OutputMachine != null)
                    {
                        OutputMachine.DataAccess = this.m_oDataAccess;
                        // The integration reads its parameters from the "MachineIntegrationParams"
                        // section of the loaded configuration.
                        OutputMachine.ConfigXML = this.m_oConfig.GetLoadedXML("MachineIntegrationParams");
                        // The machine's view is used only when it has one and the current master
                        // schedule has no lineal optimization; m_oCurrentMasterSchedule must be
                        // set.
                        OutputMachine.UseView = oM.ViewID != Guid.Empty.ToString() && (!m_oCurrentMasterSchedule.HasLinealOptimization);
                        OutputMachine.CurrentViewType = m_eCurrentViewType;

                        // The CNC integration assembly is skipped here; OutputCNCMachineFiles
                        // writes its files during the release.
                        if (!oM.Assembly.ToLower().Equals("Scheduler.CNCIntegration".ToLower()))
                        {
                            // This integration gets the batch name, which
                            // GetOutputFileMachineIntegration uses as the file extension; others
                            // get an empty batch name.
                            if (oM.Assembly.ToLower().Equals("Scheduler.PMCGlassIntegration".ToLower()))
                            {
                                // &= keeps a false from any step, so one failure makes the whole
                                // call report failure.
                                bSucceeded &= GetOutputFileMachineIntegration(ref OutputMachine, oM, m_sBatchName,sCounter);
                            }
                            else
                            {
                                bSucceeded &= GetOutputFileMachineIntegration(ref OutputMachine, oM,string.Empty, sCounter);
                            }

                            // The output file is written only after its path was resolved, so a
                            // cancelled dialog still lets this call run with the earlier path.
                            bSucceeded &= OutputMachine.CreateOutputFile(BatchID, oM.MachineID.ToString(), oID);
                        }
                    }
                }
                else
                {
                    // Second interface: CreateOutputFile also receives batch information.
                    ICreateMachineIntegrationFile2 OutputMachine = CreateMachineIntegrationObject2(oM.Assembly, oM.Class);
                    if (OutputMachine != null)
                    {
                        OutputMachine.DataAccess = this.m_oDataAccess;
                        OutputMachine.ConfigXML = this.m_oConfig.GetLoadedXML("MachineIntegrationParams");
                        OutputMachine.UseView = oM.ViewID != Guid.Empty.ToString() && (!m_oCurrentMasterSchedule.HasLinealOptimization);
                        OutputMachine.CurrentViewType = m_eCurrentViewType;

                        if (!oM.Assembly.ToLower().Equals("Scheduler.CNCIntegration".ToLower()))
                        {
                            if (oM.Assembly.ToLower().Equals("Scheduler.PMCGlassIntegration".ToLower()))
                            {
                                // Same extension rule as for the first interface.
                                bSucceeded &= GetOutputFileMachineIntegration(ref OutputMachine, oM, m_sBatchName,sCounter);
                            }
                            else
                            {
                                bSucceeded &= GetOutputFileMachineIntegration(ref OutputMachine, oM,string.Empty, sCounter);
                            }
                        }

                        // This integration receives a list holding only the batch name.
                        if (oM.Assembly.ToLower().Equals("Scheduler.UrbanIntegration".ToLower()))
                        {
                            ArrayList AsyBacthNo = new ArrayList();
                            AsyBacthNo.Add(m_sBatchName);

                            // The batch ID, machine ID and the sequence IDs in oID are passed
                            // along with that list.
                            bSucceeded &= OutputMachine.CreateOutputFile(BatchID, oM.MachineID.ToString(), AsyBacthNo, oID);
                        }
                        else if (!oM.Assembly.ToLower().Equals("Scheduler.CNCIntegration".ToLower()))
                        {
                            // Other integrations receive AssBatchOrders, the
                            // "sequenceID;workOrderNumber" pairs built in
                            // DoReleaseToWIPRelatedSchedules.
                            bSucceeded &= OutputMachine.CreateOutputFile(BatchID, oM.MachineID.ToString(), AssBatchOrders, oID);
                        }


                    }
                }

            }

            // True when nothing was attempted or every attempted step succeeded.
            return bSucceeded;
        }

        /// <summary>
        /// Works out the first output file path, and a second one if the machine or integration
        /// defines it, from stored machine settings, the integration's defaults and the batch name;
        /// when stored settings are incomplete it asks with a save dialog. The chosen parts are
        /// written back to the machine and saved if anything was derived. Example: FilePath
        /// "C:\Out", FileName1 "cut", FileExt1 "txt", counter "2" gives "C:\Out\cut2.txt".
        /// </summary>
        private bool GetOutputFileMachineIntegration(ref ICreateMachineIntegrationFile oMachineIntegration, Machine oM, string sBatchName, string sCounter)
        {
            string Filename = string.Empty;
            bool bUpdateDB = false;
            string sFN = string.Empty;
            string sFE = string.Empty;
            string sOutputFilePath = string.Empty;
            // The file name and extension are split at this dot character.
            char sChar = Convert.ToChar(".");

            // Counter "0" becomes empty, so the first schedule's file has no number suffix while
            // later ones get 1, 2 and so on.
            if (sCounter == "0")
                sCounter = string.Empty;

            //Check if FE1 is not Empty
            string[] tmpSplit = oMachineIntegration.DefaultFileName1.Split(sChar);
            // Extension precedence: the batch name, then the stored FileExt1, then the text after
            // the first dot of DefaultFileName1; for "orders.csv" that is "csv".
            if (sBatchName != string.Empty)
            {
                sFE = sBatchName.Trim();

                // A batch-name extension with no stored extension marks the machine record for
                // saving.
                if (oM.FileExt1 == string.Empty)
                    bUpdateDB = true;
            }
            else if (oM.FileExt1 != string.Empty)
            {
                sFE = oM.FileExt1;
            }
            else
            {
                // A default name without a dot gives no extension.
                if (tmpSplit.Length > 1)
                {
                    sFE = tmpSplit[1].Trim();
                    bUpdateDB = true;
                }
            }

            //Check if FN1 is empty
            if (oM.FileName1 != string.Empty)
            {
                // A stored file name wins over the default file name.
                sFN = oM.FileName1;
            }
            else
            {
                // Split always returns at least one element, so this takes the text before the
                // first dot, "orders" for "orders.csv".
                if (tmpSplit.Length > 0)
                {
                    sFN = tmpSplit[0].Trim();
                    bUpdateDB = true;
                }
            }

            //Check if the saved file path exists
            if (oM.FilePath != string.Empty)
            {
                // A stored path is used only if the directory still exists; otherwise the record
                // is marked for saving and the dialog path is taken.
                if (Directory.Exists(oM.FilePath))
                {
                    sOutputFilePath = oM.FilePath;
                    // Adds a trailing backslash so the name can be appended directly; "C:\Out"
                    // becomes "C:\Out\".
                    if (!sOutputFilePath.EndsWith(@"\"))
                    {
                        sOutputFilePath = sOutputFilePath.Trim() + @"\";
                    }
                }
                else
                {
                    // The stored directory is gone, so the path stays empty and the dialog below
                    // opens.
                    bUpdateDB = true;
                }
            }
            else
            {
                // No stored path: the record is marked for saving and the integration's last
                // output path is tried instead.
                bUpdateDB = true;
                //Check if oMachineIntegration's filepath1 is not empty
                //if not then assign it to the outputfilepath
                if (oMachineIntegration.OutputFilePath1 != string.Empty)
                {
                    // OutputFilePath1 is used here only when it names an existing directory.
                    if (Directory.Exists(oMachineIntegration.OutputFilePath1))
                    {
                        sOutputFilePath = oMachineIntegration.OutputFilePath1;
                    }
                }
            }

            //Check if Outputfilepath, FN1, and FE1 are empty then open the save
            //file dialog
            if (sOutputFilePath.Trim() != string.Empty
                && oM.FileName1.Trim() != string.Empty
                && oM.FileExt1.Trim() != string.Empty)
            {
                // No dialog is needed only when the path and the stored FileName1 and FileExt1 are
                // all non-blank; the built name uses the resolved sFN and sFE.
                Filename = sOutputFilePath.Trim() + sFN.Trim() + sCounter.Trim() + "." + sFE;
            }
            else
            {
                //Open the file save dialog
                SaveFileDialog sOutputFile = new SaveFileDialog();
                // A known extension becomes the dialog's default extension and first filter.
                if (sFE != string.Empty)
                {
                    sOutputFile.DefaultExt = sFE;
                    // For "csv" the filter is "csv Files(*.csv)|*.csv|All files (*.*)|*.*".
                    sOutputFile.Filter = sFE + " Files(*." + sFE + ")|*." + sFE + "|All files (*.*)|*.*";
                }
                else
                {
                    sOutputFile.Filter = "All files (*.*)|*.*";
                }
                sOutputFile.Title = "Save File As";

                // Suggests name plus counter, and adds the extension below when there is one.
                sOutputFile.FileName = sFN + sCounter.Trim();
                if (sFE.Trim() != string.Empty)
                {
                    sOutputFile.FileName = sFN.Trim() + sCounter.Trim() + "." + sFE;
                }

                if (sOutputFilePath.Trim() != string.Empty)
                {
                    // Prefixes the known directory so the dialog opens there.
                    sOutputFile.FileName = sOutputFilePath + sOutputFile.FileName;
                }

                // AddExtension appends the default extension when the user types none, and
                // OverwritePrompt asks before replacing an existing file.
                sOutputFile.AddExtension = true;
                sOutputFile.CreatePrompt = false;
                sOutputFile.OverwritePrompt = true;
                sOutputFile.RestoreDirectory = true;
                // Shown without an owner window.
                DialogResult oDialogResult = sOutputFile.ShowDialog();

                // A cancelled dialog returns false before any machine setting is changed or saved.
                if (oDialogResult != DialogResult.OK)
                {
                    return false;
                }

                //Get FP, FN, FE for machine object
                Filename = sOutputFile.FileName;
                // Splits the chosen path at the last backslash: "C:\Out\cut2.txt" gives path
                // "C:\Out\", name "cut2" and extension "txt"; the counter becomes part of the
                // stored name.
                sOutputFilePath = Filename.Substring(0, Filename.LastIndexOf(@"\") + 1);
                tmpSplit = Filename.Substring(Filename.LastIndexOf(@"\") + 1).Split(sChar);
                // Without a dot the whole file name is kept as the name and the extension stays
                // empty.
                sFN = Filename.Substring(Filename.LastIndexOf(@"\") + 1);
                sFE = string.Empty;

                if (tmpSplit.Length > 1)
                {
                    // Only the parts before the first and second dots are kept; "a.b.c" gives name
                    // "a" and extension "b".
                    sFN = tmpSplit[0];
                    sFE = tmpSplit[1];
                }

                // Names longer than 100 characters are cut to 100 before being stored.
                if (sFN.Length > 100)
                {
                    sFN = sFN.Substring(0, 100);
                }

                if (sFE.Length > 100)
                {
                    sFE = sFE.Substring(0, 5);
                }
            }

            //Update machine cursor
            oM.FilePath = sOutputFilePath;
            // The resolved parts are written back onto the machine object; they reach the database
            // only if bUpdateDB is true.
            oM.FileName1 = sFN;
            oM.FileExt1 = sFE;
            // OutputFilePath1 receives the full file name, not just the directory.
            oMachineIntegration.OutputFilePath1 = Filename;
            //Delete old file if exists
            if (File.Exists(Filename))
            {
                // Removes an existing file at the target path so the integration writes a new one.
                File.Delete(Filename);
            }
            
            // A second file is produced when the integration has a second default name or the
            // machine stores any second-file setting.
            if (oMachineIntegration.DefaultFileName2 != string.Empty
                || oM.FileExt2 != string.Empty
                || oM.FileName2 != string.Empty
                || oM.FilePath2 != string.Empty)
            {
                // The second file is resolved from scratch with the same precedence rules, using
                // the "2" settings.
                sFN = string.Empty;
                sFE = string.Empty;
                sOutputFilePath = string.Empty;
                // Split of DefaultFileName2; an empty default gives one empty element.
                tmpSplit = oMachineIntegration.DefaultFileName2.Split(sChar);

                // The batch name also becomes the second file's extension when given.
                if (sBatchName != string.Empty)
                {
                    sFE = sBatchName.Trim();
                    if (oM.FileExt2 == string.Empty)
                        bUpdateDB = true;
                }
                else if (oM.FileExt2 != string.Empty)
                {
                    sFE = oM.FileExt2;
                }
                else if (tmpSplit.Length > 1)
                {
                    sFE = tmpSplit[1].Trim();
                    bUpdateDB = true;
                }

                if (oM.FileName2 != string.Empty)
                {
                    sFN = oM.FileName2;
                }
                else if (tmpSplit.Length > 0)
                {
                    sFN = tmpSplit[0].Trim();
                    bUpdateDB = true;
                }

                // Unlike the first file, the integration's earlier output path is not tried for
                // the second file.
                if (oM.FilePath2 != string.Empty)
                {
                    if (Directory.Exists(oM.FilePath2))
                    {
                        sOutputFilePath = oM.FilePath2;
                        if (!sOutputFilePath.EndsWith(@"\"))
                        {
                            sOutputFilePath = sOutputFilePath.Trim() + @"\";
                        }
                    }
                    else
                    {
                        bUpdateDB = true;
                    }
                }
                else
                {
                    bUpdateDB = true;
                }

                // Same rule as the first file: no dialog only when the path and both stored
                // second-file parts are set.
                if (sOutputFilePath.Trim() != string.Empty
                    && oM.FileName2.Trim() != string.Empty
                    && oM.FileExt2.Trim() != string.Empty)
                {
                    Filename = sOutputFilePath.Trim() + sFN.Trim() + sCounter.Trim() + "." + sFE;
                }
                else
                {
                    // Same dialog setup as for the first file.
                    SaveFileDialog sOutputFile = new SaveFileDialog();
                    if (sFE != string.Empty)
                    {
                        sOutputFile.DefaultExt = sFE;
                        sOutputFile.Filter = sFE + " Files(*." + sFE + ")|*." + sFE + "|All files (*.*)|*.*";
                    }
                    else
                    {
                        sOutputFile.Filter = "All files (*.*)|*.*";
                    }

                    sOutputFile.Title = "Save File As";
                    sOutputFile.FileName = sFN + sCounter.Trim();
                    if (sFE.Trim() != string.Empty)
                    {
                        sOutputFile.FileName = sFN.Trim() + sCounter.Trim() + "." + sFE;
                    }

                    if (sOutputFilePath.Trim() != string.Empty)
                    {
                        sOutputFile.FileName = sOutputFilePath + sOutputFile.FileName;
                    }

                    sOutputFile.AddExtension = true;
                    sOutputFile.CreatePrompt = false;
                    sOutputFile.OverwritePrompt = true;
                    sOutputFile.RestoreDirectory = true;
                    DialogResult oDialogResult2 = sOutputFile.ShowDialog();

                    // Cancelling here returns false after the first file's settings were changed
                    // but before any save.
                    if (oDialogResult2 != DialogResult.OK)
                    {
                        return false;
                    }

                    //Get FP, FN, FE for machine object
                    Filename = sOutputFile.FileName;
                    // Same path, name and extension split as for the first file.
                    sOutputFilePath = Filename.Substring(0, Filename.LastIndexOf(@"\") + 1);
                    tmpSplit = Filename.Substring(Filename.LastIndexOf(@"\") + 1).Split(sChar);
                    sFN = Filename.Substring(Filename.LastIndexOf(@"\") + 1);
                    sFE = string.Empty;

                    if (tmpSplit.Length > 1)
                    {
                        sFN = tmpSplit[0];
                        sFE = tmpSplit[1];
                    }

                    if (sFN.Length > 100)
                    {
                        sFN = sFN.Substring(0, 100);
                    }

                    if (sFE.Length > 100)
                    {
                        sFE = sFE.Substring(0, 5);
                    }
                }
                //Update machine cursor
                oM.FilePath2 = sOutputFilePath;
                oM.FileName2 = sFN;
                oM.FileExt2 = sFE;
                // The second integration path also receives the full file name.
                oMachineIntegration.OutputFilePath2 = Filename;
                //Delete old file if exists
                if (File.Exists(Filename))
                {
                    // Any existing second file is deleted before the integration writes it.
                    File.Delete(Filename);
                }
            }

            // The machine record is saved only when a setting had to be derived, a stored
            // directory was missing, or the user was asked.
            if (bUpdateDB)
            {
                //Update machine Directory Information
                m_oDataAccess.SaveMachine(oM);
            }

            // True means both paths were resolved; file writing happens later in the integration
            // object.
            return true;
        }

        /// <summary>
        /// Same steps as the ICreateMachineIntegrationFile overload above, for integrations
        /// implementing ICreateMachineIntegrationFile2; changes to the path rules have to be made
        /// in both.
        /// </summary>
        private bool GetOutputFileMachineIntegration(ref ICreateMachineIntegrationFile2 oMachineIntegration, Machine oM, string sBatchName, string sCounter)
        {
            string Filename = string.Empty;
            bool bUpdateDB = false;
            string sFN = string.Empty;
            string sFE = string.Empty;
            string sOutputFilePath = string.Empty;
            char sChar = Convert.ToChar(".");

            // A "0" counter means no suffix, as in the first overload.
            if (sCounter == "0")
                sCounter = string.Empty;

            //Check if FE1 is not Empty
            string[] tmpSplit = oMachineIntegration.DefaultFileName1.Split(sChar);
            // Batch name, then stored extension, then the default name's extension.
            if (sBatchName != string.Empty)
            {
                sFE = sBatchName.Trim();

                if (oM.FileExt1 == string.Empty)
                    bUpdateDB = true;
            }
            else if (oM.FileExt1 != string.Empty)
            {
                sFE = oM.FileExt1;
            }
            else
            {
                if (tmpSplit.Length > 1)
                {
                    sFE = tmpSplit[1].Trim();
                    bUpdateDB = true;
                }
            }

            //Check if FN1 is empty
            if (oM.FileName1 != string.Empty)
            {
                sFN = oM.FileName1;
            }
            else
            {
                if (tmpSplit.Length > 0)
                {
                    sFN = tmpSplit[0].Trim();
                    bUpdateDB = true;
                }
            }

            //Check if the saved file path exists
            if (oM.FilePath != string.Empty)
            {
                // A stored directory that no longer exists forces the dialog.
                if (Directory.Exists(oM.FilePath))
                {
                    sOutputFilePath = oM.FilePath;
                    if (!sOutputFilePath.EndsWith(@"\"))
                    {
                        sOutputFilePath = sOutputFilePath.Trim() + @"\";
                    }
                }
                else
                {
                    bUpdateDB = true;
                }
            }
            else
            {
                bUpdateDB = true;
                //Check if oMachineIntegration's filepath1 is not empty
                //if not then assign it to the outputfilepath
                if (oMachineIntegration.OutputFilePath1 != string.Empty)
                {
                    if (Directory.Exists(oMachineIntegration.OutputFilePath1))
                    {
                        sOutputFilePath = oMachineIntegration.OutputFilePath1;
                    }
                }
            }

            //Check if Outputfilepath, FN1, and FE1 are empty then open the save
            //file dialog
            if (sOutputFilePath.Trim() != string.Empty
                && oM.FileName1.Trim() != string.Empty
                && oM.FileExt1.Trim() != string.Empty)
            {
                // Built only when the directory and both stored first-file parts are set.
                Filename = sOutputFilePath.Trim() + sFN.Trim() + sCounter.Trim() + "." + sFE;
            }
            else
            {
                //Open the file save dialog
                SaveFileDialog sOutputFile = new SaveFileDialog();
                if (sFE != string.Empty)
                {
                    sOutputFile.DefaultExt = sFE;
                    sOutputFile.Filter = sFE + " Files(*." + sFE + ")|*." + sFE + "|All files (*.*)|*.*";
                }
                else
                {
                    sOutputFile.Filter = "All files (*.*)|*.*";
                }
                sOutputFile.Title = "Save File As";

                sOutputFile.FileName = sFN + sCounter.Trim();
                if (sFE.Trim() != string.Empty)
                {
                    sOutputFile.FileName = sFN.Trim() + sCounter.Trim() + "." + sFE;
                }

                if (sOutputFilePath.Trim() != string.Empty)
                {
                    sOutputFile.FileName = sOutputFilePath + sOutputFile.FileName;
                }

                sOutputFile.AddExtension = true;
                sOutputFile.CreatePrompt = false;
                sOutputFile.OverwritePrompt = true;
                sOutputFile.RestoreDirectory = true;
                // A cancel returns false before any setting is changed.
                DialogResult oDialogResult = sOutputFile.ShowDialog();

                if (oDialogResult != DialogResult.OK)
                {
                    return false;
                }

                //Get FP, FN, FE for machine object
                Filename = sOutputFile.FileName;
                // The chosen path is split into directory, name and extension as in the first
                // overload.
                sOutputFilePath = Filename.Substring(0, Filename.LastIndexOf(@"\") + 1);
                tmpSplit = Filename.Substring(Filename.LastIndexOf(@"\") + 1).Split(sChar);
                sFN = Filename.Substring(Filename.LastIndexOf(@"\") + 1);
                sFE = string.Empty;

                if (tmpSplit.Length > 1)
                {
                    sFN = tmpSplit[0];
                    sFE = tmpSplit[1];
                }

                if (sFN.Length > 100)
                {
                    sFN = sFN.Substring(0, 100);
                }

                if (sFE.Length > 100)
                {
                    sFE = sFE.Substring(0, 5);
                }
            }

            //Update machine cursor
            oM.FilePath = sOutputFilePath;
            oM.FileName1 = sFN;
            oM.FileExt1 = sFE;
            // Stores the full chosen path on the integration.
            oMachineIntegration.OutputFilePath1 = Filename;
            //Delete old file if exists
            if (File.Exists(Filename))
            {
                File.Delete(Filename);
            }

            // Second file handling as in the first overload.
            if (oMachineIntegration.DefaultFileName2 != string.Empty
                || oM.FileExt2 != string.Empty
                || oM.FileName2 != string.Empty
                || oM.FilePath2 != string.Empty)
            {
                sFN = string.Empty;
                sFE = string.Empty;
                sOutputFilePath = string.Empty;
                tmpSplit = oMachineIntegration.DefaultFileName2.Split(sChar);

                if (sBatchName != string.Empty)
                {
                    sFE = sBatchName.Trim();
                    if (oM.FileExt2 == string.Empty)
                        bUpdateDB = true;
                }
                else if (oM.FileExt2 != string.Empty)
                {
                    sFE = oM.FileExt2;
                }
                else if (tmpSplit.Length > 1)
                {
                    sFE = tmpSplit[1].Trim();
                    bUpdateDB = true;
                }

                if (oM.FileName2 != string.Empty)
                {
                    sFN = oM.FileName2;
                }
                else if (tmpSplit.Length > 0)
                {
                    sFN = tmpSplit[0].Trim();
                    bUpdateDB = true;
                }

                if (oM.FilePath2 != string.Empty)
                {
                    if (Directory.Exists(oM.FilePath2))
                    {
                        sOutputFilePath = oM.FilePath2;
                        if (!sOutputFilePath.EndsWith(@"\"))
                        {
                            sOutputFilePath = sOutputFilePath.Trim() + @"\";
                        }
                    }
                    else
                    {
                        bUpdateDB = true;
                    }
                }
                else
                {
                    bUpdateDB = true;
                }

                if (sOutputFilePath.Trim() != string.Empty
                    && oM.FileName2.Trim() != string.Empty
                    && oM.FileExt2.Trim() != string.Empty)
                {
                    // Path, name, counter and extension joined for the second file.
                    Filename = sOutputFilePath.Trim() + sFN.Trim() + sCounter.Trim() + "." + sFE;
                }
                else
                {
                    SaveFileDialog sOutputFile = new SaveFileDialog();
                    if (sFE != string.Empty)
                    {
                        sOutputFile.DefaultExt = sFE;
                        sOutputFile.Filter = sFE + " Files(*." + sFE + ")|*." + sFE + "|All files (*.*)|*.*";
                    }
                    else
                    {
                        sOutputFile.Filter = "All files (*.*)|*.*";
                    }

                    sOutputFile.Title = "Save File As";
                    sOutputFile.FileName = sFN + sCounter.Trim();
                    if (sFE.Trim() != string.Empty)
                    {
                        sOutputFile.FileName = sFN.Trim() + sCounter.Trim() + "." + sFE;
                    }

                    if (sOutputFilePath.Trim() != string.Empty)
                    {
                        sOutputFile.FileName = sOutputFilePath + sOutputFile.FileName;
                    }

                    sOutputFile.AddExtension = true;
                    sOutputFile.CreatePrompt = false;
                    sOutputFile.OverwritePrompt = true;
                    sOutputFile.RestoreDirectory = true;
                    DialogResult oDialogResult2 = sOutputFile.ShowDialog();

                    if (oDialogResult2 != DialogResult.OK)
                    {
                        // Cancelling the second dialog returns false without saving the machine.
                        return false;
                    }

                    //Get FP, FN, FE for machine object
                    Filename = sOutputFile.FileName;
                    sOutputFilePath = Filename.Substring(0, Filename.LastIndexOf(@"\") + 1);
                    tmpSplit = Filename.Substring(Filename.LastIndexOf(@"\") + 1).Split(sChar);
                    sFN = Filename.Substring(Filename.LastIndexOf(@"\") + 1);
                    sFE = string.Empty;

                    if (tmpSplit.Length > 1)
                    {
                        sFN = tmpSplit[0];
                        sFE = tmpSplit[1];
                    }

                    if (sFN.Length > 100)
                    {
                        sFN = sFN.Substring(0, 100);
                    }

                    if (sFE.Length > 100)
                    {
                        sFE = sFE.Substring(0, 5);
                    }
                }
                //Update machine cursor
                oM.FilePath2 = sOutputFilePath;
                oM.FileName2 = sFN;
                oM.FileExt2 = sFE;
                oMachineIntegration.OutputFilePath2 = Filename;
                //Delete old file if exists
                if (File.Exists(Filename))
                {
                    File.Delete(Filename);
                }
            }

            // Saves the machine only when a setting was derived or chosen.
            if (bUpdateDB)
            {
                //Update machine Directory Information
                m_oDataAccess.SaveMachine(oM);
            }

            return true;
        }

        /// <summary>
        /// Linear search of the loaded master schedules by ID; returns null when none matches,
        /// including when the list has not been loaded.
        /// </summary>
        private MasterSchedule GetMasterSchedule(string scheduleID)
        {
            MasterSchedule returnSchedule = null;

            for (int i = 0; i < this.m_alMasterSchedules.Count; i++)
            {
                MasterSchedule thisSchedule = this.m_alMasterSchedules[i];
                if (thisSchedule.ScheduleID == scheduleID)
                {
                    returnSchedule = thisSchedule;
                    break;
                }
            }

            return returnSchedule;
        }

        /// <summary>
        /// Runs the schedule's bin logic on the released items. Returns true when the schedule is
        /// unknown, has no binning assembly or class, or the object could not be created; only a
        /// CreateBins result can make it false.
        /// </summary>
        private bool RunBinLogic(string scheduleID, ArrayList items)
        {
            bool bSucceeded = false;

            MasterSchedule oMasterSchedule = this.GetMasterSchedule(scheduleID);

            // Missing binning settings are not an error; the release carries on as succeeded.
            if (oMasterSchedule != null &&
                oMasterSchedule.BinningAssembly.Length > 0 &&
                oMasterSchedule.BinningClass.Length > 0)
            {
                IBinLogic binLogic = CreateBinLogicObject(oMasterSchedule.BinningAssembly, oMasterSchedule.BinningClass);

                if (binLogic != null)
                {
                    // Initialize must run before CreateBins so the object has data access and
                    // configuration.
                    binLogic.Initialize(this.m_oDataAccess, m_oConfig);
                    bSucceeded = binLogic.CreateBins(items);
                }
                else
                {
                    // A failed creation was already reported to the user by CreateBinLogicObject.
                    bSucceeded = true;
                }
            }
            else
            {
                bSucceeded = true;
            }

            return bSucceeded;
        }

        /// <summary>
        /// Same as RunBinLogic, but calls CreateBinsPMS, which related schedule releases use with a
        /// list of AssemblySequence objects.
        /// </summary>
        private bool RunBinLogicPMS(string scheduleID, ArrayList items)
        {
            bool bSucceeded = false;

            MasterSchedule oMasterSchedule = this.GetMasterSchedule(scheduleID);

            if (oMasterSchedule != null &&
                oMasterSchedule.BinningAssembly.Length > 0 &&
                oMasterSchedule.BinningClass.Length > 0)
            {
                IBinLogic binLogic = CreateBinLogicObject(oMasterSchedule.BinningAssembly, oMasterSchedule.BinningClass);

                if (binLogic != null)
                {
                    binLogic.Initialize(this.m_oDataAccess, m_oConfig);
                    // Related schedule releases pass AssemblySequence objects here instead of view
                    // tags.
                    bSucceeded = binLogic.CreateBinsPMS(items);
                }
                else
                {
                    bSucceeded = true;
                }
            }
            else
            {
                bSucceeded = true;
            }

            return bSucceeded;
        }

        /// <summary>
        /// DoReleaseToWIP( IView view, ArrayList viewTagItems, AssemblyStatus assemblyStatus, ViewTypes viewType, string scheduleID ) 
        /// </summary>
        /// <param name="view">Selected WIP View</param>
        /// <param name="viewTagItems">DataItems</param>
        /// <param name="assemblyStatus"></param>
        /// <param name="viewType"></param>
        /// <param name="scheduleID"></param>
        /// <returns></returns>
        private bool DoReleaseToWIP(ZALDETIA.View.IView view, ArrayList viewTagItems, AssemblyStatus assemblyStatus, ViewTypes viewType, string scheduleID)
        {
            // False is returned when the release dialog is not confirmed.
            bool bSucceeded = false;
            bool bCNCCallOnRelease = false;
            ArrayList CNCSelectedWorkOrder = null;
            string CNCSelectedAssemblySequenceIDs = string.Empty;

            ViewBatch oBatch = new ViewBatch();
            // The batch number is taken from the current master schedule, not from the scheduleID
            // argument.
            oBatch.Name = this.m_oDataAccess.GetNextBatchNumber(this.m_oCurrentMasterSchedule.ScheduleID);
            // Kept for CreateOutputMachine, which can use the batch name as a file extension.
            m_sBatchName = oBatch.Name;

            FormRelease oFormRelease = new FormRelease();

            // The report group list stays empty unless schedule-level report links are enabled in
            // the configuration.
            LinkToReportListGroupList oLinkToReportListGroupList = new LinkToReportListGroupList();
            if (m_oConfig.CanModifyScheduleLinkReport)
            {
                oLinkToReportListGroupList = m_oDataAccess.GetAllLinkToReportListGroupByScheduleLinkType(scheduleID);
            }
            
            // All reports selected, no machines selected
            oFormRelease.Initialize(m_eCurrentViewType, m_alShifts,
                this.m_oDataAccess.GetReportsForMasterSchedule(scheduleID, SchedulerActiveReportTypes.Paperwork),
                this.m_oDataAccess.GetMachinesForMasterSchedule(scheduleID),
                this.m_oDataAccess.GetReportsForMasterSchedule(scheduleID, SchedulerActiveReportTypes.Label),
                this.m_oDataAccess.GetReportsForMasterSchedule(scheduleID, SchedulerActiveReportTypes.CutList),
                oBatch.Name,
                oLinkToReportListGroupList);
            // The dialog offers paperwork, label and cut-list reports and machines of this
            // schedule, plus shifts and the batch name.
            DialogResult oDialogResult = oFormRelease.ShowDialog(this);

            //Opens the Release Form, if user says OK then continues here
            if (oDialogResult == DialogResult.OK)
            {
                // From here on the result is true unless bin logic fails.
                bSucceeded = true;
                ArrayList alSelectedPaperwork = oFormRelease.SelectedPaperwork;
                ArrayList alSelectedMachines = oFormRelease.SelectedMachines;
                ArrayList alSelectedLabels = oFormRelease.SelectedLabels;
                ArrayList alSelectedCutList = oFormRelease.SelectedCutList;
                bool bReleasePaperwork = oFormRelease.ReleasePaperwork;
                bool bReleaseMachine = oFormRelease.ReleaseMachines;
                bool bReleaseLabels = oFormRelease.ReleaseLabels;

                DateTime StartDate = oFormRelease.StartDate;
                NameGUID Shift = oFormRelease.Shift;

                //Single Shot
                oBatch.StartDate = oFormRelease.StartDate;
                // A single-shot batch starts and completes on the chosen start date.
                oBatch.CompletionDate = oFormRelease.StartDate;
                oBatch.ItemTags = viewTagItems;
                oBatch.Notes = oFormRelease.Notes;

                // CNC handling is checked only when at least one machine was chosen.
                if (alSelectedMachines.Count > 0)
                {
                    //Check to see if there is any CNC integration machines selected
                    //if there is any items selected then otherwise set
                    //CNCSelectedWorkOrder = null
                    bCNCCallOnRelease = IsRelatedToCNCIntegration(alSelectedMachines);
                }

                //if it's related to cnc integration then validate
                if (bCNCCallOnRelease)
                {
                    // Splits the items into work order IDs or a ";"-joined list of assembly
                    // sequence IDs, depending on the first item's tag type.
                    ValidationForCNCIntegration(viewTagItems, out CNCSelectedWorkOrder, out CNCSelectedAssemblySequenceIDs);
                }

                //if its a successful validation then 
                //if any of the CNCSelectedWorkOrder or CNCSelectedAssemblySequenceIDs
                //has value then we want to create the output file for CNC
                if ((CNCSelectedWorkOrder != null && CNCSelectedWorkOrder.Count > 0
                    && bCNCCallOnRelease != false
                    && CNCSelectedAssemblySequenceIDs.Equals(string.Empty))
                    ||
                    (CNCSelectedWorkOrder == null && bCNCCallOnRelease != false
                    && !CNCSelectedAssemblySequenceIDs.Equals(string.Empty)))
                {
                    // CNC files are written only when exactly one of the two outputs is filled: a
                    // non-empty work order list with no sequence IDs, or no list with sequence
                    // IDs. A failure only warns and the release goes on.
                    if (!this.OutputCNCMachineFiles(CNCSelectedWorkOrder, CNCSelectedAssemblySequenceIDs))
                    {
                        ZALDETIABox.Show("Failed to create CNC file(s)\nContinue Releasing...",
                            "Warning");
                    }
                }

                //Only Release, doesn't mark in production until WIP

                m_oDataAccess.ReleaseBatch(oBatch, this.m_oCurrentMasterSchedule.ScheduleID);

                // Reports are refilled with WIP status, so they show the items as released.
                PrintReleaseReports(view, AssemblyStatus.WIP, alSelectedPaperwork, alSelectedLabels, alSelectedCutList, oBatch);

                //Integration
                OutputMachineFiles(view, alSelectedMachines, oBatch.ID, AssemblyStatus.WIP);

                // &= lets a bin logic failure make the release report false, after the batch was
                // already released.
                bSucceeded &= RunBinLogic(scheduleID, viewTagItems);

                // Moves the items to WIP with the chosen start date and shift, and records which
                // of paperwork, machines and labels were released.
                this.m_oDataAccess.UpdateAssemblyViewItemBySchedule(viewTagItems, viewType, scheduleID, AssemblyStatus.WIP, StartDate, Shift.ID.ToString(), bReleasePaperwork, bReleaseMachine, bReleaseLabels);

                // These batch fields are set after the batch has already been released and
                // printed.
                oBatch.ItemTags = viewTagItems;
                oBatch.StartDate = DateTime.Today;
                oBatch.CompletionDate = DateTime.Today;
                oBatch.Status = ScheduleStatus.SingleShot;

                #region CheckToSeeIfItemExistsInInventory
                //Gets inventory if WorkOrders exist in InventoryManager
                string workOrderID = Guid.Empty.ToString();

                // For each item, its work order is looked up and inventory is run for that work
                // order and sequence.
                for (int i = 0; i < viewTagItems.Count; i++)
                {
                    IViewTag thisTag = (IViewTag)viewTagItems[i];
                    if (thisTag is AssemblyViewTag ||
                        thisTag is AssemblyToScheduleViewTag ||
                        thisTag is AssemblyToWorkcenterViewTag)
                    {
                        // Assembly tags carry a sequence ID, so the owning work order is looked
                        // up.
                        workOrderID = this.m_oDataAccess.GetWorkOrderIDForAssemblySequence(thisTag.SequenceID);
                    }
                    else if (thisTag is WorkOrderViewTag ||
                        thisTag is WorkOrderToScheduleViewTag ||
                        thisTag is WorkOrderToWorkcenterViewTag)
                    {
                        // Work order tags carry the work order ID as their SequenceID.
                        workOrderID = thisTag.SequenceID;
                    }

                    // Runs once per item, so a work order with several released assemblies is
                    // processed once for each of them.
                    m_oDataAccess.ExecuteInventoryOnWORelease(workOrderID, thisTag.SequenceID);
                    
                }

                #endregion CheckToSeeIfItemExistsInInventory

                //Refresh
                DoSearch();

            }
            else
            {
                // Cancelled: nothing was released.
                bSucceeded = false;
            }

            // The form is disposed after its results were read.
            oFormRelease.Dispose();
            return bSucceeded;
        }

        private bool DoReleaseToWIPRelatedSchedules(
            ArrayList RelatedSched,
            ZALDETIA.View.IView view, ArrayList viewTagItems, AssemblyStatus assemblyStatus, ViewTypes viewType, string scheduleID)
        {
            bool bSucceeded = false;
            ViewBatch oBatch = new ViewBatch();
            // The batch number comes from the scheduleID argument, which callers pass as the
            // current master schedule.
            oBatch.Name = this.m_oDataAccess.GetNextBatchNumber(scheduleID);
            m_sBatchName = oBatch.Name;

            FormReleaseRelatedSchedules oFormRelease = new FormReleaseRelatedSchedules();
            // The form receives the related schedules, the selected items and the current master
            // schedule so it can offer separate reports and machines for each schedule.
            oFormRelease.Initialize(this.m_oConfig,
                this.ParentForm.Icon,
                this.m_oDataAccess,
                RelatedSched,
                m_eCurrentViewType,
                m_alShifts,
                this.m_oDataAccess.GetReportsForMasterSchedule(scheduleID, SchedulerActiveReportTypes.Paperwork),
                this.m_oDataAccess.GetMachinesForMasterSchedule(scheduleID),
                this.m_oDataAccess.GetReportsForMasterSchedule(scheduleID, SchedulerActiveReportTypes.Label),
                this.m_oDataAccess.GetReportsForMasterSchedule(scheduleID, SchedulerActiveReportTypes.CutList),
                oBatch.Name,
                viewTagItems,
				m_oCurrentMasterSchedule);
            
            // Confirming runs a release for every related schedule that has sequences; cancelling
            // releases nothing.
            DialogResult oDialogResult = oFormRelease.ShowDialog(this);
            if (oDialogResult == DialogResult.OK)
            {
                //Build selected sequence string
                WOSortList oWOSortList = new WOSortList();
                // The result becomes false only if bin logic fails for some schedule.
                bSucceeded = true;
                // Builds a quoted, comma-separated list of the selected sequence IDs for the data
                // queries. Tags for sequences A and B give "'A', 'B'".
                string AssemblySequencesSelected = "";
                
                for (int i = 0; i < viewTagItems.Count; i++)
                {
                    // Only AssemblyToScheduleViewTag items go into the list and the work order
                    // sort list.
                    if (viewTagItems[i] is AssemblyToScheduleViewTag)
                    {
                        AssemblyToScheduleViewTag oTagItem = (AssemblyToScheduleViewTag)viewTagItems[i];
                        // The last item is written without the trailing ", ".
                        if (i == viewTagItems.Count - 1)
                        {
                            AssemblySequencesSelected = AssemblySequencesSelected + "'" + oTagItem.SequenceID.ToString() + "'";
                        }
                        else
                        {
                            AssemblySequencesSelected = AssemblySequencesSelected + "'" + oTagItem.SequenceID.ToString() + "', ";
                        }

                        #region GenerateWOSortList
                        // With work order sorting on, a list of work orders and their grouping
                        // instruction values is built in selection order for reordering report
                        // rows.
                        if (m_oCurrentMasterSchedule.ApplyWOSort)
                        {
                            // Returns the position of the work order in the list, or -1 when it is
                            // not there yet.
                            int ItemToAdd = this.m_oDataAccess.FindInWOSortList(oWOSortList, oTagItem.WorkOrderID);

                            // Replaces the tag's assembly instructions with the values stored for
                            // the grouping instruction named on the schedule.
                            oTagItem.AssemblyInstructions = this.m_oDataAccess.SynchronizeAssemblyInstruction(oTagItem.SequenceID, m_oCurrentMasterSchedule.GroupingAssemblyInstruction);

                            // A new work order is appended, so the list keeps first-seen order.
                            if (ItemToAdd == -1)
                            {
                                WOSort oWOSort = new WOSort();
                                oWOSort.WorkOrderID = oTagItem.WorkOrderID;
                                // Only the first instruction value of the sequence is recorded.
                                if (oTagItem.AssemblyInstructions.Count > 0)
                                {
                                    AssemblyInstruction oAssemblyInstruction = oTagItem.AssemblyInstructions[0];
                                    WOSortAssemblyInstruction oWOSortAssemblyInstruction = new WOSortAssemblyInstruction();
                                    oWOSortAssemblyInstruction.Value = oAssemblyInstruction.Value;
                                    oWOSortAssemblyInstruction.Name = m_oCurrentMasterSchedule.GroupingAssemblyInstruction;
                                    oWOSort.AssemblyInstructions.Add(oWOSortAssemblyInstruction);
                                }
                                oWOSortList.Add(oWOSort);
                            }
                            else
                            {
                                // For an existing work order the value is added only if it is not
                                // listed yet.
                                WOSort oWOSort = oWOSortList[ItemToAdd];
                                if (oTagItem.AssemblyInstructions.Count > 0)
                                {
                                    AssemblyInstruction oAssemblyInstruction = oTagItem.AssemblyInstructions[0];
                                    if (!this.m_oDataAccess.FindInAssemblyInstructionList(oWOSort.AssemblyInstructions, oAssemblyInstruction.Value))
                                    {
                                        WOSortAssemblyInstruction oWOSortAssemblyInstruction = new WOSortAssemblyInstruction();
                                        oWOSortAssemblyInstruction.Value = oAssemblyInstruction.Value;
                                        oWOSortAssemblyInstruction.Name = m_oCurrentMasterSchedule.GroupingAssemblyInstruction;
                                        oWOSort.AssemblyInstructions.Add(oWOSortAssemblyInstruction);
                                    }
                                }
                            }
                        }
                        #endregion GenerateWOSortList
                    }
                }

                // An empty selection becomes "''" so the queries still get a valid, if matchless,
                // list.
                if (AssemblySequencesSelected == string.Empty)
                {
                    AssemblySequencesSelected = "'" + string.Empty + "'";
                }

                // The grouping instruction name is passed to every related schedule query below.
                string AssemblyInstructionName = m_oCurrentMasterSchedule.GroupingAssemblyInstruction;
                // With MainSchedule true only the first schedule's sequences are loaded; the
                // related schedules are filled on the first loop pass.
                MasterScheduleAssemblyList oMasterAsmList =
                    GenerateRelatedMasterScheduleAssmArray(RelatedSched, m_oDataAccess, AssemblySequencesSelected,
                        assemblyStatus, viewTagItems, AssemblyInstructionName, true);

                // Counts the schedules actually released; it indexes the form's per-schedule
                // report and machine selections.
                int BatchByMaster = 0;
                bool WOSort_Active = false;
                for (int i = 0; i < oMasterAsmList.Count; i++)
                {
                    MasterScheduleAssembly oMasterAsm = oMasterAsmList[i];
                    // On the first pass the related schedules' sequences are loaded and copied
                    // into positions 1 and up of oMasterAsmList.
                    if (i == 0)
                    {
                        MasterScheduleAssemblyList BackOrderArr;
                        // The MainSchedule false overload also loads the related schedules'
                        // sequences, sorted by the main schedule's work order order when sorting
                        // is on.
                        BackOrderArr = GenerateRelatedMasterScheduleAssmArray(RelatedSched, m_oDataAccess, AssemblySequencesSelected, 
                        assemblyStatus, viewTagItems, AssemblyInstructionName);
                        // save the back orders
                        for (int k = 1; k < BackOrderArr.Count; k++)
                        {
                            MasterScheduleAssembly oBackOrderMsAsmb = BackOrderArr[k];
                            oMasterAsmList[k] = oBackOrderMsAsmb;
                        }
                        // Work order sorting follows the first, main schedule's setting for every
                        // schedule in the loop.
                        if (oMasterAsm.MasterScheduleObj.ApplyWOSort)
                        {
                            WOSort_Active = true;                            
                        }                        
                    }
                    // Schedules with no matching sequences are skipped and do not advance
                    // BatchByMaster.
                    if (oMasterAsmList[i].AssemblySequencesObj.Count > 0)
                    {

                        MasterSchedule oMasterSchedule = oMasterAsm.MasterScheduleObj;
                        ZALDETIA.View.IView oView = null;
                        ZALDETIA.View.IView oDefaultView = null;
                        string AssemblySequencesSelected2 = "";
                        ZALDETIA.View.ViewTypes eCurrentViewType = oMasterSchedule.ScheduleType;
                        // The stored tab view for this schedule is looked up by its ID and type.
                        oView = GetViewPreferenceRelatedSchedule(oMasterSchedule.ScheduleID, eCurrentViewType);

                        // Same resolution order as DoSearch, plus a generated line item view for
                        // line item schedules.
                        if (oView != null)
                        {
                            if (oView.ID != Guid.Empty.ToString())
                            {
                                //Set when a new chosen view is selected
                                oDefaultView = oView;
                            }
                            else if (oMasterSchedule.DefaultViewID != Guid.Empty.ToString())
                            {
                                //Gets View from database
                                oDefaultView = this.m_oDataAccess.GetView(oMasterSchedule.DefaultViewID);
                            }
                            else
                            {
                                if (eCurrentViewType.ToString() == ViewTypes.Assembly.ToString())
                                {
                                    oDefaultView = AssemblyView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                                }
                                else if (eCurrentViewType == ViewTypes.LineItem)
                                {
                                    oDefaultView = LineItemView.GenerateDefaultView();
                                }
                                else
                                {
                                    oDefaultView = WorkOrderView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                                }
                            }
                        }
                        else if (oMasterSchedule.DefaultViewID != Guid.Empty.ToString())
                        {
                            //Gets View from database
                            oDefaultView = this.m_oDataAccess.GetView(oMasterSchedule.DefaultViewID);
                        }
                        else
                        {
                            if (eCurrentViewType.ToString() == ViewTypes.Assembly.ToString())
                            {
                                oDefaultView = AssemblyView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                            }
                            else if (eCurrentViewType == ViewTypes.LineItem)
                            {
                                oDefaultView = LineItemView.GenerateDefaultView();
                            }
                            else
                            {
                                oDefaultView = WorkOrderView.GenerateDefaultView(m_oConfig.UseFENMEROSchema);
                            }
                        }

                        // an assembly sequence can be in multiples schedules, we need to 
                        // prepare the query to pull up every assembly sequence belonging to this schedule

                        for (int k = 0; k < oMasterAsmList[i].AssemblySequencesObj.Count; k++)
                        {
                            // Builds this schedule's own quoted list of sequence IDs, "'A', 'B'"
                            // for A and B.
                            if (k == oMasterAsmList[i].AssemblySequencesObj.Count - 1)
                            {
                                AssemblySequencesSelected2 = AssemblySequencesSelected2 + "'" + oMasterAsmList[i].AssemblySequencesObj[k].AssemblySequenceID.ToString() + "'";
                            }
                            else
                            {
                                AssemblySequencesSelected2 = AssemblySequencesSelected2 + "'" + oMasterAsmList[i].AssemblySequencesObj[k].AssemblySequenceID.ToString() + "', ";
                            }
                        }
                        
                        // some times all sequences ids have been filtered in the main schedule
                        // some related schedule will receive an empty query, force at least one ass sequence
                        // make it invalid id to return no data

                        if (AssemblySequencesSelected2 == string.Empty)
                        {
                            // An empty list becomes "''" so the query matches nothing.
                            AssemblySequencesSelected2 = "'" + string.Empty + "'";
                        }


                        // Get Work Order IDs for this AssemblySeq
                        ArrayList WorkOrderIDs = m_oDataAccess.GetWorkOrderIDs(AssemblySequencesSelected2, oMasterSchedule.ScheduleID);
                        // Turns the returned work order IDs into the same quoted, comma-separated
                        // form.
                        string WorkOrderIDList = "";

                        for (int j = 0; j < WorkOrderIDs.Count; j++)
                        {
                            if (j == WorkOrderIDs.Count - 1)
                            {
                                WorkOrderIDList = WorkOrderIDList + "'" + WorkOrderIDs[j] + "'";
                            }
                            else
                            {
                                WorkOrderIDList = WorkOrderIDList + "'" + WorkOrderIDs[j] + "', ";
                            }
                        }

                        // fullfil query on the empty case

                        if (WorkOrderIDList == string.Empty)
                        {
                            // Same empty-list rule for work orders.
                            WorkOrderIDList = "'" + string.Empty + "'";
                        }

                        if (WOSort_Active)
                        {
                            // Saved field filters are dropped so every released sequence reaches
                            // the work order reorder.
                            ClearFilter(oDefaultView);
                        }

                        // Loads the schedule's pending rows for these sequences and work orders
                        // into the view.
                        this.m_oDataAccess.GetAssemblyViewItemsForReleasedSchedule(oDefaultView, oMasterSchedule.ScheduleID, AssemblyStatus.Pending,
                            AssemblySequencesSelected2, m_oCurrentMasterSchedule.GroupingAssemblyInstruction, WorkOrderIDList);

                        if (WOSort_Active && oWOSortList.Count > 0)
                        {
                            // Reorders the rows to follow the work order order of the main
                            // schedule.
                            oDefaultView = this.m_oDataAccess.SortAssemblySequenceByWorkOrderID(oDefaultView, oWOSortList);
                        }
                        ViewBatch oBatch2 = new ViewBatch();
                        // Each related schedule gets its own batch with its own number.
                        oBatch2.Name = this.m_oDataAccess.GetNextBatchNumber(oMasterSchedule.ScheduleID);


                                // The form keeps a separate selection per released schedule,
                                // indexed by BatchByMaster.
                                ArrayList alSelectedPaperwork = oFormRelease.SelectedPaperwork(BatchByMaster);
                                ArrayList alSelectedMachines = oFormRelease.SelectedMachines(BatchByMaster);
                                ArrayList alSelectedLabels = oFormRelease.SelectedLabels(BatchByMaster);
                                ArrayList alSelectedCutList = oFormRelease.SelectedCutLists(BatchByMaster);
                                bool bReleasePaperwork = oFormRelease.ReleasePaperwork(BatchByMaster);
                                bool bReleaseMachine = oFormRelease.ReleaseMachines(BatchByMaster);
                                bool bReleaseLabels = oFormRelease.ReleaseLabels(BatchByMaster);
                                bool bReleaseCutLists = oFormRelease.ReleaseCutLists(BatchByMaster);
                                // One start date and shift apply to every schedule.
                                DateTime StartDate = oFormRelease.StartDate;
                                NameGUID Shift = oFormRelease.Shift;

                                //Single Shot
                                oBatch2.StartDate = oFormRelease.StartDate;
                                oBatch2.CompletionDate = oFormRelease.StartDate;
                                // Every schedule's batch receives the full list of selected items,
                                // not only its own sequences.
                                oBatch2.ItemTags = viewTagItems;
                                oBatch2.Notes = oFormRelease.Notes;

                                //Only Release, doesn't mark in production until WIP
                                ArrayList AssemblySequences = oMasterAsmList[i].AssemblySequencesObj;
                                // Releases the batch for just this schedule's sequences.
                                this.m_oDataAccess.ReleaseBatch(oBatch2, oMasterSchedule.ScheduleID, AssemblySequences);

                                // Reports are printed only if at least one report type was set to
                                // release for this schedule.
                                if (bReleasePaperwork || bReleaseLabels ||bReleaseCutLists)
                                {
                                    PrintReleaseReportsRelatedSchedule(oDefaultView, assemblyStatus, alSelectedPaperwork,
                                        alSelectedLabels, alSelectedCutList,
                                        oBatch2, AssemblySequencesSelected2, oMasterSchedule.ScheduleID, oWOSortList,
                                        WOSort_Active, AssemblyInstructionName);
                                }

                                //Integration
                                if (bReleaseMachine)
                                {
                                    // get wo for Given AssemblySequencedSelected
                                    this.m_oDataAccess.GetAssemblyViewItemsForReleasedSchedule(oDefaultView, oMasterSchedule.ScheduleID,
                                        AssemblyStatus.WIP, AssemblySequencesSelected2, m_oCurrentMasterSchedule.GroupingAssemblyInstruction, 
                                        WorkOrderIDList);


                                    //Create 2-Dimensional Array to Pair WO with its Ass Seq
                                    int RowPosition = -1;
                                    // Looks for the first text field that holds the work order
                                    // number, so each row can be paired with its number.
                                    for (int z = 0; z < oDefaultView.Fields.Count; z++)
                                    {
                                        ViewField vf = (ViewField)oDefaultView.Fields[z];
                                        if (vf.FieldType == ViewFieldType.Text
                                            && vf.SchedulerFieldType == SchedulerFieldType.WorkOrderNumber)
                                        {
                                            RowPosition = z;
                                            break;
                                        }
                                    }

                                    // Builds "sequenceID;workOrderNumber" pairs, or
                                    // "sequenceID;None" without a number field. Row a of the view
                                    // is paired with sequence a of this schedule, so both lists
                                    // must be in the same order and the sequence list must be at
                                    // least as long as the view's rows.
                                    AssBatchOrders = new ArrayList();
                                    for (int a = 0; a < oDefaultView.ViewItems.Count; a++)
                                    {
                                        if (RowPosition != -1)
                                        {
                                            AssBatchOrders.Add(
                                                    oMasterAsmList[i].AssemblySequencesObj[a].AssemblySequenceID.ToString() + ";"
                                                    + ((ViewItem)oDefaultView.ViewItems[a]).Fields[RowPosition].Value.ToString());
                                        }
                                        else
                                        {
                                            AssBatchOrders.Add(
                                                   oMasterAsmList[i].AssemblySequencesObj[a].AssemblySequenceID.ToString() + ";"
                                                   + "None");
                                        }
                                    }

                                    // The loop index is passed as a file counter, so the first
                                    // schedule's files have no suffix and the next one's get "1".
                                    OutputMachineFilesRelatedSchedule(view, alSelectedMachines, oBatch2.ID, assemblyStatus, 
                                                                        AssemblySequencesSelected2, oMasterSchedule.ScheduleID,
                                                                        AssemblyInstructionName, i.ToString());
                                }

                                // Builds AssemblySequence objects holding only the IDs for
                                // RunBinLogicPMS.
                                ArrayList ASid = new ArrayList();
                                for (int k = 0; k < AssemblySequences.Count; k++)
                                {
                                    AssemblySequence oAssemblySequence = new AssemblySequence();
                                    oAssemblySequence.AssemblySequenceID = ((AssemblySequenceArray)AssemblySequences[k]).AssemblySequenceID;
                                    ASid.Add(oAssemblySequence);
                                }

                                // A bin logic failure for any schedule makes the overall result
                                // false.
                                bSucceeded &= RunBinLogicPMS(oMasterSchedule.ScheduleID, ASid);
                                
                                //Get LastUpdate for useage to compare before updating WIP
                                for (int k = 0; k < viewTagItems.Count; k++)
                                {
                                    // Refreshes each selected tag's LastUpdated for this schedule
                                    // before the status update; every item is cast to
                                    // AssemblyToScheduleViewTag here.
                                    DateTime oLastUpdated = this.m_oDataAccess.GetLastUpdatedOfAssemblyToMasterSchedule(oMasterSchedule.ScheduleID, ((AssemblyToScheduleViewTag)viewTagItems[k]).SequenceID);
                                   
                                    ((AssemblyToScheduleViewTag)viewTagItems[k]).LastUpdated = oLastUpdated;
                                }
                              
                                //update WIP based on List or After Binned AssSeq which is pased to show it in WIP
                                ArrayList oTempArray = new ArrayList();                                
                                // The main schedule updates the selected tags; related schedules
                                // update new tags built from their own sequences.
                                if (i == 0)
                                {
                                     this.m_oDataAccess.UpdateAssemblyViewItemBySchedule(viewTagItems, viewType, oMasterSchedule.ScheduleID,
                                        AssemblyStatus.WIP, StartDate, Shift.ID.ToString(), bReleasePaperwork, bReleaseMachine, bReleaseLabels);
                                }
                                else
                                {
                                    // Each temporary tag gets the sequence ID and this schedule's
                                    // last-updated time.
                                    for (int k = 0; k < AssemblySequences.Count; k++)             
                                    {
                                        AssemblyToScheduleViewTag oAssemblyToScheduleViewTag = new AssemblyToScheduleViewTag();
                                        oAssemblyToScheduleViewTag.SequenceID = ((AssemblySequenceArray)AssemblySequences[k]).AssemblySequenceID;
                                        
                                        DateTime oLastUpdated = this.m_oDataAccess.GetLastUpdatedOfAssemblyToMasterSchedule(oMasterSchedule.ScheduleID, ((AssemblySequenceArray)AssemblySequences[k]).AssemblySequenceID);
                                        oAssemblyToScheduleViewTag.LastUpdated = oLastUpdated;
                                        oTempArray.Add(oAssemblyToScheduleViewTag);
                                    }
                                    this.m_oDataAccess.UpdateAssemblyViewItemBySchedule(oTempArray, viewType, oMasterSchedule.ScheduleID,
                                        AssemblyStatus.WIP, StartDate, Shift.ID.ToString(), bReleasePaperwork, bReleaseMachine, bReleaseLabels);
                                }

                                // These batch fields are set after the batch was released.
                                oBatch2.ItemTags = viewTagItems;
                                oBatch2.StartDate = DateTime.Today;
                                oBatch2.CompletionDate = DateTime.Today;
                                oBatch2.Status = ScheduleStatus.SingleShot;

                                #region CheckToSeeIfItemExistsInInventory
                                //Gets inventory if WorkOrders exist in InventoryManager
                                string workOrderID = Guid.Empty.ToString();
                                string assembyID = string.Empty;
                                for (int k = 0; k < AssemblySequences.Count; k++)
                                {
                                    assembyID = ((AssemblySequenceArray)AssemblySequences[k]).AssemblySequenceID;
                                    workOrderID = this.m_oDataAccess.GetWorkOrderIDForAssemblySequence(assembyID);
                                    // Inventory is updated for each released sequence's work
                                    // order; the false argument is passed as given.
                                    this.m_oDataAccess.UpdateInventoryOnWORelease(workOrderID, assembyID, false);//param relatedsched
                                }
                                #endregion CheckToSeeIfItemExistsInInventory
                                // Moves to the next set of form selections for the next schedule
                                // that has sequences.
                                BatchByMaster++;
                            
                    }
                }
                //Refresh
                DoSearch();

            }
            else
            {
                // Cancelled: no schedule was released.
                bSucceeded = false;
            }

            // The form is disposed after all its per-schedule results were read.
            oFormRelease.Dispose();
            return bSucceeded;
        }

        /// <summary>
        /// Builds one entry per child schedule of a parent master schedule, each holding the
        /// child's sequences for the given work orders and status.
        /// </summary>
        private MasterScheduleAssemblyList GenerateMasterScheduleAssmArray(ParentMasterSchedule ParentMS,
            BaseDataAccess m_oDataAccess,string WorkOrderIDs, AssemblyStatus Status)
        {
            MasterScheduleAssemblyList MSctlist = new MasterScheduleAssemblyList();
            for (int i = 0; i < ParentMS.ChildSchedule.Count; i++)
            {
                // Get Master data
                MasterScheduleAssembly MSass = new MasterScheduleAssembly();
                MSass.MasterScheduleObj = ParentMS.ChildSchedule[i];

                
                // Each child schedule is queried separately with the same work order list and
                // status.
                MSass.AssemblySequencesObj =
                    m_oDataAccess.GetAssembliessForParentMasterScheduleAndWO(ParentMS.ChildSchedule[i].ScheduleID
                    ,WorkOrderIDs, Status );

                MSctlist.Add(MSass);
            }

            return MSctlist;
        }

        private MasterScheduleAssemblyList GenerateRelatedMasterScheduleAssmArray(ArrayList RelatedSched,
           BaseDataAccess m_oDataAccess, string AssemblySequenceIDs, AssemblyStatus Status, 
            ArrayList itemcollectionArrays,string AssemblyInstructionName)
        {
            // Convenience overload that loads both the main schedule and its related schedules.
            return GenerateRelatedMasterScheduleAssmArray(RelatedSched, m_oDataAccess, AssemblySequenceIDs, 
                Status, itemcollectionArrays, AssemblyInstructionName, false);
        }

        /// <summary>
        /// This loops thru the schedules received as parameter
        /// so we can pull up all asssemblies belonging to this
        /// schedules, along with their workorders
        /// </summary>
        /// <param name="ParentMS"></param>
        /// <param name="m_oDataAccess"></param>
        /// <param name="WorkOrderIDs"></param>
        /// <param name="Status"></param>
        /// <returns></returns>
        private MasterScheduleAssemblyList GenerateRelatedMasterScheduleAssmArray(ArrayList RelatedSched,
            BaseDataAccess m_oDataAccess, string AssemblySequenceIDs, AssemblyStatus Status, 
            ArrayList itemcollectionArrays, string AssemblyInstructionName, bool MainSchedule)
        {
            // Returns one entry per schedule in RelatedSched, in the same order; the first is
            // treated as the main schedule.
            MasterScheduleAssemblyList MSctlist = new MasterScheduleAssemblyList();
            WOSortList oWOSortList = new WOSortList();
            bool WOSort_Active = false;

            for (int i = 0; i < RelatedSched.Count; i++)
            {
                // Get Master data
                MasterScheduleAssembly MSass = new MasterScheduleAssembly();
                MSass.MasterScheduleObj = (MasterSchedule)RelatedSched[i];

                // The main schedule's sequences come from the selected items and the grouping
                // instruction.
                if (i == 0)
                {
                    MSass.AssemblySequencesObj =
                        m_oDataAccess.GetAssembliessForRelatedSchedulesMainSchedule(((MasterSchedule)RelatedSched[i]).ScheduleID
                        , AssemblySequenceIDs, Status, itemcollectionArrays, AssemblyInstructionName);

                    // Work order sorting follows the main schedule's ApplyWOSort flag.
                    if (MSass.MasterScheduleObj.ApplyWOSort)
                    {
                        WOSort_Active = true;
                    }
                    if (WOSort_Active)
                    {
                        // Records each work order once, in the order its sequences come back, with
                        // the sequences' first instruction values.
                        for (int j = 0; j < MSass.AssemblySequencesObj.Count; j++)
                        {
                            AssemblySequenceArray oAssemblySequenceArray = (AssemblySequenceArray)MSass.AssemblySequencesObj[j];
                            // -1 means the work order is not in the list yet.
                            int ItemToAdd = this.m_oDataAccess.FindInWOSortList(oWOSortList, oAssemblySequenceArray.WorkOrderID);
                            if (ItemToAdd == -1)
                            {
                                WOSort oWOSort = new WOSort();
                                oWOSort.WorkOrderID = oAssemblySequenceArray.WorkOrderID;
                                if (oAssemblySequenceArray.AssemblyInstructions.Count > 0)
                                {
                                    AssemblyInstruction oAssemblyInstruction = oAssemblySequenceArray.AssemblyInstructions[0];
                                    WOSortAssemblyInstruction oWOSortAssemblyInstruction = new WOSortAssemblyInstruction();
                                    oWOSortAssemblyInstruction.Value = oAssemblyInstruction.Value;
                                    oWOSortAssemblyInstruction.Name = AssemblyInstructionName;
                                    oWOSort.AssemblyInstructions.Add(oWOSortAssemblyInstruction);
                                }
                                oWOSortList.Add(oWOSort);
                            }
                            else
                            {
                                WOSort oWOSort = oWOSortList[ItemToAdd];
                                if (oAssemblySequenceArray.AssemblyInstructions.Count > 0)
                                {
                                    // For a work order already listed, the sequence's first
                                    // instruction value is appended.
                                    AssemblyInstruction oAssemblyInstruction = oAssemblySequenceArray.AssemblyInstructions[0];
                                    WOSortAssemblyInstruction oWOSortAssemblyInstruction = new WOSortAssemblyInstruction();
                                    oWOSortAssemblyInstruction.Value = oAssemblyInstruction.Value;
                                    oWOSortAssemblyInstruction.Name = AssemblyInstructionName;
                                    oWOSort.AssemblyInstructions.Add(oWOSortAssemblyInstruction);
                                }
                            }
                        }
                    }
                }
                else if (!MainSchedule)
                {
                    // Related schedules load the sequences that belong to the main schedule's
                    // selection.
                    MSass.AssemblySequencesObj =
                        m_oDataAccess.GetAssembliessForRelatedSchedulesBelongToMainSchedule(((MasterSchedule)RelatedSched[i]).ScheduleID
                        , AssemblySequenceIDs, Status, AssemblyInstructionName);
                    // Related schedule sequences are reordered by the main schedule's work order
                    // order.
                    if (WOSort_Active && oWOSortList.Count > 0)
                    {
                        MSass.AssemblySequencesObj = this.m_oDataAccess.SortAssemblySequenceByWorkOrderID(MSass.AssemblySequencesObj, oWOSortList);

                    }

                }

                // With MainSchedule true, entries after the first are added without sequences
                // being loaded here.
                MSctlist.Add(MSass);
            }

            return MSctlist;
        }

        /// <summary>
        /// Looks up the visible tab's stored view for a given master schedule ID.
        /// </summary>
        private ZALDETIA.View.IView GetViewPreferencePMS(string MasterScheduleID, ViewTypes CurrentViewType)
        {
            if (m_bShowAll)
            {
                return allControl1.GetViewPreference(MasterScheduleID);
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        return pendingControl1.GetViewPreference(MasterScheduleID);
                    case AssemblyStatus.WIP:
                        return wipControl1.GetViewPreference(MasterScheduleID);
                    case AssemblyStatus.Complete:
                        return completeControl1.GetViewPreference(MasterScheduleID);
                    default:
                        return null;
                }
            }
        }

        /// <summary>
        /// Like GetViewPreferencePMS, except that the Pending tab uses its related schedule lookup.
        /// </summary>
        private ZALDETIA.View.IView GetViewPreferenceRelatedSchedule(string MasterScheduleID, ViewTypes CurrentViewType)
        {
            if (m_bShowAll)
            {
                return allControl1.GetViewPreference(MasterScheduleID);
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        return pendingControl1.GetViewPreferenceRelatedSchedule(MasterScheduleID);
                    case AssemblyStatus.WIP:
                        return wipControl1.GetViewPreference(MasterScheduleID);
                    case AssemblyStatus.Complete:
                        return completeControl1.GetViewPreference(MasterScheduleID);
                    default:
                        return null;
                }
            }
        }

        /// <summary>
        /// UpdateWOSearchVisible
        /// </summary>
        private void UpdateWOSearchVisible()
        {
            // The work order number check box, text box and Search button are shown only on the
            // All tab.
            this.chkWorkOrderNumber.Visible = m_bShowAll;
            this.txbWorkOrderNumber.Visible = m_bShowAll;
            this.btnSearch.Visible = m_bShowAll;
        }

	    #endregion Initialize
		#region Designer

		#region Component Designer generated code
		
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.cbxNull = new System.Windows.Forms.CheckBox();
            this.btnFind = new System.Windows.Forms.Button();
            this.allControl1 = new ZALDETIA.SchedulerNET.AllControl();
            this.completeControl1 = new ZALDETIA.SchedulerNET.CompleteControl();
            this.wipControl1 = new ZALDETIA.SchedulerNET.WIPControl();
            this.pendingControl1 = new ZALDETIA.SchedulerNET.PendingControl();
            this.panel1 = new System.Windows.Forms.Panel();
            this.calendarControl1 = new ZALDETIA.SchedulerNET.CalendarControl();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel4 = new System.Windows.Forms.Panel();
            this.tabStripPanel1 = new ActiproSoftware.Controls.TabStripPanel();
            this.panel3 = new System.Windows.Forms.Panel();
            this.chkWorkOrderNumber = new System.Windows.Forms.CheckBox();
            this.txbWorkOrderNumber = new System.Windows.Forms.TextBox();
            this.lblStep3 = new System.Windows.Forms.Label();
            this.cbxView = new System.Windows.Forms.ComboBox();
            this.dtEndDate = new System.Windows.Forms.DateTimePicker();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.dtStartDate = new System.Windows.Forms.DateTimePicker();
            this.rbFrom = new System.Windows.Forms.RadioButton();
            this.rbAll = new System.Windows.Forms.RadioButton();
            this.btnSearch = new System.Windows.Forms.Button();
            this.cbxList = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.lblStep2 = new System.Windows.Forms.Label();
            this.cbxSelect = new System.Windows.Forms.ComboBox();
            this.comboxBoxTypeDate = new System.Windows.Forms.ComboBox();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel4.SuspendLayout();
            this.panel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.SystemColors.Control;
            this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                 this.calendarControl1});
            this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel1.Location = new System.Drawing.Point(0, 608);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(880, 32);
            this.panel1.TabIndex = 0;
            // 
            // calendarControl1
            // 
            this.calendarControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.calendarControl1.Name = "calendarControl1";
            this.calendarControl1.Size = new System.Drawing.Size(880, 32);
            this.calendarControl1.TabIndex = 0;
            // 
            // panel2
            // 
            this.panel2.BackColor = System.Drawing.SystemColors.Control;
            this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                 this.panel4,
                                                                                 this.panel3});
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(880, 608);
            this.panel2.TabIndex = 1;
            // 
            // panel4
            // 
            this.panel4.BackColor = System.Drawing.SystemColors.Control;
            this.panel4.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                 this.allControl1,
                                                                                 this.completeControl1,
                                                                                 this.wipControl1,
                                                                                 this.pendingControl1,
                                                                                 this.tabStripPanel1});
            this.panel4.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel4.Location = new System.Drawing.Point(0, 112);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(880, 496);
            this.panel4.TabIndex = 1;
            // 
            // allControl1
            // 
            this.allControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.allControl1.Location = new System.Drawing.Point(0, 23);
            this.allControl1.Name = "allControl1";
            this.allControl1.Size = new System.Drawing.Size(880, 473);
            this.allControl1.TabIndex = 5;
            this.allControl1.Visible = false;
            // 
            // completeControl1
            // 
            this.completeControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.completeControl1.Location = new System.Drawing.Point(0, 23);
            this.completeControl1.Name = "completeControl1";
            this.completeControl1.Size = new System.Drawing.Size(880, 473);
            this.completeControl1.TabIndex = 4;
            this.completeControl1.Visible = false;
            // 
            // wipControl1
            // 
            this.wipControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wipControl1.Location = new System.Drawing.Point(0, 23);
            this.wipControl1.Name = "wipControl1";
            this.wipControl1.Size = new System.Drawing.Size(880, 473);
            this.wipControl1.TabIndex = 3;
            this.wipControl1.Visible = false;
            // 
            // pendingControl1
            // 
            this.pendingControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pendingControl1.Location = new System.Drawing.Point(0, 23);
            this.pendingControl1.Name = "pendingControl1";
            this.pendingControl1.Size = new System.Drawing.Size(880, 473);
            this.pendingControl1.TabIndex = 1;
            // 
            // tabStripPanel1
            // 
            this.tabStripPanel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.tabStripPanel1.Items.AddRange(new ActiproSoftware.Controls.TabStripPanelItem[] {
                                                                                                    new ActiproSoftware.Controls.TabStripPanelItem("Pending", -1, null, this.pendingControl1),
                                                                                                    new ActiproSoftware.Controls.TabStripPanelItem("WIP", -1, null, this.wipControl1),
                                                                                                    new ActiproSoftware.Controls.TabStripPanelItem("Completed", -1, null, this.completeControl1),
                                                                                                    new ActiproSoftware.Controls.TabStripPanelItem("All", -1, null, this.allControl1)});
            this.tabStripPanel1.Name = "tabStripPanel1";
            this.tabStripPanel1.Size = new System.Drawing.Size(880, 23);
            this.tabStripPanel1.TabIndex = 0;
            this.tabStripPanel1.TabIndexChanged += new System.EventHandler(this.tabStripPanel1_TabIndexChanged);
            this.tabStripPanel1.Click += new System.EventHandler(this.tabStripPanel1_Click);
            // 
            // panel3
            // 
            this.panel3.BackColor = System.Drawing.SystemColors.Control;
            this.panel3.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                                 this.comboxBoxTypeDate,
                                                                                 this.chkWorkOrderNumber,
                                                                                 this.txbWorkOrderNumber,
                                                                                 this.lblStep3,
                                                                                 this.cbxView,
                                                                                 this.dtEndDate,
                                                                                 this.label2,
                                                                                 this.dtStartDate,
                                                                                 this.rbFrom,
                                                                                 this.rbAll,
                                                                                 this.btnSearch,
                                                                                 this.cbxList,
                                                                                 this.lblStep2,
                                                                                 this.cbxSelect,
                                                                                 this.btnFind,
                                                                                 this.cbxNull,
                                                                                 this.label1});
            this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(880, 112);
            this.panel3.TabIndex = 0;
            // 
            // chkWorkOrderNumber
            // 
            this.chkWorkOrderNumber.Location = new System.Drawing.Point(24, 80);
            this.chkWorkOrderNumber.Name = "chkWorkOrderNumber";
            this.chkWorkOrderNumber.Size = new System.Drawing.Size(152, 24);
            this.chkWorkOrderNumber.TabIndex = 16;
            this.chkWorkOrderNumber.Text = "Work Order Number:";
            this.chkWorkOrderNumber.Visible = false;
            this.chkWorkOrderNumber.CheckedChanged += new System.EventHandler(this.chkWorkOrderNumber_CheckedChanged);
            // 
            // txbWorkOrderNumber
            // 
            this.txbWorkOrderNumber.Enabled = false;
            this.txbWorkOrderNumber.Location = new System.Drawing.Point(176, 80);
            this.txbWorkOrderNumber.Name = "txbWorkOrderNumber";
            this.txbWorkOrderNumber.Size = new System.Drawing.Size(152, 20);
            this.txbWorkOrderNumber.TabIndex = 15;
            this.txbWorkOrderNumber.Text = "";
            this.txbWorkOrderNumber.Visible = false;
            // 
            // lblStep3
            // 
            this.lblStep3.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblStep3.Location = new System.Drawing.Point(528, 16);
            this.lblStep3.Name = "lblStep3";
            this.lblStep3.Size = new System.Drawing.Size(40, 24);
            this.lblStep3.TabIndex = 14;
            this.lblStep3.Text = "--->";
            // 
            // cbxView
            // 
            this.cbxView.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxView.Location = new System.Drawing.Point(592, 16);
            this.cbxView.Name = "cbxView";
            this.cbxView.Size = new System.Drawing.Size(128, 21);
            this.cbxView.TabIndex = 13;
            this.cbxView.SelectedIndexChanged += new System.EventHandler(this.cbxView_SelectedIndexChanged);
            // 
            // dtEndDate
            // 
            this.dtEndDate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.dtEndDate.Enabled = false;
            this.dtEndDate.Location = new System.Drawing.Point(590, 48);
            this.dtEndDate.Size = new System.Drawing.Size(190, 20);
            this.dtEndDate.Name = "dtEndDate";
            this.dtEndDate.TabIndex = 10;
            this.dtEndDate.ValueChanged += new System.EventHandler(this.dtEndDate_ValueChanged);
            // 
            // btnFind
            // 
            this.btnFind.Location = new System.Drawing.Point(798, 46);
            this.btnFind.Name = "btnFind";
            this.btnFind.TabIndex = 0;
            this.btnFind.Text = "Find";
            this.btnFind.Click += new System.EventHandler(this.btnFind_Click);
            // 
            // label1
            // 
            this.label1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(285, 51);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(20, 13);
            this.label1.TabIndex = 9;
            this.label1.Text = " : ";
            // 
            // label2
            // 
            this.label2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(560, 51);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(20, 13);
            this.label2.TabIndex = 9;
            this.label2.Text = "TO";
            // 
            // cbxNull
            // 
            this.cbxNull.Location = new System.Drawing.Point(310, 48);
            this.cbxNull.Name = "Null1";
            this.cbxNull.Text = "Null";
            this.cbxNull.Checked = false;
            this.cbxNull.CheckedChanged += new System.EventHandler(this.cbxNull_Checked);
            // 
            // dtStartDate
            // 
            this.dtStartDate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.dtStartDate.Enabled = false;
            this.dtStartDate.Location = new System.Drawing.Point(360, 48);
            this.dtStartDate.Size = new System.Drawing.Size(190, 20);
            this.dtStartDate.Name = "dtStartDate";
            this.dtStartDate.TabIndex = 8;
            this.dtStartDate.ValueChanged += new System.EventHandler(this.dtStartDate_ValueChanged);
            // 
            // rbFrom
            // 
            this.rbFrom.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.rbFrom.Location = new System.Drawing.Point(96, 48);
            this.rbFrom.Name = "rbFrom";
            this.rbFrom.Size = new System.Drawing.Size(64, 24);
            this.rbFrom.TabIndex = 7;
            this.rbFrom.Text = "";
            this.rbFrom.CheckedChanged += new System.EventHandler(this.rbFrom_CheckedChanged);
            // 
            // rbAll
            // 
            this.rbAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.rbAll.Location = new System.Drawing.Point(24, 48);
            this.rbAll.Name = "rbAll";
            this.rbAll.Size = new System.Drawing.Size(64, 24);
            this.rbAll.TabIndex = 6;
            this.rbAll.Text = "ALL";
            this.rbAll.CheckedChanged += new System.EventHandler(this.rbAll_CheckedChanged);
            // 
            // btnSearch
            // 
            this.btnSearch.Location = new System.Drawing.Point(336, 80);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new System.Drawing.Size(56, 23);
            this.btnSearch.TabIndex = 3;
            this.btnSearch.Text = "Search";
            this.btnSearch.Visible = false;
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // cbxList
            // 
            this.cbxList.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.cbxList.LimitToList = true;
            this.cbxList.Location = new System.Drawing.Point(304, 16);
            this.cbxList.Name = "cbxList";
            this.cbxList.Size = new System.Drawing.Size(208, 21);
            this.cbxList.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.ComboBoxLabel;
            this.cbxList.TabIndex = 2;
            this.cbxList.DropDown += new System.EventHandler(this.cbxList_DropDown);
            this.cbxList.SelectedIndexChanged += new System.EventHandler(this.cbxList_SelectedIndexChanged);
            // 
            // lblStep2
            // 
            this.lblStep2.Font = new System.Drawing.Font("Microsoft Sans Serif", 14F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
            this.lblStep2.Location = new System.Drawing.Point(248, 16);
            this.lblStep2.Name = "lblStep2";
            this.lblStep2.Size = new System.Drawing.Size(40, 24);
            this.lblStep2.TabIndex = 1;
            this.lblStep2.Text = "--->";
            // 
            // cbxSelect
            // 
            this.cbxSelect.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxSelect.Location = new System.Drawing.Point(24, 16);
            this.cbxSelect.Name = "cbxSelect";
            this.cbxSelect.Size = new System.Drawing.Size(208, 21);
            this.cbxSelect.TabIndex = 0;
            this.cbxSelect.SelectedIndexChanged += new System.EventHandler(this.cbxSelect_SelectedIndexChanged);
            // 
            // comboxBoxTypeDate
            // 
            this.comboxBoxTypeDate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboxBoxTypeDate.Location = new System.Drawing.Point(124, 48);
            this.comboxBoxTypeDate.Name = "comboxBoxTypeDate";
            this.comboxBoxTypeDate.Size = new System.Drawing.Size(150, 21);
            this.comboxBoxTypeDate.TabIndex = 17;
            this.comboxBoxTypeDate.SelectedIndexChanged += new System.EventHandler(this.comboxBoxTypeDate_SelectedIndexChanged);

            // 
            // MainSchedulesControl
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.panel2,
                                                                          this.panel1});
            this.Name = "MainSchedulesControl";
            this.Size = new System.Drawing.Size(880, 640);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel4.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Left empty; the date type is read from SelectedItem when a search or count runs.
        /// </summary>
        private void comboxBoxTypeDate_SelectedIndexChanged(object sender, System.EventArgs e)
        {

        }
        #endregion

        /// <summary>
        /// btnSearch_Click
        /// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			//Generates data
            m_bSearchWorkOrderNumber = this.chkWorkOrderNumber.Checked;
            // The number is copied only here, so the text box has no effect until Search is
            // clicked.
            m_sWorkOrderNumber = this.txbWorkOrderNumber.Text;
                        
            // Searches again with the new work order filter.
            DoSearch();
		}

        #region cbx... Selected Indexed Changed
		// MASTER SCHEDULE - WORKCENTER SELECT
		private void cbxSelect_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			//for lock mess up
			m_StatusSelected = true;

			//Clears given text
			cbxList.Text="";

			// Nothing happens until IntializeControls has set m_StatusLoad.
			if(m_StatusLoad)
			{
                // Reloads every schedule list so new or renamed schedules show up.
                LoadSchedulesWorkcentersShifts();
                // Index 0 lists parent master schedules, index 1 master schedules.
                switch (cbxSelect.SelectedIndex)
				{
                    case 0: //ParentMasterSchedule
                        m_eScheduleView = ScheduleViews.ParentMasterSchedule;
                        ShowHideViewCBX(false);
                        // The true flag goes to the visible child control's UpdateMenuItem.
                        UpdateMenuItem(true);

				        cbxList.BeginUpdate();
                        cbxList.Items.Clear();
                        // Items are added in list order, which DoSearch relies on when mapping the
                        // combo index back to a schedule.
                        for (int i = 0; i < m_alParentMasterSchedules.Count; i++)
                        {
                            AutoCompleteComboBoxItem selectedItem = new AutoCompleteComboBoxItem();
                            ParentMasterSchedule sched = m_alParentMasterSchedules[i];
                            selectedItem.Text = sched.Name;
                            cbxList.Items.Add(selectedItem);
                            selectedItem = null;
                        }
                        // Colors parent schedules from m_MasterScheduleViewList without a database
                        // count; that list is whatever the last master schedule fill built, or
                        // null before one.
                        PopulateColor(ref m_MasterScheduleViewList,true);
				        cbxList.EndUpdate();

                        //Clear the product items on the screen, until refreshed and the user clicks Find Button
                        ClearItems();
						break;
					case 1: //MasterSchedule
                        m_eScheduleView = ScheduleViews.MasterSchedule;
                        ShowHideViewCBX(false);
                        UpdateMenuItem(true);

                        cbxList.BeginUpdate();
                        cbxList.Items.Clear();
                        // A new list is built so counts and views match the freshly loaded
                        // schedules.
                        this.m_MasterScheduleViewList = new MasterScheduleViewList();
                        for (int i = 0; i < m_alMasterSchedules.Count; i++)
							{
                            AutoCompleteComboBoxItem selectedItem = new AutoCompleteComboBoxItem();
								MasterSchedule sched = m_alMasterSchedules[i];
								selectedItem.Text = sched.Name;
								cbxList.Items.Add(selectedItem);
                            selectedItem = null;

                            //Put Info into MasterViewItem
                            //without the view
                            ZALDETIA.View.MasterScheduleView MasterViewItem = new ZALDETIA.View.MasterScheduleView();
                            // Each entry carries what GetCountSearch needs: default view, ID, type
                            // and parent.
                            MasterViewItem.DefaultViewID = sched.DefaultViewID;
                            MasterViewItem.ScheduleID = sched.ScheduleID;
                            MasterViewItem.ScheduleType = sched.ScheduleType;
                            MasterViewItem.ParentMasterScheduleID = sched.ParentMasterScheduleID;
                            // Entries are added in the same order as cbxList items, which
                            // PopulateColor relies on.
                            this.m_MasterScheduleViewList.Add(MasterViewItem);
							}
                        // The false flag makes PopulateColor fetch counts from the database before
                        // coloring.
                        PopulateColor(ref m_MasterScheduleViewList, false);
                        cbxList.EndUpdate();

                        //Clear the product items on the screen, until refreshed and the user clicks Find Button
                        ClearItems();
						break;
					default:
						break;
				}
			}
			
			//for lock mess up
			m_StatusSelected=false;
		}

	    // REFRESH - DROPDOWN
		private void cbxList_DropDown(object sender, System.EventArgs e)
		{           
			//for lock mess up
			m_StatusSelected = true;
			
			// Recolors the list each time it opens, so counts stay current.
			if(this.m_StatusLoad)
			{
				switch(cbxSelect.SelectedIndex)
				{
                    case 0: //ParentMasterSchedule
                        // Parent schedules are recolored without a count query.
                        PopulateColor(ref m_MasterScheduleViewList, true);
                        break;
                    case 1: //MasterSchedule
                        PopulateColor(ref m_MasterScheduleViewList, false);
                        break;
					default:
						break;
				}
			}
		
			//for lock mess up
			m_StatusSelected = false;
		}

        /// <summary>
        /// Colors the cbxList items: for master schedules, red when GetCountSearch found items and
        /// white otherwise; for parent schedules, red when any master schedule in the list belongs
        /// to them.
        /// </summary>
        private void PopulateColor(object Object)
        {
            // Skips the whole method if a call is already in progress.
            if (!this.m_PopulateColorLock)
            {
                this.m_PopulateColorLock = true;
                
                // The local holds the skip flag, so true means no database count and parent
                // schedule coloring.
                bool UpdateFromDB = this.m_SkipLoadFromDatabase;
                MasterScheduleViewList oMasterScheduleViewList = this.m_MasterScheduleViewList;
                // Fills views and counts in place on the shared list before coloring.
                if (!UpdateFromDB)
                {
                    //Get information from the database
                    this.GetCountSearch(ref oMasterScheduleViewList);
                }

                try
                {
                    this.cbxList.BeginUpdate();
                    // A null list, before any master schedule fill, leaves the colors unchanged.
                    if (oMasterScheduleViewList != null)
                    {
                        for (int i = 0; i < oMasterScheduleViewList.Count; i++)
                        {
                            ZALDETIA.View.MasterScheduleView MasterViewItem = oMasterScheduleViewList[i];
                            if (!UpdateFromDB)
                            {
                                // Item i of the combo is taken to be schedule i of the list, which
                                // holds when the combo was filled from the same list.
                                AutoCompleteComboBoxItem oItem = (AutoCompleteComboBoxItem)this.cbxList.Items[i];
                                oItem.ForeColor = Color.Black;
                                // Any item count above zero marks the schedule red.
                                if (MasterViewItem.ItemCount > 0)
                                {
                                    oItem.BackGroundColor = Color.Red;
                                }
                                else
                                {
                                    oItem.BackGroundColor = Color.White;
                                }
                            }
                            else
                            {
                                //Get the sequence ids for the correct sequences using the Id of the master schedules and WOids
                                for (int j = 0; j < this.m_alParentMasterSchedules.Count; j++)
                                {
                                    // Colors every parent schedule; this inner loop repeats once
                                    // for each entry of the outer list.
                                    ParentMasterSchedule thisSchEdule = this.m_alParentMasterSchedules[j];
                                    AutoCompleteComboBoxItem oItem = (AutoCompleteComboBoxItem)this.cbxList.Items[j];
                                    // Red when some master schedule in the list names this parent
                                    // schedule.
                                    if (oMasterScheduleViewList.HaveParentMasterSchedule(thisSchEdule.ScheduleID))
                                    {
                                        oItem.BackGroundColor = Color.Red;
                                    }
                                    else
                                    {
                                        oItem.BackGroundColor = Color.White;
                                    }
                                }
                            }
                        }
                    }
                    // Refresh and Invalidate make the owner-drawn items repaint with their new
                    // colors.
                    this.cbxList.EndUpdate();
                    this.cbxList.Refresh();
                    this.cbxList.Invalidate();
                }
                catch
                {//End the update just in case an item was removed from the combobox
                    // Any exception, such as an index past the combo's item count, ends the update
                    // and is otherwise ignored.
                    this.cbxList.EndUpdate();
                }

                // Released after the try, so a later call can color again.
                this.m_PopulateColorLock = false;
            }
        }

        private void PopulateColor(ref MasterScheduleViewList oMasterScheduleViewList, bool SkipLoadFromDatabase)
        {
            //Lock up this function, so no other thread can access it while processing
            lock (this)
            {
                // The skip flag is passed through a field because the worker overload takes no
                // parameters.
                Cursor = Cursors.WaitCursor;
                this.m_SkipLoadFromDatabase = SkipLoadFromDatabase;
                // The null argument is ignored; the worker reads its inputs from fields.
                this.PopulateColor(null);
                Cursor = Cursors.Default;
            }
        }
        /// <summary>
        /// Combobox Selected Index Changed
        /// </summary>
		/// <param name="sender"></param>
		/// <param name="e"></param>
		private void cbxList_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		}
        #endregion cbx... Selected Indexed Changed

        /// <summary>
        /// SetFocusItems
        /// </summary>
        private void SetFocusItems()
        {
            // Moves focus to the grid of the visible tab after a search.
            if (m_bShowAll)
            {
                allControl1.SetFocusItems();
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        pendingControl1.SetFocusItems();
                        break;
                    case AssemblyStatus.WIP:
                        wipControl1.SetFocusItems();
                        break;
                    case AssemblyStatus.Complete:
                        completeControl1.SetFocusItems();
                        break;
                    default:
                        break;
                }
            }
        }

        #region cbxView and Shift Indexed Changed

		private void cbxView_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		}

		#endregion cbxView and Shift Indexed Changed

		private void cbxShift_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		}

        private void rbAll_CheckedChanged(object sender, System.EventArgs e)
        {
            // "ALL" disables the date range controls; the date type combo is also disabled because
            // no range applies.
            if (this.rbAll.Checked)
            {
                this.dtStartDate.Enabled = false;
                this.dtEndDate.Enabled = false;
                this.comboxBoxTypeDate.Enabled = false;
            }
        }

        private void rbFrom_CheckedChanged(object sender, System.EventArgs e)
        {
            // The dated option enables both pickers and the date type combo.
            if (this.rbFrom.Checked)
            {
                this.dtStartDate.Enabled = true;
                this.dtEndDate.Enabled = true;
                this.comboxBoxTypeDate.Enabled = true;
            }
        }

        private void dtStartDate_ValueChanged(object sender, System.EventArgs e)
        {
        }

        private void dtEndDate_ValueChanged(object sender, System.EventArgs e)
        {
        }

        #region TabStripPanel

		#region Events

        private void tabStripPanel1_TabIndexChanged(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Switches the control to the clicked tab's status, takes that child's current view as
        /// m_oView, and searches again.
        /// </summary>
        private void tabStripPanel1_Click(object sender, System.EventArgs e)
        {
            // Reads the selected tab and matches it by Text, so removed tabs do not shift the
            // comparison.
            ActiproSoftware.Controls.TabStripPanelItem oTabStripPanelItem = this.tabStripPanel1.Items[this.tabStripPanel1.SelectedIndex];

            if (oTabStripPanelItem.Text == "Pending")
            {
                m_bShowAll = false;
                m_eCurrentStatusView = AssemblyStatus.Pending;
                // The child control owns the view for its tab; SetCurrentView passes its name back
                // to it.
                m_oView = pendingControl1.View;
                pendingControl1.SetCurrentView(m_oView.Name);
            }
            else if (oTabStripPanelItem.Text == "WIP")
            {
                m_bShowAll = false;
                m_eCurrentStatusView = AssemblyStatus.WIP;
                m_oView = wipControl1.View;
                wipControl1.SetCurrentView(m_oView.Name);
            }
            else if (oTabStripPanelItem.Text == "Completed")
            {
                m_bShowAll = false;
                m_eCurrentStatusView = AssemblyStatus.Complete;
                m_oView = completeControl1.View;
                completeControl1.SetCurrentView(m_oView.Name);
            }
            else if (oTabStripPanelItem.Text == "All")
            {
                // All uses a status value outside the switch cases; m_bShowAll routes every call
                // to allControl1.
                m_bShowAll = true;
                m_eCurrentStatusView = AssemblyStatus.TestForAll;
                m_oView = allControl1.View;
                allControl1.SetCurrentView(m_oView.Name);
            }
            // Shows the work order number search only on the All tab.
            this.UpdateWOSearchVisible();
            // Reloads the new tab's rows if a schedule is selected.
            this.DoSearch();
        }

        #endregion Events

		#endregion TabStripPanel

		#endregion Designer

        #region iViewControl Events to handle

        /// <summary>
        /// OnChangeToHold
        /// </summary>
        /// <param name="items"></param>
        /// <param name="bHold"></param>
        protected void OnChangeToHold(System.Collections.ArrayList items, bool bHold)
        {
            // Puts items on hold with a comment, or takes them off hold.
            try
            {
                // Prefilled with the first non-blank hold comment among the items, checking only
                // assembly-to-schedule and work order tags.
                string sComment = string.Empty;

                foreach (IViewTag oViewTag in items)
                {
                    if (oViewTag is AssemblyToScheduleViewTag ||
                        oViewTag is WorkOrderViewTag)
                    {
                        if (oViewTag.CommentHold.Trim().Length > 0)
                        {
                            sComment = oViewTag.CommentHold;
                            break;
                        }
                    }
                }

                // Putting on hold asks for a comment; taking off hold writes at once with the
                // comment found above.
                if (bHold)
                {
                    FormComment oFormComment = new FormComment(sComment);
                    DialogResult oDialogResult = oFormComment.ShowDialog(this);
                    // The comment is read before the result is checked, but it is used only on OK.
                    sComment = oFormComment.Comment;
                    oFormComment.Close();
                    oFormComment.Dispose();
                    if (oDialogResult == DialogResult.OK)
                    {
                        // Writes the hold state for all items and reloads.
                        m_oDataAccess.UpdateStatusToHold(items, sComment, bHold);
                        DoSearch();
                    }
                }
                else
                {
                    m_oDataAccess.UpdateStatusToHold(items, sComment, bHold);
                    DoSearch();
                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

        /// <summary>
        /// OnChangePlanShipDate
        /// </summary>
        protected void OnChangePlanShipDate(ArrayList items, DateTime oDateTime)
        {
            // Changes the plan ship date of the selected items after the user picks a date.
            try
            {
                DateTime currentDate = DateTime.MinValue;

                // Only a single selection shows its current date; for several items the dialog
                // starts from DateTime.MinValue.
                if (items.Count == 1)
                {
                    IViewTag tag = (IViewTag)items[0];
                    string sSeqID = Guid.Empty.ToString();
                    // Mode 2 is passed for assembly-to-schedule and work order tags, mode 1 for
                    // any other tag.
                    byte modeToGeDate = 1;
                    if (tag is AssemblyToScheduleViewTag ||
                        tag is WorkOrderViewTag)
                        modeToGeDate = 2;
                    sSeqID = tag.SequenceID;

                    currentDate = m_oDataAccess.GetDateValueFromData(sSeqID,
                        modeToGeDate, FilterTypeDateSchedule.PlanShipDate);
                }

                // The third argument true is passed as given; the caption is changed to "Plan Ship
                // Date".
                FormChangeCompletion oFormChangeCompletion = new FormChangeCompletion(this.ParentForm.Icon, currentDate, true);
                oFormChangeCompletion.SetText = "Plan Ship Date";
                DialogResult result = oFormChangeCompletion.ShowDialog(this);
                if (result == DialogResult.OK)
                {
                    // Every selected item gets the same date, applied by view type.
                    m_oDataAccess.UpdateDateValueFromData(items, m_eCurrentViewType, 
                        oFormChangeCompletion.CompletionDate, FilterTypeDateSchedule.PlanShipDate);
                    DoSearch();
                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

        /// <summary>
        /// OnChangeCompletion
        /// </summary>
        /// <param name="items"></param>
        private void OnChangeCompletion(System.Collections.ArrayList items, System.DateTime completionDate)
        {
            // Changes the completion date of the selected items; the completionDate argument from
            // the event is not read.
            try
            {
                DateTime currentDate = DateTime.MinValue;

                if (items.Count == 1)
                {
                    IViewTag tag = (IViewTag)items[0];
                    string sSeqID = Guid.Empty.ToString();
                    // Mode 2 is used for assembly-to-work-center and assembly-to-schedule tags,
                    // mode 1 otherwise.
                    byte modeToGeDate = 1;
                    if (tag is AssemblyToWorkcenterViewTag ||
                        tag is AssemblyToScheduleViewTag)
                        modeToGeDate = 2;
                    sSeqID = tag.SequenceID;

                    currentDate = m_oDataAccess.GetCompletionDate(sSeqID, modeToGeDate);
                }

                // Opened with the current date of a single selected item, or DateTime.MinValue.
                FormChangeCompletion oFormChangeCompletion = new FormChangeCompletion(this.ParentForm.Icon, currentDate);
                DialogResult result = oFormChangeCompletion.ShowDialog(this);
                if (result == DialogResult.OK)
                {
                    // The dialog's start-date recalculation choice is passed along with the new
                    // date.
                    m_oDataAccess.UpdateWorkOrderCompletionDate(items, m_eCurrentViewType,
                        oFormChangeCompletion.CompletionDate, oFormChangeCompletion.startDateRecalculation);
                    DoSearch();
                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

        /// <summary>
        /// Passes a child control's filter request up to this control's subscribers and searches
        /// again when the subscriber reports button 1.
        /// </summary>
        private void OnViewEditFilter(ArrayList oView, ref byte Button)
        {
            //Re-Sets where a new view was generated and the view is no longer default view
            if (this.ViewEditFilter != null)
            {
                // An empty list is not forwarded.
                if (oView.Count > 0)
                {
                    this.ViewEditFilter(oView, ref Button);
                    // The subscriber writes its choice into Button through the ref parameter; only
                    // 1 triggers a new search.
                    if (Button == 1)
                    {
                        this.DoSearch();
                    }
                }
            }
        }

        /// <summary>
        /// OnChangeLoadDate
        /// </summary>
        /// <param name="items"></param>
        private void OnChangeLoadDate(System.Collections.ArrayList items, DateTime loadDate)
        {
            // Changes the load date of the selected items.
            try
            {
                DateTime currentDate = DateTime.MinValue;

                if (items.Count == 1)
                {
                    IViewTag tag = (IViewTag)items[0];
                    string sSeqID = Guid.Empty.ToString();
                    byte modeToGeDate = 1;
                    // Same mode rule as the completion date handler.
                    if (tag is AssemblyToWorkcenterViewTag ||
                        tag is AssemblyToScheduleViewTag)
                        modeToGeDate = 2;
                    sSeqID = tag.SequenceID;

                    currentDate = m_oDataAccess.GetLoadDate(sSeqID, modeToGeDate);
                }

                // The true argument is passed as given; the caption is left unchanged.
                FormChangeCompletion oFormChangeCompletion = new FormChangeCompletion(this.ParentForm.Icon, currentDate, true);
                DialogResult result = oFormChangeCompletion.ShowDialog(this);
                if (result == DialogResult.OK)
                {
                    // All items get the chosen date, applied by view type.
                    m_oDataAccess.UpdateWorkOrderLoadDate(items, m_eCurrentViewType,
                        oFormChangeCompletion.CompletionDate);
                    DoSearch();
                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

        /// <summary>
        /// OnChangeStart
        /// </summary>
        /// <param name="items"></param>
        private void OnChangeStart(System.Collections.ArrayList items, System.DateTime startDate, string shiftID)
        {
            // Changes the start date and shift of the selected items.
            try
            {
                DateTime currentStart = DateTime.MinValue;
                string currentShift = Guid.Empty.ToString();

                // A single item supplies its current start and shift; otherwise the dialog starts
                // from DateTime.MinValue and the empty Guid.
                if (items.Count == 1)
                {
                    IViewTag tag = (IViewTag)items[0];
                    currentStart = tag.StartDate;
                    currentShift = tag.ShiftID;
                }

                FormChangeStart oFormStart = new FormChangeStart();
                // Shifts are fetched fresh from the database instead of using m_alShifts.
                oFormStart.Initialize(m_oDataAccess.GetAllCompanyShifts(),
                    currentStart, currentShift, m_oConfig);

                DialogResult result = oFormStart.ShowDialog(this);
                if (result == DialogResult.OK)
                {
                    //Assembly/WorkOrder Level
                    string sShiftID = string.Empty;
                    // With UseFENMEROSchema the selected shift is a NameInt, otherwise a NameGUID;
                    // the wrong cast throws InvalidCastException.
                    if (m_oConfig.UseFENMEROSchema)
                    {
                        NameInt oShift = (NameInt)oFormStart.Shift;
                        sShiftID = oShift.ID.ToString();
                    }
                    else
                    {
                        NameGUID oShift = (NameGUID)oFormStart.Shift;
                        sShiftID = oShift.ID.ToString();
                    }
                    
                    // Master schedules update by schedule ID; any other view updates by the
                    // current work center, which must then be set.
                    if (m_eScheduleView == ScheduleViews.MasterSchedule)
                        m_oDataAccess.UpdateAssemblyViewItemBySchedule(items, m_eCurrentViewType,
                            m_oCurrentMasterSchedule.ScheduleID, oFormStart.StartDate, sShiftID);
                    else
                        m_oDataAccess.UpdateAssemblyViewItem(items, m_eCurrentViewType,
                            m_oCurrentWorkCenter.ID, oFormStart.StartDate, sShiftID);                    

                    //Refresh
                    DoSearch();
                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

        /// <summary>
        /// Marks the selected items as rush after a Yes answer; No does nothing.
        /// </summary>
        private void OnMarkAsRush(System.Collections.ArrayList items)
        {
            try
            {
                bool rush = false;
                ViewTypes viewType = m_eCurrentViewType;
                DialogResult dialogResult = ZALDETIABox.Show("Do you want to mark this work order and all of its assemblies as rush?", "Rush Work Order", MessageBoxButtons.YesNo);
                // Only Yes continues, so rush is always true when the update runs.
                rush = dialogResult == DialogResult.Yes;
                if (rush)
                {
                    //Assembly/WorkOrder Level
                    m_oDataAccess.UpdateAssemblyViewItem(items, viewType, true, rush);
                    DoSearch();
                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

        private void OnViewPurchasedParts(System.Collections.ArrayList items)
        {
            try
            {
                // Loads purchased parts for the selected items by view type and shows them in a
                // dialog.
                PartList pl = m_oDataAccess.GetPurchaseParts(items, m_eCurrentViewType);
                FormViewPurchasedParts ae = new FormViewPurchasedParts(pl);
                ae.ShowDialog(this);
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

        #region UIEvents

        #region Release

        /// <summary>
        /// Releases every row of the given view to WIP as assembly items, first offering to add
        /// related sales order items.
        /// </summary>
        private bool OnReleaseBatchToWIP(ZALDETIA.View.IView view, string scheduleID)
        {
            bool bSucceeded = true;
            try
            {
                // This is not exactly the selected items. It is selected items grabbed from the passed in view,
                // in the Mastercontrol event below. get assembly view items is the real method doing the work
                ArrayList viewItemTags = new ArrayList();
                // Every row's Tag is collected, not only rows selected on screen.
                for (int i = 0; i < view.ViewItems.Count; i++)
                {
                    ZALDETIA.View.IViewItem viewItem = view.ViewItems[i];
                    ZALDETIA.View.IViewTag viewTag = (ZALDETIA.View.IViewTag)viewItem.Tag;
                    viewItemTags.Add(viewTag);
                }

                // May replace the list with the child control's selection when the user agrees to
                // add sales order items.
                MultiSelectRelated(ref viewItemTags, scheduleID, AssemblyStatus.Released);
                // &= keeps false once any step failed.
                bSucceeded &= DoReleaseToWIP(view, viewItemTags, AssemblyStatus.Released, ViewTypes.Assembly, scheduleID);
            }
            catch (ViewNotReadyException vnrEx)
            {
                // A handled exception marks the release as failed.
                bSucceeded = false;
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                bSucceeded = false;
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                bSucceeded = false;
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                bSucceeded = false;
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                bSucceeded = false;
                ExceptionHandler.ShowException(gEx);
            }

            return bSucceeded;
        }

        /// <summary>
        /// Checks whether the selected assemblies' sales order has more sequences than were
        /// selected. If so, selects them all in the visible child control and returns true; the
        /// sales order number comes back through SO.
        /// </summary>
        private bool GetAssemblySequenceBySalesOrder(ArrayList items, ref string SO, string ScheduleId, AssemblyStatus oAssemblyStatus)
        {
            bool result = false;

            ArrayList alItems = items;
            ArrayList alSelectedID = new ArrayList();
            ArrayList alAssemblySequence = new ArrayList();

            // Only assembly tags contribute IDs; work order tags are ignored.
            for (int i = 0; i < alItems.Count; i++)
            {
                IViewTag oViewTag = (IViewTag)alItems[i];
                if (oViewTag is AssemblyViewTag ||
                    oViewTag is AssemblyToScheduleViewTag ||
                    oViewTag is AssemblyToWorkcenterViewTag)
                {
                    alSelectedID.Add(oViewTag.SequenceID);
                }
            }

            // Returns every sequence of the same sales order in the given status and schedule.
            alAssemblySequence = m_oDataAccess.GetAssemblySequenceBySalesOrder(alSelectedID, ref SO, ScheduleId, oAssemblyStatus);

            // Compares with the whole item count, including non-assembly items. With 2 items
            // selected and 5 sequences on the sales order, this is true.
            if (items.Count != alAssemblySequence.Count)
            {
                result = true;
                if (m_bShowAll)
                {
                    // Selects the related sequences in the grid so GetSelectedItems returns them.
                    this.allControl1.SetItems(alAssemblySequence);
                }
                else
                {
                    switch (m_eCurrentStatusView)
                    {
                        case AssemblyStatus.Pending:
                            pendingControl1.SetItems(alAssemblySequence);
                            break;
                        case AssemblyStatus.WIP:
                            wipControl1.SetItems(alAssemblySequence);
                            break;
                        case AssemblyStatus.Complete:
                            completeControl1.SetItems(alAssemblySequence);
                            break;
                        default:
                            break;
                    }
                }
            }
            else
            {
                result = false;
            }

            return result;
        }

        /// <summary>
        /// When the configuration enables it, offers to extend items to every related sequence of
        /// the same sales order.
        /// </summary>
        private void MultiSelectRelated(ref System.Collections.ArrayList items, string ScheduleId, AssemblyStatus oAssemblyStatus)
        {
            // Without ReleaseRelatedWOBySO, the items stay as they are.
            if (m_oConfig.ReleaseRelatedWOBySO)
            {
                DialogResult oDialogResult = DialogResult.No;
                string SalesOrderNumber = "";

                // Also changes the grid selection when related items exist, even if the user then
                // answers No.
                bool Compare = GetAssemblySequenceBySalesOrder(items, ref SalesOrderNumber, ScheduleId, oAssemblyStatus);
                if (Compare)
                {
                    oDialogResult = ZALDETIABox.Show("Do you want to release all related WorkOrder for this Sales Order # : " + SalesOrderNumber + " ?",
                                                    "Warning", MessageBoxButtons.YesNo);

                    // On Yes, items is replaced with the child control's current selection, which
                    // now includes the related sequences.
                    if (oDialogResult == DialogResult.Yes)
                    {
                        if (m_bShowAll)
                        {
                            items = this.allControl1.GetSelectedItems();
                        }
                        else
                        {
                            switch (m_eCurrentStatusView)
                            {
                                case AssemblyStatus.Pending:
                                    items = pendingControl1.GetSelectedItems();
                                    break;
                                case AssemblyStatus.WIP:
                                    items = wipControl1.GetSelectedItems();
                                    break;
                                case AssemblyStatus.Complete:
                                    items = completeControl1.GetSelectedItems();
                                    break;
                                default:
                                    break;
                            }
                        }
                    }
                }
            }
        }

        private void OnReleaseToWIP(System.Collections.ArrayList items)
        {
            ArrayList alScheduleRelated;

            //Release Lock, if config setting is true
            ArrayList alAllLock = new ArrayList();
            // A copy is walked so that items can be changed inside the loop.
            ArrayList alItemsToRemoveSourceList = (ArrayList)items.Clone();

            #region IxraRa
            int i;
            IViewTag oTag;
            
            #endregion IxraRa

            try
            {
                Cursor = Cursors.WaitCursor;
                #region IxraRa
                // Requests a lock for every selected sequence; items that cannot be locked are
                // dropped from the release.
                for(i = 0; i < alItemsToRemoveSourceList.Count; i++)
                {
                    oTag = (IViewTag)alItemsToRemoveSourceList[i];

                    if (!RequestSequenceLock(oTag, alAllLock))
                    {
                        //Remove item from current selection and ignore it
                        items.Remove(alItemsToRemoveSourceList[i]);
                        Cursor = Cursors.WaitCursor;
                    }
                }

                // If no lock at all was granted, the release stops here; the finally block still
                // runs.
                if (alAllLock.Count == 0)
                {
                    ZALDETIABox.Show("All requested assembly sequences already locked by another user. Can not continue to Release process", "Information");
                    return;
                }
                #endregion IxraRa


                if (m_eScheduleView == ScheduleViews.MasterSchedule)
                {
                    // Remembers which items already hold a lock before related items may be added.
                    ArrayList alLockedItems = (ArrayList)items.Clone();
                    // May add related sales order items, which have no lock yet.
                    MultiSelectRelated(ref items, m_oCurrentMasterSchedule.ScheduleID, AssemblyStatus.Pending);
                    // Walks backwards so RemoveAt does not shift items still to be checked.
                    for (i = items.Count - 1; i >= 0; i--)
                    {
                        oTag = (IViewTag)items[i];
                        bool bLocked = false;
                        // Items already in the locked list are not locked a second time.
                        foreach (IViewTag oLockedTag in alLockedItems)
                        {
                            if (oLockedTag.SequenceID == oTag.SequenceID)
                            {
                                bLocked = true;
                                break;
                            }
                        }
                        // Newly added items that cannot be locked are dropped.
                        if (!bLocked && !RequestSequenceLock(oTag, alAllLock))
                        {
                            items.RemoveAt(i);
                        }
                    }

                    // Builds a view with clones of the rows selected in the visible tab.
                    ZALDETIA.View.IView oNewView = CreateViewWithSelectedItems();

                    // Returns the schedules related to the current one for this user; the count
                    // decides the release path.
                    alScheduleRelated = m_oDataAccess.GetRelatedSchedulesCount(m_oCurrentMasterSchedule.ScheduleID,
                        m_clsAppObject.User.UserID.ToString());
                    // Any count other than one goes through the related schedule release, which
                    // releases each schedule separately.
                    if (alScheduleRelated.Count != 1)
                    {
                        DoReleaseToWIPRelatedSchedules(alScheduleRelated, oNewView,
                            items, m_eCurrentStatusView, m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID);
                    }
                    else
                    {
                        // A single schedule goes through the simple release.
                        DoReleaseToWIP(oNewView, items, m_eCurrentStatusView, m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID);
                    }

                }
                else if (m_eScheduleView == ScheduleViews.ParentMasterSchedule)
                {
                    // Parent master schedules pass the items both as the selection and as the last
                    // argument.
                    ZALDETIA.View.IView oNewView = CreateViewWithSelectedItems();
                    DoReleaseToWIPPMS(oNewView, items, m_eCurrentStatusView, m_eCurrentViewType, m_oParentCurrentMasterSchedule, items);
                }
                else
                {
                    //Assembly/WorkOrder Level
                    m_oDataAccess.UpdateAssemblyViewItem(items, m_eCurrentViewType, m_oCurrentWorkCenter.ID, AssemblyStatus.WIP);

                    //Refresh
                    DoSearch();

                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
            finally
            {
                // Locks are released on the database chosen by UseFENMEROSchema.
                string sConnStr = string.Empty;
                if (m_oConfig.UseFENMEROSchema)
                {
                    sConnStr = m_oConfig.FENMEROConnectionString;
                }
                else
                {
                    sConnStr = m_oConfig.SchedulerConnectionString;
                }
                // Every granted lock is released here, whether the release succeeded, failed or
                // stopped early.
                foreach (LockInfo existingLock in alAllLock)
                {
                    IxraRa.ReleaseLock(sConnStr, existingLock.LockID, m_oConfig.UseFENMEROSchema);
                }
                Cursor = Cursors.Default;
            }
        }		

        /// <summary>
        /// Reserves the tag's assembly sequence; a granted lock is added to alAllLock.
        /// </summary>
        private bool RequestSequenceLock(IViewTag oTag, ArrayList alAllLock)
        {
            //requests a lock in order to open a master record for editting 
            LockInfo oLock = IxraRa.RequestLock(this.m_oConfig,
                m_clsAppObject.User.UserID.ToString(), "CalnoVio",
                MasterTables.AssemblySequences, oTag.SequenceID,
                false, true, m_oConfig.UseFENMEROSchema);

            // A lock counts as granted only when an object came back whose LockID is neither the
            // empty Guid string nor "0"; only then is it kept for release.
            if (oLock != null
                && oLock.LockID != Guid.Empty.ToString()
                && oLock.LockID != "0")
            {
                alAllLock.Add(oLock);
                return true;
            }
            return false;
        }
        
        #endregion Release

        /// <summary>
        /// OnReleaseToPending
        /// </summary>
        /// <param name="items"></param>
        private void OnReleaseToPending(System.Collections.ArrayList items)
        {
                try
                {
                    // m_oCurrentMasterSchedule is read before the schedule type is checked, so it
                    // must be set.
                    MultiSelectRelated(ref items, m_oCurrentMasterSchedule.ScheduleID, AssemblyStatus.WIP);


                    // Master schedules update by schedule ID; other views by the current work
                    // center.
                    if (m_eScheduleView == ScheduleViews.MasterSchedule)
                        m_oDataAccess.UpdateAssemblyViewItemBySchedule(items, m_eCurrentViewType,
                            m_oCurrentMasterSchedule.ScheduleID, AssemblyStatus.Pending);
                    else
                        m_oDataAccess.UpdateAssemblyViewItem(items, m_eCurrentViewType,
                            m_oCurrentWorkCenter.ID, AssemblyStatus.Pending);

                    //Refresh
                    DoSearch();

                }
                catch (ViewNotReadyException vnrEx)
                {
                    ExceptionHandler.ShowException(vnrEx);
                }
                catch (UserNotPermittedException unpEx)
                {
                    ExceptionHandler.ShowException(unpEx);
                }
                catch (LockViolationException lvEx)
                {
                    ExceptionHandler.ShowException(lvEx);
                }
                catch (NetworkException nEx)
                {
                    ExceptionHandler.ShowException(nEx);
                }
                catch (GeneralException gEx)
                {
                    ExceptionHandler.ShowException(gEx);
                }
        }

        /// <summary>
        /// OnReleaseToComplete
        /// </summary>
        /// <param name="items"></param>
        private void OnReleaseToComplete(System.Collections.ArrayList items)
        {
                try
                {
                    // Only master schedules offer related sales order items here.
                    if (m_eScheduleView == ScheduleViews.MasterSchedule)
                    {
                        MultiSelectRelated(ref items, m_oCurrentMasterSchedule.ScheduleID, AssemblyStatus.WIP);

                        m_oDataAccess.UpdateAssemblyViewItemBySchedule(items, m_eCurrentViewType,
                            m_oCurrentMasterSchedule.ScheduleID, AssemblyStatus.Complete);
                    }
                    else if (m_eScheduleView == ScheduleViews.ParentMasterSchedule)
                    {
                            // A parent master schedule passes the whole schedule object.
                            m_oDataAccess.UpdateAssemblyViewItem(items, m_eCurrentViewType,
                            m_oParentCurrentMasterSchedule, AssemblyStatus.Complete);
                    }
                    else
                    {
                        //Assembly/WorkOrder Level
                        m_oDataAccess.UpdateAssemblyViewItem(items, m_eCurrentViewType,
                            m_oCurrentWorkCenter.ID, AssemblyStatus.Complete);
                    }

                    //refresh readjust inventory
                    string workOrderID = Guid.Empty.ToString();

                    // Uses "Report.txt" in the folder of the data access assembly; a location of
                    // "C:\App\Data.dll" gives "C:\App\Report.txt".
                    string tempPath =  typeof(BaseDataAccess).Assembly.Location.Substring(0, typeof(BaseDataAccess).Assembly.Location.LastIndexOf("\\")) +"\\Report.txt";

                    try
                    {
                        // When the below-reorder-point report is on, the file is re-created empty
                        // before inventory runs, so its length afterwards tells whether anything
                        // was written.
                        if (m_oConfig.ShowReportOnBelowReorderPoint)
                        {
                            if (File.Exists(tempPath))
                            {
                                File.Delete(tempPath);
                            }

                            FileStream oStream = new FileStream(tempPath, FileMode.Create);
                            oStream.Close();
                        }
                    }
                    catch
                    {

                    }

                    // Runs inventory for each completed item by its work order.
                    for (int i = 0; i < items.Count; i++)
                    {
                        IViewTag thisTag = (IViewTag)items[i];
                        if (thisTag is AssemblyViewTag ||
                            thisTag is AssemblyToScheduleViewTag ||
                            thisTag is AssemblyToWorkcenterViewTag)
                        {
                            // Assembly tags are mapped to their owning work order.
                            workOrderID = this.m_oDataAccess.GetWorkOrderIDForAssemblySequence(thisTag.SequenceID);
                        }
                        else if (thisTag is WorkOrderViewTag ||
                            thisTag is WorkOrderToScheduleViewTag ||
                            thisTag is WorkOrderToWorkcenterViewTag)
                        {
                            // Work order tags already carry the work order ID.
                            workOrderID = thisTag.SequenceID;
                        }
                    
                        m_oDataAccess.ExecuteInventoryOnWOComplete(workOrderID, thisTag.SequenceID);
                    }

                    try
                    {
                        // Afterwards, a non-empty report file is shown in its own form and then
                        // deleted.
                        if (m_oConfig.ShowReportOnBelowReorderPoint)
                        {
                            if (File.Exists(tempPath))
                            {
                                FileStream oStream = new FileStream(tempPath, FileMode.Open);
                                // The stream is closed before the form reads the file.
                                if (oStream.Length > 0)
                                {
                                    oStream.Close();
                                    FormReportBelowReorderPoint oFormReportReorderPoints = new FormReportBelowReorderPoint();
                                    oFormReportReorderPoints.Initialize(tempPath, m_oDataAccess);
                                    oFormReportReorderPoints.ShowDialog(this);

                                }
                                else
                                {
                                    oStream.Close();
                                }

                                // Deleted whether or not it was shown.
                                File.Delete(tempPath);
                            }
                        }
                    }
                    catch
                    {

                    }

                    //Refresh
                    DoSearch();

                }
                catch (ViewNotReadyException vnrEx)
                {
                    ExceptionHandler.ShowException(vnrEx);
                }
                catch (UserNotPermittedException unpEx)
                {
                    ExceptionHandler.ShowException(unpEx);
                }
                catch (LockViolationException lvEx)
                {
                    ExceptionHandler.ShowException(lvEx);
                }
                catch (NetworkException nEx)
                {
                    ExceptionHandler.ShowException(nEx);
                }
                catch (GeneralException gEx)
                {
                    ExceptionHandler.ShowException(gEx);
                }
        }

        /// <summary>
        /// OnSaveSortOrder
        /// </summary>
        /// <param name="items"></param>
        private void OnSaveSortOrder(System.Collections.ArrayList items)
        {
                // Saves the grid's row order, by schedule or by work center.
                try
                {
                    //Assembly/WorkOrder Level
                    if (m_eScheduleView == ScheduleViews.MasterSchedule)
                        m_oDataAccess.UpdateAssemblyViewItemSortOrderByScheduleID(items, m_eCurrentViewType, m_oCurrentMasterSchedule.ScheduleID);
                    else
                        m_oDataAccess.UpdateAssemblyViewItemSortOrder(items, m_eCurrentViewType, m_oCurrentWorkCenter.ID);

                    //Refresh
                    DoSearch();

                }
                catch (ViewNotReadyException vnrEx)
                {
                    ExceptionHandler.ShowException(vnrEx);
                }
                catch (UserNotPermittedException unpEx)
                {
                    ExceptionHandler.ShowException(unpEx);
                }
                catch (LockViolationException lvEx)
                {
                    ExceptionHandler.ShowException(lvEx);
                }
                catch (NetworkException nEx)
                {
                    ExceptionHandler.ShowException(nEx);
                }
                catch (GeneralException gEx)
                {
                    ExceptionHandler.ShowException(gEx);
                }
        }

        /// <summary>
        /// OnSetBinLocation
        /// </summary>
        /// <param name="items"></param>
        private void OnSetBinLocation(System.Collections.ArrayList items)
        {
            try
            {
                // Bin and cart locations are set only for assembly master schedules; other views
                // do nothing.
                if (m_eScheduleView == ScheduleViews.MasterSchedule && m_eCurrentViewType == ViewTypes.Assembly)
                {
                    string CartLocation = "";
                    string BinLocation = "";
                    DateTime completionDate = DateTime.MinValue;

                    if (items.Count == 1)
                    {
                        IViewTag tag = (IViewTag)items[0];
                    }

                    FormSetBinLocation oFormSetBinLocation = new FormSetBinLocation();
                    // The dialog starts with blank cart and bin values.
                    oFormSetBinLocation.Initialize(CartLocation, BinLocation);
                    DialogResult result = oFormSetBinLocation.ShowDialog(this);
                    if (result == DialogResult.OK)
                    {
                        ArrayList oAllAssemblies = new ArrayList();
                        // Only the first selected item is updated.
                        oAllAssemblies.Add(items[0]);//For now update the first item
                        m_oDataAccess.UpdateAssemblyViewItem(oAllAssemblies,
                            oFormSetBinLocation.BinLocation, oFormSetBinLocation.CartLocation);
                        // Copies back the item returned by the data layer into the caller's list.
                        items[0] = oAllAssemblies[0];

                        // Warns that further selected items were left unchanged.
                        if (items.Count > 1)
                        {
                            ZALDETIABox.Show("Cart and Bin location can be only applied to one item. The first item has been set.", "Warning");
                        }

                        //Refresh
                        DoSearch();
                    }
                }
            }
            catch (ViewNotReadyException vnrEx)
            {
                ExceptionHandler.ShowException(vnrEx);
            }
            catch (UserNotPermittedException unpEx)
            {
                ExceptionHandler.ShowException(unpEx);
            }
            catch (LockViolationException lvEx)
            {
                ExceptionHandler.ShowException(lvEx);
            }
            catch (NetworkException nEx)
            {
                ExceptionHandler.ShowException(nEx);
            }
            catch (GeneralException gEx)
            {
                ExceptionHandler.ShowException(gEx);
            }
        }

        /// <summary>
        /// OnChangeView
        /// </summary>
        /// <param name="view"></param>
        private void OnChangeView(ZALDETIA.View.IView view)
        {
            //Re-Sets where a new view was generated and the view is no longer default view
            m_oView = view;
            // The flag makes DoSearch and GetCountSearch keep the view just set instead of
            // resolving a stored one; it is cleared after the search.
            this.m_bOnChangeView = true;
            this.DoSearch();
            this.m_bOnChangeView = false;
        }

        /// <summary>
        /// OnColumnClick
        /// </summary>
        /// <param name="Column"></param>
        private void OnColumnClick(int ColumnNumber, SortOrder Order)
        {
            // Shows the wait cursor and repaints before sorting.
            this.Cursor = Cursors.WaitCursor;
            this.Refresh();
            for (int i = 0; i <= 1; i++)//first time for ascending and second for descending ( or vice versa)
            {
                // The view is sorted by the clicked column alone.
                m_oView.ClearSortColumns();
                m_oView.AddSortColumn(ColumnNumber, Order);
                // ColumnNumber indexes the view's fields directly.
                ViewField oViewField = (ViewField)m_oView.Fields[ColumnNumber];

                //SO and Qt are numeric not string
                if (oViewField.BackendName == "SalesOrderNumber")
                {
                    oViewField.ColumnType = typeof(int);
                }

                if (oViewField.BackendName == "QuoteNumber")
                {
                    oViewField.ColumnType = typeof(int);
                }

                // Builds a one-column sort in the requested direction and saves it as the tab's
                // preference.
                ArrayList thisSortArr = new ArrayList();
                if (Order == System.Windows.Forms.SortOrder.Ascending)
                {
                    SortByViewColumn sortByViewColumn = new SortByViewColumn(ColumnNumber, oViewField.ColumnType);
                    thisSortArr.Add(sortByViewColumn);
                }
                else if (Order == System.Windows.Forms.SortOrder.Descending)
                {
                    SortByViewColumnDesc sortByViewColumnDesc = new SortByViewColumnDesc(ColumnNumber, oViewField.ColumnType);
                    thisSortArr.Add(sortByViewColumnDesc);
                }
                SaveUserPreferences(thisSortArr);
                // Parent schedules use the parent refresh, which also picks the colored column by
                // GetFontColor.
                if (m_eScheduleView == ScheduleViews.ParentMasterSchedule)
                {
                    RefreshTabStripPanelParent();
                }
                else
                {
                    RefreshTabStripPanel();
                }
            }
            this.Cursor = Cursors.Default;
            this.Refresh();
        }

        /// <summary>
        /// OnSort( )
        /// </summary>
        private void OnSort()
        {
            // Builds the current sort columns for the dialog.
            ArrayList addedArr = m_oView.GenerateSorterStructs();
            FormSort formSort = new FormSort(addedArr, new System.Collections.ArrayList());
            formSort.ShowDialog(this);

            if (formSort.DialogResult == DialogResult.OK)
            {
                // The dialog's result becomes the tab's saved sort.
                ArrayList toUpdateArr = formSort.ResultSet;
                SaveUserPreferences(toUpdateArr);
                RefreshTabStripPanel();

                // Parent schedules are redrawn with the parent refresh after the general one.
                if (m_eScheduleView == ScheduleViews.ParentMasterSchedule)
                {
                    RefreshTabStripPanelParent();
                }
                else if(m_eScheduleView == ScheduleViews.MasterSchedule)
                {
                    RefreshTabStripPanel();
                }
                else
                {
                    RefreshTabStripPanel();
                }
            }
        }

        private void OnRemoveOverridenSort()
        {
            // An empty list removes the tab's saved sort overrides.
            ArrayList userOverides = new ArrayList();

            SaveUserPreferences(userOverides);
        
            if (m_eScheduleView == ScheduleViews.ParentMasterSchedule)
            {
                RefreshTabStripPanelParent();
            }
            else
            {
                RefreshTabStripPanel();
            }
        }

        /// <summary>
        /// OnDisplayReports
        /// </summary>
        private void OnDisplayReports()
        {
                // Opens the report chooser for the chosen schedule or work center, using the
                // selected rows or, with none selected, every row.
                ArrayList alReportList = new ArrayList();

                switch (m_eScheduleView)
                {
                    case ScheduleViews.MasterSchedule:
                        // Without a master schedule the user is asked to choose one and nothing
                        // opens.
                        if (m_oCurrentMasterSchedule == null)
                        {
                            ZALDETIABox.Show("Please choose a schedule.", "Warning", MessageBoxButtons.OK);
                            return;
                        }
                        else
                        {
                            alReportList = m_oDataAccess.GetReportsForMasterSchedule(m_oCurrentMasterSchedule.ScheduleID, m_clsAppObject.User.UserID.ToString());

                        }

                        break;
                    // Work center reports are listed by work center ID.
                    case ScheduleViews.WorkStation:
                        if (m_oCurrentWorkCenter == null)
                        {
                            ZALDETIABox.Show("Please choose a workcenter.", "Warning", MessageBoxButtons.OK);
                            return;
                        }
                        else
                        {
                            alReportList = m_oDataAccess.GetReportsForWorkcenter(m_oCurrentWorkCenter.ID);
                        }
                        break;
                    default:
                        break;
                }

                // With no schedule or work center, the empty Guid and -1 are passed to the
                // reporting object.
                string MS_ID = Guid.Empty.ToString();
                int WC_ID = -1;
                if (m_oCurrentMasterSchedule != null)
                    MS_ID = m_oCurrentMasterSchedule.ScheduleID;
                if (m_oCurrentWorkCenter != null)
                    WC_ID = Convert.ToInt32(m_oCurrentWorkCenter.ID);

                // Uses the selected rows, or every row of the tab when none is selected.
                ZALDETIA.View.IView oView = CreateViewWithSelectedItems();
                if (oView.ViewItems.Count == 0)
                {
                    oView = CreateViewWithAllItems();
                }
                
                // An empty clone with the same fields is passed as the view to be filled for
                // reports; oView supplies the rows to match.
                IView oNewView = oView.CloneMe();
                oNewView.ViewItems.Clear();

                ViewReporting vViewReporting = new ViewReporting(m_oDataAccess, oNewView, m_eScheduleView, new Guid(MS_ID),
                    WC_ID, m_eCurrentStatusView, this.m_bShowAll, false, oView, m_oConfig.ViewTagUseColumnName, m_oConfig);
                ReportChooser Form2 = new ReportChooser(alReportList);
                // The reporting object prints or previews the reports the user picks.
                Form2.PrintReports += new ReportChooser.OnPrintReportsHandler(vViewReporting.AdvancedPrintReports);
                Form2.ViewReport += new ReportChooser.OnViewReportHandler(vViewReporting.AdvancedViewReport);
                Form2.ShowDialog(this);
                // The chooser is disposed once it closes.
                Form2.Dispose();
        }

		/// <summary>
		/// Returns a copy of m_oView holding clones of every row shown in the visible tab, in the
		/// tab's order.
		/// </summary>
		private ZALDETIA.View.IView CreateViewWithAllItems()
		{
			ZALDETIA.View.IView newView = this.m_oView.CloneMe();

			// Only the fields are kept; rows are added below.
			newView.ViewItems.Clear();
            
            //Get All Items from selected tab
            ArrayList selectedItems = new ArrayList();
            if (m_bShowAll)
            {
                selectedItems = allControl1.GetAllItems();
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        selectedItems = pendingControl1.GetAllItems();
                        break;
                    case AssemblyStatus.WIP:
                        selectedItems = wipControl1.GetAllItems();
                        break;
                    case AssemblyStatus.Complete:
                        selectedItems = completeControl1.GetAllItems();
                        break;
                    default:
                        break;
                }
            }

            IViewTag thisItemTag;
            ZALDETIA.View.IViewItem thisViewItem;
			for(int i=0;i<selectedItems.Count;i++)
			{
                thisItemTag = (IViewTag)selectedItems[i];

				for(int j=0;j<this.m_oView.ViewItems.Count;j++)
				{
					thisViewItem = this.m_oView.ViewItems[j];
					// Rows are matched to grid items by reference, so the child controls must hand
					// out the same tag objects m_oView holds.
					if(thisViewItem.Tag == thisItemTag)
					{
						// Clones keep later changes to the copy away from m_oView.
						newView.ViewItems.Add(thisViewItem.CloneMe());
						break;
					}
				}
			}

			return newView;
		}
        /// <summary>
        /// GetSelectedItems
        /// </summary>
        /// <returns></returns>
        private ArrayList GetSelectedItems()
        {
            // Returns the visible tab's selected tags; empty for a status outside the switch.
            ArrayList selectedItems = new ArrayList();
            if (m_bShowAll)
            {
                selectedItems = allControl1.GetSelectedItems();
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                        selectedItems = pendingControl1.GetSelectedItems();
                        break;
                    case AssemblyStatus.WIP:
                        selectedItems = wipControl1.GetSelectedItems();
                        break;
                    case AssemblyStatus.Complete:
                        selectedItems = completeControl1.GetSelectedItems();
                        break;
                    default:
                        break;
                }
            }

            return selectedItems;
        }

        /// <summary>
        /// CreateViewWithSelectedItems
        /// </summary>
        /// <returns></returns>
        private ZALDETIA.View.IView CreateViewWithSelectedItems()
        {
            // Same as CreateViewWithAllItems but limited to the selected rows, in selection order.
            ZALDETIA.View.IView newView = m_oView.CloneMe();

            newView.ViewItems.Clear();
            ArrayList selectedItems = new ArrayList();

            //Get Selected Items
            if (m_bShowAll)
            {
                selectedItems = allControl1.GetSelectedItems();
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case AssemblyStatus.Pending:
                	        selectedItems = pendingControl1.GetSelectedItems();
                        break;
                    case AssemblyStatus.WIP:
                        selectedItems = wipControl1.GetSelectedItems();
                        break;
                    case AssemblyStatus.Complete:
                        selectedItems = completeControl1.GetSelectedItems();
                        break;
                    default:
                        break;
                }
            }

            IViewTag thisItemTag;
            ZALDETIA.View.IViewItem thisViewItem;
            for (int i = 0; i < selectedItems.Count; i++)
            {
                thisItemTag = (IViewTag)selectedItems[i];

                for (int j = 0; j < this.m_oView.ViewItems.Count; j++)
                {
                    thisViewItem = (ZALDETIA.View.IViewItem)m_oView.ViewItems[j];
                    // Reference match on the tag object, as in CreateViewWithAllItems.
                    if (thisViewItem.Tag == thisItemTag)
                    {
                        newView.ViewItems.Add(thisViewItem.CloneMe());
                        break;
                    }
                }
            }

            return newView;
        }

        /// <summary>
        /// OnExportReportXml
        /// </summary>
        private void OnExportReportXml()
        {
            // Lets the user choose any of their views, fills it with the selected or all rows, and
            // writes it as report XML to a chosen file.
            ArrayList alV = this.m_oDataAccess.GetAllViews(this.m_clsAppObject.User.UserID.ToString());

            // The dialog starts with the current view selected.
            FormChangeView oFormChangeView = new FormChangeView(alV);
            oFormChangeView.Text = "Choose View";
            oFormChangeView.SelectedView = this.m_oView;
            oFormChangeView.ShowDialog(this);

            if (oFormChangeView.DialogResult == DialogResult.OK)
            {
                //Refresh UI
                this.Refresh();
                this.Cursor = Cursors.WaitCursor;

                ZALDETIA.View.IView selectedView = oFormChangeView.SelectedView;
                // Selected rows, or every row when none is selected.
                ZALDETIA.View.IView selectedView2 = this.CreateViewWithSelectedItems();
                if (selectedView2.ViewItems.Count == 0)
                {
                    selectedView2 = this.CreateViewWithAllItems();
                }
                // Fills the chosen view from the database for the current schedule and status.
                this.DoRefreshView(selectedView, m_eCurrentStatusView, selectedView2);

                // Keeps only the rows matching the selection.
                selectedView = BaseView.FilterViewWithSelectedItems(selectedView, selectedView2);

                // The current directory is saved and restored after the save dialog.
                string path = Directory.GetCurrentDirectory();

                //Save file, first allow the user to select an XML file
                SaveFileDialog oSaveFileDialog = new SaveFileDialog();
                oSaveFileDialog.DefaultExt = "xml";
                oSaveFileDialog.Filter = "XML Files(*.xml)|*.xml|All files (*.*)|*.*";
                oSaveFileDialog.Title = "Save File As";
                oSaveFileDialog.AddExtension = true;
                oSaveFileDialog.CreatePrompt = false;
                oSaveFileDialog.RestoreDirectory = true;

                //change the Cursor back
                this.Cursor = Cursors.Default;

                //show the dialog and allow the user to save the file
                DialogResult oDialogResult = oSaveFileDialog.ShowDialog(this);
                if (oDialogResult == DialogResult.OK)
                {
                    //Change the cursor back
                    this.Cursor = Cursors.WaitCursor;

                    //Save the information, if file hasn't been taken
                    Stream fileStream = null;
                    // OpenFile creates or overwrites the chosen file.
                    if ((fileStream = oSaveFileDialog.OpenFile()) != null)
                    {
                        StreamWriter oStreamWriter = new StreamWriter(fileStream);

                        // The false argument and the column-name setting are passed to
                        // GenerateReportXml as given.
                        oStreamWriter.Write(selectedView.GenerateReportXml(false, m_oConfig.ViewTagUseColumnName));

                        // Closing the writer also flushes its buffer to the file.
                        oStreamWriter.Close();
                        fileStream.Close();
                    }
                    this.Cursor = Cursors.Default;
                }
                oSaveFileDialog.Dispose();
                oSaveFileDialog = null;

                //Turn back the directory
                Directory.SetCurrentDirectory(path);
            }
        }

		/// <summary>
		/// Opens the modeling form for the chosen master schedule, or the empty Guid without one,
		/// with the selected rows or null.
		/// </summary>
		private void DisplayModel(AssemblyStatus status)
		{
			string scheduleID = Guid.Empty.ToString();
			if(m_oCurrentMasterSchedule != null)
			{
				scheduleID = this.m_oCurrentMasterSchedule.ScheduleID;
			}
			ArrayList alSelectedItems = null;
			// The All tab has no case, so no items are passed for it.
			switch(this.m_eCurrentStatusView)
			{
				case AssemblyStatus.Pending:
					alSelectedItems = pendingControl1.GetSelectedItems();
					break;
				case AssemblyStatus.WIP:
					alSelectedItems = wipControl1.GetSelectedItems();
					break;
				case AssemblyStatus.Complete:
					alSelectedItems = completeControl1.GetSelectedItems();
					break;
			}
			// An empty selection is passed as null.
			if(alSelectedItems != null && alSelectedItems.Count == 0)
			{
				alSelectedItems = null;
			}
            // Passes the date option and picker values; GetShiftID always returns an empty string.
            FormModeling Formmodeling = new FormModeling(this.m_oDataAccess, m_oConfig, scheduleID, status,
                this.rbAll.Checked, this.dtStartDate.Value, this.dtEndDate.Value,
                this.GetShiftID(), alSelectedItems);
            Formmodeling.ShowDialog(this);
		}

        private string GetShiftID()
        {
            string ShiftID = string.Empty;

            return ShiftID;
        }

        private float GetShiftTime()
        {
            float ShiftMinutes = 0;
            return ShiftMinutes;
        }

        /// <summary>
        /// Moves the selected items from the current master schedule to one the user picks,
        /// skipping items whose parent is already on the target.
        /// </summary>
        private void OnMoveItem(System.Collections.ArrayList items)
        {
            // Needs a current master schedule; the form lists every loaded schedule.
            FormListSchedules oForm = new FormListSchedules(m_alMasterSchedules, m_oCurrentMasterSchedule.ScheduleID);
            if (oForm.ShowDialog(this) == DialogResult.OK)
            {
                // 1 for assembly items, 2 for work order items; the last item's type decides the
                // message label.
                byte status = 0;
                ArrayList parentList = new ArrayList();
                foreach (IViewTag tag in items)
                {
                    bool parentExists = false;
                    string parentWOID = "";

                    // Reports whether the item's parent already exists on the target, returning
                    // the parent ID through parentWOID.
                    parentExists = m_oDataAccess.CheckAssemblyWorkOrderToMasterScheduleExists(tag, tag.SequenceID,
                        oForm.SelectedSchedule.ScheduleID, ref parentWOID);

                    if (tag is AssemblyViewTag ||
                        tag is AssemblyToScheduleViewTag ||
                        tag is AssemblyToWorkcenterViewTag)
                    {
                        status = 1;
                        if (!parentExists)
                        {
                            // Adds to the target, moves the related records, then removes from the
                            // current schedule, in that order.
                            m_oDataAccess.AddAssemblyToMasterSchedule(tag.SequenceID, oForm.SelectedSchedule.ScheduleID);
                            this.m_oDataAccess.UpdateAssemblyWorkOrderToMasterSchedule(tag, tag.SequenceID,
                                m_oCurrentMasterSchedule.ScheduleID, oForm.SelectedSchedule.ScheduleID);
                            m_oDataAccess.DeleteAssemblyToMasterSchedule(tag.SequenceID, m_oCurrentMasterSchedule.ScheduleID);
                        }
                    }
                    else if (tag is WorkOrderViewTag ||
                        tag is WorkOrderToScheduleViewTag ||
                        tag is WorkOrderToWorkcenterViewTag)
                    {
                        status = 2;
                        if (!parentExists)
                        {
                            this.m_oDataAccess.AddWorkOrderToMasterSchedule(tag.SequenceID, oForm.SelectedSchedule.ScheduleID);
                            this.m_oDataAccess.UpdateAssemblyWorkOrderToMasterSchedule(tag, tag.SequenceID,
                                m_oCurrentMasterSchedule.ScheduleID, oForm.SelectedSchedule.ScheduleID);
                            m_oDataAccess.DeleteWorkOrderToMasterSchedule(tag.SequenceID, m_oCurrentMasterSchedule.ScheduleID);
                        }
                    }
                    else
                    {
                        // An unsupported tag stops the move; items handled before it stay moved.
                        ZALDETIABox.Show("Tag of type " + tag.GetType().ToString() + " not supported.", "Error", MessageBoxButtons.OK);
                        return;
                    }
                    // Moved items leave the shown view; skipped items are reported instead.
                    if (parentExists == false)
                    {
                        this.RemoveViewItem(tag);
                    }
                    else if (parentWOID.Trim().Length != 0)
                    {
                        parentList.Add(parentWOID);
                    }
                }

                if (parentList.Count > 0)
                {
                    string parent = "";
                    if (status == 1)
                    {
                        parent = " Sequence Number # : ";
                    }
                    else
                    {
                        parent = " WorkOrder Number # : ";

                    }

                    for (int i = 0; i < parentList.Count; i++)
                    {
                        parent = parent + parentList[i].ToString() + ", ";
                    }

                    // Drops the leading space and the trailing ", ". " Sequence Number # : X, Y, "
                    // becomes "Sequence Number # : X, Y".
                    parent = parent.Substring(1, parent.Length - 3);
                    ZALDETIABox.Show(parent + " already exists in master schedule : " + oForm.SelectedSchedule.Name, "Warning", MessageBoxButtons.OK);

                }


                // Redraws from m_oView without a database reload.
                this.RefreshControl();
            }
        }

        private void OnRemoveItem(System.Collections.ArrayList items)
        {
            // Asks for confirmation; No leaves everything unchanged.
            if (MessageBox.Show(this, "Are you sure you want to remove these items?",
                "Delete", MessageBoxButtons.YesNo) == DialogResult.Yes)
            {
                foreach (IViewTag tag in items)
                {
                    if (tag is AssemblyViewTag ||
                        tag is AssemblyToScheduleViewTag ||
                        tag is AssemblyToWorkcenterViewTag)
                    {
                        // Removes the assembly from the current master schedule.
                        m_oDataAccess.DeleteAssemblyToMasterSchedule(tag.SequenceID, m_oCurrentMasterSchedule.ScheduleID);
                    }
                    else if (tag is WorkOrderViewTag ||
                        tag is WorkOrderToScheduleViewTag ||
                        tag is WorkOrderToWorkcenterViewTag)
                    {
                        m_oDataAccess.DeleteWorkOrderToMasterSchedule(tag.SequenceID, m_oCurrentMasterSchedule.ScheduleID);
                    }
                    else
                    {
                        ZALDETIABox.Show("Tag of type " + tag.GetType().ToString() + " not supported.", "Error", MessageBoxButtons.OK);
                        return;
                    }
                    // Also removes the row from the shown view.
                    RemoveViewItem(tag);
                }
                // Redraws without reloading.
                this.RefreshControl();
            }
        }

        private void OnAddItem(System.Collections.ArrayList items)
        {
            // Adds the selected items to another master schedule and keeps them on the current
            // one.
            FormListSchedules oForm = new FormListSchedules(m_alMasterSchedules, m_oCurrentMasterSchedule.ScheduleID);
            if (oForm.ShowDialog(this) == DialogResult.OK)
            {
                foreach (IViewTag tag in items)
                {
                    //Check if the parent already exist -- if the parent already exist
                    //set boolean value to true
                    string sParentWOID = string.Empty;
                    // Reports whether the parent is already on the target schedule.
                    bool bParentExists = m_oDataAccess.CheckAssemblyWorkOrderToMasterScheduleExists(tag, tag.SequenceID,
                        oForm.SelectedSchedule.ScheduleID, ref sParentWOID);

                    if (tag is AssemblyViewTag ||
                        tag is AssemblyToScheduleViewTag ||
                        tag is AssemblyToWorkcenterViewTag)
                    {
                        //if the parent doesn't exist in the assemblytomaster table do this
                        //then add in assemblytowo, else ignore it
                        if (!bParentExists)
                        {
                            // Adds the assembly to the target and copies its related records
                            // there.
                            m_oDataAccess.AddAssemblyToMasterSchedule(tag.SequenceID, oForm.SelectedSchedule.ScheduleID);
                            this.m_oDataAccess.UpdateAssemblyWorkOrderToMasterSchedule(tag, tag.SequenceID,
                                m_oCurrentMasterSchedule.ScheduleID, oForm.SelectedSchedule.ScheduleID);
                        }
                    }
                    else if (tag is WorkOrderViewTag ||
                        tag is WorkOrderToScheduleViewTag ||
                        tag is WorkOrderToWorkcenterViewTag)
                    {
                        //if the parent doesn't exist then add it to the parent schedule otherwise ignore
                        //it and put in the assemblysequence into the schedule
                        if (!bParentExists)
                        {
                            // Work orders are only added; no related records are copied.
                            m_oDataAccess.AddWorkOrderToMasterSchedule(tag.SequenceID, oForm.SelectedSchedule.ScheduleID);
                        }
                    }
                    else
                    {
                        ZALDETIABox.Show("Tag of type " + tag.GetType().ToString() + " not supported.", "Error", MessageBoxButtons.OK);
                        return;
                    }
                }
                // Redraws without reloading.
                this.RefreshControl();
            }
        }

        /// <summary>
        /// RemoveViewItem
        /// </summary>
        /// <param name="Tag"></param>
        private void RemoveViewItem(ZALDETIA.View.IViewTag Tag)
        {
            // Removes the first row of m_oView whose Tag equals the given tag.
            IViewItem viewItem;
            for (int i = 0; i < m_oView.ViewItems.Count; i++)
            {
                viewItem = (IViewItem)m_oView.ViewItems[i];
                if (viewItem.Tag.Equals(Tag))
                {
                    // Removing while iterating is fine here because the loop stops right after.
                    m_oView.ViewItems.Remove(viewItem);
                    break;
                }
            }
        }
		
        /// <summary>
        /// OnViewEditWorkOrder
        /// </summary>
        /// <param name="Tag"></param>
        private void OnViewEditWorkOrder(ZALDETIA.View.IViewTag Tag)
        {
            // Opens the work order editor for a row, finding its line item and work order from the
            // tag.
            string lineItemID = Guid.Empty.ToString();
            string workOrderID = Guid.Empty.ToString();
            // Assembly tags are mapped through the data layer to their line item and work order.
            if (Tag is AssemblyViewTag ||
                Tag is AssemblyToScheduleViewTag ||
                Tag is AssemblyToWorkcenterViewTag)
            {
                lineItemID = this.m_oDataAccess.GetLineItemIDForAssemblySequence(Tag.SequenceID);
                workOrderID = this.m_oDataAccess.GetWorkOrderIDForAssemblySequence(Tag.SequenceID);
            }
            else if (Tag is WorkOrderViewTag ||
                Tag is WorkOrderToScheduleViewTag ||
                Tag is WorkOrderToWorkcenterViewTag)
            {
                // A work order tag carries the line item as ID and the work order as SequenceID.
                lineItemID = Tag.ID;
                workOrderID = Tag.SequenceID;
            }
            else if (Tag == null)
            {
                // A null tag only shows a message; both IDs stay empty, so the editor does not
                // open.
                ZALDETIABox.Show("Tag is null.", "Error", MessageBoxButtons.OK);
            }
            else
            {
                ZALDETIABox.Show("Tag of type " + Tag.GetType().ToString() + " not supported.", "Error", MessageBoxButtons.OK);
                return;
            }

            // The editor opens when at least one ID was found.
            if (lineItemID != Guid.Empty.ToString() || workOrderID != Guid.Empty.ToString())
            {
                formWorkOrderEdit FormEdit = new formWorkOrderEdit(this.m_clsAppObject,
                    m_oDataAccess, this.m_oConfig, lineItemID, workOrderID);
                
                FormEdit.ShowDialog(this);
                return;
            }
            // Both IDs empty for a real tag means the work order could not be found.
            if (Tag != null)
            {
                ZALDETIABox.Show("Couldn't find work order: ID=" + Tag.ID.ToString() +
                    ",SeqID=" + Tag.SequenceID.ToString(), "Error", MessageBoxButtons.OK);
            }
        }

        private void btnFind_Click(object sender, System.EventArgs e)
        {
            // Same search as a tab click, with the current filters.
            this.DoSearch();
        }

        private void OnRefresh(object sender, System.EventArgs e)
        {
            // Child controls raise Refresh to reload the grid.
            this.DoSearch();
        }

        private void OnScanBarcode(object sender, System.EventArgs e)
        {
            
            // Opens the barcode status form modally; the grid is not reloaded afterwards.
            FormUpdateAssemblyStatusRevised oF =
                new ZALDETIA.SchedulerNET.BarCoding.FormUpdateAssemblyStatusRevised();
            oF.Initialize(this.m_oDataAccess, this.m_oConfig, this.m_clsAppObject);
            oF.Focus();
            oF.ShowDialog(this);

        }

        #endregion UIEvents

        #endregion iViewControl Events to handle

        private void cbxNull_Checked(object sender, System.EventArgs e)
        {
            // Checking disables the pickers and the "TO" label, matching the DateTime.MinValue
            // search.
            if (this.cbxNull.Checked)
            {
                this.dtStartDate.Enabled = false;
                this.dtEndDate.Enabled = false;
                this.label2.Enabled = false;
            }
            else
            {
                this.dtStartDate.Enabled = true;
                this.dtEndDate.Enabled = true;
                this.label2.Enabled = true;

            }
        }

        private void chkWorkOrderNumber_CheckedChanged(object sender, System.EventArgs e)
        {
            // The text box is enabled only while the check box is ticked.
            this.txbWorkOrderNumber.Enabled = this.chkWorkOrderNumber.Checked;
            // Takes effect at once, unlike the number, which is copied only by Search.
            this.m_bSearchWorkOrderNumber = this.chkWorkOrderNumber.Checked;
        }

        private void OnSearchFilter(object Object, ref byte Button)
        {
            // Forwards only when a subscriber exists; the subscriber's byte is passed back through
            // ref.
            if (this.SearchFilter != null)
            {
                this.SearchFilter(Object, ref Button);
            }

        }

        /// <summary>
        /// Writes CNC files through the CNC integration class: one call per work order ID, or a
        /// single call with the assembly sequence IDs when there is no work order list.
        /// </summary>
        private bool OutputCNCMachineFiles(ArrayList alSelectedWorkOrderID, string assemblySequenceID)
        {
            bool bSucceeded = true;
            //Get an instance of CNC Machining File
            ICreateMachineIntegrationFile oCNCIntegrationFile = CreateMachineIntegrationObject(
                "Scheduler.CNCIntegration", "ZALDETIA.SchedulerNET.CNCIntegration");
            // A null object means creation failed and was reported; the result stays true.
            if (oCNCIntegrationFile != null)
            {
                oCNCIntegrationFile.DataAccess = this.m_oDataAccess;
                oCNCIntegrationFile.ConfigXML = this.m_oConfig.GetLoadedXML("MachineIntegrationParams");
                // Stops at the first work order that fails.
                if (alSelectedWorkOrderID != null)
                {
                    for (int i = 0; i < alSelectedWorkOrderID.Count; i++)
                    {
                        bSucceeded &= oCNCIntegrationFile.CreateOutputFile(
                                      Convert.ToString(alSelectedWorkOrderID[i]),
                                      assemblySequenceID);

                        if (!bSucceeded) { break; }
                    }
                }
                else
                {
                    // Assembly releases pass an empty work order and the ";"-joined sequence IDs.
                    bSucceeded &= oCNCIntegrationFile.CreateOutputFile(string.Empty, assemblySequenceID);
                }
            }

            return bSucceeded;
        }

        private bool IsRelatedToCNCIntegration(ArrayList alSelectedMachines)
        {
            // True if any chosen machine uses the CNC integration class.
            bool bExist = false;

            for (int i = 0; i < alSelectedMachines.Count; i++)
            {
                Machine oM = (Machine)alSelectedMachines[i];

                // The class name is compared case-insensitively.
                if (oM.Class.ToLower().Equals("ZALDETIA.SchedulerNET.CNCIntegration".ToLower()))
                {
                    bExist = true;
                }
            }

            return bExist;
        }

        private bool ValidationForCNCIntegration(ArrayList viewTagItems, out ArrayList alSelectedWorkOrderID, out string selectedAssemblySequenceIDs)
        {
            // Splits the items into work order IDs or a ";"-joined assembly sequence list
            // depending on the first item's tag type; both out values start empty.
            bool bSucceeded = true;

            alSelectedWorkOrderID = null;
            selectedAssemblySequenceIDs = string.Empty;

            // The first item decides the mode, so the list must not be empty.
            IViewTag thisTag = (IViewTag)viewTagItems[0];
            
            if (thisTag is WorkOrderViewTag ||
                thisTag is WorkOrderToScheduleViewTag ||
                thisTag is WorkOrderToWorkcenterViewTag)
            {
                // The list is created only for work order items; assembly items leave it null.
                if (viewTagItems.Count > 0)
                {
                    alSelectedWorkOrderID = new ArrayList();
                }
                for (int i = 0; i < viewTagItems.Count; i++)
                {
                    thisTag = (IViewTag)viewTagItems[i];
                    alSelectedWorkOrderID.Add(thisTag.SequenceID);
                }
            }
            else if (thisTag is AssemblyViewTag ||
                thisTag is AssemblyToScheduleViewTag ||
                thisTag is AssemblyToWorkcenterViewTag)
            {
                // Joins sequence IDs with ";", so A, B and C give "A;B;C".
                for (int i = 0; i < viewTagItems.Count; i++)
                {
                    thisTag = (IViewTag)viewTagItems[i];
                    if (i == 0)
                    {
                        selectedAssemblySequenceIDs = thisTag.SequenceID.ToString();
                    }
                    else
                    {
                        selectedAssemblySequenceIDs = selectedAssemblySequenceIDs
                                                        + ";"
                                                        + thisTag.SequenceID.ToString();
                    }
                }
            }
            else
            {
                // Other tag types are reported and both outputs stay empty.
                ZALDETIABox.Show("CNC Integration only use WorkOrder or Assembly Level Schedule ",
                                    "Information");

                bSucceeded = false;
            }
            return bSucceeded;
        }

        /// <summary>
        /// Gets/Sets TabPreferences for this control
        /// </summary>
        public TabPreference TabPreference
        {
            // The getter rebuilds the preference from the current control values each time.
            get
            {
                this.GetTabPreferences();
                return this.m_TabPreference;
            }
            // Setting applies the stored values to the date controls.
            set
            {
                m_TabPreference = value;
                this.SetTabPreferences();
            }
        }

        /// <summary>
        /// sets the tab preferences for this control
        /// </summary>
        private void SetTabPreferences()
        {
            // Applies the stored date type index, start and end dates, and the "ALL" option; a
            // value that fails to parse stops the rest and is ignored.
            try
            {
                if (this.m_TabPreference != null)
                {
                    if (this.m_TabPreference.String.Trim().Length > 0)
                    {
                        // String holds the date type index; an index outside the combo's range
                        // throws and ends the method.
                        this.comboxBoxTypeDate.SelectedIndex = Convert.ToInt32(this.m_TabPreference.String);
                    }
                    if (this.m_TabPreference.String1.Trim().Length > 0)
                    {
                        // String1 and String2 are parsed as dates in the current culture.
                        this.dtStartDate.Value = Convert.ToDateTime(this.m_TabPreference.String1);
                    }
                    if (this.m_TabPreference.String2.Trim().Length > 0)
                    {
                        this.dtEndDate.Value = Convert.ToDateTime(this.m_TabPreference.String2);
                    }
                    if (this.m_TabPreference.String3.Trim().Length > 0)
                    {
                        // String3 holds the "ALL" option; false selects the dated option instead.
                        this.rbAll.Checked = Convert.ToBoolean(this.m_TabPreference.String3);
                        if (!this.rbAll.Checked)
                        {
                            this.rbFrom.Checked = true;
                        }
                    }
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Get Class information into TabPreferences
        /// </summary>
        private void GetTabPreferences()
        {
            try
            {
                // Always a new object, so stale values are not kept.
                this.m_TabPreference = new TabPreference();
                this.m_TabPreference.CurrentTab = CurrentTab.Schedule;
                if (this.comboxBoxTypeDate.SelectedItem != null)
                {
                    // The date type is stored as its index in the combo, not as the enum value.
                    this.m_TabPreference.String = this.comboxBoxTypeDate.SelectedIndex.ToString();
                }
                // Short date strings use the current culture, the same culture SetTabPreferences
                // parses with.
                this.m_TabPreference.String1 = this.dtStartDate.Value.ToShortDateString();
                this.m_TabPreference.String2 = this.dtEndDate.Value.ToShortDateString();
                // Stored as "True" or "False" for Convert.ToBoolean.
                this.m_TabPreference.String3 = this.rbAll.Checked.ToString();
            }
            catch
            {
            }
        }
    }
}
