/*
 * Serves the CAD export's localized label texts, each property looking up its key through one
 * shared ResourceManager in whatever Culture is set at that moment.
 */
namespace TalsaVel.Resources
{
    /// <summary>The CAD export's texts (Strings.resx): the drawing label's and the report data's.</summary>
    public class Strings
    {
        /// <summary>
        /// The base name must match the embedded resource's full name in this assembly, or every
        /// lookup throws MissingManifestResourceException.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("TalsaVel.Resources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// While this is null, lookups use the current UI culture.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string Date { get { return resourceManager.GetString("Date", Culture); } }

        public static string LineNumberAndQuantity { get { return resourceManager.GetString("LineNumberAndQuantity", Culture); } }

        public static string QuoteNumber { get { return resourceManager.GetString("QuoteNumber", Culture); } }

        public static string Room { get { return resourceManager.GetString("Room", Culture); } }

        public static string TBD { get { return resourceManager.GetString("TBD", Culture); } }

        public static string Unknown { get { return resourceManager.GetString("Unknown", Culture); } }
    }
}
