/*
 * Implements the modal Add/Edit Schedule dialog, which edits one MasterSchedule through a tab
 * control that holds one user control per tab. The constructor fills the General tab from the
 * schedule. Every other tab's control is filled from BaseDataAccess only the first time its tab is
 * selected, and a per-tab flag records that this has happened. On OK, the controls are validated,
 * the general fields are copied back and saved, and then only the loaded tabs write their lists,
 * so tabs that were never opened leave their stored data as it was. The paperwork and cut-list
 * tabs share one cached pair of report lists.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
	public class AddSchedule : Form
	{
		/// <summary>
		/// Shows the topic below from the compiled help file when the caption help button or F1 is
		/// used. It is configured in the constructor rather than in InitializeComponent.
		/// </summary>
		private HelpProvider hpHelpProvider;
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Schedules_Module/Add_Edit_Schedules_Form.htm";
		
		/// <summary>
		/// Reference to the Data Access class.
		/// </summary>
		private BaseDataAccess m_oDA;
		
		/// <summary>
		/// Reference to MasterSchedule.
		/// </summary>
		private MasterSchedule m_oSchedule;
		
		/// <summary>
		/// UpdateSelectedTab sets each flag once that tab's control has been filled, and SaveData
		/// writes a section only when its flag is true. The paperwork and cut-list tabs both use
		/// m_LoadedReportsControl.
		/// </summary>
		private bool m_LoadedMachinesControl;
		private bool m_LoadedWorkStationControl;
		private bool m_LoadedReportsControl;
		private bool m_LoadedOptimizationControl;
		private bool m_LoadedSchedulesToSchedulesControl;
		private bool m_LoadedScheduleLinkToReleaseControl;
		
		/// <summary>
		/// These hold the results of the two report queries. They stay null until
		/// LoadReportsControl or LoadCutListReportsControl first runs, and both loaders then reuse
		/// the same lists, so each query runs at most once per dialog.
		/// </summary>
		private ArrayList m_AllReports;
		private ArrayList m_SelectedReports;
		
		private ZALDETIA.User.clsUser m_User;
        private SchedulerConfiguration m_SchedulerConfiguration;
		
		#region Windows Form Designer generated code

		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butOK;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.TabControl tcMain;
		private System.Windows.Forms.TabPage tpGeneral;
		private System.Windows.Forms.TabPage tpWorkstations;
		private System.Windows.Forms.TabPage tpMachines;
		private System.Windows.Forms.TabPage tpPaperwork;
		private System.Windows.Forms.TabPage tpOptimization;
		private System.Windows.Forms.TabPage tpRelatedSchedules;
		private System.Windows.Forms.TabPage tpCutList;
		private ScheduleWorkstationControl scheduleWorkstationControl1;
        private ScheduleMachinesControl scheduleMachinesControl1;
		private ScheduleReportsControl scheduleReportsControl1;
		private SchedulePartOptimizationControl schedulePartOptimizationControl1;
		private ScheduleToScheduleControl scheduleToScheduleControl1;
		private ScheduleCutListControl scheduleCutListControl1;
		private ScheduleLinkToRelease scheduleLinkToRelease1;
		
		private ScheduleGeneralControl scheduleGeneralControl1;
		
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
        private TabPage tpLinkToReport;

		#endregion
		
		/// <summary>
		/// InitializeComponent has to run first because it creates every control used below.
		/// </summary>
		public AddSchedule(Icon icon, SchedulerConfiguration oSchedulerConfiguration, BaseDataAccess DA, MasterSchedule Schedule, ZALDETIA.User.clsUser oUser)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			
			// The caption help button only appears because MaximizeBox and MinimizeBox are both
			// false, as InitializeComponent sets them.
			this.hpHelpProvider = new HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);
				
			//
			// Configuration Settings
			//
			this.m_SchedulerConfiguration = oSchedulerConfiguration;
			// The general control is initialized with the configuration and data access before
			// LoadGeneralControl pushes the schedule's values into it.
			scheduleGeneralControl1.Initialize(this.m_SchedulerConfiguration, DA);
			// See if should hide the Link to Report Tab
			if (this.m_SchedulerConfiguration.CanModifyScheduleLinkReport == false)
			{
				// The page is removed by its Name, so UpdateSelectedTab can never reach the
				// tpLinkToReport case. m_LoadedScheduleLinkToReleaseControl then stays false, and
				// SaveData leaves LinkToReportLists as loaded.
				this.tcMain.TabPages.RemoveByKey("tpLinkToReport");
			}
            this.m_User = oUser;

			this.m_oDA = DA;
			this.Icon = icon;
			this.m_oSchedule = Schedule;
			
			// General is the only tab filled up front. SaveData reads every general property
			// unconditionally, and the tpGeneral case in UpdateSelectedTab does nothing. m_oDA and
			// m_oSchedule must be assigned before this call.
			LoadGeneralControl();
			
			// Load the control for the selected tab.
			UpdateSelectedTab();
		}

		/// <summary>
		/// This is reached only through the tpLinkToReport tab, so it never runs when the
		/// configuration has removed that tab.
		/// </summary>
		private void LoadScheduleLinkToReleaseControl()
		{
			scheduleLinkToRelease1.Initialize(this.m_oSchedule, this.m_oDA, this.m_User);
		}

        /// <summary>
        /// Loads the general control.
        /// </summary>
        private void LoadGeneralControl()
		{
			scheduleGeneralControl1.Views = m_oDA.GetAllViews();
			scheduleGeneralControl1.ScheduleName	 		 	   = m_oSchedule.Name;
			scheduleGeneralControl1.LeadTime					   = m_oSchedule.LeadTime;
			scheduleGeneralControl1.LeadTimeSetByWorkCenter 	   = m_oSchedule.LeadTimeSetInWorkcenters;
			scheduleGeneralControl1.ScheduleType    			   = m_oSchedule.ScheduleType;
			scheduleGeneralControl1.Sequence		 			   = m_oSchedule.Sequence;
			scheduleGeneralControl1.BinningAssembly		 		   = m_oSchedule.BinningAssembly;
			scheduleGeneralControl1.BinningClass		 		   = m_oSchedule.BinningClass;
			scheduleGeneralControl1.BinsPerCart                    = m_oSchedule.BinsPerCart;
			scheduleGeneralControl1.HasLinealOptimization	  	   = m_oSchedule.HasLinealOptimization;
			scheduleGeneralControl1.ApplySortBasedOnWO	  		   = m_oSchedule.ApplyWOSort;
			scheduleGeneralControl1.GroupingAssemblyInstruction	   = m_oSchedule.GroupingAssemblyInstruction;
			scheduleGeneralControl1.Invisible				  	   = m_oSchedule.Invisible;
			scheduleGeneralControl1.ReleaseLocked				   = m_oSchedule.ReleaseLocked;
			scheduleGeneralControl1.DefaultView					   = m_oSchedule.DefaultViewID;
			scheduleGeneralControl1.ReleaseChildAssembliesByWorkOrder = m_oSchedule.ReleaseChildAssembliesByWorkOrder;
			scheduleGeneralControl1.IncludeUnscheduledItems	  	   = m_oSchedule.IncludeUnscheduledItems;
			scheduleGeneralControl1.ScheduleSecuritySetting 	   = m_oSchedule.SecuritySettings;
			
			// Only a schedule with an ID above zero has stored users to read back. For any other
			// schedule, AssociatedUsers keeps the null set in InitializeComponent, and SaveData
			// passes whatever the control then holds to SaveMasterSchedule.
			if (m_oSchedule.ScheduleID > 0)
				scheduleGeneralControl1.AssociatedUsers = m_oDA.GetAllUsersByItemID(new List<int>() {m_oSchedule.ScheduleID}, ToUser.ItemType.MasterSchedule);
		}

		/// <summary>
		/// Load the Part Optimization control.
		/// </summary>
		private void LoadOptimizationControl()
		{
			// Only the schedule ID is handed over; the control reads its own data through m_oDA.
			schedulePartOptimizationControl1.Initialize(m_oDA, m_oSchedule.ScheduleID);
		}

		/// <summary>
		/// Load the Workstation control.
		/// </summary>
		private void LoadWorkStationControl()
		{
			// DataAccess and ScheduleID are assigned before Initialize, which receives the full
			// workstation list first and the schedule's current selection second.
			scheduleWorkstationControl1.DataAccess = m_oDA;
			scheduleWorkstationControl1.ScheduleID = m_oSchedule.ScheduleID;

			// Get the workcenters already selected.
			List<Workstation> oL1 = m_oDA.GetAllWorkstationsForSchedule(m_oSchedule.ScheduleID);
			// Get all the workcenters
			List<Workstation> oL2 = m_oDA.GetAllWorkstations();
			// Load the control
			scheduleWorkstationControl1.Initialize(oL2, oL1);
		}

		/// <summary>
		/// Loads the schedules control
		/// </summary>
		private void LoadSchedulesControl()
		{
			scheduleToScheduleControl1.DataAccess = m_oDA;
			scheduleToScheduleControl1.ScheduleID = m_oSchedule.ScheduleID;


			// oL1 is the current selection and oL2 the candidates, and Initialize takes candidates
			// first, the same order as in LoadWorkStationControl.
			List<Schedule> oL1 = m_oDA.GetAllRelatedSchedulesForSchedule(m_oSchedule.ScheduleID);
			List<Schedule> oL2 = m_oDA.GetAllAvailableSchedules(m_oSchedule.ScheduleID);
			scheduleToScheduleControl1.Initialize(oL2, oL1);
		}

		/// <summary>
		/// Load the Machines control.
		/// </summary>
		private void LoadMachinesControl()
		{
			// We are modifying a MasterSchedule.
			// Get all Machines.
			List<MachineSchedule> oL1 = m_oDA.GetAllMachinesSchedule();
			// Get the machines already selected.
			List<MachineSchedule> oL2 = m_oDA.GetMachinesScheduleForMasterScheduleByScheduleID(m_oSchedule.ScheduleID);
			// Here oL1 holds all machines and oL2 the selected ones, the reverse of the other
			// loaders' naming, but Initialize still gets all machines first and the selection
			// second.
			scheduleMachinesControl1.Initialize(oL1, oL2, this.m_oDA, this.m_User);
		}

		/// <summary>
		/// Loads the reports control
		/// </summary>
		private void LoadReportsControl()
		{
			// Each query runs only while its cache is null. UpdateSelectedTab calls this loader
			// and then LoadCutListReportsControl, so the second one finds both caches filled. The
			// wait cursor wraps only the database call.
			if (m_AllReports == null)
			{
				Cursor = Cursors.WaitCursor;
				m_AllReports = m_oDA.GetAllScheduleActiveReports(false, null, SchedulerActiveReportTypes.PaperworkOnly);
				Cursor = Cursors.Default;
			}
			
			if (m_SelectedReports == null)
			{
				Cursor = Cursors.WaitCursor;
				m_SelectedReports = m_oDA.GetScheduleReportsForMasterSchedule(m_oSchedule.ScheduleID, new List<SchedulerActiveReportTypes>(), null);
				Cursor = Cursors.Default;
			}
			
			//Don't Show Cut List Reports here
			ArrayList availableReports = new ArrayList();
			// This splits the cached reports by type. For three reports of types X, CutList and Y,
			// X and Y go to the paperwork control here, and the CutList one goes to the cut-list
			// control. The same m_SelectedReports list is passed to both controls.
			foreach (SchedulerActiveReport report in m_AllReports)
			{
				if (report.ReportType != SchedulerActiveReportTypes.CutList)
				{
					availableReports.Add(report);
				}
			}
			
			scheduleReportsControl1.Initialize(availableReports, m_SelectedReports, m_oDA, m_User, m_SchedulerConfiguration, false);
			availableReports = null;
		}

		/// <summary>
		/// This mirrors LoadReportsControl with the type test inverted, reuses the same caches, and
		/// is always called right after it from UpdateSelectedTab.
		/// </summary>
		private void LoadCutListReportsControl()
		{
			if (m_AllReports == null)
			{
				Cursor = Cursors.WaitCursor;
				m_AllReports = m_oDA.GetAllScheduleActiveReports(false, null, SchedulerActiveReportTypes.PaperworkOnly);
				Cursor = Cursors.Default;
			}
			
			if (m_SelectedReports == null)
			{
				Cursor = Cursors.WaitCursor;
				m_SelectedReports = m_oDA.GetScheduleReportsForMasterSchedule(m_oSchedule.ScheduleID, new List<SchedulerActiveReportTypes>(), null);
				Cursor = Cursors.Default;
			}
			
			//Only Show Cut List Reports here
			ArrayList availableReports = new ArrayList();
			foreach (SchedulerActiveReport report in m_AllReports)
			{
				if (report.ReportType == SchedulerActiveReportTypes.CutList)
				{
					availableReports.Add(report);
				}
			}
			
			scheduleCutListControl1.Initialize(availableReports, m_SelectedReports, m_oDA, m_User, this.m_SchedulerConfiguration);
			availableReports = null;
		}

		/// <summary>
		/// Verify if the user selections are valid and proceed to save the data to the database if so.
		/// </summary>
		private void butOK_Click(object sender, System.EventArgs e)
		{
			// When validation fails, nothing is saved and DialogResult is not set, so the dialog
			// stays open. butOK has no DialogResult of its own, unlike butCancel, which closes the
			// dialog with Cancel without calling SaveData.
			if (ValidData())
			{
				Cursor = Cursors.WaitCursor;
				SaveData();
				Cursor = Cursors.Default;
				
				// Assigning DialogResult closes the modal dialog and returns OK to the caller.
				DialogResult = DialogResult.OK;
			}
		}

		/// <summary>
		/// Verify that all the user's selections are valid.
		/// </summary>
		private bool ValidData()
		{
			bool result = true;

			// The &= operator on bool evaluates every ValidInput even after one returns false, so
			// all five controls run their checks. The optimization, related-schedules and
			// link-to-report controls are not consulted.
			result &= scheduleGeneralControl1.ValidInput;
			result &= scheduleWorkstationControl1.ValidInput;

			result &= scheduleMachinesControl1.ValidInput;
			result &= scheduleReportsControl1.ValidInput;
			result &= scheduleCutListControl1.ValidInput;

			return result;
		}

		/// <summary>
		/// Saves all the data to the database.
		/// </summary>
		private void SaveData()
		{
			// General fields are copied back unconditionally because that control is always
			// loaded. LinkToReportLists is copied only when its tab was opened; otherwise the
			// value that came with the schedule is kept.
			m_oSchedule.Name 				 	   = scheduleGeneralControl1.ScheduleName;
			m_oSchedule.LeadTime				   = scheduleGeneralControl1.LeadTime;
			m_oSchedule.LeadTimeSetInWorkcenters   = scheduleGeneralControl1.LeadTimeSetByWorkCenter;
			m_oSchedule.ScheduleType			   = scheduleGeneralControl1.ScheduleType;
			m_oSchedule.Sequence				   = scheduleGeneralControl1.Sequence;
			m_oSchedule.BinningAssembly 		   = scheduleGeneralControl1.BinningAssembly;
			m_oSchedule.BinningClass   			   = scheduleGeneralControl1.BinningClass;
			m_oSchedule.BinsPerCart     		   = scheduleGeneralControl1.BinsPerCart;
			m_oSchedule.DefaultViewID			   = scheduleGeneralControl1.DefaultView;
			m_oSchedule.HasLinealOptimization	   = scheduleGeneralControl1.HasLinealOptimization;
			m_oSchedule.ApplyWOSort				   = scheduleGeneralControl1.ApplySortBasedOnWO;
			m_oSchedule.GroupingAssemblyInstruction= scheduleGeneralControl1.GroupingAssemblyInstruction;
			m_oSchedule.Invisible 				   = scheduleGeneralControl1.Invisible;
			m_oSchedule.ReleaseLocked			   = scheduleGeneralControl1.ReleaseLocked;
			if (m_LoadedScheduleLinkToReleaseControl)
				m_oSchedule.LinkToReportLists 		   = scheduleLinkToRelease1.LinkToReportLists;
			m_oSchedule.ReleaseChildAssembliesByWorkOrder = scheduleGeneralControl1.ReleaseChildAssembliesByWorkOrder;
			m_oSchedule.IncludeUnscheduledItems   = scheduleGeneralControl1.IncludeUnscheduledItems;
			m_oSchedule.SecuritySettings          = scheduleGeneralControl1.ScheduleSecuritySetting;

			// The master schedule is saved before any child list, and each child write afterwards
			// uses m_oSchedule.ScheduleID as read after this call.
			m_oDA.SaveMasterSchedule(m_oSchedule, scheduleGeneralControl1.AssociatedUsers);
			
			if (m_LoadedWorkStationControl)
			{
				// Workstations, like part optimizations below, are rewritten by deleting the
				// schedule's existing entries before adding the control's current selection.
				m_oDA.DeleteWorkCenterEntries(m_oSchedule.ScheduleID);

				List<Workstation> oWorkCenters = scheduleWorkstationControl1.SelectedWorkcenters;

				// Add the selected workcenters
				m_oDA.AddMasterScheduleWorkCenter(m_oSchedule.ScheduleID, oWorkCenters);
			}
			
			if (m_LoadedMachinesControl)
			{
				List<MachineSchedule> oLThermalMachineGroups = scheduleMachinesControl1.SelectedMachines;
				m_oDA.AddMasterScheduleMachines(m_oSchedule.ScheduleID, oLThermalMachineGroups);
			}
			
			if (m_LoadedReportsControl)
			{
				// The paperwork and cut-list selections are merged into one list and saved in a
				// single call, because both controls are loaded together under one flag.
				ArrayList all = scheduleReportsControl1.SelectedReports;
				all.AddRange(scheduleCutListControl1.SelectedReports);
				
				m_oDA.AddMasterScheduleReports(m_oSchedule.ScheduleID, all, true);
			}

			if (m_LoadedOptimizationControl)
			{
				m_oDA.DeletePartOptimizationForSchedule(m_oSchedule.ScheduleID);

				m_oDA.SavePartOptimization(schedulePartOptimizationControl1.PartOptimizations);
			}
			if (m_LoadedSchedulesToSchedulesControl)
			{
				List<Schedule> oList = scheduleToScheduleControl1.SelectedSchedules;
				m_oDA.AddRelatedSchedulesToMasterSchedule(m_oSchedule.ScheduleID, oList);
			}

		}

		/// <summary>
		/// Event caught after any tab is selected.  We need to check that the tab is not loaded already
		/// and then load the control.
		/// </summary>
		private void tabStripPanel1_AfterSelect(object sender, System.EventArgs e)
		{
			// This handler is wired to tcMain.SelectedIndexChanged in InitializeComponent. The
			// constructor calls UpdateSelectedTab directly for the tab shown at start.
			UpdateSelectedTab();
		}

		/// <summary>
		/// Updates the selected tab.
		/// </summary>
		private void UpdateSelectedTab()
		{		
            // The switch dispatches on the page's Name string, so each case must match a Name set
            // in InitializeComponent. tpGeneral, or any page not listed, loads nothing here.
            string tabName = this.tcMain.SelectedTab.Name;
			switch (tabName)
			{
				case "tpGeneral":
					break;
				case "tpWorkstations":
				     // Each flag is set only after its load returns, so if a load throws, that tab
				     // is loaded again the next time it is selected.
				     if (!m_LoadedWorkStationControl)
				     {
				     	LoadWorkStationControl();
				     	m_LoadedWorkStationControl = true;
				     }
					break;
				case "tpMachines":
					if (!m_LoadedMachinesControl)
					{
						LoadMachinesControl();
                        m_LoadedMachinesControl = true;
					}
					break;
				case "tpPaperwork":
					// Paperwork and CutList share one flag, and each case loads both controls,
					// because SaveData merges both selections whenever that flag is set.
					if (!m_LoadedReportsControl)
					{
						LoadReportsControl();
						LoadCutListReportsControl();
						m_LoadedReportsControl = true;
					}
					break;
				case "tpCutList":
					if (!m_LoadedReportsControl)
					{
						LoadReportsControl();
						LoadCutListReportsControl();
						m_LoadedReportsControl = true;
					}

					break;
				case "tpOptimization":
					if (!m_LoadedOptimizationControl)
					{
						LoadOptimizationControl();
						m_LoadedOptimizationControl = true;
					}
					break;
				case "tpRelatedSchedules":
					if (!m_LoadedSchedulesToSchedulesControl)
					{
						LoadSchedulesControl();
						m_LoadedSchedulesToSchedulesControl = true;
					}
					break;
				case "tpLinkToReport":
					if (!m_LoadedScheduleLinkToReleaseControl)
					{
						LoadScheduleLinkToReleaseControl();
						m_LoadedScheduleLinkToReleaseControl = true;
					}

					break;
			}
		}
		
		#region Windows Form Designer generated code
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.butCancel = new System.Windows.Forms.Button();
			this.butOK = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.tcMain = new System.Windows.Forms.TabControl();
			this.tpGeneral = new System.Windows.Forms.TabPage();
			this.scheduleGeneralControl1 = new ZALDETIA.SchedulerNET.ScheduleGeneralControl();
			this.tpWorkstations = new System.Windows.Forms.TabPage();
			this.scheduleWorkstationControl1 = new ZALDETIA.SchedulerNET.ScheduleWorkstationControl();
			this.tpMachines = new System.Windows.Forms.TabPage();
			this.scheduleMachinesControl1 = new ZALDETIA.SchedulerNET.ScheduleMachinesControl();
			this.tpPaperwork = new System.Windows.Forms.TabPage();
			this.scheduleReportsControl1 = new ZALDETIA.SchedulerNET.ScheduleReportsControl();
			this.tpRelatedSchedules = new System.Windows.Forms.TabPage();
			this.scheduleToScheduleControl1 = new ZALDETIA.SchedulerNET.ScheduleToScheduleControl();
			this.tpOptimization = new System.Windows.Forms.TabPage();
			this.schedulePartOptimizationControl1 = new ZALDETIA.SchedulerNET.SchedulePartOptimizationControl();
			this.tpCutList = new System.Windows.Forms.TabPage();
			this.scheduleCutListControl1 = new ZALDETIA.SchedulerNET.ScheduleCutListControl();
			this.tpLinkToReport = new System.Windows.Forms.TabPage();
			this.scheduleLinkToRelease1 = new ZALDETIA.SchedulerNET.ScheduleLinkToRelease();
			this.panel1.SuspendLayout();
			this.tcMain.SuspendLayout();
			this.tpGeneral.SuspendLayout();
			this.tpWorkstations.SuspendLayout();
			this.tpMachines.SuspendLayout();
			this.tpPaperwork.SuspendLayout();
			this.tpRelatedSchedules.SuspendLayout();
			this.tpOptimization.SuspendLayout();
			this.tpCutList.SuspendLayout();
			this.tpLinkToReport.SuspendLayout();
			this.SuspendLayout();
			// 
			// butCancel
			// 
			this.butCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.butCancel.Location = new System.Drawing.Point(468, 8);
			this.butCancel.Name = "butCancel";
			this.butCancel.Size = new System.Drawing.Size(75, 23);
			this.butCancel.TabIndex = 1;
			this.butCancel.Text = "Cancel";
			// 
			// butOK
			// 
			this.butOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.butOK.Location = new System.Drawing.Point(388, 8);
			this.butOK.Name = "butOK";
			this.butOK.Size = new System.Drawing.Size(75, 23);
			this.butOK.TabIndex = 0;
			this.butOK.Text = "OK";
			this.butOK.Click += new System.EventHandler(this.butOK_Click);
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.butOK,
									this.butCancel});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel1.Location = new System.Drawing.Point(0, 500);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(562, 40);
			this.panel1.TabIndex = 1;
			// 
			// tcMain
			// 
			this.tcMain.Controls.Add(this.tpGeneral);
			this.tcMain.Controls.Add(this.tpWorkstations);
			this.tcMain.Controls.Add(this.tpMachines);
			this.tcMain.Controls.Add(this.tpPaperwork);
			this.tcMain.Controls.Add(this.tpRelatedSchedules);
			this.tcMain.Controls.Add(this.tpOptimization);
			this.tcMain.Controls.Add(this.tpCutList);
			this.tcMain.Controls.Add(this.tpLinkToReport);
			this.tcMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tcMain.Location = new System.Drawing.Point(0, 0);
			this.tcMain.Name = "tcMain";
			this.tcMain.SelectedIndex = 0;
			this.tcMain.Size = new System.Drawing.Size(562, 500);
			this.tcMain.TabIndex = 0;
			this.tcMain.SelectedIndexChanged += new System.EventHandler(this.tabStripPanel1_AfterSelect);
			// 
			// tpGeneral
			// 
			this.tpGeneral.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.scheduleGeneralControl1});
			this.tpGeneral.Location = new System.Drawing.Point(4, 22);
			this.tpGeneral.Name = "tpGeneral";
			this.tpGeneral.Size = new System.Drawing.Size(554, 474);
			this.tpGeneral.TabIndex = 0;
			this.tpGeneral.Text = "General";
			this.tpGeneral.UseVisualStyleBackColor = true;
			// 
			// scheduleGeneralControl1
			// 
			this.scheduleGeneralControl1.ApplySortBasedOnWO = false;
			this.scheduleGeneralControl1.AssociatedUsers = null;
			this.scheduleGeneralControl1.BinningAssembly = "";
			this.scheduleGeneralControl1.BinningClass = "";
			this.scheduleGeneralControl1.BinsPerCart = 0;
			this.scheduleGeneralControl1.DefaultView = 0;
			this.scheduleGeneralControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.scheduleGeneralControl1.GroupingAssemblyInstruction = "";
			this.scheduleGeneralControl1.HasLinealOptimization = false;
			this.scheduleGeneralControl1.IncludeUnscheduledItems = false;
			this.scheduleGeneralControl1.Invisible = false;
			this.scheduleGeneralControl1.LeadTime = -1;
			this.scheduleGeneralControl1.LeadTimeSetByWorkCenter = false;
			this.scheduleGeneralControl1.Location = new System.Drawing.Point(0, 0);
			this.scheduleGeneralControl1.MinimumSize = new System.Drawing.Size(359, 449);
			this.scheduleGeneralControl1.Name = "scheduleGeneralControl1";
			this.scheduleGeneralControl1.ReleaseChildAssembliesByWorkOrder = false;
			this.scheduleGeneralControl1.ReleaseLocked = false;
			this.scheduleGeneralControl1.ScheduleName = "";
			this.scheduleGeneralControl1.ScheduleSecuritySetting = "";
			this.scheduleGeneralControl1.ScheduleType = ZALDETIA.SchedulerNET.ScheduleTypes.Manufacturing;
			this.scheduleGeneralControl1.Sequence = 0;
			this.scheduleGeneralControl1.Size = new System.Drawing.Size(554, 474);
			this.scheduleGeneralControl1.TabIndex = 12;
			// 
			// tpWorkstations
			// 
			this.tpWorkstations.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.scheduleWorkstationControl1});
			this.tpWorkstations.Location = new System.Drawing.Point(4, 22);
			this.tpWorkstations.Name = "tpWorkstations";
			this.tpWorkstations.Size = new System.Drawing.Size(554, 474);
			this.tpWorkstations.TabIndex = 1;
			this.tpWorkstations.Text = "Workstations";
			this.tpWorkstations.UseVisualStyleBackColor = true;
			// 
			// scheduleWorkstationControl1
			// 
			this.scheduleWorkstationControl1.CheckBoxes = true;
			this.scheduleWorkstationControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.scheduleWorkstationControl1.Location = new System.Drawing.Point(0, 0);
			this.scheduleWorkstationControl1.MultiSelect = true;
			this.scheduleWorkstationControl1.Name = "scheduleWorkstationControl1";
			this.scheduleWorkstationControl1.Size = new System.Drawing.Size(554, 474);
			this.scheduleWorkstationControl1.TabIndex = 9;
			// 
			// tpMachines
			// 
			this.tpMachines.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.scheduleMachinesControl1});
			this.tpMachines.Location = new System.Drawing.Point(4, 22);
			this.tpMachines.Name = "tpMachines";
			this.tpMachines.Size = new System.Drawing.Size(554, 474);
			this.tpMachines.TabIndex = 2;
			this.tpMachines.Text = "Machines";
			this.tpMachines.UseVisualStyleBackColor = true;
			// 
			// scheduleMachinesControl1
			// 
			this.scheduleMachinesControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.scheduleMachinesControl1.Location = new System.Drawing.Point(0, 0);
			this.scheduleMachinesControl1.Name = "scheduleMachinesControl1";
			this.scheduleMachinesControl1.Size = new System.Drawing.Size(554, 474);
			this.scheduleMachinesControl1.TabIndex = 11;
			// 
			// tpPaperwork
			// 
			this.tpPaperwork.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.scheduleReportsControl1});
			this.tpPaperwork.Location = new System.Drawing.Point(4, 22);
			this.tpPaperwork.Name = "tpPaperwork";
			this.tpPaperwork.Size = new System.Drawing.Size(554, 474);
			this.tpPaperwork.TabIndex = 3;
			this.tpPaperwork.Text = "Paperwork";
			this.tpPaperwork.UseVisualStyleBackColor = true;
			// 
			// scheduleReportsControl1
			// 
			this.scheduleReportsControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.scheduleReportsControl1.Location = new System.Drawing.Point(0, 0);
			this.scheduleReportsControl1.Name = "scheduleReportsControl1";
			this.scheduleReportsControl1.Size = new System.Drawing.Size(554, 474);
			this.scheduleReportsControl1.TabIndex = 13;
			// 
			// tpRelatedSchedules
			// 
			this.tpRelatedSchedules.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.scheduleToScheduleControl1});
			this.tpRelatedSchedules.Location = new System.Drawing.Point(4, 22);
			this.tpRelatedSchedules.Name = "tpRelatedSchedules";
			this.tpRelatedSchedules.Size = new System.Drawing.Size(554, 474);
			this.tpRelatedSchedules.TabIndex = 5;
			this.tpRelatedSchedules.Text = "Related Schedules";
			this.tpRelatedSchedules.UseVisualStyleBackColor = true;
			// 
			// scheduleToScheduleControl1
			// 
			this.scheduleToScheduleControl1.CheckBoxes = true;
			this.scheduleToScheduleControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.scheduleToScheduleControl1.Location = new System.Drawing.Point(0, 0);
			this.scheduleToScheduleControl1.MultiSelect = true;
			this.scheduleToScheduleControl1.Name = "scheduleToScheduleControl1";
			this.scheduleToScheduleControl1.Size = new System.Drawing.Size(554, 474);
			this.scheduleToScheduleControl1.TabIndex = 15;
			// 
			// tpOptimization
			// 
			this.tpOptimization.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.schedulePartOptimizationControl1});
			this.tpOptimization.Location = new System.Drawing.Point(4, 22);
			this.tpOptimization.Name = "tpOptimization";
			this.tpOptimization.Size = new System.Drawing.Size(554, 474);
			this.tpOptimization.TabIndex = 4;
			this.tpOptimization.Text = "Optimization";
			this.tpOptimization.UseVisualStyleBackColor = true;
			// 
			// schedulePartOptimizationControl1
			// 
			this.schedulePartOptimizationControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.schedulePartOptimizationControl1.Location = new System.Drawing.Point(0, 0);
			this.schedulePartOptimizationControl1.Name = "schedulePartOptimizationControl1";
			this.schedulePartOptimizationControl1.Size = new System.Drawing.Size(554, 474);
			this.schedulePartOptimizationControl1.TabIndex = 14;
			// 
			// tpCutList
			// 
			this.tpCutList.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.scheduleCutListControl1});
			this.tpCutList.Location = new System.Drawing.Point(4, 22);
			this.tpCutList.Name = "tpCutList";
			this.tpCutList.Size = new System.Drawing.Size(554, 474);
			this.tpCutList.TabIndex = 6;
			this.tpCutList.Text = "CutList";
			this.tpCutList.UseVisualStyleBackColor = true;
			// 
			// scheduleCutListControl1
			// 
			this.scheduleCutListControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.scheduleCutListControl1.Location = new System.Drawing.Point(0, 0);
			this.scheduleCutListControl1.Name = "scheduleCutListControl1";
			this.scheduleCutListControl1.Size = new System.Drawing.Size(554, 474);
			this.scheduleCutListControl1.TabIndex = 15;
			// 
			// tpLinkToReport
			// 
			this.tpLinkToReport.Controls.Add(this.scheduleLinkToRelease1);
			this.tpLinkToReport.Location = new System.Drawing.Point(4, 22);
			this.tpLinkToReport.Name = "tpLinkToReport";
			this.tpLinkToReport.Padding = new System.Windows.Forms.Padding(3);
			this.tpLinkToReport.Size = new System.Drawing.Size(554, 474);
			this.tpLinkToReport.TabIndex = 7;
			this.tpLinkToReport.Text = "Link to Report";
			this.tpLinkToReport.UseVisualStyleBackColor = true;
			// 
			// scheduleLinkToRelease1
			// 
			this.scheduleLinkToRelease1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.scheduleLinkToRelease1.Location = new System.Drawing.Point(3, 3);
			this.scheduleLinkToRelease1.Name = "scheduleLinkToRelease1";
			this.scheduleLinkToRelease1.Size = new System.Drawing.Size(548, 468);
			this.scheduleLinkToRelease1.TabIndex = 15;
			// 
			// AddSchedule
			// 
			this.AcceptButton = this.butOK;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.butCancel;
			this.ClientSize = new System.Drawing.Size(562, 540);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.tcMain,
									this.panel1});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(578, 554);
			this.Name = "AddSchedule";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Add/Edit Schedule";
			this.panel1.ResumeLayout(false);
			this.tcMain.ResumeLayout(false);
			this.tpGeneral.ResumeLayout(false);
			this.tpWorkstations.ResumeLayout(false);
			this.tpMachines.ResumeLayout(false);
			this.tpPaperwork.ResumeLayout(false);
			this.tpRelatedSchedules.ResumeLayout(false);
			this.tpOptimization.ResumeLayout(false);
			this.tpCutList.ResumeLayout(false);
			this.tpLinkToReport.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
