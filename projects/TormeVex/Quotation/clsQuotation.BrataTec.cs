using System;
using System.Globalization;

namespace TormeVex.Quotation
{
    /// <summary>The quote members BrataTec's delayed release (service orders) calls.</summary>
    public partial class clsQuotation
    {
        /// <summary>What the quote's extra fields hold, by index.</summary>
        public enum QuoteExtraFieldsIndexes
        {
            /// <summary>The delayed release flags (DelayedReleaseQuoteCompletedFlag), as GarvaFen reads ExtraFields[5].</summary>
            QuoteExcludesDelayedScreenLineItems = 5
        }

        public void SetSpecialHeaderDataDate(string name, DateTime value)
        {
            SetSpecialHeaderData(name, value.ToString(CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// A new quote of the given kind made from this one: its lines are copies with new IDs, each
        /// pointing at the line it came from (SourceLineItemMaster, SourceLineItem), this quote is its
        /// parent, and it has no quote number yet (the server draws one where it is empty).
        /// </summary>
        public clsQuotation CreateChildQuote(ChildQuoteTypes childType, bool deepClone)
        {
            clsQuotation child = SmartClone(true, deepClone);
            child.QuotationID = Guid.NewGuid();
            child.ChildType = childType;
            child.QuoteNumber = string.Empty;
            child.ParentQuotes = new QuoteRelationShipList();
            child.ChildQuotes = new QuoteRelationShipList();
            child.ParentQuotes.Add(new QuoteRelationShip { ParentID = QuotationID, ChildID = child.QuotationID, ParentQuoteNumber = QuoteNumber, ChildType = childType });
            foreach (clsLineItemMaster master in child.LineItemMasters)
            {
                master.SourceLineItemMaster = master.LineItemMasterID;
                master.LineItemMasterID = Guid.NewGuid();
                foreach (clsLineItem line in master.GetAllLineItems())
                {
                    line.SourceLineItem = line.LineItemID;
                    line.LineItemID = Guid.NewGuid();
                }
            }
            return child;
        }

        /// <summary>
        /// Prepares copied lines to be saved as new ones: their locks cleared, their special order approval
        /// and special order BOM removed when asked (ParadigmPlus's alternate and BrataTec's service order pass these).
        /// </summary>
        public void ResetLIMFieldsForCopy(bool removeSpecialOrderApproval, bool pkSetsSpecialOrderPrice, bool deepClone, bool removeBOM)
        {
            foreach (clsLineItemMaster master in LineItemMasters)
            {
                master.IsLocked = false;
                foreach (clsLineItem line in master.GetAllLineItems())
                {
                    line.IsLocked = false;
                    if (removeSpecialOrderApproval)
                        line.SpecialOrderApproval = false;
                    if (removeBOM)
                        line.SpecialOrderBOM = null;
                }
            }
        }

        /// <summary>Removes the lines whose quantity is zero or less.</summary>
        public void ClearZeroQuantityLineItemMasters()
        {
            LineItemMasters.RemoveAll(master => master.Quantity <= 0);
        }

        public void RemoveZeroQuantityLineItemMasters()
        {
            ClearZeroQuantityLineItemMasters();
        }

        public void RemoveLineItemMastersWithNoLineItems()
        {
            LineItemMasters.RemoveAll(master => master.LineItems.Count == 0);
        }
    }
}
