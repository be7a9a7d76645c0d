/*
 * Holds one purchase-order line's details for a part in public fields set by the constructor, and
 * orders such records by purchase order number, then line number, then part sequence number, so
 * sorting groups lines under each order.
 */
using System;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public class PartAlreadyOnPurchaseOrder :IComparable<PartAlreadyOnPurchaseOrder>
    {
        public int    PurchaseOrderNumber;
        public int    PurchaseOrderID;
        public string VendorName;
        public string LocationName;
        public int    PurchasedPartID;
        public PurchasedPartStatusEnum PurchasedPartStatus;
        public int LineNumber;
        public string PartCode;
        /// <summary>
        /// Only PartSequenceNumber, not this ID, takes part in ordering.
        /// </summary>
        public int PartSequenceID;
        public int PartSequenceNumber;
        /// <summary>
        /// Copies each argument into the field of the same name without checks.
        /// </summary>
        public PartAlreadyOnPurchaseOrder( int PurchaseOrderNumber, int PurchaseOrderID, string VendorName, string LocationName,
                                   int PurchasedPartID,  PurchasedPartStatusEnum PurchasedPartStatus, int LineNumber,
                                   string PartCode,
                                   int PartSequenceID,int PartSequenceNumber )
        {
            this.PurchaseOrderNumber  = PurchaseOrderNumber;
             this.PurchaseOrderID     =  PurchaseOrderID;
             this.VendorName      = VendorName;
             this.LocationName    = LocationName;
             this.PurchasedPartID = PurchasedPartID;
             this.PurchasedPartStatus  =PurchasedPartStatus ;
             this.LineNumber      = LineNumber;
             this.PartCode        = PartCode;
             this.PartSequenceID = PartSequenceID;
             this.PartSequenceNumber = PartSequenceNumber;
        }
        public int CompareTo(PartAlreadyOnPurchaseOrder other)
        {
            int c = Convert.ToInt32(this.PurchaseOrderNumber).CompareTo(Convert.ToInt32(other.PurchaseOrderNumber));
            if (c == 0)
                c = this.LineNumber.CompareTo(other.LineNumber);
            if (c == 0)
                c = this.PartSequenceNumber.CompareTo(other.PartSequenceNumber);
            return c;
        }
    }
}
