using System;

namespace TormeVex.StockUnits
{
    /// <summary>
    /// An override dealer price of a stock unit for a client (Guid.Empty: every client) and a date
    /// range (DateTime.MinValue: open); an ID below 0 is not saved yet.
    /// </summary>
    public class StockUnitPrice
    {
        private StockUnitPriceModActionList m_lsPriceModActions = new StockUnitPriceModActionList();

        public int ID { get; set; }
        public int SKUID { get; set; }
        public Guid ChildClientID { get; set; }
        public DateTime EffectiveFrom { get; set; }
        public DateTime EffectiveTo { get; set; }
        public float OverrideDealerPrice { get; set; }
        /// <summary>Changed since it was loaded, so it must be saved.</summary>
        public bool Dirty { get; set; }

        public StockUnitPriceModActionList PriceModActions
        {
            get { return m_lsPriceModActions; }
        }
    }
}
