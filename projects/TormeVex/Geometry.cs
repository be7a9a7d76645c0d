using System;
using System.Drawing;

namespace TormeVex
{
    /// <summary>Plane geometry helpers of the drawing and grille code.</summary>
    public static partial class Geometry
    {
        /// <summary>The straight-line distance between two points.</summary>
        public static double Distance(PointF Point1, PointF Point2)
        {
            double dx = Point2.X - Point1.X, dy = Point2.Y - Point1.Y;
            return Math.Sqrt(dx * dx + dy * dy);
        }
    }
}
