/*
 * Holds one assembly type as an ID, a display name and an integer index. Each constructor chains
 * to the shorter one and adds one more value, and ToString returns the name so the object shows by
 * name wherever it is displayed as text.
 */
namespace ZALDETIA.BOMGenerator.Logic.Other
{
    public class AssemblyType
    {
        private string sID;
        private string sName;
        /// <summary>
        /// Left at 0 unless the three-argument constructor or the property sets it.
        /// </summary>
        private int iEnumIndex;

        #region public methods

        public AssemblyType() { }

        public AssemblyType(string sNewID)
            : this()
        {
            sID = sNewID;
        }

        public AssemblyType(string sNewID, string sNewName)
            : this(sNewID)
        {
            sName = sNewName;
        }

        public AssemblyType(string sNewID, string sNewName, int iNewEnumIndex)
            : this(sNewID, sNewName)
        {
            iEnumIndex = iNewEnumIndex;
        }

        #endregion

        #region properties

        public string ID
        {
            get { return sID; }
            set { sID = value; }
        }

        public string Name
        {
            get { return sName; }
            set { sName = value; }
        }

        public int EnumIndex
        {
            get { return iEnumIndex; }
            set { iEnumIndex = value; }
        }

        #endregion

        public override string ToString()
        {
            return sName;
        }
    }
}
