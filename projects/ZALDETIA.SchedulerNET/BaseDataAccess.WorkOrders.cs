using System;
using System.Collections;
using System.Data;
using System.Linq;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the work order manager (ZALDETIA.SchedulerNET): splitting, statuses and dates of work orders.</summary>
    public partial class BaseDataAccess
    {
        private static string WorkOrderIDs(WorkOrderList WorkOrders)
        {
            return string.Join(",", WorkOrders.Select(o => o.WorkOrderID));
        }

        private static string LineItemIDs(WorkOrderList WorkOrders)
        {
            return string.Join(",", WorkOrders.Select(o => o.LineItemID));
        }

        private static WorkOrderList WorkOrderRows(DataTable Rows)
        {
            WorkOrderList orders = new WorkOrderList();
            foreach (DataRow row in Rows.Rows)
                orders.Add(FillObject<WorkOrder>(row));
            return orders;
        }

        /// <summary>Whether the line item is made to order.</summary>
        public virtual bool IsItemMTO(Guid LineItemID)
        {
            return Convert.ToBoolean(Scalar("IsItemMTO", "@LineItemID", LineItemID) ?? false);
        }

        public virtual bool IsInternalRequisitionSendToManufacturing(Guid LineItemID)
        {
            return Convert.ToBoolean(Scalar("IsInternalRequisitionSendToManufacturing", "@LineItemID", LineItemID) ?? false);
        }

        /// <summary>Whether the line item's split flag is set.</summary>
        public virtual bool IsWorkOrderSplit(Guid LineItemID)
        {
            return Convert.ToBoolean(Scalar("IsWorkOrderSplit", "@LineItemID", LineItemID) ?? false);
        }

        /// <summary>Whether split work orders of the line item are stored.</summary>
        public virtual bool IsWorkOrderSplitExist(Guid LineItemID)
        {
            return Convert.ToBoolean(Scalar("IsWorkOrderSplitExist", "@LineItemID", LineItemID) ?? false);
        }

        public virtual void UpdateSplitFlag(Guid LineItemID, bool SplitFlag)
        {
            Execute("UpdateSplitFlag", "@LineItemID", LineItemID, "@SplitFlag", SplitFlag);
        }

        /// <summary>Stores a split work order: a new record when its ID is 0, else an update of the split of that ID.</summary>
        public virtual void AddSplitWorkOrder(WorkOrder Order, bool Tracking)
        {
            Execute("AddSplitWorkOrder", "@WorkOrderID", Order.WorkOrderID, "@LineItemID", Order.LineItemID, "@WorkOrderNumber", Order.WorkOrderNumber,
                "@WorkOrderIndex", Order.WorkOrderIndex, "@WorkOrderQty", Order.WorkOrderQty, "@Tracking", Tracking);
        }

        /// <summary>The stored splits of the line item, in their order.</summary>
        public virtual WorkOrderInfoList GetWorkOrderIDs(Guid LineItemID)
        {
            WorkOrderInfoList splits = new WorkOrderInfoList();
            splits.AddRange(FillList<WorkOrderInfo>(Query("GetWorkOrderIDs", "@LineItemID", LineItemID)));
            return splits;
        }

        public virtual WorkOrderList GetSplitWorkOrdersForTracking(Guid LineItemID)
        {
            return WorkOrderRows(Query("GetSplitWorkOrdersForTracking", "@LineItemID", LineItemID));
        }

        /// <summary>
        /// Splits the work order into pieces of the quantities given (the first stays with the order):
        /// the order keeps the first as its own quantity (WorkOrderQty; Quantity stays its line item's),
        /// and the new work order, the order's copy with the second, is returned.
        /// </summary>
        public virtual WorkOrder SplitWorkOrders(ref WorkOrder Order, ArrayList Quantities)
        {
            object id = Scalar("SplitWorkOrders", "@WorkOrderID", Order.WorkOrderID, "@LineItemID", Order.LineItemID,
                "@Quantities", string.Join(",", Quantities.ToArray()));
            WorkOrder newOrder = Order.CloneMe();
            Order.WorkOrderQty = Convert.ToDouble(Quantities[0]);
            newOrder.WorkOrderQty = Convert.ToDouble(Quantities[1]);
            newOrder.WorkOrderID = Convert.ToInt32(id);
            return newOrder;
        }

        /// <summary>The work orders whose stored date of the kind differs from the date.</summary>
        public virtual WorkOrderList GetWorkOrdersWithChangedShipDate(WorkOrderList WorkOrders, DateTime Date, ShipDateCheckTypes CheckType)
        {
            return WorkOrderRows(Query("GetWorkOrdersWithChangedShipDate", "@LineItemIDs", LineItemIDs(WorkOrders), "@Date", Date, "@CheckType", (int)CheckType));
        }

        /// <summary>Queues the customer communication of the work orders' new ship dates.</summary>
        public virtual void SendWorkOrdersToShipDateComQueue(WorkOrderList WorkOrders, string Notes)
        {
            foreach (WorkOrder order in WorkOrders)
                Execute("SendWorkOrderToShipDateComQueue", "@LineItemID", order.LineItemID, "@WorkOrderID", order.WorkOrderID, "@Notes", Notes);
        }

        /// <summary>Sets the actual ship date (else the plan ship date) of the work orders.</summary>
        public virtual void SetShipDate(WorkOrderList WorkOrders, DateTime Date, bool ActualShipDate, string Notes)
        {
            Execute("SetShipDate", "@LineItemIDs", LineItemIDs(WorkOrders), "@WorkOrderIDs", WorkOrderIDs(WorkOrders), "@Date", Date,
                "@ActualShipDate", ActualShipDate, "@Notes", Notes);
        }

        public virtual void SetCompletionDate(WorkOrderList WorkOrders, DateTime Date)
        {
            Execute("SetCompletionDate", "@LineItemIDs", LineItemIDs(WorkOrders), "@WorkOrderIDs", WorkOrderIDs(WorkOrders), "@Date", Date);
        }

        public virtual void SetLoadDate(WorkOrderList WorkOrders, DateTime Date)
        {
            Execute("SetLoadDate", "@LineItemIDs", LineItemIDs(WorkOrders), "@WorkOrderIDs", WorkOrderIDs(WorkOrders), "@Date", Date);
        }

        public virtual void SetStartDate(WorkOrderList WorkOrders, DateTime Date)
        {
            Execute("SetStartDate", "@LineItemIDs", LineItemIDs(WorkOrders), "@WorkOrderIDs", WorkOrderIDs(WorkOrders), "@Date", Date);
        }

        /// <summary>The line item's stored value of the kind as text; null when none is stored.</summary>
        public virtual string GetWorkOrderValue(Guid LineItemID, GetWorkOrderValueType ValueType)
        {
            object value = Scalar("GetWorkOrderValue", "@LineItemID", LineItemID, "@ValueType", (int)ValueType);
            return value == null || value == DBNull.Value ? null : Convert.ToString(value);
        }

        /// <summary>Whether the work order is on a closed shipment.</summary>
        public virtual bool IsInClosedShipment(int WorkOrderID)
        {
            return Convert.ToBoolean(Scalar("IsInClosedShipment", "@WorkOrderID", WorkOrderID) ?? false);
        }

        /// <summary>Changes the status of the order (its line item's work orders) from the old to the new one, and records the change.</summary>
        public virtual void UpdateScheduledStatus(WorkOrder Order, ScheduledStatus OldStatus, ScheduledStatus NewStatus)
        {
            Execute("UpdateScheduledStatus", "@LineItemID", Order.LineItemID, "@OldStatus", (int)OldStatus, "@NewStatus", (int)NewStatus,
                "@UserID", User == null ? Guid.Empty : User.UserID);
            Order.CurrentScheduledStatus = NewStatus;
        }

        public void UpdateScheduledStatus(WorkOrder Order, ScheduledStatus NewStatus)
        {
            UpdateScheduledStatus(Order, Order.CurrentScheduledStatus, NewStatus);
        }

        /// <summary>Changes the status of the one split work order.</summary>
        public virtual void UpdateScheduledStatusSplitWO(int WorkOrderID, ScheduledStatus OldStatus, ScheduledStatus NewStatus)
        {
            Execute("UpdateScheduledStatusSplitWO", "@WorkOrderID", WorkOrderID, "@OldStatus", (int)OldStatus, "@NewStatus", (int)NewStatus,
                "@UserID", User == null ? Guid.Empty : User.UserID);
        }

        /// <summary>The name of the released production run holding the line item; "None" when none does.</summary>
        public virtual string GetReleasedProductionRunForLineItem(Guid LineItemID)
        {
            object name = Scalar("GetReleasedProductionRunForLineItem", "@LineItemID", LineItemID);
            return name == null || name == DBNull.Value ? "None" : Convert.ToString(name);
        }

        public virtual void RemoveWorkOrderFromProductionRunByName(WorkOrder Order, string ProductionRunName)
        {
            Execute("RemoveWorkOrderFromProductionRunByName", "@LineItemID", Order.LineItemID, "@ProductionRunName", ProductionRunName);
        }

        /// <summary>
        /// Scans a work order number (a "%" matches any text; null with the sales order's quote
        /// instead) as complete with the status given at the location, and returns the work orders
        /// it completed.
        /// </summary>
        public virtual WorkOrderInfoList ScanWorkOrderAsComplete(Guid UserID, Guid MachineID, string WorkOrderNumber, string Location, string SubLocation,
            bool UpdateChildAssemblies, int Status, int SectionsComplete, Guid? QuoteID, int? UpdateQuantity, bool UpdateStatus, bool FromShipping,
            bool FromQueue, string ShipmentNumber, string AssemblyInstanceNumber, string PartSequenceNumber, bool Report, bool FromWorkOrderManager = false)
        {
            WorkOrderInfoList completed = new WorkOrderInfoList();
            completed.AddRange(FillList<WorkOrderInfo>(Query("ScanWorkOrderAsComplete", "@UserID", UserID, "@MachineID", MachineID,
                "@WorkOrderNumber", WorkOrderNumber, "@Location", Location, "@SubLocation", SubLocation, "@UpdateChildAssemblies", UpdateChildAssemblies,
                "@Status", Status, "@SectionsComplete", SectionsComplete, "@QuoteID", QuoteID, "@UpdateQuantity", UpdateQuantity,
                "@UpdateStatus", UpdateStatus, "@FromShipping", FromShipping, "@FromQueue", FromQueue, "@ShipmentNumber", ShipmentNumber,
                "@AssemblyInstanceNumber", AssemblyInstanceNumber, "@PartSequenceNumber", PartSequenceNumber, "@Report", Report,
                "@FromWorkOrderManager", FromWorkOrderManager)));
            return completed;
        }

        public virtual ShippingMethodList GetShippingMethods()
        {
            ShippingMethodList methods = new ShippingMethodList();
            methods.AddRange(FillList<ShippingMethod>(Query("GetShippingMethods")));
            return methods;
        }
    }
}
