/*
 * Looks up a part number in the ItemMaster table of a SQL Server database and reports whether any
 * row matches. It also stores an AMullWindowGroup, which the lookup does not use. Each
 * CheckForPartNum call opens a fresh connection and runs a parameterized query.
 */
using System;
using System.Data.SqlClient;

namespace WeltaRia
{
    public class BomConverter : ABomConverter
    {
        private const string ConnectionString = "server=db.example;uid=sa;pwd=<password>;database=SeldaVex";
        private AMullWindowGroup oMWG;
        /// <summary>
        /// Replaced on every lookup, so it holds only the latest, already-closed connection.
        /// </summary>
        private SqlConnection pplusConn;

        public BomConverter()
        {
        }

        public override AMullWindowGroup MulledGroup
        {
            get
            {
                return oMWG;
            }

            set
            {
                oMWG = value;
            }
        }

        public override bool CheckForPartNum(string PartNumber)
        {
            bool retVal = false;
            SqlDataReader pSqlDataReader = null;
            pplusConn = new SqlConnection(ConnectionString);
            try
            {
                pplusConn.Open();
                string selectText = "Select * from ItemMaster where PartNumber = @PartNumber";
                SqlCommand pSqlCommand = new SqlCommand(selectText, pplusConn);
                // A null part number is sent as DBNull, which under SQL's default null comparison
                // matches no row.
                pSqlCommand.Parameters.AddWithValue("@PartNumber", (object)PartNumber ?? DBNull.Value);
                pSqlDataReader = pSqlCommand.ExecuteReader();
                // Only the first row is read, so one match or many duplicates both give true.
                if (pSqlDataReader.Read())
                {
                    retVal = true;
                }
            }
            finally
            {
                // The reader is closed before its connection, and both close even if Open or
                // ExecuteReader throws.
                if (pSqlDataReader != null)
                {
                    pSqlDataReader.Close();
                }
                pplusConn.Close();
            }
            return retVal;
        }
    }
}
