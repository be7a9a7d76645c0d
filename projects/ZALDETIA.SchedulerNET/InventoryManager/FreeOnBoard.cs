/*
 * A serializable ID-and-name pair whose Clone returns a new FreeOnBoard with both values copied; a
 * new instance starts with ID 0 and an empty name.
 */
using System;
using System.Data.SqlClient;

namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Summary description for FreeOnBoard.
    /// </summary>
    [Serializable]
    public class FreeOnBoard : ICloneable
    {
        private int m_FOBID;
        private string m_Name;


        public FreeOnBoard()
        {
            m_FOBID = 0;
            m_Name = "";
        }

        #region ICloneable Members

        /// <summary>
        /// Returns object to satisfy ICloneable, so callers cast the result back.
        /// </summary>
        public object Clone()
        {
            FreeOnBoard oClone = new FreeOnBoard();
            oClone.FOBID = this.FOBID;
            oClone.Name = this.Name;

            return oClone;
        }

        #endregion

        public int FOBID
        {
            get { return m_FOBID; }
            set { m_FOBID = value; }
        }

        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; }
        }
    }
}
