/*
 * Carries a quote's settings for a line item container as plain settable properties. It does no
 * work of its own: the constructor hands the application object and quote to the base class, and
 * every other value is filled in by whoever creates the object.
 */
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using TormeVex;
using TormeVex.Quotation;
namespace WeltaRia.ProgrammingPoints
{
    public class LineItemMasterContainerSettings : BaseQuoteProgrammingPointParams
    {
        /// <summary>
        /// Only forwards both arguments to the base constructor, so every flag below starts as
        /// false and every reference as null until a caller assigns it.
        /// </summary>
        public LineItemMasterContainerSettings(clsApplicationObject appObject, clsQuotation quote)
            : base(appObject, quote)
        {
        }
        public bool ShowCustomDealerPrice { get; set; }
        public bool ShowCustomCustomerPrice { get; set; }
        public bool ShowCashDeposit { get; set; }
        public bool ShowDealerPrice { get; set; }
        public bool ShowCalculateCost { get; set; }
        public bool ShowDealerCustomPricing { get; set; }
        public bool EditDealerCustomPricing { get; set; }
        public bool TwoStepUser { get; set; }



        public bool ShowDealerCustomTax { get; set; }
        public bool ShowDealerCustomFreight { get; set; }
        public bool ShowDealerCustomMisc { get; set; }
        public bool ShowPricingTotalsOnLineItemsTab { get; set; }
        public bool EnablePOFunctionality { get; set; }
        public bool QuoteViewAllowed { get; set; }
        public bool POViewAllowed { get; set; }
        public bool POViewAllowedLimited { get; set; }
        public bool ShowPOViewAdmin { get; set; }
        public bool ShowPOViewImmediate { get; set; }
        /// <summary>
        /// These three strings are stored as given, with no checks for empty or null values.
        /// </summary>
        public string POControlAssemblyName { get; set; }
        public string POControlClassName { get; set; }
        public string POControlAssemblyPath { get; set; }


        /// <summary>
        /// Stays null unless set after construction.
        /// </summary>
        public AProgrammingPoints ProgrammingPoints { get; set; }

        /// <summary>
        /// These customer flags are separate from the dealer tax, freight and misc flags above, and
        /// each is set on its own.
        /// </summary>
        public bool ShowCustomerCustomTax { get; set; }

        public bool ShowCustomerCustomFreight { get; set; }

        public bool ShowCustomerCustomLabor { get; set; }
    }
}
