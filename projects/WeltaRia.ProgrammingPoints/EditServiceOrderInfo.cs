/*
 * Parameters for a service-order edit hook; the application object, quote and line item master all
 * go straight to the base constructor.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    public class EditServiceOrderInfo : BaseLineItemMasterProgrammingPointParams
    {
        #region Constructor
        public EditServiceOrderInfo (clsApplicationObject appObject, clsQuotation quote ,clsLineItemMaster lim) : base(appObject, quote, lim)
        { 
        }
        #endregion
       
        /// <summary>
        /// Starts false; nothing in this class sets it.
        /// </summary>
        public bool ServiceOrderEditedInProgrammingPoint { get; set; }         
    }
}
