using System;
using System.Drawing;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>A point where a drawing connects to another, marked by a circle of Radius about (X1,Y1).</summary>
    [Serializable]
    public class DrawConnectionPoint : ADrawItems
    {
        public float X1;
        public float Y1;
        public float Radius;

        public override RectangleF GetThisPrimeBounds()
        {
            return new RectangleF(X1 - Radius, Y1 - Radius, 2 * Radius, 2 * Radius);
        }

        public override PrimeTypes PrimeType { get { return PrimeTypes.Connection_point; } }

        /// <summary>Its mark, a CIRCLE.</summary>
        public override void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
            new DrawArc(X1, Y1, Radius, 0, 360, 0, Color.Empty).DrawThisPrimeDXF(ref sb, LayerName);
        }
    }
}
