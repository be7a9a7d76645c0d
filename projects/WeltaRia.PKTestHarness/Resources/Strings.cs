/*
 * Gives the harness's user-facing texts as static string properties, each reading its entry anew
 * from the embedded Strings resource table by a literal key equal to its own name. All getters
 * share one ResourceManager, built on the first read of ResourceManager and kept for the life of
 * the process. No text is cached here: each read asks the manager, which picks the entry for the
 * thread's current UI culture. When that culture lacks the key, the manager falls back to the
 * neutral table, and it returns null when no table has it.
 */
namespace WeltaRia.PKTestHarness.Resources
{
    /// <summary>
    /// The harness's texts, read from Strings.resx (the project has no designer file for them).
    /// </summary>
    internal static class Strings
    {
        /// <summary>
        /// Holds the manager once it is built; it stays null until the first read of
        /// ResourceManager and is never reset.
        /// </summary>
        private static System.Resources.ResourceManager s_oResourceManager;

        /// <summary>
        /// Built lazily with no lock, so two threads reading it first at the same moment may each
        /// build a manager, and one assignment overwrites the other. Since both managers are made
        /// with the same base name and assembly, this costs only a spare instance.
        /// </summary>
        internal static System.Resources.ResourceManager ResourceManager
        {
            // The base name must equal the embedded resource's manifest name. If it does not
            // match, every getter below throws MissingManifestResourceException on first use
            // rather than returning null.
            get { return s_oResourceManager ?? (s_oResourceManager = new System.Resources.ResourceManager("WeltaRia.PKTestHarness.Resources.Strings", typeof(Strings).Assembly)); }
        }

