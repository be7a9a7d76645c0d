using System.Drawing;

namespace WeltaRiaEditor.Properties
{
    /// <summary>
    /// The editor's notes images the lookup screens show on their notes button (their .resx is not
    /// given): blank placeholders of the toolbar's size, as the editor's screens have them.
    /// </summary>
    internal static class Resources
    {
        internal static Bitmap XPNoNotes { get { return new Bitmap(16, 16); } }
        internal static Bitmap XPNotes { get { return new Bitmap(16, 16); } }
    }
}
