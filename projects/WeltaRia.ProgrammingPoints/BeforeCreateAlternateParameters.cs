using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Parameters of the hook raised before an alternate is cloned from the quote.</summary>
    public class BeforeCreateAlternateParameters : BaseQuoteProgrammingPointParams
    {
        public BeforeCreateAlternateParameters(clsQuotation quote, clsApplicationObject appObject) : base(appObject, quote)
        {
        }
    }
}
