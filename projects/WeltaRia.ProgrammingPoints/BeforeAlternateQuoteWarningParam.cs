using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Parameters of the hook raised before an alternate's lines are updated (and the user warned of it).</summary>
    public class BeforeAlternateQuoteWarningParam : BaseQuoteProgrammingPointParams
    {
        public BeforeAlternateQuoteWarningParam(clsApplicationObject appObject, clsQuotation quote, ChangeType changeType,
            bool keepDealerPricing, bool keepCustomerPricing)
            : base(appObject, quote)
        {
            ChangeType = changeType;
            KeepDealerPricing = keepDealerPricing;
            KeepCustomerPricing = keepCustomerPricing;
        }

        public ChangeType ChangeType { get; private set; }
        public bool KeepDealerPricing { get; private set; }
        public bool KeepCustomerPricing { get; private set; }
    }
}
