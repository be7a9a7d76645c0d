using System.Drawing;

namespace WeltaRiaEditor.Properties
{
    /// <summary>
    /// The editor's images the lookup screens show on their notes button (the editor's own
    /// Resources class is internal to its screens). Blank placeholders: no part holds the images.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap XPNoNotes { get { return new Bitmap(16, 16); } }
        internal static Bitmap XPNotes { get { return new Bitmap(16, 16); } }
    }
}
