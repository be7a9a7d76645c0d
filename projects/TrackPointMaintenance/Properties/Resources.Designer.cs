namespace TrackPointMaintenance.Properties
{
    /// <summary>TrackPointMaintenance's images (Resources.resx), which Visual Studio's generator would write.</summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager s_oResourceManager;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (s_oResourceManager == null)
                    s_oResourceManager = new global::System.Resources.ResourceManager("TrackPointMaintenance.Properties.Resources", typeof(Resources).Assembly);
                return s_oResourceManager;
            }
        }

        private static global::System.Drawing.Bitmap Image(string name)
        {
            return (global::System.Drawing.Bitmap)ResourceManager.GetObject(name);
        }

        internal static global::System.Drawing.Bitmap HardError { get { return Image("HardError"); } }
        internal static global::System.Drawing.Bitmap XPCopy { get { return Image("XPCopy"); } }
        internal static global::System.Drawing.Bitmap XPExportData { get { return Image("XPExportData"); } }
        internal static global::System.Drawing.Bitmap XPPaste { get { return Image("XPPaste"); } }
        internal static global::System.Drawing.Bitmap XPSave { get { return Image("XPSave"); } }
        internal static global::System.Drawing.Bitmap XPSelect { get { return Image("XPSelect"); } }
        internal static global::System.Drawing.Bitmap undo2 { get { return Image("undo2"); } }
    }
}
