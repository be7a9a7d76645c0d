/*
 * A glass offset of an entry door slab that can't change after it is built.
 */
namespace WeltaRia
{
    /// <summary>A glass offset of an entry door slab.</summary>
    public class EntryDoorSlabGlassOffset
    {

        /// <summary>
        /// Every value is set here and stored as given, with no range checks. The get-only
        /// properties keep them fixed afterward.
        /// </summary>
        public EntryDoorSlabGlassOffset(int groupID, int order, bool centerOffsetX, float offsetX, float offsetY)
        {
            GroupID = groupID;
            Order = order;
            CenterOffsetX = centerOffsetX;
            OffsetX = offsetX;
            OffsetY = offsetY;
        }

        public int GroupID { get; }

        public int Order { get; }

        public bool CenterOffsetX { get; }

        public float OffsetX { get; }

        public float OffsetY { get; }
    }
}
