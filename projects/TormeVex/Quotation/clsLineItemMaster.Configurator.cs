using System.Linq;
using System.Text;
using TormeVex.StockUnits;

namespace TormeVex.Quotation
{
    public partial class clsLineItemMaster
    {
        /// <summary>The greatest number of the master's line items (0 with none).</summary>
        public int GreatestMinorNumber
        {
            get { return GetAllLineItems().Select(item => item.Number).DefaultIfEmpty(0).Max(); }
        }

        /// <summary>
        /// The master takes the stock unit it matches and its line items the stock units that
        /// go with it, in order (none clears them).
        /// </summary>
        public void ApplyClientSKU(StockUnitDescription ClientStockUnit, StockUnitDescriptionList LineItemStockUnits)
        {
            ClientSKU = ClientStockUnit;
            ClientSKUID = ClientStockUnit != null ? ClientStockUnit.SKUID : 0;
            var items = GetAllLineItems();
            for (int i = 0; i < items.Count; i++)
            {
                StockUnitDescription stockUnit = LineItemStockUnits != null && i < LineItemStockUnits.Count ? LineItemStockUnits[i] : null;
                items[i].ClientSKU = stockUnit;
                items[i].ClientSKUID = stockUnit != null ? stockUnit.SKUID : 0;
            }
        }

        /// <summary>The master's and its line items' numbers and IDs, one a line, for the verbose log.</summary>
        public string BuildLineItemNumberAndIDsDebugString()
        {
            var text = new StringBuilder();
            text.AppendLine("Master " + Number + ": " + LineItemMasterID);
            foreach (clsLineItem item in GetAllLineItems())
                text.AppendLine("  Item " + item.Number + ": " + item.LineItemID);
            return text.ToString();
        }

        /// <summary>A master made in code gets an (empty) unit configuration, as a loaded one has.</summary>
        public void EnsureUnitConfigurationFixed()
        {
            if (UnitConfiguration == null)
                UnitConfiguration = string.Empty;
        }
    }

    /// <summary>The line's state as WeltaRia.Client and the session read it, on a line that may be null (WeltaRia.Client's quick code edits a new group with none): no line is not booked and no special order, as a new line.</summary>
    public static class LineItemMasterStatus
    {
        /// <summary>Whether the line was booked: its first line item has an order date (the session's rule; StartOrderDate is its product group's).</summary>
        public static bool LineItemWasBooked(this clsLineItemMaster line)
        {
            return line?.FirstLineOrNull != null && line.FirstLineOrNull.OrderDate != System.DateTime.MinValue;
        }

        /// <summary>The special order status of the master's first line item that has one.</summary>
        public static SpecialOrderStatus GetSpecialStatus(this clsLineItemMaster line)
        {
            clsLineItem special = line?.GetAllLineItems().FirstOrDefault(item => item.specialOrderStatus != SpecialOrderStatus.None);
            return special != null ? special.specialOrderStatus : SpecialOrderStatus.None;
        }
    }
}
