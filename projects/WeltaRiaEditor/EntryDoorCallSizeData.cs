/*
 * Pairs either a filter level or a group ID with two lists of width and height items, and provides
 * a list type that finds the first entry by either key. Every instance is built through one of the
 * two public constructors, each of which chains to the private one that creates the lists.
 */
using System.Collections.Generic;
using System.Linq;

namespace WeltaRiaEditor
{
    public class EntryDoorCallSizeData
    {
        public EntryDoorCallSizeFilterLevel FilterLevel { get; set; }
        public int GroupID { get; set; }
        public GenericQuestionAnswerObjectList CallWidths { get; set; }
        public GenericQuestionAnswerObjectList CallHeights { get; set; }

        /// <summary>
        /// Private, so every instance starts with non-null, empty width and height lists.
        /// </summary>
        private EntryDoorCallSizeData() 
        {
            this.CallHeights = new GenericQuestionAnswerObjectList();
            this.CallWidths = new GenericQuestionAnswerObjectList();
        }

        public EntryDoorCallSizeData(EntryDoorCallSizeFilterLevel level): this()
        {
            this.FilterLevel = level;
        }

        /// <summary>
        /// FilterLevel stays at the enum's zero value here, and GroupID stays 0 in the level
        /// constructor, so GetByGroupID(0) can match entries built by level.
        /// </summary>
        public EntryDoorCallSizeData(int id): this()
        {
            this.GroupID = id;
        }
    }

    public class EntryDoorCallSizeDataList : List<EntryDoorCallSizeData>
    {
        public EntryDoorCallSizeData GetByFilterLevel(EntryDoorCallSizeFilterLevel filterLevel)
        {
            // Returns the first match or null; later duplicates are never reached.
            return this.Where(item => item.FilterLevel.Equals(filterLevel)).FirstOrDefault();
        }
        public EntryDoorCallSizeData GetByGroupID(int id)
        {
            return this.Where(item => item.GroupID==id).FirstOrDefault();
        }
    }
}
