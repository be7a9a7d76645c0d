using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;

using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>How a vendor discount's amount is read.</summary>
    public enum VendorDiscountType : byte
    {
        /// <summary>A rate of the lines' base cost.</summary>
        Auto,
        /// <summary>A rate of the lines' base cost, or of the number a part instruction holds.</summary>
        Cost,
        /// <summary>A fixed amount entered on the order.</summary>
        Manual,
        /// <summary>A fixed amount from the template.</summary>
        Markup
    }

    /// <summary>Where a cost discount's rate comes from.</summary>
    public enum VendorDiscountRateType : byte
    {
        Auto,
        [Description("Part Instruction")]
        PartInstruction,
        PartNumber = PartInstruction
    }

    public enum VendorDiscountItemFilterType : byte
    {
        Category,
        Class,
        Group
    }

    public enum VendorDiscountRangeFilterMethod : byte
    {
        [Description("Base Cost")]
        BaseCost,
        Quantity,
        Volume,
        Weight
    }

    /// <summary>
    /// A discount a vendor gives on a purchase order's lines: its template's terms, the filters
    /// choosing its lines, and what it came to on each line once worked out.
    /// </summary>
    public class VendorDiscount : ICloneable
    {
        public int VendorDiscountTemplateID { get; set; }
        public int PurchaseOrderID { get; set; }
        public string Name { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public VendorDiscountType DiscountType { get; set; }
        public VendorDiscountRateType RateType { get; set; }
        public decimal Amount { get; set; }
        public int Order { get; set; }
        public bool Overridden { get; set; }
        public bool CalculateAcrossShipment { get; set; }
        public bool ManuallyAddedToPurchaseOrder { get; set; }
        public string PartInstructionForRateType { get; set; } = string.Empty;
        public string PartInstructionError { get; set; }
        public decimal CalculatedAmount { get; set; }
        public decimal TotalShipmentDiscount { get; set; }
        public List<VendorDiscountFilter> Filters { get; set; } = new List<VendorDiscountFilter>();
        public List<int> RelatedItemMasterIDs { get; set; } = new List<int>();
        public Dictionary<PurchasedPartsGroup, decimal> DistributedDiscounts { get; set; } = new Dictionary<PurchasedPartsGroup, decimal>();

        public object Clone()
        {
            VendorDiscount clone = (VendorDiscount)MemberwiseClone();
            clone.Filters = new List<VendorDiscountFilter>(Filters);
            clone.RelatedItemMasterIDs = new List<int>(RelatedItemMasterIDs);
            clone.DistributedDiscounts = new Dictionary<PurchasedPartsGroup, decimal>(DistributedDiscounts);
            return clone;
        }
    }

    /// <summary>
    /// A condition limiting which lines a vendor discount applies to: the line's category, class or
    /// group (ignoring case), a range of its cost, quantity, volume or weight (bounds inclusive, a
    /// null bound open), or one line it is (or, when not inclusive, is not).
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

    public static class VendorDiscountLib
    {
        /// <summary>A discount from a template or purchase order row, with its template's filter and related item rows.</summary>
        public static VendorDiscount CreateDiscountFromDataRow(DataRow Row, DataTable Filters, DataTable RelatedItemMasterIDs)
        {
            VendorDiscount discount = BaseDataAccess.FillObject<VendorDiscount>(Row);
            if (Filters != null)
            {
                foreach (DataRow filterRow in Filters.Rows)
                {
                    if (BelongsTo(filterRow, discount))
                        discount.Filters.Add(BaseDataAccess.FillObject<VendorDiscountFilter>(filterRow));
                }
            }
            if (RelatedItemMasterIDs != null)
            {
                foreach (DataRow idRow in RelatedItemMasterIDs.Rows)
                {
                    if (BelongsTo(idRow, discount) && RelatedItemMasterIDs.Columns.Contains("ItemMasterID") && !idRow.IsNull("ItemMasterID"))
                        discount.RelatedItemMasterIDs.Add(Convert.ToInt32(idRow["ItemMasterID"]));
                }
            }
            return discount;
        }

        private static bool BelongsTo(DataRow Row, VendorDiscount Discount)
        {
            return !Row.Table.Columns.Contains("VendorDiscountTemplateID") || Row.IsNull("VendorDiscountTemplateID")
                || Convert.ToInt32(Row["VendorDiscountTemplateID"]) == Discount.VendorDiscountTemplateID;
        }
    }

    /// <summary>A purchase order's discounts; the part dialog names the line it is showing them for.</summary>
    public class VendorDiscountList : List<VendorDiscount>
    {
        public PurchasedPartsGroup CurrentPurchasedPartsGroup { get; set; }

        public VendorDiscountList Clone()
        {
            VendorDiscountList clone = new VendorDiscountList();
            clone.AddRange(this.Select(d => (VendorDiscount)d.Clone()));
            clone.CurrentPurchasedPartsGroup = CurrentPurchasedPartsGroup;
            return clone;
        }
    }

    /// <summary>A purchase order's landed costs; the part dialog names the line it is showing them for.</summary>
    public class LandedCostList : List<LandedCost>
    {
        public PurchasedPartsGroup CurrentPurchasedPartsGroup { get; set; }

        public LandedCostList Clone()
        {
            LandedCostList clone = new LandedCostList();
            clone.AddRange(this.Select(c => (LandedCost)c.Clone()));
            clone.CurrentPurchasedPartsGroup = CurrentPurchasedPartsGroup;
            return clone;
        }
    }
}
