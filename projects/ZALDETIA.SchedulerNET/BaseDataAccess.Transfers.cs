using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's inventory transfer calls (ZALDETIA.SchedulerNET's InventoryTransfer) and those of the
    /// unload container scan (ZALDETIA.SchedulerNET's FormScanUnloadContainer).</summary>
    public partial class BaseDataAccess
    {
        public virtual int GetNextInventoryTransferNumber()
        {
            return Convert.ToInt32(Scalar("GetNextInventoryTransferNumber"));
        }

        /// <summary>The transfer's header row (none when there is no such transfer).</summary>
        public virtual DataTable GetInventoryTransfer(int InventoryTransferID)
        {
            return Query("GetInventoryTransfer", "@InventoryTransferID", InventoryTransferID);
        }

        /// <summary>The transfer's item lines, a row each.</summary>
        public virtual DataTable GetItemTransfer(int InventoryTransferID)
        {
            return Query("GetItemTransfer", "@InventoryTransferID", InventoryTransferID);
        }

        /// <summary>Saves the transfer's header; a new one (ID 0) gets the ID the server gives it.</summary>
        public virtual void SaveInventoryTransfer(InventoryTransferData Transfer)
        {
            Transfer.InventoryTransferID = Convert.ToInt32(Scalar("SaveInventoryTransfer", "@InventoryTransferID", Transfer.InventoryTransferID,
                "@InventoryTransferNumber", Transfer.InventoryTransferNumber, "@Status", (int)Transfer.Status, "@DateCreated", Transfer.DateCreated,
                "@BranchFrom", Transfer.BranchFrom, "@BranchTo", Transfer.BranchTo, "@LocationFrom", Transfer.LocationFrom, "@LocationTo", Transfer.LocationTo,
                "@SubLocationFrom", Transfer.SubLocationFrom, "@SubLocationTo", Transfer.SubLocationTo, "@Container", Transfer.Container,
                "@Description", Transfer.Description, "@IsContainerFrom", Transfer.IsContainerFrom, "@IsContainerTo", Transfer.IsContainerTo,
                "@ContainerCodeFrom", Transfer.ContainerCodeFrom, "@ContainerCodeTo", Transfer.ContainerCodeTo));
        }

        public virtual void SaveItemTransfer(int InventoryTransferID, ItemTransferData Item)
        {
            Execute("SaveItemTransfer", "@InventoryTransferID", InventoryTransferID, "@ItemMasterID", Item.ItemMasterID, "@ItemType", (int)Item.ItemType,
                "@Quantity", Item.Quantity, "@Notes", Item.Notes, "@PurchaseLotID", Item.PurchaseLotID, "@UnitID", Item.UnitID);
        }

        public virtual void DeleteItemTransfer(int InventoryTransferID, ItemTransferData Item)
        {
            Execute("DeleteItemTransfer", "@InventoryTransferID", InventoryTransferID, "@ItemMasterID", Item.ItemMasterID, "@ItemType", (int)Item.ItemType);
        }

        /// <summary>Moves the part's quantity as the transfer's change from OldStatus to its status calls for
        /// (out of the source when transfered, into the target when received, back when cancelled).</summary>
        public virtual void TransferPart(ItemTransferView Item, InventoryTransferData Transfer, InventoryTransferStatus OldStatus)
        {
            Execute("TransferPart", "@InventoryTransferID", Transfer.InventoryTransferID, "@ItemMasterID", Item.ItemMasterID, "@Quantity", Item.Quantity,
                "@PurchaseLotID", Item.PurchaseLotID, "@OldStatus", (int)OldStatus, "@Status", (int)Transfer.Status, "@BranchFrom", Transfer.BranchFrom,
                "@BranchTo", Transfer.BranchTo, "@LocationFrom", Transfer.LocationFrom, "@LocationTo", Transfer.LocationTo,
                "@IsContainerFrom", Transfer.IsContainerFrom, "@IsContainerTo", Transfer.IsContainerTo, "@UserID", User == null ? Guid.Empty : User.UserID);
        }

        /// <summary>Stores the item's on-hand quantity in its container.</summary>
        public virtual void UpdateAddContainerToItems(ItemContainer Item)
        {
            Execute("UpdateAddContainerToItems", "@ContainerID", Item.ContainerID, "@ItemID", Item.ItemID, "@ItemType", (int)Item.ItemType, "@QtyOnHand", Item.QtyOnHand);
        }

        /// <summary>Puts the quantity of the item into the container, coming from FromID.</summary>
        public virtual void SaveContainerToItem(int ItemID, int ContainerID, ItemTypeInventoryTransfer ItemType, double Quantity, int FromID)
        {
            Execute("SaveContainerToItem", "@ItemID", ItemID, "@ContainerID", ContainerID, "@ItemType", (int)ItemType, "@Quantity", Quantity, "@FromID", FromID);
        }

        /// <summary>The IDs of every container inside the container, at any depth.</summary>
        public virtual List<int> GetChildContainerIDs(int ContainerID)
        {
            return Query("GetChildContainerIDs", "@ContainerID", ContainerID).Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r[0])).ToList();
        }

        /// <summary>The locations of the branch.</summary>
        public virtual BranchList GetAllLocation(int ParentBranchID)
        {
            BranchList locations = new BranchList();
            locations.AddRange(FillList<ZALDETIA.InventoryManager.Branch>(Query("GetAllLocationOfBranch", "@ParentBranchID", ParentBranchID)));
            return locations;
        }

        /// <summary>The parts in the container (not the sequences, work orders or containers it holds).</summary>
        public virtual List<ItemContainer> GetPartsInContainer(int ContainerID)
        {
            return GetAllItemsForContainer(ContainerID).Where(i => i.ItemType == ItemTypeInventoryTransfer.Part).ToList();
        }

        /// <summary>Takes the items out of their containers, leaving them at the location of the name.</summary>
        public virtual void RemoveItemContainers(List<ItemContainer> Items, string LocationName)
        {
            foreach (ItemContainer item in Items)
                Execute("RemoveItemContainer", "@ContainerID", item.ContainerID, "@ItemID", item.ItemID, "@ItemType", (int)item.ItemType, "@LocationName", LocationName);
        }

        /// <summary>Takes the item out of the container, leaving it at the location of the name (its own location when null or empty).</summary>
        public virtual void DeleteContainerItem(int ContainerID, int ItemID, int LocationID, string LocationName, ItemTypeInventoryTransfer ItemType)
        {
            Execute("DeleteContainerItem", "@ContainerID", ContainerID, "@ItemID", ItemID, "@LocationID", LocationID, "@LocationName", LocationName, "@ItemType", (int)ItemType);
        }
    }
}
