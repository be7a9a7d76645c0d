using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The quote members ZALDETIA.UpdatePK's EditItemShared calls when it adds, edits and renumbers lines.</summary>
    public partial class clsQuotation
    {
        /// <summary>The quote's preferences as XML, as the quote is saved with them.</summary>
        public string ConfiguratorPreferencesXML { get; set; } = string.Empty;

        /// <summary>The number after the highest line number of the quote.</summary>
        public int NextLineItemMasterNumber
        {
            get
            {
                int highest = 0;
                foreach (clsLineItemMaster line in LineItemMasters)
                    highest = Math.Max(highest, line.Number);
                return highest + 1;
            }
        }

        /// <summary>
        /// Numbers the lines in their order, each one after the line before it; a line whose number is
        /// locked (ZALDETIA.UpdatePK's incremental insert, the older part conversion's Convertor) keeps its number, and those after it follow on.
        /// </summary>
        public void ResetLineItemMasterNumber()
        {
            int number = 0;
            foreach (clsLineItemMaster line in LineItemMasters)
            {
                if (line.NumberLocked)
                    number = line.Number;
                else
                    line.Number = ++number;
            }
        }

        /// <summary>Puts the line at the index (at the end when the index is past it).</summary>
        public void InsertLineItemMaster(clsLineItemMaster line, int index)
        {
            if (index < 0 || index > LineItemMasters.Count)
                LineItemMasters.Add(line);
            else
                LineItemMasters.Insert(index, line);
        }

        /// <summary>Replaces the quote's line of the same ID with this one; adds it when the quote has none.</summary>
        public void EditLineItemMaster(clsLineItemMaster line)
        {
            int index = LineItemMasters.FindIndex(master => master.LineItemMasterID == line.LineItemMasterID);
            if (index < 0)
                LineItemMasters.Add(line);
            else
                LineItemMasters[index] = line;
        }

        /// <summary>The brand's lines, for a repricing of its tiered promotions (deleted and canceled lines too, unless activeOnly).</summary>
        public LineItemMasterList GetLineItemMastersToReprice(int brandID, bool activeOnly = false)
        {
            var lines = new LineItemMasterList();
            foreach (clsLineItemMaster line in LineItemMasters)
            {
                if (line.BrandID == brandID && (!activeOnly || !line.AllLinesCanceledOrDeleted()))
                    lines.Add(line);
            }
            return lines;
        }

        /// <summary>Whether lines of negative quantity (returns) may stand on the quote: on service orders when the setting allows it.</summary>
        public bool CanContainReturns(bool allowReturnsOnServiceOrders)
        {
            return allowReturnsOnServiceOrders && ChildType == ChildQuoteTypes.ServiceOrder;
        }

        /// <summary>The order type a quote takes by default: the one marked default, else the first.</summary>
        public OrderType GetHardcodedOrderType(List<OrderType> orderTypes)
        {
            if (orderTypes == null || orderTypes.Count == 0)
                return null;
            return orderTypes.Find(type => type.IsDefault) ?? orderTypes[0];
        }

        /// <summary>A copy of the quote with its lines, keeping the IDs.</summary>
        public clsQuotation SmartClone()
        {
            return SmartClone(true, true);
        }
    }
}
