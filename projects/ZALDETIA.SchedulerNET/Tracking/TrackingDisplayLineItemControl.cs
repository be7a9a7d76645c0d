using System;
using System.Collections.Generic;
using System.Drawing;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.Tracking;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its caller (TrackingDisplayControl, whose designer names it here): a
    /// line item's work orders, a row each; opening one drills down to it, Up climbs to the sales order. Status,
    /// rework, back order (with their rights) and rush act on the chosen rows.</summary>
    public class TrackingDisplayLineItemControl : TrackingListView
    {
        private LineItem m_oLineItem;

        public event DrillUpDownEvent ClimbUp;
        public event DrillUpDownEvent DrillDown;
        public event MarkWorkOrderRushOrRemoveRush MarkWorkOrderRushOrRemoveRush;
        public event WorkOrdersEvent ChangeWOStatus;
        public event Rework ReworkWO;
        public event WorkOrderIDEvent MarkBackOrder;

        public TrackingDisplayLineItemControl() : base("Work Order", "Status", "Quantity", "Ship Date")
        {
        }

        public void Initialize(TrackingDataAccess da, bool ShowRefresh, Color AlternateRowColor, int ResolutionHeight, int ResolutionWidth,
            bool ChangeStatusAllowed, bool ConfirmingOrdersAllowed, bool ConfirmationProcess, string CapacityCompareType,
            bool CanMarkBackOrderOutsideOfShipping, bool EditWorkOrderAllowed, int ShipDateBufferDays)
        {
            m_oAlternateRowColor = AlternateRowColor;
            cmItems.Items.Clear();
            AddWorkOrderMenus(ChangeStatusAllowed, CanMarkBackOrderOutsideOfShipping, EditWorkOrderAllowed,
                wos => ChangeWOStatus?.Invoke(wos), id => MarkBackOrder?.Invoke(id), (id, rush) => MarkWorkOrderRushOrRemoveRush?.Invoke(id, rush));
            AddMenu("Rework...", () => { foreach (WorkOrder wo in Selected<WorkOrder>()) ReworkWO?.Invoke(wo.WorkOrderNumber, 0, 0); });
        }

        /// <summary>Shows the line item's work orders; none (null) empties the view.</summary>
        public void DisplayLineItem(LineItem li)
        {
            m_oLineItem = li;
            Clear(li == null ? string.Empty : "Line Item " + li + "  " + li.Description);
            if (li != null)
                foreach (WorkOrder wo in li.WorkOrders)
                    AddRow(wo, wo.WorkOrderNumber, wo.Status, wo.Quantity, wo.ShipDate.ToShortDateString());
        }

        public Guid GetQuoteID()
        {
            return m_oLineItem == null ? Guid.Empty : m_oLineItem.QuoteID;
        }

        public Guid GetLineItemID()
        {
            return m_oLineItem == null ? Guid.Empty : m_oLineItem.LineItemID;
        }

        protected override void ItemOpened(object Item)
        {
            DrillDown?.Invoke(DisplayOptions.WorkOrder, ((WorkOrder)Item).WorkOrderID.ToString());
        }

        protected override void ClimbUpClicked()
        {
            if (m_oLineItem != null)
                ClimbUp?.Invoke(DisplayOptions.SalesOrder, m_oLineItem.QuoteID.ToString());
        }
    }
}
