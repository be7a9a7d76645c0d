// Written from their callers (ZALDETIA.SchedulerNET's SetupItemMaster and its reorder summary; ZALDETIA.InventoryManager's inventory screen, MasterControlInventory, and the dialogs it opens).
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    public partial class BaseDataAccess
    {
        /// <summary>The purchase order new purchased parts are added to (the item master's purchase order command).</summary>
        public virtual string GetActivePurchaseOrderID()
        {
            return Convert.ToString(Scalar("GetActivePurchaseOrderID"));
        }

        public virtual void DeleteInventoryItem(int ItemMasterID)
        {
            Execute("DeleteInventoryItem", "@ItemMasterID", ItemMasterID);
        }

        /// <summary>After an item is saved, its units that restrict quantities are brought in line with its units of measure.</summary>
        public virtual void UpdateRestrictiveQuantityUnitsForItemMaster(int ItemMasterID)
        {
            Execute("UpdateRestrictiveQuantityUnitsForItemMaster", "@ItemMasterID", ItemMasterID);
        }

        /// <summary>The item groups, as a combo box lists them (the item editor's group choice).</summary>
        public virtual List<InventoryItemGroup> GetAllInventoryItemGroupsComboBox()
        {
            return FillList<InventoryItemGroup>(Query("GetAllInventoryItemGroupsComboBox"));
        }

        public virtual List<InventoryItem> GetInventoryItemsBelowReorderPoint()
        {
            return FillList<InventoryItem>(Query("GetInventoryItemsBelowReorderPoint"));
        }

        /// <summary>The inventory work-in-process report's data, written as XML to the file (a group, a location or 0 for all).</summary>
        public virtual bool GenerateReportInventoryWIPXml(ref string XmlFile, int ResolutionWidth, int ResolutionHeight, int GroupID, int BranchID)
        {
            QuerySet("GenerateReportInventoryWIPXml", "@GroupID", GroupID, "@BranchID", BranchID).WriteXml(XmlFile);
            return true;
        }

        /// <summary>The committed inventory report's data (present or future deliveries), written as XML to the file.</summary>
        public virtual bool GenerateReportInventoryCommittedXml(ref string XmlFile, byte CommittedDelPending, int ResolutionWidth, int ResolutionHeight, int GroupID, int BranchID)
        {
            QuerySet("GenerateReportInventoryCommittedXml", "@CommittedDelPending", CommittedDelPending, "@GroupID", GroupID, "@BranchID", BranchID).WriteXml(XmlFile);
            return true;
        }

        /// <summary>A group and, with IncludeItems, its items (the procedure's second result).</summary>
        public virtual InventoryItemGroup GetInventoryItemGroup(int GroupID, bool IncludeItems)
        {
            DataSet result = QuerySet("GetInventoryItemGroup", "@GroupID", GroupID, "@IncludeItems", IncludeItems);
            InventoryItemGroup group = result.Tables[0].Rows.Count == 0 ? new InventoryItemGroup { GroupID = GroupID } : FillObject<InventoryItemGroup>(result.Tables[0].Rows[0]);
            if (IncludeItems && result.Tables.Count > 1)
                group.AddRange(FillList<InventoryItem>(result.Tables[1]));
            return group;
        }

        public virtual List<TormeVex.ActiveReport> GetAllActiveReportsInv(SqlConnection Connection)
        {
            return FillList<TormeVex.ActiveReport>(QueryOn(Connection, "GetAllActiveReportsInv"));
        }

        /// <summary>Classifies the items by their usage between the two dates.</summary>
        public virtual void UpdateInventoryClassification(DateTime StartDate, DateTime EndDate)
        {
            Execute("UpdateInventoryClassification", "@StartDate", StartDate, "@EndDate", EndDate);
        }

        /// <summary>The manufactured item masters (ID, Code, CostMethod, MultilevelBom, Cost) whose costs the rollup recomputes.</summary>
        public virtual DataSet GetAllItemMastersManufactured()
        {
            return QuerySet("GetAllItemMastersManufactured");
        }

        /// <summary>Saves the rows the rollup changed.</summary>
        public virtual void SaveAllItemMastersManufactured(DataSet ItemMasters)
        {
            foreach (DataRow row in ItemMasters.Tables[0].Rows)
                if (row.RowState == DataRowState.Modified)
                    Execute("SaveItemMasterCost", "@ItemMasterID", row["ID"], "@Cost", row["Cost"]);
        }

        public virtual void InsertItemMasterCostHistoryItem(string ItemMasterID, CostMethods CostMethod, double Cost)
        {
            Execute("InsertItemMasterCostHistoryItem", "@ItemMasterID", ItemMasterID, "@CostMethod", (int)CostMethod, "@Cost", Cost);
        }

        public virtual TormeVex.VendorLimitedInfoList GetAllVendorsLimitedInfo(int VendorID)
        {
            TormeVex.VendorLimitedInfoList vendors = new TormeVex.VendorLimitedInfoList();
            vendors.AddRange(FillList<TormeVex.Inventory.VendorLimitedInfo>(Query("GetAllVendorsLimitedInfo", "@VendorID", VendorID)));
            return vendors;
        }

        public virtual DataTable GetOpenInventoryTransferRequests()
        {
            return Query("GetOpenInventoryTransferRequests");
        }

        /// <summary>
        /// The item master set-up's save: the item's fields by the stored procedure SaveItemMaster (the parameters ZALDETIA.SchedulerNET's older
        /// layer passes it), the ID it returns taken by a new item and its locations, then each location (SaveItemLocation).
        /// </summary>
        public virtual void SaveInventoryItem(InventoryItem Original, InventoryItem Modified)
        {
            object id = Scalar("SaveItemMaster", "@IMID", Modified.ItemID, "@GroupID", Modified.GroupID, "@Code", Modified.Code, "@Category", Modified.Category,
                "@ItemType", Modified.ItemType, "@Description", Modified.Description, "@UOM", Modified.UnitOfStock, "@ResellUOM", Modified.UnitOfResell,
                "@PurchaseUOM", Modified.UnitOfPurchase, "@RUOMConvFactor", Modified.RUOMConversionFactor, "@PUOMConvFactor", Modified.PUOMConversionFactor,
                "@CostMethod", (int)Modified.CostMethod, "@Cost", Modified.Cost, "@PurchaseCost", Modified.PurchaseCost, "@ReorderPoint", Modified.ReorderPoint,
                "@UsagePerWeek", Modified.UsagePerWeek, "@PurchaseLeadTime", Modified.PurchaseLeadTime,
                "@MaxOrderQuantity", Modified.MaximumOrderQuantity == double.MaxValue ? (object)DBNull.Value : Modified.MaximumOrderQuantity,
                "@SalesTax", (int)Modified.SalesTax, "@PurchaseTax", (int)Modified.PurchaseTax, "@Perpetual", Modified.Perpetual, "@Resell", Modified.Resell,
                "@Purchase", Modified.Purchase, "@SpecialOrder", Modified.SpecialOrder, "@ResellPrice", Modified.ResellPrice, "@ResellLeadTime", Modified.ResellLeadTime,
                "@QuantityCanHaveDecimal", Modified.AllowDecimalInResellQty, "@Length", Modified.Length, "@WasteFactor", Modified.WasteFactor,
                "@Field1", Modified.ExtraField1, "@Field2", Modified.ExtraField2, "@Weight", Modified.Weight, "@Volume", Modified.Volume,
                "@HasOwner", Modified.HasOwner, "@OwnerName", Modified.OwnerName, "@PurchaseDescription1", Modified.PurchaseDescription1,
                "@PurchaseDescription2", Modified.PurchaseDescription2, "@Planner", Modified.Planner, "@Class", Modified.Class,
                "@InventoryMethod", (int)Modified.InventoryMethod, "@MultiLevelBOM", Modified.MultilevelBOM, "@IsDeleted", Modified.IsDeleted,
                "@Manufactured", Modified.Manufactured, "@UnitDrawing", Modified.UnitDrawing, "@Internal", Modified.Internal,
                "@BrandID", Modified.BrandID > 0 ? (object)Modified.BrandID : DBNull.Value, "@AutoGenerated", Modified.AutoGenerated);
            if (id != null && id != DBNull.Value)
            {
                Modified.ItemID = Convert.ToInt32(id);
                foreach (ItemLocation location in Modified.ItemLocations)
                    location.ItemMasterID = Modified.ItemID;
            }
            foreach (ItemLocation location in Modified.ItemLocations)
                SaveItemLocation(location);
        }

        public virtual void SaveInventoryItemGroup(InventoryItemGroup Group)
        {
            Execute("SaveInventoryItemGroup", "@GroupID", Group.GroupID, "@Name", Group.Name);
        }
    }
}
