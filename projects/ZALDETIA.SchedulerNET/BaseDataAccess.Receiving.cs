using System;
using System.Data;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's purchase order receiving calls (the receiving scan).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The purchase order with this number, with its parts when IncludePurchasedParts; null when there is none.</summary>
        public virtual PurchaseOrderInfo GetPurchaseOrder(string PurchaseOrderNumber, bool IncludePurchasedParts)
        {
            DataTable table = Query("GetPurchaseOrderInfoByNumber", "@PurchaseOrderNumber", PurchaseOrderNumber);
            if (table.Rows.Count == 0)
                return null;
            PurchaseOrderInfo order = FillObject<PurchaseOrderInfo>(table.Rows[0]);
            if (IncludePurchasedParts)
                order.PurchasedParts = FillList<PurchasedPartInfo>(Query("GetPurchasedPartsInfo", "@PurchaseOrderID", order.PurchaseOrderID));
            return order;
        }

        /// <summary>Receives a quantity of a purchased parts group into the branch (and sub-location, when given); the group's
        /// status after it (the status handed in when the server returns none).</summary>
        public virtual PurchasedPartStatusEnum ReceivePurchasedPartGroup(int PurchasedPartsGroupsID, double ReceivingQuantity, PurchasedPartStatusEnum Status, string PurchaseOrderID, int BranchID, int? SubLocationID)
        {
            object status = Scalar("ReceivePurchasedPartGroup", "@PurchasedPartsGroupsID", PurchasedPartsGroupsID, "@ReceivingQuantity", ReceivingQuantity,
                "@Status", (int)Status, "@PurchaseOrderID", PurchaseOrderID, "@BranchID", BranchID, "@SubLocationID", SubLocationID);
            return status == null || status == DBNull.Value ? Status : (PurchasedPartStatusEnum)Convert.ToInt32(status);
        }
    }
}
