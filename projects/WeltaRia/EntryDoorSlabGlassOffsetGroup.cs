/*
 * Groups a slab's glass offsets, daylight opening offsets and cases under an ID and name; the
 * three lists are made with the object and can only be filled, never replaced.
 */
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A group of glass offsets of an entry door slab.</summary>
    public class EntryDoorSlabGlassOffsetGroup
    {

        /// <summary>
        /// ID stays -1 until set, as the parameterless constructor leaves it.
        /// </summary>
        public int ID { get; set; } = -1;

        public string Name { get; set; }

        public EntryDoorSlabGlassOffsetGroup()
        {
        }

        public EntryDoorSlabGlassOffsetGroup(int id, string name)
        {
            ID = id;
            Name = name;
        }

        public List<EntryDoorSlabGlassOffset> Offsets { get; } = new List<EntryDoorSlabGlassOffset>();

        public List<EntryDoorDaylightOpeningOffset> DaylightOpeningOffsets { get; } = new List<EntryDoorDaylightOpeningOffset>();

        public List<EntryDoorSlabGlassOffsetCase> Cases { get; } = new List<EntryDoorSlabGlassOffsetCase>();
    }
}
