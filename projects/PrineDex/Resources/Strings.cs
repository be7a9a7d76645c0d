/*
 * Returns display texts by key from this assembly's PrineDex.Resources.Strings resources, in the
 * culture set on Culture.
 */
namespace PrineDex.Resources
{
    /// <summary>The release screens' display texts (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// A key missing from the resources makes GetString return null.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("PrineDex.Resources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// When null, lookups use the thread's current UI culture.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string AvailableQuantityColumnDisplay { get { return resourceManager.GetString("AvailableQuantityColumnDisplay", Culture); } }

        public static string QuoteListBoxDisplay { get { return resourceManager.GetString("QuoteListBoxDisplay", Culture); } }
    }
}
