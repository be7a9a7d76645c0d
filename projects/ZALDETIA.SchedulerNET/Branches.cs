/*
 * Wraps rows of a branch table as read-only objects that read their fields by column position.
 * Branches creates a TempDataAccess from the data access object it is given. For an item id, it
 * turns each row that object returns into a POBranch, in row order. Each POBranch keeps its
 * DataRow and reads a field only when its property is called.
 */
using System;
using ZALDETIA.SchedulerNET;
using System.Collections.Generic;
using System.Data;

namespace ZALDETIA.SchedulerNET
{
    public class POBranch
    {
        private BaseDataAccess m_oDA;
        private DataRow m_dr;

        public POBranch(BaseDataAccess oDA, DataRow dr)
        {
            m_oDA = oDA;
            m_dr = dr;
        }

        /// <summary>
        /// Turns DBNull into an empty string, so optional columns read as "" rather than as the
        /// DBNull text; any other value goes through ToString.
        /// </summary>
        private string s(object o)
        {
            if (o == DBNull.Value)
                return string.Empty;
            return o.ToString();
        }

        public string BranchID
        {
            // Convert.ToString also gives an empty string for DBNull, so the id column behaves
            // like the others without going through s.
            get { return Convert.ToString(m_dr.ItemArray[0]); }
        }

        public string Name
        {
            // Indexes 0 to 7 must match the column order of the table from GetBranches; if a
            // column is reordered, these properties return the wrong field without any error.
            get { return s(m_dr.ItemArray[1]); }
        }

        public string Address1
        {
            get { return s(m_dr.ItemArray[2]); }
        }

        public string Address2
        {
            get { return s(m_dr.ItemArray[3]); }
        }

        public string City
        {
            get { return s(m_dr.ItemArray[4]); }
        }

        public string State
        {
            get { return s(m_dr.ItemArray[5]); }
        }

        public string Zip
        {
            get { return s(m_dr.ItemArray[6]); }
        }

        public string ParentBranchID
        {
            get { return s(m_dr.ItemArray[7]); }

        }
    }

    public class Branches
    {
        private BaseDataAccess m_oDA;
        private TempDataAccess m_tda;

        public Branches(BaseDataAccess oDA)
        {
            m_oDA = oDA;
            m_tda = new TempDataAccess(m_oDA);
        }

        public List<POBranch> GetBranches(string ItemID)
        {
            DataTable dt = m_tda.GetBranches(ItemID);
            List<POBranch> vendorl = new List<POBranch>();
            // An empty table gives an empty list, never null.
            for (int i = 0; i <= dt.Rows.Count - 1; i++)
            {
                // Each wrapper holds a reference to its row, not a copy, so later changes to the
                // row show through the properties.
                POBranch poBranch = new POBranch(m_oDA, dt.Rows[i]);
                vendorl.Add(poBranch);
            }
            return vendorl;
        }
    }
}
