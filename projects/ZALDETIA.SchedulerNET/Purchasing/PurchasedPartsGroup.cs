using System;
using System.Collections.Generic;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;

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
        /// <summary>The part instructions by name: their values.</summary>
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

        /// <summary>The cost of one purchase unit.</summary>
        public double BaseCost { get; set; }
        public decimal LandedCost { get; set; }
        /// <summary>One purchase unit with the line share of landed costs and discounts.</summary>
        public double NetCost { get; set; }
        /// <summary>The line share of the order discounts; discounts are held negative.</summary>
        public decimal Discount { get; set; }
        public bool ExceedsMaxCost { get; set; }

        public DateTime ExpectedDate { get; set; }
        public bool HasOverwrittenExpectedDate { get; set; }
        public DateTime PromisedDate { get; set; }

        public Guid LineItemID { get; set; }
        public string LineItemMasterLineNumber { get; set; } = string.Empty;
        public string SalesOrderNumber { get; set; } = string.Empty;
        public string WorkOrderNumber { get; set; } = string.Empty;
        public bool UpdateWorkOrderLink { get; set; }

        public string VarianceName { get; set; } = string.Empty;
        public string VarianceDescription { get; set; } = string.Empty;
        public string VarianceComment { get; set; } = string.Empty;
        public string VendorPartExtraField1 { get; set; } = string.Empty;
        public string VendorPartExtraField2 { get; set; } = string.Empty;
        public string Category { get; set; } = string.Empty;
        public string Class { get; set; } = string.Empty;
        public string Group { get; set; } = string.Empty;

        /// <summary>The order's part records this line groups.</summary>
        public List<PurchasedPart> PurchasedParts { get; set; } = new List<PurchasedPart>();

        /// <summary>The line's cost before landed costs and discounts.</summary>
        public decimal BaseExtendedCost
        {
            get { return Convert.ToDecimal(BaseCost * Quantity); }
        }

        /// <summary>Cancels the line and its parts, or restores them to open.</summary>
        public void UpdateCanceledStatus(bool Canceled)
        {
            Status = Canceled ? PurchasedPartStatusEnum.Cancel : PurchasedPartStatusEnum.Open;
            foreach (PurchasedPart part in PurchasedParts)
            {
                part.Status = Status;
            }
        }

        /// <summary>Whether a landed cost's filters let this line through; ranges of cost read its base and landed cost so far.</summary>
        public bool LandedCostApplies(LandedCost Cost, bool IsStock)
        {
            return LandedCostApplies(Cost, IsStock, BaseExtendedCost + LandedCost);
        }

        public bool LandedCostApplies(LandedCost Cost, bool IsStock, decimal BaseAndLandedCost)
        {
            foreach (LandedCostFilter filter in Cost.Filters)
            {
                bool passes;
                if (filter.FilterType == LandedCostFilterType.ItemFilter)
                {
                    passes = ItemFilterPasses((int)filter.ItemFilterType, filter.ItemFilterValue);
                }
                else if (filter.FilterType == LandedCostFilterType.Range)
                {
                    decimal value = filter.RangeFilterMethod == LandedCostRangeFilterMethod.BaseAndLandedCost ? BaseAndLandedCost
                        : RangeValue(filter.RangeFilterMethod.ToString());
                    passes = InRange(value, filter.RangeMin, filter.RangeMax);
                }
                else
                {
                    passes = filter.PPGFilter == null ? !filter.PPGFilterInclusive
                        : PurchaseLib.PurchasedPartGroupsAreIdentical(filter.PPGFilter, this, IsStock) == filter.PPGFilterInclusive;
                }
                if (!passes)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// Whether a vendor discount's filters let this line through. A repair line takes a
        /// discount only when a filter names it.
        /// </summary>
        public bool DiscountApplies(VendorDiscount Discount, bool IsRepair)
        {
            bool named = false;
            foreach (VendorDiscountFilter filter in Discount.Filters)
            {
                bool passes;
                switch (filter.FilterType)
                {
                    case VendorDiscountFilterType.Item:
                        passes = ItemFilterPasses((int)filter.ItemFilterType, filter.ItemFilterValue);
                        break;
                    case VendorDiscountFilterType.Range:
                        passes = InRange(RangeValue(filter.RangeFilterMethod.ToString()), filter.RangeMin, filter.RangeMax);
                        break;
                    case VendorDiscountFilterType.Quantity:
                        passes = InRange(Convert.ToDecimal(Quantity), filter.RangeMin, filter.RangeMax);
                        break;
                    default:
                        bool same = filter.PurchasedPartsGroupFilter != null
                            && PurchaseLib.PurchasedPartGroupsAreIdentical(filter.PurchasedPartsGroupFilter, this, Type == PurchaseOrderType.Stock);
                        named = named || (same && filter.PurchasedPartsGroupFilterInclusive);
                        passes = filter.PurchasedPartsGroupFilter == null ? !filter.PurchasedPartsGroupFilterInclusive
                            : same == filter.PurchasedPartsGroupFilterInclusive;
                        break;
                }
                if (!passes)
                {
                    return false;
                }
            }
            return !IsRepair || named;
        }

        /// <summary>The line's category, class or group (by the filter's item type), compared ignoring case.</summary>
        private bool ItemFilterPasses(int ItemFilterType, string Value)
        {
            string own = ItemFilterType == 0 ? Category : ItemFilterType == 1 ? Class : Group;
            return string.Equals(Value ?? string.Empty, own ?? string.Empty, StringComparison.OrdinalIgnoreCase);
        }

        private decimal RangeValue(string Method)
        {
            switch (Method)
            {
                case "BaseCost": return BaseExtendedCost;
                case "Quantity": return Convert.ToDecimal(Quantity * ConversionFactor);
                case "Volume": return Convert.ToDecimal(Volume * Quantity * ConversionFactor);
                case "Weight": return Convert.ToDecimal(Weight * Quantity * ConversionFactor);
            }
            return BaseExtendedCost + LandedCost;
        }

        private static bool InRange(decimal Value, decimal? Min, decimal? Max)
        {
            return (!Min.HasValue || Value >= Min.Value) && (!Max.HasValue || Value <= Max.Value);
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
