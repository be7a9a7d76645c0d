/*
 * Extends EntryDoorSlabGlassOffsetGroup with Delete and IsDirty flags and an entry door group ID,
 * and provides a list type that copies the flagged entries into new lists for deletion and for
 * saving. Callers set the flags; the list methods only read them.
 */
using System.Linq;
using WeltaRiaEditor.PKToolsBusinessLogic;

namespace WeltaRiaEditor
{
    public class EntryDoorSlabGlassOffsetGroupData:EntryDoorSlabGlassOffsetGroup
    {
        public bool Delete { get; set; }
        public bool IsDirty { get; set; }
        public int EntryDoorGroupID {get;set;}

        public EntryDoorSlabGlassOffsetGroupData():base()
        {
            // A new group takes its name from the Strings resource and starts with both flags
            // false, so it appears in neither GetGroupsToDelete nor GetGroupsToSave until a caller
            // sets a flag.
            this.Name = Strings.EntryDoorNewOffsetGroupName;
            this.Delete = false;
            this.IsDirty = false;
            this.EntryDoorGroupID = 0;
        }
        public override string ToString()
        {
            return this.Name;
        }
    }

    public class EntryDoorSlabGlassOffsetGroupDataList : System.Collections.Generic.List<EntryDoorSlabGlassOffsetGroupData>
    {
        #region <Constructors>

        public EntryDoorSlabGlassOffsetGroupDataList() {}

        public EntryDoorSlabGlassOffsetGroupDataList(int capacity) : base(capacity) {}

        public EntryDoorSlabGlassOffsetGroupDataList(System.Collections.Generic.IEnumerable<EntryDoorSlabGlassOffsetGroupData> collection) : base(collection) { }

        #endregion

        public EntryDoorSlabGlassOffsetGroupDataList GetGroupsToDelete()
        {
            var temp = this.Where<EntryDoorSlabGlassOffsetGroupData>(item => item.Delete == true);
            return new EntryDoorSlabGlassOffsetGroupDataList(temp);
        }

        /// <summary>
        /// An entry with both Delete and IsDirty set shows up in this list and in
        /// GetGroupsToDelete, because neither method excludes the other's entries.
        /// </summary>
        public EntryDoorSlabGlassOffsetGroupDataList GetGroupsToSave()
        {
            var temp = this.Where<EntryDoorSlabGlassOffsetGroupData>(item => item.IsDirty == true);
            return new EntryDoorSlabGlassOffsetGroupDataList(temp);
        }
    }   
}
