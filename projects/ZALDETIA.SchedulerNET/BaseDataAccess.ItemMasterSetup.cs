// Written from their callers (229's SetupItemMaster and its reorder summary); in no part.
using System;
using System.Collections.Generic;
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
    }
}
