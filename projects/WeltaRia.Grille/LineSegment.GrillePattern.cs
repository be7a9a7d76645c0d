/*
 * Gives each line segment a settable integer Index, which is zero until assigned.
 */
namespace WeltaRia
{
    public partial class LineSegment
    {
        public int Index { get; set; }
    }
}
