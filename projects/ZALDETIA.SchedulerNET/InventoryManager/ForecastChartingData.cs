using System;
using System.Collections.Generic;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// An item's forecast: its quantity on hand now, the production and purchase quantities past
    /// due, and the demand and supply expected by date (sales orders, purchase orders...).
    /// </summary>
    public class ForecastChartingData
    {
        public InventoryItem Item { get; set; }
        public string PartCode { get; set; }
        public double CurrentQty { get; set; }
        public double ProdPastDue { get; set; }
        public double POPastDue { get; set; }
        public SortedDictionary<DateTime, List<PartForecastData>> ForecastDateInfo { get; set; } = new SortedDictionary<DateTime, List<PartForecastData>>();
    }
}
