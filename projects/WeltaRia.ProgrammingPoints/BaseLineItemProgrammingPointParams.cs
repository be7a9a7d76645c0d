using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// Parameters of a programming point raised for one line item of a quote.
    /// </summary>
    public class BaseLineItemProgrammingPointParams : BaseQuoteProgrammingPointParams
    {
        public BaseLineItemProgrammingPointParams(clsApplicationObject appObject, clsQuotation quote, clsLineItem lineItem)
            : base(appObject, quote)
        {
            LineItem = lineItem;
        }

        public clsLineItem LineItem { get; set; }
    }
}
