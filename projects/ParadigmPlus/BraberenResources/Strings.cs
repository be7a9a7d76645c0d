/*
 * Gives the quoting client its localized display texts, each static property looking up the key
 * equal to its name in the WeltaRia.BraberenResources.Strings resources of this assembly. The
 * ResourceManager is built once, when the class is first used, and shared by every property. Every
 * lookup passes Culture, so setting Culture once changes the language of all later texts. Each
 * text is looked up again on every access; this class keeps no copy of it.
 */
namespace WeltaRia.BraberenResources
{
    /// <summary>The quoting client's display texts (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// The base name must match the namespace and file name of the embedded resources, or no
        /// key can be found.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("WeltaRia.BraberenResources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Null by default, and GetString then uses the current thread's UI culture. Since the
        /// property is static, setting it from any thread changes the texts every thread gets.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        /// <summary>
        /// The key string repeats the property name. A key that has no entry in the resources makes
        /// the getter return null instead of a text.
        /// </summary>
        public static string AndCannotBeUnlocked { get { return resourceManager.GetString("AndCannotBeUnlocked", Culture); } }

        public static string CanOnlyViewXMLForCurrentOpenQuote { get { return resourceManager.GetString("CanOnlyViewXMLForCurrentOpenQuote", Culture); } }

        public static string DeleteQuote { get { return resourceManager.GetString("DeleteQuote", Culture); } }

        public static string DoYouWantToDeleteThisQuote { get { return resourceManager.GetString("DoYouWantToDeleteThisQuote", Culture); } }

        public static string DoYouWantToResetTheLastUpdatetimeStampMessage { get { return resourceManager.GetString("DoYouWantToResetTheLastUpdatetimeStampMessage", Culture); } }

        public static string DoYouWantToUnlockThisQuoteMessage { get { return resourceManager.GetString("DoYouWantToUnlockThisQuoteMessage", Culture); } }

        public static string Error { get { return resourceManager.GetString("Error", Culture); } }

        public static string IfYouResetTheLastUpdateTimeStampOutOfDateMessage { get { return resourceManager.GetString("IfYouResetTheLastUpdateTimeStampOutOfDateMessage", Culture); } }

        public static string IfYouUnlockAQuoteChangesCouldBeLostMessage { get { return resourceManager.GetString("IfYouUnlockAQuoteChangesCouldBeLostMessage", Culture); } }

        public static string LastServerUpdateTimestampHasBeenReset { get { return resourceManager.GetString("LastServerUpdateTimestampHasBeenReset", Culture); } }

        public static string PasswordsDoNotMatch { get { return resourceManager.GetString("PasswordsDoNotMatch", Culture); } }

        public static string QuoteEditedByMsg { get { return resourceManager.GetString("QuoteEditedByMsg", Culture); } }

        public static string QuoteHasBeenUnlocked { get { return resourceManager.GetString("QuoteHasBeenUnlocked", Culture); } }

        public static string QuoteLockedTimeMsg { get { return resourceManager.GetString("QuoteLockedTimeMsg", Culture); } }

        public static string ResetLastUpdate { get { return resourceManager.GetString("ResetLastUpdate", Culture); } }

        /// <summary>
        /// The copy, alternate and template texts use the same one-key-per-property lookup, so each
        /// key must exist in Strings.resx under exactly this name.
        /// </summary>
        public static string AlternateQuote { get { return resourceManager.GetString("AlternateQuote", Culture); } }
        public static string Copy { get { return resourceManager.GetString("Copy", Culture); } }
        public static string CopyQuote { get { return resourceManager.GetString("CopyQuote", Culture); } }
        public static string CreateAlternate { get { return resourceManager.GetString("CreateAlternate", Culture); } }
        public static string CreateTemplate { get { return resourceManager.GetString("CreateTemplate", Culture); } }
        public static string OptionsAndCreateANew { get { return resourceManager.GetString("OptionsAndCreateANew", Culture); } }
        public static string ThePKOfThisQuoteIsNotOnThisMachine { get { return resourceManager.GetString("ThePKOfThisQuoteIsNotOnThisMachine", Culture); } }
        public static string WouldYouLikeToCopyAll { get { return resourceManager.GetString("WouldYouLikeToCopyAll", Culture); } }
        public static string YouAreUnableToCreateAQuoteTemplateWhileWorkingOffline { get { return resourceManager.GetString("YouAreUnableToCreateAQuoteTemplateWhileWorkingOffline", Culture); } }
        public static string ResetLock { get { return resourceManager.GetString("ResetLock", Culture); } }

        /// <summary>
        /// ThisQuoteIsCurrently and ThisQuoteIsCurrentlyOpen are separate keys; each getter returns
        /// only its own entry.
        /// </summary>
        public static string ThisQuoteIsCurrently { get { return resourceManager.GetString("ThisQuoteIsCurrently", Culture); } }

        public static string ThisQuoteIsCurrentlyOpen { get { return resourceManager.GetString("ThisQuoteIsCurrentlyOpen", Culture); } }
    }
}
