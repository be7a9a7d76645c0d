using System.Collections;
using System.Globalization;
using System.Text;
using ZALDETIA.Controls.RenderControl.Primes;

namespace ZALDETIA.Controls.RenderControl.DrawDXF
{
    /// <summary>
    /// The DXF writer of the stand-in: the drawing's primes (containers of layers) as the LINE and ARC entities RenderDXFDrawing
    /// reads back, each on its layer; the other primes are not written. The PK test harness exports a line's drawing with it.
    /// </summary>
    public partial class RenderDXF
    {
        private readonly ArrayList m_oPrimeContainers;

        public RenderDXF()
        {
        }

        public RenderDXF(ArrayList primeContainers)
        {
            m_oPrimeContainers = primeContainers;
        }

        /// <summary>The drawing given to the constructor as DXF text: its ENTITIES section; null without a drawing.</summary>
        public string DrawPrimesDXF()
        {
            if (m_oPrimeContainers == null)
                return null;
            StringBuilder dxf = new StringBuilder("  0\nSECTION\n  2\nENTITIES\n");
            foreach (PrimeContainer container in m_oPrimeContainers)
            {
                foreach (object prime in container.oPrimes)
                    WriteEntity(dxf, "0", prime);
                foreach (LayerContainer layer in container.oLayers)
                    foreach (object prime in layer.oPrimes)
                        WriteEntity(dxf, layer.sLayerName, prime);
            }
            dxf.Append("  0\nENDSEC\n  0\nEOF\n");
            return dxf.ToString();
        }

        private static void WriteEntity(StringBuilder dxf, string layer, object prime)
        {
            if (prime is DrawLine line)
            {
                dxf.Append("  0\nLINE\n  8\n").Append(layer).Append('\n');
                Append(dxf, 10, line.X1); Append(dxf, 20, line.Y1); Append(dxf, 11, line.X2); Append(dxf, 21, line.Y2);
            }
            else if (prime is DrawArc arc)
            {
                dxf.Append("  0\nARC\n  8\n").Append(layer).Append('\n');
                Append(dxf, 10, arc.CenterX); Append(dxf, 20, arc.CenterY); Append(dxf, 40, arc.Radius); Append(dxf, 50, arc.StartAngleRaw); Append(dxf, 51, arc.EndAngleRaw);
            }
        }

        private static void Append(StringBuilder dxf, int group, float value)
        {
            dxf.Append(group.ToString().PadLeft(3)).Append('\n').Append(value.ToString(CultureInfo.InvariantCulture)).Append('\n');
        }
    }
}
