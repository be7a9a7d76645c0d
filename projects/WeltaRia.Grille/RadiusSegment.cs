using System;

namespace WeltaRia
{
    /// <summary>An arc about (CenterX, CenterY), from StartAngle through EndAngle more.</summary>
    public partial class RadiusSegment : ISegment
    {
        public float Radius { get; set; }
        public float CenterX { get; set; }
        public float CenterY { get; set; }
        public float StartAngle { get; set; }
        public float EndAngle { get; set; }
        public int Index { get; set; }

        public RadiusSegment()
        {
        }

        public RadiusSegment(float Radius, float CenterX, float CenterY, float StartAngle, float EndAngle)
        {
            this.Radius = Radius;
            this.CenterX = CenterX;
            this.CenterY = CenterY;
            this.StartAngle = StartAngle;
            this.EndAngle = EndAngle;
        }

        // The arc runs from StartAngle (radians) through the sweep EndAngle around its center; a negative sweep runs clockwise.
        public SegmentTypes SegmentType { get; set; } = SegmentTypes.Radius;

        public System.Drawing.PointF GetStartPoint()
        {
            return PointAt(StartAngle);
        }

        public System.Drawing.PointF GetEndPoint()
        {
            return PointAt(StartAngle + EndAngle);
        }

        private System.Drawing.PointF PointAt(double radians)
        {
            return new System.Drawing.PointF((float)(CenterX + Radius * Math.Cos(radians)), (float)(CenterY + Radius * Math.Sin(radians)));
        }

        public float Length
        {
            get { return (float)(Radius * Math.Abs(EndAngle)); }
        }

        /// <summary>A copy of the segment.</summary>
        public ISegment CloneMe()
        {
            return (ISegment)MemberwiseClone();
        }
    }
}
