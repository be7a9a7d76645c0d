namespace TormeVex.StockUnits
{
    /// <summary>One price mod action of a stock unit price; an ID below 0 is not saved yet.</summary>
    public class StockUnitPriceModAction
    {
        public int ID { get; set; }
        public string ModName { get; set; }
        public int ModOrder { get; set; }
        public StockUnitPriceModActions Action { get; set; }
        public float ActionAmount { get; set; }
        /// <summary>Changed since it was loaded, so it must be saved.</summary>
        public bool Dirty { get; set; }
    }
}
