namespace WeltaRia
{
    /// <summary>The configurator's display texts (Strings.resx): its messages about brands, local databases and unit conversions.</summary>
    internal class Strings
    {
        private static readonly System.Resources.ResourceManager ResourceManager =
            new System.Resources.ResourceManager("WeltaRia.Strings", typeof(Strings).Assembly);

        public static string AMullNnTheWindowgroupCouldntBeFoundOnAnyWindows { get { return ResourceManager.GetString("AMullNnTheWindowgroupCouldntBeFoundOnAnyWindows"); } }

        public static string BrandBlockedBySecurity { get { return ResourceManager.GetString("BrandBlockedBySecurity"); } }

        public static string BrandIsInactive { get { return ResourceManager.GetString("BrandIsInactive"); } }

        public static string BrandIsNotAccessible { get { return ResourceManager.GetString("BrandIsNotAccessible"); } }

        public static string BrandIsNotInTestPK { get { return ResourceManager.GetString("BrandIsNotInTestPK"); } }

        public static string BuildMore { get { return ResourceManager.GetString("BuildMore"); } }

        public static string BuildMoreNotAllowed { get { return ResourceManager.GetString("BuildMoreNotAllowed"); } }

        public static string CouldNotCreateInterfaceUsingAssemblyAndClass { get { return ResourceManager.GetString("CouldNotCreateInterfaceUsingAssemblyAndClass"); } }

        public static string EditLine { get { return ResourceManager.GetString("EditLine"); } }

        public static string ErrorForMissingLocalDatabase { get { return ResourceManager.GetString("ErrorForMissingLocalDatabase"); } }

        public static string ErrorForMissingLocalTestDatabase { get { return ResourceManager.GetString("ErrorForMissingLocalTestDatabase"); } }

        public static string Is { get { return ResourceManager.GetString("Is"); } }

        public static string IsNot { get { return ResourceManager.GetString("IsNot"); } }

        public static string MissingRequiredPKFolderForBrand { get { return ResourceManager.GetString("MissingRequiredPKFolderForBrand"); } }

        public static string MissingWindowset { get { return ResourceManager.GetString("MissingWindowset"); } }

        public static string NoMainPKVersionError { get { return ResourceManager.GetString("NoMainPKVersionError"); } }

        public static string NoVersionsError { get { return ResourceManager.GetString("NoVersionsError"); } }

        public static string Payable { get { return ResourceManager.GetString("Payable"); } }

        public static string RequestedWindowsetCouldNotBeFound { get { return ResourceManager.GetString("RequestedWindowsetCouldNotBeFound"); } }

        public static string SuccessfullyChangedToProductName { get { return ResourceManager.GetString("SuccessfullyChangedToProductName"); } }

        public static string TheBrandedPKDatabaseForThisConfigurationNoLongerExistsBrandIDIs0 { get { return ResourceManager.GetString("TheBrandedPKDatabaseForThisConfigurationNoLongerExistsBrandIDIs0"); } }

        public static string TheBrandedPKDatabaseSpecifiedForThisOperationNoLongerExistsBrandIDIs0 { get { return ResourceManager.GetString("TheBrandedPKDatabaseSpecifiedForThisOperationNoLongerExistsBrandIDIs0"); } }

        public static string TheCodeBaseDataAccessTypeIsNoLongerSupported { get { return ResourceManager.GetString("TheCodeBaseDataAccessTypeIsNoLongerSupported"); } }

        public static string TheCurrentBrand0DoesNotMatchTheBrandOfTheLineBeingUpdated1 { get { return ResourceManager.GetString("TheCurrentBrand0DoesNotMatchTheBrandOfTheLineBeingUpdated1"); } }

        public static string TheCurrentUnit0HasFewerWindowsThanTheOriginal { get { return ResourceManager.GetString("TheCurrentUnit0HasFewerWindowsThanTheOriginal"); } }

        public static string TheCurrentUnit0HasMoreWindowsThanTheOriginal { get { return ResourceManager.GetString("TheCurrentUnit0HasMoreWindowsThanTheOriginal"); } }

        public static string TheCurrentUnitHasFewerWindowsetsThanTheOriginal { get { return ResourceManager.GetString("TheCurrentUnitHasFewerWindowsetsThanTheOriginal"); } }

        public static string TheCurrentUnitHasMoreWindowsetsThanTheOriginal { get { return ResourceManager.GetString("TheCurrentUnitHasMoreWindowsetsThanTheOriginal"); } }

        public static string TheLocalDatabaseForThisPKVersionDoesNotSupportTheFromDBOptionDBDrivenPKSwitchToTheFromPKOptionPKDrivenPKOrUseTheRemoteDatabase { get { return ResourceManager.GetString("TheLocalDatabaseForThisPKVersionDoesNotSupportTheFromDBOptionDBDrivenPKSwitchToTheFromPKOptionPKDrivenPKOrUseTheRemoteDatabase"); } }

        public static string TheNumberOfMullsHaveChangedInWindowset0 { get { return ResourceManager.GetString("TheNumberOfMullsHaveChangedInWindowset0"); } }

        public static string UnableToConvertThisUnitACustomMulledWindowsetIsInTheConfigurationThisUnitMustBeManuallyEdited { get { return ResourceManager.GetString("UnableToConvertThisUnitACustomMulledWindowsetIsInTheConfigurationThisUnitMustBeManuallyEdited"); } }

        public static string UnableToConvertThisUnitTargetWindowset0DoesNotExist { get { return ResourceManager.GetString("UnableToConvertThisUnitTargetWindowset0DoesNotExist"); } }

        public static string UnableToConvertThisUnitThereIsNoMatchingUnitInTheSelectedSeries { get { return ResourceManager.GetString("UnableToConvertThisUnitThereIsNoMatchingUnitInTheSelectedSeries"); } }

        public static string UnableToDetermineLocalDatabaseTypeFor0 { get { return ResourceManager.GetString("UnableToDetermineLocalDatabaseTypeFor0"); } }

        public static string UnableToReadTheHotfixDatabaseNamesFromTheBrabeRenOrFENMERODatabase { get { return ResourceManager.GetString("UnableToReadTheHotfixDatabaseNamesFromTheBrabeRenOrFENMERODatabase"); } }

        public static string UnitIsAlreadyInTheDesiredProduct { get { return ResourceManager.GetString("UnitIsAlreadyInTheDesiredProduct"); } }

        public static string UnknownLocalDatabaseType { get { return ResourceManager.GetString("UnknownLocalDatabaseType"); } }

        public static string Warranty { get { return ResourceManager.GetString("Warranty"); } }

        public static string WarrantyInformation { get { return ResourceManager.GetString("WarrantyInformation"); } }
    }
}
