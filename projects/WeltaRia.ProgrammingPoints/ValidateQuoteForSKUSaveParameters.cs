/*
 * Parameter object that forwards the application object and quotation to its base and adds one
 * settable string, ErrorMessage, which starts null.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class ValidateQuoteForSKUSaveParameters : BaseQuoteProgrammingPointParams
    {
        public string ErrorMessage { get; set; }

        /// <summary>
        /// The fully qualified parameter types name the same classes that the using directives
        /// above already import.
        /// </summary>
        public ValidateQuoteForSKUSaveParameters(ZALDETIA.ApplicationObject.clsApplicationObject appObject, TormeVex.Quotation.clsQuotation quote)
            : base(appObject, quote)
        {

        }
    }
}
