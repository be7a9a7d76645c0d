/*
 * Each property looks up its key in the assembly's TorraTo.Resources.Strings resources on every
 * read, using whatever Culture holds at that moment.
 */
namespace TorraTo.Resources
{
    /// <summary>The quote toolstrip's display texts (Strings.resx).</summary>
    public class Strings
    {
        private static readonly System.Resources.ResourceManager resourceManager =
            new System.Resources.ResourceManager("TorraTo.Resources.Strings", typeof(Strings).Assembly);

        /// <summary>
        /// When this is left null, the ResourceManager uses the current thread's UI culture for
        /// each lookup.
        /// </summary>
        public static System.Globalization.CultureInfo Culture { get; set; }

        public static string CAD { get { return resourceManager.GetString("CAD", Culture); } }

        public static string ExportDXF { get { return resourceManager.GetString("ExportDXF", Culture); } }

        public static string ExportPDF { get { return resourceManager.GetString("ExportPDF", Culture); } }

        public static string ExportPDFWithBorder { get { return resourceManager.GetString("ExportPDFWithBorder", Culture); } }
    }
}
