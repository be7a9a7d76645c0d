/*
 * Holds AssemblyType items in a collection, found by position or by string ID. Lookups by ID scan
 * the list from the start and stop at the first matching ID, so with repeated IDs only the
 * earliest entry is reachable by ID. Unlike AssemblyList, adding does not check for an existing
 * ID.
 */
namespace ZALDETIA.BOMGenerator.Logic.Other
{

    public class AssemblyTypeList : SortableCollectionBase
    {
        #region public methods

        public AssemblyTypeList()
        {
            SortObjectType = typeof(AssemblyType);
        }

        /// <summary>
        /// Returns the first index whose ID equals the argument by case-sensitive string equality,
        /// or -1.
        /// </summary>
        private int GetIndex(string AssemblyTypeID)
        {
            int iFoundIndex = -1;

            for (int i = 0; i < Count; i++)
            {
                if (this[i].ID == AssemblyTypeID)
                {
                    iFoundIndex = i;
                    break;
                }   // if (this[i].ID == AssemblyTypeID)
            }   // for (int i = 0; i < Count; i++)

            return iFoundIndex;
        }   // GetIndex()

        #endregion

        #region properties

        public AssemblyType this[int index]
        {
            get { return (AssemblyType)List[index]; }
            set { List[index] = value; }
        }   // this[int index]

        public AssemblyType this[string AssemblyTypeID]
        {
            // For an absent ID, the -1 from GetIndex is passed straight to the integer indexer,
            // for reading and for assignment alike.
            get { return this[GetIndex(AssemblyTypeID)]; }
            set { this[GetIndex(AssemblyTypeID)] = value; }
        }   // this[string AssemblyTypeID]

        #endregion

        #region base list implementations

        public int Add(AssemblyType value)
        {
            return List.Add(value);
        }   // Add()

        public void Remove(AssemblyType value)
        {
            List.Remove(value);
        }   // Remove()

        public void Insert(int index, AssemblyType value)
        {
            List.Insert(index, value);
        }   // Insert()

        public bool Contains(AssemblyType value)
        {
            return List.Contains(value);
        }   // Contains()

	    public bool Contains(string AssemblyTypeID)
	    {
	        // IndexOf is tested first so the string indexer runs only for a found ID; the null
	        // check then excludes an empty slot.
	        return (IndexOf(AssemblyTypeID) >= 0) && (this[AssemblyTypeID] != null);
	    }   // Contains()

	    public int IndexOf(AssemblyType value)
        {
            return List.IndexOf(value);
        }   // IndexOf()

        public int IndexOf(string AssemblyTypeID)
        {
            return GetIndex(AssemblyTypeID);
        }   // IndexOf()

        public void CopyTo(AssemblyType[] array, int index)
        {
            List.CopyTo(array, index);
        }   // CopyTo()

        #endregion
    }
}
