/*
 * Parameter object whose constructor passes an application object, quotation and line item master
 * unchanged to BaseLineItemMasterProgrammingPointParams, adding nothing itself.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class LineItemMasterRelatedParams : BaseLineItemMasterProgrammingPointParams
    {
        public LineItemMasterRelatedParams(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster line)
            : base(appObject, quote, line)
        {
        }
    }
}
