/*
 * Lists a work order's assemblies, one row each tagged with its Assembly object. Initialize builds
 * the context menu and DisplayWorkOrder fills the list and stores the work order in m_oWorkOrder.
 * Every menu action raises its event for that stored work order, not for the selected rows.
 * Opening a row drills down with both the assembly ID and the work order ID; Up climbs to the line
 * item.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET.Tracking;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its caller (TrackingDisplayControl, whose designer names it here): a
    /// work order's assemblies, a row each; opening one drills down to it (with the work order), Up climbs to the line
    /// item. Comment, status, back order (with their rights), rush and the chosen assembly's rework act on the work
    /// order.</summary>
    public class TrackingDisplayWorkOrderControl : TrackingListView
    {
        /// <summary>
        /// The work order on screen, or null; each menu action checks it before raising its event.
        /// </summary>
        private WorkOrder m_oWorkOrder;
        /// <summary>
        /// Read only when rows are built, so it must be set by Initialize before DisplayWorkOrder.
        /// </summary>
        private bool m_bShowAssemblyDescription;

        public event DrillUpDownEvent ClimbUp;
        /// <summary>
        /// Carries the assembly ID and then the work order ID.
        /// </summary>
        public event DrillUpDown2Event DrillDownAssembly;
        public event DrillUpDownEvent DrillDownAssemblySequence;
        public event PrintPaperworkForAssemblies PrintPaperworkForAssm;
        public event WorkOrderCommentEvent WOComment;
        public event ContainerEvent WOContainer;
        public event WorkOrdersEvent ChangeWOStatus;
        public event Rework ReworkAssm;
        public event MarkWorkOrderRushOrRemoveRush MarkWorkOrderRushOrRemoveRush;
        public event WorkOrderIDEvent MarkBackOrder;

        public TrackingDisplayWorkOrderControl() : base("Assembly", "Description")
        {
        }

        /// <summary>
        /// Clears the menu, then adds Comment, the entries the rights allow, and Rework last.
        /// </summary>
        public void Initialize(clsApplicationObject AppObject, TrackingDataAccess da, bool ShowRefresh, Color AlternateRowColor, int ResolutionHeight,
            int ResolutionWidth, string ConnectionString, bool DisplayCosting, bool ChangeStatusAllowed, bool ReturnTab, bool ConfirmingOrdersAllowed,
            bool ConfirmationProcess, string CapacityCompareType, bool UseWorkCalendar, bool BOMEditingAllowed, bool ReceiveReturnsAllowed,
            bool AffirmReturnsAllowed, bool UnAffirmReturnsAllowed, bool AdjustReturnsPricingAllowed, bool DealerSystem, string TerminalServerDatabaseDirectory,
            bool SharedAppFolderForTerminalServices, bool ShowAssemblyDescription, bool CanMarkBackOrderOutsideOfShipping, bool EditWorkOrderAllowed,
            int ShipDateBufferDays)
        {
            m_oAlternateRowColor = AlternateRowColor;
            m_bShowAssemblyDescription = ShowAssemblyDescription;
            cmItems.Items.Clear();
            AddMenu("Comment...", () => { if (m_oWorkOrder != null) WOComment?.Invoke(m_oWorkOrder); });
            if (ChangeStatusAllowed)
                AddMenu("Change Status...", () => { if (m_oWorkOrder != null) ChangeWOStatus?.Invoke(new List<WorkOrder> { m_oWorkOrder }); });
            if (CanMarkBackOrderOutsideOfShipping)
                AddMenu("Mark Back Order...", () => { if (m_oWorkOrder != null) MarkBackOrder?.Invoke(m_oWorkOrder.WorkOrderID); });
            if (EditWorkOrderAllowed)
                foreach (bool rush in new[] { true, false })
                    AddMenu(rush ? "Mark Rush" : "Remove Rush", () =>
                    {
                        // The prompt is skipped when no work order is shown; the event fires only
                        // on confirmation.
                        if (m_oWorkOrder != null && TrackingBusinessLogic.PromptForMarkAsRushOrRemoveRush(rush))
                            MarkWorkOrderRushOrRemoveRush?.Invoke(m_oWorkOrder.WorkOrderID, rush);
                    });
            // Sends the work order number and two zeros, whatever row is selected.
            AddMenu("Rework...", () => { if (m_oWorkOrder != null) ReworkAssm?.Invoke(m_oWorkOrder.WorkOrderNumber, 0, 0); });
        }

        /// <summary>Shows the work order's assemblies; none (null) empties the view.</summary>
        public void DisplayWorkOrder(WorkOrder wo)
        {
            m_oWorkOrder = wo;
            // Title is the number, two spaces, then the status.
            Clear(wo == null ? string.Empty : "Work Order " + wo.WorkOrderNumber + "  " + wo.Status);
            // A work order with null Assemblies shows the title over an empty list.
            if (wo != null && wo.Assemblies != null)
                foreach (Assembly assembly in wo.Assemblies)
                    AddRow(assembly, m_bShowAssemblyDescription ? assembly.AssemblyName + " " + assembly.Description : assembly.AssemblyName, assembly.Description);
        }

        /// <summary>
        /// These return Guid.Empty or 0 while nothing is shown.
        /// </summary>
        public Guid GetQuoteID()
        {
            return m_oWorkOrder == null ? Guid.Empty : m_oWorkOrder.QuoteID;
        }

        public Guid GetLineItemID()
        {
            return m_oWorkOrder == null ? Guid.Empty : m_oWorkOrder.LineItemID;
        }

        public int GetWorkOrderID()
        {
            return m_oWorkOrder == null ? 0 : m_oWorkOrder.WorkOrderID;
        }

        protected override void ItemOpened(object Item)
        {
            // Rows exist only after m_oWorkOrder was set non-null, and every tag is an Assembly,
            // so both casts and the dereference hold here.
            DrillDownAssembly?.Invoke(DisplayOptions.Assembly, ((Assembly)Item).AssemblyID.ToString(), m_oWorkOrder.WorkOrderID.ToString());
        }

        protected override void ClimbUpClicked()
        {
            // Climbs with the line item ID as a string.
            if (m_oWorkOrder != null)
                ClimbUp?.Invoke(DisplayOptions.LineItem, m_oWorkOrder.LineItemID.ToString());
        }
    }
}
