using System;

namespace TormeVex
{
    /// <summary>SQL text and connection string helpers.</summary>
    public static class SQLHelper
    {
        /// <summary>
        /// The value of a field of a connection string ("database" in "Server=a;Database=b" gives
        /// "b"), matched without regard to case; an empty string when the field is absent.
        /// </summary>
        public static string GetConnectionStringField(string ConnectionString, string FieldName)
        {
            foreach (string part in ConnectionString.Split(';'))
            {
                int equals = part.IndexOf('=');
                if (equals > 0 && string.Equals(part.Substring(0, equals).Trim(), FieldName, StringComparison.OrdinalIgnoreCase))
                {
                    return part.Substring(equals + 1).Trim();
                }
            }
            return string.Empty;
        }

        /// <summary>A SQL Server expression that is 1 when the column exists in the table, else 0.</summary>
        public static string GetDoesColumnExistAsBitQueryText(string Schema, string Table, string Column)
        {
            return "CASE WHEN COL_LENGTH('" + Schema + "." + Table + "', '" + Column + "') IS NULL THEN 0 ELSE 1 END";
        }
    }
}
