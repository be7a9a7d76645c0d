using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// Parameters of the hook raised while a quote is copied, once the user has chosen which
    /// override prices to keep; SkipUpdatePK is what the host would do.
    /// </summary>
    public class DuringCopyQuoteAfterPriceOverrideParameters : BaseQuoteProgrammingPointParams
    {
        public DuringCopyQuoteAfterPriceOverrideParameters(clsApplicationObject appObject, clsQuotation originalQuote, clsQuotation newQuote,
            bool keepOverridePricingQuote, bool keepOverridePricingLine, bool skipUpdatePK)
            : base(appObject, newQuote)
        {
            OriginalQuote = originalQuote;
            KeepOverridePricingQuote = keepOverridePricingQuote;
            KeepOverridePricingLine = keepOverridePricingLine;
            SkipUpdatePK = skipUpdatePK;
        }

        public clsQuotation OriginalQuote { get; private set; }
        public bool KeepOverridePricingQuote { get; private set; }
        public bool KeepOverridePricingLine { get; private set; }
        public bool SkipUpdatePK { get; private set; }
    }
}
