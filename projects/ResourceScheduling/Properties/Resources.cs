namespace ResourceScheduling.Properties
{
    /// <summary>
    /// The images of this assembly: XPInstallation marks the installation charges button of the
    /// appointment form (a blank placeholder).
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                    resourceMan = new global::System.Resources.ResourceManager("ResourceScheduling.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap XPInstallation
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPInstallation"); }
        }
    }
}
