/*
 * Names the document types an inventory transaction can be tied to, as a plain enum with implicit
 * integer values.
 */
namespace ZALDETIA.InventoryManager
{
    public enum InventoryTransactionDocType
    {
        /// <summary>
        /// Unknown is -1, so ADJWOQTY is 0 and each later member is one more; inserting a member
        /// renumbers every member after it.
        /// </summary>
        Unknown = -1,
        ADJWOQTY,
        Adjustment,
        Assembly,
        AssemblySequence,
        ContainerToItem,
        Custom,
        CycleCount,
        DeleteLineItem,
        ExpressRequest,
        IRQ,
        IT,
        InternalRequisition,
        InventoryCount,
        InventoryTransfer,
        IssueItemFromContainer,
        ItemMaster,
        ItemToContainer,
        LoadPartToContainer,
        Manual,
        NA,
        NONE,
        Others,
        PO,
        PurchaseOrder,
        Reconciliation,
        Sales,
        TransferIn,
        TransferOut,
        WO,
        WorkOrder
    }
}
