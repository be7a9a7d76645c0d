namespace ZALDETIA.TrackingShared.Properties
{
    /// <summary>
    /// The images of this assembly: XPPurchasing marks a completion day and XPViewShipping a ship
    /// day on the work order chart (blank placeholders).
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                    resourceMan = new global::System.Resources.ResourceManager("ZALDETIA.TrackingShared.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap XPPurchasing
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPPurchasing"); }
        }

        internal static global::System.Drawing.Bitmap XPViewShipping
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPViewShipping"); }
        }
    }
}
