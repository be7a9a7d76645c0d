/*
 * Shows one assembly sequence as Item/Value rows, tagging only the assembly row with its object,
 * so opening a row can tell the assembly from the rest. Initialize must run before
 * DisplayAssemblySequence: it sets the data access that the schedule lookup reads and puts the
 * Paperwork entry into the menu. The shown sequence is kept in m_oSequence and read by the menu
 * actions, the ID getters and both climb handlers. Each display rebuilds the Paperwork submenu
 * with one entry per schedule of that sequence.
 */
using System;
using System.Collections.Generic;
using ZALDETIA.ApplicationObject;
using ZALDETIA.TrackingShared;

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Written from its caller (TrackingDisplayControl): one assembly sequence, its
    /// assembly, work order, place, flags and the master schedules it is on a row each; Up climbs to the assembly
    /// (with its work order). Paperwork prints a schedule's paperwork for it; rush and rework (with the right to edit
    /// work orders) act on it.</summary>
    public class TrackingDisplayAssemblySequenceControl : TrackingListView
    {
        /// <summary>
        /// The sequence on screen, or null; every menu action and getter checks it first.
        /// </summary>
        private AssemblySequence m_oSequence;
        /// <summary>
        /// Set by Initialize; DisplayAssemblySequence reads it whenever the sequence has an
        /// assembly.
        /// </summary>
        private TrackingDataAccess m_oDataAccess;
        /// <summary>
        /// One item kept for the control's life: Initialize re-adds it after clearing the menu, and
        /// each display refills only its drop-down.
        /// </summary>
        private readonly System.Windows.Forms.ToolStripMenuItem miPaperwork = new System.Windows.Forms.ToolStripMenuItem("Paperwork");

        public event DrillUpDownEvent ClimbUp;
        /// <summary>
        /// Carries two IDs (assembly, then work order), while ClimbUp carries only the work order.
        /// </summary>
        public event DrillUpDown2Event ClimbUp2;
        public event Rework Rework;
        public event MarkWorkOrderRushOrRemoveRush MarkWorkOrderRushOrRemoveRush;
        public event PrintPaperworkForAssemblies Paperwork;

        public TrackingDisplayAssemblySequenceControl() : base("Item", "Value")
        {
        }

        /// <summary>
        /// Paperwork always stays in the menu; Rework and the rush pair are added only when work
        /// orders may be edited.
        /// </summary>
        public void Initialize(TrackingDataAccess da, SchedulerConfiguration config, clsApplicationObject AppObject, bool EditWorkOrderAllowed)
        {
            m_oDataAccess = da;
            m_oAlternateRowColor = config.AlternateRowColor;
            cmItems.Items.Clear();
            cmItems.Items.Add(miPaperwork);
            if (!EditWorkOrderAllowed)
                return;
            // Passes the work order number, the sequence number and 0.
            AddMenu("Rework...", () => { if (m_oSequence != null) Rework?.Invoke(m_oSequence.WorkOrderNumber, m_oSequence.SequenceNumber, 0); });
            // Builds "Mark Rush" then "Remove Rush"; each handler captures its own copy of rush.
            foreach (bool rush in new[] { true, false })
                AddMenu(rush ? "Mark Rush" : "Remove Rush", () =>
                {
                    // The null check comes first, so nothing is asked when no sequence is shown;
                    // the event fires only after the user confirms.
                    if (m_oSequence != null && TrackingBusinessLogic.PromptForMarkAsRushOrRemoveRush(rush))
                        MarkWorkOrderRushOrRemoveRush?.Invoke(m_oSequence.WorkOrderID, rush);
                });
        }

        /// <summary>Shows the sequence; none (null) empties the view.</summary>
        public void DisplayAssemblySequence(AssemblySequence aseq)
        {
            m_oSequence = aseq;
            // A sequence numbered 12 gets the title "Sequence 12"; null leaves an empty title and
            // list.
            Clear(aseq == null ? string.Empty : "Sequence " + aseq.SequenceNumber);
            if (aseq == null)
                return;
            // The only row that may carry an object; with no assembly its tag is null and it
            // behaves like the other rows when opened.
            AddRow(aseq.Assembly, "Assembly", aseq.Assembly == null ? string.Empty : aseq.Assembly.AssemblyName);
            AddRow(null, "Work Order", aseq.WorkOrderNumber);
            AddRow(null, "Location", aseq.Location);
            AddRow(null, "Sub Location", aseq.SubLocation);
            AddRow(null, "Start Date", aseq.StartDate.ToShortDateString());
            AddRow(null, "Rush", aseq.Rush);
            AddRow(null, "Rework", aseq.Rework);
            AddRow(null, "Reject", aseq.Reject);
            miPaperwork.DropDownItems.Clear();
            if (aseq.Assembly == null)
                return;
            // The lookup is by work order and assembly, so it can return schedules of other
            // sequences; the ID test keeps this sequence's only.
            foreach (AssemblySequenceSchedule schedule in m_oDataAccess.GetAssemblySequenceSchedulesForWorkOrderAndAssembly(aseq.WorkOrderID, aseq.Assembly.AssemblyID))
                if (schedule.AssemblySequence.AssemblySequenceID == aseq.AssemblySequenceID)
                {
                    AddRow(null, "Schedule", schedule.Schedule.MasterScheduleName + " " + schedule.Status);
                    // The handler captures this int and aseq, so a later click prints that
                    // schedule's paperwork for the sequence shown when the menu was built.
                    int masterScheduleID = schedule.Schedule.MasterScheduleID;
                    miPaperwork.DropDownItems.Add(schedule.Schedule.MasterScheduleName, null,
                        (s, e) => Paperwork?.Invoke(new List<int> { aseq.AssemblySequenceID }, masterScheduleID));
                }
        }

        /// <summary>Selects the row that names the part code (the sequence's own rows name no part sequence).</summary>
        public void SelectHighlightedItemonListView(string sPartCode, int sPartSequenceNumber)
        {
            // Column 1 is Value; every row whose value equals the part code is selected and all
            // others are deselected.
            foreach (System.Windows.Forms.ListViewItem row in lvItems.Items)
                row.Selected = row.SubItems[1].Text == sPartCode;
        }

        /// <summary>
        /// These getters return Guid.Empty or 0 while no sequence is shown.
        /// </summary>
        public Guid GetQuoteID() { return m_oSequence == null ? Guid.Empty : m_oSequence.QuoteID; }

        public Guid GetLineItemID() { return m_oSequence == null ? Guid.Empty : m_oSequence.LineItemID; }

        public int GetWorkOrderID() { return m_oSequence == null ? 0 : m_oSequence.WorkOrderID; }

        public int GetAssemblyID() { return m_oSequence == null || m_oSequence.Assembly == null ? 0 : m_oSequence.Assembly.AssemblyID; }

        public int GetAssemblySequenceID() { return m_oSequence == null ? 0 : m_oSequence.AssemblySequenceID; }

        /// <summary>The assembly row climbs to the assembly, the others to the work order.</summary>
        protected override void ItemOpened(object Item)
        {
            // Only the assembly row has a non-null tag; it goes to the assembly, any other row to
            // the work order.
            if (Item != null)
                ClimbUpClicked();
            else if (m_oSequence != null)
                ClimbUp?.Invoke(DisplayOptions.WorkOrder, m_oSequence.WorkOrderID.ToString());
        }

        protected override void ClimbUpClicked()
        {
            // GetAssemblyID gives 0 when the sequence has no assembly.
            if (m_oSequence != null)
                ClimbUp2?.Invoke(DisplayOptions.Assembly, GetAssemblyID().ToString(), m_oSequence.WorkOrderID.ToString());
        }
    }
}
