using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;

namespace TormeVex.Brands
{
    /// <summary>
    /// Class to return a list of HotFixDatabases
    /// </summary>
    public class HotFixDatabases : List<HotFixDatabase>
    {
        /// <summary>
        /// Populates the list given a connection string.
        /// </summary>
        /// <param name="CPConnectionString">The Connection String for a database to get the list from</param>
        public void Populate(string CPConnectionString)
        {
            SqlConnection oConn = null;
            SqlDataReader odr = null;
            string sQuery = string.Empty;

            //Clear list
            this.Clear();

            // Columns are read by name below: ID, DatabaseName, BrandID and PKVersion.
            sQuery = "SELECT * FROM HotFixDatabases";
            
            try
            {
                oConn = new SqlConnection(CPConnectionString);
                oConn.Open();
                SqlCommand oCmd = new SqlCommand(sQuery, oConn);
                odr = oCmd.ExecuteReader();

                while (odr.Read())
                {
                    HotFixDatabase hfDB = new HotFixDatabase();
                    // ID and DatabaseName are cast directly, so a NULL or wrong-typed value
                    // throws. The catch then clears the rows added so far and rethrows.
                    hfDB.ID = (int)odr["ID"];
                    hfDB.DatabaseName = (string)odr["DatabaseName"];

                    // BrandID and PKVersion may be NULL, and they keep the constructor default of
                    // 0 in that case.
                    if (System.DBNull.Value != odr["BrandID"])
                    {
                        hfDB.BrandID = (int)odr["BrandID"];
                    }
                    if (System.DBNull.Value != odr["PKVersion"])
                    {
                        hfDB.PKVersion = (int)odr["PKVersion"];
                    }

                    this.Add(hfDB);
                }
            }
            catch
            {
                this.Clear();
                throw;
            }
            finally 
            {
                // The reader is closed before the connection, and this runs on both the success
                // and failure paths.
                if (odr != null && !odr.IsClosed)
                {
                    odr.Close();
                }

                if (oConn != null)
                {
                    oConn.Close();
                }
            }
        }

        /// <summary>
        /// Get's a HotFixDatabase object by specifying BrandID.
        /// </summary>
        /// <param name="BrandID"></param>
        /// <returns>If BrandID is found, it returns the HotFixDatabase. If nothing found, returns null.</returns>
        public HotFixDatabase GetByBrandID(int BrandID)
        {
            // The first match wins if several rows share a BrandID. Searching for BrandID 0 also
            // matches rows whose BrandID was NULL.
            foreach (HotFixDatabase hfDB in this)
            {
                if (hfDB.BrandID.Equals(BrandID))
                {
                    return hfDB;
                }
            }

            return null;
        }

        /// <summary>
        /// Determines if the List contains a certain BrandID
        /// </summary>
        /// <param name="BrandID"></param>
        /// <returns></returns>
        public bool ContainsBrandID(int BrandID)
        {
            foreach (HotFixDatabase hfDB in this)
            {
                if (hfDB.BrandID.Equals(BrandID))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Gets the HotFixDatabase string name based on a BrandID
        /// </summary>
        /// <param name="BrandID"></param>
        /// <returns>Returns the hotfix names. If nothing found, returns empty string.</returns>
        public string GetHotFixDatabaseByBrandID(int BrandID)
        {
            // A missing brand gives string.Empty rather than null, so callers can concatenate the
            // result without a null check.
            HotFixDatabase hfDB = GetByBrandID(BrandID);
            if (hfDB == null)
            {
                return string.Empty;
            }
            return hfDB.DatabaseName;
        }
    }

    /// <summary>
    /// Represents a single Hot Fix Database
    /// </summary>
    public class HotFixDatabase
    {
        private int m_iID;
        private string m_sDBName;
        private int m_iBrandID;
        private int m_iPKVersion;

        public int ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }

        public string DatabaseName
        {
            get { return m_sDBName; }
            set { m_sDBName = value; }
        }

        public int BrandID
        {
            get { return m_iBrandID; }
            set { m_iBrandID = value; }
        }

        public int PKVersion
        {
            get { return m_iPKVersion; }
            set { m_iPKVersion = value; }
        }

        /// <summary>
        /// Constructs a default HotFixDatabase
        /// </summary>
        public HotFixDatabase()
        {
            // Zero and empty values stand for "not set" throughout. Populate leaves them in place
            // for NULL columns.
            this.m_iBrandID = 0;
            this.m_iID = 0;
            this.m_iPKVersion = 0;
            this.m_sDBName = string.Empty;
        }
    }
}
