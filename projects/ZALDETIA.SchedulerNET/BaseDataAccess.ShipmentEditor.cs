using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the shipment editor (ZALDETIA.SchedulerNET.ShippingRevised's AddEditShipmentControl, ShipmentDetails,
    /// MoveWorkOrders and SplitWorkOrderIntoAssemblies). A call handed a connection runs on it; handed none, on its own.</summary>
    public partial class BaseDataAccess
    {
        private object ScalarOn(SqlConnection Connection, string procedure, params object[] parameters)
        {
            return Connection == null ? Scalar(procedure, parameters) : Procedure(Connection, procedure, parameters).ExecuteScalar();
        }

        private void ExecuteOn(SqlConnection Connection, string procedure, params object[] parameters)
        {
            if (Connection == null)
                Execute(procedure, parameters);
            else
                Procedure(Connection, procedure, parameters).ExecuteNonQuery();
        }

        /// <summary>The shipments of the IDs, each with its work order groups and its picked trailer (TruckObj, of its TruckingID).</summary>
        public virtual ShipmentList GetShipments(List<int> ShipmentIDs, SqlConnection Connection)
        {
            ShipmentList shipments = new ShipmentList();
            shipments.AddRange(FillList<Shipment>(Query("GetShipmentsByIDs", "@ShipmentIDs", string.Join(",", ShipmentIDs))));
            TruckList trucks = shipments.Any(s => s.TruckingID != 0) ? GetAllTrucks("0") : new TruckList();
            foreach (Shipment shipment in shipments)
            {
                shipment.WorkOrderGroups.AddRange(FillList<WorkOrderGroup>(Query("GetWorkOrderGroupsForShipment", "@ShipmentID", shipment.ID)));
                shipment.TruckObj = trucks.Find(t => t.ID == shipment.TruckingID);
            }
            return shipments;
        }

        public virtual Shipment GetShipment(int ShipmentID)
        {
            return GetShipments(new List<int> { ShipmentID }, null).FirstOrDefault();
        }

        /// <summary>Whether a shipment of the name exists.</summary>
        public virtual bool CheckShipmentName(string Name)
        {
            return Convert.ToInt32(Scalar("CheckShipmentName", "@Name", Name) ?? 0) > 0;
        }

        /// <summary>The drivers a shipment can be given.</summary>
        public virtual NameGUIDList GetDrivers()
        {
            NameGUIDList drivers = new NameGUIDList();
            drivers.AddRange(FillList<NameGUID>(Query("GetDrivers")));
            return drivers;
        }

        /// <summary>
        /// Puts the work orders on the shipment, in memory: an order joins the group of its line item on the shipment (a
        /// new group when there is none), which takes the order's customer, address, zone, method, drop and packaging;
        /// a split order adds its work order quantity to the group, an unsplit one is the whole line (its quantity). An
        /// order already in its group is not added twice. The groups changed are marked for saving (StatusUpdate).
        /// </summary>
        public virtual void AddWorkOrders(ref Shipment Shipment, WorkOrderList WorkOrders)
        {
            foreach (WorkOrder order in WorkOrders)
            {
                WorkOrderGroup group = Shipment.WorkOrderGroups.FirstOrDefault(g => g.LineItemID == order.LineItemID);
                if (group == null)
                {
                    group = new WorkOrderGroup
                    {
                        LineItemID = order.LineItemID, SplitFlag = order.SplitFlag, ClientID = order.ClientID, SalesOrderNumber = order.SalesOrderNumber,
                        LineNumber = order.LineNumber, WorkOrderGroupNumber = order.WorkOrderNumber, ContainerCode = order.ContainerCode,
                        ShippingName = order.ShippingName, ShipAddress1 = order.ShipAddress1, ShipAddress2 = order.ShipAddress2, ShipAddress3 = order.ShipAddress3,
                        ShippingCity = order.ShipCity, ShippingState = order.ShipState, ConfiguratorTypes = order.ConfiguratorType,
                        ManufacturingStatus = order.CurrentScheduledStatus, Ordering = Shipment.WorkOrderGroups.Count
                    };
                    Shipment.WorkOrderGroups.Add(group);
                }
                else if (group.WorkOrders.Any(o => o.WorkOrderID == order.WorkOrderID))
                {
                    continue;
                }
                double quantity = order.SplitFlag ? order.WorkOrderQty : order.Quantity;
                group.Quantity = group.SplitFlag ? group.Quantity + quantity : quantity;
                if (order.IsLoaded)
                    group.QuantityLoaded += quantity;
                group.ShipmentID = Shipment.ID;
                group.ShipmentNumber = Shipment.ShipmentNumber;
                group.ShippingZone2 = order.ShippingZone2;
                group.ShippingMethod = order.ShippingMethod2;
                group.DropNumber = order.DropNumber;
                group.PackagingName = order.PackagingName;
                group.PackagingWeight = order.PackagingWeight;
                group.StatusUpdate = true;
                order.WorkOrderGroupID = group.ID;
                order.ShipmentNumber = Shipment.ShipmentNumber;
                group.WorkOrders.Add(order);
            }
        }

        /// <summary>Takes the work orders out of the shipment's groups (in memory), with what AddWorkOrders added for them to a
        /// split group's quantity and to the quantity loaded, dropping a group left with none, so that they can be added again.</summary>
        public virtual void RemoveWorkOrderFromExistWorkOrderGroup(Shipment Shipment, WorkOrderList WorkOrders)
        {
            foreach (WorkOrder order in WorkOrders)
                foreach (WorkOrderGroup group in Shipment.WorkOrderGroups.ToList())
                    foreach (WorkOrder held in group.WorkOrders.FindAll(o => o.WorkOrderID == order.WorkOrderID))
                    {
                        double quantity = held.SplitFlag ? held.WorkOrderQty : held.Quantity;
                        group.Quantity -= group.SplitFlag ? quantity : 0;
                        group.QuantityLoaded -= held.IsLoaded ? quantity : 0;
                        if (group.WorkOrders.Remove(held) && group.WorkOrders.Count == 0)
                            Shipment.WorkOrderGroups.Remove(group);
                    }
        }

        /// <summary>Saves the shipment (ID 0: adds it, and it takes its new ID) with its picked trailer's ID (0 for a typed-in one)
        /// and its work order groups.</summary>
        public virtual void AddSmartShipment(Shipment Shipment, SqlConnection Connection)
        {
            Shipment.ID = Convert.ToInt32(ScalarOn(Connection, "AddSmartShipment", "@ID", Shipment.ID, "@ShipmentNumber", Shipment.ShipmentNumber,
                "@Name", Shipment.Name, "@Notes", Shipment.Notes, "@Status", (int)Shipment.Status, "@LoadDate", NullDate(Shipment.LoadDate),
                "@ShipDate", NullDate(Shipment.ShipDate), "@ReturnDate", NullDate(Shipment.ReturnDate), "@ShippingZoneID", Shipment.ShippingZoneID,
                "@ShippingMethodID", Shipment.ShippingMethodID, "@TrackingNumber", Shipment.TrackingNumber, "@WeightType", (int)Shipment.WeightType,
                "@IsFinishPlanning", Shipment.IsFinishPlanning, "@BranchID", Shipment.BranchID, "@ReceivingBranchID", Shipment.ReceivingBranchID,
                "@InternalShipmentStatus", (int)Shipment.InternalShipmentStatus, "@TruckingID", Shipment.TruckObj == null ? 0 : Shipment.TruckObj.ID, "@TrailerType", Shipment.TrailerType,
                "@TrailerCapacity", Shipment.TrailerCapacity, "@DockNumber", Shipment.DockNumber, "@DriverID", Shipment.DriverID));
            foreach (WorkOrderGroup group in Shipment.WorkOrderGroups)
            {
                group.ShipmentID = Shipment.ID;
                AddSmartWOGroup(group, Connection);
            }
        }

        private static object NullDate(DateTime Date)
        {
            return Date == DateTime.MinValue ? (object)null : Date;
        }

        /// <summary>Saves the work order group on its shipment (an empty ID: adds it, and it takes its new ID) with its work orders.</summary>
        public virtual void AddSmartWOGroup(WorkOrderGroup Group, SqlConnection Connection)
        {
            Group.ID = (Guid)(ScalarOn(Connection, "AddSmartWOGroup", "@ID", Group.ID, "@ShipmentID", Group.ShipmentID, "@LineItemID", Group.LineItemID,
                "@Ordering", Group.Ordering, "@DropNumber", Group.DropNumber, "@Quantity", Group.Quantity, "@QuantityLoaded", Group.QuantityLoaded,
                "@ShippingMethod", Group.ShippingMethod, "@ShippingZone", Group.ShippingZone2, "@WorkOrderIDs", string.Join(",", Group.WorkOrders.Select(o => o.WorkOrderID))));
            foreach (WorkOrder order in Group.WorkOrders)
                order.WorkOrderGroupID = Group.ID;
            Group.StatusUpdate = false;
        }

        /// <summary>Moves the groups to the shipment.</summary>
        public virtual void MoveWOGroupToDiffShipmentRevised(WorkOrderGroupList Groups, int ShipmentID, SqlConnection Connection)
        {
            foreach (WorkOrderGroup group in Groups)
                ExecuteOn(Connection, "MoveWOGroupToDiffShipment", "@WorkOrderGroupID", group.ID, "@ShipmentID", ShipmentID);
        }

        /// <summary>Takes the groups off their shipment (their work orders become unplanned).</summary>
        public virtual void RemoveWOGroupFromShipmentRevised(WorkOrderGroupList Groups, SqlConnection Connection)
        {
            foreach (WorkOrderGroup group in Groups)
                ExecuteOn(Connection, "RemoveWOGroupFromShipment", "@WorkOrderGroupID", group.ID);
        }

        public virtual void AddWorkOrdersHistory(int WorkOrderID, string ActivityType, string Description)
        {
            AddWorkOrdersHistory(WorkOrderID, ActivityType, Description, null, false);
        }

        /// <summary>Adds an entry to the work order's history (by the signed-in user).</summary>
        public virtual void AddWorkOrdersHistory(int WorkOrderID, string ActivityType, string Description, SqlConnection Connection, bool IsSystem)
        {
            ExecuteOn(Connection, "AddWorkOrdersHistory", "@WorkOrderID", WorkOrderID, "@ActivityType", ActivityType, "@Description", Description,
                "@UserID", User == null ? Guid.Empty : User.UserID, "@IsSystem", IsSystem);
        }

        /// <summary>As UpdatePackingSlipPrintedforWorkOrders, on the connection.</summary>
        public virtual void UpdatePackingSlipPrintedforWorkOrders(string WorkOrderGroups, string Printed, SqlConnection Connection)
        {
            ExecuteOn(Connection, "UpdatePackingSlipPrintedforWorkOrders", "@WorkOrderGroups", WorkOrderGroups, "@Printed", Printed);
        }

        /// <summary>Saves the work order's manifest and packing slip printed flags.</summary>
        public virtual void UpdateManifestPackingSlipPrintedforWorkOrders(WorkOrder WorkOrder)
        {
            Execute("UpdateManifestPackingSlipPrintedforWorkOrder", "@WorkOrderID", WorkOrder.WorkOrderID,
                "@ManifestPrinted", WorkOrder.WOManifestPrinted, "@PackingSlipPrinted", WorkOrder.WOPackingSlipPrinted);
        }

        public virtual bool CheckWorkOrderGrouphasReturns(Guid WorkOrderGroupID, SqlConnection Connection)
        {
            return Convert.ToInt32(ScalarOn(Connection, "CheckWorkOrderGroupHasReturns", "@WorkOrderGroupID", WorkOrderGroupID) ?? 0) > 0;
        }

        /// <summary>The drop number the client has on the quote's shipment; -1 when none.</summary>
        public virtual int GetClientDropNumber(Guid QuoteID, Guid ClientID)
        {
            object drop = Scalar("GetClientDropNumber", "@QuoteID", QuoteID, "@ClientID", ClientID);
            return drop == null || drop == DBNull.Value ? -1 : Convert.ToInt32(drop);
        }

        /// <summary>The number of each group's assemblies on its shipment, by group ID.</summary>
        public virtual IDictionary<Guid, int> GetCountOfAssembliesOnShipmentForWorkOrderGroup(IEnumerable<WorkOrderGroup> Groups)
        {
            return Query("GetCountOfAssembliesOnShipmentForWorkOrderGroups", "@WorkOrderGroupIDs", string.Join(",", Groups.Select(g => g.ID))).Rows.Cast<DataRow>()
                .ToDictionary(r => (Guid)r["WorkOrderGroupID"], r => Convert.ToInt32(r["AssemblyCount"]));
        }

        public virtual int GetParentBranchIDByQuoteID(Guid QuoteID)
        {
            return Convert.ToInt32(Scalar("GetParentBranchIDByQuoteID", "@QuoteID", QuoteID) ?? 0);
        }

        public virtual int GetParentBranchIDByBranchName(string BranchName)
        {
            return Convert.ToInt32(Scalar("GetParentBranchIDByBranchName", "@BranchName", BranchName) ?? 0);
        }

        public virtual WorkOrder GetWorkOrderByWorkOrderID(int WorkOrderID, SqlConnection Connection)
        {
            return GetWorkOrderByWorkOrderID(WorkOrderID);
        }

        /// <summary>The group's work orders with what the shipping conformation shows of them.</summary>
        public virtual WorkOrderList GetWorkOrdersForShippingConform(Guid WorkOrderGroupID)
        {
            return WorkOrderRows(Query("GetWorkOrdersForShippingConform", "@WorkOrderGroupID", WorkOrderGroupID));
        }

        public virtual WorkOrderList GetWorkOrdersForWorkOrderGroup(Guid WorkOrderGroupID)
        {
            return WorkOrderRows(Query("GetWorkOrdersForWorkOrderGroup", "@WorkOrderGroupID", WorkOrderGroupID));
        }

        /// <summary>The back order reason and comment the user gave the work order in the move dialog (none: nothing is saved).</summary>
        public virtual void AddBackOrderReasonToWorkOrders(WorkOrder WorkOrder, int ShipmentID)
        {
            if (WorkOrder.BackOrderReasonID > 0 || !string.IsNullOrEmpty(WorkOrder.BackOrderComment))
                AddBackOrderReasonToWorkOrders(new List<int> { WorkOrder.WorkOrderID }, WorkOrder.BackOrderReasonID, WorkOrder.BackOrderComment, ShipmentID);
        }

        /// <summary>Marks the work order loaded (or not); IsLoaded takes the state stored.</summary>
        public virtual void UpdateWOLoadStatus(WorkOrder WorkOrder, ref bool IsLoaded)
        {
            IsLoaded = Convert.ToBoolean(Scalar("UpdateWorkOrderLoadStatus", "@WorkOrderID", WorkOrder.WorkOrderID, "@IsLoaded", IsLoaded) ?? IsLoaded);
        }

        /// <summary>Marks the group's work orders of the line item on the shipment loaded (or not), the first Quantity of them.</summary>
        public virtual void UpdateWOLoadStatus(Guid WorkOrderGroupID, Guid LineItemID, ref bool IsLoaded, int ShipmentNumber, int Quantity)
        {
            IsLoaded = Convert.ToBoolean(Scalar("UpdateWorkOrderGroupLoadStatus", "@WorkOrderGroupID", WorkOrderGroupID, "@LineItemID", LineItemID, "@IsLoaded", IsLoaded,
                "@ShipmentNumber", ShipmentNumber, "@Quantity", Quantity) ?? IsLoaded);
        }

        public virtual void UpdateWODropNumber(Guid WorkOrderGroupID, int DropNumber)
        {
            Execute("UpdateWODropNumber", "@WorkOrderGroupID", WorkOrderGroupID, "@DropNumber", DropNumber);
        }

        public virtual void UpdatePackagingWorkOrders(WorkOrder WorkOrder)
        {
            Execute("UpdatePackagingWorkOrder", "@WorkOrderID", WorkOrder.WorkOrderID, "@PackagingID", WorkOrder.PackagingID,
                "@Weight", WorkOrder.Weight, "@TotalWeight", WorkOrder.TotalWeight);
        }

        public virtual void UpdatePackagingWorkOrders(Guid WorkOrderGroupID, int PackagingID)
        {
            Execute("UpdatePackagingWorkOrderGroup", "@WorkOrderGroupID", WorkOrderGroupID, "@PackagingID", PackagingID);
        }

        /// <summary>The quote of the number, without its line items.</summary>
        public virtual DataSet GetQuoteInfoByQuoteNumber(string QuoteNumber)
        {
            return GetQuoteInfoByQuoteNumber(QuoteNumber, false);
        }

        /// <summary>The packaging types (PackagingID, Name, Weight).</summary>
        public virtual DataTable GetPackagingTypes()
        {
            return Query("GetPackagingTypes");
        }

        /// <summary>The work orders ready to ship that are on no shipment yet (the shipment editor's picker).</summary>
        public virtual WorkOrderList GetWorkOrdersToShip()
        {
            return WorkOrderRows(Query("GetWorkOrdersToShip"));
        }
    }
}
