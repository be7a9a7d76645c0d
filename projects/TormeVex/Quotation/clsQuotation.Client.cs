using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the quoting client (ParadigmPlus) and its quote operations use.</summary>
    public partial class clsQuotation
    {
        /// <summary>A new quote, with an empty header (ZALDETIA.PKTesting's GetQuote fills it).</summary>
        public clsQuotation()
        {
            QuoteHeader = new clsQuoteHeader();
        }

        /// <summary>A quote worked on by the user and machine of the tag (with its empty header, as above: a loaded quote saved without one keeps it).</summary>
        public clsQuotation(PersonalInfoTag oPIT) : this()
        {
            PIT = oPIT;
        }

        /// <summary>Raised when the quote is marked changed (true) or saved (false), for the windows that show it.</summary>
        public event Action<bool, clsQuotation> SetQuoteDirty;

        public void OnSetQuoteDirty(bool Dirty, clsQuotation Quote)
        {
            if (SetQuoteDirty != null)
                SetQuoteDirty(Dirty, Quote);
        }

        /// <summary>The quote's totals before its discounts.</summary>
        public double TotalDealerPriceWithoutDiscount { get; set; }
        public double TotalCustomerPriceWithoutDiscount { get; set; }

        /// <summary>The quote's discount: amount and percent of the dealer total without it (the save prices the dealer totals just before).</summary>
        public double DiscountAmount { get; set; }
        public double DiscountPercent { get; set; }

        public void CalculateDiscountAmount()
        {
            DiscountAmount = TotalDealerPriceWithoutDiscount - TotalDealerPrice;
        }

        /// <summary>0 for a quote without a total.</summary>
        public void CalculateDiscountPercent()
        {
            DiscountPercent = TotalDealerPriceWithoutDiscount == 0 ? 0 : DiscountAmount * 100 / TotalDealerPriceWithoutDiscount;
        }

        /// <summary>The serialization, with its lines only when IncludeLineItemMasters.</summary>
        public string GetSerialization(bool IncludeLineItemMasters)
        {
            return GetSerialization(null, IncludeLineItemMasters);
        }

        /// <summary>
        /// The serialization with the lines of those IDs (all lines for null), or with none when
        /// IncludeLineItemMasters is false.
        /// </summary>
        public string GetSerialization(List<Guid> LineItemMasterIDs, bool IncludeLineItemMasters)
        {
            System.Xml.XmlDocument doc = new System.Xml.XmlDocument();
            doc.LoadXml(GetSerialization());
            foreach (System.Xml.XmlElement master in doc.DocumentElement.SelectNodes("LineItemMaster"))
            {
                Guid id;
                if (!IncludeLineItemMasters || (LineItemMasterIDs != null && !(Guid.TryParse(master.GetAttribute("ID"), out id) && LineItemMasterIDs.Contains(id))))
                {
                    doc.DocumentElement.RemoveChild(master);
                }
            }
            return doc.OuterXml;
        }

        /// <summary>How many removed lines wait to be deleted when the quote is saved.</summary>
        public int LineItemMasterToDeleteCount()
        {
            return LineItemMasterListToDelete == null ? 0 : LineItemMasterListToDelete.Count;
        }
    }
}
