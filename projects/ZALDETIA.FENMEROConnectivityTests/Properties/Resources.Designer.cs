namespace ZALDETIA.FENMEROConnectivityTests.Properties
{
    /// <summary>
    /// The images of this assembly: wait30trans is the spinner shown while a test runs (a blank
    /// placeholder).
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                    resourceMan = new global::System.Resources.ResourceManager("ZALDETIA.FENMEROConnectivityTests.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap wait30trans
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("wait30trans"); }
        }
    }
}
