using System;
using System.Collections.Generic;
using System.Drawing;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using ZALDETIA.SchedulerNET.Tracking;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its caller (TrackingDisplayControl, whose designer names it here): a
    /// sales order's line items, a row each; opening one drills down to it. Unlock (with the right), attributes and
    /// rush act on the chosen rows.</summary>
    public class TrackingDisplaySalesOrderControl : TrackingListView
    {
        private TrackingDataAccess m_oDataAccess;
        private SalesOrder m_oSalesOrder;

        public event DrillUpDownEvent DrillDown;
        public event LineItemsEvent UnlockLI;
        public event LineItemsEvent LaunchAttributes;
        public event MarkWorkOrderRushOrRemoveRush MarkWorkOrderRushOrRemoveRush;
        public event EventHandler OnRefresh;

        public TrackingDisplaySalesOrderControl() : base("Line Item", "Description", "Work Orders")
        {
        }

        public void Initialize(TrackingDataAccess da, bool UnLockLIAllowed, Color AlternateRowColor, bool DisplayBackorderQuantity,
            bool EnableForceSoTagPoolPrebilledFiltering, bool ShowAggregateQuoteStatuses, bool EditWorkOrderAllowed, bool ShowRefresh)
        {
            m_oDataAccess = da;
            m_oAlternateRowColor = AlternateRowColor;
            cmItems.Items.Clear();
            if (UnLockLIAllowed)
                AddMenu("Unlock Line Item", () => UnlockLI?.Invoke(Selected<LineItem>()));
            AddMenu("Attributes...", () => LaunchAttributes?.Invoke(Selected<LineItem>()));
            if (EditWorkOrderAllowed)
            {
                AddMenu("Mark Rush", () => Rush(true));
                AddMenu("Remove Rush", () => Rush(false));
            }
            if (ShowRefresh)
                AddMenu("Refresh", () => OnRefresh?.Invoke(this, EventArgs.Empty));
        }

        /// <summary>Shows the sales order's line items; none (null) empties the view.</summary>
        public void DisplaySalesOrder(SalesOrder so)
        {
            m_oSalesOrder = so;
            Clear(so == null ? string.Empty : "Sales Order " + so.SalesOrderNumber + "  " + so.ClientName);
            if (so == null)
                return;
            foreach (LineItem item in m_oDataAccess.GetLineItemsForSalesOrder(so.QuoteID))
            {
                item.SalesOrderNumber = so.SalesOrderNumber;
                AddRow(item, item.ToString(), item.Description, item.WorkOrders.Count);
            }
        }

        public void SelectHighlightedItemonListView(Guid LineItemID)
        {
            SelectRow(item => ((LineItem)item).LineItemID == LineItemID);
        }

        public Guid GetQuoteID()
        {
            return m_oSalesOrder == null ? Guid.Empty : m_oSalesOrder.QuoteID;
        }

        /// <summary>Every work order of the chosen line items, once the user confirms.</summary>
        private void Rush(bool MarkAsRush)
        {
            if (TrackingBusinessLogic.PromptForMarkAsRushOrRemoveRush(MarkAsRush))
                foreach (LineItem item in Selected<LineItem>())
                    foreach (WorkOrder wo in item.WorkOrders)
                        MarkWorkOrderRushOrRemoveRush?.Invoke(wo.WorkOrderID, MarkAsRush);
        }

        protected override void ItemOpened(object Item)
        {
            DrillDown?.Invoke(DisplayOptions.LineItem, ((LineItem)Item).LineItemID.ToString());
        }

        /// <summary>The sales order is the top level.</summary>
        protected override void ClimbUpClicked()
        {
        }
    }
}
