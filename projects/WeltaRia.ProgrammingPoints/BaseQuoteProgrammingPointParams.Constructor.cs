using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// Parameters of a programming point raised for a quote: the application object and the quote.
    /// </summary>
    public class BaseQuoteProgrammingPointParams : BaseProgrammingPointParams
    {
        public BaseQuoteProgrammingPointParams(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject)
        {
            Quote = quote;
        }

        public clsQuotation Quote { get; set; }
    }
}
