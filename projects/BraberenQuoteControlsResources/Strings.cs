/*
 * Exposes each display text of the quote controls as a static read-only property that looks up its
 * resource by a fixed name through one shared ResourceManager. The lookup runs on every read. It
 * uses Culture when that is set, else the current thread's UI culture, and falls back through the
 * parent cultures to the neutral resources. Setting Culture changes the language of every later
 * read at once.
 */
namespace BraberenQuoteControlsResources
{
    /// <summary>The quote controls' display texts (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// The base name must match the embedded resource's full name, namespace included, or
        /// lookups throw MissingManifestResourceException.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("BraberenQuoteControlsResources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// When this is left null, lookups follow the calling thread's CurrentUICulture. It is
        /// static, so one setting serves all threads.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        /// <summary>
        /// Each key string must equal its resource name exactly. A name found in no resource set
        /// gives null rather than throwing.
        /// </summary>
        public static string ThisTaskIsNotCurrentlyActiveOrIsAlreadyComplete { get { return resourceManager.GetString("ThisTaskIsNotCurrentlyActiveOrIsAlreadyComplete", Culture); } }

        public static string Warning { get { return resourceManager.GetString("Warning", Culture); } }

        /// <summary>
        /// TheQuoteIsCurrentlyLockedBy and ThisQuoteIsLockedBy are distinct resources, and each is
        /// looked up only under its own name.
        /// </summary>
        public static string TheQuoteIsCurrentlyLockedBy { get { return resourceManager.GetString("TheQuoteIsCurrentlyLockedBy", Culture); } }

        public static string CompleteTask { get { return resourceManager.GetString("CompleteTask", Culture); } }

        public static string ThisQuoteIsLockedBy { get { return resourceManager.GetString("ThisQuoteIsLockedBy", Culture); } }

        public static string AndIsReadOnly { get { return resourceManager.GetString("AndIsReadOnly", Culture); } }

        public static string ViewTaskInfo { get { return resourceManager.GetString("ViewTaskInfo", Culture); } }

        public static string AddANewFavorite { get { return resourceManager.GetString("AddANewFavorite", Culture); } }

        public static string AddNewFavoriteTitle { get { return resourceManager.GetString("AddNewFavoriteTitle", Culture); } }

        public static string AreYouSureYouWantToOverwriteTheSelectedFavorite { get { return resourceManager.GetString("AreYouSureYouWantToOverwriteTheSelectedFavorite", Culture); } }

        public static string Cancel { get { return resourceManager.GetString("Cancel", Culture); } }

        /// <summary>
        /// Every getter repeats the same pattern, so a new text needs both a resx entry and a
        /// property whose string literal names that entry.
        /// </summary>
        public static string CancelShortcutKey { get { return resourceManager.GetString("CancelShortcutKey", Culture); } }

        public static string CloseShortcutKey { get { return resourceManager.GetString("CloseShortcutKey", Culture); } }

        /// <summary>
        /// The key keeps the spelling ConfigurUnit, so the resource entry must be named the same
        /// way.
        /// </summary>
        public static string ConfigurUnit { get { return resourceManager.GetString("ConfigurUnit", Culture); } }

        public static string ConfigureTheUnitForYourFavorite { get { return resourceManager.GetString("ConfigureTheUnitForYourFavorite", Culture); } }

        public static string Confirmation { get { return resourceManager.GetString("Confirmation", Culture); } }

        public static string CopyAnExistingFavorite { get { return resourceManager.GetString("CopyAnExistingFavorite", Culture); } }

        public static string CopyShortcutKey { get { return resourceManager.GetString("CopyShortcutKey", Culture); } }

        public static string DeleteAnExistingFavorite { get { return resourceManager.GetString("DeleteAnExistingFavorite", Culture); } }

        public static string DeleteShortcutKey { get { return resourceManager.GetString("DeleteShortcutKey", Culture); } }

        public static string DontSaveButtonLabel { get { return resourceManager.GetString("DontSaveButtonLabel", Culture); } }

        public static string DuplicateFavoriteName { get { return resourceManager.GetString("DuplicateFavoriteName", Culture); } }

        public static string EditAnExistingFavorite { get { return resourceManager.GetString("EditAnExistingFavorite", Culture); } }

        public static string EditFavoriteTitle { get { return resourceManager.GetString("EditFavoriteTitle", Culture); } }

        public static string EditShortcutKey { get { return resourceManager.GetString("EditShortcutKey", Culture); } }

        public static string Name { get { return resourceManager.GetString("Name", Culture); } }

        public static string NameCannotBeBlank { get { return resourceManager.GetString("NameCannotBeBlank", Culture); } }

        public static string NetworkConnectionUnavailable { get { return resourceManager.GetString("NetworkConnectionUnavailable", Culture); } }

        public static string NewShortcutKey { get { return resourceManager.GetString("NewShortcutKey", Culture); } }

        /// <summary>
        /// Because the culture chain is walked on each call, a text missing in one language shows
        /// in its parent or the neutral language instead.
        /// </summary>
        public static string Overwrite { get { return resourceManager.GetString("Overwrite", Culture); } }

        public static string PleaseConfigureAUnit { get { return resourceManager.GetString("PleaseConfigureAUnit", Culture); } }

        public static string PrimaryClient { get { return resourceManager.GetString("PrimaryClient", Culture); } }

        public static string PrimaryClientCannotBeBlank { get { return resourceManager.GetString("PrimaryClientCannotBeBlank", Culture); } }

        /// <summary>
        /// Save, SaveAs and SaveAsFavorite are three separate entries, so each can be translated
        /// differently.
        /// </summary>
        public static string Save { get { return resourceManager.GetString("Save", Culture); } }

        public static string SaveAs { get { return resourceManager.GetString("SaveAs", Culture); } }

        public static string SaveAsFavorite { get { return resourceManager.GetString("SaveAsFavorite", Culture); } }

        public static string SaveShortcutKey { get { return resourceManager.GetString("SaveShortcutKey", Culture); } }

        public static string TheNameIsTooLong { get { return resourceManager.GetString("TheNameIsTooLong", Culture); } }

        public static string ThereAreCurrentlyNoBrandsAvailable { get { return resourceManager.GetString("ThereAreCurrentlyNoBrandsAvailable", Culture); } }

        public static string ThereAreUnsavedChangesOnThisFormDoYouWantToSaveBeforeProceeding { get { return resourceManager.GetString("ThereAreUnsavedChangesOnThisFormDoYouWantToSaveBeforeProceeding", Culture); } }

        public static string UpdateAnExistingFavorite { get { return resourceManager.GetString("UpdateAnExistingFavorite", Culture); } }

        /// <summary>
        /// This key uses a lower-case k, unlike the other ShortcutKey entries, and ResourceManager
        /// matches names case-sensitively by default.
        /// </summary>
        public static string UpdateShortcutkey { get { return resourceManager.GetString("UpdateShortcutkey", Culture); } }

        public static string YouHaveReachedTheMaximumAllowedNumberOfItems { get { return resourceManager.GetString("YouHaveReachedTheMaximumAllowedNumberOfItems", Culture); } }

        public static string YouHaveSelectedMultipleClientsPleaseSelectItemsWithTheSameClient { get { return resourceManager.GetString("YouHaveSelectedMultipleClientsPleaseSelectItemsWithTheSameClient", Culture); } }
    }
}
