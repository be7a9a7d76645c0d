/*
 * Looks up this assembly's bitmaps by name in the embedded resource set
 * ZALDETIA.TrackingShared.Properties.Resources. Each image property asks one shared
 * ResourceManager for the object stored under its own name and casts it to Bitmap. The manager is
 * built the first time any property is read and is then kept for every later lookup, so the
 * properties depend on no call order.
 */
namespace ZALDETIA.TrackingShared.Properties
{
    /// <summary>
    /// The images of this assembly: XPPurchasing marks a completion day and XPViewShipping a ship
    /// day on the work order chart; the others are ZALDETIA.TrackingShared's schedule assembly toolbar's (blank placeholders).
    /// </summary>
    internal class Resources
    {
        /// <summary>
        /// Null until ResourceManager is first read; after that it holds the one manager that every
        /// image property goes through.
        /// </summary>
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // The manager is built only while none exists yet, over this assembly's manifest
                // resources and the base name that the image names are looked up under.
                if (object.ReferenceEquals(resourceMan, null))
                    resourceMan = new global::System.Resources.ResourceManager("ZALDETIA.TrackingShared.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap XPPurchasing
        {
            // GetObject gives null for a name the resource set lacks, so the property is then
            // null; an object stored under the name that is not a Bitmap fails the cast.
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPPurchasing"); }
        }

        internal static global::System.Drawing.Bitmap XPViewShipping
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPViewShipping"); }
        }
    

        internal static global::System.Drawing.Bitmap XPInfo
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPInfo"); }
        }

        internal static global::System.Drawing.Bitmap XPPaperwork
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPPaperwork"); }
        }

        internal static global::System.Drawing.Bitmap XPRush
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPRush"); }
        }

        internal static global::System.Drawing.Bitmap XPRemoveRush
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPRemoveRush"); }
        }

        internal static global::System.Drawing.Bitmap XPRework
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPRework"); }
        }
    

        internal static global::System.Drawing.Bitmap XPHistory
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPHistory"); }
        }

        internal static global::System.Drawing.Bitmap XPRushRework
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPRushRework"); }
        }
    }
}
