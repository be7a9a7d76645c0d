/*
 * Bundles an application object, a quotation and a line item, all handed unchanged to the base
 * constructor, with one writable flag.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class OnBaseSpecialOrderExternalApp1ClickParameters : BaseLineItemProgrammingPointParams
    {
        public OnBaseSpecialOrderExternalApp1ClickParameters(clsApplicationObject appObject, clsQuotation quote, clsLineItem li) : base(appObject, quote, li)
        {
        }

        /// <summary>
        /// Holds false until someone sets it; this class only stores the value.
        /// </summary>
        public bool IsExternalApp1Available { get; set; }
    }
}
