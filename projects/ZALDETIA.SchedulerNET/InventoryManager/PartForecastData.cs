using System;

namespace ZALDETIA.InventoryManager
{
    /// <summary>One quantity of an item's forecast: what it is (sales order demand, purchase order
    /// supply...), the document it comes from, its date and quantity.</summary>
    public class PartForecastData
    {
        public PartForecastDataType QuantityType { get; set; }
        public string DocumentNumber { get; set; } = string.Empty;
        public DateTime Date { get; set; }
        public double Quantity { get; set; }
        /// <summary>Whether the date has passed without the quantity arriving.</summary>
        public bool PastDue { get; set; }
    }
}
