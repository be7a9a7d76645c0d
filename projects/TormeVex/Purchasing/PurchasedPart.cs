using System;
using System.Collections.Generic;
using TormeVex.Scheduling;

namespace TormeVex.Purchasing
{
    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's purchase order editor, ZALDETIA.SchedulerNET's PurchaseLib and variance dialog, the written TempDataAccess).
    /// One part record of a purchase order line: the work order part sequence it is bought for, its quantities in
    /// purchase units (QuantityStock in stock units), cost, dates and variance. PurchasedPartGroupParts are the records
    /// PurchaseLib merged into this one.
    /// </summary>
    public class PurchasedPart : ICloneable
    {
        public int PurchasedPartID { get; set; }
        public string ID { get; set; } = string.Empty;
        public string PurchaseOrderID { get; set; } = string.Empty;
        public int PartSequenceID { get; set; }
        public string PartSequenceNumber { get; set; } = string.Empty;
        public int ItemMasterID { get; set; }
        public string PartNumber { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public string QuoteNumber { get; set; } = string.Empty;
        public string VendorPartNumber { get; set; } = string.Empty;
        public string GLAccountNumber { get; set; } = string.Empty;
        public string Comment { get; set; } = string.Empty;
        public string WorkOrderNumber { get; set; } = string.Empty;
        public string LineItemMasterLineNumber { get; set; } = string.Empty;
        public Guid LineItemID { get; set; }
        public PurchasedPartStatusEnum Status { get; set; }
        public int PurchasedPartOrder { get; set; }
        public bool IsInProperOrder { get; set; }

        public double Quantity { get; set; }
        public double QuantityReceived { get; set; }
        public double PreviousQuantityReceived { get; set; }
        public double QuantityStock { get; set; }
        public double QuantityStockReceived { get; set; }
        public string StockUoM { get; set; } = string.Empty;
        public decimal BaseCost { get; set; }

        public DateTime ExpectedReceiveDate { get; set; }
        public bool HasOverwrittenExpectedDate { get; set; }
        public DateTime ActualReceiveDate { get; set; }

        public string VarianceReasonID { get; set; } = string.Empty;
        public string VarianceComment { get; set; } = string.Empty;

        public List<PurchasedPart> PurchasedPartGroupParts { get; set; } = new List<PurchasedPart>();

        public object Clone()
        {
            PurchasedPart clone = (PurchasedPart)MemberwiseClone();
            clone.PurchasedPartGroupParts = new List<PurchasedPart>(PurchasedPartGroupParts);
            return clone;
        }
    }
}
