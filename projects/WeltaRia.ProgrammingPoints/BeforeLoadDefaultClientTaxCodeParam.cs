/*
 * Parameter object that passes an application object and quotation to its base class and adds one
 * settable boolean, IsTaxExempt, which starts false.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class BeforeLoadDefaultClientTaxCodeParam : BaseQuoteProgrammingPointParams
    {
        public bool IsTaxExempt { get; set; }

        public BeforeLoadDefaultClientTaxCodeParam(clsApplicationObject appObject, clsQuotation quote)
            :base(appObject, quote){}
    }
}
