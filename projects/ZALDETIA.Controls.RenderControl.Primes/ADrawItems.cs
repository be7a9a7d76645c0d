using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// The base of the drawing primitives (line, arc, text, region, rectangle) that the PK
    /// libraries hand the render control as arrays.
    /// </summary>
    public abstract class ADrawItems : IDrawItems
    {
        public abstract RectangleF GetThisPrimeBounds();

        /// <summary>True when the item keeps its own color while selected.</summary>
        public bool KeepColorWhenSelected;
    }
}
