namespace ZALDETIA.AdministrativeUI.AdministrativeUIresources
{
    /// <summary>The administration forms' display texts (Strings.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ZALDETIA.AdministrativeUI.AdministrativeUIresources.Strings", typeof(Strings).Assembly);

        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string ANameIsRequired { get { return resourceManager.GetString("ANameIsRequired", Culture); } }

        public static string CustomerPriceItems { get { return resourceManager.GetString("CustomerPriceItems", Culture); } }

        public static string Default { get { return resourceManager.GetString("Default", Culture); } }

        public static string DirtyData { get { return resourceManager.GetString("DirtyData", Culture); } }

        public static string DoYouWantToSaveYourCurrentChanges { get { return resourceManager.GetString("DoYouWantToSaveYourCurrentChanges", Culture); } }

        public static string DoYouWantToSaveYourCurrentChangesBeforeExiting { get { return resourceManager.GetString("DoYouWantToSaveYourCurrentChangesBeforeExiting", Culture); } }

        public static string Edited { get { return resourceManager.GetString("Edited", Culture); } }

        public static string Error { get { return resourceManager.GetString("Error", Culture); } }

        public static string InvalidCriteria { get { return resourceManager.GetString("InvalidCriteria", Culture); } }

        public static string SaveError { get { return resourceManager.GetString("SaveError", Culture); } }

        public static string TheAreCurrentlyNoLocalesAvailableForTranslation { get { return resourceManager.GetString("TheAreCurrentlyNoLocalesAvailableForTranslation", Culture); } }

        public static string ThereWasAnErrorSavingToTheDatabase { get { return resourceManager.GetString("ThereWasAnErrorSavingToTheDatabase", Culture); } }

        public static string TranslationsForTableNameInLocaleCultureInfo { get { return resourceManager.GetString("TranslationsForTableNameInLocaleCultureInfo", Culture); } }

        public static string ImportTranslations { get { return resourceManager.GetString("ImportTranslations", Culture); } }

        public static string ExportTranslations { get { return resourceManager.GetString("ExportTranslations", Culture); } }

        public static string Import { get { return resourceManager.GetString("Import", Culture); } }

        public static string Export { get { return resourceManager.GetString("Export", Culture); } }

        public static string ChooseTablesLocalesAndAFile { get { return resourceManager.GetString("ChooseTablesLocalesAndAFile", Culture); } }

        public static string TranslationsImported { get { return resourceManager.GetString("TranslationsImported", Culture); } }

        public static string TranslationsExported { get { return resourceManager.GetString("TranslationsExported", Culture); } }
    }
}
