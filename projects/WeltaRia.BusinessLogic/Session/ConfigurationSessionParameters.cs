/*
 * Holds what a configuration session is built with and collects what it produces. The constructor
 * copies its arguments into properties, and most of those can't be changed afterwards. It also
 * starts an empty output list. ConfiguratorAppConfig and User are read through MainDataAccess and
 * ConfiguratorAppObject on every access, so they follow whatever those hold at that moment. Parts
 * support is a separate step: until InitializeParts is called, CanAddParts stays false and PartsDA
 * stays null.
 */
using System;
using TormeVex;
using TormeVex.PerformanceData;
using TormeVex.Preferences;
using TormeVex.Quotation;
using WeltaRia.Data;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.PartsConfigurator;
using ZALDETIA.User;

namespace WeltaRia.BusinessLogic
{
    /// <summary>
    /// What the configurator hands a configuration session: the quote and brand data it works in,
    /// the line being edited, the configurator's settings and versions, and what the session
    /// hands back (the finished lines and how it ended).
    /// </summary>
    public partial class ConfigurationSessionParameters
    {
        /// <summary>
        /// Arguments are stored as given, with no null checks. A null data access or app object
        /// therefore only fails later, when a property that reads through it is used.
        /// </summary>
        public ConfigurationSessionParameters(clsLineItemMaster baseLIM, clsLineItemMaster editLIM,
            ConfiguratorAppObject configAppObject, clsQuotation quote, bool allowMultiSelect, bool screensRequired,
            IAppDataAccess odataAccess, MultiBrandDataAccess dataAccess, string token,
            ManufacturerMeasurementTypes displayMeasurementType, float fractionTolerance,
            bool revertToConfigDefaultValues, bool revertToCustomerPricing, ConfiguratorVersionInfo configuratorVersion,
            bool isDealerQuoteLine, int nextMinorLineNumber, bool noClientStockUnits, bool addingStandard,
            bool addingWindowSetStandard, bool readOnly, clsApplicationObject applicationObject,
            AProgrammingPoints programmingPoints, PreferenceGroupList preferenceGroupsConfiguration,
            string preferenceGroupsConfigurationXML, clsApplicationConfiguration applicationConfiguration,
            AWindowGroup windowGroup, ConfigurationSessionPerformanceInfo performance, bool remote,
            ClientInfo clientInfo, bool specialOrderUnit, TouchQuoteParameters touchQuoteParams,
            UserConfigurationChangeManager userConfigurationChanges,
            ProdNodeImageOverlayRepository prodNodeImageOverlayRepository, bool usingProductList,
            GlobalChangeList preferences, PresetDimensionParameters presetDimensionParams,
            bool skipTryAnswerProductSelectionWhenNoChoice)
        {
            EditedLIM = editLIM;
            ConfiguratorAppObject = configAppObject;
            Quote = quote;
            MainDataAccess = odataAccess;
            AllDataAccess = dataAccess;
            Token = token;
            DisplayMeasurementType = displayMeasurementType;
            FractionTolerance = fractionTolerance;
            // The bool named revertToConfigDefaultValues feeds KeepOverrideDealerPricing, and
            // revertToCustomerPricing feeds KeepOverrideCustomerPricing. Both are bool, so the
            // compiler won't catch a swapped pair at a call site.
            KeepOverrideDealerPricing = revertToConfigDefaultValues;
            KeepOverrideCustomerPricing = revertToCustomerPricing;
            VersionInfo = configuratorVersion;
            IsDealerQuoteLine = isDealerQuoteLine;
            NextMinorLineNumber = nextMinorLineNumber;
            NoClientStockUnits = noClientStockUnits;
            AddingStandard = addingStandard;
            AddingWindowSetStandard = addingWindowSetStandard;
            ReadOnly = readOnly;
            BraberenApplicationObject = applicationObject;
            BraberenAppConfig = applicationConfiguration;
            WindowGroup = windowGroup;
            ConfigurationSessionPerformanceInfo = performance;
            SpecialOrderUnitByDefault = specialOrderUnit;
            TouchQuoteParameters = touchQuoteParams;
            UserConfigurationChanges = userConfigurationChanges;
            UsingProductList = usingProductList;
            Preferences = preferences;
            PresetDimensions = presetDimensionParams;
            SkipTryAnswerProductSelectionWhenNoChoice = skipTryAnswerProductSelectionWhenNoChoice;
            // The list is created here and its setter is private. It is therefore never null, and
            // every finished line is added to this one instance.
            OutputLineItemMasters = new LineItemMasterList();
        }

