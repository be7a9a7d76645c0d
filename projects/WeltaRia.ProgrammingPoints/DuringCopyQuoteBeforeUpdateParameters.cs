using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Parameters of the hook raised while a quote is copied, before its lines are updated: the copy (Quote) and its source.</summary>
    public class DuringCopyQuoteBeforeUpdateParameters : BaseQuoteProgrammingPointParams
    {
        public DuringCopyQuoteBeforeUpdateParameters(clsQuotation newQuote, clsQuotation originalQuote, clsApplicationObject appObject)
            : base(appObject, newQuote)
        {
            OriginalQuote = originalQuote;
        }

        public clsQuotation OriginalQuote { get; private set; }
    }
}
