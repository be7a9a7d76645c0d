using System.Drawing;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A drawing primitive held in a LayerContainer: it can tell the rectangle it covers, its kind,
    /// the two points that bound it (a DXF export measures the drawing by them) and its DXF entity.
    /// </summary>
    public interface IDrawItems
    {
        RectangleF GetThisPrimeBounds();

        float X1 { get; }
        float Y1 { get; }
        float X2 { get; }
        float Y2 { get; }
        PrimeTypes PrimeType { get; }

        void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName);
    }
}
