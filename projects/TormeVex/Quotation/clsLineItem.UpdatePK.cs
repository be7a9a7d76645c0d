using System;

namespace TormeVex.Quotation
{
    /// <summary>The line item members ZALDETIA.UpdatePK's EditItemShared calls.</summary>
    public partial class clsLineItem
    {
        public clsLineItem()
        {
        }

        /// <summary>A copy of the line item and its sub-lines with new IDs; the customer's pricing modifiers start empty.</summary>
        public clsLineItem(clsLineItem source)
        {
            clsLineItem copy = source.SmartClone(false, true);
            foreach (System.Reflection.PropertyInfo property in typeof(clsLineItem).GetProperties())
            {
                if (property.CanRead && property.CanWrite && property.GetIndexParameters().Length == 0)
                    property.SetValue(this, property.GetValue(copy));
            }
            Warranties.AddRange(copy.Warranties);
            PricingModifiersCustomer = new NameValue.clsNameValueVisibleList();
        }

        /// <summary>The line item's share of its line's quantity.</summary>
        public float Multiplier { get; set; }

        public System.IO.MemoryStream SpecialUnitDrawing { get; set; }

        /// <summary>The unit a line's quantity counts in.</summary>
        public string UnitOfMeasure { get; set; } = string.Empty;

        /// <summary>Windows and doors count by the piece.</summary>
        public void SetWindowAndDoorConfiguratorUnitOfMeasure()
        {
            UnitOfMeasure = "Each";
        }

        /// <summary>The special-order process is complete for the line item (and its sub-lines, when they get their own tasks).</summary>
        public bool IsSpecialOrderProcessComplete(bool includeChildLines)
        {
            if (!SpecialOrderProcessComplete)
                return false;
            return !includeChildLines || LineItems.TrueForAll(line => line.IsSpecialOrderProcessComplete(true));
        }

        public bool HasStartStopDates()
        {
            return StartQuoteDate != DateTime.MinValue || StopQuoteDate != DateTime.MinValue || StartOrderDate != DateTime.MinValue
                || StopOrderDate != DateTime.MinValue || StartShipDate != DateTime.MinValue || StopShipDate != DateTime.MinValue;
        }

        public DateTime GetStartQuoteDate() { return StartQuoteDate; }
        public DateTime GetStopQuoteDate() { return StopQuoteDate; }
        public DateTime GetStartOrderDate() { return StartOrderDate; }
        public DateTime GetStopOrderDate() { return StopOrderDate; }
        public DateTime GetStartShipDate() { return StartShipDate; }
        public DateTime GetStopShipDate() { return StopShipDate; }
        public DateTime GetShipDate() { return ShipDate; }
    }
}
