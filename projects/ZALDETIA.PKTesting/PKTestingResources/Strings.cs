/*
 * Exposes the PK testing messages as static read-only properties. Each property looks up its key
 * in the embedded resources through one shared ResourceManager and the static Culture, so setting
 * Culture once switches the language of every later read.
 */
namespace PKTestingResources
{
    /// <summary>The PK testing messages and captions (Strings.resx).</summary>
    public class Strings
    {
        /// <summary>
        /// The base name must match the embedded resource's full name in this assembly, or every
        /// lookup throws MissingManifestResourceException.
        /// </summary>
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("PKTestingResources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// Left null, each lookup uses the current thread's UI culture. A value set here applies to
        /// all properties on all threads.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string Brand { get { return resourceManager.GetString("Brand", Culture); } }

        public static string DataNotAvailable { get { return resourceManager.GetString("DataNotAvailable", Culture); } }

        public static string ForPK { get { return resourceManager.GetString("ForPK", Culture); } }

        public static string IsNotAvailableOnTheLocalMachine { get { return resourceManager.GetString("IsNotAvailableOnTheLocalMachine", Culture); } }

        public static string Match { get { return resourceManager.GetString("Match", Culture); } }

        public static string MissingPK { get { return resourceManager.GetString("MissingPK", Culture); } }

        public static string NoBOMInformationForOneOrMoreResults { get { return resourceManager.GetString("NoBOMInformationForOneOrMoreResults", Culture); } }

        public static string PK { get { return resourceManager.GetString("PK", Culture); } }

        public static string ResultsMatch { get { return resourceManager.GetString("ResultsMatch", Culture); } }

        public static string ThereAreNoBrandsAvailableLocallyForPK { get { return resourceManager.GetString("ThereAreNoBrandsAvailableLocallyForPK", Culture); } }

        public static string VersionNamePK1 { get { return resourceManager.GetString("VersionNamePK1", Culture); } }

        public static string VersionNamePK2 { get { return resourceManager.GetString("VersionNamePK2", Culture); } }
    }
}
