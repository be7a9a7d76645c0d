using System;
using System.Globalization;
using System.Xml;

namespace WeltaRia
{
    /// <summary>
    /// A vendor system's request about a quote: the RunFunction element's QuoteID, VendorID and
    /// DealerCopyLastUpdated (when the vendor's copy of the quote was last updated, ISO 8601)
    /// attributes beside its Action.
    /// </summary>
    public class QuoteInputData : RunFunctionBaseClass
    {
        public QuoteInputData(RunFunctionAction Action)
        {
            this.Action = Action;
        }

        public Guid QuoteID { get; set; }
        public int VendorID { get; set; }
        public DateTime DealerCopyLastUpdated { get; set; }

        protected override void Load(XmlElement Element)
        {
            base.Load(Element);
            Guid gQuoteID;
            QuoteID = Guid.TryParse(Element.GetAttribute("QuoteID"), out gQuoteID) ? gQuoteID : Guid.Empty;
            int iVendorID;
            VendorID = int.TryParse(Element.GetAttribute("VendorID"), NumberStyles.Integer, CultureInfo.InvariantCulture, out iVendorID) ? iVendorID : 0;
            DateTime dtUpdated;
            DealerCopyLastUpdated = DateTime.TryParse(Element.GetAttribute("DealerCopyLastUpdated"), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out dtUpdated)
                ? dtUpdated : DateTime.MinValue;
        }
    }
}
