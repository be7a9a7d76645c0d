/*
 * Holds one instruction type as an ID, a display name and an integer index, and shows as its name
 * through ToString.
 */
namespace ZALDETIA.BOMGenerator.Logic.Other
{
    public class InstructionType
    {
        private string sID;
        private string sName;
        /// <summary>
        /// No constructor takes this value, so it stays 0 until the EnumIndex property is set.
        /// </summary>
        private int iEnumIndex;

        #region public methods

        public InstructionType() { }

        public InstructionType(string sNewID)
            : this()
        {
            sID = sNewID;
        }

        public InstructionType(string sNewID, string sNewName) : this(sNewID)
        {
            sName = sNewName;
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
            // Null when the object was built without a name.
            return sName;
        }
    }
}
