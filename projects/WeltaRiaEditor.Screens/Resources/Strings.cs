/*
 * Gives the editor screens their localized texts by name. Each internal static property passes a
 * literal key to Get, and Get asks one shared ResourceManager for the string. The manager is built
 * on the first lookup from the embedded resource base name WeltaRiaEditor.Resources.Strings in
 * this class's assembly, then kept in resourceMan for every later read. No property caches its
 * text, so each read does a fresh lookup against the current UI culture. Callers need no setup and
 * no call order, because the first property read creates the manager.
 */
namespace WeltaRiaEditor
{
    /// <summary>The editor screens' own texts (the editor reads them as WeltaRiaEditor.Strings; no given file holds them).</summary>
    internal static class Strings
    {
        /// <summary>
        /// Holds the one manager once it is built. It is null only until the first read of
        /// ResourceManager, and after that the getter returns this same instance every time.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;

        /// <summary>
        /// Because it is internal, code elsewhere in this assembly can also look up keys that have
        /// no property here, through the same cached instance.
        /// </summary>
        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // Lazy creation: the first read takes this branch and every later read skips it.
                // Nothing resets the field, so the manager lives as long as the class stays
                // loaded.
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("WeltaRiaEditor.Resources.Strings", typeof(Strings).Assembly);
                return resourceMan;
            }
        }

        /// <summary>
        /// GetString(name) uses CultureInfo.CurrentUICulture at the moment of the call. It walks
        /// parent cultures down to the neutral resources and returns null if no culture has an
        /// entry with that name. The key must be non-null, and every caller here passes a constant
        /// literal.
        /// </summary>
        private static string Get(string name) { return ResourceManager.GetString(name); }

        /// <summary>
        /// Every property below follows one pattern: the getter passes Get a literal equal to its
        /// own name and returns whatever comes back. The literal, not the property name, drives the
        /// lookup. Renaming a property therefore keeps working, but editing a literal breaks the
        /// lookup, and that property returns null until the resource entry gets the same new name.
        /// Matching is case-sensitive, since the manager's IgnoreCase stays at its default of
        /// false.
        /// </summary>
        internal static string AreYouSureYouWantToDelete { get { return Get("AreYouSureYouWantToDelete"); } }
        internal static string AssociatedBrands { get { return Get("AssociatedBrands"); } }
        internal static string BackendNameAlreadyExist { get { return Get("BackendNameAlreadyExist"); } }
        internal static string BackendNameExceededCharLimit { get { return Get("BackendNameExceededCharLimit"); } }
        internal static string BackendNameRequired { get { return Get("BackendNameRequired"); } }
        internal static string CannotSaveInvalidData { get { return Get("CannotSaveInvalidData"); } }
        internal static string ClientGroups { get { return Get("ClientGroups"); } }
        internal static string Clients { get { return Get("Clients"); } }
        /// <summary>
        /// Get does no formatting, so this and every other text comes back exactly as stored in the
        /// resources. Any substitution of values into a text has to be done by the code that reads
        /// the property.
        /// </summary>
        internal static string CopyOf0 { get { return Get("CopyOf0"); } }
        internal static string DisplayNameRequired { get { return Get("DisplayNameRequired"); } }
        internal static string DoYouWantToSave { get { return Get("DoYouWantToSave"); } }
        internal static string DoYouWantToSaveYourChanges { get { return Get("DoYouWantToSaveYourChanges"); } }
        /// <summary>
        /// The EnterNumberFor...Offest keys from here through the Litespeed entries use the
        /// spelling Offest in both property name and literal. They resolve only while the resource
        /// entries keep that exact spelling.
        /// </summary>
        internal static string EnterNumberForBarThicknessField { get { return Get("EnterNumberForBarThicknessField"); } }
        internal static string EnterNumberForExteriorGrilleOffestField { get { return Get("EnterNumberForExteriorGrilleOffestField"); } }
        internal static string EnterNumberForInteriorGrilleOffestField { get { return Get("EnterNumberForInteriorGrilleOffestField"); } }
        internal static string EnterNumberForInternalGrilleOffestField { get { return Get("EnterNumberForInternalGrilleOffestField"); } }
        internal static string EnterNumberForLitespeedHeadOffestField { get { return Get("EnterNumberForLitespeedHeadOffestField"); } }
        internal static string EnterNumberForLitespeedSideOffestField { get { return Get("EnterNumberForLitespeedSideOffestField"); } }
        internal static string EnterNumberForMinimumDistanceField { get { return Get("EnterNumberForMinimumDistanceField"); } }
        internal static string ExcludedBrands { get { return Get("ExcludedBrands"); } }
        internal static string ExtraFieldsMarkedRequireData { get { return Get("ExtraFieldsMarkedRequireData"); } }
        /// <summary>
        /// The properties are not in alphabetical order, and lookup does not depend on position, so
        /// a new entry can go anywhere in the class.
        /// </summary>
        internal static string EnterValueForIntegerID { get { return Get("EnterValueForIntegerID"); } }
        internal static string EnterValueForLeadTimeField { get { return Get("EnterValueForLeadTimeField"); } }
        internal static string EnterValueForOrderField { get { return Get("EnterValueForOrderField"); } }
        internal static string ErrorSavingProductGroup { get { return Get("ErrorSavingProductGroup"); } }
        internal static string FloatValueMustBeNumerical { get { return Get("FloatValueMustBeNumerical"); } }
        internal static string OneOfTheDropDownControlsHasAnInvalidSelection { get { return Get("OneOfTheDropDownControlsHasAnInvalidSelection"); } }
        /// <summary>
        /// A key with no resource entry does not throw when its property is read. GetString returns
        /// null, so callers get null rather than an exception.
        /// </summary>
        internal static string ProductFilterAnyClient { get { return Get("ProductFilterAnyClient"); } }
        internal static string ProductFilterAnyConfiguratorContext { get { return Get("ProductFilterAnyConfiguratorContext"); } }
        internal static string ProductFilterAnyUser { get { return Get("ProductFilterAnyUser"); } }
        internal static string ProductFilterDirectionExclusive { get { return Get("ProductFilterDirectionExclusive"); } }
        internal static string ProductFilterDirectionInclusive { get { return Get("ProductFilterDirectionInclusive"); } }
        internal static string SaveSucceeded { get { return Get("SaveSucceeded"); } }
        internal static string StringValueIsTooLong { get { return Get("StringValueIsTooLong"); } }
        internal static string SuccessfullySaved { get { return Get("SuccessfullySaved"); } }
        internal static string TheNameIsRequired { get { return Get("TheNameIsRequired"); } }
        internal static string TheNameIsTooLong { get { return Get("TheNameIsTooLong"); } }
        internal static string ThisFieldIsRequired { get { return Get("ThisFieldIsRequired"); } }
        internal static string ValueMustBeNumerical { get { return Get("ValueMustBeNumerical"); } }
        internal static string ConfiguredQuickCode { get { return Get("ConfiguredQuickCode"); } }
        internal static string MakeASelectionOrCancel { get { return Get("MakeASelectionOrCancel"); } }
        internal static string SelectionRequired { get { return Get("SelectionRequired"); } }
        internal static string SingleWindowset { get { return Get("SingleWindowset"); } }
        internal static string PriceMod { get { return Get("PriceMod"); } }
        internal static string ProfileCategory { get { return Get("ProfileCategory"); } }
        internal static string ProfileSeries { get { return Get("ProfileSeries"); } }
        internal static string Template { get { return Get("Template"); } }
        internal static string Cancel { get { return Get("Cancel"); } }
        internal static string Remove { get { return Get("Remove"); } }
        internal static string Update { get { return Get("Update"); } }
        internal static string YouMustSelectAtLeastOneItem { get { return Get("YouMustSelectAtLeastOneItem"); } }
        internal static string DeleteProfileCategoryConfirm { get { return Get("DeleteProfileCategoryConfirm"); } }
        internal static string DeleteProfileSeriesConfirm { get { return Get("DeleteProfileSeriesConfirm"); } }
        internal static string BackendNameAltered { get { return Get("BackendNameAltered"); } }
        internal static string DoYouWantToRemoveLinks { get { return Get("DoYouWantToRemoveLinks"); } }
        /// <summary>
        /// Each read calls into the manager again. The manager keeps loaded resource sets per
        /// culture, so repeated reads look up an entry in a set that is already loaded rather than
        /// reading the embedded stream each time.
        /// </summary>
        internal static string ApplicationName { get { return Get("ApplicationName"); } }
        /// <summary>
        /// The culture is taken at call time. If CurrentUICulture changes, the next read of this or
        /// any other property gives the text for the new culture, with no need to reset
        /// resourceMan.
        /// </summary>
        internal static string VersionMismatchMessageWithBothVersions { get { return Get("VersionMismatchMessageWithBothVersions"); } }
        internal static string VersionMismatchMessageWithoutCatalogVersion { get { return Get("VersionMismatchMessageWithoutCatalogVersion"); } }
        internal static string NoneOfTheBrandVersionsMatchesThePKToolsVersion { get { return Get("NoneOfTheBrandVersionsMatchesThePKToolsVersion"); } }
        /// <summary>
        /// The CallSize entries that follow share only a name prefix. Each key again equals its
        /// property name, and the grouping is ordering within the class with no effect on lookup.
        /// </summary>
        internal static string CallSizeGroupLevelWindow { get { return Get("CallSizeGroupLevelWindow"); } }
        internal static string CallSizeGroupLevelWindowset { get { return Get("CallSizeGroupLevelWindowset"); } }
        internal static string CallSizeHeightTypeShortSide { get { return Get("CallSizeHeightTypeShortSide"); } }
        internal static string CallSizeHeightTypeFrameHeight { get { return Get("CallSizeHeightTypeFrameHeight"); } }
        internal static string CallSizeConfirmRemoveNamedHeight { get { return Get("CallSizeConfirmRemoveNamedHeight"); } }
        internal static string CallSizeConfirmRemoveUnnamedHeight { get { return Get("CallSizeConfirmRemoveUnnamedHeight"); } }
        internal static string CallSizeConfirmRemoveHeightNote { get { return Get("CallSizeConfirmRemoveHeightNote"); } }
        internal static string CallSizeConfirmRemoveNamedWidth { get { return Get("CallSizeConfirmRemoveNamedWidth"); } }
        internal static string CallSizeConfirmRemoveUnnamedWidth { get { return Get("CallSizeConfirmRemoveUnnamedWidth"); } }
        internal static string CallSizeConfirmRemoveWidthNote { get { return Get("CallSizeConfirmRemoveWidthNote"); } }
        internal static string CallSizeHeaderCaseNumber { get { return Get("CallSizeHeaderCaseNumber"); } }
        internal static string CallSizeHeaderCallWidth { get { return Get("CallSizeHeaderCallWidth"); } }
        internal static string CallSizeHeaderFrameWidth { get { return Get("CallSizeHeaderFrameWidth"); } }
        internal static string CallSizeHeaderFrameRadius { get { return Get("CallSizeHeaderFrameRadius"); } }
        internal static string CallSizeHeaderCallHeight { get { return Get("CallSizeHeaderCallHeight"); } }
        internal static string CallSizeDuplicateGroupName { get { return Get("CallSizeDuplicateGroupName"); } }
        internal static string CallSizeMissingWindowDimensions { get { return Get("CallSizeMissingWindowDimensions"); } }
        internal static string CallSizeMissingWindowsetDimensions { get { return Get("CallSizeMissingWindowsetDimensions"); } }
        internal static string CallSizeNoCase { get { return Get("CallSizeNoCase"); } }
        internal static string CallSizeCaseIncomplete { get { return Get("CallSizeCaseIncomplete"); } }
        internal static string CallSizeCaseDuplicateWithinGroup { get { return Get("CallSizeCaseDuplicateWithinGroup"); } }
        internal static string CallSizeCaseDuplicateAcrossGroups { get { return Get("CallSizeCaseDuplicateAcrossGroups"); } }
        internal static string CallSizeCasesDoNotAllowShortSide { get { return Get("CallSizeCasesDoNotAllowShortSide"); } }
        internal static string CallSizeCasesDoNotAllowRadius { get { return Get("CallSizeCasesDoNotAllowRadius"); } }
        internal static string CallSizeNoWidth { get { return Get("CallSizeNoWidth"); } }
        internal static string CallSizeNoHeight { get { return Get("CallSizeNoHeight"); } }
        internal static string CallSizeAnswerNotANumber { get { return Get("CallSizeAnswerNotANumber"); } }
        internal static string CallSizeAnswerMissingName { get { return Get("CallSizeAnswerMissingName"); } }
        internal static string CallSizeAnswerNameTooLong { get { return Get("CallSizeAnswerNameTooLong"); } }
        internal static string CallSizeDuplicateWidth { get { return Get("CallSizeDuplicateWidth"); } }
        internal static string CallSizeDuplicateHeight { get { return Get("CallSizeDuplicateHeight"); } }
        internal static string CallSizeNotAssigned { get { return Get("CallSizeNotAssigned"); } }
        /// <summary>
        /// If a satellite assembly for the current culture has no entry for one of these keys,
        /// GetString falls back through the parent cultures to the neutral resources embedded in
        /// this assembly. It returns null only when none of them has the key.
        /// </summary>
        internal static string EditorPricingAttributesByGroup { get { return Get("EditorPricingAttributesByGroup"); } }
        internal static string EditorPricingDimensionsByGroup { get { return Get("EditorPricingDimensionsByGroup"); } }
        internal static string EditorPricingNonDimensionsByGroup { get { return Get("EditorPricingNonDimensionsByGroup"); } }
        internal static string EditorAttributesByGroup { get { return Get("EditorAttributesByGroup"); } }
        internal static string EditorDimensionAttributesByGroup { get { return Get("EditorDimensionAttributesByGroup"); } }
        internal static string AddTable { get { return Get("AddTable"); } }
        internal static string EditTable { get { return Get("EditTable"); } }
        /// <summary>
        /// These three keys are long phrases, but length makes no difference to lookup. Each
        /// literal only has to match its resource entry's name exactly, letter for letter and in
        /// the same case.
        /// </summary>
        internal static string PriceIsRequiredPleaseMakeSureRowsHavePrice { get { return Get("PriceIsRequiredPleaseMakeSureRowsHavePrice"); } }
        internal static string WidthIsRequiredPleaseMakeSureRowsHaveWidth { get { return Get("WidthIsRequiredPleaseMakeSureRowsHaveWidth"); } }
        internal static string HeightIsRequiredPleaseMakeSureRowsHaveHeight { get { return Get("HeightIsRequiredPleaseMakeSureRowsHaveHeight"); } }
        internal static string TextInColumnIsTooLongForAtLeastOneRowPleaseEnterAtMostCharacters { get { return Get("TextInColumnIsTooLongForAtLeastOneRowPleaseEnterAtMostCharacters"); } }
        internal static string DataValidation { get { return Get("DataValidation"); } }
        internal static string AttributesCannotHaveNullValuesPleaseMakeSureTheyHaveValues { get { return Get("AttributesCannotHaveNullValuesPleaseMakeSureTheyHaveValues"); } }
        internal static string PleaseEnterValidDateForEffectiveDate { get { return Get("PleaseEnterValidDateForEffectiveDate"); } }
        internal static string PleaseEnterValidNumberForPrice { get { return Get("PleaseEnterValidNumberForPrice"); } }
        internal static string PleaseEnterValidIntegerForPriceBook { get { return Get("PleaseEnterValidIntegerForPriceBook"); } }
        internal static string PleaseEnterValidNumberForWidth { get { return Get("PleaseEnterValidNumberForWidth"); } }
        internal static string PleaseEnterValidNumberForHeight { get { return Get("PleaseEnterValidNumberForHeight"); } }
        internal static string ChangingToNewFormatWillWipeOutAnyDescriptionsAndEffectiveDates { get { return Get("ChangingToNewFormatWillWipeOutAnyDescriptionsAndEffectiveDates"); } }
        /// <summary>
        /// The EdsQuestionAssignment and EntryDoorQAAssignment groups use different prefixes, and
        /// each property reads only the entry its own literal names.
        /// </summary>
        internal static string EdsQuestionAssignmentQuestionColumnName { get { return Get("EdsQuestionAssignmentQuestionColumnName"); } }
        internal static string EdsQuestionAssignmentCategoryColumnName { get { return Get("EdsQuestionAssignmentCategoryColumnName"); } }
        internal static string EdsQuestionAssignmentMainGlassColumnName { get { return Get("EdsQuestionAssignmentMainGlassColumnName"); } }
        internal static string EdsQuestionAssignmentDefinitionOrderColumnName { get { return Get("EdsQuestionAssignmentDefinitionOrderColumnName"); } }
        internal static string EntryDoorQAAssignmentNullCategory { get { return Get("EntryDoorQAAssignmentNullCategory"); } }
        internal static string EntryDoorQAAssignmentCategoryNotSet { get { return Get("EntryDoorQAAssignmentCategoryNotSet"); } }
        internal static string EntryDoorQAAssignmentDefinitionOrder { get { return Get("EntryDoorQAAssignmentDefinitionOrder"); } }
        internal static string EntryDoorQAAssignmentMultipleMainGlass { get { return Get("EntryDoorQAAssignmentMultipleMainGlass"); } }
        internal static string EntryDoorQAAssignmentDuplicateDefinitionOrder { get { return Get("EntryDoorQAAssignmentDuplicateDefinitionOrder"); } }
        internal static string EntryDoorQAAssignmentErrors { get { return Get("EntryDoorQAAssignmentErrors"); } }
        internal static string EntryDoorQAAssignmentWarnings { get { return Get("EntryDoorQAAssignmentWarnings"); } }
        internal static string EntryDoorQAAssignmentWarningsSave { get { return Get("EntryDoorQAAssignmentWarningsSave"); } }
        /// <summary>
        /// Reading any of these properties can never change the shared manager, because the only
        /// write to resourceMan is the one-time creation in the ResourceManager getter.
        /// </summary>
        internal static string BrandText { get { return Get("BrandText"); } }
        internal static string LoadingMarketingData { get { return Get("LoadingMarketingData"); } }
        internal static string LoadingProductTreeNodes { get { return Get("LoadingProductTreeNodes"); } }
        internal static string MarketingTextColumnHeader1 { get { return Get("MarketingTextColumnHeader1"); } }
        internal static string MarketingTextColumnHeader2 { get { return Get("MarketingTextColumnHeader2"); } }
        internal static string MarketingTextColumnHeader3 { get { return Get("MarketingTextColumnHeader3"); } }
        internal static string MarketingTextColumnHeader4 { get { return Get("MarketingTextColumnHeader4"); } }
        internal static string MarketingTextColumnHeader5 { get { return Get("MarketingTextColumnHeader5"); } }
        internal static string MarketingTextColumnId { get { return Get("MarketingTextColumnId"); } }
        internal static string MarketingTextColumnName { get { return Get("MarketingTextColumnName"); } }
        internal static string MarketingTextExceededCharactersInfoFormat { get { return Get("MarketingTextExceededCharactersInfoFormat"); } }
        internal static string MarketingTextOrphanNodeRowHeader { get { return Get("MarketingTextOrphanNodeRowHeader"); } }
        internal static string NoChangesMade { get { return Get("NoChangesMade"); } }
        internal static string RetailProductCategory { get { return Get("RetailProductCategory"); } }
        internal static string SavingData { get { return Get("SavingData"); } }
        internal static string SeriesFamilyText { get { return Get("SeriesFamilyText"); } }
        /// <summary>
        /// The ButtonLabel and ButtonToolTip entries are separate keys. A label and its tooltip
        /// come from two independent lookups and can be localized separately.
        /// </summary>
        internal static string ButtonLabelClose { get { return Get("ButtonLabelClose"); } }
        internal static string ButtonLabelResumeRunningRules { get { return Get("ButtonLabelResumeRunningRules"); } }
        internal static string ButtonLabelRunRules { get { return Get("ButtonLabelRunRules"); } }
        internal static string ButtonLabelStopRunningRules { get { return Get("ButtonLabelStopRunningRules"); } }
        internal static string ButtonToolTipClose { get { return Get("ButtonToolTipClose"); } }
        internal static string ButtonToolTipResumeRunningRules { get { return Get("ButtonToolTipResumeRunningRules"); } }
        internal static string ButtonToolTipRunRules { get { return Get("ButtonToolTipRunRules"); } }
        internal static string ButtonToolTipStopRunningRules { get { return Get("ButtonToolTipStopRunningRules"); } }
        internal static string ConformanceRulesCaption { get { return Get("ConformanceRulesCaption"); } }
        internal static string FileSaved { get { return Get("FileSaved"); } }
        /// <summary>
        /// A new text needs two things: an entry in the resources under base name
        /// WeltaRiaEditor.Resources.Strings, and a property here whose literal matches that entry's
        /// name exactly.
        /// </summary>
        internal static string NoReportAccess { get { return Get("NoReportAccess"); } }
    }
}
