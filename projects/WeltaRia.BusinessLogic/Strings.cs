/*
 * Gives the business logic its display texts by key. Each static property asks one shared
 * ResourceManager for the string of the same name from the Strings resources embedded in this
 * assembly. Nothing is cached here beyond what the ResourceManager keeps, so every read does a
 * lookup against the current thread's UI culture. A culture without its own entry falls back to
 * the neutral resources. A key missing from every resource set gives null, not an exception.
 */
namespace WeltaRia.BusinessLogic.Resources
{
    /// <summary>The business logic's display texts (Strings.resx): the mull questions' and the configuration session's messages.</summary>
    public class Strings
    {
        /// <summary>
        /// Created once, when the class is first used. The base name has to equal the embedded
        /// resource's full name: root namespace, folder and file, without the .resources extension.
        /// If it does not, no resource set is found and every property read throws
        /// MissingManifestResourceException. Satellite assemblies for other cultures are looked for
        /// beside the assembly passed here.
        /// </summary>
        private static readonly System.Resources.ResourceManager ResourceManager =
            new System.Resources.ResourceManager("WeltaRia.BusinessLogic.Resources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// The key is a literal and is not taken from the property name. Renaming the property
        /// leaves the lookup working, but renaming the entry in Strings.resx without changing the
        /// literal makes this property return null.
        /// </summary>
        public static string AllUnitsInAWindowsetStandardMustBeWindowStandards { get { return ResourceManager.GetString("AllUnitsInAWindowsetStandardMustBeWindowStandards"); } }

        public static string AllWindowStandardsInAWindowsetStandardMustHaveTheSameWrappingQuestionsDefined { get { return ResourceManager.GetString("AllWindowStandardsInAWindowsetStandardMustHaveTheSameWrappingQuestionsDefined"); } }

        public static string AnswersDiffer { get { return ResourceManager.GetString("AnswersDiffer"); } }

        public static string BuildMoreExtraQuestion { get { return ResourceManager.GetString("BuildMoreExtraQuestion"); } }

        public static string BuildMoreFailedToAnswerLockedQuestion { get { return ResourceManager.GetString("BuildMoreFailedToAnswerLockedQuestion"); } }

        public static string BuildMoreFailedToApplyAnswer { get { return ResourceManager.GetString("BuildMoreFailedToApplyAnswer"); } }

        public static string BuildMoreFailedToFindQuestion { get { return ResourceManager.GetString("BuildMoreFailedToFindQuestion"); } }

        public static string BuildMoreLinesFailedMessage { get { return ResourceManager.GetString("BuildMoreLinesFailedMessage"); } }

        public static string BuildMoreMissingRequiredAnswer { get { return ResourceManager.GetString("BuildMoreMissingRequiredAnswer"); } }

        public static string CannotBuildMoreAfterModifications { get { return ResourceManager.GetString("CannotBuildMoreAfterModifications"); } }

        public static string CannotFinishWhileUnitsAreSelected { get { return ResourceManager.GetString("CannotFinishWhileUnitsAreSelected"); } }

        public static string ChosenQuickCodeIsInvalidMessage { get { return ResourceManager.GetString("ChosenQuickCodeIsInvalidMessage"); } }

        public static string ConfigurationHasCustomMulledUnitsMessage { get { return ResourceManager.GetString("ConfigurationHasCustomMulledUnitsMessage"); } }

        /// <summary>
        /// No culture is passed, so the text comes back in the UI culture of the moment of the
        /// read. A text copied once into a longer-lived object keeps that language after the
        /// culture changes.
        /// </summary>
        public static string CustomMullValueAnswerDispName { get { return ResourceManager.GetString("CustomMullValueAnswerDispName"); } }

        public static string FavoritesCanOnlyBeUsedOnANewLine { get { return ResourceManager.GetString("FavoritesCanOnlyBeUsedOnANewLine"); } }

        public static string HardStopNonSunroomConfigurator { get { return ResourceManager.GetString("HardStopNonSunroomConfigurator"); } }

        public static string InvalidMullSiteForCopiedUnit { get { return ResourceManager.GetString("InvalidMullSiteForCopiedUnit"); } }

        public static string InvalidSelectionMayNotDelete { get { return ResourceManager.GetString("InvalidSelectionMayNotDelete"); } }

        public static string InvalidSelectionMultipleUnitsSelected { get { return ResourceManager.GetString("InvalidSelectionMultipleUnitsSelected"); } }

        public static string InvalidSelectionNoUnitSelected { get { return ResourceManager.GetString("InvalidSelectionNoUnitSelected"); } }

        public static string MayNotSwitchProducts { get { return ResourceManager.GetString("MayNotSwitchProducts"); } }

        public static string MustResolveHardLimitationsMessage { get { return ResourceManager.GetString("MustResolveHardLimitationsMessage"); } }

        public static string MustResolveHardLimitationsOrSpecialOrderMessage { get { return ResourceManager.GetString("MustResolveHardLimitationsOrSpecialOrderMessage"); } }

        /// <summary>
        /// Yes and No are looked up like any other text, so their values follow the UI culture.
        /// Comparing input against them only matches in the culture that was active when they were
        /// read.
        /// </summary>
        public static string No { get { return ResourceManager.GetString("No"); } }

        public static string NumberStackingPointsAreRequired { get { return ResourceManager.GetString("NumberStackingPointsAreRequired"); } }

        public static string ProductListTileNotFound { get { return ResourceManager.GetString("ProductListTileNotFound"); } }

        public static string ProductSelectionIncompleteMessage { get { return ResourceManager.GetString("ProductSelectionIncompleteMessage"); } }

        public static string QuantityMustBeAWholeNumber { get { return ResourceManager.GetString("QuantityMustBeAWholeNumber"); } }

        public static string SpecialDescription { get { return ResourceManager.GetString("SpecialDescription"); } }

        public static string SpecialOrderNotesAreRequired { get { return ResourceManager.GetString("SpecialOrderNotesAreRequired"); } }

        public static string StackingPointsAreNotUsedForThisMullingWorkflow { get { return ResourceManager.GetString("StackingPointsAreNotUsedForThisMullingWorkflow"); } }

        public static string RequiredMullingQuestions { get { return ResourceManager.GetString("RequiredMullingQuestions"); } }

        public static string TheFavoriteDoesNotExist { get { return ResourceManager.GetString("TheFavoriteDoesNotExist"); } }

        public static string TheFavoritesBrandIsNotAvailable { get { return ResourceManager.GetString("TheFavoritesBrandIsNotAvailable"); } }

        public static string TheSelectedStackingPointsAreNotValidTryAgain { get { return ResourceManager.GetString("TheSelectedStackingPointsAreNotValidTryAgain"); } }

        public static string ThisFavoriteIsNotValidForTheCurrentQuote { get { return ResourceManager.GetString("ThisFavoriteIsNotValidForTheCurrentQuote"); } }

        public static string UnitIsComplete { get { return ResourceManager.GetString("UnitIsComplete"); } }

        public static string ViewOnlyLineMessage { get { return ResourceManager.GetString("ViewOnlyLineMessage"); } }

        public static string Yes { get { return ResourceManager.GetString("Yes"); } }

        /// <summary>
        /// The properties below follow the same pattern of one key for one property. Adding a text
        /// means adding both the resx entry and a property whose literal matches that entry
        /// exactly, including case, because ResourceManager lookups are case-sensitive by default.
        /// </summary>
        public static string CannotDeleteTheOnlyUnit { get { return ResourceManager.GetString("CannotDeleteTheOnlyUnit"); } }

        public static string AssessmentAnswerNotApplied { get { return ResourceManager.GetString("AssessmentAnswerNotApplied"); } }
        public static string SpecialOrderLineTopInfo { get { return ResourceManager.GetString("SpecialOrderLineTopInfo"); } }
        public static string AnswerChangedByConflict { get { return ResourceManager.GetString("AnswerChangedByConflict"); } }
    }
}
