// Written from their callers (229's SetupItemMaster and its reorder summary; 226's inventory screen, MasterControlInventory, and the dialogs it opens); in no part.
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

        public virtual void SaveInventoryItemGroup(InventoryItemGroup Group)
        {
            Execute("SaveInventoryItemGroup", "@GroupID", Group.GroupID, "@Name", Group.Name);
        }
    }
}
