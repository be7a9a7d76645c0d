using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A work order or line item the packing slip is filtered by (ZALDETIA.SchedulerNET.ShippingRevised's Paperwork): a split order by its work order ID, another by its line item ID.</summary>
    public class OrderFilter
    {
        public bool SplitFlag { get; set; }
        public string ItemID { get; set; }
    }

    /// <summary>The scheduler data access's calls of the shipping report selection and its packing slip (ZALDETIA.SchedulerNET.ShippingRevised's ShippingReportSelection and Paperwork).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>How a caller's connection is opened; both kinds open a new connection to the scheduler database, which the caller disposes.</summary>
        public enum DatabaseConnectionOption
        {
            NewConnection,
            OpenConnectionUsingDataReader
        }

        public virtual SqlConnection GetConnection(DatabaseConnectionOption Option)
        {
            return GetCalnovioConn();
        }

        public virtual string GetContainerCodeForLineItem(Guid WorkOrderGroupID, SqlConnection Connection)
        {
            return Convert.ToString(Procedure(Connection, "GetContainerCodeForLineItem", "@WorkOrderGroupID", WorkOrderGroupID).ExecuteScalar());
        }

        public virtual string GetWorkOrderNumberForLineItem(Guid LineItemID, SqlConnection Connection)
        {
            return Convert.ToString(Procedure(Connection, "GetWorkOrderNumberForLineItem", "@LineItemID", LineItemID).ExecuteScalar());
        }

        public virtual bool IsWorkOrderSplit(Guid LineItemID, SqlConnection Connection)
        {
            object split = Procedure(Connection, "IsWorkOrderSplit", "@LineItemID", LineItemID).ExecuteScalar();
            return split != null && split != DBNull.Value && Convert.ToBoolean(split);
        }

        /// <summary>As GetBranch with the branch's number.</summary>
        public virtual DataTable GetBranch(int BranchID)
        {
            return GetBranch(BranchID.ToString());
        }

        public virtual List<AssemblySequence> GetAssemblySequencesByWorkOrderNumber(string WorkOrderNumber)
        {
            return FillList<AssemblySequence>(Query("GetAssemblySequencesByWorkOrderNumber", "@WorkOrderNumber", WorkOrderNumber));
        }

        /// <summary>Fills the view with the orders in any of the statuses that the filters select (shown or not, as Show says), leaving out
        /// the work orders already listed and keeping to the orders given.</summary>
        public virtual void GetOrdersWithStatus(IView View, List<ScheduledStatus> Statuses, FilterList Filters, byte Show, List<int> ExistWorkOrders, List<OrderFilter> Orders)
        {
            FillViewItems(View, Query("GetOrdersWithStatusFiltered", "@Statuses", string.Join(",", Statuses.Select(s => (int)s)),
                "@Filters", string.Join(";", Filters.Select(f => (int)f.Type + "=" + f.Value)), "@Show", Show, "@ExistWorkOrders", string.Join(",", ExistWorkOrders ?? new List<int>()),
                "@SplitWorkOrderIDs", string.Join(",", Orders.Where(o => o.SplitFlag).Select(o => o.ItemID)),
                "@LineItemIDs", string.Join(",", Orders.Where(o => !o.SplitFlag).Select(o => o.ItemID))), WorkOrderTag);
        }

        /// <summary>Marks the work order groups that the condition selects (as "WorkOrderGroupID in('<id1>','<id2>')") printed; Printed names the
        /// flag ("ManifestPrinted=1" or "PackingSlipPrinted=1").</summary>
        public virtual void UpdatePackingSlipPrintedforWorkOrders(string WorkOrderGroups, string Printed)
        {
            Execute("UpdatePackingSlipPrintedforWorkOrders", "@WorkOrderGroups", WorkOrderGroups, "@Printed", Printed);
        }

        /// <summary>The quote's ship date communication document (XML).</summary>
        public virtual string GetShipDateCommunicationXML(Guid QuoteID, bool Changed)
        {
            return Convert.ToString(Scalar("GetShipDateCommunicationXML", "@QuoteID", QuoteID, "@Changed", Changed));
        }

        /// <summary>The driver's phone, mobile phone and email.</summary>
        public virtual DriverData GetDriverInfo(Guid DriverID)
        {
            return FillList<DriverData>(Query("GetDriverInfo", "@DriverID", DriverID)).FirstOrDefault() ?? new DriverData();
        }
    }
}
