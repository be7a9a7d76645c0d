namespace TormeVex
{
    public static partial class SQLHelper
    {
        /// <summary>
        /// A SQL Server expression that is the bit 1 when the table exists, else 0 (ZALDETIA.CreateLocalDatabase's Create Local
        /// selects it before it reads the CustomSchema table).
        /// </summary>
        public static string GetDoesTableExistAsBitQueryText(string schemaName, string tableName)
        {
            return "CAST(CASE WHEN EXISTS (SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA = '" + schemaName.Replace("'", "''")
                + "' AND TABLE_NAME = '" + tableName.Replace("'", "''") + "') THEN 1 ELSE 0 END AS bit)";
        }
    }
}
