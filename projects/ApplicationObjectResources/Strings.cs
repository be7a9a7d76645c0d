/*
 * Exposes the quote loading and locking messages as static properties, each looking up its own key
 * in the ApplicationObjectResources.Strings resources of this assembly under the shared Culture.
 */
namespace ApplicationObjectResources
{
    /// <summary>The quote loading and locking messages of the application object's quote operations (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// Built once and shared by every property; its base name must match the embedded
        /// resource's full name, or each lookup throws MissingManifestResourceException.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ApplicationObjectResources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Null by default, so each lookup then falls back to the current thread's
        /// CurrentUICulture; being static, setting it changes the language of every message for the
        /// whole application, not for one thread.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        /// <summary>
        /// Each property looks its text up again on every read, so a change to Culture applies at
        /// the next read; a key found in no culture's resources yields null.
        /// </summary>
        public static string ERROR { get { return resourceManager.GetString("ERROR", Culture); } }

        public static string Locked { get { return resourceManager.GetString("Locked", Culture); } }

        public static string LoadingQuote { get { return resourceManager.GetString("LoadingQuote", Culture); } }

        public static string LoadingLines { get { return resourceManager.GetString("LoadingLines", Culture); } }

        public static string ErrorLoadingQuote { get { return resourceManager.GetString("ErrorLoadingQuote", Culture); } }

        public static string ErrorLoadingQuoteFromServer { get { return resourceManager.GetString("ErrorLoadingQuoteFromServer", Culture); } }

        public static string TheQuoteIsBeingProcessedOrHasBeenQueuedForProcessingPleaseTryAgainInAFewMoments { get { return resourceManager.GetString("TheQuoteIsBeingProcessedOrHasBeenQueuedForProcessingPleaseTryAgainInAFewMoments", Culture); } }

        public static string ThisQuoteIsBeingEditedByCurrentUser { get { return resourceManager.GetString("ThisQuoteIsBeingEditedByCurrentUser", Culture); } }

        public static string ThisQuoteIsBeingEditedBy { get { return resourceManager.GetString("ThisQuoteIsBeingEditedBy", Culture); } }

        public static string ThisQuoteIsBeingEdited { get { return resourceManager.GetString("ThisQuoteIsBeingEdited", Culture); } }

        public static string ThisQuoteIsBeingEditedByABackgroundProcess { get { return resourceManager.GetString("ThisQuoteIsBeingEditedByABackgroundProcess", Culture); } }

        public static string ItWasLockedAt { get { return resourceManager.GetString("ItWasLockedAt", Culture); } }

        public static string IfYouUnlockAQuoteThatIsBeingEditedChangesCouldBeLost { get { return resourceManager.GetString("IfYouUnlockAQuoteThatIsBeingEditedChangesCouldBeLost", Culture); } }

        public static string DoYouWantToUnlockThisQuote { get { return resourceManager.GetString("DoYouWantToUnlockThisQuote", Culture); } }

        public static string IfThisMessagePersistsTryExitingAndReopeningTheApplication { get { return resourceManager.GetString("IfThisMessagePersistsTryExitingAndReopeningTheApplication", Culture); } }
    }
}
