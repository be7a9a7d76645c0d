using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace WeltaRia
{
    /// <summary>
    /// Whether a SQL Server database is internationalized, that is, keeps its text in Unicode
    /// (nvarchar, nchar, ntext) columns. The answer is asked once per connection string.
    /// </summary>
    public static class DetermineI18NStatus
    {
        /// <summary>The type text parameters of the database take: NVarChar when it keeps Unicode text, else VarChar.</summary>
        public static System.Data.SqlDbType GetVarCharType(string ConnectionString)
        {
            return I18NEnabled(ConnectionString) ? System.Data.SqlDbType.NVarChar : System.Data.SqlDbType.VarChar;
        }

        /// <summary>The prefix of a text literal in the database's SQL: "N" when it keeps Unicode text, else none.</summary>
        public static string GetStringLiteralPrefix(string ConnectionString)
        {
            return I18NEnabled(ConnectionString) ? "N" : string.Empty;
        }

        private static readonly Dictionary<string, bool> m_dicI18NEnabled = new Dictionary<string, bool>();

        public static bool I18NEnabled(string ConnectionString)
        {
            lock (m_dicI18NEnabled)
            {
                bool bEnabled;
                if (!m_dicI18NEnabled.TryGetValue(ConnectionString, out bEnabled))
                {
                    using (SqlConnection oConn = new SqlConnection(ConnectionString))
                    using (SqlCommand oCmd = new SqlCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE DATA_TYPE IN ('nvarchar', 'nchar', 'ntext')", oConn))
                    {
                        oConn.Open();
                        bEnabled = System.Convert.ToInt32(oCmd.ExecuteScalar()) > 0;
                    }
                    m_dicI18NEnabled[ConnectionString] = bEnabled;
                }
                return bEnabled;
            }
        }
    }
}
