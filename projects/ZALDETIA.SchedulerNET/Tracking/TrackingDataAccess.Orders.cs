using System.Data;
using ZALDETIA.TrackingShared;

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Written from its caller (TrackingDisplayControl): TrackingDataAccess's calls that
    /// return the scheduler's own sales order and shipment (ZALDETIA.SchedulerNET's, in this assembly, which TrackingShared can't
    /// reference), by stored procedures of their names; the row fills the model by column name.</summary>
    public static class TrackingDataAccessOrders
    {
        public static SalesOrder GetSalesOrderNumBased(this TrackingDataAccess da, string SalesOrderNumber)
        {
            return Read<SalesOrder>(da.Query("GetSalesOrderNumBased", "@SalesOrderNumber", SalesOrderNumber.Trim()));
        }

        public static SalesOrder GetSalesOrderIDBased(this TrackingDataAccess da, System.Guid QuoteID)
        {
            return Read<SalesOrder>(da.Query("GetSalesOrderIDBased", "@QuoteID", QuoteID));
        }

        /// <summary>The shipment of the number with its work orders (a second result set, one group a sales order); null when there is none.</summary>
        public static Shipment GetShipmentByShipmentNumber(this TrackingDataAccess da, int ShipmentNumber)
        {
            DataSet result = da.QuerySet("GetShipmentByShipmentNumber", "@ShipmentNumber", ShipmentNumber);
            Shipment shipment = result.Tables.Count == 0 ? null : Read<Shipment>(result.Tables[0]);
            if (shipment != null && result.Tables.Count > 1)
            {
                shipment.WorkOrderGroups = new TormeVex.Scheduling.WorkOrderGroupList();
                foreach (DataRow row in result.Tables[1].Rows)
                {
                    TormeVex.Scheduling.WorkOrder wo = TrackingDataAccess.Fill(new TormeVex.Scheduling.WorkOrder(), row);
                    TormeVex.Scheduling.WorkOrderGroup group = shipment.WorkOrderGroups.Find(g => g.SalesOrderNumber == wo.SalesOrderNumber);
                    if (group == null)
                    {
                        group = new TormeVex.Scheduling.WorkOrderGroup { SalesOrderNumber = wo.SalesOrderNumber, WorkOrders = new TormeVex.Scheduling.WorkOrderList() };
                        shipment.WorkOrderGroups.Add(group);
                    }
                    group.WorkOrders.Add(wo);
                }
            }
            return shipment;
        }

        private static T Read<T>(DataTable table) where T : new()
        {
            return table.Rows.Count == 0 ? default(T) : TrackingDataAccess.Fill(new T(), table.Rows[0]);
        }
    }
}
