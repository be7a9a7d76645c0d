using System;
using System.Collections.Generic;
using TormeVex.Scheduling;

namespace TormeVex.Purchasing
{
    /// <summary>
    /// One line of a purchase order: a part (item) ordered in a purchase unit, with its cost,
    /// quantities ordered and received (in purchase units; ConversionFactor gives stock units),
    /// dates and the work order it is bought for. PurchasedParts are the order's part records the
    /// line groups.
    /// </summary>
    public class PurchasedPartsGroup : ICloneable
    {
        public int PurchasedPartsGroupID { get; set; }
        public PurchaseOrderType Type { get; set; }
        public bool IsNew { get; set; }
        public bool ToBeDeleted { get; set; }
        public bool Reintegrate { get; set; }
        public int PartOrder { get; set; }
        public int ItemMasterID { get; set; }
        public int PartID { get; set; }
        public string PartCode { get; set; } = string.Empty;
        public string PartNumber { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public string ItemMasterDescription { get; set; } = string.Empty;
        public string PartDescription { get; set; } = string.Empty;
        public string PurchaseDescription { get; set; } = string.Empty;
        public string VendorDescription { get; set; } = string.Empty;
        public string LineItemDescription { get; set; } = string.Empty;
        public string PartInstructionDescription { get; set; } = string.Empty;
        public Dictionary<string, string> PartInstructions { get; set; } = new Dictionary<string, string>();
        public string VendorPartNumber { get; set; } = string.Empty;
        public string GroupingKey { get; set; } = string.Empty;
        public string ItemMasterExtraField1 { get; set; } = string.Empty;
        public string ItemMasterExtraField2 { get; set; } = string.Empty;
        public string GLAccountNumber { get; set; } = string.Empty;
        public string Comment { get; set; } = string.Empty;
        public string Rack { get; set; } = string.Empty;
        public string Slot { get; set; } = string.Empty;
        public PurchasedPartStatusEnum Status { get; set; }
        public int VarianceReasonID { get; set; }

        public string PurchaseUoM { get; set; } = string.Empty;
        public string PreviousPurchaseUoM { get; set; } = string.Empty;
        public string StockUoM { get; set; } = string.Empty;
        public double ConversionFactor { get; set; } = 1;
        public double PreviousConversionFactor { get; set; } = 1;

        public double Quantity { get; set; }
        public double? QuantityOriginal { get; set; }
        public double? QuantityValidated { get; set; }
        public double QuantityReceived { get; set; }
        public double PreviousQuantityReceived { get; set; }
        public double QuantityStock { get; set; }
        public double QuantityStockReceived { get; set; }
        public double Volume { get; set; }
        public double Weight { get; set; }

        public double BaseCost { get; set; }
        public decimal LandedCost { get; set; }
        public decimal NetCost { get; set; }
        public bool ExceedsMaxCost { get; set; }

        public DateTime ExpectedDate { get; set; }
        public bool HasOverwrittenExpectedDate { get; set; }
        public DateTime PromisedDate { get; set; }

        public Guid LineItemID { get; set; }
        public string LineItemMasterLineNumber { get; set; } = string.Empty;
        public string SalesOrderNumber { get; set; } = string.Empty;
        public string WorkOrderNumber { get; set; } = string.Empty;
        public bool UpdateWorkOrderLink { get; set; }

        /// <summary>The order's part records this line groups.</summary>
        public List<PurchasedPart> PurchasedParts { get; set; } = new List<PurchasedPart>();

        /// <summary>The line's share of the order's discounts (negative).</summary>
        public decimal Discount { get; set; }
        public string VarianceName { get; set; } = string.Empty;
        public string VarianceDescription { get; set; } = string.Empty;
        public string VarianceComment { get; set; } = string.Empty;
        public string VendorPartExtraField1 { get; set; } = string.Empty;
        public string VendorPartExtraField2 { get; set; } = string.Empty;

        /// <summary>The line's base cost times its quantity.</summary>
        internal decimal ExtendedCost { get { return (decimal)BaseCost * (decimal)Quantity; } }

        /// <summary>
        /// Whether the other line is the same line of the order: same part code, both cancelled or both not, the same
        /// trimmed description (unless IgnoreDescription) and the same sales line item.
        /// </summary>
        public bool IsIdenticalTo(PurchasedPartsGroup Other, bool IgnoreDescription)
        {
            return Other != null && PartCode == Other.PartCode
                && (Status == PurchasedPartStatusEnum.Cancelled) == (Other.Status == PurchasedPartStatusEnum.Cancelled)
                && (IgnoreDescription || Description.Trim() == Other.Description.Trim())
                && LineItemID == Other.LineItemID;
        }

        /// <summary>Whether the discount's filters let this line through.</summary>
        public bool DiscountApplies(VendorDiscount Discount, bool IgnoreDescription)
        {
            return Discount.Applies(this, IgnoreDescription);
        }

        /// <summary>Whether the landed cost's filters let this line through.</summary>
        public bool LandedCostApplies(LandedCost Cost, bool IgnoreDescription)
        {
            return Cost.Applies(this, IgnoreDescription);
        }

        /// <summary>Cancels the line and its part records, or puts them back open.</summary>
        public void UpdateCanceledStatus(bool Cancelled)
        {
            PurchasedPartStatusEnum status = Cancelled ? PurchasedPartStatusEnum.Cancelled : PurchasedPartStatusEnum.Open;
            Status = status;
            foreach (PurchasedPart part in PurchasedParts)
                part.Status = status;
        }

        public object Clone()
        {
            PurchasedPartsGroup clone = (PurchasedPartsGroup)MemberwiseClone();
            clone.PurchasedParts = new List<PurchasedPart>(PurchasedParts);
            clone.PartInstructions = new Dictionary<string, string>(PartInstructions);
            return clone;
        }
    }
}
