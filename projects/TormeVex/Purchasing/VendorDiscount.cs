using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace TormeVex.Purchasing
{
    /// <summary>How a vendor discount's amount is set (stored as a byte).</summary>
    public enum VendorDiscountType : byte
    {
        Auto,
        Cost,
        Manual,
        Markup
    }

    /// <summary>What an Auto vendor discount's rate is worked out from (stored as a byte).</summary>
    public enum VendorDiscountRateType : byte
    {
        Auto,
        [Description("Part Instruction")]
        PartInstruction,
        [Description("Part Number")]
        PartNumber
    }

    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's discount control and filter dialog). Which kind of test a discount filter makes.</summary>
    public enum VendorDiscountFilterType
    {
        Item,
        Range,
        PPG,
        Quantity
    }

    /// <summary>The item field an item filter compares.</summary>
    public enum VendorDiscountItemFilterType
    {
        Category,
        Class,
        Group
    }

    /// <summary>The line value a range filter compares.</summary>
    public enum VendorDiscountRangeFilterMethod
    {
        [Description("Base Cost")]
        BaseCost,
        Quantity,
        Volume,
        Weight
    }

    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's discount control and filter dialog). A condition limiting which
    /// lines a discount applies to: the line's item field equals the value (ignoring case), a line value lies in the
    /// range (both bounds inclusive, a null bound open), the line's quantity reaches RangeMin (Quantity), or the line is (or, when
    /// not inclusive, is not) the purchased parts group named.
    /// </summary>
    public class VendorDiscountFilter
    {
        public int VendorDiscountTemplateID { get; set; }
        public string Name { get; set; } = string.Empty;
        public VendorDiscountFilterType FilterType { get; set; }
        public VendorDiscountItemFilterType ItemFilterType { get; set; }
        public string ItemFilterValue { get; set; } = string.Empty;
        public VendorDiscountRangeFilterMethod RangeFilterMethod { get; set; }
        public decimal? RangeMin { get; set; }
        public decimal? RangeMax { get; set; }
        public PurchasedPartsGroup PurchasedPartsGroupFilter { get; set; }
        public bool PurchasedPartsGroupFilterInclusive { get; set; } = true;
    }

    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's discount control, PO report and editor). A discount taken off a
    /// purchase order: a fixed Amount (Cost), a percentage of the lines' cost (Auto, Markup), or a Manual amount,
    /// spread over the lines its filters let through. DistributedDiscounts holds each line's share.
    /// </summary>
    public class VendorDiscount : ICloneable
    {
        public int VendorDiscountTemplateID { get; set; }
        public int PurchaseOrderID { get; set; }
        public string Name { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public VendorDiscountType DiscountType { get; set; }
        public VendorDiscountRateType RateType { get; set; }
        public string PartInstructionForRateType { get; set; } = string.Empty;
        public string PartInstructionError { get; set; } = string.Empty;
        public decimal Amount { get; set; }
        public int Order { get; set; }
        public bool CalculateAcrossShipment { get; set; }
        public bool ManuallyAddedToPurchaseOrder { get; set; }
        public decimal CalculatedAmount { get; set; }
        public decimal TotalShipmentDiscount { get; set; }
        public List<VendorDiscountFilter> Filters { get; set; } = new List<VendorDiscountFilter>();
        public List<int> RelatedItemMasterIDs { get; set; } = new List<int>();
        public Dictionary<PurchasedPartsGroup, decimal> DistributedDiscounts { get; set; } = new Dictionary<PurchasedPartsGroup, decimal>();

        /// <summary>Whether the filters let the line through (an item or range filter must match; PPG filters include or exclude the identical line).</summary>
        public bool Applies(PurchasedPartsGroup Line, bool IgnoreDescription)
        {
            foreach (VendorDiscountFilter filter in Filters)
            {
                switch (filter.FilterType)
                {
                    case VendorDiscountFilterType.PPG:
                        if (filter.PurchasedPartsGroupFilter != null && filter.PurchasedPartsGroupFilter.IsIdenticalTo(Line, IgnoreDescription) != filter.PurchasedPartsGroupFilterInclusive)
                            return false;
                        break;
                    case VendorDiscountFilterType.Quantity:
                        if (filter.RangeMin.HasValue && (decimal)Line.Quantity < filter.RangeMin.Value)
                            return false;
                        break;
                    case VendorDiscountFilterType.Range:
                        decimal value = filter.RangeFilterMethod == VendorDiscountRangeFilterMethod.BaseCost ? (decimal)Line.BaseCost
                            : filter.RangeFilterMethod == VendorDiscountRangeFilterMethod.Quantity ? (decimal)Line.Quantity
                            : filter.RangeFilterMethod == VendorDiscountRangeFilterMethod.Volume ? (decimal)Line.Volume : (decimal)Line.Weight;
                        if ((filter.RangeMin.HasValue && value < filter.RangeMin.Value) || (filter.RangeMax.HasValue && value > filter.RangeMax.Value))
                            return false;
                        break;
                    case VendorDiscountFilterType.Item:
                        if (RelatedItemMasterIDs.Count > 0 && !RelatedItemMasterIDs.Contains(Line.ItemMasterID))
                            return false;
                        break;
                }
            }
            return true;
        }

        public object Clone()
        {
            VendorDiscount clone = (VendorDiscount)MemberwiseClone();
            clone.Filters = new List<VendorDiscountFilter>(Filters);
            clone.RelatedItemMasterIDs = new List<int>(RelatedItemMasterIDs);
            clone.DistributedDiscounts = new Dictionary<PurchasedPartsGroup, decimal>(DistributedDiscounts);
            return clone;
        }
    }

    /// <summary>A purchase order's discounts, bound to the discount grid.</summary>
    public class VendorDiscountList : BindingList<VendorDiscount>
    {
        /// <summary>The line ZALDETIA.SchedulerNET's line editor (frmPurchasedPart) has open, while it is open; else null.</summary>
        public PurchasedPartsGroup CurrentPurchasedPartsGroup { get; set; }

        public VendorDiscountList Clone()
        {
            VendorDiscountList clone = new VendorDiscountList();
            foreach (VendorDiscount discount in this)
                clone.Add((VendorDiscount)discount.Clone());
            return clone;
        }
    }
}
