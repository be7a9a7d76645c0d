namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A condition limiting which purchase order lines a landed cost applies to: an item filter (the
    /// line's category, class or group equals the value, ignoring case), a range of the line's cost,
    /// quantity, volume or weight (both bounds inclusive, a null bound open), or a purchased part
    /// group the line is (or, when not inclusive, is not) identical to.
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
        public PurchasedPart PPGFilter { get; set; }
        public bool PPGFilterInclusive { get; set; } = true;
    }
}
