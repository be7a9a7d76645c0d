namespace TormeVex
{
    public static partial class SQLHelper
    {
        /// <summary>
        /// A query that checks at run time whether a column exists: with the column it runs
        /// mainQuery + ifExistsClause + endClause, without it mainQuery + endClause (the product
        /// groups read their Deleted flag only where the table has one).
        /// </summary>
        public static string BuildDynamicSQLQuery(string mainQuery, string ifExistsClause, string endClause,
            string schemaName, string tableName, string columnName)
        {
            return "IF EXISTS (SELECT * FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA = '" + schemaName.Replace("'", "''")
                + "' AND TABLE_NAME = '" + tableName.Replace("'", "''") + "' AND COLUMN_NAME = '" + columnName.Replace("'", "''") + "')\n"
                + mainQuery + ifExistsClause + endClause + "\nELSE\n" + mainQuery + endClause;
        }
    }
}
