/*
 * Contract for an inventory transaction record. It holds the item and branch, eight quantities
 * each paired with its value before the change, and the document, work order and user behind the
 * change.
 */
using System;

namespace ZALDETIA.InventoryManager
{
    /// <summary>An inventory transaction: an item's quantities at a location before and after a
    /// change, the document that caused it and who made it (InventoryTransaction).</summary>
    public interface ITransaction
    {
        int TransactionID { get; set; }
        int ItemID { get; set; }
        int BranchID { get; set; }
        string Branch { get; set; }
        string BinLocation { get; set; }
        TransactionSources TransactionSource { get; set; }
        /// <summary>
        /// OnHandQuantity through ScrapQuantity are the quantities after the change; the Prev
        /// properties below hold the same eight before it, so each pair gives the change.
        /// </summary>
        double OnHandQuantity { get; set; }
        double OrderedQuantity { get; set; }
        double AllocatedQuantity { get; set; }
        double AvailableQuantity { get; set; }
        double CommittedQuantity { get; set; }
        double WIPQuantity { get; set; }
        double ReceivedQuantity { get; set; }
        double ScrapQuantity { get; set; }
        double PrevOnHandQuantity { get; set; }
        double PrevOrderedQuantity { get; set; }
        double PrevAllocatedQuantity { get; set; }
        double PrevAvailableQuantity { get; set; }
        double PrevCommittedQuantity { get; set; }
        double PrevWIPQuantity { get; set; }
        double PrevReceivedQuantity { get; set; }
        double PrevScrapQuantity { get; set; }
        /// <summary>
        /// A flag stored with the record; this interface only carries it and checks nothing.
        /// </summary>
        bool BelowOrEqualReorderPoint { get; set; }
        string ChangedDataXML { get; set; }
        DateTime ChangedDate { get; set; }
        int WorkOrderID { get; set; }
        InventoryTransactionDocType DocumentType { get; set; }
        int DocumentID { get; set; }
        string DocumentNumber { get; set; }
        string UserID { get; set; }
        string UserName { get; set; }
        string Reason { get; set; }
        bool DelayedPO { get; set; }
        string PurchaseLotIDs { get; set; }
    }
}
