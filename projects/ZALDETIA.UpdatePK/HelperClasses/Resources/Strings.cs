/*
 * Returns the helper classes' permission and lock messages by key from this assembly's Strings
 * resources, in the culture held by Culture.
 */
namespace ZALDETIA.HelperClasses.Resources
{
    /// <summary>The helper classes' permission messages (Strings.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("ZALDETIA.HelperClasses.Resources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Null leaves lookups to the current thread's UI culture; a value set here applies to
        /// every property below, for all callers, until it is changed.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string PermissionDenied { get { return resourceManager.GetString("PermissionDenied", Culture); } }

        public static string PermissionDeniedYouDoNotHaveThisPKVersion { get { return resourceManager.GetString("PermissionDeniedYouDoNotHaveThisPKVersion", Culture); } }

        public static string TheLineItemMasterIsLocked { get { return resourceManager.GetString("TheLineItemMasterIsLocked", Culture); } }
    }
}
