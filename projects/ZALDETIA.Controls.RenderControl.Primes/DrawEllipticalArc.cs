using System;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>An arc of the ellipse that fills Rectangle, its corner at (X,Y). Its angles are in no caller, so it writes no DXF entity.</summary>
    [Serializable]
    public class DrawEllipticalArc : ADrawItems
    {
        public RectangleF Rectangle;

        public float X { get { return Rectangle.X; } }
        public float Y { get { return Rectangle.Y; } }

        public override RectangleF GetThisPrimeBounds()
        {
            return Rectangle;
        }

        public override PrimeTypes PrimeType { get { return PrimeTypes.Elliptical_Arc; } }
    }
}
