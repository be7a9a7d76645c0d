using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using TormeVex;
using ZALDETIA.InventoryManager;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's calls of the container form (FormContainer) and its dialogs.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The locations of both kinds (parent branches when ParentBranch).</summary>
        public virtual BranchList GetAllLocation(bool ParentBranch)
        {
            return GetAllLocation(ParentBranch, 0);
        }

        /// <summary>The parent branch of the location (IsLocation), or the branch of the ID; null when there is none.</summary>
        public virtual ZALDETIA.InventoryManager.Branch GetParentBranch(int BranchID, bool IsLocation)
        {
            DataTable table = Query("GetParentBranch", "@BranchID", BranchID, "@IsLocation", IsLocation);
            return table.Rows.Count == 0 ? null : FillObject<ZALDETIA.InventoryManager.Branch>(table.Rows[0]);
        }

        /// <summary>The ID of the location's parent branch (IsLocation), or of the branch; 0 when there is none.</summary>
        public virtual int GetParentBranchID(int BranchID, bool IsLocation)
        {
            ZALDETIA.InventoryManager.Branch branch = GetParentBranch(BranchID, IsLocation);
            return branch == null ? 0 : branch.BranchID;
        }

        public virtual List<ContainerType> GetAllContainerTypes()
        {
            return FillList<ContainerType>(Query("GetAllContainerTypes"));
        }

        /// <summary>Adds the type (ContainerTypeID 0) or saves its name, prefix and last number.</summary>
        public virtual void SaveContainerType(ContainerType Type)
        {
            object id = Scalar("SaveContainerType", "@ContainerTypeID", Type.ContainerTypeID, "@Name", Type.Name, "@Prefix", Type.Prefix, "@Number", Type.Number);
            if (Type.ContainerTypeID == 0 && id != null && id != DBNull.Value)
                Type.ContainerTypeID = Convert.ToInt32(id);
        }

        public virtual List<Container> GetAllActiveContainers()
        {
            return GetContainerList(null, null, true);
        }

        /// <summary>The containers (only the active ones when IsActiveOnly), all but the one of the code
        /// UsedContainer; FlagExist, when given, keeps only those that hold items (true) or none (false).</summary>
        public virtual List<Container> GetContainerList(string UsedContainer, bool? FlagExist, bool IsActiveOnly)
        {
            return FillList<Container>(Query("GetContainerList", "@UsedContainer", UsedContainer, "@FlagExist", FlagExist, "@IsActiveOnly", IsActiveOnly));
        }

        /// <summary>The container holding the work order's assembly sequence (null when none does).</summary>
        public virtual ContainerWithQuantity GetContainerByAssemblyInstanceID(int AssemblyInstanceID)
        {
            DataTable table = Query("GetContainerByAssemblyInstanceID", "@AssemblyInstanceID", AssemblyInstanceID);
            return table.Rows.Count == 0 ? null : FillObject<ContainerWithQuantity>(table.Rows[0]);
        }

        public virtual ContainerWithQuantity GetContainerByWorkOrderID(int WorkOrderID)
        {
            DataTable table = Query("GetContainerByWorkOrderID", "@WorkOrderID", WorkOrderID);
            return table.Rows.Count == 0 ? null : FillObject<ContainerWithQuantity>(table.Rows[0]);
        }

        /// <summary>Stores the item's quantity in its container, at the location.</summary>
        public virtual void UpdateAddContainerToItems(int ItemID, int ContainerID, ItemTypeInventoryTransfer ItemType, double QtyOnHand, int LocationID, string Code)
        {
            Execute("UpdateAddContainerToItems", "@ContainerID", ContainerID, "@ItemID", ItemID, "@ItemType", (int)ItemType, "@QtyOnHand", QtyOnHand,
                "@LocationID", LocationID, "@Code", Code);
        }

        public virtual bool IsLocationAssociatedToItem(int ItemMasterID, int BranchID)
        {
            return Convert.ToInt32(Scalar("IsLocationAssociatedToItem", "@ItemMasterID", ItemMasterID, "@BranchID", BranchID) ?? 0) > 0;
        }

        /// <summary>Adds the item to the location.</summary>
        public virtual void SaveItemLocation(ItemLocation Location)
        {
            Execute("SaveItemLocation", "@ItemMasterID", Location.ItemMasterID, "@BranchID", Location.BranchID, "@BinLocation", Location.BinLocation,
                "@DefaultLocation", Location.DefaultLocation, "@IsActive", Location.IsActive);
        }

        /// <summary>The item's record at the location with its parent branch's name; null when the item is not kept there.</summary>
        public virtual ItemLocation GetItemLocationWithParentBranch(int ItemMasterID, int LocationID)
        {
            DataTable table = Query("GetItemLocationWithParentBranch", "@ItemMasterID", ItemMasterID, "@LocationID", LocationID);
            return table.Rows.Count == 0 ? null : FillObject<ItemLocation>(table.Rows[0]);
        }

        /// <summary>The default reports of the type.</summary>
        public virtual ArrayList GetDefaultReports(SchedulerActiveReportTypes Type, clsUser User)
        {
            return GetAllScheduleDefaultActiveReports(User, Type);
        }

        /// <summary>Adjusts an item's quantities at a location and records the inventory transaction, in the form the
        /// container form calls: the documents the move belongs to (each may be null) and the sub-location taken from.</summary>
        public virtual void UpdateItemLocationAndInventoryTransaction(int ItemMasterID, int BranchID, double OrderedQuantityAdjustment,
            double OnHandQuantityAdjustment, double CommittedQuantityAdjustment, double AvailableQuantityAdjustment, double WIPQuantityAdjustment,
            double AllocatedQuantityAdjustment, double BackOrderedQuantityAdjustment, string Comment, int? WorkOrderInstanceID, int? POInventoryInstanceID,
            int? ContainerID, int? LinkedContainerID, Guid? JobID, Guid? MoveID, int? AssemblyInstanceID, int? POTransferID, int? ToolPoolID,
            Guid UserID, string Comments, InventoryTransactionDocType DocumentType, TransactionSources Source, UpdateSubLocationInfo subLocationInfo = null)
        {
            Execute("UpdateItemLocationAndInventoryTransaction",
                "@ItemMasterID", ItemMasterID, "@BranchID", BranchID, "@OrderedQuantityAdjustment", OrderedQuantityAdjustment,
                "@OnHandQuantityAdjustment", OnHandQuantityAdjustment, "@CommittedQuantityAdjustment", CommittedQuantityAdjustment,
                "@AvailableQuantityAdjustment", AvailableQuantityAdjustment, "@WIPQuantityAdjustment", WIPQuantityAdjustment,
                "@AllocatedQuantityAdjustment", AllocatedQuantityAdjustment, "@BackOrderedQuantityAdjustment", BackOrderedQuantityAdjustment,
                "@Comment", Comment, "@WorkOrderInstanceID", WorkOrderInstanceID, "@POInventoryInstanceID", POInventoryInstanceID,
                "@ContainerID", ContainerID, "@LinkedContainerID", LinkedContainerID, "@JobID", JobID, "@MoveID", MoveID,
                "@AssemblyInstanceID", AssemblyInstanceID, "@POTransferID", POTransferID, "@ToolPoolID", ToolPoolID, "@UserID", UserID,
                "@Comments", Comments, "@DocumentType", (int)DocumentType, "@Source", (int)Source,
                "@SubLocationID", subLocationInfo == null ? null : subLocationInfo.SubLocationID);
        }
    }
}
