using System;
using System.Drawing;
using TormeVex;
using TormeVex.PerformanceData;
using TormeVex.Preferences;
using TormeVex.Quotation;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.DECGraphic
{
    /// <summary>
    /// The combined product selection and DEC dialogs' configuration is the configuration session's
    /// parameters (the dialogs run a session over it), with the dialogs' icon, title and owner window.
    /// </summary>
    public partial class CombinedProductSelectionAndDECConfiguration
    {
        public CombinedProductSelectionAndDECConfiguration(clsLineItemMaster baseLIM, clsLineItemMaster editLIM,
            ConfiguratorAppObject configAppObject, clsQuotation quote, bool allowMultiSelect, bool screensRequired,
            IAppDataAccess odataAccess, MultiBrandDataAccess dataAccess, string token, Icon formIcon, string formTitle,
            ManufacturerMeasurementTypes displayMeasurementType, float fractionTolerance,
            bool revertToConfigDefaultValues, bool revertToCustomerPricing, ConfiguratorVersionInfo configuratorVersion,
            bool isDealerQuoteLine, int nextMinorLineNumber, bool noClientStockUnits, bool addingStandard,
            bool addingWindowSetStandard, bool readOnly, clsApplicationObject applicationObject,
            AProgrammingPoints programmingPoints, PreferenceGroupList preferenceGroupsConfiguration,
            string preferenceGroupsConfigurationXML, clsApplicationConfiguration applicationConfiguration,
            AWindowGroup windowGroup, ConfigurationSessionPerformanceInfo performance, bool remote, IntPtr parentWindowHandle,
            ClientInfo clientInfo, bool specialOrderUnit, TouchQuoteParameters touchQuoteParams,
            UserConfigurationChangeManager userConfigurationChanges, ProdNodeImageOverlayRepository prodNodeImageOverlayRepository)
            : base(baseLIM, editLIM, configAppObject, quote, allowMultiSelect, screensRequired, odataAccess, dataAccess, token,
                displayMeasurementType, fractionTolerance, revertToConfigDefaultValues, revertToCustomerPricing, configuratorVersion,
                isDealerQuoteLine, nextMinorLineNumber, noClientStockUnits, addingStandard, addingWindowSetStandard, readOnly,
                applicationObject, programmingPoints, preferenceGroupsConfiguration, preferenceGroupsConfigurationXML,
                applicationConfiguration, windowGroup, performance, remote, clientInfo, specialOrderUnit, touchQuoteParams,
                userConfigurationChanges, prodNodeImageOverlayRepository, false, null, null, false)
        {
            FormIcon = formIcon;
            FormTitle = formTitle;
            ParentWindowHandle = parentWindowHandle;
        }

        public Icon FormIcon { get; private set; }
        public string FormTitle { get; private set; }
        public IntPtr ParentWindowHandle { get; private set; }
    }
}
