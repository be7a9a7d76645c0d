/*
 * Holds Assembly items in a collection and finds them either by position or by their string ID.
 * Every ID-based member goes through one linear search, GetIndex, which stops at the first match.
 * So when an ID appears more than once, the string indexer, IndexOf and Contains all see only its
 * earliest entry. The plain Add accepts duplicate IDs; the two-argument Add and GetUniqueList are
 * the ways to keep one entry per ID.
 */
using System;
using System.Linq;

namespace ZALDETIA.BOMGenerator.Logic.BaseObjects
{
    public class AssemblyList : SortableCollectionBase
    {
        public AssemblyList()
        {
            // Records the element type on the base collection, so every new list carries it,
            // including the one GetUniqueList builds.
            SortObjectType = typeof(Assembly);
        }

        /// <summary>
        /// Returns the index of the first item whose ID equals the given one by ordinary,
        /// case-sensitive string equality, or -1 when none does.
        /// </summary>
        private int GetIndex(string AssemblyID)
        {
            int iFoundIndex = -1;

            for (int i = 0; i < Count; i++)
            {
                if (this[i].ID == AssemblyID)
                {
                    iFoundIndex = i;
                    break;
                }   // if (this[i].ID == AssemblyID)
            }   // for (int i = 0; i < Count; i++)

            return iFoundIndex;
        }   // GetIndex()

        public int GetInstanceCount(string AssemblyID)
        {
            int iInstanceCount = 0;

            for (int i = 0; i < Count; i++)
            {
                if (this[i].ID == AssemblyID)
                {
                    iInstanceCount++;
                }   // if (this[i].ID == AssemblyID)
            }   // for (int i=0; i<Count; i++)

            return iInstanceCount;
        }   // GetInstanceCount()

        /// <summary>
        /// Keeps the first item seen for each ID and drops later ones, in original order: IDs A, B,
        /// A, C give a new list A, B, C. Each step searches the growing result, so the cost rises
        /// with the square of Count.
        /// </summary>
        public AssemblyList GetUniqueList()
        {
            AssemblyList oUniqueList = new AssemblyList();

            for (int i=0; i<Count; i++)
            {
                if (!oUniqueList.Contains(this[i].ID))
                {
                    oUniqueList.Add(this[i]);
                }   // if (!oUniqueList.Contains(this[i].ID))
            }   // for (int i=0; i<Count; i++)

            return oUniqueList;
        }   // GetUniqueList()
        

        public Assembly this[int index]
        {
            get { return (Assembly)List[index]; }
            set { List[index] = value; }
        }

        public Assembly this[string AssemblyID]
        {
            // A missing ID makes GetIndex return -1, which is handed unchanged to the integer
            // indexer for both reading and assignment.
            get { return this[GetIndex(AssemblyID)]; }
            set { this[GetIndex(AssemblyID)] = value; }
        }

        public int Add(Assembly value)
        {
            return List.Add(value);
        }   // Add()

        /// <summary>
        /// Returns the new index, or -1 when AddIfExisting is false and an item with the same ID is
        /// already present.
        /// </summary>
        public int Add(Assembly value, bool AddIfExisting)
        {
            if (AddIfExisting)
            {
                return Add(value);
            }   // if (AddIfExisting)
            else
            {
                if (!Contains(value.ID))
                {
                    return Add(value);
                }   // if (!Contains(value.ID))
            }   // else

            // if we have gotten this far, AddIfExisting is false and Contains(value.ID) is true
            return -1;
        }   // Add()

        public void Remove(Assembly value)
        {
            List.Remove(value);
        }   // Remove()

        public void Insert(int index, Assembly value)
        {
            List.Insert(index, value);
        }   // Insert()

        public bool Contains(Assembly value)
        {
            return List.Contains(value);
        }   // Contains()

        public bool Contains(string AssemblyID)
        {
            // The index test comes first so that the string indexer is only reached for an ID that
            // was found; the second test also rejects a null entry in that slot.
            return (GetIndex(AssemblyID) >= 0) && (this[AssemblyID] != null);
        }   // Contains()

        public int IndexOf(Assembly value)
        {
            return List.IndexOf(value);
        }   // IndexOf()

        public int IndexOf(string AssemblyID)
        {
            return GetIndex(AssemblyID);
        }   // IndexOf()

        public void CopyTo(Assembly[] array, int index)
        {
            List.CopyTo(array, index);
        }   // CopyTo()
    }
}
