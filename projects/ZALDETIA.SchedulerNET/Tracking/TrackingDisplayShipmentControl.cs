using System;
using System.Drawing;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using ZALDETIA.SchedulerNET.Tracking;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its caller (TrackingDisplayControl, whose designer names it here): a
    /// shipment's work orders (of its work order groups), a row each; opening one drills down to it.</summary>
    public class TrackingDisplayShipmentControl : TrackingListView
    {
        private WorkOrder m_oSelected;

        public event DrillUpDownEvent DrillDown;

        public TrackingDisplayShipmentControl() : base("Sales Order", "Work Order", "Status")
        {
        }

        public void Initialize(TrackingDataAccess da, Color AlternateRowColor)
        {
            m_oAlternateRowColor = AlternateRowColor;
        }

        /// <summary>Shows the shipment's work orders; none (null) empties the view.</summary>
        public void DisplayShipment(Shipment shp)
        {
            m_oSelected = null;
            Clear(shp == null ? string.Empty : "Shipment " + shp.ShipmentNumber + "  " + shp.Name);
            if (shp == null || shp.WorkOrderGroups == null)
                return;
            foreach (WorkOrderGroup group in shp.WorkOrderGroups)
                if (group.WorkOrders != null)
                    foreach (WorkOrder wo in group.WorkOrders)
                        AddRow(wo, wo.SalesOrderNumber, wo.WorkOrderNumber, wo.Status);
        }

        /// <summary>The sales order of the chosen (else the first) work order.</summary>
        public Guid GetQuoteID()
        {
            WorkOrder wo = m_oSelected ?? (lvItems.Items.Count > 0 ? (WorkOrder)lvItems.Items[0].Tag : null);
            return wo == null ? Guid.Empty : wo.QuoteID;
        }

        protected override void ItemOpened(object Item)
        {
            m_oSelected = (WorkOrder)Item;
            DrillDown?.Invoke(DisplayOptions.WorkOrder, m_oSelected.WorkOrderID.ToString());
        }

        /// <summary>The shipment is the top level.</summary>
        protected override void ClimbUpClicked()
        {
        }
    }
}
