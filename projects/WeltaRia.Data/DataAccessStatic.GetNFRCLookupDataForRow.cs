/*
 * Builds and runs SQL against NFRC ratings tables and the database catalog over either SQL Server
 * or SQLite connections. GetNFRCLookupDataForRow turns a column-to-field mapping into one SELECT
 * with LEFT JOINs into per-field lookup tables, filters it by six key values from the given row
 * and reads the first match into a field-to-string dictionary. DoesTableExist, TableHasData and
 * GetTableColumns probe the schema, each choosing its SQL text by testing the concrete connection
 * type. Every method uses the connection exactly as passed in and never opens or closes it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.Linq;
using TormeVex;
using System.Data.SQLite;
using WeltaRia;

namespace WeltaRia.Data
{
    /// <summary>
    /// Static helper methods for the DataAccess classes
    /// </summary>
    static partial class DataAccessStatic
    {

        /// <summary>
        /// Helper method to retrieve NFRCData
        /// </summary>
        /// <param name="connection">Database connection to use</param>
        /// <param name="perfRowData">The row to look up</param>
        /// <param name="tableMappings">The column mappings of the ratings table</param>
        /// <returns>The NFRC lookup data for the row</returns>
        internal static Dictionary<NFRCFields, string> GetNFRCLookupDataForRow(IDbConnection connection, TormeVex.NFRCAnswerValues perfRowData, NFRCRatingsDynamicTableColumnMappings tableMappings)
        {
            // Returned as is, so callers get an empty dictionary when no table type applies or no
            // row matches.
            Dictionary<NFRCFields, string> values = new Dictionary<NFRCFields, string>();

            string tableName = string.Empty;
            // Only the Release and Staging table types yield a table name; a null mapping object
            // or any other type leaves it empty and the method returns without touching the
            // database.
            if (tableMappings != null)
            {
                if (tableMappings.NFRCRatingsTableType == NFRCRatingsTableTypes.NFRCRatingsRelease)
                {
                    tableName = "NFRCRatingsRelease";
                }
                else if (tableMappings.NFRCRatingsTableType == NFRCRatingsTableTypes.NFRCRatingsStaging)
                {
                    tableName = "NFRCRatingsStaging";
                }
            }

            if (tableName != string.Empty)
            {
                // These three collections are filled together for each mapping entry and must stay
                // in step: each selected column alias has one propMapping entry that reads it
                // back.
                List<string> columns = new List<string>();
                StringBuilder joinsText = new StringBuilder();

                // Maps each field to the result alias it is read from, always the mapping key plus
                // "Val". Dictionary.Add throws ArgumentException if two mapping entries carry the
                // same field value.
                Dictionary<NFRCFields, string> propMapping = new Dictionary<NFRCFields, string>();
                // Each key is used verbatim as a column of the ratings table (referenced as
                // data.{key}) and as a prefix for aliases, so it must be a plain SQL identifier.
                foreach (KeyValuePair<string, NFRCFields> mapping in tableMappings.NameToTypeMapping)
                {
                    switch (mapping.Value)
                    {
                        // Gap fill columns store an ID into a shared lookup table. For a key "K"
                        // this emits "LEFT JOIN NFRCRatingsUniqueGapFill KTbl ON KTbl.ID = data.K"
                        // and selects "KTbl.GapFill AS KVal"; the per-key table alias lets the
                        // same lookup table be joined several times.
                        case NFRCFields.GapFill1:
                        case NFRCFields.GapFill2:
                        case NFRCFields.GapFill3:
                        case NFRCFields.GapFill4:
                        case NFRCFields.GapFill5:
                        case NFRCFields.GapFill6:
                        case NFRCFields.GapFill7:
                            // A LEFT JOIN keeps the ratings row even when the ID is null or has no
                            // lookup row; that field then reads back as DBNull and ends up as an
                            // empty string.
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueGapFill {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.GapFill AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        // Same pattern as the gap fill case, but against the percentage lookup
                        // table and its GapFillPct column.
                        case NFRCFields.GapFillPct1:
                        case NFRCFields.GapFillPct2:
                        case NFRCFields.GapFillPct3:
                        case NFRCFields.GapFillPct4:
                        case NFRCFields.GapFillPct5:
                        case NFRCFields.GapFillPct6:
                        case NFRCFields.GapFillPct7:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueGapFillPct {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.GapFillPct AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        // Both the lookup table name and its value column come from the enum
                        // member's name, so SummerWindSpeed joins NFRCRatingsUniqueSummerWindSpeed
                        // and selects its SummerWindSpeed column; renaming one of these enum
                        // members changes the generated SQL.
                        case NFRCFields.ExtraSummer:
                        case NFRCFields.ExtraWinter:
                        case NFRCFields.ExtraNA:
                        case NFRCFields.SummerAirLeakageFractionThreshold:
                        case NFRCFields.WinterAirLeakageFractionThreshold:
                        case NFRCFields.SummerAirLeakageMethodThreshold:
                        case NFRCFields.WinterAirLeakageMethodThreshold:
                        case NFRCFields.SummerWindSpeed:
                        case NFRCFields.SummerOutdoorTemp:
                        case NFRCFields.SightLineWindSpeed:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUnique{1} {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key, mapping.Value.ToString()));
                            columns.Add(string.Format("{0}Tbl.{1} AS {0}Val", mapping.Key, mapping.Value.ToString()));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        // Each extra code has its own lookup table and value column, written out
                        // literally, in the same shape as the enum-named case above.
                        case NFRCFields.ExtraCode1:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode1 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode1 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode2:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode2 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode2 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode3:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode3 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode3 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode4:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode4 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode4 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode5:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode5 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode5 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode6:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode6 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode6 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode7:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode7 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode7 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode8:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode8 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode8 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode9:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode9 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode9 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode10:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode10 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode10 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode11:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode11 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode11 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode12:
                            joinsText.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode12 {0}Tbl ON {0}Tbl.ID = data.{0}", mapping.Key));
                            columns.Add(string.Format("{0}Tbl.ExtraCode12 AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                        // These fields are neither selected nor added to propMapping, so they
                        // never appear as keys in the returned dictionary.
                        case NFRCFields.ID:
                        case NFRCFields.Unknown:
                        case NFRCFields.SummerDateEffective:
                        case NFRCFields.SummerDateExpired:
                        case NFRCFields.SummerEffectiveUIValue:
                        case NFRCFields.SummerIsFilled:
                        case NFRCFields.WinterDateEffective:
                        case NFRCFields.WinterDateExpired:
                        case NFRCFields.WinterEffectiveUIValue:
                        case NFRCFields.WinterIsFilled:
                        case NFRCFields.SightLineDateEffective:

                            break;
                        // Any other field is read straight from the ratings table column of the
                        // same name, e.g. key "X" selects "X AS XVal".
                        default:
                            columns.Add(string.Format("{0} AS {0}Val", mapping.Key));
                            propMapping.Add(mapping.Value, mapping.Key + "Val");
                            break;
                    }
                }

                // The alias "data" is what every join condition above refers to, so it must not
                // change on its own.
                string fromText = string.Format("FROM {0} data", tableName);
                // Restricts the query to one product and group; each placeholder is bound below
                // from the row being looked up.
                string whereText = @"WHERE CPDManufacturerIdentifierID = @ManfId AND
                                       CPDIACodeID = @IACode AND
                                       CPDProductLineNumber = @ProdLineNumber AND
                                       CPDProductNumber = @ProdNumber AND
                                       CPDProductIndex = @ProdIndex AND
                                       GRPID = @GroupId";

                // Clauses are appended in SELECT, FROM, JOIN, WHERE order; the joins have to
                // follow the FROM clause that defines the "data" alias.
                StringBuilder sql = new StringBuilder("SELECT ");
                sql.AppendLine(string.Join(", ", columns.ToArray()));
                sql.AppendLine(fromText);
                sql.AppendLine(joinsText.ToString());
                sql.AppendLine(whereText);

                // The parameter names below must match the placeholders in the WHERE text exactly.
                using (IDbCommand command = connection.CreateCommand())
                {
                    command.CommandText = sql.ToString();
                    IDbDataParameter param;

                    param = command.CreateParameter();
                    param.ParameterName = "@ManfId";
                    // Values are assigned without a DbType, so the provider infers the parameter
                    // type from each property's runtime value.
                    param.Value = perfRowData.CPDManufacturerID;
                    command.Parameters.Add(param);

                    param = command.CreateParameter();
                    param.ParameterName = "@IACode";
                    param.Value = perfRowData.CPDIACodeID;
                    command.Parameters.Add(param);

                    param = command.CreateParameter();
                    param.ParameterName = "@ProdLineNumber";
                    param.Value = perfRowData.CPDProductLineNumber;
                    command.Parameters.Add(param);

                    param = command.CreateParameter();
                    param.ParameterName = "@ProdNumber";
                    param.Value = perfRowData.CPDProductNumber;
                    command.Parameters.Add(param);

                    param = command.CreateParameter();
                    param.ParameterName = "@ProdIndex";
                    param.Value = perfRowData.CPDProductIndex;
                    command.Parameters.Add(param);

                    param = command.CreateParameter();
                    param.ParameterName = "@GroupId";
                    param.Value = perfRowData.GRPID;
                    command.Parameters.Add(param);

                    using (IDataReader reader = command.ExecuteReader())
                    {
                        // Only the first matching row is read; any further rows that match the
                        // same keys are ignored, and no match leaves the dictionary empty.
                        if (reader.Read())
                        {
                            // Iterating propMapping rather than the reader guarantees one entry
                            // per selected field, in the order the mappings were added.
                            foreach (KeyValuePair<NFRCFields, string> kvp in propMapping)
                            {
                                string columnName = kvp.Value;

                                // A database null becomes an empty string, so an entry being
                                // present does not mean the field had a value.
                                if (reader[columnName] != System.DBNull.Value)
                                {
                                    string colValue = reader[columnName].ToString();
                                    double dec;
                                    // Aliases ending in "DECVal" (mapping keys ending in "DEC",
                                    // any case) hold values scaled by 100000000; for example a
                                    // stored 150000000 parses to 150000000.0 and is returned as
                                    // "1.5". Parsing and ToString both use the current culture,
                                    // and a value that fails to parse is kept as its raw text.
                                    if (columnName.EndsWith("DECVal", System.StringComparison.OrdinalIgnoreCase) &&
                                        double.TryParse(colValue, out dec))
                                    {
                                        values.Add(kvp.Key, (dec / 100000000).ToString());
                                    }
                                    else
                                    {
                                        values.Add(kvp.Key, colValue);
                                    }
                                }
                                else
                                {
                                    values.Add(kvp.Key, string.Empty);
                                }
                            }
                        }
                    }
                }
            }

            return values;

        }

        /// <summary>
        /// Checks to see if the database has a table with the corresponding name
        /// </summary>
        /// <param name="connection">The connection to verify</param>
        /// <param name="SchemaName">Name of the schema to check</param>
        /// <param name="TableName">Name of the table to check</param>
        /// <returns>True if the table exists</returns>
        internal static bool DoesTableExist(IDbConnection connection, string SchemaName, string TableName)
        {
            // Picks catalog query text per provider; the SQL Server form also filters on schema
            // while the SQLite form has no schema concept.
            string commandText = string.Empty;
            bool hasSchema = false;
            // Concrete type checks, so a wrapped or other provider connection falls through to the
            // exception below.
            if (connection is SqlConnection)
            {
                // SQLServer
                commandText = "SELECT 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA = @SchemaName AND TABLE_NAME = @TableName";
                hasSchema = true;
            }
            else if (connection is SQLiteConnection)
            {
                // SQLLite
                commandText = "SELECT 1 FROM sqlite_master WHERE type = 'table' AND name = @TableName";
            }
            else
            {
                throw new Exception("Invalid database type");
            }

            using (IDbCommand command = connection.CreateCommand())
            {
                command.CommandText = commandText;

                // The table name parameter is needed by both queries; the schema parameter is
                // added only when the SQL Server text references it.
                IDbDataParameter param = command.CreateParameter();
                param.ParameterName = "@TableName";
                param.DbType = DbType.String;
                param.Value = TableName;
                command.Parameters.Add(param);

                if (hasSchema)
                {
                    param = command.CreateParameter();
                    param.ParameterName = "@SchemaName";
                    param.DbType = DbType.String;
                    param.Value = SchemaName;
                    command.Parameters.Add(param);
                }

                // ExecuteScalar returns the first column of the first row, or null when no row
                // matched, so a missing table yields false rather than an error.
                object returnVal = command.ExecuteScalar();
                return returnVal != null && returnVal != DBNull.Value && Convert.ToInt32(returnVal) == 1;
            }
        }

        /// <summary>
        /// Checks to see if a table contains any data
        /// </summary>
        /// <param name="connection">The connection to check</param>
        /// <param name="SchemaName">The schema name for the table to check (unused if the connection is SQLLite)</param>
        /// <param name="TableName">The table name to check</param>
        /// <returns>true if the table has data</returns>
        internal static bool TableHasData(IDbConnection connection, string SchemaName, string TableName)
        {
            using (IDbCommand command = connection.CreateCommand())
            {
                // Identifiers cannot be bound as parameters, so the names are wrapped in square
                // brackets with any "]" doubled, keeping a name such as "a]b" inside its brackets;
                // a null name becomes an empty identifier.
                string safeTableName = (TableName ?? string.Empty).Replace("]", "]]");
                string commandText;
                // Unlike the other two probes, this one has no third branch: every non-SQLite
                // connection gets the SQL Server form.
                if (connection is SQLiteConnection)
                {
                    // SQLite accepts bracket-quoted names and uses LIMIT, so at most one row is
                    // fetched from a table of any size.
                    commandText = "SELECT 1 FROM [" + safeTableName + "] LIMIT 1";
                }
                else
                {
                    // SQL Server uses TOP 1 and a two-part [schema].[table] name; a null schema
                    // becomes an empty bracketed name.
                    commandText = "SELECT TOP 1 1 FROM [" + (SchemaName ?? string.Empty).Replace("]", "]]") + "].[" + safeTableName + "]";
                }

                command.CommandText = commandText;
                // If the table does not exist, the provider raises an error here instead of
                // returning, so this only answers whether an existing table is empty.
                object returnVal = command.ExecuteScalar();
                return returnVal != null && returnVal != DBNull.Value && Convert.ToInt32(returnVal) == 1;
            }
        }

        /// <summary>
        /// Gets the columns for a given table
        /// </summary>
        /// <param name="connection">The connection to verify</param>
        /// <param name="SchemaName">The schema name to query</param>
        /// <param name="TableName">The table name to query</param>
        /// <returns>The column names for the table</returns>
        internal static IEnumerable<string> GetTableColumns(IDbConnection connection, string SchemaName, string TableName)
        {
            // Because the method uses yield return, none of this body runs, including the provider
            // check and its exception, until the caller starts enumerating; the command and reader
            // stay open until enumeration finishes or the enumerator is disposed.
            bool IsSQLServer = false;
            bool IsSQLite = false;
            string commandText = string.Empty;

            if (connection is SqlConnection)
            {
                // SQLServer
                commandText = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA = @SchemaName AND TABLE_NAME = @TableName";
                IsSQLServer = true;
            }
            else if (connection is SQLiteConnection)
            {
                // SQLLite
                commandText = "pragma table_info('" + (TableName ?? string.Empty).Replace("'", "''") + "')";
                IsSQLite = true;
            }
            else
            {
                throw new Exception("Invalid database type");
            }

            using (IDbCommand oCommand = connection.CreateCommand())
            {
                oCommand.CommandText = commandText;

                if (IsSQLServer)
                {
                    IDbDataParameter param = oCommand.CreateParameter();
                    param.ParameterName = "@TableName";
                    param.DbType = DbType.String;
                    param.Value = TableName;
                    oCommand.Parameters.Add(param);
                
                    param = oCommand.CreateParameter();
                    param.ParameterName = "@SchemaName";
                    param.DbType = DbType.String;
                    param.Value = SchemaName;
                    oCommand.Parameters.Add(param);
                }

                using (IDataReader oReader = oCommand.ExecuteReader())
                {
                    // A missing table gives no rows on either provider, so the sequence is simply
                    // empty rather than an error.
                    while (oReader.Read())
                    {
                        object returnVal = null;
                        if (IsSQLServer)
                        {
                            returnVal = oReader[0];
                        }
                        else if (IsSQLite)
                        {
                            returnVal = oReader["name"];
                        }
                        yield return returnVal.ToString();
                    }
                }
            }
        }

    }
}
