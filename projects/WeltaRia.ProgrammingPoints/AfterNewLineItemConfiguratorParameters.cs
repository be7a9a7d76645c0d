/*
 * Parameter object built from the application object and quotation; NewLIM is set separately after
 * construction and stays null until assigned.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class AfterNewLineItemConfiguratorParameters : BaseQuoteProgrammingPointParams
    {
        public AfterNewLineItemConfiguratorParameters(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote) { }

        public LineItemMasterList NewLIM { get; set; }
    }
}
