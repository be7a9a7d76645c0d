using System.Drawing;

namespace WeltaRiaEditor.Properties
{
    /// <summary>
    /// The window set and window toolbar images FormMain's designer reads, and the lookup grid's
    /// and table notes' images of WeltaRiaEditor's drawing parameter lookups (none came with them): each a
    /// blank placeholder of the toolbar's size.
    /// </summary>
    internal static class Resources
    {
        private static Bitmap Blank() { return new Bitmap(16, 16); }

        internal static Bitmap XPCopy { get { return Blank(); } }
        internal static Bitmap XPDelete { get { return Blank(); } }
        internal static Bitmap XPEdit { get { return Blank(); } }
        internal static Bitmap XPInsert { get { return Blank(); } }
        internal static Bitmap XPNew { get { return Blank(); } }
        internal static Bitmap XPNoNotes { get { return Blank(); } }
        internal static Bitmap XPNotes { get { return Blank(); } }
        internal static Bitmap XPPaste { get { return Blank(); } }
    }
}
