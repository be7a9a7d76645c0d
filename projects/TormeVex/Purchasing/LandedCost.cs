using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace TormeVex.Purchasing
{
    /// <summary>Only the enum names are shown here, so what Auto, Fixed and Manual each mean comes from the code that reads this value.</summary>
    public enum LandedCostCostType
    {
        Auto,
        Fixed,
        Manual
    }

    /// <summary>
    /// The Description text is the label shown to users; the member name stays the stored value. ZALDETIA.SchedulerNET's templates name
    /// the part instruction method Part, ZALDETIA.SchedulerNET's purchase order PartInstruction: one value.
    /// </summary>
    public enum LandedCostDistributionMethod
    {
        [Description("Base and Landed Cost")]
        BaseAndLandedCost,
        [Description("Base Cost")]
        BaseCost,
        Quantity,
        Volume,
        Weight,
        [Description("Not Distributed")]
        NotDistributed,
        Part,
        PartInstruction = Part,
        [Description("None Across Shipment")]
        NoneAcrossShipment
    }

    public enum LandedCostFilterType
    {
        Item,
        Range,
        PurchasedPartsGroup,
        AllItemsTrue,
        ItemFilter = Item,
        ItemPriceRangeFilter = Range
    }

    public enum LandedCostItemFilterType
    {
        Category,
        Class,
        Group
    }

    public enum LandedCostRangeFilterMethod
    {
        [Description("Base and Landed Cost")]
        BaseAndLandedCost,
        [Description("Base Cost")]
        BaseCost,
        Quantity,
        Volume,
        Weight
    }

    /// <summary>ZALDETIA.SchedulerNET's templates name the part instruction rate Part, ZALDETIA.SchedulerNET's purchase order PartInstruction: one value; NoValue is None.</summary>
    public enum LandedCostRateType
    {
        [Description("Base and Landed Cost")]
        BaseAndLandedCost,
        [Description("Base Cost")]
        BaseCost,
        Quantity,
        Volume,
        Weight,
        None,
        Part,
        PartInstruction = Part,
        NoValue = None
    }

    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's landed cost templates, ZALDETIA.SchedulerNET's landed cost control and purchase order).
    /// A condition limiting which purchase order lines a landed cost applies to: a range of the line's cost,
    /// quantity, volume or weight (both bounds inclusive, a null bound open), or a purchased parts group the line is
    /// (or, when not inclusive, is not) identical to.
    /// </summary>
    public class LandedCostFilter
    {
        public int LandedCostTemplateID { get; set; }
        public string Name { get; set; } = string.Empty;
        public LandedCostFilterType FilterType { get; set; }
        public LandedCostItemFilterType ItemFilterType { get; set; }
        public string ItemFilterValue { get; set; } = string.Empty;
        public LandedCostRangeFilterMethod RangeFilterMethod { get; set; }
        public decimal? RangeMin { get; set; }
        public decimal? RangeMax { get; set; }
        public PurchasedPartsGroup PPGFilter { get; set; }
        public bool PPGFilterInclusive { get; set; } = true;
    }

    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's landed cost templates, ZALDETIA.SchedulerNET's landed cost control, PO report and purchase
    /// order). A cost added to a purchase order on top of its lines' prices (freight, duty, handling): a
    /// fixed or manual amount (Cost), or for Auto a rate (Cost) times the lines' cost, quantity, volume or weight,
    /// distributed over the lines its filters let through. DistributedCosts holds each line's share.
    /// </summary>
    public class LandedCost : ICloneable
    {
        public int LandedCostTemplateID { get; set; }
        public int PurchaseOrderID { get; set; }
        public string Name { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public decimal Cost { get; set; }
        public LandedCostCostType CostType { get; set; }
        public LandedCostRateType RateType { get; set; }
        public LandedCostDistributionMethod DistributionMethod { get; set; }
        public string PartInstructionForRateType { get; set; } = string.Empty;
        public string PartInstructionForDistribution { get; set; } = string.Empty;
        public string PartInstructionError { get; set; } = string.Empty;
        public int Order { get; set; }
        public bool CalculateAcrossShipment { get; set; }
        public decimal CalculatedCost { get; set; }
        public decimal TotalShipmentLandedCost { get; set; }
        public List<LandedCostFilter> Filters { get; set; } = new List<LandedCostFilter>();
        public Dictionary<PurchasedPartsGroup, decimal> DistributedCosts { get; set; } = new Dictionary<PurchasedPartsGroup, decimal>();

        /// <summary>Whether the filters let the line through; IgnoreDescription is handed to the PPG comparison.</summary>
        public bool Applies(PurchasedPartsGroup Line, bool IgnoreDescription)
        {
            foreach (LandedCostFilter filter in Filters)
            {
                if (filter.FilterType == LandedCostFilterType.PurchasedPartsGroup && filter.PPGFilter != null)
                {
                    if (filter.PPGFilter.IsIdenticalTo(Line, IgnoreDescription) != filter.PPGFilterInclusive)
                        return false;
                }
                else if (filter.FilterType == LandedCostFilterType.Range)
                {
                    decimal value = Basis(Line, filter.RangeFilterMethod);
                    if ((filter.RangeMin.HasValue && value < filter.RangeMin.Value) || (filter.RangeMax.HasValue && value > filter.RangeMax.Value))
                        return false;
                }
            }
            return true;
        }

        /// <summary>The line's value a rate or range reads: its cost (per unit), quantity, volume or weight.</summary>
        public static decimal Basis(PurchasedPartsGroup Line, LandedCostRangeFilterMethod Method)
        {
            switch (Method)
            {
                case LandedCostRangeFilterMethod.BaseAndLandedCost: return (decimal)Line.BaseCost + Line.LandedCost;
                case LandedCostRangeFilterMethod.BaseCost: return (decimal)Line.BaseCost;
                case LandedCostRangeFilterMethod.Quantity: return (decimal)Line.Quantity;
                case LandedCostRangeFilterMethod.Volume: return (decimal)Line.Volume;
                default: return (decimal)Line.Weight;
            }
        }

        public object Clone()
        {
            LandedCost clone = (LandedCost)MemberwiseClone();
            clone.Filters = new List<LandedCostFilter>(Filters);
            clone.DistributedCosts = new Dictionary<PurchasedPartsGroup, decimal>(DistributedCosts);
            return clone;
        }
    }

    /// <summary>A purchase order's landed costs, bound to the landed cost grid.</summary>
    public class LandedCostList : BindingList<LandedCost>
    {
        /// <summary>The line ZALDETIA.SchedulerNET's line editor (frmPurchasedPart) has open, while it is open; else null.</summary>
        public PurchasedPartsGroup CurrentPurchasedPartsGroup { get; set; }

        public LandedCostList Clone()
        {
            LandedCostList clone = new LandedCostList();
            foreach (LandedCost cost in this)
                clone.Add((LandedCost)cost.Clone());
            return clone;
        }
    }
}
