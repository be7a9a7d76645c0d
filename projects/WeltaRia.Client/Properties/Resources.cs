/*
 * Looks up WeltaRia.Client's toolbar bitmaps by name through one lazily made ResourceManager.
 */
namespace WeltaRia.Properties
{
    /// <summary>WeltaRia.Client's toolbar images (Resources.resx), which Visual Studio's generator would write.</summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager s_oResourceManager;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // Made on first use over the WeltaRia.Properties.Resources resources in this
                // assembly, then reused by every later access.
                if (s_oResourceManager == null)
                    s_oResourceManager = new global::System.Resources.ResourceManager("WeltaRia.Properties.Resources", typeof(Resources).Assembly);
                return s_oResourceManager;
            }
        }

        private static global::System.Drawing.Bitmap Image(string name)
        {
            // GetObject gives null for a name not in the resources, and the cast then passes that
            // null on.
            return (global::System.Drawing.Bitmap)ResourceManager.GetObject(name);
        }

        /// <summary>
        /// Each property fetches from the manager on every read, keyed by its own name.
        /// </summary>
        internal static global::System.Drawing.Bitmap XPDelete { get { return Image("XPDelete"); } }
        internal static global::System.Drawing.Bitmap XPEdit { get { return Image("XPEdit"); } }
        internal static global::System.Drawing.Bitmap XPExportData { get { return Image("XPExportData"); } }
        internal static global::System.Drawing.Bitmap XPInsert { get { return Image("XPInsert"); } }
        internal static global::System.Drawing.Bitmap XPNew { get { return Image("XPNew"); } }
        internal static global::System.Drawing.Bitmap XPRefresh { get { return Image("XPRefresh"); } }
        internal static global::System.Drawing.Bitmap XPSelect { get { return Image("XPSelect"); } }
    }
}
