using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// Parameters of the hooks around a quote's update to the latest product knowledge: the quote,
    /// and, for a copy or an alternate, the quote it came from. A hook that changes the quote's
    /// header sets UpdateQuoteHeader, and the host rebuilds the header.
    /// </summary>
    public class BeforeAndAfterQuoteUpdatePKInfo : BaseQuoteProgrammingPointParams
    {
        public BeforeAndAfterQuoteUpdatePKInfo(clsApplicationObject appObject, clsQuotation quote, bool keepOverridePrices)
            : base(appObject, quote)
        {
            KeepOverridePrices = keepOverridePrices;
        }

        public BeforeAndAfterQuoteUpdatePKInfo(clsApplicationObject appObject, clsQuotation quote, clsQuotation originalQuote,
            bool keepOverridePrices, bool quoteHasOpenOrder)
            : this(appObject, quote, keepOverridePrices)
        {
            OriginalQuote = originalQuote;
            QuoteHasOpenOrder = quoteHasOpenOrder;
        }

        public clsQuotation OriginalQuote { get; private set; }
        public bool KeepOverridePrices { get; private set; }
        public bool QuoteHasOpenOrder { get; private set; }

        /// <summary>Whether the quote is a copy or an alternate of OriginalQuote.</summary>
        public bool ForCopyOrAlternate
        {
            get { return OriginalQuote != null; }
        }

        public bool UpdateQuoteHeader { get; set; }
    }
}
