/*
 * Hands out the harness's toolbar bitmaps from the assembly's embedded resource table through one
 * shared ResourceManager. That manager is built on the first read of ResourceManager and reused by
 * every getter after that. Each getter looks its image up under a literal key equal to its own
 * name and casts the result to Bitmap. A key missing from the table gives null, while an entry of
 * another type under that key throws InvalidCastException.
 */
namespace WeltaRia.PKTestHarness.Properties
{
    /// <summary>
    /// The test harness window's toolbar images (Resources.resx: blank placeholders).
    /// </summary>
    internal class Resources
    {
        /// <summary>
        /// Null until the first read of ResourceManager, and never reset afterwards.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // There is no lock here, so two first reads at the same moment may each build a
                // manager; the later assignment simply replaces the earlier one.
                if (object.ReferenceEquals(resourceMan, null))
                    resourceMan = new global::System.Resources.ResourceManager("WeltaRia.PKTestHarness.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap BuildMore
        {
            // The key and the property name must stay identical, and the cast to Bitmap is what
            // makes a wrongly typed entry fail here.
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("BuildMore"); }
        }

        internal static global::System.Drawing.Bitmap CAD_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("CAD_32x32"); }
        }

        internal static global::System.Drawing.Bitmap Delete_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Delete_32x32"); }
        }

        internal static global::System.Drawing.Bitmap Discount_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Discount_32x32"); }
        }

        internal static global::System.Drawing.Bitmap Duplicate_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Duplicate_32x32"); }
        }

        internal static global::System.Drawing.Bitmap Edit_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Edit_32x32"); }
        }

        internal static global::System.Drawing.Bitmap Global_Changes_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Global_Changes_32x32"); }
        }

        internal static global::System.Drawing.Bitmap Insert_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Insert_32x32"); }
        }

        internal static global::System.Drawing.Bitmap New_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("New_32x32"); }
        }

        internal static global::System.Drawing.Bitmap Preferences_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Preferences_32x32"); }
        }

        internal static global::System.Drawing.Bitmap Scale_32x32
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("Scale_32x32"); }
        }

        internal static global::System.Drawing.Bitmap XPScheduling
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPScheduling"); }
        }

        internal static global::System.Drawing.Bitmap XPSearch
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPSearch"); }
        }
    }
}
