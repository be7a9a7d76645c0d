/*
 * Reads the zoom cursor files as byte arrays from the embedded ResourceCursors resources. A single
 * ResourceManager is created on first use and reused for every later lookup.
 */
using System.Resources;

namespace ZALDETIA.Controls.LineItemControl.resources {
  /// <summary>The zoom cursor files (.cur bytes) for 96, 120, 144 and higher DPI, from ResourceCursors.resx.</summary>
  public static class ResourceCursors {
    private static ResourceManager s_oResourceManager;

    public static ResourceManager ResourceManager {
      get {
        if (s_oResourceManager == null)
          s_oResourceManager = new ResourceManager("ZALDETIA.Controls.LineItemControl.resources.ResourceCursors", typeof(ResourceCursors).Assembly);
        return s_oResourceManager;
      }
    }

    /// <summary>
    /// GetObject returns null when the name is absent, and casting null to byte[] yields null, so
    /// callers may receive null.
    /// </summary>
    public static byte[] zoom { get { return (byte[])ResourceManager.GetObject("zoom"); } }
    public static byte[] zoom32 { get { return (byte[])ResourceManager.GetObject("zoom32"); } }
    public static byte[] zoom48 { get { return (byte[])ResourceManager.GetObject("zoom48"); } }
    public static byte[] zoom64 { get { return (byte[])ResourceManager.GetObject("zoom64"); } }
  }
}
