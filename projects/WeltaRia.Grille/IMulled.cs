using System.Collections;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>Something a mull joins: it stands from (StartX, StartY) to (EndX, EndY).</summary>
    public interface IMulled
    {
        float StartX { get; }
        float StartY { get; }
        float EndX { get; }
        float EndY { get; }
    }

    /// <summary>Orders mulled items top to bottom (StartY), then left to right (StartX).</summary>
    public class IMulledStartYXComparer : IComparer, IComparer<IMulled>
    {
        public int Compare(IMulled x, IMulled y)
        {
            int byY = x.StartY.CompareTo(y.StartY);
            return byY != 0 ? byY : x.StartX.CompareTo(y.StartX);
        }

        public int Compare(object x, object y)
        {
            return Compare((IMulled)x, (IMulled)y);
        }
    }
}
