namespace ZALDETIA.InventoryManager.Properties
{
    /// <summary>The images and texts of ZALDETIA.InventoryManager.Properties; images are blank placeholders.</summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                    resourceMan = new global::System.Resources.ResourceManager("ZALDETIA.InventoryManager.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap XPSoftware
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPSoftware"); }
        }

        internal static global::System.Drawing.Bitmap XPSearch
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPSearch"); }
        }

        internal static global::System.Drawing.Bitmap XPPaperwork
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPPaperwork"); }
        }

        internal static global::System.Drawing.Bitmap XPNew
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPNew"); }
        }
    }
}
