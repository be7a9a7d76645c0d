using System.Collections.Generic;

namespace WeltaRia.BusinessLogic
{
    /// <summary>A stacking point a new unit is aligned to, with the mull placed there (none at the outer points).</summary>
    public class PointMaker
    {
        public PointMaker(Point point)
        {
            Point = point;
        }

        public PointMaker(Point point, Mull mull, bool splitMull)
        {
            Point = point;
            Mull = mull;
            SplitMull = splitMull;
        }

        public Point Point { get; private set; }
        public Mull Mull { get; private set; }
        /// <summary>Whether the mull is centred on the point (the point then moves by half the mull).</summary>
        public bool SplitMull { get; private set; }
    }

    public class PointMakerList : List<PointMaker>
    {
    }
}
