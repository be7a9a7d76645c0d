using System;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>The background grid of dots, Spacing apart, each DotWidth wide: it covers no part of the drawing and has no DXF entity.</summary>
    [Serializable]
    public class DrawGrid : ADrawItems
    {
        public float Spacing;
        public short DotWidth;

        public override RectangleF GetThisPrimeBounds()
        {
            return RectangleF.Empty;
        }

        public override PrimeTypes PrimeType { get { return PrimeTypes.Grid; } }
    }
}
