using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Parameters of the hook raised once a copy or an alternate (NewQuote) of a quote is built, before it is saved.</summary>
    public class AfterQuoteCopyOrAlternateInfo : BaseQuoteProgrammingPointParams
    {
        public AfterQuoteCopyOrAlternateInfo(clsApplicationObject appObject, clsQuotation originalQuote, clsQuotation newQuote, bool keepOverridePrices)
            : base(appObject, originalQuote)
        {
            NewQuote = newQuote;
            KeepOverridePrices = keepOverridePrices;
        }

        public clsQuotation NewQuote { get; private set; }
        public bool KeepOverridePrices { get; private set; }
    }
}
