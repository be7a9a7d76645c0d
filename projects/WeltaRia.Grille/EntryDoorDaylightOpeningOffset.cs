namespace WeltaRia
{
    /// <summary>A daylight opening offset of an entry door slab.</summary>
    public class EntryDoorDaylightOpeningOffset
    {

        public DaylightOpeningOffsetType OffsetType { get; set; }

        public float OffsetValue { get; set; }

        public int ID { get; set; }

        public int GroupID { get; set; }
    }
}
