namespace ZALDETIA.InventoryManager
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// An inventory transaction, holding quantity changes and the change history of an inventory item.
    /// </summary>
    public class InventoryTransaction : ITransaction
    {
        #region Variables

        /// <summary>
        /// Original Inventory Item.
        /// </summary>
        private InventoryItem oOrig;

        /// <summary>
        /// Modified Inventory Item
        /// </summary>
        private InventoryItem oMod;

        /// <summary>
        /// Transaction ID.
        /// </summary>
        private int iTransactionID;

        /// <summary>
        /// Inventory Item ID.
        /// </summary>
        private int iItemID;

        /// <summary>
        /// Type of transaction
        /// </summary>
        private TransactionSources transActionSource;

        /// <summary>
        /// Original Inventory Item's on hand quantity.
        /// </summary>
        private double fPrevOnHandQuantity;

        /// <summary>
        /// Original Inventory Item's ordered quantity.
        /// </summary>
        private double fPrevOrderedQuantity;

        /// <summary>
        /// Original Inventory Item's allocated quantity.
        /// </summary>
        private double fPrevAllocatedQuantity;

        /// <summary>
        /// Modified Inventory Item's on hand quantity.
        /// </summary>
        private double fOnHandQuantity;

        /// <summary>
        /// Modified Inventory Item's ordered quantity.
        /// </summary>
        private double fOrderedQuantity;

        /// <summary>
        /// Modified Inventory Item's allocated quantity.
        /// </summary>
        private double fAllocatedQuantity;

        /// <summary>
        /// The changed data XML
        /// </summary>
        private string sChangedDataXML;

        /// <summary>
        /// The BranchID
        /// </summary>
        private int m_iBranchID;

        /// <summary>
        /// Branch name
        /// </summary>
        private string m_sBranch;

        /// <summary>
        /// Bin Location for the branch.
        /// </summary>
        private string m_sBinLocation;

        /// <summary>
        /// Date when changes made.
        /// </summary>
        private DateTime dtChangedDate;

        /// <summary>
        /// Is Item below or equal to reorder point. Used to determine order in which to place for grid rows
        /// for display on front end (alarms appear at top of list)
        /// </summary>
        private bool m_bBelowOrEqualReorderPoint;

        /// <summary>
        /// Modified Available Quantity for the item.
        /// </summary>
        private double fAvailableQuantity;

        /// <summary>
        /// Modified Committed Quantity for the item.
        /// </summary>
        private double fCommittedQuantity;

        /// <summary>
        /// Modified WIP Quantity for the item.
        /// </summary>
        private double fWIPQuantity;

        /// <summary>
        /// Modified Received Quantity for the item.
        /// </summary>
        private double fReceivedQuantity;

        /// <summary>
        /// Original Inventory Item's available quantity.
        /// </summary>
        private double fPrevAvailableQuantity;

        /// <summary>
        /// Original Inventory Item's commited quantity.
        /// </summary>
        private double fPrevCommittedQuantity;

        /// <summary>
        /// Original Inventory Item's WIP quantity.
        /// </summary>
        private double fPrevWIPQuantity;

        /// <summary>
        /// Original Inventory Item's received quantity.
        /// </summary>
        private double fPrevReceivedQuantity;

        /// <summary>
        /// Related Purchase Order ID.
        /// </summary>
        private int m_iPurchaseOrderID = 0;

        /// <summary>
        /// Related Work Order ID.
        /// </summary>
        private int m_iWorkOrderID = 0;

        /// <summary>
        /// Related Purchase Order Number
        /// </summary>
        private string m_sPurchaseOrderNumber = string.Empty;

        /// <summary>
        /// Related Work Order Number
        /// </summary>
        private string m_sWorkOrderNumber = string.Empty;

        /// <summary>
        /// Related transaction document type.
        /// </summary>
        private InventoryTransactionDocType m_eDocumentType = new InventoryTransactionDocType();

        /// <summary>
        /// Related transaction.
        /// </summary>
        private int m_iDocumentID = 0;

        /// <summary>
        /// Related transaction document number.
        /// </summary>
        private string m_sDocumentNumber = string.Empty;

        /// <summary>
        /// User ID of the person who created this transaction.
        /// </summary>
        private string m_gUserID = new Guid().ToString();

        /// <summary>
        /// User's full name who create this transaction.
        /// </summary>
        private string m_sUserName;

        /// <summary>
        /// Reason as to why the transaction was created.
        /// </summary>
        private string m_sReason;

        /// <summary>
        /// Original scrap quantity.
        /// </summary>
        private double fPrevScrapQty;

        /// <summary>
        /// New scrap quantity.
        /// </summary>
        private double fScrapQty;

        /// <summary>
        /// Used to flag if the item was created as a delayed PO.
        /// </summary>
        private bool bDelayedPO;

        /// <summary>
        /// Related work order document ID.
        /// </summary>
        private int m_iDocWOID;

        /// <summary>
        /// Related purchase order document ID.
        /// </summary>
        private int m_iDocPOID;

        /// <summary>
        /// Related transfer document ID.
        /// </summary>
        private int m_iDocTransferID;

        /// <summary>
        /// Related container document ID.
        /// </summary>
        private int m_iDocContainerID;

        /// <summary>
        /// Related line item document ID.
        /// </summary>
        private Guid m_iDocLIID;

        /// <summary>
        /// Related item master document ID.
        /// </summary>
        private int m_iDocItemMasterID;

        /// <summary>
        /// Related assembly document ID.
        /// </summary>
        private int m_iDocAssemblyID;

        /// <summary>
        /// Related assembly instance document ID.
        /// </summary>
        private int m_iDocAssemblyInstanceID;

        #endregion

        #region Ctor

        /// <summary>
        /// Public constructor to Create a new transaction.
        /// </summary>
        public InventoryTransaction()
        {
            // This replaces the value set by the field initializer, so UserID is never null on a
            // new transaction.
            this.m_gUserID = Guid.Empty.ToString();
            // The lot ID string and list start out non-null, so callers can append to
            // PurchaseLotIDList without creating it first.
            this.m_sPurchaseLotIDs = string.Empty;
            this.m_alPurchaseLotIDs = new List<int>();
            // Set through the property, so any future logic in the setter also applies to the
            // default.
            this.TransactionSource = TransactionSources.NA;
            this.m_iBranchID = 0;
            this.m_iDocumentID = 0;
            this.m_iDocWOID = 0;
            this.m_iDocPOID = 0;
            this.m_iDocTransferID = 0;
            this.m_iDocContainerID = 0;
            this.m_iDocLIID = Guid.Empty;
            this.m_iDocItemMasterID = 0;
            this.m_iDocAssemblyID = 0;
            this.m_iDocAssemblyInstanceID = 0;

            // Branch and bin location default to the display text "N/A" rather than null or empty.
            this.m_sBranch = "N/A";
            this.m_sBinLocation = "N/A";

            this.m_sPurchaseOrderNumber = string.Empty;
            this.m_sWorkOrderNumber = string.Empty;
            // Replaces the default-constructed enum value from the field initializer with the
            // explicit NA member.
            this.m_eDocumentType = InventoryTransactionDocType.NA;
            this.m_sDocumentNumber = string.Empty;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets/Sets the original Inventory Item.
        /// </summary>
        public InventoryItem OriginalItem
        {
            get
            {
                return this.oOrig;
            }

            set
            {
                this.oOrig = value;
            }
        }

        /// <summary>
        /// Gets/Sets the modified Inventory Item.
        /// </summary>
        public InventoryItem ModifiedItem
        {
            get
            {
                return this.oMod;
            }

            set
            {
                this.oMod = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's ID.
        /// </summary>
        public int TransactionID
        {
            get
            {
                return this.iTransactionID;
            }

            set
            {
                this.iTransactionID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's Inventory Item ID.
        /// </summary>
        public int ItemID
        {
            get
            {
                return this.iItemID;
            }

            set
            {
                this.iItemID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's Source.
        /// </summary>
        public TransactionSources TransactionSource
        {
            get
            {
                return this.transActionSource;
            }

            set
            {
                this.transActionSource = value;
            }
        }

        /// <summary>
        /// Gets/Sets the original Inventory Item's on hand quantity.
        /// </summary>
        public double PrevOnHandQuantity
        {
            get
            {
                return this.fPrevOnHandQuantity;
            }

            set
            {
                this.fPrevOnHandQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the original Inventory Item's ordered quantity.
        /// </summary>
        public double PrevOrderedQuantity
        {
            get
            {
                return this.fPrevOrderedQuantity;
            }

            set
            {
                this.fPrevOrderedQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the original Inventory Item's allocated quantity.
        /// </summary>
        public double PrevAllocatedQuantity
        {
            get
            {
                return this.fPrevAllocatedQuantity;
            }

            set
            {
                this.fPrevAllocatedQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the modified Inventory Item's on hand quantity.
        /// </summary>
        public double OnHandQuantity
        {
            get
            {
                return this.fOnHandQuantity;
            }

            set
            {
                this.fOnHandQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the modified Inventory Item's ordered quantity.
        /// </summary>
        public double OrderedQuantity
        {
            get
            {
                return this.fOrderedQuantity;
            }

            set
            {
                this.fOrderedQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the modified Inventory Item's allocated quantity.
        /// </summary>
        public double AllocatedQuantity
        {
            get
            {
                return this.fAllocatedQuantity;
            }

            set
            {
                this.fAllocatedQuantity = value;
            }
        }

        /// <summary>
        /// The changed data XML.
        /// </summary>
        public string ChangedDataXML
        {
            get
            {
                return this.sChangedDataXML;
            }

            set
            {
                this.sChangedDataXML = value;
            }
        }

        /// <summary>
        /// Gets/Sets the changed date.
        /// </summary>
        public DateTime ChangedDate
        {
            get
            {
                return this.dtChangedDate;
            }

            set
            {
                this.dtChangedDate = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's branch ID.
        /// </summary>
        public int BranchID
        {
            get
            {
                return this.m_iBranchID;
            }

            set
            {
                this.m_iBranchID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's branch.
        /// </summary>
        public string Branch
        {
            get
            {
                return this.m_sBranch;
            }

            set
            {
                this.m_sBranch = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's bin location.
        /// </summary>
        public string BinLocation
        {
            get
            {
                return this.m_sBinLocation;
            }

            set
            {
                this.m_sBinLocation = value;
            }
        }

        /// <summary>
        /// Gets/Sets if Item is below or equal to reorder point for
        /// the transaction's branch
        /// </summary>
        public bool BelowOrEqualReorderPoint
        {
            get
            {
                return this.m_bBelowOrEqualReorderPoint;
            }

            set
            {
                this.m_bBelowOrEqualReorderPoint = value;
            }
        }

        /// <summary>
        /// Gets/Sets the modified Inventory Item's available quantity.
        /// </summary>
        public double AvailableQuantity
        {
            get
            {
                return this.fAvailableQuantity;
            }

            set
            {
                this.fAvailableQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the modified Inventory Item's commited quantity.
        /// </summary>
        public double CommittedQuantity
        {
            get
            {
                return this.fCommittedQuantity;
            }

            set
            {
                this.fCommittedQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the modified Inventory Item's WIP quantity.
        /// </summary>
        public double WIPQuantity
        {
            get
            {
                return this.fWIPQuantity;
            }

            set
            {
                this.fWIPQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the modified Inventory Item's received quantity.
        /// </summary>
        public double ReceivedQuantity
        {
            get
            {
                return this.fReceivedQuantity;
            }

            set
            {
                this.fReceivedQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the original Inventory Item's available quantity.
        /// </summary>
        public double PrevAvailableQuantity
        {
            get
            {
                return this.fPrevAvailableQuantity;
            }

            set
            {
                this.fPrevAvailableQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the original Inventory Item's committed quantity.
        /// </summary>
        public double PrevCommittedQuantity
        {
            get
            {
                return this.fPrevCommittedQuantity;
            }

            set
            {
                this.fPrevCommittedQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the original Inventory Item's WIP quantity.
        /// </summary>
        public double PrevWIPQuantity
        {
            get
            {
                return this.fPrevWIPQuantity;
            }

            set
            {
                this.fPrevWIPQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets the original Inventory Item's received quantity.
        /// </summary>
        public double PrevReceivedQuantity
        {
            get
            {
                return this.fPrevReceivedQuantity;
            }

            set
            {
                this.fPrevReceivedQuantity = value;
            }
        }

        /// <summary>
        /// Gets/Sets Purchase Order ID.
        /// </summary>
        public int PurchaseOrderID
        {
            get
            {
                return this.m_iPurchaseOrderID;
            }

            set
            {
                this.m_iPurchaseOrderID = value;
            }
        }

        /// <summary>
        /// Gets/Sets Work Order ID.
        /// </summary>
        public int WorkOrderID
        {
            get
            {
                return this.m_iWorkOrderID;
            }

            set
            {
                this.m_iWorkOrderID = value;
            }
        }

        /// <summary>
        /// Gets/Sets Purchase Order Number.
        /// </summary>
        public string PurchaseOrderNumber
        {
            get
            {
                return this.m_sPurchaseOrderNumber;
            }

            set
            {
                this.m_sPurchaseOrderNumber = value;
            }
        }

        /// <summary>
        /// Gets/Sets Work Order Number.
        /// </summary>
        public string WorkOrderNumber
        {
            get
            {
                return this.m_sWorkOrderNumber;
            }

            set
            {
                this.m_sWorkOrderNumber = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's document type.
        /// </summary>
        public InventoryTransactionDocType DocumentType
        {
            get
            {
                return this.m_eDocumentType;
            }

            set
            {
                this.m_eDocumentType = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's document ID.
        /// </summary>
        public int DocumentID
        {
            get
            {
                return this.m_iDocumentID;
            }

            set
            {
                this.m_iDocumentID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's work order document ID.
        /// </summary>
        public int DocWOID
        {
            get
            {
                return this.m_iDocWOID;
            }

            set
            {
                this.m_iDocWOID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's purchase order document ID.
        /// </summary>
        public int DocPOID
        {
            get
            {
                return this.m_iDocPOID;
            }

            set
            {
                this.m_iDocPOID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's transfer document ID.
        /// </summary>
        public int DocTransferID
        {
            get
            {
                return this.m_iDocTransferID;
            }

            set
            {
                this.m_iDocTransferID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's container document ID.
        /// </summary>
        public int DocContainerID
        {
            get
            {
                return this.m_iDocContainerID;
            }

            set
            {
                this.m_iDocContainerID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's line item document ID.
        /// </summary>
        public Guid DocLIID
        {
            get
            {
                return this.m_iDocLIID;
            }

            set
            {
                this.m_iDocLIID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's item master document ID.
        /// </summary>
        public int DocItemMasterID
        {
            get
            {
                return this.m_iDocItemMasterID;
            }

            set
            {
                this.m_iDocItemMasterID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's assembly ID document ID.
        /// </summary>
        public int DocAssemblyID
        {
            get
            {
                return this.m_iDocAssemblyID;
            }

            set
            {
                this.m_iDocAssemblyID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's assembly instance ID document ID.
        /// </summary>
        public int DocAssemblyInstanceID
        {
            get
            {
                return this.m_iDocAssemblyInstanceID;
            }

            set
            {
                this.m_iDocAssemblyInstanceID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's document number.
        /// </summary>
        public string DocumentNumber
        {
            get
            {
                return this.m_sDocumentNumber;
            }

            set
            {
                this.m_sDocumentNumber = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's user ID.
        /// </summary>
        public string UserID
        {
            get
            {
                return this.m_gUserID;
            }

            set
            {
                this.m_gUserID = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's user name.
        /// </summary>
        public string UserName
        {
            get
            {
                return this.m_sUserName;
            }

            set
            {
                this.m_sUserName = value;
            }
        }

        /// <summary>
        /// Gets/Sets the transaction's reason.
        /// </summary>
        public string Reason
        {
            get
            {
                return this.m_sReason;
            }

            set
            {
                this.m_sReason = value;
            }
        }

        /// <summary>
        /// Gets/Sets the original scrap quantity.
        /// </summary>
        public double PrevScrapQuantity
        {
            get
            {
                return this.fPrevScrapQty;
            }

            set
            {
                this.fPrevScrapQty = value;
            }
        }

        /// <summary>
        /// Gets/Sets the new scrap quantity.
        /// </summary>
        public double ScrapQuantity
        {
            get
            {
                return this.fScrapQty;
            }

            set
            {
                this.fScrapQty = value;
            }
        }

        /// <summary>
        /// Gets/Sets the delayed PO flag.
        /// </summary>
        public bool DelayedPO
        {
            get
            {
                return this.bDelayedPO;
            }

            set
            {
                this.bDelayedPO = value;
            }
        }

        /// <summary>
        /// List of Lot IDs being received to the item on PO
        /// </summary>
        private string m_sPurchaseLotIDs;

        /// <summary>
        /// List of Lot IDs being received to the item on PO
        /// </summary>
        private List<int> m_alPurchaseLotIDs;

        /// <summary>
        /// List of Lot IDs being received to the item on PO
        /// </summary>
        public string PurchaseLotIDs
        {
            get
            {
                return this.m_sPurchaseLotIDs;
            }

            set
            {
                this.m_sPurchaseLotIDs = value;
            }
        }

        /// <summary>
        /// List of Lot IDs being received to by item on PO.
        /// </summary>
        public List<int> PurchaseLotIDList
        {
            get
            {
                return this.m_alPurchaseLotIDs;
            }

            set
            {
                this.m_alPurchaseLotIDs = value;
            }
        }
        #endregion

        #region Functions
        /// <summary>
        /// Checks for the change the field's values.
        /// </summary>
        /// <param name="Property">The property.</param>
        /// <param name="OldValue">The old value.</param>
        /// <param name="NewValue">The new value.</param>
        /// <param name="BranchID">The branch ID.</param>
        /// <param name="lHistory">The history List.</param>
        private void CheckForChange(string Property, string OldValue, string NewValue, int BranchID, List<Tuple<string, int>> lHistory)
        {
            // A null or empty value is shown as "<blank>", so a value that goes from null to
            // empty, or back, is not reported as a change.
            if (string.IsNullOrEmpty(OldValue))
            {
                OldValue = "<blank>";
            }

            if (string.IsNullOrEmpty(NewValue))
            {
                NewValue = "<blank>";
            }

            // The comparison ignores leading and trailing whitespace, so "A1 " against "A1" adds
            // no entry. A whitespace-only value is not empty, so it is not turned into "<blank>".
            // This means "  " against null compares "" with "<blank>" and is recorded.
            if (OldValue.Trim() != NewValue.Trim())
            {
                // Each entry pairs the sentence with the branch it belongs to. For example, Code
                // going from "A1" to "A2" at item level gives ("Code changed from A1 to A2", 0).
                lHistory.Add(new Tuple<string, int>(Property + " changed from " + OldValue + " to " + NewValue, BranchID));
            }
        }

        /// <summary>
        /// Create any changed data for the modified Inventory Item.
        /// </summary>
        /// <param name="ChangedDataDBAccess">The database access for any supplemental IDs we need to get names for.</param>
        public List<Tuple<string, int>> CreateChangedDataForItem(IChangedDataDataAccess ChangedDataDBAccess)
        {
            // create a temporary List to store the changed data string
            List<Tuple<string, int>> lHistory = new List<Tuple<string, int>>();

            // The item-level comparison runs only when both the original and the modified item are
            // set. If either is missing, no entries are added and the method returns null.
            if (this.oOrig != null && this.oMod != null)
            {
                // create changed data.
                // Item Category
                CheckForChange("Category", this.oOrig.Category, this.oMod.Category, 0, lHistory);

                // General Item Code
                CheckForChange("Code", this.oOrig.Code, this.oMod.Code, 0, lHistory);

                // Item's Material Cost
                if (this.oOrig.MaterialCost != this.oMod.MaterialCost)
                {
                    // Numeric fields are compared by value before any text is built. The message
                    // uses the default ToString of the current culture, so the text format can
                    // differ between machines.
                    lHistory.Add(new Tuple<string, int>("Material cost changed from " + this.oOrig.MaterialCost.ToString() + " to " + this.oMod.MaterialCost.ToString(), 0));
                }

                // Cost Method
                CheckForChange("Cost method", oOrig.CostMethod.ToString(), oMod.CostMethod.ToString(), 0, lHistory);

                // Item's Description
                CheckForChange("Description", oOrig.Description, oMod.Description, 0, lHistory);

                // Item's Group
                if (this.oOrig.GroupID != this.oMod.GroupID)
                {
                    // The change is detected on GroupID, but the message shows the group names. If
                    // the ID changes while the names are equal, the entry still appears with the
                    // same name on both sides.
                    lHistory.Add(new Tuple<string, int>("Group changed from " + this.oOrig.GroupName + " to " + this.oMod.GroupName, 0));
                }

                // Item's Item Type
                CheckForChange("Item type", this.oOrig.ItemType.ToString(), this.oMod.ItemType.ToString(), 0, lHistory);

                // Item's Perpetual
                CheckForChange("Perpetual", oOrig.Perpetual.ToString(), oMod.Perpetual.ToString(), 0, lHistory);

                // Item's Preparation Cost
                if (this.oOrig.PreparationCost != this.oMod.PreparationCost)
                {
                    lHistory.Add(new Tuple<string, int>("Preparation cost changed from " + this.oOrig.PreparationCost.ToString() + " to " + this.oMod.PreparationCost.ToString(), 0));
                }

                // Item's Purchase Flag
                CheckForChange("Purchase flag", oOrig.Purchase.ToString(), oMod.Purchase.ToString(), 0, lHistory);

                // Item's Purchase Cost
                if (this.oOrig.PurchaseCost != this.oMod.PurchaseCost)
                {
                    lHistory.Add(new Tuple<string, int>("Purchase cost changed from " + this.oOrig.PurchaseCost.ToString() + " to " + this.oMod.PurchaseCost.ToString(), 0));
                }

                // Item's Purchase Lead Time
                if (this.oOrig.PurchaseLeadTime != this.oMod.PurchaseLeadTime)
                {
                    lHistory.Add(new Tuple<string, int>("Purchase lead time changed from " + this.oOrig.PurchaseLeadTime.ToString() + " to " + this.oMod.PurchaseLeadTime.ToString(), 0));
                }

                // Item's Purchase Tax
                if (this.oOrig.PurchaseTax != this.oMod.PurchaseTax)
                {
                    lHistory.Add(new Tuple<string, int>("Purchase tax changed from " + this.oOrig.PurchaseTax.ToString() + " to " + this.oMod.PurchaseTax.ToString(), 0));
                }

                // Item's Reorder Point
                if (this.oOrig.ReorderPoint != this.oMod.ReorderPoint)
                {
                    lHistory.Add(new Tuple<string, int>("Reorder point changed from " + this.oOrig.ReorderPoint.ToString() + " to " + this.oMod.ReorderPoint.ToString(), 0));
                }

                // Item's Resell Flag
                CheckForChange("Resell", this.oOrig.Resell.ToString(), this.oMod.Resell.ToString(), 0, lHistory);

                // Item's Sales Tax
                if (this.oOrig.SalesTax != this.oMod.SalesTax)
                {
                    lHistory.Add(new Tuple<string, int>("Sales tax changed from " + this.oOrig.SalesTax.ToString() + " to " + this.oMod.SalesTax.ToString(), 0));
                }

                // Item's Special Order Flag
                CheckForChange("Special order", this.oOrig.SpecialOrder.ToString(), this.oMod.SpecialOrder.ToString(), 0, lHistory);

                // Item's Manufactured flag and manufactured type
                CheckForChange("Manufactured", this.oOrig.Manufactured.ToString(), this.oMod.Manufactured.ToString(), 0, lHistory);
                // The manufactured type is checked on its own, so it is logged even when the
                // Manufactured flag itself is unchanged.
                CheckForChange("Item manufactured type", this.oOrig.ItemManufacturedType.ToString(), this.oMod.ItemManufacturedType.ToString(), 0, lHistory);

                // Item's Internal Flag
                CheckForChange("internal", this.oOrig.Internal.ToString(), this.oMod.Internal.ToString(), 0, lHistory);

                // Item's Typical Lot Quantity
                if (this.oOrig.TypicalLotQuantity != this.oMod.TypicalLotQuantity)
                {
                    lHistory.Add(new Tuple<string, int>("Typical lot quantity changed from " + this.oOrig.TypicalLotQuantity.ToString() + " to " + this.oMod.TypicalLotQuantity.ToString(), 0));
                }

                // Item's Usage Per Week
                if (this.oOrig.UsagePerWeek != this.oMod.UsagePerWeek)
                {
                    lHistory.Add(new Tuple<string, int>("Usage per week changed from " + this.oOrig.UsagePerWeek.ToString() + " to " + this.oMod.UsagePerWeek.ToString(), 0));
                }

                // Item's Note
                CheckForChange("Notes", oOrig.Notes, oMod.Notes, 0, lHistory);

                // Item's Resell Price
                if (this.oOrig.ResellPrice != this.oMod.ResellPrice)
                {
                    lHistory.Add(new Tuple<string, int>("Resell price changed from \"" + this.oOrig.ResellPrice.ToString() + "\" to \"" + this.oMod.ResellPrice.ToString() + "\"", 0));
                }

                // Item's Sell Lead Time
                if (this.oOrig.ResellLeadTime != this.oMod.ResellLeadTime)
                {
                    lHistory.Add(new Tuple<string, int>("Resell lead time changed from \"" + this.oOrig.ResellLeadTime.ToString() + "\" to \"" + this.oMod.ResellLeadTime.ToString() + "\"", 0));
                }

                // Item's Length
                if (this.oOrig.Length != this.oMod.Length)
                {
                    lHistory.Add(new Tuple<string, int>("Length changed from \"" + this.oOrig.Length.ToString() + "\" to \"" + this.oMod.Length.ToString() + "\"", 0));
                }

                // Item's Bin Location
                CheckForChange("Bin location", this.oOrig.BinLocation, this.oMod.BinLocation, 0, lHistory);

                // Item's Has Owner flag
                CheckForChange("Has owner", this.oOrig.HasOwner.ToString(), this.oMod.HasOwner.ToString(), 0, lHistory);

                // Item's Owner name
                CheckForChange("Owner name", oOrig.OwnerName, oMod.OwnerName, 0, lHistory);

                // Item's Lot Stock Depletion Type
                CheckForChange("Lot stock depletion type", this.oOrig.LotStockDepletionType.ToString(), this.oMod.LotStockDepletionType.ToString(), 0, lHistory);

                // Item's Is Lot Controlled flag
                CheckForChange("Is lot controlled", this.oOrig.IsLotControlled.ToString(), this.oMod.IsLotControlled.ToString(), 0, lHistory);

                // Item's Weight
                if (this.oOrig.Weight != this.oMod.Weight)
                {
                    lHistory.Add(new Tuple<string, int>("Weight changed from \"" + this.oOrig.Weight.ToString() + "\" to \"" + this.oMod.Weight.ToString() + "\"", 0));
                }

                // Item's Volume
                if (this.oOrig.Volume != this.oMod.Volume)
                {
                    lHistory.Add(new Tuple<string, int>("Volume changed from \"" + this.oOrig.Volume.ToString() + "\" to \"" + this.oMod.Volume.ToString() + "\"", 0));
                }

                // Item's Purchase Field 1
                CheckForChange("Purchase description 1", oOrig.PurchaseDescription1, oMod.PurchaseDescription1, 0, lHistory);

                // Item's Purchase Field 2
                CheckForChange("Purchase description 2", oOrig.PurchaseDescription2, oMod.PurchaseDescription2, 0, lHistory);

                // Item's ExtraField1
                CheckForChange("Extra field 1", oOrig.ExtraField1, oMod.ExtraField1, 0, lHistory);

                // Item's ExtraField2
                CheckForChange("Extra field 2", oOrig.ExtraField2, oMod.ExtraField2, 0, lHistory);

                // Item's Count Min Tolerance
                if (this.oOrig.CountMinTolerance != this.oMod.CountMinTolerance)
                {
                    lHistory.Add(new Tuple<string, int>("Count Min Tolerance % changed from \"" + this.oOrig.CountMinTolerance.ToString() + "\" to \"" + this.oMod.CountMinTolerance.ToString() + "\"", 0));
                }

                // Item's Count Max Tolerance
                if (this.oOrig.CountMaxTolerance != this.oMod.CountMaxTolerance)
                {
                    lHistory.Add(new Tuple<string, int>("Count Max Tolerance % changed from \"" + this.oOrig.CountMaxTolerance.ToString() + "\" to \"" + this.oMod.CountMaxTolerance.ToString() + "\"", 0));
                }

                // Item's Class
                CheckForChange("Class", this.oOrig.Class, oMod.Class, 0, lHistory);

                // The ObsoleteDate values are compared, but the entry text calls them the
                // expiration date.
                if (this.oOrig.ObsoleteDate != this.oMod.ObsoleteDate)
                {
                    // Item's Expiration Date Display
                    lHistory.Add(new Tuple<string, int>("Expiration date changed from \"" + this.oOrig.ObsoleteDate.ToString() + "\" to \"" + this.oMod.ObsoleteDate.ToString() + "\"", 0));
                }

                // MultiLevelBOM
                if (this.oOrig.MultilevelBOM != this.oMod.MultilevelBOM)
                {
                    // Only the fact that the multi-level BOM changed is recorded, without any
                    // values. Its != test depends on how that type defines equality.
                    lHistory.Add(new Tuple<string, int>("Multi Level Bom has been edited", 0));
                }

                // Item drawing has been modified
                if (this.oOrig.UnitDrawing != this.oMod.UnitDrawing && this.oMod.UnitDrawing != null)
                {
                    // An entry is added only when the modified drawing is non-null. Clearing the
                    // drawing therefore leaves no history entry.
                    lHistory.Add(new Tuple<string, int>("Unit drawing has been edited", 0));
                }

                //include in entry forecasting
                CheckForChange("Include in forecasting", this.oOrig.IncludeInOrderEntryForecasting.ToString(), this.oMod.IncludeInOrderEntryForecasting.ToString(), 0, lHistory);

                if (this.oOrig.WasteFactor != this.oMod.WasteFactor)
                {
                    lHistory.Add(new Tuple<string, int>("Waste factor changed from \"" + this.oOrig.WasteFactor.ToString() + "\" to \"" + this.oMod.WasteFactor.ToString() + "\"", 0));
                }

                // taxable
                CheckForChange("Taxable", this.oOrig.Taxable.ToString(), this.oMod.Taxable.ToString(), 0, lHistory);

                //Replacement item master id
                CheckForChange("Replacement item master ID", this.oOrig.ReplacementItemMasterID.ToString(), this.oMod.ReplacementItemMasterID.ToString(), 0, lHistory);

                // Planner
                CheckForChange("Planner", this.oOrig.Planner, this.oMod.Planner, 0, lHistory);

                // Order entry forcasting buffer days
                if (this.oOrig.OrderEntryForecastingBufferDays != this.oMod.OrderEntryForecastingBufferDays)
                {
                    // The outer test already proves the values differ, and CheckForChange compares
                    // them again as trimmed text. Both tests have to see a difference for an entry
                    // to appear.
                    CheckForChange("Order entry forcasting buffer days", oOrig.OrderEntryForecastingBufferDays.ToString(), oMod.OrderEntryForecastingBufferDays.ToString(), 0, lHistory);
                }

                // Cost cut off date
                if (this.oOrig.CostingCutoffDate != this.oMod.CostingCutoffDate)
                {
                    // The decision is made on CostingCutoffDate, but the text logged comes from
                    // CostingCutoffDateForJournal. If the journal strings match after trimming,
                    // nothing is logged even though the dates differ.
                    CheckForChange("Costs cut off date", oOrig.CostingCutoffDateForJournal, oMod.CostingCutoffDateForJournal, 0, lHistory);

                }
                if (this.oOrig.CostingNoLotTemporaryCost != this.oMod.CostingNoLotTemporaryCost)
                {
                    // The same applies here: the raw temporary cost decides, and the ForJournal
                    // strings are what gets compared and shown.
                    CheckForChange("No lot temporary cost", oOrig.CostingNoLotTemporaryCostForJournal, oMod.CostingNoLotTemporaryCostForJournal, 0, lHistory);

                }
                if (this.oOrig.InventoryMethod != this.oMod.InventoryMethod)
                {
                    CheckForChange("Inventory method", oOrig.InventoryMethod.ToString(), oMod.InventoryMethod.ToString(), 0, lHistory);
                }

                // Allow decimal in resell quantity
                if (this.oOrig.AllowDecimalInResellQty != this.oMod.AllowDecimalInResellQty)
                {
                    CheckForChange("Allow decimal in resell quantity", oOrig.AllowDecimalInResellQty.ToString(), oMod.AllowDecimalInResellQty.ToString(), 0, lHistory);
                }
                

                // Combine Int Req WOs
                if (this.oOrig.CombineIntReqWOs != this.oMod.CombineIntReqWOs)
                {
                    CheckForChange("Combine Int Req WOs", oOrig.CombineIntReqWOs.ToString(), oMod.CombineIntReqWOs.ToString(), 0, lHistory);
                }
            }

            // Item's Locations
            if (this.oOrig != null && this.oMod != null)
            foreach (ItemLocation oOriginalLocation in this.oOrig.ItemLocations)
            {
                // Locations are paired by BranchID only. A location that exists on only one side
                // is never visited, so added or removed locations produce no entries.
                foreach (ItemLocation oModifiedLocation in this.oMod.ItemLocations)
                {
                    // Every entry in this block uses the original location's BranchDisplay as its
                    // prefix, for example "North: bin location changed from A to B".
                    if (oOriginalLocation.BranchID == oModifiedLocation.BranchID)
                    {
                        // auto release ir
                        CheckForChange(oOriginalLocation.BranchDisplay + ": Auto release IR", oOriginalLocation.AutoReleaseIR.ToString(), oModifiedLocation.AutoReleaseIR.ToString(), oOriginalLocation.BranchID, lHistory);

                        //Bin Location
                        CheckForChange(oOriginalLocation.BranchDisplay + ": bin location", oOriginalLocation.BinLocation, oModifiedLocation.BinLocation, oOriginalLocation.BranchID, lHistory);

                        // GL Account Number
                        CheckForChange(oOriginalLocation.BranchDisplay + ": GL account #", oOriginalLocation.GLAccountNumber, oModifiedLocation.GLAccountNumber, oOriginalLocation.BranchID, lHistory);

                        // Usage Per Week
                        if (oOriginalLocation.UsagePerWeek != oModifiedLocation.UsagePerWeek)
                        {
                            CheckForChange(oOriginalLocation.BranchDisplay + ": Usage per week", oOriginalLocation.UsagePerWeek.ToString(), oModifiedLocation.UsagePerWeek.ToString(), oOriginalLocation.BranchID, lHistory);
                        }

                        // Reorder Point
                        if (oOriginalLocation.ReorderPoint != oModifiedLocation.ReorderPoint)
                        {
                            CheckForChange(oOriginalLocation.BranchDisplay + ": Reorder point safety stock", oOriginalLocation.ReorderPoint.ToString(), oModifiedLocation.ReorderPoint.ToString(), oOriginalLocation.BranchID, lHistory);
                        }

                        // Service Level
                        if (oOriginalLocation.ServiceLevel != oModifiedLocation.ServiceLevel)
                        {
                            CheckForChange(oOriginalLocation.BranchDisplay + ": Service level", oOriginalLocation.ServiceLevel.ToString(), oModifiedLocation.ServiceLevel.ToString(), oOriginalLocation.BranchID, lHistory);
                        }

                        // DefaultLocation
                        CheckForChange(oOriginalLocation.BranchDisplay + ": Default location", oOriginalLocation.DefaultLocation.ToString(), oModifiedLocation.DefaultLocation.ToString(), oOriginalLocation.BranchID, lHistory);

                        // InventoryRequestMethod
                        CheckForChange(oOriginalLocation.BranchDisplay + ": Request method", oOriginalLocation.InventoryRequestMethod.ToString(), oModifiedLocation.InventoryRequestMethod.ToString(), oOriginalLocation.BranchID, lHistory);

                        // RequestTrigger
                        CheckForChange(oOriginalLocation.BranchDisplay + ": Request trigger", oOriginalLocation.RequestTrigger.ToString(), oModifiedLocation.RequestTrigger.ToString(), oOriginalLocation.BranchID, lHistory);

                        // Request Source Location ID
                        if (oOriginalLocation.RequestSourceLocationID != oModifiedLocation.RequestSourceLocationID)
                        {
                            // let's get the two branch names
                            string sOriginalBranch = "";
                            string sModifiedBranch = "";

                            // Both source branch names are looked up in the modified item's
                            // locations only. An ID with no matching location leaves its name
                            // empty, and the name then shows as "<blank>".
                            foreach (ItemLocation oLocation in this.oMod.ItemLocations)
                            {
                                if (oOriginalLocation.RequestSourceLocationID == oLocation.BranchID)
                                {
                                    sOriginalBranch = oLocation.BranchDisplay;
                                }

                                if (oModifiedLocation.RequestSourceLocationID == oLocation.BranchID)
                                {
                                    sModifiedBranch = oLocation.BranchDisplay;
                                }
                            }

                            // Comparing names rather than IDs means two different IDs that both
                            // resolve to no name produce no entry.
                            CheckForChange(oOriginalLocation.BranchDisplay + ": Source location", sOriginalBranch, sModifiedBranch, oOriginalLocation.BranchID, lHistory);
                        }

                        // RequestSourceSubLocationID
                        if (oOriginalLocation.RequestSourceSubLocationID != oModifiedLocation.RequestSourceSubLocationID)
                        {
                            // let's get the two sublocation names
                            string sOriginalSubLocation = ChangedDataDBAccess.GetSubLocationName(oOriginalLocation.RequestSourceSubLocationID);
                            // The database is queried only when the sublocation IDs differ.
                            // ChangedDataDBAccess is used only on this path and the target path
                            // below, so it is dereferenced only when those IDs change.
                            string sModifiedSubLocation = ChangedDataDBAccess.GetSubLocationName(oModifiedLocation.RequestSourceSubLocationID);

                            CheckForChange(oOriginalLocation.BranchDisplay + ": Source sub location", sOriginalSubLocation, sModifiedSubLocation, oOriginalLocation.BranchID, lHistory);
                        }

                        // RequestTargetSubLocationID
                        if (oOriginalLocation.RequestTargetSubLocationID != oModifiedLocation.RequestTargetSubLocationID)
                        {
                            // let's get the two sublocation names
                            string sOriginalSubLocation = ChangedDataDBAccess.GetSubLocationName(oOriginalLocation.RequestTargetSubLocationID);
                            string sModifiedSubLocation = ChangedDataDBAccess.GetSubLocationName(oModifiedLocation.RequestTargetSubLocationID);

                            CheckForChange(oOriginalLocation.BranchDisplay + ": Target sub location", sOriginalSubLocation, sModifiedSubLocation, oOriginalLocation.BranchID, lHistory);
                        }

                        // ReplenishAmount
                        if (oOriginalLocation.ReplenishAmount != oModifiedLocation.ReplenishAmount)
                        {
                            CheckForChange(oOriginalLocation.BranchDisplay + ": Replenish amount", oOriginalLocation.ReplenishAmount.ToString(), oModifiedLocation.ReplenishAmount.ToString(), oOriginalLocation.BranchID, lHistory);

                        }

                        // Reorder Point Unit ID
                        if (oOriginalLocation.ReorderPointUnitID != oModifiedLocation.ReorderPointUnitID)
                        {
                            // Only the fact that the unit changed is recorded. The unit IDs are
                            // not turned into names or shown.
                            lHistory.Add(new Tuple<string, int>(oOriginalLocation.BranchDisplay + ": The reorder point unit has changed", oOriginalLocation.BranchID));
                        }

                        //Minimum quantity for kan ban
                        if (oOriginalLocation.KanBanMinQuantity != oModifiedLocation.KanBanMinQuantity)
                        {
                            CheckForChange(oOriginalLocation.BranchDisplay + ": Minimum kan ban quantity", oOriginalLocation.KanBanMinQuantity.ToString(), oModifiedLocation.KanBanMinQuantity.ToString(), oOriginalLocation.BranchID, lHistory);
                        }

                        //maximum quantity for kan ban
                        if (oOriginalLocation.KanBanMaxQuantity != oModifiedLocation.KanBanMaxQuantity)
                        {
                            CheckForChange(oOriginalLocation.BranchDisplay + ": Maximum kan ban quantity", oOriginalLocation.KanBanMaxQuantity.ToString(), oModifiedLocation.KanBanMaxQuantity.ToString(), oOriginalLocation.BranchID, lHistory);
                        }

                        //Skip inventory allocation on transfer
                        if (oOriginalLocation.SkipInventoryAllocationOnTransfer != oModifiedLocation.SkipInventoryAllocationOnTransfer)
                        {
                            CheckForChange(oOriginalLocation.BranchDisplay + ": Skip inventory allocation on transfer", oOriginalLocation.SkipInventoryAllocationOnTransfer.ToString(), oModifiedLocation.SkipInventoryAllocationOnTransfer.ToString(), oOriginalLocation.BranchID, lHistory);
                        }

                        // Stops at the first modified location with the same BranchID. If branch
                        // IDs are duplicated, only the first match is compared.
                        break;
                    }
                }
            }
            // return the history, or null when nothing has changed.
            if (lHistory.Count > 0)
            {
                // The list holds item-level entries first, in the order checked, followed by
                // per-location entries in the order of the original item's locations.
                return lHistory;
            }
            else
            {
                // Callers receive null rather than an empty list when nothing changed, or when
                // either item is missing, so they must check for null before using the result.
                return null;
            }
        }
        #endregion
    }
}
