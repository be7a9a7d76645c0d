/*
 * Parameter object that hands the application object, quotation and line item master to its base
 * constructor, adding nothing else.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class SaveToQuotePreferencesParameters : BaseLineItemMasterProgrammingPointParams
    {
        public SaveToQuotePreferencesParameters(clsApplicationObject appObject, clsQuotation quote, clsLineItemMaster lineItemMaster) : base(appObject, quote, lineItemMaster) { }
    }
}
