using System;

namespace WeltaRia
{
    public class LineSegment : ISegment
    {
        public float StartX { get; set; }
        public float StartY { get; set; }
        public float EndX { get; set; }
        public float EndY { get; set; }

        public LineSegment(float StartX, float StartY, float EndX, float EndY)
        {
            this.StartX = StartX;
            this.StartY = StartY;
            this.EndX = EndX;
            this.EndY = EndY;
        }

        public SegmentTypes SegmentType
        {
            get { return SegmentTypes.Line; }
        }

        public Point GetStartPoint()
        {
            return new Point(StartX, StartY);
        }

        public Point GetEndPoint()
        {
            return new Point(EndX, EndY);
        }

        public float Length
        {
            get { return (float)Math.Sqrt((EndX - StartX) * (EndX - StartX) + (EndY - StartY) * (EndY - StartY)); }
        }
    }
}
