using System;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;

namespace ZALDETIA.CallOldParadigm
{
    /// <summary>
    /// The configurator setup in the forms that CallConfigurator.cs (the EDI, standard size, frame size and
    /// custom dimension lines) and CallConfigurator.MakeMultipleLinesFromOneLIM.cs (multiple lines from one) call it, with their own
    /// argument names (named arguments, so their order here is free). Each passes its values, in their places, to the setup in CallConfigurator320.cs and
    /// CallConfigurator.SetupConfigurator.cs; what that setup has no place for (the quote option mode, the residential view)
    /// is not passed on.
    /// </summary>
    public partial class CallConfigurator
    {
        private void SetupConfigurator(IConfigurator IConfig, ConfiguratorStruct versioninfo, Guid gClientID,
            DateTime UnitConfigLastModified, int brandID, bool useLatestPK, bool checkClientShipChange, bool hasChildQuotes,
            bool updatePkAndConfigData, bool dealerQuote, bool setProgrammingPointsMode, clsLineItemMaster lim = null, bool runNomenclature = false)
        {
            SetupConfigurator(IConfig, versioninfo, gClientID, useLatestPK, checkClientShipChange, hasChildQuotes,
                updatePkAndConfigData, UnitConfigLastModified, brandID, dealerQuote, setProgrammingPointsMode, null, lim, runNomenclature);
        }

        private void SetupConfigurator(IConfiguratorNoDomain IConfig, ConfiguratorStruct versioninfo, Guid gClientID,
            DateTime UnitConfigLastModified, int brandID, bool useLatestPK, bool checkClientShipChange, bool hasChildQuotes,
            bool updatePkAndConfigData, bool dealerQuote, bool setProgrammingPointsMode, clsLineItemMaster lim = null, bool runNomenclature = false)
        {
            SetupConfigurator(IConfig, versioninfo, gClientID, useLatestPK, checkClientShipChange, hasChildQuotes,
                updatePkAndConfigData, UnitConfigLastModified, brandID, dealerQuote, setProgrammingPointsMode, null, lim, runNomenclature);
        }

        private void SetupConfigurator(IConfiguratorNoDomain IConfig, ConfiguratorStruct versioninfo, Guid ClientID,
            bool SpecialOrder, bool KeepPrices, bool KeepCustomerPrices, bool PassPreferences, clsLineItemMaster LIMParams,
            DateTime UnitConfigLastModified, int BrandID, bool isDealerQuote, bool allowMultiSelect, int? QuoteOptionModeID,
            bool isResidentialView)
        {
            IConfig.AllowMultiSelect = allowMultiSelect;
            SetupConfigurator(IConfig, versioninfo, ClientID, SpecialOrder, KeepPrices, KeepCustomerPrices, PassPreferences,
                UnitConfigLastModified, BrandID, isDealerQuote, false, null, LIMParams, false);
        }

        /// <summary>The no-domain setup of the new-line calls that name allowAddPartsInXml (CallConfigurator.NewLineItemMasterMulti.cs).</summary>
        private void SetupConfigurator(IConfiguratorNoDomain IConfig, ConfiguratorStruct versioninfo, Guid gClientID, bool SpecialOrder, bool KeepPrices,
            bool KeepCustomerPrices, bool PassPreferences, DateTime LastModified, int iBrandID, bool IsDealerQuoteLine, bool forCaching, int? PKVendorID,
            clsLineItemMaster lineItemMaster, bool allowAddPartsInXml, bool runNomenclaturePKTest = false, bool loadImageOverlayRepository = false)
        {
            IConfig.AllowAddPartsInXml = allowAddPartsInXml;
            SetupConfigurator(IConfig, versioninfo, gClientID, SpecialOrder, KeepPrices, KeepCustomerPrices, PassPreferences, LastModified, iBrandID,
                IsDealerQuoteLine, forCaching, PKVendorID, lineItemMaster, runNomenclaturePKTest, loadImageOverlayRepository);
        }

        /// <summary>The setups of CallConfigurator.UpdateStateAfterConfigurator.cs's line from unit configuration, which name the line oIM.</summary>
        private void SetupConfigurator(IConfigurator IConfig, ConfiguratorStruct versioninfo, Guid gClientID, bool SpecialOrder, bool KeepPrices, bool KeepCustomerPrices,
            bool PassPreferences, DateTime LastModified, int iBrandID, bool IsDealerQuoteLine, bool InAppDomain, clsLineItemMaster oIM)
        {
            SetupConfigurator(IConfig, versioninfo, gClientID, SpecialOrder, KeepPrices, KeepCustomerPrices, PassPreferences, LastModified, iBrandID,
                IsDealerQuoteLine, InAppDomain, null, oIM, false);
        }

        private void SetupConfigurator(IConfiguratorNoDomain IConfig, ConfiguratorStruct versioninfo, Guid gClientID, bool SpecialOrder, bool KeepPrices, bool KeepCustomerPrices,
            bool PassPreferences, DateTime LastModified, int iBrandID, bool IsDealerQuoteLine, bool forCaching, clsLineItemMaster oIM)
        {
            SetupConfigurator(IConfig, versioninfo, gClientID, SpecialOrder, KeepPrices, KeepCustomerPrices, PassPreferences, LastModified, iBrandID,
                IsDealerQuoteLine, forCaching, null, oIM, false);
        }
    }
}
