/*
 * A WinForms user control for releasing a schedule's assembly sequences to WIP. It lists the
 * sequences at the top and hosts four child release lists on tabs: paperwork, machines, labels and
 * cut lists. InitializeComponentForRelease must run first. It loads the child lists, subscribes to
 * their check and view/print events, and fills the assembly list that report generation later
 * reads. When the user ticks a row, the ItemCheck handlers call CheckAuto, which uses the link
 * groups in CheckAllListView to tick related rows on every tab. View and print requests go through
 * ViewReportingLogic, which calls back into GetPathFile to write each report's XML data file.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections;
using ZALDETIA.View;
using TormeVex;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
	/// <summary>
	/// Hosts the assembly list and the four child release controls, and coordinates check
	/// propagation and report output between them.
	/// </summary>
	public class ReleaseToWIPControl:System.Windows.Forms.UserControl
	{
		#region Class Member Declarations
		/// <summary>
		/// Data access used for view lookups, filter IDs and report data queries in GetPathFile,
		/// and handed to ViewReportingLogic.
		/// </summary>
		private BaseDataAccess m_oDataAccess;
		/// <summary>
		/// The single schedule whose items are queried when a report data file is built.
		/// </summary>
		private int m_sScheduleID;
		private SchedulerConfiguration m_Config;
        /// <summary>
        /// Re-entrancy guard that is true only while CheckAuto runs. The ItemCheck handlers ignore
        /// any event raised while it is set, so rows ticked by the link rules do not start a new
        /// propagation round.
        /// </summary>
        private bool mSkipCheck = false;
        /// <summary>
        /// Link rules grouped by row type. After InitializeComponentForRelease this is never null;
        /// a null argument leaves it as an empty list, which turns link propagation off.
        /// </summary>
        private System.Collections.Generic.List<LinkToReportListGroup> mLinkToReportListGroupList;
        
		/// <summary>
		/// These four lists are held only during InitializeComponentForRelease and are set back to
		/// null at its end. Later code reads the checked items from the child controls instead.
		/// </summary>
		private System.Collections.ArrayList m_alPaperworks;
		/// <summary>
		/// The assembly sequences shown in listViewAssembly. GetPathFile reads their IDs, so it
		/// needs PopulateListViewAssemblyAssmLevel to have run first.
		/// </summary>
		private AssemblySequencesList m_alAssembly;
		private ArrayList m_alLabels;
		private System.Collections.Generic.List<MachineSchedule> m_alMachines;
        private System.Collections.ArrayList m_alCutLists;
		/// <summary>
		/// Chooses which default view GetPathFile builds when a report's stored view is not found.
		/// </summary>
		private ViewTypes m_eViewType;
		#endregion

		#region Control Declarations
        private System.Windows.Forms.Panel panelTop;
        private System.Windows.Forms.Panel panelBottom;
        private System.Windows.Forms.CheckBox cbxReleaseMedia;
		private System.Windows.Forms.ListView listViewAssembly;
		private System.Windows.Forms.ColumnHeader AssemblySeqNo;
		private System.Windows.Forms.ColumnHeader Status;
		private System.Windows.Forms.ColumnHeader WONo;
		private System.Windows.Forms.Panel panelMiddle;
		#endregion
		
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.TabControl tabRelease;
		private System.Windows.Forms.TabPage tpPaperwork;
		private PaperworkRelease paperworkRelease1;
		private TabPage tpMachine;
		private MachineRelease machineRelease1;
		private TabPage tpLabel;
		private LabelRelease labelRelease1;
		private System.Windows.Forms.TabPage tpCutList;
		private CutListRelease cutlistRelease1;
		private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject;

		/// <summary>
		/// Builds only the designer layout. The child lists stay empty and no events are wired
		/// until InitializeComponentForRelease is called.
		/// </summary>
		public ReleaseToWIPControl()
		{
			InitializeComponent();
		}

		/// <summary>
		/// Removes the child event handlers that InitializeComponentForRelease added, then disposes
		/// the designer components. In C#, removing a delegate that was never added does nothing,
		/// so this also works if the control was never initialized.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
                if (paperworkRelease1 != null)
                {
                    paperworkRelease1.ItemCheck -= new ItemCheckEventHandler(paperworkRelease1_ItemCheck);
                    paperworkRelease1.ViewPaperwork -= new EventHandler(paperworkRelease1_ViewPaperwork);
                    paperworkRelease1.PrintPaperwork -= new EventHandler(paperworkRelease1_PrintPaperwork);
                }
                if (machineRelease1 != null)
                {
                    machineRelease1.ItemCheck -= new ItemCheckEventHandler(machineRelease1_ItemCheck);
                }

                if (labelRelease1 != null)
                {
                    labelRelease1.ItemCheck -= new ItemCheckEventHandler(labelRelease1_ItemCheck);
                    labelRelease1.ViewPaperwork -= new EventHandler(labelRelease1_ViewPaperwork);
                    labelRelease1.PrintPaperwork -= new EventHandler(labelRelease1_PrintPaperwork);
                }
                if (cutlistRelease1!=null)
                {
                    cutlistRelease1.ItemCheck -= new ItemCheckEventHandler(cutlistRelease1_ItemCheck);
                    cutlistRelease1.ViewPaperwork -= new EventHandler(cutlistRelease1_ViewPaperwork);
                    cutlistRelease1.PrintPaperwork -= new EventHandler(cutlistRelease1_PrintPaperwork);
                }
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

        /// <summary>
        /// Must be called once before the control is used. It stores the shared context, loads each
        /// child list, wires the child events and fills the assembly list. The child controls are
        /// initialized before the handlers are attached, so any ItemCheck raised while a list is
        /// being filled does not reach CheckAuto.
        /// </summary>
        public void InitializeComponentForRelease(
            BaseDataAccess oDataAccess,
            ViewTypes viewType, 
            int ScheduleID, 
            AssemblySequencesList itemcollections,
            ArrayList alPaperworks,
            System.Collections.Generic.List<MachineSchedule> alMachines,
            ArrayList alLabels, 
            ArrayList alCutLists,
            SchedulerConfiguration oConfig, 
            System.Collections.Generic.List<LinkToReportListGroup> oLinkToReportListGroupList, 
            ZALDETIA.ApplicationObject.clsApplicationObject clsAppObject
            )
        {
            m_eViewType = viewType;
            m_oDataAccess = oDataAccess;
            m_sScheduleID = ScheduleID;
            // Starts from an empty list so that CheckAuto and CheckOnLinkToReportListGroupList
            // never have to deal with a null link set when the caller passes none.
            mLinkToReportListGroupList = new System.Collections.Generic.List<LinkToReportListGroup>();
            if (oLinkToReportListGroupList != null)
            {
                mLinkToReportListGroupList = oLinkToReportListGroupList;
            }
            m_Config = oConfig;
            m_clsAppObject = clsAppObject;

            m_alPaperworks = alPaperworks;
            m_alMachines = alMachines;
            m_alLabels = alLabels;
            m_alCutLists = alCutLists;


            paperworkRelease1.Initialize(m_alPaperworks);
            paperworkRelease1.ItemCheck += new ItemCheckEventHandler(paperworkRelease1_ItemCheck);
            paperworkRelease1.ViewPaperwork += new EventHandler(paperworkRelease1_ViewPaperwork);
            paperworkRelease1.PrintPaperwork += new EventHandler(paperworkRelease1_PrintPaperwork);

            machineRelease1.Initialize(m_alMachines);
            machineRelease1.ItemCheck += new ItemCheckEventHandler(machineRelease1_ItemCheck);

            labelRelease1.Initialize(m_alLabels);
            labelRelease1.ItemCheck += new ItemCheckEventHandler(labelRelease1_ItemCheck);
            labelRelease1.ViewPaperwork += new EventHandler(labelRelease1_ViewPaperwork);
            labelRelease1.PrintPaperwork += new EventHandler(labelRelease1_PrintPaperwork);

            cutlistRelease1.Initialize(m_alCutLists);
            cutlistRelease1.ItemCheck += new ItemCheckEventHandler(cutlistRelease1_ItemCheck);
            cutlistRelease1.ViewPaperwork += new EventHandler(cutlistRelease1_ViewPaperwork);
            cutlistRelease1.PrintPaperwork += new EventHandler(cutlistRelease1_PrintPaperwork);

            // Also stores itemcollections in m_alAssembly, which GetPathFile depends on.
            PopulateListViewAssemblyAssmLevel(itemcollections); 

            // From here on the loaded items are reachable only through the child controls.
            m_alPaperworks = null;
            m_alMachines = null;
            m_alLabels = null;
            m_alCutLists = null;
        }

        /// <summary>
        /// Applies the link rules after one item of the given type changes. Items of the same type
        /// whose link runs from ItemID take the new state; items of the other three types whose
        /// link runs to ItemID take the new state as well.
        /// </summary>
        private void CheckAllListView(int ItemID, ScheduleLinkType oScheduleLinkType, bool Checked)
        {
            // Same-type pass: the changed item is the link's FromItemID. For example, if the
            // Machine group holds a link From 5 To 7 and machine 5 is ticked, the machine row with
            // MachineID 7 is ticked too.
            if (oScheduleLinkType == ScheduleLinkType.Paperwork)
            {
                // The child's SkipAction flag suppresses only this same-type pass. The cross-type
                // passes below ignore it.
                if (paperworkRelease1.SkipAction == false)
                {
                    for (int i = 0; i < paperworkRelease1.ListDetail.Items.Count; i++)
                    {
                        ListViewItem lvItem = paperworkRelease1.ListDetail.Items[i];
                        IActiveReport oIActiveReport = (IActiveReport)lvItem.Tag;
                        // Skips the row that was changed itself, which CheckAuto has already set.
                        if (ItemID != Convert.ToInt32(oIActiveReport.ID))
                        {
                            if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Paperwork,
                                ItemID,
                                Convert.ToInt32(oIActiveReport.ID)))
                            {
                                lvItem.Checked = Checked;
                            }
                        }
                    }
                }
            }
            if (oScheduleLinkType == ScheduleLinkType.Machine)
            {
                if (machineRelease1.SkipAction == false)
                {
                    for (int i = 0; i < machineRelease1.ListDetail.Items.Count; i++)
                    {
                        ListViewItem lvItem = machineRelease1.ListDetail.Items[i];
                        MachineSchedule oMachineSchedule = (MachineSchedule)lvItem.Tag;
                        if (ItemID != oMachineSchedule.MachineID)
                        {
                            if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Machine,
                                ItemID,
                                oMachineSchedule.MachineID))
                            {
                                lvItem.Checked = Checked;
                            }
                        }
                    }
                }
            }
            if (oScheduleLinkType == ScheduleLinkType.Label)
            {
                if (labelRelease1.SkipAction == false)
                {
                    for (int i = 0; i < labelRelease1.ListDetail.Items.Count; i++)
                    {
                        ListViewItem lvItem = labelRelease1.ListDetail.Items[i];
                        IActiveReport oIActiveReport = (IActiveReport)lvItem.Tag;
                        if (ItemID != Convert.ToInt32(oIActiveReport.ID))
                        {
                            if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Label,
                                ItemID,
                                Convert.ToInt32(oIActiveReport.ID)))
                            {
                                lvItem.Checked = Checked;
                            }
                        }
                    }
                }
            }
            if (oScheduleLinkType == ScheduleLinkType.CutList)
            {
                if (cutlistRelease1.SkipAction == false)
                {
                    for (int i = 0; i < cutlistRelease1.ListDetail.Items.Count; i++)
                    {
                        ListViewItem lvItem = cutlistRelease1.ListDetail.Items[i];
                        IActiveReport oIActiveReport = (IActiveReport)lvItem.Tag;
                        if (ItemID != Convert.ToInt32(oIActiveReport.ID))
                        {
                            if (CheckOnLinkToReportListGroupList(ScheduleLinkType.CutList,
                                ItemID,
                                Convert.ToInt32(oIActiveReport.ID)))
                            {
                                lvItem.Checked = Checked;
                            }
                        }
                    }
                }
            }
            // Cross-type passes: each row is checked against its own type's group, with the row's
            // ID as FromItemID and the changed item's ID as ToItemID. For example, if the
            // Paperwork group holds From 12 To 5 and machine 5 is ticked, paperwork row 12 is
            // ticked. Links are followed one step only, so row 12's own links are not applied in
            // turn.
            if (oScheduleLinkType == ScheduleLinkType.Machine ||
                oScheduleLinkType == ScheduleLinkType.Label ||
                oScheduleLinkType == ScheduleLinkType.CutList)
            {
                for (int i = 0; i < paperworkRelease1.ListDetail.Items.Count; i++)
                {
                    ListViewItem lvItem = paperworkRelease1.ListDetail.Items[i];
                    IActiveReport oIActiveReport = (IActiveReport)lvItem.Tag;
                    if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Paperwork,
                                                Convert.ToInt32(oIActiveReport.ID),
                                                ItemID))
                    {
                        // This copies Checked, so the linked row takes the state the user chose.
                        lvItem.Checked = Checked;
                    }
                }
            }
            // Machine rows are matched by MachineID; the other three tabs are matched by their
            // report ID converted to an int.
            if (oScheduleLinkType == ScheduleLinkType.Paperwork ||
                oScheduleLinkType == ScheduleLinkType.Label ||
                oScheduleLinkType == ScheduleLinkType.CutList)
            {
                for (int i = 0; i < machineRelease1.ListDetail.Items.Count; i++)
                {
                    ListViewItem lvItem = machineRelease1.ListDetail.Items[i];
                    MachineSchedule oMachineSchedule = (MachineSchedule)lvItem.Tag;
                    if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Machine,
                                                oMachineSchedule.MachineID,
                                                ItemID))
                    {
                        lvItem.Checked = Checked;
                    }
                }
            }
            if (oScheduleLinkType == ScheduleLinkType.Machine ||
                oScheduleLinkType == ScheduleLinkType.Paperwork ||
                oScheduleLinkType == ScheduleLinkType.CutList)
            {
                for (int i = 0; i < labelRelease1.ListDetail.Items.Count; i++)
                {
                    ListViewItem lvItem = labelRelease1.ListDetail.Items[i];
                    IActiveReport oIActiveReport = (IActiveReport)lvItem.Tag;
                    if (CheckOnLinkToReportListGroupList(ScheduleLinkType.Label,
                                                Convert.ToInt32(oIActiveReport.ID),
                                                ItemID))
                    {
                        lvItem.Checked = Checked;
                    }
                }
            }
            if (oScheduleLinkType == ScheduleLinkType.Machine ||
                oScheduleLinkType == ScheduleLinkType.Label ||
                oScheduleLinkType == ScheduleLinkType.Paperwork)
            {
                for (int i = 0; i < cutlistRelease1.ListDetail.Items.Count; i++)
                {
                    ListViewItem lvItem = cutlistRelease1.ListDetail.Items[i];
                    IActiveReport oIActiveReport = (IActiveReport)lvItem.Tag;
                    if (CheckOnLinkToReportListGroupList(ScheduleLinkType.CutList,
                                                Convert.ToInt32(oIActiveReport.ID),
                                                ItemID))
                    {
                        lvItem.Checked = Checked;
                    }
                }
            }
        }

        /// <summary>
        /// Entry point for a user's tick on any tab. Index is the row position within that tab's
        /// list. The method sets the row, finds its ID and applies the link rules, with mSkipCheck
        /// held true for the whole run. With no link groups it does nothing, and the user's own
        /// check change simply goes through.
        /// </summary>
        private void CheckAuto(
            bool Checked,
            int Index, 
            ScheduleLinkType oScheduleLinkType)
        {
            mSkipCheck = true;
            // Stays 0 if Index matches no row, and CheckAllListView is then still called with ID
            // 0.
            int ItemID = 0;
            if (mLinkToReportListGroupList != null)
            {
                if (mLinkToReportListGroupList.Count > 0)
                {
                        // Each block walks to position Index only to read the row's ID from its
                        // Tag. Machine rows carry a MachineSchedule; the other tabs carry an
                        // IActiveReport.
                        if (oScheduleLinkType == ScheduleLinkType.Machine)
                        {
                            for (int i = 0; i < machineRelease1.ListDetail.Items.Count; i++)
                            {
                                ListViewItem lvItem = machineRelease1.ListDetail.Items[i];
                                MachineSchedule oMachineSchedule = (MachineSchedule)lvItem.Tag;
                                if (Index == i)
                                {
                                    ItemID = oMachineSchedule.MachineID;
                                    lvItem.Checked = Checked;
                                    break;
                                }
                            }
                        }
                        if (oScheduleLinkType == ScheduleLinkType.Paperwork)
                        {
                            for (int i = 0; i < paperworkRelease1.ListDetail.Items.Count; i++)
                            {
                                ListViewItem lvItem = paperworkRelease1.ListDetail.Items[i];
                                IActiveReport iActiveReport = (IActiveReport)lvItem.Tag;
                                if (Index == i)
                                {
                                    ItemID = Convert.ToInt32(iActiveReport.ID);
                                    lvItem.Checked = Checked;
                                    break;
                                }
                            }
                        }
                        if (oScheduleLinkType == ScheduleLinkType.CutList)
                        {
                            for (int i = 0; i < cutlistRelease1.ListDetail.Items.Count; i++)
                            {
                                ListViewItem lvItem = cutlistRelease1.ListDetail.Items[i];
                                IActiveReport iActiveReport = (IActiveReport)lvItem.Tag;
                                if (Index == i)
                                {
                                    ItemID = Convert.ToInt32(iActiveReport.ID);
                                    lvItem.Checked = Checked;
                                    break;
                                }
                            }
                        }
                        if (oScheduleLinkType == ScheduleLinkType.Label)
                        {
                            for (int i = 0; i < labelRelease1.ListDetail.Items.Count; i++)
                            {
                                ListViewItem lvItem = labelRelease1.ListDetail.Items[i];
                                IActiveReport iActiveReport = (IActiveReport)lvItem.Tag;
                                if (Index == i)
                                {
                                    ItemID = Convert.ToInt32(iActiveReport.ID);
                                    lvItem.Checked = Checked;
                                    break;
                                }
                            }
                        }
                        CheckAllListView(ItemID, oScheduleLinkType, Checked);
                }
            }
            // Cleared here and not in a finally block, so an exception above would leave later
            // ItemCheck events ignored.
            mSkipCheck = false;
        }

        /// <summary>
        /// Reports whether any group of the given type contains a link with exactly this From/To
        /// pair. Direction matters: From 3 To 8 does not match a query for From 8 To 3. Every group
        /// of the matching type is searched, and the search stops at the first hit. A null or empty
        /// link list returns false.
        /// </summary>
        private bool CheckOnLinkToReportListGroupList(
            ScheduleLinkType oScheduleLinkType, int FromItemID, int ToItemID)
        {
            bool isFound = false;
            if (mLinkToReportListGroupList != null)
            {
                if (mLinkToReportListGroupList.Count > 0)
                {
                    foreach (LinkToReportListGroup oLinkToReportListGroup in mLinkToReportListGroupList)
                    {
                        if (oLinkToReportListGroup.ScheduleLinkType == oScheduleLinkType)
                        {
                            foreach (LinkToReport oLinkToReport in oLinkToReportListGroup.LinkToReportList)
                            {
                                if (oLinkToReport.FromItemID == FromItemID)
                                {
                                    if (oLinkToReport.ToItemID == ToItemID)
                                    {
                                        isFound = true;
                                        break;
                                    }
                                }
                            }
                        }
                        // The inner break only leaves the link loop, so this second check ends the
                        // group loop as well.
                        if (isFound)
                            break;
                    }
                }
            }

            return isFound;
        }

        /// <summary>
        /// ItemCheck arrives with the new state before the row changes. Any state other than
        /// Checked, including Indeterminate, is passed on as unchecked.
        /// </summary>
        private void paperworkRelease1_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (mSkipCheck == false)
            {
                if (e.NewValue == CheckState.Checked)
                {
                    CheckAuto(true, e.Index, ScheduleLinkType.Paperwork);
                }
                else
                {
                    CheckAuto(false, e.Index, ScheduleLinkType.Paperwork);
                }
            }
        }

        /// <summary>
        /// View and print buttons on a child tab act only on that tab's checked reports.
        /// </summary>
        private void paperworkRelease1_ViewPaperwork(object sender, EventArgs e)
        {
            ArrayList alReports = paperworkRelease1.GetCheckedPaperwork();
            ViewReports(alReports);
        }
        private void paperworkRelease1_PrintPaperwork(object sender, EventArgs e)
        {
            ArrayList alReports = paperworkRelease1.GetCheckedPaperwork();
            PrintReports(alReports);
        }
        private void cutlistRelease1_ViewPaperwork(object sender, EventArgs e)
        {
            ArrayList alReports = cutlistRelease1.GetCheckedCutLists();
            ViewReports(alReports);
        }
        private void cutlistRelease1_PrintPaperwork(object sender, EventArgs e)
        {
            ArrayList alReports = cutlistRelease1.GetCheckedCutLists();
            PrintReports(alReports);
        }
        private void labelRelease1_ViewPaperwork(object sender, EventArgs e)
        {
            ArrayList alReports = labelRelease1.GetCheckedLabels();
            ViewReports(alReports);
        }
        private void labelRelease1_PrintPaperwork(object sender, EventArgs e)
        {
            ArrayList alReports = labelRelease1.GetCheckedLabels();
            PrintReports(alReports);
        }

        /// <summary>
        /// Prints all given reports through one ViewReportingLogic instance, which asks GetPathFile
        /// for each data file. Afterwards it deletes the generated files and clears each report's
        /// DataSourceFileName. The report objects stay in the child lists, so clearing the name
        /// stops a later view or print from pointing at a file that no longer exists.
        /// </summary>
        private void PrintReports(System.Collections.ArrayList alReports)
        {
            this.Cursor = Cursors.WaitCursor;

            ViewReportingLogic oViewReportingLogic = null;
            oViewReportingLogic = new ViewReportingLogic(m_oDataAccess, m_Config, m_clsAppObject);
            oViewReportingLogic.ViewReportingLogicGetPathFile +=
                new OnViewReportingLogicGetPathFile(GetPathFile);
            oViewReportingLogic.PrintReportsWithoutCreatingData(alReports);

            oViewReportingLogic.DeleteDataSourceFiles();
            foreach (IActiveReport oIActiveReport in alReports)
            {
                oIActiveReport.DataSourceFileName = "";
            }

            this.Cursor = Cursors.Default;
        }


        /// <summary>
        /// Unlike PrintReports, this views the reports one at a time and deletes the data files
        /// after each report. Each report therefore gets a fresh file on its next use. An empty
        /// list only toggles the cursor.
        /// </summary>
        private void ViewReports(ArrayList alReports)
        {
            this.Cursor = Cursors.WaitCursor;
            ViewReportingLogic oViewReportingLogic = null;
            oViewReportingLogic = new ViewReportingLogic(m_oDataAccess, m_Config, m_clsAppObject);
            oViewReportingLogic.ViewReportingLogicGetPathFile +=
                new OnViewReportingLogicGetPathFile(GetPathFile);
            foreach (IActiveReport oIActiveReport in alReports)
            {
                oViewReportingLogic.ViewReportWithoutCreatingData(oIActiveReport);
                oViewReportingLogic.DeleteDataSourceFiles();
                oIActiveReport.DataSourceFileName = "";
            }
            oViewReportingLogic = null;
            this.Cursor = Cursors.Default;
        }

		#region Assembly Level
		/// <summary>
		/// Callback for ViewReportingLogic. It builds the report's data by running its view over
		/// this schedule's assembly sequences and writes the result as XML to a file named with a
		/// new GUID in the folder of this control's assembly, then returns the file path. The path
		/// is empty when the view yields no items, when generating the XML runs out of memory, or
		/// when any exception occurs; in the last case the error dialog is shown first.
		/// </summary>
		private string GetPathFile(int Type, IActiveReport oIActiveReport) 
		{
			int viewFilterID = 0;
            string strPathFile = "";
			ZALDETIA.View.IView oIView = null;
			try
			{
				// A report whose stored view is not found falls back to the default assembly or
				// work-order view, chosen by m_eViewType.
				oIView = m_oDataAccess.GetViewByID(oIActiveReport.ViewID);
				if(oIView == null)
				{
					if (m_eViewType == ViewTypes.Assembly)
						oIView = AssemblyView.GenerateDefaultView();
					else
						oIView = WorkOrderView.GenerateDefaultView();
				}

                String strFullPath = typeof(ReleaseToWIPControl).Assembly.Location;
				strPathFile = strFullPath.Substring(0, strFullPath.LastIndexOf("\\")) + "\\" + Guid.NewGuid().ToString() + ".xml";
                System.Collections.Generic.List<int> alAssemblySequenceID = new System.Collections.Generic.List<int>();
                AssemblySequenceArray ArrayClass;
				// Every assembly sequence loaded into this control is included, not only selected
				// rows of listViewAssembly.
				for(int i = 0;i < m_alAssembly.Count;i++)
				{
                    ArrayClass = m_alAssembly[i];
                    alAssemblySequenceID.Add(ArrayClass.AssemblySequenceID);
				}

                // Registers the sequence IDs under a filter ID used by the queries below. The
                // finally block purges that ID on every path once it is above 0.
                viewFilterID = m_oDataAccess.PopulateViewFilterIDs(alAssemblySequenceID);

                System.Collections.Generic.List<int> alScheduleID = new System.Collections.Generic.List<int>();
                alScheduleID.Add(m_sScheduleID);

				// Type is compared with the cut-list report type to pick the cut-list query; every
				// other type uses the general assembly-sequence query.
				if(Type == Convert.ToInt32(SchedulerActiveReportTypes.CutList))
					m_oDataAccess.GetAssemblySequenceCutListViewItemsWithPaging(oIView, alScheduleID, alAssemblySequenceID, "", viewFilterID);
				else
					m_oDataAccess.GetAssemblySequenceViewItemsWithPaging(oIView, alScheduleID, alAssemblySequenceID, "", viewFilterID);

				string strXMLString = "";
				// With no view items the XML stays empty, so no file is written and an empty path
				// is returned.
				if (oIView.ViewItems.Count > 0)
				{
					try
					{
						using (new ZALDETIA.View.ViewPerformanceTimer("GetPathFile", "Finished generating report XML", oIView))
						{
							strXMLString = oIView.GenerateReportXml(null, m_Config.ViewTagUseColumnName);
						}
					}
					catch (OutOfMemoryException)
					{
						MessageBox.Show(this, "You have run out of sufficient memory to view this report. Try making the report smaller or free up some resources on the computer and try again.",
														"Release to WIP", MessageBoxButtons.OK, MessageBoxIcon.Error);
						strXMLString = "";
					}
				}

                // Only SchedulerActiveReport instances that ask for data-source-only output, and
                // only when an application object is present, get the extra data-source
                // information added to the XML.
                SchedulerActiveReport oSchedulerActiveReport = oIActiveReport as SchedulerActiveReport;
                if (oSchedulerActiveReport != null)
                {
                    if (oSchedulerActiveReport.GenerateDataSourceOnly && m_clsAppObject != null)
                    {
                        ReportingHelper.AddDataSourceInfo(ref strXMLString, oSchedulerActiveReport, m_clsAppObject.User, m_oDataAccess);
                    }
                }
				if(System.IO.File.Exists(strPathFile))
					System.IO.File.Delete(strPathFile);
				if(strXMLString.Length > 0)
				{
					System.IO.StreamWriter sw = System.IO.File.CreateText(strPathFile);
					sw.Write(strXMLString);
					sw.Flush();
					sw.Close();
				}
				else
					strPathFile = "";
			}
			catch(Exception oException)
			{
				// Every failure is shown to the user here instead of being thrown, so the caller
				// only ever sees an empty path.
				ZALDETIA.Errorhandler.ErrorHandler ehHandler = new ZALDETIA.Errorhandler.ErrorHandler(oException);
				ehHandler.ShowDialog();
				ehHandler.Dispose();
				strPathFile = "";
			}
			finally
			{
				if(viewFilterID > 0)
					m_oDataAccess.PurgeViewFilterIDs(viewFilterID);
			}
			return strPathFile;
		}
		#endregion
	
		/// <summary>
		/// Combines the checked paperwork, cut lists and labels in that order. Machine rows have no
		/// report and are left out.
		/// </summary>
		public void ViewAllCheckedReports()
		{
			ArrayList alCheckedReports = paperworkRelease1.GetCheckedPaperwork();
			alCheckedReports.AddRange(cutlistRelease1.GetCheckedCutLists());
			alCheckedReports.AddRange(labelRelease1.GetCheckedLabels());
			ViewReports(alCheckedReports);
		}

		public void PrintAllCheckedReports()
		{
			ArrayList alCheckedReports = paperworkRelease1.GetCheckedPaperwork();
			alCheckedReports.AddRange(cutlistRelease1.GetCheckedCutLists());
			alCheckedReports.AddRange(labelRelease1.GetCheckedLabels());
			// Printing is skipped when nothing is checked. ViewAllCheckedReports has no such check
			// because an empty list makes ViewReports loop zero times.
			if (alCheckedReports.Count > 0)
			{
				PrintReports(alCheckedReports);
			}
		}
		private void labelRelease1_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			if (mSkipCheck == false)
			{
				if (e.NewValue == CheckState.Checked)
				{
					CheckAuto(true, e.Index, ScheduleLinkType.Label);
				}
				else
				{
					CheckAuto(false, e.Index, ScheduleLinkType.Label);
				}
			}
		}

		private void machineRelease1_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			if (mSkipCheck == false)
			{
				if (e.NewValue == CheckState.Checked)
				{
					CheckAuto(true, e.Index, ScheduleLinkType.Machine);
				}
				else
				{
					CheckAuto(false, e.Index, ScheduleLinkType.Machine);
				}
			}
		}

		private void cutlistRelease1_ItemCheck(object sender, ItemCheckEventArgs e)
		{
			if (mSkipCheck == false)
			{
				if (e.NewValue == CheckState.Checked)
				{
					CheckAuto(true, e.Index, ScheduleLinkType.CutList);
				}
				else
				{
					CheckAuto(false, e.Index, ScheduleLinkType.CutList);
				}
			}
		}

		#region Population Functions
        /// <summary>
        /// Stores the list for GetPathFile and shows one row per sequence. The text values go in as
        /// work order number, sequence number and status, matching the column headers. BeginUpdate
        /// and EndUpdate hold off redrawing until every row is added. A null list throws at Count.
        /// </summary>
        private void PopulateListViewAssemblyAssmLevel(AssemblySequencesList alAssembly)
        {
            m_alAssembly = alAssembly;
            this.listViewAssembly.BeginUpdate();
            this.listViewAssembly.Items.Clear();
            for (int i = 0; i < m_alAssembly.Count; i++)
            {
                ListViewItem oListViewItem = this.listViewAssembly.Items.Add(m_alAssembly[i].WorkOrderNumber.ToString());
                oListViewItem.SubItems.Add(m_alAssembly[i].SequenceNumber.ToString());
                oListViewItem.SubItems.Add(m_alAssembly[i].AssemblyStatus.ToString());
            }
            this.listViewAssembly.EndUpdate();
        }
		#endregion

		#region Public Functions
		/// <summary>
		/// Replaces the designer text of the select-all checkbox with "Release All " followed by
		/// the given wording.
		/// </summary>
		public void NamingLabel(string Naming)
		{
			cbxReleaseMedia.Text = "Release All " + Naming;
		}

        /// <summary>
        /// Looks up the child control as the first control on the tab page named tpPaperwork.
        /// Renaming that page or adding a control before the child would break the lookup or the
        /// cast. The other getters and Release methods below depend on their pages in the same way.
        /// </summary>
        public ArrayList GetCheckedItemsPaperWorks()
        {
            ArrayList alCheckedPaperwork = new ArrayList();
            PaperworkRelease oPaperworkRelease = new PaperworkRelease();
            oPaperworkRelease = (PaperworkRelease)(this.tabRelease.TabPages["tpPaperwork"].Controls[0]);
            return oPaperworkRelease.GetCheckedPaperwork();
        }

		public ArrayList GetCheckedItemsLabels()
		{
			ArrayList alCheckedLabels = new ArrayList();
			LabelRelease oLabelRelease = new LabelRelease();
			oLabelRelease = (LabelRelease)(this.tabRelease.TabPages["tpLabel"].Controls[0]);
			return oLabelRelease.GetCheckedLabels();
		}

        public ArrayList GetCheckedItemsCutLists()
        {
            ArrayList alCheckedCutList = new ArrayList();
            CutListRelease oCutListRelease = new CutListRelease();
            oCutListRelease = (CutListRelease)(this.tabRelease.TabPages["tpCutList"].Controls[0]);
            return oCutListRelease.GetCheckedCutLists();
        }

        public System.Collections.Generic.List<MachineSchedule> GetCheckedItemsMachines()
        {
            System.Collections.Generic.List<MachineSchedule> alCheckedMachines = new System.Collections.Generic.List<MachineSchedule>();
            MachineRelease oMachineRelease = new MachineRelease();
            oMachineRelease = (MachineRelease)(this.tabRelease.TabPages["tpMachine"].Controls[0]);
            return oMachineRelease.GetCheckedMachines();
        }

        /// <summary>
        /// Returns the child's ReleasePaperwork setting, telling the caller whether this tab's
        /// items are to be released.
        /// </summary>
        public bool ReleasePaperwork()
        {
            PaperworkRelease oPaperworkRelease = new PaperworkRelease();
            oPaperworkRelease = (PaperworkRelease)(this.tabRelease.TabPages["tpPaperwork"].Controls[0]);
            return (bool)oPaperworkRelease.ReleasePaperwork;
        }
        public bool ReleaseMachines()
        {
            MachineRelease oMachineRelease = new MachineRelease();
            oMachineRelease = (MachineRelease)(this.tabRelease.TabPages["tpMachine"].Controls[0]);
            return (bool)oMachineRelease.ReleaseMachine;
        }

		public bool ReleaseLabels()
		{
			LabelRelease oLabelRelease = new LabelRelease();
			oLabelRelease = (LabelRelease)(this.tabRelease.TabPages["tpLabel"].Controls[0]);
			return (bool)oLabelRelease.ReleaseLabel;
		}

        public bool ReleaseCutLists()
        {
            CutListRelease oCutListRelease = new CutListRelease();
            oCutListRelease = (CutListRelease)(this.tabRelease.TabPages["tpCutList"].Controls[0]);
            return (bool)oCutListRelease.ReleaseCutList;
        }


		#endregion

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.panelTop = new System.Windows.Forms.Panel();
            this.listViewAssembly = new System.Windows.Forms.ListView();
            this.WONo = new System.Windows.Forms.ColumnHeader();
            this.AssemblySeqNo = new System.Windows.Forms.ColumnHeader();
            this.Status = new System.Windows.Forms.ColumnHeader();
            this.panelBottom = new System.Windows.Forms.Panel();
            this.tabRelease = new System.Windows.Forms.TabControl();
            this.tpPaperwork = new System.Windows.Forms.TabPage();
            this.tpMachine = new System.Windows.Forms.TabPage();
            this.tpLabel = new System.Windows.Forms.TabPage();
            this.tpCutList = new System.Windows.Forms.TabPage();
            this.cbxReleaseMedia = new System.Windows.Forms.CheckBox();
            this.panelMiddle = new System.Windows.Forms.Panel();
            this.paperworkRelease1 = new PaperworkRelease();
            this.machineRelease1 = new MachineRelease();
            this.labelRelease1 = new LabelRelease();
            this.cutlistRelease1 = new CutListRelease();
            this.panelTop.SuspendLayout();
            this.panelBottom.SuspendLayout();
            this.tabRelease.SuspendLayout();
            this.tpPaperwork.SuspendLayout();
            this.tpMachine.SuspendLayout();
            this.tpLabel.SuspendLayout();
            this.tpCutList.SuspendLayout();
            this.panelMiddle.SuspendLayout();
            this.SuspendLayout();
            // 
            // panelTop
            // 
            this.panelTop.Controls.Add(this.listViewAssembly);
            this.panelTop.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelTop.Location = new System.Drawing.Point(0, 0);
            this.panelTop.Name = "panelTop";
            this.panelTop.Size = new System.Drawing.Size(592, 150);
            this.panelTop.TabIndex = 1;
            // 
            // listViewAssembly
            // 
            this.listViewAssembly.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.WONo,
            this.AssemblySeqNo,
            this.Status});
            this.listViewAssembly.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listViewAssembly.FullRowSelect = true;
            this.listViewAssembly.Location = new System.Drawing.Point(0, 0);
            this.listViewAssembly.Name = "listViewAssembly";
            this.listViewAssembly.Size = new System.Drawing.Size(592, 150);
            this.listViewAssembly.TabIndex = 30;
            this.listViewAssembly.UseCompatibleStateImageBehavior = false;
            this.listViewAssembly.View = System.Windows.Forms.View.Details;
            // 
            // WONo
            // 
            this.WONo.Text = "WorkOrder No.";
            this.WONo.Width = 100;
            // 
            // AssemblySeqNo
            // 
            this.AssemblySeqNo.Text = "Assembly Sequence No.";
            this.AssemblySeqNo.Width = 150;
            // 
            // Status
            // 
            this.Status.Text = "Status";
            this.Status.Width = 100;
            // 
            // panelBottom
            // 
            this.panelBottom.Controls.Add(this.tabRelease);
            this.panelBottom.Location = new System.Drawing.Point(0, 187);
            this.panelBottom.Name = "panelBottom";
            this.panelBottom.Size = new System.Drawing.Size(592, 188);
            this.panelBottom.TabIndex = 2;
            // 
            // tabRelease
            // 
            this.tabRelease.Controls.Add(this.tpPaperwork);
            this.tabRelease.Controls.Add(this.tpMachine);
            this.tabRelease.Controls.Add(this.tpLabel);
            this.tabRelease.Controls.Add(this.tpCutList);
            this.tabRelease.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabRelease.ItemSize = new System.Drawing.Size(132, 21);
            this.tabRelease.Location = new System.Drawing.Point(0, 0);
            this.tabRelease.Name = "tabRelease";
            this.tabRelease.SelectedIndex = 0;
            this.tabRelease.Size = new System.Drawing.Size(592, 188);
            this.tabRelease.TabIndex = 1;
            // 
            // tpPaperwork
            // 
            this.tpPaperwork.Controls.Add(this.paperworkRelease1);
            this.tpPaperwork.Location = new System.Drawing.Point(4, 25);
            this.tpPaperwork.Name = "tpPaperwork";
            this.tpPaperwork.Padding = new System.Windows.Forms.Padding(3);
            this.tpPaperwork.Size = new System.Drawing.Size(584, 159);
            this.tpPaperwork.TabIndex = 0;
            this.tpPaperwork.Text = "Paperwork Release";
            this.tpPaperwork.UseVisualStyleBackColor = true;
            // 
            // tpMachine
            // 
            this.tpMachine.Controls.Add(this.machineRelease1);
            this.tpMachine.Location = new System.Drawing.Point(4, 25);
            this.tpMachine.Name = "tpMachine";
            this.tpMachine.Padding = new System.Windows.Forms.Padding(3);
            this.tpMachine.Size = new System.Drawing.Size(584, 159);
            this.tpMachine.TabIndex = 1;
            this.tpMachine.Text = "Machine Release";
            this.tpMachine.UseVisualStyleBackColor = true;
            // 
            // tpLabel
            // 
            this.tpLabel.Controls.Add(this.labelRelease1);
            this.tpLabel.Location = new System.Drawing.Point(4, 25);
            this.tpLabel.Name = "tpLabel";
            this.tpLabel.Padding = new System.Windows.Forms.Padding(3);
            this.tpLabel.Size = new System.Drawing.Size(584, 159);
            this.tpLabel.TabIndex = 2;
            this.tpLabel.Text = "Label Release";
            this.tpLabel.UseVisualStyleBackColor = true;
            // 
            // tpCutList
            // 
            this.tpCutList.Controls.Add(this.cutlistRelease1);
            this.tpCutList.Location = new System.Drawing.Point(4, 25);
            this.tpCutList.Name = "tpCutList";
            this.tpCutList.Padding = new System.Windows.Forms.Padding(3);
            this.tpCutList.Size = new System.Drawing.Size(584, 159);
            this.tpCutList.TabIndex = 3;
            this.tpCutList.Text = "Cut List Release";
            this.tpCutList.UseVisualStyleBackColor = true;
            // 
            // cbxReleaseMedia
            // 
            this.cbxReleaseMedia.AutoSize = true;
            this.cbxReleaseMedia.Location = new System.Drawing.Point(8, 8);
            this.cbxReleaseMedia.Name = "cbxReleaseMedia";
            this.cbxReleaseMedia.Size = new System.Drawing.Size(240, 17);
            this.cbxReleaseMedia.TabIndex = 3;
            this.cbxReleaseMedia.Text = "Select all Paperwork/Machine/Label/Cut List";
            this.cbxReleaseMedia.UseVisualStyleBackColor = true;
            this.cbxReleaseMedia.CheckedChanged += new System.EventHandler(this.cbxReleaseMedia_CheckedChanged);
            // 
            // panelMiddle
            // 
            this.panelMiddle.Controls.Add(this.cbxReleaseMedia);
            this.panelMiddle.Location = new System.Drawing.Point(0, 158);
            this.panelMiddle.Name = "panelMiddle";
            this.panelMiddle.Size = new System.Drawing.Size(592, 28);
            this.panelMiddle.TabIndex = 4;
            // 
            // paperworkRelease1
            // 
            this.paperworkRelease1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.paperworkRelease1.Location = new System.Drawing.Point(3, 3);
            this.paperworkRelease1.Margin = new System.Windows.Forms.Padding(4);
            this.paperworkRelease1.Name = "paperworkRelease1";
            this.paperworkRelease1.Size = new System.Drawing.Size(578, 153);
            this.paperworkRelease1.SkipAction = false;
            this.paperworkRelease1.TabIndex = 0;
            // 
            // machineRelease1
            // 
            this.machineRelease1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.machineRelease1.Location = new System.Drawing.Point(3, 3);
            this.machineRelease1.Margin = new System.Windows.Forms.Padding(4);
            this.machineRelease1.Name = "machineRelease1";
            this.machineRelease1.Size = new System.Drawing.Size(578, 153);
            this.machineRelease1.SkipAction = false;
            this.machineRelease1.TabIndex = 0;
            // 
            // labelRelease1
            // 
            this.labelRelease1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.labelRelease1.Location = new System.Drawing.Point(3, 3);
            this.labelRelease1.Margin = new System.Windows.Forms.Padding(4);
            this.labelRelease1.Name = "labelRelease1";
            this.labelRelease1.Size = new System.Drawing.Size(578, 153);
            this.labelRelease1.SkipAction = false;
            this.labelRelease1.TabIndex = 0;
            // 
            // cutlistRelease1
            // 
            this.cutlistRelease1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.cutlistRelease1.Location = new System.Drawing.Point(3, 3);
            this.cutlistRelease1.Margin = new System.Windows.Forms.Padding(4);
            this.cutlistRelease1.Name = "cutlistRelease1";
            this.cutlistRelease1.Size = new System.Drawing.Size(578, 153);
            this.cutlistRelease1.SkipAction = false;
            this.cutlistRelease1.TabIndex = 0;
            // 
            // ReleaseToWIPControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panelMiddle);
            this.Controls.Add(this.panelBottom);
            this.Controls.Add(this.panelTop);
            this.Name = "ReleaseToWIPControl";
            this.Size = new System.Drawing.Size(592, 375);
            this.panelTop.ResumeLayout(false);
            this.panelBottom.ResumeLayout(false);
            this.tabRelease.ResumeLayout(false);
            this.tpPaperwork.ResumeLayout(false);
            this.tpMachine.ResumeLayout(false);
            this.tpLabel.ResumeLayout(false);
            this.tpCutList.ResumeLayout(false);
            this.panelMiddle.ResumeLayout(false);
            this.panelMiddle.PerformLayout();
            this.ResumeLayout(false);

		}
		#endregion

        /// <summary>
        /// Setting cbxReleaseMedia.Checked raises CheckedChanged only when the value actually
        /// changes, and that handler already sets all four tabs. The explicit calls that follow
        /// still set machines, paperwork, labels and cut lists when the box was already in the
        /// requested state. For example, with the box already ticked, CheckAll(true) fires no event
        /// and relies entirely on these calls.
        /// </summary>
        public void CheckAll(bool status)
        {
            cbxReleaseMedia.Checked = status;
            machineRelease1.CheckAllMachine(status);
            CheckAllPaperwork(status);
        }

        /// <summary>
        /// Despite its name, this sets the label, paperwork and cut-list tabs but not machines. The
        /// cut-list child is set through its CheckAllLabel method.
        /// </summary>
        public void CheckAllPaperwork(bool Checked)
        {
            labelRelease1.CheckAllLabel(Checked);
            paperworkRelease1.CheckAllPaperwork(Checked);
            cutlistRelease1.CheckAllLabel(Checked);
        }

        /// <summary>
        /// Applies the box's state to all four tabs. mSkipCheck is false here, so if the child
        /// controls raise ItemCheck for these bulk changes, each one also runs the link rules
        /// through CheckAuto.
        /// </summary>
        private void cbxReleaseMedia_CheckedChanged(object sender, EventArgs e)
        {
            labelRelease1.CheckAllLabel(cbxReleaseMedia.Checked);
            machineRelease1.CheckAllMachine(cbxReleaseMedia.Checked);
            paperworkRelease1.CheckAllPaperwork(cbxReleaseMedia.Checked);
            cutlistRelease1.CheckAllLabel(cbxReleaseMedia.Checked);
        }

    }
}
