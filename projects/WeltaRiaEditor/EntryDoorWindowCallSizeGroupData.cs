/*
 * Models a named group that can be assigned to the door level, to the sidelite level, and to any
 * number of entry door group IDs, plus a list type that filters groups by those assignments.
 * SetAssigned clears both level flags before setting one, so through that method a group sits on
 * at most one level, although the properties can still be set directly. Every filter returns a new
 * list object that holds the same group instances, not copies; Clone gives an independent copy.
 */
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    public class EntryDoorWindowCallSizeGroupData
    {
        public int ID { get; set; }
        public string Name { get; set; }
        public bool AssignedEntryDoor { get; set; }
        public bool AssignedEntryDoorSidelite { get; set; }
        public  List<int> AssignedEntryDoorGroups { get; set; }

        public EntryDoorWindowCallSizeGroupData()
        {
            this.AssignedEntryDoor = false;
            this.AssignedEntryDoorSidelite = false;
            // -1 marks a group whose ID has not been set, so GetByID(-1) matches such groups and
            // GetByID(0) does not.
            this.ID = -1;
            this.Name = string.Empty;
            this.AssignedEntryDoorGroups = new List<int>();
        }
        public EntryDoorWindowCallSizeGroupData Clone()
        {
            // The group-ID list is copied into a new List, so changing the clone's assignments
            // leaves the original's list untouched; Name is an immutable string and needs no copy.
            return new EntryDoorWindowCallSizeGroupData()
            {
                    AssignedEntryDoor = this.AssignedEntryDoor,
                    AssignedEntryDoorSidelite = this.AssignedEntryDoorSidelite,
                    ID = this.ID,
                    Name = this.Name,
                    AssignedEntryDoorGroups = new List<int>(this.AssignedEntryDoorGroups)
            };
        }

        public void ResetAssigned()
        {
            this.AssignedEntryDoor = false;
            this.AssignedEntryDoorSidelite = false;
        }
        public void SetAssigned(EntryDoorCallSizeFilterLevel Level)
        {
            this.ResetAssigned();
            // A level other than Door or Sidelite matches no case, so the call only leaves both
            // flags cleared.
            switch (Level)
            {
                case EntryDoorCallSizeFilterLevel.Door:
                    this.AssignedEntryDoor = true;
                    break;
                case EntryDoorCallSizeFilterLevel.Sidelite:
                    this.AssignedEntryDoorSidelite = true;
                    break;
            }
        }
        public override string ToString()
        {
            return this.Name;
        }
    }
    public class EntryDoorWindowCallSizeGroupDataList : List<EntryDoorWindowCallSizeGroupData>
    {
        #region <Constructors>

        public EntryDoorWindowCallSizeGroupDataList() {}

        public EntryDoorWindowCallSizeGroupDataList(int capacity) : base(capacity) {}

        public EntryDoorWindowCallSizeGroupDataList(IEnumerable<EntryDoorWindowCallSizeGroupData> collection) : base(collection) {}

        #endregion

        public EntryDoorWindowCallSizeGroupData GetByID(int id)
        {
            return this.FirstOrDefault(item => item.ID.Equals(id));
        }

        public EntryDoorWindowCallSizeGroupDataList GetByLevel(EntryDoorCallSizeFilterLevel level)
        {
            // For a level that is neither Door nor Sidelite, both clauses fail and the result is
            // empty.
            var temp = this.Where<EntryDoorWindowCallSizeGroupData>(item => (item.AssignedEntryDoor && level == EntryDoorCallSizeFilterLevel.Door) || (item.AssignedEntryDoorSidelite && level == EntryDoorCallSizeFilterLevel.Sidelite));
            return new EntryDoorWindowCallSizeGroupDataList(temp);
        }

        public EntryDoorWindowCallSizeGroupDataList GetByUnAssignedToLevel(EntryDoorCallSizeFilterLevel level)
        {
            // For Door this checks only AssignedEntryDoor and ignores the sidelite flag, and the
            // reverse for Sidelite; any other level gives an empty list.
            var temp = this.Where<EntryDoorWindowCallSizeGroupData>(item => (!item.AssignedEntryDoor && level == EntryDoorCallSizeFilterLevel.Door) || (!item.AssignedEntryDoorSidelite && level == EntryDoorCallSizeFilterLevel.Sidelite));
            return new EntryDoorWindowCallSizeGroupDataList(temp);
        }

        public EntryDoorWindowCallSizeGroupDataList GetUnAssigned()
        {
            // Unlike GetByUnAssignedToLevel, this requires both level flags to be false, and it
            // does not look at the group-ID list.
            var temp = this.Where<EntryDoorWindowCallSizeGroupData>(item => !item.AssignedEntryDoor && !item.AssignedEntryDoorSidelite);
            return new EntryDoorWindowCallSizeGroupDataList(temp);
        }

        public EntryDoorWindowCallSizeGroupDataList GetUnAssignedByGroup(int groupID)
        {
            // Together with GetAssignedByGroup this splits the list in two, so for a given groupID
            // each group lands in exactly one result; it relies on every AssignedEntryDoorGroups
            // being non-null, which the constructor ensures unless a caller replaces the list.
            var temp = this.Where<EntryDoorWindowCallSizeGroupData>(item => !item.AssignedEntryDoorGroups.Contains(groupID) );
            return new EntryDoorWindowCallSizeGroupDataList(temp);
        }
        public EntryDoorWindowCallSizeGroupDataList GetAssignedByGroup(int groupID)
        {
            var temp = this.Where<EntryDoorWindowCallSizeGroupData>(item => item.AssignedEntryDoorGroups.Contains(groupID));
            return new EntryDoorWindowCallSizeGroupDataList(temp);
        }
    }    
}
