/*
 * Parameters for a hook that sets the enabled state of existing sold-to tab controls. Each boolean
 * covers one control or action group, and all start false because the constructor only forwards
 * the application object and quote to the base.
 */
using ZALDETIA.ApplicationObject;
using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
   public class UpdateSoldToTabExistingControlPropertiesInfo:BaseQuoteProgrammingPointParams
    {
        public bool CustomerSearchAndAddEnabled { get; set; }

        public bool CustomerViewAndEditEnabled { get; set; }

        public bool ProjOwnerSearchAndAddEnabled { get; set; }

        public bool ProjOwnerViewAndEditEnabled { get; set; }

        /// <summary>
        /// Kept apart from the project owner search and edit flags; no rule here ties the three
        /// together.
        /// </summary>
        public bool ProjOwnerSameAsCustomerEnabled { get; set; }

        public bool JobInfoAddressControlEnabled { get; set; }

        public bool ShippingAddressControlEnabled { get; set; }

        public bool BillingAddressControlEnabled { get; set; }

        public bool OpportunitySearchEnabled { get; set; }

        public bool ContactSelectionEnabled { get; set; }

        public bool CustomerPONumberControlEnabled { get; set; }

        public bool CompanyControlEnabled { get; set; }

        public UpdateSoldToTabExistingControlPropertiesInfo(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        { 
        }
    }
}
