/*
 * Declares the window-and-door configurator's contract twice. IConfigurator serves a caller in
 * another AppDomain: line item masters, quotes, users and parameter objects cross as serialized
 * strings. IConfiguratorNoDomain serves a caller in the same domain, where they pass as objects.
 * Most members pair up by name across the two, with NoDomain-suffixed variants where the type
 * changes. A ref string carries a parameter class's GetSerialization output in and lets the
 * configurator hand a rewritten one back. IConfiguratorNoDomainExtentions adds three object
 * setters that an out-of-domain configurator may also accept.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.NameValue;
using TormeVex.StockUnits;
using TormeVex.PerformanceData;
using TormeVex.CentralizedProductFiltering;
using TormeVex.Brands;
using WeltaRia.Data;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.User;
using ZALDETIA.LocalDataAccess;

namespace WeltaRia
{
    /// <summary>
    /// The window-and-door configurator (WeltaRia.Client's WindowAndDoorConfigurator), the configurator as a caller in another AppDomain sees it: line items, lists and settings cross as serialized strings.
    /// </summary>
    public interface IConfigurator
    {
        /// <summary>
        /// Write-only here and in the object interface, so a caller cannot read back which data
        /// source the configurator was given.
        /// </summary>
        ConfiguratorDataAccessModes DataAccessMode { set; }
        string[] GetBomItemNames(ConfiguratorBomItemTypes itemType);
        /// <summary>
        /// Records a configurator version GUID against a brand ID. Only the string interface
        /// declares this and AddBrandPKVersion.
        /// </summary>
        void AddBrandConfiguraotrVersion(int brandID, Guid version);
        void AddBrandPKVersion(int brandID, int version);
        bool AllowChangeBrandOnEdit { get; set; }
        bool AllowMultiSelect { get; set; }
        bool AllowAddPartsInXml { set; }
        bool AllowPerformanceDataToBeWritten { get; set; }
        /// <summary>
        /// The application configuration as a string; the object interface takes it as
        /// AppConfigNoDomain instead.
        /// </summary>
        String AppConfig { set; }
        /// <summary>
        /// The icon comes either as an Icon object or, through AppIconImage, as a string; only this
        /// interface declares the string form.
        /// </summary>
        Icon AppIcon { set; }
        string AppIconImage { set; }
        /// <summary>
        /// The application object as a string; the object interface sets ApplicationObject
        /// directly, as IConfiguratorNoDomainExtentions also can.
        /// </summary>
        string ApplicationObjectSerialized { set; }
        /// <summary>
        /// Params holds a GlobalChangesParameters serialization, which that class's string
        /// constructor reads. Because it is ref, the configurator can replace it with a
        /// serialization that carries the results back.
        /// </summary>
        bool ApplyGlobalChanges(ref String Params);
        /// <summary>
        /// Same pattern with a GlobalChangesSeriesParameters serialization, whose ErrorMessage,
        /// ResultXml and PKUpdateMessages are the outputs.
        /// </summary>
        bool ApplyGlobalChangesSeries(ref String Params);
        /// <summary>
        /// olom is a serialized line item master that comes back through ref. ErrorMessage is ref
        /// too, so the caller's starting text may be replaced.
        /// </summary>
        bool ApplyQuantityChange(ref string olom,float NewQuantity,ref string ErrorMessage);
        /// <summary>
        /// Discounts and promotions pass as strings here, and as DiscountInfoList and PromotionList
        /// objects in the object interface.
        /// </summary>
        String AvailableDiscounts { get; set; }
        String AvailablePromotions { get; set; }
        List<int> BrandsAllowed { get; set; }
        /// <summary>
        /// linesToBuild and the returned string are serialized line item master lists, the string
        /// form of the LineItemMasterList pair in the object interface.
        /// </summary>
        string BuildLineItemMastersFromAssessment(string linesToBuild, bool configuratorCalledFromPurchaseView);
        bool CalculateDPRatings { set; }
        /// <summary>
        /// The count comes back through ref, so it keeps the caller's value if the configurator
        /// never assigns it.
        /// </summary>
        bool CalculateNumberOfStandardFrameSizeAvailable(int windowsetID, ref int numberOfFrameSizeAvailable);
        /// <summary>
        /// Only in the string interface; the windowset's display image and name come back through
        /// ref.
        /// </summary>
        int CallAddFormForWindowsetID(ref Image WindowsetDisplayImage, ref string WindowsetDisplayName);
        bool CanAddParts { get; set; }
        string CentralizedProductFilterRules { get; set; }
        String ClientInfo { get; set; }
        int CompiledPKDLLType { set; }
        ConfigurationSessionPerformanceInfo ConfigurationSessionPerformanceData { get; set; }
        Guid ConfiguratorID { get; set; }
        Int32 ConfiguratorType { set; }
        int CurrentBrandID { get; set; }
        System.Guid CurrentVersion { get; set; }
        Int32 CurrentVersionNumber { get; set; }
        bool DebugMode { get; set; }
        /// <summary>
        /// Dispose is a plain member in both interfaces, and neither extends IDisposable. A using
        /// statement on the interface type does not compile, so callers must call Dispose
        /// explicitly.
        /// </summary>
        bool DestoryControlsInDispose { get; set; }
        void Dispose();
        /// <summary>
        /// The line item master crosses by ref so the lookup can rewrite it. Hash codes come back
        /// as a serialized string here and as a StockUnitHashCodeList in the object interface.
        /// </summary>
        bool DoStockUnitReverseLookup(ref string lineItemMasterSerialized, bool generateAllHashCodes, out string hashCodesSerialized);
        /// <summary>
        /// sParams is the serialized form of the ConfiguratorLineItemMasterParams the object
        /// interface takes; the New… methods with ref string sParams follow the same pattern.
        /// </summary>
        bool EditLineItemMaster(ref string sParams);
        /// <summary>
        /// HashCodes is out, so the configurator assigns it on every normal return, whatever the
        /// bool says.
        /// </summary>
        bool EditStockUnitLineItemMaster(ref string lom, out string HashCodes);
        DateTime EffectiveDate { set; }
        bool EnableTranslator { get; set; }
        TormeVex.QuoteSpecialOrderApprovalChanges ForceQuoteSpecialOrderApproval { get; set; }
        int FractionTolerance { set; }
        /// <summary>
        /// olom comes back through ref, so the caller must use the returned string to see what
        /// GenerateBOM wrote; the unit-config variant works the same way.
        /// </summary>
        bool GenerateBOM(ref string olom);
        bool GenerateBOMForUnitConfig(ref string olom);
        /// <summary>
        /// Brands go in as an int array and the grid configuration comes back serialized; the
        /// object interface uses List&lt;int&gt; and a list of AssessmentTQGridConfiguration.
        /// </summary>
        string GetAssessmentGridConfigurationSerialized(int[] brands);
        bool GetAttributeListForPKTesting(ref string attributes);
        ManufacturerMeasurementTypes GetBackendMeasurementType();
        /// <summary>
        /// Takes and returns a serialized brand list; the object interface passes BrandList
        /// objects.
        /// </summary>
        string GetBrandsSerialized(string sBrandListSerialized, bool AllowPKModifications);
        Int32 GetLatestVersionNumberWithoutInitialize();
        string GetLeadTime(string olom);
        bool GetPKData(string olom,ref string Data);
        /// <summary>
        /// Three overloads: a serialized line item master with or without a draw section, or a unit
        /// configuration string. The results are untyped ArrayLists, so callers cast each element.
        /// </summary>
        ArrayList GetPrimeContainers(string olom);
        ArrayList GetPrimeContainers(string olomm, int DrawSection);
        ArrayList GetPrimeContainersFromUnitConfig(string UnitConfiguration, int DrawSection);
        string GetWindowGroupReportingXML(string oLIMSerialization);
        bool GetWindowsetsForPKTesting(ref string windowsets);
        /// <summary>
        /// preferences is a single string; the object interface replaces this method with
        /// InitializeNoDomain and a parameter object.
        /// </summary>
        void Initialize(String preferences);
        bool IsDealerQuoteLine { set; }
        bool KeepLineNumbersOnCopy { get; set; }
        bool KeepOverRidePricing { get; set; }
        bool KeepOverriddenCustomerPricing { get; set; }
        DateTime LastModified { set; }
        Int32 LatestVersionNumber { get; set; }
        /// <summary>
        /// sLIM comes back through ref; the object interface takes a clsLineItemMaster by ref
        /// instead.
        /// </summary>
        bool LoadNewLineItemMasterFromUnitConfig(ref string sLIM);
        /// <summary>
        /// Only in the string interface, and olom goes in by value, so nothing about the line item
        /// comes back through the argument.
        /// </summary>
        bool LoadLineItemMaster(string olom);
        string EmailMessages { get; }
        /// <summary>
        /// Only the string interface takes a caller's log utility.
        /// </summary>
        WeltaRia.Log.LogUtility CallerVerboseDebugLog { get; set; }
        LocalDataAccessTypes LocalDataAccessType { get; set; }
        bool LockMullType { set; }
        int ManufacturerMeasurementType { set; }
        DateTime MarkupDate { set; }
        /// <summary>
        /// Same signature in both interfaces: the BOM XML is already a string and LineItemID is a
        /// Guid, so nothing needs converting.
        /// </summary>
        bool ModifyBom(ref string BomXML, Guid LineItemID);
        /// <summary>
        /// EdiData is an EDIConfiguratorData serialization, which that class's LoadSerialization
        /// reads back; the object interface takes the object itself.
        /// </summary>
        bool NewEDILineItemMaster(ref string olom, string EdiData, ref string ErrorMessage);
        bool NewLineItemMasterFromQuickCode(ref string sParams);
        bool NewLineItemMasterFromXML(ref string sParams);
        bool NewLineItemMasterFromNameValuePairs(ref string param);
        /// <summary>
        /// Display names come back through ref and Results through out, as a string here and as a
        /// GlobalChangesResultInfoList in the object interface. attributes is a string here and a
        /// GlobalChangeList there.
        /// </summary>
        bool NewLineItemMasterFromStandardSize(int windowsetID, string attributes, ref string lim, ref string widthDisplayName, ref string heightDisplayName, ref string nextWidthDisplayName, ref string nextHeightDisplayName, out string Results);
        bool NewLineItemMasterFromStockUnit(ref string sLIM);
        bool NewLineItemMasterFromWindowSetID(ref string sParams);
        bool NewLineItemMasterMulti(ref string sParams);
        bool NewLineItemMasterSingle(ref string sParams);
        bool NewStockUnitLineItemMaster(ref string lom, out string HashCodes);
        /// <summary>
        /// Same in both interfaces, taking only the windowset ID.
        /// </summary>
        bool NewWindowGroupFromWSIDAndLayout(int WSID);
        int NextMinorLineNumber { set; }
        NomenclaturePKTestResultData NomenclaturePKTestData { get; }
        string OperatingPath { get; set; }
        string PKConformanceRulesSerialized { get; set; }
        string PKPath { get; set; }
        Int32 PKVersionNumber { get; set; }
        /// <summary>
        /// The PK version information as XML; the object interface takes a PKDLLInfoByVersionList.
        /// </summary>
        string PKVersionXML { set; }
        ConfiguratorTypes? ParentConfiguratorType { get; set; }
        IntPtr ParentWindowHandle { get; set; }
        /// <summary>
        /// Read-only performance information as a string; the object interface returns a
        /// ParadigmPerformanceList.
        /// </summary>
        string PerformanceInfo { get; }
        string PreferenceGroupsConfigurationXML { get; set; }
        PricingVersions PricingVersion { set; }
        String PrivatePath { get; set; }
        string ProdNodeImageOverlayRepositorySerialized { set; }
        /// <summary>
        /// The quote as a string with both getter and setter; QuoteNoDomain is the object
        /// counterpart.
        /// </summary>
        string QuoteSerialized { get; set; }
        bool ReadOnly { get; set; }
        /// <summary>
        /// inputParamSerialized is the string form of the UpdateProductKnowledgeParams the object
        /// interface takes; the output type is the same in both.
        /// </summary>
        PKTestingReconstructConfigurationOutput ReconstructConfiguration(string inputParamSerialized);
        /// <summary>
        /// Only in the string interface; the serialized line item master is ref, so any change
        /// comes back in the caller's variable.
        /// </summary>
        List<int> RemoveValueAddBranchList(ref string lineItemMaster);
        /// <summary>
        /// Several ConfiguratorReturnCode names share a value (Accepted equals Success, Switch
        /// equals ReturnToCaller). Comparing with either name gives the same result, and a switch
        /// statement may use only one name per value.
        /// </summary>
        ConfiguratorReturnCode ReturnCode { get; }
        string ReturnCodeSupplement { get; }
        bool RunNomenclaturePKTest { get; set; }
        bool ScreensRequired { set; }
        /// <summary>
        /// Here olom is ref and Data goes in by value; GetPKData is the reverse, with Data ref and
        /// olom by value.
        /// </summary>
        bool SetPKData(ref string olom, string Data);
        /// <summary>
        /// The vendor's configurator data goes in as a string; SetPKVendorConfiguratorDataNoDomain
        /// takes a ConfiguratorInfoByPKVendor.
        /// </summary>
        void SetPKVendorConfiguratorData(String vendorBackendName, String PKVendorConfiguratorData);
        bool SetPreferencesOnDataAccessObject { get; set; }
        bool SpecialOrderUnit { get; set; }
        bool TestMode { set; }
        string Token { set; }
        /// <summary>
        /// paramsSerialization holds a CallConfiguratorTranslateLineItemDescriptionParams
        /// serialization; being ref, a rewritten one can come back to the caller.
        /// </summary>
        TormeVex.TranslatorReturnCodes TranslateLineItemDescription(ref string paramsSerialization);
        bool UpdateAssessmentBasedOnConfiguration { get; set; }
        /// <summary>
        /// olim is a serialized line item rather than a master; the object interface takes a
        /// clsLineItem by ref.
        /// </summary>
        bool UpdateLineItem(ref string olim, bool UpdatePrice);
        /// <summary>
        /// paramsSerialization is a CallConfiguratorCopyParams serialization, whose LineItemMaster
        /// and ErrorMessage can come back in the ref string.
        /// </summary>
        bool UpdateLineItemMasterForCopy(ref string paramsSerialization);
        /// <summary>
        /// sUpdatePKParams is the string form of UpdateProductKnowledgeParams; only the object
        /// interface adds an overload with ForceSaveSKUs.
        /// </summary>
        bool UpdateProductKnowledge( ref string sUpdatePKParams);
        /// <summary>
        /// Hash codes and an array of override price mods come back through out; the object
        /// interface also takes ForceSaveSKUs and returns the mods as clsNameValueVisibleList
        /// objects.
        /// </summary>
        bool UpdateStockUnitProductKnowledge(ref string lom, ref string Changes, bool IgnoreChangedPKData,out string HashCodes, out string[] OverridePriceModsPerLine);
        bool UseRaptorDBForTestPK { set; }
        string UserConfigurationChangesSerialized { get; set; }
        int UserMeasurementType { set; }
        /// <summary>
        /// UserObj is the serialized user object; UserXML is a separate string in both interfaces.
        /// </summary>
        String UserObj { get; set; }
        String UserXML { get; set; }
        bool ValidItemCode(string Code);
        string WarrantiesAvailableSerialized { get; set; }
        /// <summary>
        /// The web context has the same object type in both interfaces.
        /// </summary>
        TormeVex.WebConfiguratorContext WebContext { get; set; }
    }

    /// <summary>
    /// The window-and-door configurator (WeltaRia.Client's WindowAndDoorConfigurator), the configurator as a caller in its own AppDomain sees it: line items, lists and settings as objects.
    /// </summary>
    public interface IConfiguratorNoDomain
    {
        ConfiguratorDataAccessModes DataAccessMode { set; }
        string[] GetBomItemNames(ConfiguratorBomItemTypes itemType);
        bool AllowChangeBrandOnEdit { get; set; }
        bool AllowMultiSelect { get; set; }
        bool AllowAddPartsInXml { set; }
        bool AllowPerformanceDataToBeWritten { get; set; }
        /// <summary>
        /// Takes the configuration object where the string interface takes AppConfig.
        /// </summary>
        ZALDETIA.ApplicationConfiguration.clsApplicationConfiguration AppConfigNoDomain { set; }
        Icon AppIcon { set; }
        ZALDETIA.ApplicationObject.clsApplicationObject ApplicationObject { set; }
        /// <summary>
        /// parameters is a reference type, so whatever the configurator writes to it, such as
        /// results through AddResult, is visible to the caller afterwards without ref.
        /// </summary>
        bool ApplyGlobalChanges(GlobalChangesParameters parameters);
        bool ApplyGlobalChangesSeries(GlobalChangesSeriesParameters Params);
        /// <summary>
        /// lom is ref, so the configurator may replace the whole object rather than only change it.
        /// </summary>
        bool ApplyQuantityChange(ref TormeVex.Quotation.clsLineItemMaster lom, float NewQuantity, ref string ErrorMessage);
        /// <summary>
        /// Only the object interface has this controller, through which the configurator's control
        /// is sited in a host.
        /// </summary>
        IAssessmentConfiguratorController AssessmentConfiguratorController { get; set; }
        DiscountInfoList AvailableDiscountsNoDomain { get; set; }
        PromotionList AvailablePromotionsNoDomain { get; set; }
        List<int> BrandsAllowed { get; set; }
        LineItemMasterList BuildLineItemMastersFromAssessment(LineItemMasterList linesToBuild, bool configuratorCalledFromPurchaseView);
        bool CalculateDPRatings { set; }
        bool CalculateNumberOfStandardFrameSizeAvailable(int windowsetID, ref int numberOfFrameSizeAvailable);
        bool CanAddParts { get; set; }
        CentralizedProductFilterRuleSets CentralizedProductFilterRulesNoDomain { get; set; }
        ClientInfo ClientInfoNoDomain { get; set; }
        int CompiledPKDLLType { set; }
        ConfigurationSessionPerformanceInfo ConfigurationSessionPerformanceData { get; set; }
        Guid ConfiguratorID { get; set; }
        Int32 ConfiguratorType { set; }
        int CurrentBrandID { get; set; }
        System.Guid CurrentVersion { get; set; }
        Int32 CurrentVersionNumber { get; set; }
        bool DebugMode { get; set; }
        void Dispose();
        /// <summary>
        /// hashCodes is out and assigned on every normal return.
        /// </summary>
        bool DoStockUnitReverseLookup(clsLineItemMaster lineItemMaster, bool generateAllHashCodes, out StockUnitHashCodeList hashCodes);
        /// <summary>
        /// oParams is a reference type, so changes the configurator makes to it reach the caller
        /// without ref.
        /// </summary>
        bool EditLineItemMaster(ConfiguratorLineItemMasterParams oParams);
        bool EditStockUnitLineItemMaster(ref clsLineItemMaster oLIM, out StockUnitHashCodeList HashCodes);
        DateTime EffectiveDate { set; }
        bool EnableTranslator { get; set; }
        TormeVex.QuoteSpecialOrderApprovalChanges ForceQuoteSpecialOrderApproval { get; set; }
        int FractionTolerance { set; }
        bool GenerateBOM(ref clsLineItemMaster lom);
        bool GenerateBOMForUnitConfig(ref clsLineItemMaster lom);
        List<AssessmentTQGridConfiguration> GetAssessmentGridConfiguration(List<int> brands);
        bool GetAttributeListForPKTesting(ref PreferenceGroup attributes);
        ManufacturerMeasurementTypes GetBackendMeasurementType();
        BrandList GetBrands(BrandList lBrands, bool AllowPKModifications);
        /// <summary>
        /// The …ForBrand lookups exist only in the object interface, and each takes a brand ID.
        /// Those that also take a question, dimension or group key use a Guid, except
        /// GetMullExtensibleAnswersForBrand, which takes an int.
        /// </summary>
        NameGuidValueList GetGrilleAppAnswersForBrand(Guid QuestionID, int BrandID);
        NameGuidValueList GetGrilleAppQuestionsForBrand(int BrandID);
        NameIDList GetGrilleAppsForBrand(int BrandID);
        NameIDList GetGrillePatternsForBrand(int BrandID);
        string GetLeadTime(TormeVex.Quotation.clsLineItemMaster lom);
        IDictionary<string, string> GetLimitationsListForWindowset(int windowsetId);
        /// <summary>
        /// errors is out: a dictionary of conversion error levels keyed by string, assigned on
        /// every normal return.
        /// </summary>
        clsLineItemMaster GetLineItemMasterFromXML(System.Xml.Linq.XElement lineElem, out Dictionary<string, TormeVex.PKConversionErrorLevels> errors);
        NameIDList GetMullExtensibleAnswersForBrand(int QuestionID, int BrandID);
        NameIDList GetMullExtensibleQuestionsForBrand(int BrandID);
        NameIDList GetMullTypes();
        NameGuidValueList GetMullValuesForBrand(int BrandID);
        NameIDList GetMullsForBrand(int BrandID, int Orientation);
        bool GetPKData(TormeVex.Quotation.clsLineItemMaster lom, ref string Data);
        /// <summary>
        /// Typed object, as are PKDataCache and RunFirstLoadInitialization's argument, so the value
        /// can be passed on without a cast.
        /// </summary>
        Object GetPKDataCache(String pkCacheMRUInformationFilePath);
        /// <summary>
        /// Returns a CustomDimension whose Answers list holds CustomDimensionAsnswer items.
        /// </summary>
        CustomDimension GetPKTestingCustomDimensions(int windowsetId);
        ArrayList GetPrimeContainers(TormeVex.Quotation.clsLineItemMaster lom, int DrawSection);
        ArrayList GetPrimeContainers(TormeVex.Quotation.clsLineItemMaster lom);
        InTreeList GetProductCategoriesForBrand(int brandID);
        InTreeList GetProductTreeForBrand(int BrandID);
        /// <summary>
        /// A Guid? result, so null can be returned as a value distinct from Guid.Empty.
        /// </summary>
        Guid? GetQuestionGroupForWindowQuestion(Guid QuestionID, int BrandID);
        Guid? GetQuestionGroupForWrappingQuestion(Guid QuestionID, int BrandID);
        InTreeList GetSeriesFamiliesForBrand(int brandID);
        SeriesWindowSetInfoList GetSeriesForBrand(int BrandID);
        IEnumerable<string> GetValidWindowCallSizesForWindowset(int windowsetId, FrameMeasurementType measurementType, clsLineItemMaster lim);
        NameGuidValueList GetWindowAnswersForBrand(Guid QuestionID, int BrandID);
        NameGuidValueList GetWindowDimensionAnswersForBrand(Guid WindowDimensionID, int BrandID);
        NameGuidValueList GetWindowDimensionsForBrand(int BrandID);
        NameGuidValueList GetWindowQuestionGroupsForBrand(int BrandID);
        NameGuidValueList GetWindowQuestionsForBrand(Guid GroupID, int BrandID);
        NameGuidValueList GetWindowsetAnswersForBrand(Guid QuestionID, int BrandID);
        NameGuidValueList GetWindowsetDimensionAnswersForBrand(Guid DimensionID, int BrandID);
        NameGuidValueList GetWindowsetDimensionsForBrand(int BrandID);
        NameGuidValueList GetWindowsetQuestionsForBrand(int BrandID);
        bool GetWindowsetsForPKTesting(ref NameIDList windowsets);
        NameGuidValueList GetWrappingAnswersForBrand(Guid WrappingQuestionID, int BrandID);
        NameGuidValueList GetWrappingQuestionGroupsForBrand(int BrandID);
        NameGuidValueList GetWrappingQuestionsForBrand(Guid GroupID, int BrandID);
        /// <summary>
        /// The object counterpart of Initialize(String).
        /// </summary>
        void InitializeNoDomain(InitializeNoDomainParams inputParams);
        bool IsDealerQuoteLine { set; }
        bool KeepLineNumbersOnCopy { get; set; }
        bool KeepOverRidePricing { get; set; }
        bool KeepOverriddenCustomerPricing { get; set; }
        DateTime LastModified { set; }
        bool LoadNewLineItemMasterFromUnitConfig(ref clsLineItemMaster oLIM);
        LocalDataAccessTypes LocalDataAccessType { get; set; }
        bool LockMullType { set; }
        int ManufacturerMeasurementType { set; }
        DateTime MarkupDate { set; }
        bool ModifyBom(ref string BomXML, Guid LineItemID);
        bool NewEDILineItemMaster(ref clsLineItemMaster lom, EDIConfiguratorData oEdiData, ref string ErrorMessage);
        bool NewLineItemMasterFromCustomDimension(int windowsetID, GlobalChangeList attributes, ref clsLineItemMaster lim, Dictionary<string, string> customDimensionsAndAnswers, out GlobalChangesResultInfoList results);
        /// <summary>
        /// lim, frameWidth and frameHeight are ref, so the configurator can change what the caller
        /// passed; results is out.
        /// </summary>
        bool NewLineItemMasterFromFrameSize(int windowsetID, TormeVex.GlobalChangeList attributes, ref TormeVex.Quotation.clsLineItemMaster lim, ref float frameWidth, ref float frameHeight, out GlobalChangesResultInfoList results);
        bool NewLineItemMasterFromQuickCode(ConfiguratorLineItemMasterParams oParams);
        bool NewLineItemMasterFromStandardSize(int windowsetID, TormeVex.GlobalChangeList attributes, ref TormeVex.Quotation.clsLineItemMaster lim, ref string widthDisplayName, ref string heightDisplayName, ref string nextWidthDisplayName, ref string nextHeightDisplayName, out GlobalChangesResultInfoList Results);
        bool NewLineItemMasterFromStockUnit(ref clsLineItemMaster oLIM);
        bool NewLineItemMasterFromWindowSetID(ConfiguratorLineItemMasterParams parameters);
        bool NewLineItemMasterMulti(ConfiguratorLineItemMasterParams oParams);
        bool NewLineItemMasterSingle(ConfiguratorLineItemMasterParams oParams);
        /// <summary>
        /// Only in the object interface.
        /// </summary>
        bool NewQuickProject(ConfiguratorLineItemMasterParams multiParams);
        bool NewStockUnitLineItemMaster(ref clsLineItemMaster oLIM, out StockUnitHashCodeList HashCodes);
        bool NewWindowGroupFromWSIDAndLayout(int WSID);
        int NextMinorLineNumber { set; }
        NomenclaturePKTestResultData NomenclaturePKTestData { get; }
        string OperatingPath { get; set; }
        string PKConformanceRulesSerialized { get; set; }
        Object PKDataCache { set; }
        string PKPath { get; set; }
        Int32 PKVersionNumber { get; set; }
        PKDLLInfoByVersionList PKVersionXMLNoDomain { set; }
        ConfiguratorTypes? ParentConfiguratorType { get; set; }
        IntPtr ParentWindowHandle { get; set; }
        ParadigmPerformanceList PerformanceInfoNoDomain { get; }
        PreferenceGroupList PreferenceGroupsConfiguration { get; set; }
        PricingVersions PricingVersion { set; }
        String PrivatePath { get; set; }
        TormeVex.ProdNodeImageOverlayRepository ProdNodeImageOverlayRepository { set; }
        /// <summary>
        /// Programming points appear in the object interface and the extensions interface, not in
        /// the string interface.
        /// </summary>
        AProgrammingPoints ProgrammingPoints { set; }
        clsQuotation QuoteNoDomain { get; set; }
        bool ReadOnly { get; set; }
        PKTestingReconstructConfigurationOutput ReconstructConfiguration(UpdateProductKnowledgeParams inputParam);
        ConfiguratorReturnCode ReturnCode { get; }
        string ReturnCodeSupplement { get; }
        /// <summary>
        /// The parameters are a params array, so they can be passed as separate arguments; the
        /// result is object, so the caller casts it.
        /// </summary>
        object RunCustomPKFunction(int libraryID, string functionName, bool createWindowgroupFromFirstParameter, params object[] parameters);
        /// <summary>
        /// These three load-initialization methods exist only in the object interface.
        /// </summary>
        void RunFirstLoadInitialization(Object PKDataCache);
        void RunForLoadInitializationForNonPKCacheData(InitializationForNonPKCacheDataParms param);
        void RunForLoadTranslationsData();
        bool RunNomenclaturePKTest { get; set; }
        bool RunningCacheGeneration { get; set; }
        bool ScreensRequired { set; }
        bool SetPKData(ref clsLineItemMaster lom, string Data);
        void SetPKVendorConfiguratorDataNoDomain(string vendorBackendName, ConfiguratorInfoByPKVendor PKVendorConfiguratorInfo);
        bool SetPreferencesOnDataAccessObject { get; set; }
        bool SpecialOrderUnit { get; set; }
        bool TestMode { set; }
        string Token { set; }
        TormeVex.TranslatorReturnCodes TranslateLineItemDescription(CallConfiguratorTranslateLineItemDescriptionParams mainParams);
        bool UpdateAssessmentBasedOnConfiguration { get; set; }
        bool UpdateLineItem(ref clsLineItem olim, bool UpdatePrice);
        bool UpdateLineItemMasterForCopy(CallConfiguratorCopyParams copyParams);
        /// <summary>
        /// Overloaded; the string interface has only the form without ForceSaveSKUs.
        /// </summary>
        bool UpdateProductKnowledge(UpdateProductKnowledgeParams updatePKParams);
        bool UpdateProductKnowledge(UpdateProductKnowledgeParams updatePKParams, bool ForceSaveSKUs);
        bool UpdateStockUnitProductKnowledge (ref TormeVex.Quotation.clsLineItemMaster oLIM, ref string Changes, bool IgnoreChangedPKData, bool ForceSaveSKUs, out StockUnitHashCodeList HashCodes, out TormeVex.NameValue.clsNameValueVisibleList[] OverridePriceModsPerLine);
        /// <summary>
        /// The object counterpart of UserConfigurationChangesSerialized.
        /// </summary>
        UserConfigurationChangeManager UserConfigurationChanges { get; set; }
        int UserMeasurementType { set; }
        clsUser UserObjNoDomain { get; set; }
        String UserXML { get; set; }
        bool ValidItemCode(string Code);
        WarrantyList WarrantiesAvailable { get; set; }
        TormeVex.WebConfiguratorContext WebContext { get; set; }
    }

    /// <summary>
    /// What a configurator in another AppDomain may also take as objects: the programming points, the
    /// application object and a clone of the quote. WeltaRia.Client's configurator does not implement it; the
    /// caller casts with `as` and skips it then.
    /// </summary>
    public interface IConfiguratorNoDomainExtentions
    {
        /// <summary>
        /// Each member is write-only, so the configurator receives the objects but a caller cannot
        /// read them back through this interface.
        /// </summary>
        AProgrammingPoints ProgrammingPoints { set; }
        ZALDETIA.ApplicationObject.clsApplicationObject ApplicationObject { set; }
        clsQuotation Quote { set; }
    }

    /// <summary>The window-and-door configurator as its own type: ZALDETIA.CallOldParadigm calls it only through the two interfaces above.</summary>
    public interface IWindowAndDoorConfigurator
    {
    }
}