        /// <summary>
        /// The key is a literal rather than nameof, so renaming a property leaves its lookup
        /// unchanged. Renaming the entry in Strings.resx without changing the literal, however,
        /// makes the getter return null with no build error.
        /// </summary>
        internal static string AllBrands { get { return ResourceManager.GetString("AllBrands"); } }
        /// <summary>
        /// Each read goes through CurrentUICulture at that moment, so switching a thread's UI
        /// culture between two reads of the same property can give two different texts.
        /// </summary>
        internal static string ApplicationName { get { return ResourceManager.GetString("ApplicationName"); } }
        internal static string ApplyingCrossLineConfiguration { get { return ResourceManager.GetString("ApplyingCrossLineConfiguration"); } }
        internal static string ApplyingGlobalChangesToLine { get { return ResourceManager.GetString("ApplyingGlobalChangesToLine"); } }
        internal static string AssessmentCannotRunFromSeparateFolder { get { return ResourceManager.GetString("AssessmentCannotRunFromSeparateFolder"); } }
        internal static string AssessmentRequiresNomenclatureBrand { get { return ResourceManager.GetString("AssessmentRequiresNomenclatureBrand"); } }
        internal static string ClientUnavailable { get { return ResourceManager.GetString("ClientUnavailable"); } }
        internal static string ConfirmDeleteLine { get { return ResourceManager.GetString("ConfirmDeleteLine"); } }
        internal static string DiscountsHeading { get { return ResourceManager.GetString("DiscountsHeading"); } }
        /// <summary>
        /// If a caller passes this text to string.Format, every culture's entry must keep its
        /// placeholders numbered within the arguments that caller supplies, or the call throws
        /// FormatException at run time. The same holds for any other entry here that is read as a
        /// format.
        /// </summary>
        internal static string DisplayFormatForHotfixVersion { get { return ResourceManager.GetString("DisplayFormatForHotfixVersion"); } }
        internal static string DisplayFormatForTestVersion { get { return ResourceManager.GetString("DisplayFormatForTestVersion"); } }
        internal static string EditFieldNotSupported { get { return ResourceManager.GetString("EditFieldNotSupported"); } }
        internal static string FailedToLoadQuote { get { return ResourceManager.GetString("FailedToLoadQuote"); } }
        internal static string FailedToLoadQuoteLine { get { return ResourceManager.GetString("FailedToLoadQuoteLine"); } }
        internal static string FailedToLoadTestCase { get { return ResourceManager.GetString("FailedToLoadTestCase"); } }
        internal static string FailedToReadFile { get { return ResourceManager.GetString("FailedToReadFile"); } }
        internal static string FailedToReadOrUnzipFile { get { return ResourceManager.GetString("FailedToReadOrUnzipFile"); } }
        /// <summary>
        /// If a text like this one is assigned to a file dialog's Filter, it must consist of
        /// description and pattern pairs joined by vertical bars, or the dialog rejects it with
        /// ArgumentException.
        /// </summary>
        internal static string FileOpenDiaglogFilterXmlAll { get { return ResourceManager.GetString("FileOpenDiaglogFilterXmlAll"); } }
        internal static string FileOpenDialogFilterBmpAll { get { return ResourceManager.GetString("FileOpenDialogFilterBmpAll"); } }
        internal static string FileOpenDialogFilterDxfAll { get { return ResourceManager.GetString("FileOpenDialogFilterDxfAll"); } }
        internal static string FileOpenDialogFilterPpxAll { get { return ResourceManager.GetString("FileOpenDialogFilterPpxAll"); } }
        internal static string GenerateBomTiming { get { return ResourceManager.GetString("GenerateBomTiming"); } }
        internal static string InitializingAssessment { get { return ResourceManager.GetString("InitializingAssessment"); } }
        /// <summary>
        /// A culture's table may translate some entries and not others, and each missing entry
        /// falls back to the neutral text on its own, independently of its neighbours.
        /// </summary>
        internal static string InvalidUnitConfigurationClipboard { get { return ResourceManager.GetString("InvalidUnitConfigurationClipboard"); } }
        internal static string InvalidUnitConfigurationFile { get { return ResourceManager.GetString("InvalidUnitConfigurationFile"); } }
        internal static string InvalidUnitConfigurationTestCase { get { return ResourceManager.GetString("InvalidUnitConfigurationTestCase"); } }
        internal static string LineCreationFailed { get { return ResourceManager.GetString("LineCreationFailed"); } }
        internal static string LineNumberHeading { get { return ResourceManager.GetString("LineNumberHeading"); } }
        internal static string LoadFromXml { get { return ResourceManager.GetString("LoadFromXml"); } }
        internal static string Loaded { get { return ResourceManager.GetString("Loaded"); } }
        internal static string LoadedLineIsWrongConfigurator { get { return ResourceManager.GetString("LoadedLineIsWrongConfigurator"); } }
        /// <summary>
        /// GetString throws InvalidOperationException if the entry under this key is not a string,
        /// such as an image added to Strings.resx under a text's name.
        /// </summary>
        internal static string LoadingPKCache { get { return ResourceManager.GetString("LoadingPKCache"); } }
        internal static string MissingAutoloader { get { return ResourceManager.GetString("MissingAutoloader"); } }
        internal static string MustRunFromClientDirectory { get { return ResourceManager.GetString("MustRunFromClientDirectory"); } }
        internal static string NoActiveBrands { get { return ResourceManager.GetString("NoActiveBrands"); } }
        internal static string NoAvailableProductsForAssessments { get { return ResourceManager.GetString("NoAvailableProductsForAssessments"); } }
        internal static string NoClient { get { return ResourceManager.GetString("NoClient"); } }
        internal static string NoDifferencesReported { get { return ResourceManager.GetString("NoDifferencesReported"); } }
        internal static string NoPerformanceCounters { get { return ResourceManager.GetString("NoPerformanceCounters"); } }
        internal static string NoneOfTheBrandVersionsMatchesThePKToolsVersion { get { return ResourceManager.GetString("NoneOfTheBrandVersionsMatchesThePKToolsVersion"); } }
        internal static string NotAllowedForAllBrands { get { return ResourceManager.GetString("NotAllowedForAllBrands"); } }
        internal static string NotAllowedForLocalMode { get { return ResourceManager.GetString("NotAllowedForLocalMode"); } }
        internal static string NotAllowedForThisTypeOfLine { get { return ResourceManager.GetString("NotAllowedForThisTypeOfLine"); } }
        internal static string NotLoaded { get { return ResourceManager.GetString("NotLoaded"); } }
        internal static string OverwritePartConfiguration { get { return ResourceManager.GetString("OverwritePartConfiguration"); } }
        internal static string PricingModifiersHeading { get { return ResourceManager.GetString("PricingModifiersHeading"); } }
        internal static string PromptConfirmCancelChanges { get { return ResourceManager.GetString("PromptConfirmCancelChanges"); } }
        internal static string RunningTerminalServicesStartupProcessing { get { return ResourceManager.GetString("RunningTerminalServicesStartupProcessing"); } }
        /// <summary>
        /// Returns null rather than throwing when the key is absent from every table, so a caller
        /// that shows the text gets a blank message instead of an error; this holds for each getter
        /// here.
        /// </summary>
        internal static string SelectALine { get { return ResourceManager.GetString("SelectALine"); } }
        internal static string SelectCustomOptionsFile { get { return ResourceManager.GetString("SelectCustomOptionsFile"); } }
        internal static string SelectFirstFileToCompare { get { return ResourceManager.GetString("SelectFirstFileToCompare"); } }
        internal static string SelectNameValuesFile { get { return ResourceManager.GetString("SelectNameValuesFile"); } }
        internal static string SelectSecondFileToCompare { get { return ResourceManager.GetString("SelectSecondFileToCompare"); } }
        internal static string StubLineDescriptionFromClipboard { get { return ResourceManager.GetString("StubLineDescriptionFromClipboard"); } }
        internal static string StubLineDescriptionFromFile { get { return ResourceManager.GetString("StubLineDescriptionFromFile"); } }
        internal static string StubLineDescriptionFromTestCase { get { return ResourceManager.GetString("StubLineDescriptionFromTestCase"); } }
        internal static string TQChangedLines { get { return ResourceManager.GetString("TQChangedLines"); } }
        internal static string TQConfigure { get { return ResourceManager.GetString("TQConfigure"); } }
        internal static string TQStackedUnits { get { return ResourceManager.GetString("TQStackedUnits"); } }
        internal static string TQ4WinOSCopyTheLastLine { get { return ResourceManager.GetString("TQ4WinOSCopyTheLastLine"); } }
        /// <summary>
        /// Key lookups are case-sensitive because the manager's IgnoreCase is left false, so each
        /// literal must match its entry's capitalization exactly.
        /// </summary>
        internal static string TerminalServicesStartupFailureMessage { get { return ResourceManager.GetString("TerminalServicesStartupFailureMessage"); } }
        internal static string TestCaseHasNoBom { get { return ResourceManager.GetString("TestCaseHasNoBom"); } }
        internal static string TestCaseLacksQuestionSnapshots { get { return ResourceManager.GetString("TestCaseLacksQuestionSnapshots"); } }
        internal static string UpdatePKResultFailure { get { return ResourceManager.GetString("UpdatePKResultFailure"); } }
        internal static string UpdatePKResultSuccess { get { return ResourceManager.GetString("UpdatePKResultSuccess"); } }
        internal static string UpdatePKResultSuccessWithMessages { get { return ResourceManager.GetString("UpdatePKResultSuccessWithMessages"); } }
        internal static string UsingVersionVersusPpxVersion { get { return ResourceManager.GetString("UsingVersionVersusPpxVersion"); } }
        internal static string VersionMismatchMessageWithBothVersions { get { return ResourceManager.GetString("VersionMismatchMessageWithBothVersions"); } }
        internal static string VersionMismatchMessageWithoutCatalogVersion { get { return ResourceManager.GetString("VersionMismatchMessageWithoutCatalogVersion"); } }
        internal static string ViewDescriptionCategory { get { return ResourceManager.GetString("ViewDescriptionCategory"); } }
        internal static string ViewDescriptionDescription { get { return ResourceManager.GetString("ViewDescriptionDescription"); } }
        internal static string ViewDescriptionFamily { get { return ResourceManager.GetString("ViewDescriptionFamily"); } }
        internal static string ViewDescriptionLongConfigDescription { get { return ResourceManager.GetString("ViewDescriptionLongConfigDescription"); } }
        internal static string ViewDescriptionProductCode { get { return ResourceManager.GetString("ViewDescriptionProductCode"); } }
        internal static string ViewDescriptionSeries { get { return ResourceManager.GetString("ViewDescriptionSeries"); } }
        internal static string ViewDescriptionShortConfigDescription { get { return ResourceManager.GetString("ViewDescriptionShortConfigDescription"); } }
        internal static string WaitForAutoloader { get { return ResourceManager.GetString("WaitForAutoloader"); } }
        internal static string WindowCustom { get { return ResourceManager.GetString("WindowCustom"); } }
        internal static string WindowNumberHeading { get { return ResourceManager.GetString("WindowNumberHeading"); } }
        /// <summary>
        /// A new text needs both a Strings.resx entry and a property written here with the same
        /// key; an entry without a property is simply unreachable from code.
        /// </summary>
        internal static string WindowProductLine { get { return ResourceManager.GetString("WindowProductLine"); } }
    }
}
