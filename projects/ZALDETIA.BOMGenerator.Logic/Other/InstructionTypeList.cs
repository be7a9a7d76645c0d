/*
 * Holds InstructionType items in a collection and looks them up by position or by string ID, in
 * the same way AssemblyTypeList does for assembly types. Every ID lookup goes through GetIndex, a
 * front-to-back scan that stops at the first match, so a repeated ID resolves to its earliest
 * entry. Add appends without checking IDs, so duplicates are possible.
 */
namespace ZALDETIA.BOMGenerator.Logic.Other
{

    public class InstructionTypeList : SortableCollectionBase
    {
        #region public methods

        public InstructionTypeList()
        {
            // Tells the base collection which element type it holds.
            SortObjectType = typeof(InstructionType);
        }

        /// <summary>
        /// Returns the first index whose ID equals the argument by case-sensitive string equality,
        /// or -1 when none matches.
        /// </summary>
        private int GetIndex(string InstructionTypeID)
        {
            int iFoundIndex = -1;

            for (int i = 0; i < Count; i++)
            {
                if (this[i].ID == InstructionTypeID)
                {
                    iFoundIndex = i;
                    break;
                }   // if (this[i].ID == InstructionTypeID)
            }   // for (int i = 0; i < Count; i++)

            return iFoundIndex;
        }   // GetIndex()

        #endregion

        #region properties

        public InstructionType this[int index]
        {
            get { return (InstructionType)List[index]; }
            set { List[index] = value; }
        }   // this[int index]

        public InstructionType this[string InstructionTypeID]
        {
            // A missing ID reaches the integer indexer as -1.
            get { return this[GetIndex(InstructionTypeID)]; }
            set { this[GetIndex(InstructionTypeID)] = value; }
        }   // this[string InstructionTypeID]

        #endregion

        #region base list implementations

        public int Add(InstructionType value)
        {
            return List.Add(value);
        }   // Add()

        public void Remove(InstructionType value)
        {
            List.Remove(value);
        }   // Remove()

        public void Insert(int index, InstructionType value)
        {
            List.Insert(index, value);
        }   // Insert()

        public bool Contains(InstructionType value)
        {
            return List.Contains(value);
        }   // Contains()

        public bool Contains(string InstructionTypeID)
        {
            // The order of the two tests matters: the string indexer is only evaluated once
            // IndexOf has found the ID.
            return (IndexOf(InstructionTypeID) >= 0) && (this[InstructionTypeID] != null);
        }   // Contains()

        public int IndexOf(InstructionType value)
        {
            return List.IndexOf(value);
        }   // IndexOf()

        public int IndexOf(string InstructionTypeID)
        {
            return GetIndex(InstructionTypeID);
        }   // IndexOf()

        public void CopyTo(InstructionType[] array, int index)
        {
            List.CopyTo(array, index);
        }   // CopyTo()

        #endregion
    }
}
