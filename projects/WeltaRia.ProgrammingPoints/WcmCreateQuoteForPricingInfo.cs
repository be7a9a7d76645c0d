/*
 * Parameters for creating a quote for pricing; the constructor forwards application object and
 * quote to the base, and ErrorMessage is null until set.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class WcmCreateQuoteForPricingInfo : BaseQuoteProgrammingPointParams
    {        
        public WcmCreateQuoteForPricingInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        {           
        }

        /// <summary>
        /// [Read/Write]
        /// </summary>
        public string ErrorMessage { get; set; }
    }
}
