// Written from their caller, the schedules screen (MainSchedulesControl): its dialogs, its two refresh delegates
// and MyUtilities. The dialogs share the tracking dialogs' OK/Cancel base (ZALDETIA.SchedulerNET's TrackingDialog), as the
// capacity screen's do.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.ApplicationObject;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    /// <summary>
    /// Receives a page number and view, with whether the call runs in the background and on which
    /// thread.
    /// </summary>
    public delegate void RefreshTabStripPanel2Delegate(int PageNumber, IView iView, bool InBackground, System.Threading.Thread BackgroundThread);
    public delegate void RefreshTabStripPanelProgressBar2Delegate(string Value, bool InBackground, System.Threading.Thread BackgroundThread);

    /// <summary>The screen's lookups in the lists it reads once for a release.</summary>
    public static class MyUtilities
    {
        /// <summary>The reports of the type (SchedulerActiveReport) among the schedule's reports.</summary>
        public static ArrayList FindDataAllReports(ArrayList Reports, SchedulerActiveReportTypes ReportType, int ScheduleID)
        {
            // Reports must hold only SchedulerActiveReport objects, or Cast throws on enumeration.
            // A report whose ScheduleID is 0 matches every schedule: for schedule 7, reports with
            // ScheduleID 0 and 7 are kept and those with 9 are dropped. The result is a new
            // ArrayList, so changing it leaves Reports as it was.
            return new ArrayList(Reports.Cast<SchedulerActiveReport>().Where(r => r.ReportType == ReportType && (r.ScheduleID == 0 || r.ScheduleID == ScheduleID)).ToList());
        }

        /// <summary>The assembly sequences of the master schedule among those of all the related schedules.</summary>
        public static AssemblySequencesList FindDataAllAssemblySequenceForRelatedSchedule(AssemblySequencesList Sequences, int ScheduleID)
        {
            // Keeps the input order and returns an empty list when no sequence belongs to the
            // schedule.
            AssemblySequencesList list = new AssemblySequencesList();
            list.AddRange(Sequences.Where(s => s.MasterScheduleID == ScheduleID));
            return list;
        }
    }

    /// <summary>The location to move the selected items to.</summary>
    public class FormChangeLocation : TrackingDialog
    {
        /// <summary>
        /// The box is named so that SelectedLocation can find it through Controls by that name.
        /// </summary>
        public FormChangeLocation(BaseDataAccess DataAccess)
            : base("Change Location", new TextBox { Name = "txtLocation" })
        {
            Size = new Size(320, 110);
        }

        public string SelectedLocation { get { return Controls["txtLocation"].Text; } }
    }

    /// <summary>The master schedule to move or copy the selected items to: every schedule but the current one.</summary>
    public class FormListSchedules : TrackingDialog
    {
        private readonly ListBox lstSchedules;

        /// <summary>
        /// Chains to the private constructor so that one ListBox both goes to the base constructor
        /// and is stored in the readonly field.
        /// </summary>
        public FormListSchedules(Icon Icon, MasterScheduleList Schedules, int CurrentScheduleID)
            : this(new ListBox { Name = "lstSchedules", DisplayMember = "Name" })
        {
            this.Icon = Icon;
            // The current schedule is left out, and the rest keep the order of Schedules.
            foreach (MasterSchedule schedule in Schedules)
                if (schedule.ScheduleID != CurrentScheduleID)
                    lstSchedules.Items.Add(schedule);
            // The first schedule is preselected so that confirming without a click still yields a
            // schedule.
            if (lstSchedules.Items.Count > 0)
                lstSchedules.SelectedIndex = 0;
            // With no other schedule, OK stays disabled, so the dialog cannot be confirmed with
            // nothing selected.
            btnOK.Enabled = lstSchedules.Items.Count > 0;
        }

        private FormListSchedules(ListBox List)
            : base("Master Schedules", List)
        {
            lstSchedules = List;
        }

        /// <summary>
        /// Null when nothing is selected.
        /// </summary>
        public MasterSchedule SelectedSchedule { get { return lstSchedules.SelectedItem as MasterSchedule; } }
    }

    /// <summary>The schedule's machines to create output files for, those released by default checked.</summary>
    public class FormSelectMachines : TrackingDialog
    {
        private readonly CheckedListBox lstMachines;

        public FormSelectMachines()
            : this(new CheckedListBox { Name = "lstMachines", DisplayMember = "MachineName", CheckOnClick = true })
        {
        }

        /// <summary>
        /// Takes the list built by the public constructor, passes it to the base and keeps it in
        /// the readonly field.
        /// </summary>
        private FormSelectMachines(CheckedListBox List)
            : base("Select Machines", List)
        {
            lstMachines = List;
        }

        /// <summary>
        /// The list is not cleared first, so a second call adds every machine again.
        /// </summary>
        public void Initialize(List<MachineSchedule> Machines, Color AlternateRowColor, Icon Icon)
        {
            this.Icon = Icon;
            // Each machine starts checked or unchecked according to its ReleaseDefault.
            foreach (MachineSchedule machine in Machines)
                lstMachines.Items.Add(machine, machine.ReleaseDefault);
        }

        /// <summary>
        /// Only the checked machines, in list order; an empty list when none is checked.
        /// </summary>
        public List<MachineSchedule> SelectedMachines { get { return lstMachines.CheckedItems.Cast<MachineSchedule>().ToList(); } }
    }

    /// <summary>The bin and cart locations of the selected item.</summary>
    public class FormSetBinLocation : TrackingDialog
    {
        /// <summary>
        /// Field initializers run before the base constructor, so both boxes already exist when the
        /// constructor body adds them to the panel.
        /// </summary>
        private readonly TextBox txtBin = new TextBox { Name = "txtBin", Location = new Point(60, 8), Width = 200 };
        private readonly TextBox txtCart = new TextBox { Name = "txtCart", Location = new Point(60, 36), Width = 200 };

        public FormSetBinLocation()
            : base("Set Bin Location", new Panel())
        {
            Size = new Size(300, 140);
            // Expects the Panel handed to the base to be the form's first control.
            Control panel = Controls[0];
            panel.Controls.AddRange(new Control[] { new Label { Text = "Bin:", Location = new Point(8, 11), Size = new Size(50, 15) }, txtBin,
                new Label { Text = "Cart:", Location = new Point(8, 39), Size = new Size(50, 15) }, txtCart });
        }

        /// <summary>
        /// Fills both boxes; reading BinLocation or CartLocation afterwards returns whatever the
        /// user has typed since.
        /// </summary>
        public void Initialize(string BinLocation, string CartLocation)
        {
            txtBin.Text = BinLocation;
            txtCart.Text = CartLocation;
        }

        public string BinLocation { get { return txtBin.Text; } }
        public string CartLocation { get { return txtCart.Text; } }
    }

    /// <summary>The load balance of the selected items' sales orders: what it searches for and the quote numbers it starts with.</summary>
    public class FormLoadBalance : Form
    {
        private readonly Label lblSearch = new Label { Dock = DockStyle.Top, Height = 20, Name = "lblSearch" };
        private readonly TextBox txtQuoteNumbers = new TextBox { Dock = DockStyle.Top, Name = "txtQuoteNumbers" };

        public FormLoadBalance()
        {
            Text = "Load Balance";
            Size = new Size(400, 120);
            // Docked controls are laid out from the last one added, so the label added second sits
            // above the text box.
            Controls.Add(txtQuoteNumbers);
            Controls.Add(lblSearch);
        }

        /// <summary>
        /// SearchFor and QuoteNumberForInitialSearch are copied to the screen only in Initialize,
        /// so they must be set before it is called.
        /// </summary>
        public string SearchFor { get; set; }
        public string QuoteNumberForInitialSearch { get; set; }

        public void Initialize(BaseDataAccess DataAccess, clsApplicationObject AppObject, Icon Icon)
        {
            this.Icon = Icon;
            // A null SearchFor shows just "Search for: ".
            lblSearch.Text = "Search for: " + SearchFor;
            txtQuoteNumbers.Text = QuoteNumberForInitialSearch;
        }
    }

    /// <summary>The release of the selected items of related schedules: one release page (FormRelease) a schedule,
    /// each with its reports, machines and labels; the start date, shift and notes of the first page apply to the batch.</summary>
    public class FormReleaseRelatedSchedules : Form
    {
        private readonly TabControl tabSchedules = new TabControl { Dock = DockStyle.Fill, Name = "tabSchedules" };
        /// <summary>
        /// One page per schedule, in the order of Schedules, so page index N is the Nth schedule
        /// and the Nth tab.
        /// </summary>
        private readonly List<FormRelease> m_oPages = new List<FormRelease>();

        public FormReleaseRelatedSchedules()
        {
            Text = "Release Related Schedules";
            Size = new Size(760, 620);
            StartPosition = FormStartPosition.CenterParent;
            Controls.Add(tabSchedules);
        }

        public void Initialize(SchedulerConfiguration Config, Icon Icon, BaseDataAccess DataAccess, MasterScheduleList Schedules, ViewTypes ViewType,
            NameIntList Shifts, string BatchName, List<IViewTag> Items, clsApplicationObject AppObject)
        {
            this.Icon = Icon;
            // Only these three report types are read, and each list is then split by type for the
            // page.
            List<SchedulerActiveReportTypes> types = new List<SchedulerActiveReportTypes> { SchedulerActiveReportTypes.ShopFloorPaperwork, SchedulerActiveReportTypes.Labels, SchedulerActiveReportTypes.CutList };
            AssemblySequencesList sequences = DataAccess.GetAssemblySequenceForRelatedSchedule(TormeVex.Scheduling.AssemblyStatus.NotScheduled, Schedules, Items);
            foreach (MasterSchedule schedule in Schedules)
            {
                ArrayList reports = DataAccess.GetScheduleReportsForMasterSchedule(schedule.ScheduleID, types);
                // TopLevel must be false before a Form can be placed inside a TabPage, and the
                // border is removed so that it fills the tab.
                FormRelease page = new FormRelease { TopLevel = false, FormBorderStyle = FormBorderStyle.None, Dock = DockStyle.Fill };
                // Link-report groups are fetched only when the configuration allows changing
                // schedule link reports; otherwise the page gets an empty list.
                page.Initialize(ViewType, Shifts, MyUtilities.FindDataAllReports(reports, SchedulerActiveReportTypes.ShopFloorPaperwork, schedule.ScheduleID),
                    DataAccess.GetMachinesScheduleForMasterScheduleByScheduleID(schedule.ScheduleID), MyUtilities.FindDataAllReports(reports, SchedulerActiveReportTypes.Labels, schedule.ScheduleID),
                    MyUtilities.FindDataAllReports(reports, SchedulerActiveReportTypes.CutList, schedule.ScheduleID), BatchName,
                    Config.CanModifyScheduleLinkReport ? DataAccess.GetAllLinkToReportListGroupByScheduleLinkType(schedule.ScheduleID) : new List<LinkToReportListGroup>(), Config);
                // The page's own OK and Cancel close this form.
                page.FormClosing += (s, e) => { if (page.DialogResult != DialogResult.None) { e.Cancel = true; DialogResult = page.DialogResult; } };
                TabPage tab = new TabPage(schedule.Name);
                tab.Controls.Add(page);
                tabSchedules.TabPages.Add(tab);
                // A Form is hidden until shown, even when hosted as a child control.
                page.Show();
                m_oPages.Add(page);
                // One assembly per schedule, in the same order as the pages, pairing each schedule
                // with its own sequences.
                MasterScheduleAssembly assembly = new MasterScheduleAssembly { MasterScheduleObj = schedule };
                assembly.AssemblySequencesObj = MyUtilities.FindDataAllAssemblySequenceForRelatedSchedule(sequences, schedule.ScheduleID);
                MasterScheduleAssemblyList.Add(assembly);
            }
        }

        public MasterScheduleAssemblyList MasterScheduleAssemblyList { get; } = new MasterScheduleAssemblyList();
        public List<WOSort.WOSort> WOSortList { get; } = new List<WOSort.WOSort>();
        /// <summary>
        /// The first page alone decides StartDate, Shift and Notes for the whole batch. These throw
        /// when Schedules was empty or Initialize was not called, since no page exists.
        /// </summary>
        public DateTime StartDate { get { return m_oPages[0].StartDate; } }
        public NameInt Shift { get { return m_oPages[0].Shift; } }
        public string Notes { get { return m_oPages[0].Notes; } }
        /// <summary>
        /// Index is the page's position, the same as the schedule's position in Schedules and in
        /// MasterScheduleAssemblyList.
        /// </summary>
        public ArrayList SelectedPaperwork(int Index) { return m_oPages[Index].SelectedPaperwork; }
        public List<MachineSchedule> SelectedMachines(int Index) { return m_oPages[Index].SelectedMachines; }
        public ArrayList SelectedLabels(int Index) { return m_oPages[Index].SelectedLabels; }
        public ArrayList SelectedCutLists(int Index) { return m_oPages[Index].SelectedCutList; }
        public bool ReleasePaperwork(int Index) { return m_oPages[Index].ReleasePaperwork; }
        public bool ReleaseMachines(int Index) { return m_oPages[Index].ReleaseMachines; }
        public bool ReleaseLabels(int Index) { return m_oPages[Index].ReleaseLabels; }
        public bool ReleaseCutLists(int Index) { return m_oPages[Index].ReleaseCutList; }
    }
}
