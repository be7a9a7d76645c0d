using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls for the item master's forecasting, counts and transfers.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>
        /// The part's forecast rows (Date, Qty, QtyType, PastDue, DocumentNumber) from the given date at the
        /// given locations; the server also hands back, as output parameters, the next purchase order and
        /// usage dates, the quantity on hand and the production and purchase quantities past due. The two
        /// flags are sent to the server as they are (no caller shows what they select).
        /// </summary>
        public virtual DataSet GetInventoryForecastDetails(string PartCode, bool Option1, DateTime FromDate, ref DateTime NextPODate,
            ref double Quantity, ref double ProductionPastDue, ref double POPastDue, List<int> BranchIDs, ref DateTime NextUsageDate, bool Option2)
        {
            using (SqlConnection connection = GetFENMEROConn())
            {
                SqlCommand command = Procedure(connection, "GetInventoryForecastDetails", "@PartCode", PartCode, "@Option1", Option1,
                    "@FromDate", FromDate, "@BranchIDs", BranchIDs == null ? null : string.Join(",", BranchIDs), "@Option2", Option2);
                SqlParameter nextPO = command.Parameters.Add("@NextPODate", SqlDbType.DateTime);
                SqlParameter quantity = command.Parameters.Add("@Quantity", SqlDbType.Float);
                SqlParameter productionPastDue = command.Parameters.Add("@ProductionPastDue", SqlDbType.Float);
                SqlParameter poPastDue = command.Parameters.Add("@POPastDue", SqlDbType.Float);
                SqlParameter nextUsage = command.Parameters.Add("@NextUsageDate", SqlDbType.DateTime);
                foreach (SqlParameter output in new[] { nextPO, quantity, productionPastDue, poPastDue, nextUsage })
                    output.Direction = ParameterDirection.Output;
                DataSet result = new DataSet();
                new SqlDataAdapter(command).Fill(result);
                if (nextPO.Value is DateTime) NextPODate = (DateTime)nextPO.Value;
                if (nextUsage.Value is DateTime) NextUsageDate = (DateTime)nextUsage.Value;
                if (quantity.Value != DBNull.Value) Quantity = Convert.ToDouble(quantity.Value);
                if (productionPastDue.Value != DBNull.Value) ProductionPastDue = Convert.ToDouble(productionPastDue.Value);
                if (poPastDue.Value != DBNull.Value) POPastDue = Convert.ToDouble(poPastDue.Value);
                return result;
            }
        }

        public virtual void DeleteInventoryCount(int InventoryCountID)
        {
            Execute("DeleteInventoryCount", "@InventoryCountID", InventoryCountID);
        }

        /// <summary>The adjustment reason of that name (null when there is none).</summary>
        public virtual ZALDETIA.InventoryManager.VarianceType GetReason(string VarianceName)
        {
            return GetAllReason().Find(reason => reason.VarianceName == VarianceName);
        }

        /// <summary>The item's costs through time (cost method, cost, effective date, who changed it), newest first.</summary>
        public virtual DataTable GetItemMasterCostHistory(int ItemMasterID)
        {
            return Query("GetItemMasterCostHistory", "@ItemMasterID", ItemMasterID);
        }

        /// <summary>The container's journal: the moves and quantity changes SaveContainerTransaction recorded, newest first.</summary>
        public virtual List<ZALDETIA.InventoryManager.ContainerTransaction> GetContainerTransaction(int ContainerID)
        {
            return FillList<ZALDETIA.InventoryManager.ContainerTransaction>(Query("GetContainerTransaction", "@ContainerID", ContainerID));
        }

        /// <summary>The vendors whose number, name and contact start with the texts given (an empty text matches any).</summary>
        public virtual List<ZALDETIA.InventoryManager.VendorSearchView> SearchVendor(ZALDETIA.InventoryManager.VendorSearchData Search)
        {
            return FillList<ZALDETIA.InventoryManager.VendorSearchView>(Query("SearchVendor", "@VendorNumber", Search.VendorNumber,
                "@Name", Search.Name, "@ContactName", Search.ContactName));
        }

        /// <summary>The transfer's header row as its printed form shows it.</summary>
        public virtual DataTable GetInventoryTransferForPrinting(int InventoryTransferID)
        {
            return Query("GetInventoryTransferForPrinting", "@InventoryTransferID", InventoryTransferID);
        }
    }
}
