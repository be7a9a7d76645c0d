using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    public partial class DrawLine
    {
        /// <summary>A thin black line: the grille routines' test lines.</summary>
        public DrawLine(float X1, float Y1, float X2, float Y2) : this(X1, Y1, X2, Y2, 0, Color.Black)
        {
        }
    }
}
