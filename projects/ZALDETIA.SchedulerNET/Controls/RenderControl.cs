// Plain stand-in for the product's DXF render control (a renderer, which is not rebuilt): it keeps
// the drawing's primes and layers the purchasing screens hand it and draws nothing.
using System.Collections;
using System.IO;

namespace ZALDETIA.Controls.RenderControl
{
    /// <summary>A layer of a drawing and whether it shows.</summary>
    public class LayerTag
    {
        public LayerTag(string LayerName, bool Visible)
        {
            this.LayerName = LayerName;
            this.Visible = Visible;
        }

        public string LayerName { get; set; }
        public bool Visible { get; set; }
    }
}

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>The renderer's reader of a drawing's primes; as the renderer is not rebuilt, a drawing has no primes to draw.</summary>
    public class PrimeConverter
    {
        public ArrayList ConvertStreamToPrimes(Stream PrimesStream)
        {
            return new ArrayList();
        }
    }
}

namespace ZALDETIA.Controls.RenderControl
{
    /// <summary>Draws a drawing's primes.</summary>
    public class RenderDXF
    {
        public ArrayList PrimeContainers { get; set; } = new ArrayList();
    }
}

namespace ZALDETIA.Controls.RenderControl.DrawDXF
{
    /// <summary>The drawing renderer, as the purchasing report names it.</summary>
    public class RenderDXF : ZALDETIA.Controls.RenderControl.RenderDXF
    {
    }
}
