namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the PK test harness (WeltaRia.PKTestHarness) reads (its quote's line items, pricing and tools).</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>The touch quote button's text; null keeps the form's own.</summary>
        public string TouchQuoteLineItemsTabButtonText { get; private set; }
        /// <summary>The touch quote button's image, a file in the client folder.</summary>
        public string TouchQuoteLineItemsTabButtonImage { get; private set; } = string.Empty;
        public bool UseTouchQuoteForWindowsApplication { get; private set; }
        public bool UseTouchQuoteAssessmentsInBraberen { get; private set; }
        public bool EnableManagedAccessories { get; private set; }
        /// <summary>The assembly and class of a customer's managed accessories window; both empty for the default one.</summary>
        public string ManagedAccessoriesFormAssembly { get; private set; } = string.Empty;
        public string ManagedAccessoriesFormClass { get; private set; } = string.Empty;
        public bool EnableGlobalChangeFromConfigurator { get; private set; }
        public string GlobalChangesProductSearchMenuText { get; private set; } = string.Empty;
        public bool EnableGCCustomerTaxes { get; private set; }
        public bool UseWireFrameForCartLineImages { get; private set; }
        public bool UseBestDiscountCodePercentage { get; private set; }
        public bool DiscountCodesVisible { get; private set; }
        public bool ShowPricingTabOnPreferencesForm { get; private set; }
        public bool ShowBuildMore { get; private set; }
        /// <summary>The touch quote assessments: a configured line's assessment opens read-only.</summary>
        public bool TouchQuoteAssessmentsAreReadOnlyOnceConfigured { get; private set; }
        /// <summary>The touch quote assessments: the user may hide the customer price.</summary>
        public bool AllowHideCustomerPricing { get; private set; }

        private void ProcessPKTestHarnessSetting(string Name, string sValue, bool bValue)
        {
            switch (Name)
            {
                case "TouchQuoteLineItemsTabButtonText": TouchQuoteLineItemsTabButtonText = sValue; break;
                case "TouchQuoteLineItemsTabButtonImage": TouchQuoteLineItemsTabButtonImage = sValue; break;
                case "UseTouchQuoteForWindowsApplication": UseTouchQuoteForWindowsApplication = bValue; break;
                case "UseTouchQuoteAssessmentsInBraberen": UseTouchQuoteAssessmentsInBraberen = bValue; break;
                case "EnableManagedAccessories": EnableManagedAccessories = bValue; break;
                case "ManagedAccessoriesFormAssembly": ManagedAccessoriesFormAssembly = sValue; break;
                case "ManagedAccessoriesFormClass": ManagedAccessoriesFormClass = sValue; break;
                case "EnableGlobalChangeFromConfigurator": EnableGlobalChangeFromConfigurator = bValue; break;
                case "GlobalChangesProductSearchMenuText": GlobalChangesProductSearchMenuText = sValue; break;
                case "EnableGCCustomerTaxes": EnableGCCustomerTaxes = bValue; break;
                case "UseWireFrameForCartLineImages": UseWireFrameForCartLineImages = bValue; break;
                case "UseBestDiscountCodePercentage": UseBestDiscountCodePercentage = bValue; break;
                case "DiscountCodesVisible": DiscountCodesVisible = bValue; break;
                case "ShowPricingTabOnPreferencesForm": ShowPricingTabOnPreferencesForm = bValue; break;
                case "ShowBuildMore": ShowBuildMore = bValue; break;
                case "TouchQuoteAssessmentsAreReadOnlyOnceConfigured": TouchQuoteAssessmentsAreReadOnlyOnceConfigured = bValue; break;
                case "AllowHideCustomerPricing": AllowHideCustomerPricing = bValue; break;
                default: ProcessFavoritesSetting(Name, sValue, bValue); break;
            }
        }
    }
}
