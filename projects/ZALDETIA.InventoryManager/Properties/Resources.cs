// Written from its caller (ZALDETIA.InventoryManager's MasterControlInventory, its toolbar images).
using System.Drawing;
using System.Resources;

namespace ZALDETIA.InventoryManager.Properties
{
    internal static class Resources
    {
        /// <summary>
        /// Reads the resource set of this base name that is embedded in this assembly; each
        /// property below looks up its key on every read, and a missing key yields null.
        /// </summary>
        private static readonly ResourceManager resourceMan = new ResourceManager("ZALDETIA.InventoryManager.Properties.Resources", typeof(Resources).Assembly);

        internal static Bitmap XPNew => (Bitmap)resourceMan.GetObject("XPNew");
        internal static Bitmap XPPaperwork => (Bitmap)resourceMan.GetObject("XPPaperwork");
        internal static Bitmap XPSearch => (Bitmap)resourceMan.GetObject("XPSearch");
        internal static Bitmap XPSoftware => (Bitmap)resourceMan.GetObject("XPSoftware");
    }
}
