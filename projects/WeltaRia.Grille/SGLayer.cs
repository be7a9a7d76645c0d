using System;

namespace WeltaRia
{
    /// <summary>One glass layer of a stained glass: the glass piece chosen for it and its areas in square inches.</summary>
    public class SGLayer
    {
        public string Name { get; set; } = "";
        public SGPiece Piece { get; set; }
        public double TotalGlassArea { get; set; }
        public double TotalGlassBoxArea { get; set; }
        /// <summary>The ID of the layer's image in the drawing.</summary>
        public Guid ImageID { get; set; }
    }
}
