/*
 * Parameter object with no members of its own: it only forwards the application object and
 * quotation to BaseQuoteProgrammingPointParams.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class BeforeMasterControlQuoteResponseUpdateControlsParameters : BaseQuoteProgrammingPointParams
    {
        public BeforeMasterControlQuoteResponseUpdateControlsParameters(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
    }
}
