namespace WeltaRia
{
    /// <summary>A point of the drawing model, in the model's single-precision units.</summary>
    public class Point
    {
        public float X { get; set; }
        public float Y { get; set; }

        public Point()
        {
        }

        public Point(float X, float Y)
        {
            this.X = X;
            this.Y = Y;
        }

        /// <summary>The point as the drawing API takes it.</summary>
        public static implicit operator System.Drawing.PointF(Point Source)
        {
            return Source == null ? System.Drawing.PointF.Empty : new System.Drawing.PointF(Source.X, Source.Y);
        }
    }
}
