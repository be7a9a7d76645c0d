/*
 * Reads a part's on-hand stock from an inventory SQL Server database through a stored procedure,
 * summing the Units column of every returned row into the part. The connection string is fixed at
 * construction, and each lookup opens and closes its own connection.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using ZALDETIA.PartsConfigurator;

namespace ZALDETIA.PartsConfigurator.Data
{
    public class ApplicationRemoteDataAccess
    {
        /// <summary>
        /// A null or empty string makes every lookup return false without touching the database.
        /// </summary>
        private string m_sInventoryConnectionString;


        #region Constructors / Destructors

        public ApplicationRemoteDataAccess(string sInventoryConnString)
        {
            m_sInventoryConnectionString = sInventoryConnString;
        }

        #endregion


        #region Public Functions 

        /// <summary>
        /// Gets the On-Hand Quantity from the Inventory database
        /// for the passed-in Part and assigns that value 
        /// to Part.OnHandQuantity.
        /// </summary>
        /// <param name="oPart"></param>
        /// <returns>Returns false if the query fails.  Otherwise returns true.</returns>
        public bool GetOnHandQuantity(Part oPart)
        {
            bool bRetVal = false;

            if (oPart == null || String.IsNullOrEmpty(m_sInventoryConnectionString))
                return bRetVal;

            SqlConnection oSqlConnection = new SqlConnection(m_sInventoryConnectionString);

            try
            {
                oSqlConnection.Open();

                SqlCommand oSqlCommand = new SqlCommand("GetOnHandQuantityForPart", oSqlConnection);
                oSqlCommand.CommandType = CommandType.StoredProcedure;
                oSqlCommand.Parameters.AddWithValue("@PartNumber", oPart.PartNumber);
                SqlDataReader oSqlDataReader = oSqlCommand.ExecuteReader();

                // Reset before the loop, so a part with no rows ends at zero. For example, rows of
                // 5, NULL and 3 give 8.
                oPart.OnHandQuantity = 0;
                while (oSqlDataReader.Read())
                {
                    if (oSqlDataReader["Units"] != DBNull.Value)
                    {
                        oPart.OnHandQuantity += Convert.ToInt32(oSqlDataReader["Units"]);
                    }
                }

                oSqlDataReader.Close();

                // Reached only if no step threw. The empty catch swallows exceptions, so callers
                // see failure only as false.
                bRetVal = true;
            }
            catch
            {
            }
            finally
            {
                // Runs on success and failure alike.
                if (oSqlConnection != null && oSqlConnection.State == ConnectionState.Open)
                { oSqlConnection.Close(); }
            }

            return bRetVal;
        }

        #endregion
    }
}
