/*
 * Parameters for a new-line-item hook; it adds nothing to the base, and its constructor only
 * forwards the application object and quote.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class NewLineItemInfo : BaseQuoteProgrammingPointParams 
    {
        #region Constructor

        public NewLineItemInfo(clsApplicationObject appObject, clsQuotation quote) : base(appObject, quote)
        { 
        }    

        #endregion
    }
}
