/*
 * Supplies the report viewer's localized texts, one read-only static property per entry. Each
 * property looks up a resource key with the same spelling through one shared ResourceManager and
 * passes the shared Culture, so all lookups follow whatever culture was set last. Nothing is
 * cached here; every property read goes back to the manager.
 */
namespace ZALDETIA.Reporting.ReportingARResources
{
    /// <summary>The report viewer's texts (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// Created once, when the class is first used. The base name must match the embedded
        /// resource name exactly, or the first lookup throws MissingManifestResourceException.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ZALDETIA.Reporting.ReportingARResources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Static, so setting it changes the culture for every caller. While it is null,
        /// ResourceManager uses the current thread's UI culture.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        /// <summary>
        /// GetString returns null when the key is absent from every culture's resources, so callers
        /// can receive null instead of a text.
        /// </summary>
        public static string AddTeamMember { get { return resourceManager.GetString("AddTeamMember", Culture); } }

        public static string Cancel { get { return resourceManager.GetString("Cancel", Culture); } }

        public static string ClickThisButtonToReturnTheQuoteReport { get { return resourceManager.GetString("ClickThisButtonToReturnTheQuoteReport", Culture); } }

        public static string ClickThisButtonToReturnToTheQuoteToAddA { get { return resourceManager.GetString("ClickThisButtonToReturnToTheQuoteToAddA", Culture); } }

        public static string DoesNotExistIn { get { return resourceManager.GetString("DoesNotExistIn", Culture); } }

        public static string Email { get { return resourceManager.GetString("Email", Culture); } }

        public static string ExtraFunctionNotFound { get { return resourceManager.GetString("ExtraFunctionNotFound", Culture); } }

        public static string IfTheProblemPersistsPleaseContactYourSystemAdministrator { get { return resourceManager.GetString("IfTheProblemPersistsPleaseContactYourSystemAdministrator", Culture); } }

        public static string NoOpenQuoteFoundPleaseOpenAQuoteBeforeUsingThisButton { get { return resourceManager.GetString("NoOpenQuoteFoundPleaseOpenAQuoteBeforeUsingThisButton", Culture); } }

        public static string OrTeamMember { get { return resourceManager.GetString("OrTeamMember", Culture); } }

        public static string PrintSpecialOrderContract { get { return resourceManager.GetString("PrintSpecialOrderContract", Culture); } }

        public static string QuoteIsLocked { get { return resourceManager.GetString("QuoteIsLocked", Culture); } }

        public static string ReportingExternalApplicationLaunch { get { return resourceManager.GetString("ReportingExternalApplicationLaunch", Culture); } }

        public static string TheFileDoesNotExistPleaseContactYourSystemAdministrator { get { return resourceManager.GetString("TheFileDoesNotExistPleaseContactYourSystemAdministrator", Culture); } }

        public static string TheFunction { get { return resourceManager.GetString("TheFunction", Culture); } }

        public static string ThereWasAnErrorLaunchingTheApplication { get { return resourceManager.GetString("ThereWasAnErrorLaunchingTheApplication", Culture); } }

        public static string ThereWasNoApplicationSpecifiedInYourConfigFilePleaseContactYourSystemAdministrator { get { return resourceManager.GetString("ThereWasNoApplicationSpecifiedInYourConfigFilePleaseContactYourSystemAdministrator", Culture); } }

        /// <summary>
        /// The key is a literal string, so renaming a property does not change the resource entry
        /// it reads.
        /// </summary>
        public static string UnableToSaveQuotePleaseContactYourSystemAdministrator { get { return resourceManager.GetString("UnableToSaveQuotePleaseContactYourSystemAdministrator", Culture); } }
    }
}
