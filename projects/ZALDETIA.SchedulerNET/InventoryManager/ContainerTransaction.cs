/*
 * Holds one record of a container transaction, pairing Prev-prefixed values with current ones for
 * on-hand quantity, parent branch and parent container, along with who made it, from which machine
 * and when.
 */
using System;

namespace ZALDETIA.InventoryManager
{
    public class ContainerTransaction
    {
        // Let's just give these some reasonable defaults (never trust the caller)
        public ContainerTransaction()
        {
            // Strings start empty rather than null and IDs as Guid.Empty, so string members read
            // as empty until set; integer and double members keep their default of 0, and
            // DateCreated is the local time at construction.
            UserID = Guid.Empty;
            MachineID = Guid.Empty;
            Title = string.Empty;
            Message = string.Empty;
            UserName = string.Empty;
            ContainerCode = string.Empty;
            ContainerTypeName = string.Empty;
            PrevParentBranchName = string.Empty;
            ParentBranchName = string.Empty;
            PrevParentContainerCode = string.Empty;
            ParentContainerCode = string.Empty;
            DateCreated = DateTime.Now;
        }

        public int TransactionID { get; set; }
        public string Title { get; set; }
        public string Message { get; set; }
        public DateTime DateCreated { get; set; }
        public Guid UserID { get; set; }
        public string UserName { get; set; }
        public Guid MachineID { get; set; }
        public int ContainerID { get; set; }
        public string ContainerCode { get; set; }
        public int ContainerType { get; set; }
        public string ContainerTypeName { get; set; }
        public double PrevOnHandQuantity { get; set; }
        public double OnHandQuantity { get; set; }
        public int PrevParentBranchID { get; set; }
        public int ParentBranchID { get; set; }
        public string PrevParentBranchName { get; set; }
        public string ParentBranchName { get; set; }
        public int PrevParentContainerID { get; set; }
        public int ParentContainerID { get; set; }
        public string PrevParentContainerCode { get; set; }
        public string ParentContainerCode { get; set; }
    }
}
