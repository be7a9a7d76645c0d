/*
 * Serves the module's images as Bitmaps, looked up by name in the assembly's embedded resources
 * through one shared ResourceManager that every property reads through the Image helper.
 */
using System.Drawing;
using System.Resources;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties
{
    /// <summary>The module's images, as the module's designers read them; written from its callers, as no given file holds them (Resources.resx).</summary>
    internal static class Resources
    {
        /// <summary>
        /// The base name must match the embedded resources' manifest name, or the first lookup
        /// throws MissingManifestResourceException.
        /// </summary>
        private static readonly ResourceManager s_oManager = new ResourceManager("ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources", typeof(Resources).Assembly);

        private static Bitmap Image(string Name)
        {
            // An unknown name makes GetObject return null, which the cast passes through, while a
            // resource that is not a Bitmap throws InvalidCastException.
            return (Bitmap)s_oManager.GetObject(Name);
        }

        /// <summary>
        /// Each property passes its own name as the resource key, so renaming one needs the
        /// resource renamed too.
        /// </summary>
        internal static Bitmap XPArrowDown { get { return Image("XPArrowDown"); } }
        internal static Bitmap XPArrowUp { get { return Image("XPArrowUp"); } }
        internal static Bitmap XPExportData { get { return Image("XPExportData"); } }
        internal static Bitmap XPHelp { get { return Image("XPHelp"); } }
        internal static Bitmap XPMachines { get { return Image("XPMachines"); } }
        internal static Bitmap XPPaperwork { get { return Image("XPPaperwork"); } }
        internal static Bitmap XPPurchasing { get { return Image("XPPurchasing"); } }
        internal static Bitmap XPRefresh { get { return Image("XPRefresh"); } }
        internal static Bitmap XPRework { get { return Image("XPRework"); } }
        internal static Bitmap XPRework1 { get { return Image("XPRework1"); } }
        internal static Bitmap XPRush { get { return Image("XPRush"); } }
        internal static Bitmap XPRushRework { get { return Image("XPRushRework"); } }
        internal static Bitmap XPScanner { get { return Image("XPScanner"); } }
        internal static Bitmap XPSearch { get { return Image("XPSearch"); } }
        internal static Bitmap XPWarning { get { return Image("XPWarning"); } }
    }
}
