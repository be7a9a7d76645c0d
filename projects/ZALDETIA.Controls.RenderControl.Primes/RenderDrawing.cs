// Stand-in for the unit drawing renderer (ZALDETIA.Controls.RenderControl), which the tree does
// not hold: it keeps the settings and primes it is given and draws nothing. It tells which layers a
// list of layers shows, as the DXF writer beside it asks.
using System.Collections;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl
{
    public class RenderDrawing
    {
        public bool RemoveLeadingSpace { get; set; }
        public bool HideDimensions { get; set; }
        public bool HideTextPrimes { get; set; }
        public bool WireOnly { get; set; }
        public bool BlackOnWhite { get; set; }
        public int Margin { get; set; }
        public ArrayList PrimeContainers { get; set; }

        public void DrawOnMe(Graphics graphics, int width, int height, bool fitToSize, bool antiAlias)
        {
        }

        /// <summary>As above, on the background colour, with the layers shown (all when null) and the settings given.</summary>
        public void DrawOnMe(Graphics graphics, int width, int height, bool fitToSize, bool antiAlias, Color backgroundColor, ArrayList layers, ZALDETIA.Controls.RenderControl.Primes.RenderParams renderParams)
        {
        }

        /// <summary>Whether the layer of that name is among the layers (LayerTags) and shown.</summary>
        public static bool IsLayerVisible(ArrayList Layers, string LayerName)
        {
            foreach (LayerTag layer in Layers)
                if (layer.sName == LayerName)
                    return layer.fVisible;
            return false;
        }
    }
}
