using System;

namespace WeltaRia
{
    public partial class RadiusSegment
    {
        /// <summary>The segment of a drawn arc: its start in radians and its counter-clockwise sweep from start to end.</summary>
        public RadiusSegment(ZALDETIA.Controls.RenderControl.Primes.DrawArc Arc)
            : this(Arc.Radius, Arc.CenterX, Arc.CenterY, (float)(Arc.StartAngle * Math.PI / 180),
                   (float)((((Arc.EndAngle - Arc.StartAngle) % 360 + 360) % 360) * Math.PI / 180))
        {
        }
    }
}
