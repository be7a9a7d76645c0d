/*
 * Gives access to the assembly's embedded images through one ResourceManager, which is created on
 * first use and cached in a static field. Each image property looks its bitmap up by name at the
 * moment it is read and casts the stored object to Bitmap. Nothing here caches the images
 * themselves, so every read goes back to the manager.
 */
namespace EDMLDesigner.Controls.Properties
{
    /// <summary>The images of this assembly: the edit components form's save, cancel, delete and edit buttons and the model controls' add buttons (blank placeholders).</summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (object.ReferenceEquals(resourceMan, null))
                    resourceMan = new global::System.Resources.ResourceManager("EDMLDesigner.Controls.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap XPSave
        {
            // GetObject looks the name up for the current UI culture and returns null for a
            // missing name, which the cast passes on as a null Bitmap.
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPSave"); }
        }

        internal static global::System.Drawing.Bitmap XPCancel
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPCancel"); }
        }

        internal static global::System.Drawing.Bitmap XPDelete
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPDelete"); }
        }

        internal static global::System.Drawing.Bitmap XPNew
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPNew"); }
        }

        internal static global::System.Drawing.Bitmap XPEdit
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("XPEdit"); }
        }
    }
}
