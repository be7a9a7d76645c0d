using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// Parameters of a programming point raised for one line of a quote (a line item master).
    /// </summary>
    public class BaseLineItemMasterProgrammingPointParams : BaseQuoteProgrammingPointParams
    {
        public BaseLineItemMasterProgrammingPointParams(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster lineItemMaster)
            : base(appObject, quote)
        {
            LineItemMaster = lineItemMaster;
        }

        public clsLineItemMaster LineItemMaster { get; set; }
    }
}
