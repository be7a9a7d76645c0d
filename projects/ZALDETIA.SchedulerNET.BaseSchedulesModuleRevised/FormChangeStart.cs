/*
 * Provides a modal dialog where the user picks a new start date and an optional shift for the
 * selected schedule items, previews the affected assemblies in a chart, and checks the choice
 * against work order plan ship dates before closing. Initialize must run after construction and
 * before the form is shown. It stores the data access objects and view items, decides from the
 * first view item whether the dialog works on whole work orders or on assemblies, fills the shift
 * and scope lists from configuration, and draws the chart. Changing the scope list redraws the
 * chart for the assemblies that scope covers. On OK the picked date is compared with the original
 * start and each affected start is checked against its work order's plan ship date less a buffer.
 * The start date, day delta and shift are stored just before the dialog result is set to OK.
 */
using System;
using System.Data;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex.Scheduling;
using TormeVex;
using ZALDETIA.TrackingShared;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    /// <summary>
    /// Summary description for FormChangeStart.
    /// </summary>
    public class FormChangeStart : Form
    {
        private Label lblStartDate;
        private System.Windows.Forms.Label lblShiftNum;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.DateTimePicker dtStartDate;
        private System.Windows.Forms.ComboBox cbxShift;
        private System.Windows.Forms.Label lblWOPlanShipDate;
        private System.Windows.Forms.Label lblWOPlanShipDateValue;
        private System.Windows.Forms.Label lblChangeStartDate;
        private System.Windows.Forms.ComboBox cbxStartDateOption;
        private CtlWorkOrderAssembliesChart ctlWorkOrderAssembliesChart1;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = @"CalnoVio.chm";
        private const string HELP_FILE_TOPIC = @"CalnoVio/Schedules_Module/Change_Start_Date_and_Shift_Form.htm";
        private NameIntList m_alIntAllShifts;
        private NameInt m_oIntShift;
        private SchedulerConfiguration m_oSchedConfig;
        private DateTime m_dtStartDate;
        private BaseDataAccess m_oBaseDataAccess;
        private ZALDETIA.TrackingShared.TrackingDataAccess m_oTrackDataAccess;
        private clsApplicationObject m_clsAppObject;
        private WorkOrder m_oWorkOrder;
        private MasterSchedule m_oCurrentMasterSchedule;
        private List<IViewTag> alViewItems = null;
        private List<int> alWorkOrderIDs = null;
        private List<int> alAssmSeqIDs = new List<int>();
        private DateTime dtInitialStartDate;
        /// <summary>
        /// Four slots so that the option numbers 1 to 3 from configuration can index the display
        /// text directly; slot 0 is never filled.
        /// </summary>
        private string[] m_sStartReadable = new string[4];
        /// <summary>
        /// Maps each scope display string shown in cbxStartDateOption back to its
        /// SchedulerChangeStartDateOption value; StartDateOption reads it using the selected item
        /// as the key.
        /// </summary>
        private Hashtable htStartEnums = new Hashtable();
        /// <summary>
        /// Whole-day difference between the picked date and dtInitialStartDate, set only when OK
        /// passes every check.
        /// </summary>
        private int m_iNumDaysChanged = 0;
        /// <summary>
        /// Day shift per work order ID, rebuilt by UpdateNumDaysChangedByWO when the all-work-order
        /// scope is confirmed; the first view item seen for a work order decides its value.
        /// </summary>
        private Dictionary<int, int> dcNumDaysChangedByWO = new Dictionary<int, int>();
        private AssemblySequencesList m_oChildAssemblies = null;
        private bool m_bOverrideStartDateCheck;
        /// <summary>
        /// Stays false until Initialize has added every scope option, so the SelectedIndexChanged
        /// events raised while the list is filled do not redraw the chart early.
        /// </summary>
        private bool m_bUpdateChart = false;
        private bool m_bIsWorkOrderTagView;
        private bool m_bEnableChangeStartWarning;
        private int m_iShipDateBufferDays;

        public FormChangeStart()
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            // Pressing F1 or the caption help button opens the topic inside the compiled help
            // file. The help button is only drawn because the designer turns off both the maximize
            // and minimize boxes.
            hpHelpProvider = new HelpProvider();
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        /// <summary>
        /// Must be called once before ShowDialog. items and workOrderIDs are read by index in
        /// several places, so both need at least one entry. In assembly mode, workOrderIDs[i] is
        /// also taken as the work order of items[i].
        /// </summary>
        public void Initialize(NameIntList allShifts, DateTime startDate, int shiftID, SchedulerConfiguration oConfig, BaseDataAccess oDataAccess, Icon icon, clsApplicationObject clsAppObject, MasterSchedule currentMasterSchedule, List<IViewTag> items, List<int> workOrderIDs)
        {
            m_oSchedConfig = oConfig;
            m_oBaseDataAccess = oDataAccess;
            m_clsAppObject = clsAppObject;
            m_oCurrentMasterSchedule = currentMasterSchedule;
            alViewItems = items;
            alWorkOrderIDs = workOrderIDs;

            Icon = icon;
            // Only the first view item decides the mode, so every item is expected to be of the
            // same tag type.
            IViewTag tagView = (IViewTag)alViewItems[0];
            if (tagView is WorkOrderViewTag)
            {
                m_bIsWorkOrderTagView = true;
                // For a work order tag, SequenceID is passed as the work order ID. The scope
                // controls are disabled and hidden here, so StartDateOption returns
                // CurrentSchedule and PopulateAssembliesChart draws nothing in this mode.
                m_oWorkOrder = m_oBaseDataAccess.GetWorkOrderByWorkOrderID(tagView.SequenceID);
                cbxStartDateOption.Enabled = false;
                cbxStartDateOption.Visible = false;   
                lblChangeStartDate.Visible = false;
            }
            else
            {
                m_oWorkOrder = m_oBaseDataAccess.GetWorkOrderByWorkOrderID((int)alWorkOrderIDs[0]);
            }
            
            // A single plan ship date is shown only when exactly one work order is involved;
            // DateTime.MinValue stands for a missing date.
            if (alWorkOrderIDs.Count == 1)
            {
                if (m_oWorkOrder.PlanShipDate != DateTime.MinValue)
                {
                    lblWOPlanShipDateValue.Text = m_oWorkOrder.PlanShipDate.ToShortDateString();
                }
                else
                {
                    lblWOPlanShipDateValue.Text = "NOT FOUND";
                }
            }
            else
            {
                lblWOPlanShipDate.Visible = false;
                lblWOPlanShipDateValue.Visible = false;
            }

            m_iShipDateBufferDays = m_oSchedConfig.ShipDateBufferDays;
            m_bEnableChangeStartWarning = m_oSchedConfig.EnableChangeStartWarning;

            m_oTrackDataAccess = new TrackingDataAccess(m_oBaseDataAccess.FENMEROConnectionString, m_oSchedConfig.ResolutionHeight, m_oSchedConfig.ResolutionWidth, m_oSchedConfig.CommandTimeOut, clsAppObject.User, m_oSchedConfig.DealerSystem);
            
            // Users with this right get a Yes/No warning when a start lands on or after the
            // buffered ship date; everyone else is blocked with an error.
            m_bOverrideStartDateCheck = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPScheduleCanOverrideStartDateCheck");

            m_alIntAllShifts = allShifts;
            // Clears the placeholder items the designer adds, so the combo index lines up one to
            // one with m_alIntAllShifts. Shift relies on this when OK is pressed.
            cbxShift.Items.Clear();
            for (int i = 0; i < m_alIntAllShifts.Count; i++)
            {
                NameInt oInt = (NameInt)m_alIntAllShifts[i];
                cbxShift.Items.Add(oInt.Name);
            }
            
            // A shiftID of 0, or one not found in the list, leaves no shift selected, and OK then
            // returns a null Shift.
            cbxShift.SelectedIndex = -1;
            if (shiftID != 0)
            {
                for (int i = 0; i < m_alIntAllShifts.Count; i++)
                {
                    if (((NameInt)m_alIntAllShifts[i]).ID == shiftID)
                    {
                        cbxShift.SelectedIndex = i;
                        break;
                    }
                }
            }

            // Without a start date the picker keeps its own value, but the baseline becomes the
            // current time. The day delta is then measured from the moment the dialog opened.
            if (startDate != DateTime.MinValue)
            {
                dtStartDate.Value = startDate;
                dtInitialStartDate = startDate;
            }
            else
            {
                dtInitialStartDate = DateTime.Now;
            }

            char[] sep = {','};
            // The configuration string lists option numbers separated by commas, for example
            // "2,1". That adds the child-assemblies entry and then the current-schedule entry, and
            // selects the child-assemblies entry because it comes first. Each entry must parse as
            // an integer, or Convert.ToInt32 throws. A number outside 1 to 3 fails on the array
            // index or the null slot 0 key. A repeated number makes Hashtable.Add throw on the
            // duplicate key.
            string[] sCheckOptions = m_oSchedConfig.SchedulerChangeStartDateOptions.Split(sep);

            m_sStartReadable[1] = "Current Schedule(s)";
            m_sStartReadable[2] = "Current Schedule(s) and Child Assemblies";
            m_sStartReadable[3] = "All Assemblies in Work Order(s)";

            foreach (string sOption in sCheckOptions)
            {
                // Defaults to CurrentSchedule; the switch below changes it for 2 and 3.
                SchedulerChangeStartDateOption eStartOption = SchedulerChangeStartDateOption.CurrentSchedule;
                int iOption = Convert.ToInt32(sOption);

                switch (iOption)
                {
                    case 1:
                        eStartOption = SchedulerChangeStartDateOption.CurrentSchedule;
                        break;
                    case 2:
                        eStartOption = SchedulerChangeStartDateOption.CurrentWithChildren;
                        break;
                    case 3:
                        eStartOption = SchedulerChangeStartDateOption.AllWOSchedules;
                        break;
                }
                
                htStartEnums.Add(m_sStartReadable[iOption], eStartOption);

                cbxStartDateOption.Items.Add(m_sStartReadable[iOption]);
                if (sOption == sCheckOptions[0])
                    cbxStartDateOption.SelectedItem = m_sStartReadable[iOption];
            }

            // With one option or none there is nothing to choose, so the scope controls are
            // hidden. The combo stays enabled, so its single selected entry still drives
            // StartDateOption.
            if (sCheckOptions.Length <= 1)
            {
                cbxStartDateOption.Visible = false;
                lblChangeStartDate.Visible = false;
            }

            //Populate the Assembly Chart
            m_bUpdateChart = true;
            PopulateAssembliesChart();
            
        }

        /// <summary>
        /// Reads the scope from the selected combo text through htStartEnums. When the combo is
        /// disabled, as in work order tag mode, it always returns CurrentSchedule.
        /// </summary>
        public SchedulerChangeStartDateOption StartDateOption
        {
            get
            {
                if (cbxStartDateOption.Enabled)
                {
                    return (SchedulerChangeStartDateOption)htStartEnums[cbxStartDateOption.SelectedItem];
                }
                return SchedulerChangeStartDateOption.CurrentSchedule;
            }
        }

        public DateTime StartDate
        {
            get
            {
                return m_dtStartDate;
            }
        }

        /// <summary>
        /// Whole days from TimeSpan.Days, which truncates toward zero. A change of 1 day 22 hours
        /// earlier gives -1.
        /// </summary>
        public int DaysChanged
        {
            get
            {
                return m_iNumDaysChanged;
            }
        }

        /// <summary>
        /// Set by PopulateAssembliesChart for the child-assemblies scope. OK sets it again when the
        /// warning check runs for that scope. It stays null when neither has happened.
        /// </summary>
        public AssemblySequencesList ChildAssemblies
        {
            get
            {
                return m_oChildAssemblies;
            }
        }

        public Dictionary<int, int> DaysChangedByWO
        {
            get
            {
                return dcNumDaysChangedByWO;
            }
        }

        public NameInt Shift
        {
            get
            {
                return m_oIntShift;
            }
        }

        /// <summary>
        /// Builds parallel lists of assembly sequence IDs and master schedule IDs for the chosen
        /// scope and hands the resulting start date details to the chart. Every view item is cast
        /// to AssemblyToScheduleViewTag and paired with the current master schedule.
        /// </summary>
        private void PopulateAssembliesChart()
        {
            if (cbxStartDateOption.Enabled)
            {
                Cursor = Cursors.WaitCursor;

                List<int> lMasterScheduleIDs = new List<int>();
                for (int i = 0; i < alViewItems.Count; i++)
                {
                    AssemblyToScheduleViewTag oView = (AssemblyToScheduleViewTag)alViewItems[i];
                    alAssmSeqIDs.Add(oView.SequenceID);
                    lMasterScheduleIDs.Add(m_oCurrentMasterSchedule.ScheduleID);
                }

                if (StartDateOption == SchedulerChangeStartDateOption.CurrentSchedule)
                {
                    InitWorkOrderCalendar(m_oTrackDataAccess.GetAssemblyStartDateDetails(alAssmSeqIDs, lMasterScheduleIDs));
                }
                else if (StartDateOption == SchedulerChangeStartDateOption.CurrentWithChildren)
                {
                    // Child assemblies of related schedules are appended to the selected
                    // assemblies. An assembly already present for the same master schedule is
                    // added only once.
                    MasterScheduleList oMasterScheduleList = m_oBaseDataAccess.GetRelatedSchedulesCount(m_oCurrentMasterSchedule.ScheduleID);
                    m_oChildAssemblies = m_oBaseDataAccess.GetAssemblySequenceForRelatedSchedule(AssemblyStatus.NotScheduled, oMasterScheduleList, alViewItems);
                    HashSet<string> hsAssmScheduleIDs = new HashSet<string>();

                    for (int i = 0; i < alAssmSeqIDs.Count; i++)
                    {
                        // The key joins sequence ID and schedule ID with "::", so assembly 12 on
                        // schedule 5 becomes "12::5". The same assembly on another schedule stays
                        // a separate entry.
                        if (!hsAssmScheduleIDs.Contains(alAssmSeqIDs[i].ToString() + "::" + lMasterScheduleIDs[i].ToString()))
                        {
                            hsAssmScheduleIDs.Add(alAssmSeqIDs[i].ToString() + "::" + lMasterScheduleIDs[i].ToString());
                        }
                    }

                    foreach (AssemblySequenceArray oAssm in m_oChildAssemblies)
                    {
                        if (!hsAssmScheduleIDs.Contains(oAssm.AssemblySequenceID.ToString() + "::" + oAssm.MasterScheduleID.ToString()))
                        {
                            hsAssmScheduleIDs.Add(oAssm.AssemblySequenceID.ToString() + "::" + oAssm.MasterScheduleID.ToString());
                            alAssmSeqIDs.Add(oAssm.AssemblySequenceID);
                            lMasterScheduleIDs.Add(oAssm.MasterScheduleID);
                        }
                    }
                    InitWorkOrderCalendar(m_oTrackDataAccess.GetAssemblyStartDateDetails(alAssmSeqIDs, lMasterScheduleIDs));
                }
                else
                {
                    // The all-work-order scope ignores the assembly lists and loads every assembly
                    // of the work orders in alWorkOrderIDs.
                    InitWorkOrderCalendar(m_oTrackDataAccess.GetAssemblyStartDateDetailsForMultipleWorkOrders(alWorkOrderIDs));
                }
                Cursor = Cursors.Default;
                // alAssmSeqIDs is a field, so it is emptied after each build; otherwise the next
                // scope change would append to the previous IDs.
                alAssmSeqIDs.Clear();
            }
        }

        private void InitWorkOrderCalendar(DataSet StartDateDetails)
        {
            // With the work calendar on, the chart also receives the global and
            // per-master-schedule exclusion dates for the whole DateTime range. Without it, only
            // the start date details are passed.
            if (m_oSchedConfig.UseWorkCalendar)
            {
                ctlWorkOrderAssembliesChart1.Initialize(StartDateDetails,m_oBaseDataAccess.GetExclusionDates(DateTime.MinValue, DateTime.MaxValue), m_oBaseDataAccess.GetExclusionDatesForMasterSchedules(DateTime.MinValue, DateTime.MaxValue), true, m_clsAppObject.AppConfig.ShowAssemblyDescription);
            }
            else 
            {
                ctlWorkOrderAssembliesChart1.Initialize(StartDateDetails, true, m_clsAppObject.AppConfig.ShowAssemblyDescription);
            }

        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.lblStartDate = new System.Windows.Forms.Label();
            this.dtStartDate = new System.Windows.Forms.DateTimePicker();
            this.lblShiftNum = new System.Windows.Forms.Label();
            this.cbxShift = new System.Windows.Forms.ComboBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblWOPlanShipDate = new System.Windows.Forms.Label();
            this.lblWOPlanShipDateValue = new System.Windows.Forms.Label();
            this.lblChangeStartDate = new System.Windows.Forms.Label();
            this.cbxStartDateOption = new System.Windows.Forms.ComboBox();
            this.ctlWorkOrderAssembliesChart1 = new CtlWorkOrderAssembliesChart();
            this.SuspendLayout();
            // 
            // lblStartDate
            // 
            this.lblStartDate.Location = new System.Drawing.Point(8, 12);
            this.lblStartDate.Name = "lblStartDate";
            this.lblStartDate.Size = new System.Drawing.Size(100, 16);
            this.lblStartDate.TabIndex = 0;
            this.lblStartDate.Text = "Start Date:";
            // 
            // dtStartDate
            // 
            this.dtStartDate.Location = new System.Drawing.Point(128, 9);
            this.dtStartDate.Name = "dtStartDate";
            this.dtStartDate.Size = new System.Drawing.Size(200, 20);
            this.dtStartDate.TabIndex = 1;
            // 
            // lblShiftNum
            // 
            this.lblShiftNum.Location = new System.Drawing.Point(340, 12);
            this.lblShiftNum.Name = "lblShiftNum";
            this.lblShiftNum.Size = new System.Drawing.Size(48, 16);
            this.lblShiftNum.TabIndex = 2;
            this.lblShiftNum.Text = "Shift #:";
            // 
            // cbxShift
            // 
            this.cbxShift.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShift.Items.AddRange(new object[] {
                                                          "1",
                                                          "2",
                                                          "3"});
            this.cbxShift.Location = new System.Drawing.Point(428, 9);
            this.cbxShift.Name = "cbxShift";
            this.cbxShift.Size = new System.Drawing.Size(200, 21);
            this.cbxShift.TabIndex = 2;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(780, 468);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 5;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(857, 468);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // lblWOPlanShipDate
            // 
            this.lblWOPlanShipDate.AutoSize = true;
            this.lblWOPlanShipDate.Location = new System.Drawing.Point(340, 36);
            this.lblWOPlanShipDate.Name = "lblWOPlanShipDate";
            this.lblWOPlanShipDate.Size = new System.Drawing.Size(81, 13);
            this.lblWOPlanShipDate.TabIndex = 7;
            this.lblWOPlanShipDate.Text = "Plan Ship Date:";
            // 
            // lblWOPlanShipDateValue
            // 
            this.lblWOPlanShipDateValue.AutoSize = true;
            this.lblWOPlanShipDateValue.Location = new System.Drawing.Point(428, 36);
            this.lblWOPlanShipDateValue.Name = "lblWOPlanShipDateValue";
            this.lblWOPlanShipDateValue.Size = new System.Drawing.Size(0, 13);
            this.lblWOPlanShipDateValue.TabIndex = 8;
            // 
            // lblChangeStartDate
            // 
            this.lblChangeStartDate.AutoSize = true;
            this.lblChangeStartDate.Location = new System.Drawing.Point(8, 36);
            this.lblChangeStartDate.Name = "lblChangeStartDate";
            this.lblChangeStartDate.Size = new System.Drawing.Size(113, 13);
            this.lblChangeStartDate.TabIndex = 9;
            this.lblChangeStartDate.Text = "Change Start Date for:";
            // 
            // cbxStartDateOption
            // 
            this.cbxStartDateOption.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxStartDateOption.FormattingEnabled = true;
            this.cbxStartDateOption.Location = new System.Drawing.Point(128, 32);
            this.cbxStartDateOption.Name = "cbxStartDateOption";
            this.cbxStartDateOption.Size = new System.Drawing.Size(200, 21);
            this.cbxStartDateOption.TabIndex = 3;
            this.cbxStartDateOption.SelectedIndexChanged += new System.EventHandler(this.cbxStartDateOption_SelectedIndexChanged);
            // 
            // ctlWorkOrderAssembliesChart1
            // 
            this.ctlWorkOrderAssembliesChart1.AutoScroll = true;
            this.ctlWorkOrderAssembliesChart1.Location = new System.Drawing.Point(8, 76);
            this.ctlWorkOrderAssembliesChart1.Name = "ctlWorkOrderAssembliesChart1";
            this.ctlWorkOrderAssembliesChart1.Size = new System.Drawing.Size(924, 384);
            this.ctlWorkOrderAssembliesChart1.TabIndex = 4;
            // 
            // FormChangeStart
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(940, 497);
            this.Controls.Add(this.ctlWorkOrderAssembliesChart1);
            this.Controls.Add(this.cbxStartDateOption);
            this.Controls.Add(this.lblChangeStartDate);
            this.Controls.Add(this.lblWOPlanShipDateValue);
            this.Controls.Add(this.lblWOPlanShipDate);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.cbxShift);
            this.Controls.Add(this.lblShiftNum);
            this.Controls.Add(this.dtStartDate);
            this.Controls.Add(this.lblStartDate);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormChangeStart";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Change Start Date and Shift #";
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private void btnOK_Click(object sender, EventArgs e)
        {
            // The full difference, including time of day, between the picked value and the initial
            // start. A pick 3 days 2 hours later gives Days = 3 for the stored delta, while the
            // child check below shifts starts by the whole span.
            TimeSpan oTimeDiff = dtStartDate.Value.Subtract(dtInitialStartDate);
            // Becomes true as soon as any checked start lands on or after a buffered ship date.
            // Once set, the user is either asked to confirm or blocked.
            bool bDateIsValid = false;
            // The enabled combo means assembly mode, where the check depends on the scope.
            // Otherwise the work order branch further down compares the picked date directly.
            if (cbxStartDateOption.Enabled)
            {
                if (StartDateOption == SchedulerChangeStartDateOption.CurrentSchedule)
                {
                    if (m_bEnableChangeStartWarning)
                    {
                        // For the current-schedule scope, the picked date itself is compared with
                        // each selected assembly's work order. A ship date of MinValue or MaxValue
                        // counts as unset and is skipped.
                        for (int i = 0; i < alViewItems.Count; i++)
                        {
                            AssemblyToScheduleViewTag atsView = (AssemblyToScheduleViewTag)alViewItems[i];
                            WorkOrder oWorkOrder = m_oBaseDataAccess.GetWorkOrderByWorkOrderID(atsView.WorkOrderID);
                            DateTime dtShipDateForCompare = oWorkOrder.PlanShipDate;
                            if ((oWorkOrder.PlanShipDate != DateTime.MinValue) && (oWorkOrder.PlanShipDate != DateTime.MaxValue))
                            {
                                // The buffer moves the limit earlier. For a ship date on day 20
                                // with 3 buffer days, any start on day 17 or later trips the
                                // check.
                                dtShipDateForCompare = oWorkOrder.PlanShipDate.AddDays(-m_iShipDateBufferDays);
                                if (dtStartDate.Value.Date >= dtShipDateForCompare.Date)
                                {
                                    bDateIsValid = true;
                                    break;
                                }
                            }
                        }
                        if (bDateIsValid && m_bOverrideStartDateCheck)
                        {
                            if (ZALDETIABox.Show("This adjustment will cause one or more assembly start dates to occur on or after their work order plan ship date. Are you sure you want to continue?", "Start Date Warning", MessageBoxButtons.YesNo, SystemIcons.Exclamation) == DialogResult.No)
                            {
                                // btnOK has no DialogResult of its own, so returning here keeps
                                // the dialog open with its values unchanged.
                                return;
                            }
                        }
                        else if (bDateIsValid)
                        {
                            ZALDETIABox.Show("This adjustment would cause one or more assembly start dates to occur on or after their work order plan ship date.", "Start Date Warning", MessageBoxButtons.OK, SystemIcons.Error);
                            return;
                        }
                    }
                }
                else if (StartDateOption == SchedulerChangeStartDateOption.CurrentWithChildren)
                {
                    if (m_bEnableChangeStartWarning)
                    {
                        MasterScheduleList oMasterScheduleList = m_oBaseDataAccess.GetRelatedSchedulesCount(m_oCurrentMasterSchedule.ScheduleID);
                        // Loads the child assemblies again so that each one's own current start
                        // can be shifted by the same time span as the picked date.
                        m_oChildAssemblies = m_oBaseDataAccess.GetAssemblySequenceForRelatedSchedule(AssemblyStatus.NotScheduled, oMasterScheduleList, alViewItems);
                        DateTime dtStartForCompare = DateTime.Now;
                        DateTime dtEndDateTime = DateTime.Now;
                        int iDuration = 0;
                        foreach (AssemblySequenceArray oAssmArray in m_oChildAssemblies)
                        {
                            WorkOrder oWorkOrder = m_oBaseDataAccess.GetWorkOrderByWorkOrderID(oAssmArray.WorkOrderID);
                            DateTime dtShipDateForCompare = oWorkOrder.PlanShipDate;
                            if ((oWorkOrder.PlanShipDate != DateTime.MinValue) && (oWorkOrder.PlanShipDate != DateTime.MaxValue))
                            {
                                dtShipDateForCompare = oWorkOrder.PlanShipDate.AddDays(-m_iShipDateBufferDays);
                                // The child's current start, duration and end are read into the
                                // ref variables. An unknown start leaves the shifted start at
                                // MinValue.
                                m_oBaseDataAccess.GetAssemblyToScheduleStartInfo(oAssmArray.AssemblySequenceID, oAssmArray.MasterScheduleID, ref dtStartForCompare, ref iDuration, ref dtEndDateTime);
                                DateTime dtStartDate = DateTime.MinValue;
                                if ((dtStartForCompare != DateTime.MinValue) && (dtStartForCompare != DateTime.MaxValue))
                                {
                                    dtStartDate = dtStartForCompare.Add(oTimeDiff);
                                }
                                if (dtStartDate.Date >= dtShipDateForCompare.Date)
                                {
                                    bDateIsValid = true;
                                    break;
                                }
                            }
                        }
                        if (bDateIsValid && m_bOverrideStartDateCheck)
                        {
                            if (ZALDETIABox.Show("This adjustment will cause one or more assembly start dates to occur on or after their work order plan ship date. Are you sure you want to continue?", "Start Date Warning", MessageBoxButtons.YesNo, SystemIcons.Exclamation) == DialogResult.No)
                            {
                                return;
                            }
                        }
                        else if (bDateIsValid)
                        {
                            ZALDETIABox.Show("This adjustment would cause one or more assembly start dates to occur on or after their work order plan ship date.", "Start Date Warning", MessageBoxButtons.OK, SystemIcons.Error);
                            return;
                        }
                    }
                }
                else if (StartDateOption == SchedulerChangeStartDateOption.AllWOSchedules)
                {
                    // Runs even when the warning is off, so DaysChangedByWO is filled for the
                    // caller whenever this scope is confirmed.
                    UpdateNumDaysChangedByWO();
                    if (m_bEnableChangeStartWarning)
                    {
                        for (int i = 0; i < alViewItems.Count; i++)
                        {
                            AssemblyToScheduleViewTag atsView = (AssemblyToScheduleViewTag)alViewItems[i];
                            
                            // Every assembly start of the work order is moved by that work order's
                            // own day delta and compared with the buffered ship date. A MinValue
                            // start stays MinValue. The work order ID must be a key already added
                            // by UpdateNumDaysChangedByWO.
                            List<DateTime> dtStartList = m_oBaseDataAccess.GetAssemblyStartDatesByWorkOrderID(atsView.WorkOrderID);
                            WorkOrder oWorkOrder = m_oBaseDataAccess.GetWorkOrderByWorkOrderID(atsView.WorkOrderID);
                            DateTime dtShipDateForCompare = oWorkOrder.PlanShipDate;
                            if ((oWorkOrder.PlanShipDate != DateTime.MinValue) && (oWorkOrder.PlanShipDate != DateTime.MaxValue))
                            {
                                dtShipDateForCompare = oWorkOrder.PlanShipDate.AddDays(-m_iShipDateBufferDays);
                                foreach (DateTime dtStart in dtStartList)
                                {
                                    DateTime newStart = DateTime.MinValue;
                                    if (dtStart != DateTime.MinValue)
                                    {
                                        newStart = dtStart.AddDays(Convert.ToDouble(dcNumDaysChangedByWO[atsView.WorkOrderID].ToString()));
                                    }
                                    if (newStart.Date >= dtShipDateForCompare.Date)
                                    {
                                        bDateIsValid = true;
                                        // Setting i to the count also ends the outer loop after
                                        // the inner break, so the scan stops at the first start
                                        // that trips the check.
                                        i = alViewItems.Count;
                                        break;
                                    }
                                }
                            }
                        }
                        if (bDateIsValid && m_bOverrideStartDateCheck)
                        {
                            if (ZALDETIABox.Show("Adjusting the start dates will cause one or more of the assembly start dates to occur on or after the work order plan ship date. Do you want to continue?", "Start Date Warning", MessageBoxButtons.YesNo, SystemIcons.Exclamation) == DialogResult.No)
                            {
                                return;
                            }
                        }
                        else if (bDateIsValid)
                        {
                            ZALDETIABox.Show("Adjusting the start dates would cause one or more of the assembly start dates to occur on or after the work order plan ship date.", "Start Date Warning", MessageBoxButtons.OK, SystemIcons.Error);
                            return;
                        }
                    }
                }
            }
            else
            {
                if (m_bEnableChangeStartWarning)
                {
                    // Work order mode checks the picked date against every work order in
                    // alWorkOrderIDs, not only the first one.
                    foreach (int iWorkOrderID in alWorkOrderIDs)
                    {
                        WorkOrder oWorkOrder = m_oBaseDataAccess.GetWorkOrderByWorkOrderID(iWorkOrderID);
                        DateTime dtShipDateForCompare = oWorkOrder.PlanShipDate;
                        if ((oWorkOrder.PlanShipDate != DateTime.MinValue) && (oWorkOrder.PlanShipDate != DateTime.MaxValue))
                        {
                            dtShipDateForCompare = oWorkOrder.PlanShipDate.AddDays(-m_iShipDateBufferDays);
                            if (dtStartDate.Value.Date >= dtShipDateForCompare.Date)
                            {
                                bDateIsValid = true;
                                break;
                            }
                        }
                    }
                    if (bDateIsValid && m_bOverrideStartDateCheck)
                    {
                        if (ZALDETIABox.Show("Adjusting the start dates will cause one or more of the work order schedule start dates to occur on or after the work order plan ship date. Do you want to continue?", "Start Date Warning", MessageBoxButtons.YesNo, SystemIcons.Exclamation) == DialogResult.No)
                        {
                            return;
                        }
                    }
                    else if (bDateIsValid)
                    {
                        ZALDETIABox.Show("Adjusting the start dates would cause one or more of the work order schedule start dates to occur on or after the work order plan ship date.", "Start Date Warning", MessageBoxButtons.OK, SystemIcons.Error);
                        return;
                    }
                }
            }
            // These values are stored only after every check has passed or been confirmed. A
            // cancelled or blocked attempt leaves the earlier values in place.
            m_iNumDaysChanged = oTimeDiff.Days;
            m_dtStartDate = dtStartDate.Value;
            if (cbxShift.SelectedIndex != -1)
            {
                // The combo index matches m_alIntAllShifts because Initialize filled the combo
                // from that list in order.
                m_oIntShift = (NameInt)m_alIntAllShifts[cbxShift.SelectedIndex];
            }
            else
            {
                m_oIntShift = null;
            }
            DialogResult = DialogResult.OK;

        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            
        }

        /// <summary>
        /// Redraws the chart for the new scope, but only once Initialize has set m_bUpdateChart.
        /// </summary>
        private void cbxStartDateOption_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (m_bUpdateChart)
            {
                PopulateAssembliesChart();
            }
        }

        /// <summary>
        /// Returns the latest start among the work order's assembly starts, ignoring MinValue
        /// entries. An empty list, or one holding only MinValue, returns MinValue.
        /// </summary>
        private DateTime GetLatestStartDate(int workOrderID)
        {
            List<DateTime> dtStartList = m_oBaseDataAccess.GetAssemblyStartDatesByWorkOrderID(workOrderID);
            DateTime dtMostRecent = DateTime.MinValue;
            foreach (DateTime dtStart in dtStartList)
            {
                if (dtStart != DateTime.MinValue && dtStart > dtMostRecent)
                {
                    dtMostRecent = dtStart;
                }
            }
            return dtMostRecent;
        }

        /// <summary>
        /// For each assembly view item, takes the item's own start, or else the latest start of the
        /// work order at the same index in alWorkOrderIDs. It then records the whole days from that
        /// start to the picked date. Work order tag views add nothing.
        /// </summary>
        private void UpdateNumDaysChangedByWO()
        {
            dcNumDaysChangedByWO.Clear();

            for (int i = 0; i < alViewItems.Count; i++)
            {
                if (!m_bIsWorkOrderTagView)
                {
                    AssemblyToScheduleViewTag atsView = (AssemblyToScheduleViewTag)alViewItems[i];
                    DateTime dtCurrentStart = DateTime.MinValue;
                    if (atsView.StartDate != DateTime.MinValue)
                    {
                        dtCurrentStart = atsView.StartDate;
                    }
                    else
                    {
                        dtCurrentStart = GetLatestStartDate((int)alWorkOrderIDs[i]);
                    }
                    // A current start at day 7 08:00 and a pick at day 10 12:00 give 3 days 4
                    // hours, so 3 is stored. If no start is found, the span is measured from
                    // DateTime.MinValue.
                    TimeSpan tsTimeChanged = dtStartDate.Value.Subtract(dtCurrentStart);
                    // A work order that appears on several view items keeps the delta from its
                    // first item; later items are skipped.
                    if (!dcNumDaysChangedByWO.ContainsKey(alWorkOrderIDs[i]))
                    {
                        dcNumDaysChangedByWO.Add(alWorkOrderIDs[i], tsTimeChanged.Days);
                    }
                }
            }
        }
    }
}
