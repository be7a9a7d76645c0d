using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Parameters of the hook after a quote is closed.</summary>
    public class CloseQuoteInfo : BaseQuoteProgrammingPointParams
    {
        public CloseQuoteInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }
    }
}
