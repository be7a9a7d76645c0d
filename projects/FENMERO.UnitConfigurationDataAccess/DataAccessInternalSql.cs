/*
 * Static helpers that run stored procedures on a caller-supplied SqlConnection, recording a unit
 * configuration hash, refreshing its date and attaching history data. Each builds a
 * StoredProcedure SqlCommand, adds parameters and calls ExecuteNonQuery, so the caller must pass
 * an open connection and keeps ownership of it.
 */
using System.Data;
using System.Data.SqlClient;

namespace FENMERO.UnitConfigurationDataAccess
{
    internal class DataAccessInternalSql
    {
        /// <summary>
        /// 1800 seconds, that is 30 minutes; only the history update uses it, while the other
        /// helpers take their timeout from the caller.
        /// </summary>
        private const int DefaultTimeout = 1800;

        internal static void AddAttributeHistoryXmlToUnitConfigHash(string hashCode, int checkDigit, byte[] data, SqlConnection conn)
        {
            // Null data sends no command at all.
            if (data != null)
            {
                using (SqlCommand cmd = new SqlCommand("UpdateAttributeHistoryXMLHash",
                    conn)
                { CommandTimeout = DefaultTimeout, CommandType = CommandType.StoredProcedure })
                {

                // Add Parameters
                cmd.Parameters.AddWithValue("@HashCode", hashCode);
                cmd.Parameters.AddWithValue("@checksum", checkDigit);
                cmd.Parameters.AddWithValue("@UnitConfigurationHistory", data);

                // Execute Query
                cmd.ExecuteNonQuery();
                }
            }
        }

        internal static void UpdateUnitConfigHashDate(string hashCode, int checkDigit, SqlConnection pplusConn, int commandTimeOut)
        {
            using (SqlCommand cmd = new SqlCommand("UpdateUnitConfigHashDate", pplusConn))
            {
                // Set the Properties of the Stored procedure
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.CommandTimeout = commandTimeOut;

                // Add Parameters
                cmd.Parameters.AddWithValue("@CheckSum", checkDigit);

                // The hash is sent as fixed-length Char, whereas the history update passes it
                // through AddWithValue and lets the type be inferred from the string.
                cmd.Parameters.Add(new SqlParameter("@HashCode", hashCode)
                {
                    SqlDbType = SqlDbType.Char
                });

                // Execute Query
                cmd.ExecuteNonQuery();
            }
        }

        internal static void AddUnitConfigHash(string hashCode, int checkDigit, byte[] unitConfiguration,
            byte[] historyData, SqlConnection pplusConn, int commandTimeOut, string oldHashCode, int oldCheckSum)
        {
            using (SqlCommand cmd = new SqlCommand("InsertUnitConfigurationHash", pplusConn)
            { CommandTimeout = commandTimeOut, CommandType = CommandType.StoredProcedure })
            {

            // Add Parameters
            cmd.Parameters.Add(new SqlParameter("@HashCode", hashCode)
            {
                SqlDbType = SqlDbType.Char
            });
            cmd.Parameters.AddWithValue("@checksum", checkDigit);
            cmd.Parameters.Add("@UnitConfiguration", SqlDbType.VarBinary);
            // A null Value would leave the parameter unsent, so DBNull is used to pass SQL NULL
            // explicitly.
            cmd.Parameters["@UnitConfiguration"].Value = unitConfiguration == null ? System.DBNull.Value : (object)unitConfiguration;
            cmd.Parameters.Add("@UnitConfigurationHistory", SqlDbType.VarBinary);
            cmd.Parameters["@UnitConfigurationHistory"].Value = historyData == null ? System.DBNull.Value : (object)historyData;
            // A missing old hash becomes an empty string rather than NULL, unlike the binary
            // parameters above.
            cmd.Parameters.Add(new SqlParameter("@OldHashCode", oldHashCode ?? string.Empty)
                {
                    SqlDbType = SqlDbType.Char
                });
            cmd.Parameters.AddWithValue("@OldCheckSum", oldCheckSum);
            cmd.ExecuteNonQuery();
            }
        }
    }
}
