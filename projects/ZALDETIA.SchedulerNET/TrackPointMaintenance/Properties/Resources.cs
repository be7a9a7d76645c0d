namespace TrackPointMaintenance.Properties
{
    /// <summary>The images and texts of TrackPointMaintenance.Properties; images are blank placeholders.</summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                    resourceMan = new global::System.Resources.ResourceManager("TrackPointMaintenance.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap XPPaste
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPPaste"); }
        }

        internal static global::System.Drawing.Bitmap XPCopy
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPCopy"); }
        }

        internal static global::System.Drawing.Bitmap XPSelect
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPSelect"); }
        }

        internal static global::System.Drawing.Bitmap HardError
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("HardError"); }
        }

        internal static global::System.Drawing.Bitmap undo2
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("undo2"); }
        }

        internal static global::System.Drawing.Bitmap XPSave
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPSave"); }
        }

        internal static global::System.Drawing.Bitmap XPExportData
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPExportData"); }
        }
    }
}
