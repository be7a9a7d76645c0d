/*
 * Keeps BOM objects in an ordered list that can be searched by string ID as well as by position.
 * Each subclass only supplies how to read an item's ID; the shared base uses it for lookup,
 * duplicate checks, counts and de-duplication, and tells the sortable base which type to sort by.
 */
using System.Collections.Generic;

namespace ZALDETIA.BOMGenerator.Logic.BaseObjects
{
    /// <summary>
    /// A list of BOM objects looked up by ID, as AssemblyList is: an ID may stand more than once,
    /// and a lookup by ID finds the first.
    /// </summary>
    public abstract class BOMObjectList<T, TList> : SortableCollectionBase where TList : BOMObjectList<T, TList>, new()
    {
        protected BOMObjectList()
        {
            // Sort compares this type's property named by SortColumn.
            SortObjectType = typeof(T);
        }

        protected abstract string IDOf(T value);

        /// <summary>
        /// IDs compare with ==, so the match is ordinal and case-sensitive; the first match wins
        /// and no match gives -1.
        /// </summary>
        private int GetIndex(string id)
        {
            for (int i = 0; i < Count; i++)
            {
                if (IDOf(this[i]) == id)
                {
                    return i;
                }
            }
            return -1;
        }

        public T this[int index]
        {
            get { return (T)List[index]; }
            set { List[index] = value; }
        }

        public T this[string id]
        {
            // A missing ID yields -1, which the positional indexer rejects with an exception; with
            // duplicates only the first entry is read or set.
            get { return this[GetIndex(id)]; }
            set { this[GetIndex(id)] = value; }
        }

        public int Add(T value)
        {
            return List.Add(value);
        }

        /// <summary>With addIfExisting false, an ID already there is skipped and -1 returned.</summary>
        public int Add(T value, bool addIfExisting)
        {
            // The test is by ID: adding a second item with ID "P1" returns -1 and leaves the list
            // unchanged.
            return addIfExisting || !Contains(IDOf(value)) ? Add(value) : -1;
        }

        public bool Contains(T value)
        {
            // Matches by object equality, not by ID.
            return List.Contains(value);
        }

        public bool Contains(string id)
        {
            return GetIndex(id) >= 0;
        }

        public int IndexOf(T value)
        {
            return List.IndexOf(value);
        }

        public int IndexOf(string id)
        {
            return GetIndex(id);
        }

        /// <summary>How many entries carry this ID.</summary>
        public int GetInstanceCount(string id)
        {
            int count = 0;
            for (int i = 0; i < Count; i++)
            {
                if (IDOf(this[i]) == id)
                {
                    count++;
                }
            }
            return count;
        }

        /// <summary>The first entry of each ID, in order; the same objects.</summary>
        public TList GetUniqueList()
        {
            // new TList() builds the concrete subclass; for IDs A, B, A the result holds the first
            // A and B, Count 2.
            TList unique = new TList();
            for (int i = 0; i < Count; i++)
            {
                if (!unique.Contains(IDOf(this[i])))
                {
                    unique.Add(this[i]);
                }
            }
            return unique;
        }
    }

    public class BaseUnitList : BOMObjectList<BaseUnit, BaseUnitList>
    {
        protected override string IDOf(BaseUnit value) { return value.ID; }
    }

    public class InstructionList : BOMObjectList<Instruction, InstructionList>
    {
        protected override string IDOf(Instruction value) { return value.ID; }
    }

    public class PartList : BOMObjectList<Part, PartList>
    {
        protected override string IDOf(Part value) { return value.ID; }
    }

    public class RoutingCodeList : BOMObjectList<RoutingCode, RoutingCodeList>
    {
        protected override string IDOf(RoutingCode value) { return value.ID; }
    }
}
