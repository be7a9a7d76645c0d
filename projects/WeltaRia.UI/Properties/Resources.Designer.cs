namespace WeltaRia.UI.Properties
{
    /// <summary>The project's images (Resources.resx), which Visual Studio's generator would write: written from the product tree
    /// image control's calls.</summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager s_oResourceManager;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (s_oResourceManager == null)
                    s_oResourceManager = new global::System.Resources.ResourceManager("WeltaRia.UI.Properties.Resources", typeof(Resources).Assembly);
                return s_oResourceManager;
            }
        }

        private static global::System.Drawing.Bitmap Image(string name)
        {
            return (global::System.Drawing.Bitmap)ResourceManager.GetObject(name);
        }

        internal static global::System.Drawing.Bitmap ComingSoon { get { return Image("ComingSoon"); } }
        internal static global::System.Drawing.Bitmap XPFolder { get { return Image("XPFolder"); } }
        internal static global::System.Drawing.Bitmap XPMissingImage { get { return Image("XPMissingImage"); } }
    }
}