        public ConfiguratorAppObject ConfiguratorAppObject { get; private set; }
        /// <summary>
        /// This is evaluated on each read from the current MainDataAccess, so after a brand switch
        /// it returns the new brand's settings. It throws if MainDataAccess is null.
        /// </summary>
        public ParadigmPlusAppConfig ConfiguratorAppConfig { get { return MainDataAccess.ParadigmPlusAppConfig; } }
        /// <summary>
        /// This is read through ConfiguratorAppObject on each access. It reflects any later change
        /// to that object's User, and it throws if the app object was passed as null.
        /// </summary>
        public clsUser User { get { return ConfiguratorAppObject.User; } }
        public clsApplicationObject BraberenApplicationObject { get; private set; }
        public clsApplicationConfiguration BraberenAppConfig { get; private set; }
        public clsQuotation Quote { get; private set; }
        /// <summary>The current brand's data access; the session switches it with the brand.</summary>
        public IAppDataAccess MainDataAccess { get; set; }
        /// <summary>
        /// Unlike MainDataAccess, this can't be reassigned after construction.
        /// </summary>
        public MultiBrandDataAccess AllDataAccess { get; private set; }
        public string Token { get; private set; }
        /// <summary>
        /// The constructor does not set this, so it reads 0 until something assigns it.
        /// </summary>
        public int TokenID { get; set; }
        public ManufacturerMeasurementTypes DisplayMeasurementType { get; private set; }
        public float FractionTolerance { get; private set; }
        public bool KeepOverrideDealerPricing { get; private set; }
        public bool KeepOverrideCustomerPricing { get; private set; }
        public ConfiguratorVersionInfo VersionInfo { get; private set; }
        public bool IsDealerQuoteLine { get; private set; }
        /// <summary>
        /// This starts at the constructor's value and is settable, so the session can move it on as
        /// it numbers further lines.
        /// </summary>
        public int NextMinorLineNumber { get; set; }
        public bool NoClientStockUnits { get; private set; }
        public bool AddingStandard { get; private set; }
        public bool AddingWindowSetStandard { get; private set; }
        public bool ReadOnly { get; private set; }
        public bool SpecialOrderUnitByDefault { get; private set; }
        /// <summary>The configurator's special order form and warranty message for a finished line (null: none).</summary>
        public Action<clsLineItemMaster> ShowSpecialOrderForm { get; set; }
        public Action<clsLineItemMaster> DisplayWarrantyInfo { get; set; }
        /// <summary>
        /// This is not set by the constructor and holds its type's default until assigned.
        /// </summary>
        public QuoteSpecialOrderApprovalChanges ForceQuoteSpecialOrderApproval { get; set; }
        public bool IsStepsConfigurator { get; set; }
        public bool UsingProductList { get; set; }
        public bool SkipTryAnswerProductSelectionWhenNoChoice { get; set; }
        public bool UpdateAssessmentBasedOnConfiguration { get; set; }
        /// <summary>
        /// This is settable, unlike most inputs, so the line being edited can be replaced during
        /// the session.
        /// </summary>
        public clsLineItemMaster EditedLIM { get; set; }
        public AWindowGroup WindowGroup { get; set; }
        public ConfigurationSessionPerformanceInfo ConfigurationSessionPerformanceInfo { get; private set; }
        public TouchQuoteParameters TouchQuoteParameters { get; set; }
        public UserConfigurationChangeManager UserConfigurationChanges { get; private set; }
        public GlobalChangeList Preferences { get; private set; }
        public PresetDimensionParameters PresetDimensions { get; private set; }
        /// <summary>
        /// Neither selection set is filled by the constructor; both are null until assigned.
        /// </summary>
        public ProductListSelections InitialProductListSelections { get; set; }
        public ProductListSelections ProductListSelections { get; set; }
        /// <summary>Messages of a failed product change, shown once by the next refresh.</summary>
        public LimitationList ChangeProductFailureMessages { get; set; }
        /// <summary>The lines the session finished, in order.</summary>
        public LineItemMasterList OutputLineItemMasters { get; private set; }
        /// <summary>
        /// This stays at the enum's default until the session records how it ended.
        /// </summary>
        public ConfiguratorReturnCode ReturnCode { get; set; }

        /// <summary>
        /// This is false from construction until InitializeParts sets it.
        /// </summary>
        public bool CanAddParts { get; private set; }
        /// <summary>
        /// This is null until InitializeParts is called, so parts code must check CanAddParts or
        /// the null first.
        /// </summary>
        public ZALDETIA.PartsConfigurator.Data.IDataAccess PartsDA { get; private set; }

        /// <summary>Lets the session add parts lines, through the parts configurator's data access.</summary>
        public void InitializeParts(bool canAddParts, PartsAppConfig partsAppConfig,
            ZALDETIA.PartsConfigurator.Data.IDataAccess partsDataAccess, string partImagesPhysicalPath, bool compareVolumeParts)
        {
            // Both values are overwritten on each call, so a later call replaces the earlier parts
            // setup.
            CanAddParts = canAddParts;
            PartsDA = partsDataAccess;
        }
    }
}
