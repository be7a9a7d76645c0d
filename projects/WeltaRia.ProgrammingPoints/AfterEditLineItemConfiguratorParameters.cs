/*
 * Parameter object that hands the application object, quotation and line item master to its base
 * constructor and adds no members.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class AfterEditLineItemConfiguratorParameters : BaseLineItemMasterProgrammingPointParams
    {
        public AfterEditLineItemConfiguratorParameters(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster lim) : base(appObject, quote, lim) { }
    }
}
