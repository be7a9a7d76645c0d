/*
 * Each toolbar image property builds a new, empty 16 by 16 bitmap every time it is read.
 */
using System.Drawing;

namespace WeltaRiaEditor.Properties
{
    /// <summary>
    /// The toolbar images the editor's screens read (their .resx is not given): each a blank placeholder
    /// of the toolbar's size.
    /// </summary>
    internal static class Resources
    {
        /// <summary>
        /// A new bitmap is created on each call, so two reads of the same property give two
        /// separate objects, and disposing one does not affect the other.
        /// </summary>
        private static Bitmap Blank() { return new Bitmap(16, 16); }

        internal static Bitmap Cancel { get { return Blank(); } }
        internal static Bitmap XPArrowDown { get { return Blank(); } }
        internal static Bitmap XPArrowUp { get { return Blank(); } }
        internal static Bitmap XPCopy { get { return Blank(); } }
        internal static Bitmap XPDelete { get { return Blank(); } }
        internal static Bitmap XPEdit { get { return Blank(); } }
        internal static Bitmap XPInsert { get { return Blank(); } }
        internal static Bitmap XPNew { get { return Blank(); } }
        internal static Bitmap XPNoNotes { get { return Blank(); } }
        internal static Bitmap XPNotes { get { return Blank(); } }
        internal static Bitmap XPPaste { get { return Blank(); } }
        internal static Bitmap XPRefresh { get { return Blank(); } }
        internal static Bitmap XPSave { get { return Blank(); } }
    }
}
