/*
 * Models groups of slab glass offsets. Each group carries a list of point offsets, a list of cases
 * and a list of daylight opening offsets, and each type has a list wrapper. Cloning a group clones
 * each of its three lists, and each list clones its items one by one, so a copied group shares no
 * item with its source. GroupID values are copied as they are, so copies still carry the original
 * group's ID.
 */
using System.Collections.Generic;

namespace WeltaRiaEditor
{
    public class EntryDoorSlabGlassOffsetGroup
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public EntryDoorSlabGlassOffsetList Offsets { get; set; }
        public EntryDoorSlabGlassOffsetCaseList Cases { get; set; }
        public EntryDoorDaylightOpeningOffsetList DaylightOpeningOffsets { get; set; }

        /// <summary>
        /// Starts with ID -1 and three empty lists, so the lists are never null unless set that
        /// way.
        /// </summary>
        public EntryDoorSlabGlassOffsetGroup()
            : this(-1, string.Empty)
        { }

        public EntryDoorSlabGlassOffsetGroup(int iID, string sName)
        {
            this.ID = iID;
            this.Name = sName;
            this.Offsets = new EntryDoorSlabGlassOffsetList();
            this.Cases = new EntryDoorSlabGlassOffsetCaseList();
            this.DaylightOpeningOffsets = new EntryDoorDaylightOpeningOffsetList();
        }

        /// <summary>
        /// The object initializer replaces the empty lists made by the default constructor with the
        /// cloned ones.
        /// </summary>
        public EntryDoorSlabGlassOffsetGroup Clone()
        {
            return new EntryDoorSlabGlassOffsetGroup()
            {
                ID = this.ID,
                Name = this.Name,
                Offsets = this.Offsets.Clone(),
                Cases = this.Cases.Clone(),
                DaylightOpeningOffsets = this.DaylightOpeningOffsets.Clone()
            };
        }
    }

    public class EntryDoorSlabGlassOffsetGroupList : List<EntryDoorSlabGlassOffsetGroup>
    {
        /// <summary>
        /// Copies each group in turn with its own Clone.
        /// </summary>
        public EntryDoorSlabGlassOffsetGroupList Clone()
        {
            EntryDoorSlabGlassOffsetGroupList retval = new EntryDoorSlabGlassOffsetGroupList();

            foreach (EntryDoorSlabGlassOffsetGroup group in this)
            {
                retval.Add(group.Clone());
            }

            return retval;
        }
    }

    public class EntryDoorSlabGlassOffset
    {
        public int GroupID { get; set; }
        public int Order { get; set; }
        public bool CenterX { get; set; }
        public float X { get; set; }
        public float Y { get; set; }

        /// <summary>
        /// The default offset has group and order -1, CenterX off and both coordinates zero.
        /// </summary>
        public EntryDoorSlabGlassOffset()
            : this(-1, -1, false, 0, 0)
        { }

        public EntryDoorSlabGlassOffset(int iGroupID, int iOrder, bool bCenterX, float fX, float fY)
        {
            this.GroupID = iGroupID;
            this.Order = iOrder;
            this.CenterX = bCenterX;
            this.X = fX;
            this.Y = fY;
        }

        /// <summary>
        /// Every field is a value type, so the copy is fully independent.
        /// </summary>
        public EntryDoorSlabGlassOffset Clone()
        {
            return new EntryDoorSlabGlassOffset()
            {
                CenterX = this.CenterX,
                GroupID = this.GroupID,
                Order = this.Order,
                X = this.X,
                Y = this.Y
            };
        }
    }

    public class EntryDoorSlabGlassOffsetList : List<EntryDoorSlabGlassOffset>
    {
        public EntryDoorSlabGlassOffsetList Clone()
        {
            EntryDoorSlabGlassOffsetList retval = new EntryDoorSlabGlassOffsetList();

            foreach (EntryDoorSlabGlassOffset offset in this)
            {
                retval.Add(offset.Clone());
            }

            return retval;
        }
    }

    /// <summary>
    /// Relies on EntryDoorSlabGlassOffsetCase providing its own Clone; this list only copies one
    /// item at a time into a new list.
    /// </summary>
    public class EntryDoorSlabGlassOffsetCaseList : List<EntryDoorSlabGlassOffsetCase>
    {
        public EntryDoorSlabGlassOffsetCaseList Clone()
        {
            EntryDoorSlabGlassOffsetCaseList retval = new EntryDoorSlabGlassOffsetCaseList();

            foreach (EntryDoorSlabGlassOffsetCase c in this)
            {
                retval.Add(c.Clone());
            }

            return retval;
        }
    }

    /// <summary>
    /// Has no constructor of its own, so a new instance has zero IDs, a zero offset value and the
    /// zero value of DaylightOpeningOffsetType.
    /// </summary>
    public class EntryDoorDaylightOpeningOffset
    {
        public int ID { get; set; }
        public int GroupID { get; set; }
        public DaylightOpeningOffsetType OffsetType { get; set; }
        public float OffsetValue { get; set; }

        public EntryDoorDaylightOpeningOffset Clone()
        {
            return new EntryDoorDaylightOpeningOffset()
            {
                ID = this.ID,
                GroupID = this.GroupID,
                OffsetType = this.OffsetType,
                OffsetValue = this.OffsetValue
            };
        }
    }

    public class EntryDoorDaylightOpeningOffsetList : List<EntryDoorDaylightOpeningOffset>
    {
        public EntryDoorDaylightOpeningOffsetList Clone()
        {
            EntryDoorDaylightOpeningOffsetList retval = new EntryDoorDaylightOpeningOffsetList();

            foreach (EntryDoorDaylightOpeningOffset offset in this)
            {
                retval.Add(offset.Clone());
            }

            return retval;
        }
    }
}
