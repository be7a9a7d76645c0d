using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using TormeVex;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls for the item master's forecasting, counts and transfers, and its editor's (written from their callers).</summary>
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

        // The item master editor's calls (AddEditItemMaster, its location tabs and dialogs).
        /// <summary>The item's labor, overhead and material costing (a new costing when it has none).</summary>
        public virtual clsLaborCosting GetLaborCosting(int ItemMasterID)
        {
            DataTable table = Query("GetLaborCosting", "@ItemMasterID", ItemMasterID);
            return table.Rows.Count == 0 ? new clsLaborCosting() : FillObject<clsLaborCosting>(table.Rows[0]);
        }

        public virtual void SaveLaborCosting(clsLaborCosting LaborCosting, int ItemMasterID)
        {
            Execute("SaveLaborCosting", "@ItemMasterID", ItemMasterID, "@MaterialCost", LaborCosting.MaterialCost, "@LaborCost", LaborCosting.LaborCost,
                "@OverheadCost", LaborCosting.OverheadCost, "@OverheadPercentage", LaborCosting.OverheadPercentage, "@OverheadCostMethod", (byte)LaborCosting.OverheadCostMethod);
        }

        /// <summary>Whether an item master already has the code.</summary>
        public virtual bool IsPartCodeExist(string Code)
        {
            return Convert.ToInt32(Scalar("IsPartCodeExist", "@Code", Code) ?? 0) > 0;
        }

        public virtual List<string> GetCategories()
        {
            return Query("GetItemMasterCategories").Rows.Cast<DataRow>().Select(row => Convert.ToString(row[0])).ToList();
        }

        public virtual List<string> GetAvailablePlanners()
        {
            return Query("GetAvailablePlanners").Rows.Cast<DataRow>().Select(row => Convert.ToString(row[0])).ToList();
        }

        public virtual List<InventoryItemType> GetItemTypesToList()
        {
            return FillList<InventoryItemType>(Query("GetItemTypes"));
        }

        /// <summary>Whether the signed-in user may use the PK tools (the parts tree).</summary>
        public virtual bool UserCanAccessPKTools
        {
            get { return User != null && Convert.ToBoolean(Scalar("UserCanAccessPKTools", "@UserID", User.UserID) ?? false); }
        }

        /// <summary>The brands (BrandID, DisplayName, BrandStatus), the inactive ones too when asked.</summary>
        public virtual DataSet GetAllBrands(bool ActiveOnly)
        {
            return QuerySet("GetAllBrands", "@ActiveOnly", ActiveOnly);
        }

        /// <summary>The resell discounts (DiscountID, DisplayName).</summary>
        public virtual DataTable GetDiscounts()
        {
            return Query("GetDiscounts");
        }

        public virtual InventoryItemLimitedInfo GetInventoryItemLimitedInfo(int ItemMasterID)
        {
            DataTable table = Query("GetInventoryItemLimitedInfo", "@ItemMasterID", ItemMasterID);
            return table.Rows.Count == 0 ? null : FillObject<InventoryItemLimitedInfo>(table.Rows[0]);
        }

        public virtual bool ItemHasAnyPurchaseLots(int ItemMasterID)
        {
            return Convert.ToInt32(Scalar("ItemHasAnyPurchaseLots", "@ItemMasterID", ItemMasterID) ?? 0) > 0;
        }

        /// <summary>The multi-level bills of a BOM's XML (read here, no server call).</summary>
        public virtual List<MultilevelBomWrapper> GetMultiLevelBomFromXml(string BomXml)
        {
            return MultilevelBom.GetMultilevelBillOfMaterialsForLine(BomXml);
        }

        /// <summary>The cost of the item's multi-level BOM: its parts' costs as the server maps them.</summary>
        public virtual double GetItemMasterBomPartMappingCost(string Code, string BomXml)
        {
            return Convert.ToDouble(Scalar("GetItemMasterBomPartMappingCost", "@Code", Code, "@BomXml", BomXml) ?? 0.0);
        }

        public virtual void UpdateItemMasterBomPartMapping(string Code, string BomXml)
        {
            Execute("UpdateItemMasterBomPartMapping", "@Code", Code, "@BomXml", BomXml);
        }

        public virtual void RemoveBomPartMapping(string Code)
        {
            Execute("RemoveBomPartMapping", "@Code", Code);
        }

        public virtual void UpdatePurchaseLotUsageAndLifoFifoCost(int ItemMasterID, int PurchaseLotID, bool IncludeUnreceived)
        {
            Execute("UpdatePurchaseLotUsageAndLifoFifoCost", "@ItemMasterID", ItemMasterID, "@PurchaseLotID", PurchaseLotID, "@IncludeUnreceived", IncludeUnreceived);
        }

        /// <summary>The item's cost history row of the cost method in force at the date (a Cost column).</summary>
        public virtual DataSet GetItemMasterCostHistoryItem(int ItemMasterID, CostMethods CostMethod, DateTime AsOf)
        {
            return QuerySet("GetItemMasterCostHistoryItem", "@ItemMasterID", ItemMasterID, "@CostMethod", (byte)CostMethod, "@AsOf", AsOf);
        }

        public virtual void DeleteItemLocation(int ItemMasterID, int BranchID)
        {
            Execute("DeleteItemLocation", "@ItemMasterID", ItemMasterID, "@BranchID", BranchID);
        }

        /// <summary>Sets the item's scrap quantity at every location to 0.</summary>
        public virtual void ResetScrapQuantity(int ItemMasterID)
        {
            Execute("ResetScrapQuantity", "@ItemMasterID", ItemMasterID);
        }

        /// <summary>The item's sub locations with stock (the label's).</summary>
        public virtual List<SubLocationForItem> GetSubLocationsForItem(int ItemMasterID)
        {
            return FillList<SubLocationForItem>(Query("GetSubLocationsForItem", "@ItemMasterID", ItemMasterID, "@IncludeEmpty", false));
        }

        // InventoryBusinessLogic (the internal requisition's quote).
        /// <summary>The date less the days and hours; DateTime.MinValue when the date is unset or the result falls outside the calendar.</summary>
        public virtual DateTime SafeSubtractDate(DateTime Date, int Days, int Hours)
        {
            if (Date == DateTime.MinValue) return DateTime.MinValue;
            try { return Date.AddDays(-Days).AddHours(-Hours); }
            catch (ArgumentOutOfRangeException) { return DateTime.MinValue; }
        }

        public virtual void UpdateInternalRequisitionPartLineItemID(string IRNumber, InventoryItem Item, Guid LineItemID, Guid LineItemMasterID, SqlConnection Connection)
        {
            Procedure(Connection, "UpdateInternalRequisitionPartLineItemID", "@IRNumber", IRNumber, "@ItemMasterID", Item.ItemID,
                "@LineItemID", LineItemID, "@LineItemMasterID", LineItemMasterID).ExecuteNonQuery();
        }

        public virtual void UpdateQuoteStatusToPending(string QuoteID, SqlConnection Connection)
        {
            Procedure(Connection, "UpdateQuoteStatusToPending", "@QuoteID", QuoteID).ExecuteNonQuery();
        }

        /// <summary>Adjusts an item's quantities at a location and records the transaction, in the form the requisition
        /// calls: its quantities (reserved, on hand, available, committed, WIP, on order, scrap), the quote line it orders
        /// and the requisition, on the connection given.</summary>
        public virtual void UpdateItemLocationAndInventoryTransaction(int ItemMasterID, int BranchID, double ReservedQuantityAdjustment,
            double OnHandQuantityAdjustment, double AvailableQuantityAdjustment, double CommittedQuantityAdjustment, double WIPQuantityAdjustment,
            double OrderedQuantityAdjustment, double ScrapQuantityAdjustment, string Comment, int? WorkOrderInstanceID, int? POInventoryInstanceID,
            int? ContainerID, int? LinkedContainerID, Guid? LineItemID, Guid? LineItemMasterID, int? AssemblyInstanceID, int? POTransferID, int? ToolPoolID,
            Guid UserID, string Comments, InventoryTransactionDocType DocumentType, TransactionSources Source, SqlConnection Connection, int internalRequisitionId)
        {
            Procedure(Connection, "UpdateItemLocationAndInventoryTransaction",
                "@ItemMasterID", ItemMasterID, "@BranchID", BranchID, "@ReservedQuantityAdjustment", ReservedQuantityAdjustment,
                "@OnHandQuantityAdjustment", OnHandQuantityAdjustment, "@AvailableQuantityAdjustment", AvailableQuantityAdjustment,
                "@CommittedQuantityAdjustment", CommittedQuantityAdjustment, "@WIPQuantityAdjustment", WIPQuantityAdjustment,
                "@OrderedQuantityAdjustment", OrderedQuantityAdjustment, "@ScrapQuantityAdjustment", ScrapQuantityAdjustment, "@Comment", Comment,
                "@WorkOrderInstanceID", WorkOrderInstanceID, "@POInventoryInstanceID", POInventoryInstanceID, "@ContainerID", ContainerID,
                "@LinkedContainerID", LinkedContainerID, "@LineItemID", LineItemID, "@LineItemMasterID", LineItemMasterID,
                "@AssemblyInstanceID", AssemblyInstanceID, "@POTransferID", POTransferID, "@ToolPoolID", ToolPoolID, "@UserID", UserID,
                "@Comments", Comments, "@DocumentType", (int)DocumentType, "@Source", (int)Source, "@InternalRequisitionID", internalRequisitionId).ExecuteNonQuery();
        }
    }
}
