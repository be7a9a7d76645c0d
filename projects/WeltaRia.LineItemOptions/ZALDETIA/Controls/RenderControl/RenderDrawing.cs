// Stand-in for the unit drawing renderer (ZALDETIA.Controls.RenderControl), which the tree does
// not hold: it keeps the settings and primes it is given and draws nothing.
using System.Collections;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl
{
    public class RenderDrawing
    {
        public bool RemoveLeadingSpace { get; set; }
        public bool HideDimensions { get; set; }
        public bool HideTextPrimes { get; set; }
        public int Margin { get; set; }
        public ArrayList PrimeContainers { get; set; }

        public void DrawOnMe(Graphics graphics, int width, int height, bool fitToSize, bool antiAlias)
        {
        }
    }
}
