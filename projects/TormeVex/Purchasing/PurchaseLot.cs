using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

namespace TormeVex.Purchasing
{
    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's editor, PurchasingClassLibrary and PO report; ZALDETIA.SchedulerNET's lot editor).
    /// One reception of a purchase order line into stock: quantities in stock units (Displayed* in the unit the
    /// user received in), cost per stock unit, and for lot-controlled items the branch and stock left.
    /// </summary>
    public class PurchaseLot
    {
        public int ID { get; set; }
        public int PurchaseOrderID { get; set; }
        public int ItemMasterID { get; set; }
        public int PurchasedPartsGroupsID { get; set; }
        public int BranchID { get; set; }
        public double ReceivedQuantity { get; set; }
        public double OriginalReceivedQuantity { get; set; }
        public double ReceivedQuantityChange { get; set; }
        public double OnHandQuantityAtReception { get; set; }
        public double ReceivedCost { get; set; }
        public decimal ReceivedServiceCost { get; set; }
        public decimal LandedCost { get; set; }
        public double PreviousAverageCost { get; set; }
        public double NewAverageCost { get; set; }
        public DateTime ReceivedDateTime { get; set; }
        public double DisplayedReceivedQuantity { get; set; }
        public string DisplayedReceivedUnit { get; set; } = string.Empty;
        public int? DisplayedReceivedUnitID { get; set; }
        public double DisplayedReceivedUnitConversionFactor { get; set; } = 1;
        public decimal StockQuantity { get; set; }
        public decimal StockQuantityUsed { get; set; }
        public decimal StockQuantityAvailable { get { return StockQuantity - StockQuantityUsed; } }
        public bool HasUsedPartSequence { get; set; }
        public bool ToBeDeleted { get; set; }
        public string VendorInvoiceNumber { get; set; } = string.Empty;
        public Guid LastModifiedUserID { get; set; }
        public string LastModifiedUsername { get; set; } = string.Empty;

        public PurchaseLot Clone()
        {
            return (PurchaseLot)MemberwiseClone();
        }

        /// <summary>A lot not yet saved has no ID.</summary>
        public bool IsNew()
        {
            return ID == 0;
        }
    }

    /// <summary>
    /// Written from its callers. A purchase order's lots. FilteredList gives the lots of one line (item,
    /// group and, for lot-controlled items, branch; 0 matches any branch) sharing the lot objects; with
    /// MaintainCurrentFilteredList set it is kept as CurrentFilteredList, which the lot editor binds to.
    /// </summary>
    public class PurchaseLotList : BindingList<PurchaseLot>
    {
        public bool MaintainCurrentFilteredList { get; set; }
        public PurchaseLotList CurrentFilteredList { get; private set; }

        public double TotalReceivedQuantity
        {
            get { return this.Sum(lot => lot.ReceivedQuantity); }
        }

        public PurchaseLotList FilteredList(int ItemMasterID, int PurchasedPartsGroupID, int BranchID)
        {
            PurchaseLotList filtered = new PurchaseLotList();
            foreach (PurchaseLot lot in this)
            {
                if (lot.ItemMasterID == ItemMasterID && lot.PurchasedPartsGroupsID == PurchasedPartsGroupID && (BranchID == 0 || lot.BranchID == BranchID))
                    filtered.Add(lot);
            }
            if (MaintainCurrentFilteredList)
                CurrentFilteredList = filtered;
            return filtered;
        }

        /// <summary>Builds a lot, adds it (and to the current filtered list when one is kept) and returns it; quantity and cost stay 0 until set.</summary>
        public PurchaseLot Create(int PurchaseOrderID, int ItemMasterID, double CurrentOnHandQuantity, DateTime ReceptionDateTime,
            int PurchasedPartsGroupID, int BranchID, Guid UserID, string UserName)
        {
            PurchaseLot lot = new PurchaseLot
            {
                PurchaseOrderID = PurchaseOrderID,
                ItemMasterID = ItemMasterID,
                OnHandQuantityAtReception = CurrentOnHandQuantity,
                ReceivedDateTime = ReceptionDateTime,
                PurchasedPartsGroupsID = PurchasedPartsGroupID,
                BranchID = BranchID,
                LastModifiedUserID = UserID,
                LastModifiedUsername = UserName
            };
            Add(lot);
            if (MaintainCurrentFilteredList && CurrentFilteredList != null)
                CurrentFilteredList.Add(lot);
            return lot;
        }

        public PurchaseLotList Clone()
        {
            PurchaseLotList clone = new PurchaseLotList();
            foreach (PurchaseLot lot in this)
                clone.Add(lot.Clone());
            return clone;
        }
    }
}
