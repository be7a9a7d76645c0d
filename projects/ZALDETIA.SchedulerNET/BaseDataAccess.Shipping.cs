using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the load-to-shipment scan (ZALDETIA.SchedulerNET's FormLoadWorkOrderToShipment).
    /// The calls handed a connection run on it, so that one scan's updates share it.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The shipments in any of the statuses.</summary>
        public virtual ShipmentList GetShipments(ShipmentStatus[] Statuses)
        {
            ShipmentList shipments = new ShipmentList();
            shipments.AddRange(FillList<Shipment>(Query("GetShipments", "@Statuses", string.Join(",", Statuses.Select(s => ((int)s).ToString())))));
            return shipments;
        }

        /// <summary>The shipment's work orders, a row each (WorkOrderID, WONumber, ContainerCode, LineItemID,
        /// ConfiguratorType, IsLoaded, CreditHold...).</summary>
        public virtual DataTable GetShipmentWorkOrders(Shipment Shipment)
        {
            return Query("GetShipmentWorkOrders", "@ShipmentID", Shipment.ID);
        }

        public virtual DateTime GetServerTime(SqlConnection Connection)
        {
            return Convert.ToDateTime(Procedure(Connection, "GetServerTime").ExecuteScalar());
        }

        /// <summary>Marks the work order loaded (or not) on the shipment at the date.</summary>
        public virtual void UpdateWOLoadStatus(int WorkOrderID, bool IsLoaded, ConfiguratorTypes ConfiguratorType, DateTime ActualCompletedDate, int ShipmentID, SqlConnection Connection)
        {
            Procedure(Connection, "UpdateWOLoadStatus", "@WorkOrderID", WorkOrderID, "@IsLoaded", IsLoaded, "@ConfiguratorType", (int)ConfiguratorType,
                "@ActualCompletedDate", ActualCompletedDate, "@ShipmentID", ShipmentID).ExecuteNonQuery();
        }

        /// <summary>Records a scan's change of a load status in the scanning history.</summary>
        public virtual void AddScanningHistoryUpdateLoadStatus(string Action, string ActionDetail, string TableName, int RecordID, bool OldStatus, bool NewStatus, SqlConnection Connection)
        {
            Procedure(Connection, "AddScanningHistoryUpdateLoadStatus", "@Action", Action, "@ActionDetail", ActionDetail, "@TableName", TableName, "@RecordID", RecordID,
                "@OldStatus", OldStatus, "@NewStatus", NewStatus, "@UserID", User == null ? Guid.Empty : User.UserID).ExecuteNonQuery();
        }

        /// <summary>Works out the shipment's status from what is loaded on it, stores it and returns it (a ShipmentStatus).</summary>
        public virtual int UpdateShipmentStatus(SqlConnection Connection, int ShipmentID)
        {
            return Convert.ToInt32(ScalarOn(Connection, "UpdateShipmentStatus", "@ShipmentID", ShipmentID));
        }

        public virtual bool IsAllOrdersLoadedToShipment(int ShipmentID)
        {
            return Convert.ToBoolean(Scalar("IsAllOrdersLoadedToShipment", "@ShipmentID", ShipmentID));
        }

        /// <summary>Completes the shipment (its work orders too when AssembliesStatus); Selection says what
        /// becomes of what is not loaded (moved to MoveToShipmentID when MoveToShipment).</summary>
        public virtual void MarkShipmentCompleted(Guid UserID, Guid MachineID, int ShipmentID, bool AssembliesStatus, CompleteShipmentSelection Selection, int MoveToShipmentID)
        {
            Execute("MarkShipmentCompleted", "@UserID", UserID, "@MachineID", MachineID, "@ShipmentID", ShipmentID, "@AssembliesStatus", AssembliesStatus,
                "@Selection", (int)Selection, "@MoveToShipmentID", MoveToShipmentID);
        }

        /// <summary>The assembly of the sequence number planned on the shipment of the number; null when there is none.</summary>
        public virtual AssemblySequence GetAssemblySequenceBySequenceNumber(int SequenceNumber, int ShipmentNumber)
        {
            return FillList<AssemblySequence>(Query("GetAssemblySequenceBySequenceNumber", "@SequenceNumber", SequenceNumber, "@ShipmentNumber", ShipmentNumber)).FirstOrDefault();
        }

        /// <summary>Marks the assembly sequence loaded (or not) on the shipment, with its child assemblies when LoadChildren.</summary>
        public virtual void UpdateAssemblySequenceLoadStatus(int SequenceNumber, Guid LineItemID, int ShipmentID, bool IsLoaded, Guid UserID, Guid MachineID, bool LoadChildren)
        {
            Execute("UpdateAssemblySequenceLoadStatus", "@SequenceNumber", SequenceNumber, "@LineItemID", LineItemID, "@ShipmentID", ShipmentID, "@IsLoaded", IsLoaded,
                "@UserID", UserID, "@MachineID", MachineID, "@LoadChildren", LoadChildren);
        }
    }
}
