/*
 * Models a straight segment between two float points and, as an ISegment, reports its type as
 * Line, its endpoints as PointF and its length. Slope, angle and length are worked out again from
 * the current coordinates on each call.
 */
using System;

namespace WeltaRia
{
    public partial class LineSegment : ISegment
    {
        public float StartX { get; set; }
        public float StartY { get; set; }
        public float EndX { get; set; }
        public float EndY { get; set; }

        public LineSegment()
        {
        }

        public LineSegment(float StartX, float StartY, float EndX, float EndY)
        {
            this.StartX = StartX;
            this.StartY = StartY;
            this.EndX = EndX;
            this.EndY = EndY;
        }

        /// <summary>The segment a drawn line stands for.</summary>
        public LineSegment(ZALDETIA.Controls.RenderControl.Primes.DrawLine Line) : this(Line.X1, Line.Y1, Line.X2, Line.Y2)
        {
        }

        /// <summary>The slope (rise over run; infinite for a vertical line) and the angle in radians.</summary>
        public double CalculateSlope()
        {
            // Only the run is cast to double, so a vertical segment gives infinity, or NaN if it
            // has no length, instead of throwing. For example, (0,0) to (2,4) gives 2.
            return (EndY - StartY) / (double)(EndX - StartX);
        }

        public double CalculateAngle()
        {
            // Atan2 copes with every quadrant and with a zero run. For example, (0,0) to (-1,0)
            // gives pi.
            return Math.Atan2(EndY - StartY, EndX - StartX);
        }

        public SegmentTypes SegmentType
        {
            get { return SegmentTypes.Line; }
        }

        public System.Drawing.PointF GetStartPoint()
        {
            return new System.Drawing.PointF(StartX, StartY);
        }

        public System.Drawing.PointF GetEndPoint()
        {
            return new System.Drawing.PointF(EndX, EndY);
        }

        public float Length
        {
            get { return (float)Math.Sqrt((EndX - StartX) * (EndX - StartX) + (EndY - StartY) * (EndY - StartY)); }
        }

        /// <summary>A copy of the segment.</summary>
        public ISegment CloneMe()
        {
            // MemberwiseClone copies the four coordinates and Index, all value types, so the copy
            // changes independently.
            return (ISegment)MemberwiseClone();
        }
    }
}
