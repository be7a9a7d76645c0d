namespace TormeVex.StockUnits
{
    /// <summary>A stock unit's ID and number, with its brand's display name.</summary>
    public class StockUnitIDAndNumber
    {
        public int SKUID { get; set; }
        public string SKUNumber { get; set; }
        public string BrandDisplayName { get; set; }
    }
}
