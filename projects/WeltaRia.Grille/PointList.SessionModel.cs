using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>Points of the drawing model, in order.</summary>
    public class PointList : List<Point>
    {
    }
}
