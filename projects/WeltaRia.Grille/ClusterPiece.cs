/*
 * Holds one piece of a stained-glass cluster: its picture, its bevel flag, its caming, glass and
 * solder counts, its names and part number, and its DXF drawing bytes.
 */
using System.Drawing;

namespace WeltaRia
{
    /// <summary>A piece of a stained-glass cluster.</summary>
    public class ClusterPiece
    {

        public Bitmap Image { get; set; }

        public bool HasBevel { get; set; }

        public int CamingArchedPieces { get; set; }

        public int CamingPieces { get; set; }

        public int CamingTotalLength { get; set; }

        public int GlassPieces { get; set; }

        public int SolderCount { get; set; }

        public string Description { get; set; }

        public string Name { get; set; }

        public string PartNumber { get; set; }

        /// <summary>
        /// Raw DXF file bytes, null until set.
        /// </summary>
        public byte[] DXF { get; set; }

        public int FriendlyID { get; set; }
    }
}
