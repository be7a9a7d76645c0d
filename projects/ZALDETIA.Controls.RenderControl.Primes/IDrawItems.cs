using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A drawing primitive held in a LayerContainer: it can tell the rectangle it covers.
    /// </summary>
    public interface IDrawItems
    {
        RectangleF GetThisPrimeBounds();
    }
}
