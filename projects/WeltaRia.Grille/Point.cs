namespace WeltaRia
{
    /// <summary>A point of the drawing model, in the model's single-precision units.</summary>
    public partial class Point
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

        /// <summary>Two points are equal when they stand at the same place.</summary>
        public static bool operator ==(Point Left, Point Right)
        {
            if (ReferenceEquals(Left, Right))
                return true;
            if (ReferenceEquals(Left, null) || ReferenceEquals(Right, null))
                return false;
            return Left.X == Right.X && Left.Y == Right.Y;
        }

        public static bool operator !=(Point Left, Point Right)
        {
            return !(Left == Right);
        }

        public override bool Equals(object Other)
        {
            return Other is Point && this == (Point)Other;
        }

        public override int GetHashCode()
        {
            return X.GetHashCode() ^ Y.GetHashCode();
        }

        /// <summary>The point as the drawing API takes it.</summary>
        public static implicit operator System.Drawing.PointF(Point Source)
        {
            return ReferenceEquals(Source, null) ? System.Drawing.PointF.Empty : new System.Drawing.PointF(Source.X, Source.Y);
        }
    }
}
