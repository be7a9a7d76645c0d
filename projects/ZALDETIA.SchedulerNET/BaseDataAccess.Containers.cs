using System;
using System.Collections.Generic;
using System.Data;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The scheduler data access's container calls (the container scan forms).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The container of the code; null when there is none.</summary>
        public virtual Container GetContainerByCode(string ContainerCode)
        {
            DataTable table = Query("GetContainerByCode", "@ContainerCode", ContainerCode);
            return table.Rows.Count == 0 ? null : FillObject<Container>(table.Rows[0]);
        }

        /// <summary>The ID of the location (IsLocation) or active container of the name; 0 when there is none.</summary>
        public virtual int GetLocationOrContainer(string Name, bool IsLocation, bool IncludeInactive)
        {
            return Convert.ToInt32(Scalar("GetLocationOrContainer", "@Name", Name, "@IsLocation", IsLocation, "@IncludeInactive", IncludeInactive) ?? 0);
        }

        public virtual ContainerWithQuantity GetContainer(int ContainerID)
        {
            return GetContainer(ContainerID, false);
        }

        /// <summary>The container, with the on-hand quantity of everything in it when CalculateTotalQuantityOnHand.</summary>
        public virtual ContainerWithQuantity GetContainer(int ContainerID, bool CalculateTotalQuantityOnHand)
        {
            DataTable table = Query("GetContainer", "@ContainerID", ContainerID);
            if (table.Rows.Count == 0)
                return null;
            ContainerWithQuantity container = FillObject<ContainerWithQuantity>(table.Rows[0]);
            if (CalculateTotalQuantityOnHand)
                container.TotalQtyOnHandOfContainer = GetTotalQuantityOnHandOfContainer(ContainerID);
            return container;
        }

        /// <summary>The container and its parents up to the top one, nearest first, with their quantities; empty for 0.</summary>
        public virtual List<ContainerWithQuantity> GetContainerAndAllParents(int ContainerID)
        {
            List<ContainerWithQuantity> containers = new List<ContainerWithQuantity>();
            for (ContainerWithQuantity container = ContainerID == 0 ? null : GetContainer(ContainerID, true); container != null;
                container = container.ParentContainerID == 0 ? null : GetContainer(container.ParentContainerID, true))
                containers.Add(container);
            return containers;
        }

        /// <summary>The parent branch (or location, IsLocation) of the name; null when there is none.</summary>
        public virtual ZALDETIA.InventoryManager.Branch GetParentBranchByName(string BranchName, bool IsLocation)
        {
            DataTable table = Query("GetParentBranchByName", "@BranchName", BranchName, "@IsLocation", IsLocation);
            return table.Rows.Count == 0 ? null : FillObject<ZALDETIA.InventoryManager.Branch>(table.Rows[0]);
        }

        public virtual void SaveContainer(Container Container)
        {
            Execute("SaveContainer", "@ContainerID", Container.ContainerID, "@ContainerCode", Container.ContainerCode, "@Description", Container.Description,
                "@ContainerTypeID", Container.ContainerTypeID, "@LocationID", Container.LocationID, "@ParentContainerID", Container.ParentContainerID,
                "@IsActive", Container.IsActive, "@Internal", Container.Internal);
        }

        /// <summary>Moves the container's entry from its previous parent's items (none when 0) to its new parent's (none when 0).</summary>
        public virtual void UpdateContainerItemID(int PreviousParentContainerID, int ContainerID, string ContainerCode, int ParentContainerID)
        {
            Execute("UpdateContainerItemID", "@PreviousParentContainerID", PreviousParentContainerID, "@ContainerID", ContainerID,
                "@ContainerCode", ContainerCode, "@ParentContainerID", ParentContainerID);
        }

        /// <summary>The database server's date and time.</summary>
        public virtual DateTime GetDateAndTime()
        {
            return Convert.ToDateTime(Scalar("GetDateAndTime"));
        }

        /// <summary>The items (parts, work orders, sequences, containers) in the container.</summary>
        public virtual List<ItemContainer> GetAllItemsForContainer(int ContainerID)
        {
            return FillList<ItemContainer>(Query("GetAllItemsForContainer", "@ContainerID", ContainerID));
        }

        /// <summary>The on-hand quantity of everything in the container, nested containers included.</summary>
        public virtual double GetTotalQuantityOnHandOfContainer(int ContainerID)
        {
            return Convert.ToDouble(Scalar("GetTotalQuantityOnHandOfContainer", "@ContainerID", ContainerID) ?? 0.0);
        }

        public virtual void SaveContainerTransaction(ContainerTransaction Transaction)
        {
            Execute("SaveContainerTransaction", "@Title", Transaction.Title, "@Message", Transaction.Message, "@DateCreated", Transaction.DateCreated,
                "@UserID", Transaction.UserID, "@MachineID", Transaction.MachineID, "@ContainerID", Transaction.ContainerID, "@ContainerType", Transaction.ContainerType,
                "@PrevOnHandQuantity", Transaction.PrevOnHandQuantity, "@OnHandQuantity", Transaction.OnHandQuantity,
                "@PrevParentBranchID", Transaction.PrevParentBranchID, "@ParentBranchID", Transaction.ParentBranchID,
                "@PrevParentContainerID", Transaction.PrevParentContainerID, "@ParentContainerID", Transaction.ParentContainerID);
        }

        /// <summary>
        /// Records, for each container in both the chain before a move and the chain after it
        /// (but the moved container itself), its quantity, location and parent before and after,
        /// under the title; an empty title records nothing.
        /// </summary>
        public virtual void BubbleUpContainerTransaction(int ContainerID, string Title, List<ContainerWithQuantity> Before, List<ContainerWithQuantity> After)
        {
            foreach (ContainerWithQuantity before in Before)
            {
                ContainerWithQuantity after = After.Find(c => c.ContainerID == before.ContainerID);
                if (after == null || before.ContainerID == ContainerID || Title == "")
                    continue;
                SaveContainerTransaction(new ContainerTransaction
                {
                    DateCreated = GetDateAndTime(), UserID = User == null ? Guid.Empty : User.UserID, MachineID = Guid.NewGuid(),
                    ContainerID = before.ContainerID, ContainerType = before.ContainerTypeID, Title = Title, Message = "",
                    PrevOnHandQuantity = before.TotalQtyOnHandOfContainer, OnHandQuantity = after.TotalQtyOnHandOfContainer,
                    PrevParentBranchID = before.LocationID, ParentBranchID = after.LocationID,
                    PrevParentContainerID = before.ParentContainerID, ParentContainerID = after.ParentContainerID
                });
            }
        }
    }
}
