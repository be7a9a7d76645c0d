namespace TorraTo.Properties
{
    /// <summary>The images of this assembly: the quote toolstrip's CAD button (a blank placeholder).</summary>
    internal class Resources
    {
        private static readonly global::System.Resources.ResourceManager resourceManager =
            new global::System.Resources.ResourceManager("TorraTo.Properties.Resources", typeof(Resources).Assembly);

        internal static global::System.Drawing.Bitmap tsbtnCAD_Image
        {
            get { return (global::System.Drawing.Bitmap)resourceManager.GetObject("tsbtnCAD_Image"); }
        }
    }
}
