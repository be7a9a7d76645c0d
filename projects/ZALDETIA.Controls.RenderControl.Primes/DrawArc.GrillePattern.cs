using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    public partial class DrawArc
    {
        /// <summary>The place of the arc in the drawing order.</summary>
        public short ZOrderPosition;

        // The grille routines name the color and the drawing order (color:=, zOrderPosition:=).
        public DrawArc(float CenterX, float CenterY, float Radius, float StartAngle, float EndAngle, float LineWidth, short zOrderPosition, Color color)
            : this(CenterX, CenterY, Radius, StartAngle, EndAngle, LineWidth, color)
        {
            ZOrderPosition = zOrderPosition;
        }
    }
}
