namespace TormeVex.StockUnits
{
    /// <summary>The short description of a stock unit: number, brand, description and version.</summary>
    public class StockUnitDescription
    {
        public StockUnitDescription()
        {
        }

        public StockUnitDescription(int SKUID, string SKUNumber)
        {
            this.SKUID = SKUID;
            this.SKUNumber = SKUNumber;
        }

        public int SKUID { get; set; }
        public string SKUNumber { get; set; }
        public int BrandID { get; set; }
        public string BrandName { get; set; }
        public string OverrideDescription { get; set; }
        public int Version { get; set; }
        public string IntegrationID { get; set; }
        /// <summary>Line of the unit within its parent unit.</summary>
        public int LineNumber { get; set; }
    }
}
