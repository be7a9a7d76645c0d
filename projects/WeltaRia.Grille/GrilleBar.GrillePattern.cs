using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>How a bar's face is filled when it is drawn.</summary>
    public enum GrilleBarFillType
    {
        None,
        NA
    }

    public partial class GrilleBar
    {
        public GrilleBarFillType FillType { get; set; }

        /// <summary>The bar as a mesh: its corner positions, their texture coordinates and the triangles over them.</summary>
        public List<System.Windows.Point> Positions { get; set; }
        public List<System.Windows.Point> RelativeTextureCoordinates { get; set; }
        public List<int> TriangleIndices { get; set; }
    }
}
