namespace WeltaRia.BusinessLogic.Resources
{
    /// <summary>The configuration session's messages (Session/SessionStrings.resx).</summary>
    public partial class Strings
    {
        private static readonly System.Resources.ResourceManager sessionResourceManager =
            new System.Resources.ResourceManager("WeltaRia.BusinessLogic.Session.SessionStrings", typeof(Strings).Assembly);

        public static string AllUnitsInAWindowsetStandardMustBeWindowStandards { get { return sessionResourceManager.GetString("AllUnitsInAWindowsetStandardMustBeWindowStandards"); } }

        public static string AllWindowStandardsInAWindowsetStandardMustHaveTheSameWrappingQuestionsDefined { get { return sessionResourceManager.GetString("AllWindowStandardsInAWindowsetStandardMustHaveTheSameWrappingQuestionsDefined"); } }

        public static string BuildMoreExtraQuestion { get { return sessionResourceManager.GetString("BuildMoreExtraQuestion"); } }

        public static string BuildMoreFailedToAnswerLockedQuestion { get { return sessionResourceManager.GetString("BuildMoreFailedToAnswerLockedQuestion"); } }

        public static string BuildMoreFailedToApplyAnswer { get { return sessionResourceManager.GetString("BuildMoreFailedToApplyAnswer"); } }

        public static string BuildMoreFailedToFindQuestion { get { return sessionResourceManager.GetString("BuildMoreFailedToFindQuestion"); } }

        public static string BuildMoreLinesFailedMessage { get { return sessionResourceManager.GetString("BuildMoreLinesFailedMessage"); } }

        public static string BuildMoreMissingRequiredAnswer { get { return sessionResourceManager.GetString("BuildMoreMissingRequiredAnswer"); } }

        public static string CannotBuildMoreAfterModifications { get { return sessionResourceManager.GetString("CannotBuildMoreAfterModifications"); } }

        public static string CannotFinishWhileUnitsAreSelected { get { return sessionResourceManager.GetString("CannotFinishWhileUnitsAreSelected"); } }

        public static string ChosenQuickCodeIsInvalidMessage { get { return sessionResourceManager.GetString("ChosenQuickCodeIsInvalidMessage"); } }

        public static string ConfigurationHasCustomMulledUnitsMessage { get { return sessionResourceManager.GetString("ConfigurationHasCustomMulledUnitsMessage"); } }

        public static string FavoritesCanOnlyBeUsedOnANewLine { get { return sessionResourceManager.GetString("FavoritesCanOnlyBeUsedOnANewLine"); } }

        public static string HardStopNonSunroomConfigurator { get { return sessionResourceManager.GetString("HardStopNonSunroomConfigurator"); } }

        public static string InvalidMullSiteForCopiedUnit { get { return sessionResourceManager.GetString("InvalidMullSiteForCopiedUnit"); } }

        public static string InvalidSelectionMayNotDelete { get { return sessionResourceManager.GetString("InvalidSelectionMayNotDelete"); } }

        public static string InvalidSelectionMultipleUnitsSelected { get { return sessionResourceManager.GetString("InvalidSelectionMultipleUnitsSelected"); } }

        public static string InvalidSelectionNoUnitSelected { get { return sessionResourceManager.GetString("InvalidSelectionNoUnitSelected"); } }

        public static string MayNotSwitchProducts { get { return sessionResourceManager.GetString("MayNotSwitchProducts"); } }

        public static string MustResolveHardLimitationsMessage { get { return sessionResourceManager.GetString("MustResolveHardLimitationsMessage"); } }

        public static string MustResolveHardLimitationsOrSpecialOrderMessage { get { return sessionResourceManager.GetString("MustResolveHardLimitationsOrSpecialOrderMessage"); } }

        public static string NumberStackingPointsAreRequired { get { return sessionResourceManager.GetString("NumberStackingPointsAreRequired"); } }

        public static string ProductListTileNotFound { get { return sessionResourceManager.GetString("ProductListTileNotFound"); } }

        public static string ProductSelectionIncompleteMessage { get { return sessionResourceManager.GetString("ProductSelectionIncompleteMessage"); } }

        public static string QuantityMustBeAWholeNumber { get { return sessionResourceManager.GetString("QuantityMustBeAWholeNumber"); } }

        public static string SpecialDescription { get { return sessionResourceManager.GetString("SpecialDescription"); } }

        public static string SpecialOrderNotesAreRequired { get { return sessionResourceManager.GetString("SpecialOrderNotesAreRequired"); } }

        public static string StackingPointsAreNotUsedForThisMullingWorkflow { get { return sessionResourceManager.GetString("StackingPointsAreNotUsedForThisMullingWorkflow"); } }

        public static string TheFavoriteDoesNotExist { get { return sessionResourceManager.GetString("TheFavoriteDoesNotExist"); } }

        public static string TheFavoritesBrandIsNotAvailable { get { return sessionResourceManager.GetString("TheFavoritesBrandIsNotAvailable"); } }

        public static string TheSelectedStackingPointsAreNotValidTryAgain { get { return sessionResourceManager.GetString("TheSelectedStackingPointsAreNotValidTryAgain"); } }

        public static string ThisFavoriteIsNotValidForTheCurrentQuote { get { return sessionResourceManager.GetString("ThisFavoriteIsNotValidForTheCurrentQuote"); } }

        public static string UnitIsComplete { get { return sessionResourceManager.GetString("UnitIsComplete"); } }

        public static string ViewOnlyLineMessage { get { return sessionResourceManager.GetString("ViewOnlyLineMessage"); } }
    }
}
