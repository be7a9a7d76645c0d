/*
 * Reads data and schema information through an IDbConnection that is either a SQL Server or a
 * SQLite connection. GetNFRCLookupDataForRow builds one SELECT against a release or staging
 * ratings table. It adds a LEFT JOIN to a lookup table for each mapped ID column and filters on
 * six product and group identifiers. It then returns the first matching row's values keyed by
 * field. DoesTableExist, TableHasData and GetTableColumns each choose their SQL from the
 * connection's concrete type and run it on the connection the caller supplies. GetTableColumns is
 * an iterator, so its query runs only when the result is enumerated.
 */
using TormeVex;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SQLite;
using System.Linq;
using System.Text;

namespace WeltaRia.Data
{
    internal partial class DataAccessStatic
    {
        /// <summary>
        /// Returns an empty dictionary when tableMappings is null, when its table type is neither
        /// release nor staging, or when no row matches; otherwise it holds one entry per selected
        /// field, in the order the mappings were enumerated.
        /// </summary>
        internal static Dictionary<NFRCFields, string> GetNFRCLookupDataForRow(IDbConnection connection, NFRCAnswerValues perfRowData, NFRCRatingsDynamicTableColumnMappings tableMappings)
        {
            var returnDictionary = new Dictionary<NFRCFields, string>();
            // An empty tableName is the signal to skip the query entirely, so it must stay empty
            // for any table type other than the two recognised ones.
            var tableName = string.Empty;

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
                // selectColumns, joinStrings and outputToNFRCFieldMapping are filled together per
                // mapping so that every selected alias has a join (where needed) and a result
                // entry that reads it back.
                var selectColumns = new List<string>();
                var joinStrings = new StringBuilder();
                // Maps each field to its alias in the result set; Add throws ArgumentException if
                // two column names in NameToTypeMapping map to the same field.
                var outputToNFRCFieldMapping = new Dictionary<NFRCFields, string>();
                foreach (var colMapping in tableMappings.NameToTypeMapping)
                {
                    switch (colMapping.Value)
                    {
                        // For a column key such as Col1 this emits "LEFT JOIN
                        // NFRCRatingsUniqueGapFill Col1Tbl ON Col1Tbl.ID = data.Col1" and selects
                        // "Col1Tbl.GapFill AS Col1Val", so the stored ID is replaced by the
                        // looked-up value.
                        case NFRCFields.GapFillUniqueIntRowID:
                        case NFRCFields.GapFillUniqueCommonFractionRowID:
                        case NFRCFields.GapFillUniqueDecimalRowID:
                        case NFRCFields.GapFillUniqueSixteenthsRowID:
                        case NFRCFields.GapFillUniqueStringRowID:
                        case NFRCFields.GapFillUniqueThirtySecondsRowID:
                        case NFRCFields.GapFillUniqueTwoDecimalRowID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueGapFill {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.GapFill AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        // Same pattern as the group above, but the lookup table is
                        // NFRCRatingsUniqueGapFillPct and the value column is GapFillPct.
                        case NFRCFields.GapFillPctOfUniqueCommonFractionRowID:
                        case NFRCFields.GapFillPctOfUniqueDecimalRowID:
                        case NFRCFields.GapFillPctOfUniqueIntRowID:
                        case NFRCFields.GapFillPctOfUniqueSixteenthsRowID:
                        case NFRCFields.GapFillPctOfUniqueStringRowID:
                        case NFRCFields.GapFillPctOfUniqueThirtySecondsRowID:
                        case NFRCFields.GapFillPctOfUniqueTwoDecimalRowID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueGapFillPct {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.GapFillPct AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        // Here the enum member's name is used for both the lookup table suffix and
                        // the value column, e.g. TestSizeID joins NFRCRatingsUniqueTestSizeID and
                        // reads its TestSizeID column, so renaming an enum member changes the SQL.
                        case NFRCFields.IDCheckMarkRowID:
                        case NFRCFields.OperatingForceSystemIDUniqueCheckMarkRowID:
                        case NFRCFields.OperatingRainSystemIDUniqueCheckMarkRowID:
                        case NFRCFields.OperatingVerticalForceID:
                        case NFRCFields.TestPressureID:
                        case NFRCFields.TestSizeID:
                        case NFRCFields.TestEngineerRowID:
                        case NFRCFields.TestCompanyRowID:
                        case NFRCFields.TestLocationRowID:
                        case NFRCFields.TestNumberRowID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUnique{1} {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key, colMapping.Value.ToString()));
                            selectColumns.Add(string.Format("{0}Tbl.{1} AS {0}Val", colMapping.Key, colMapping.Value.ToString()));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        // Each ExtraCodeN field joins NFRCRatingsUniqueExtraCodeN and reads column
                        // ExtraCodeN, without the ID suffix that the enum member carries.
                        case NFRCFields.ExtraCode1ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode1 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode1 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode2ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode2 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode2 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode3ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode3 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode3 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode4ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode4 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode4 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode5ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode5 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode5 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode6ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode6 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode6 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode7ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode7 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode7 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode8ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode8 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode8 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode9ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode9 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode9 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode10ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode10 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode10 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode11ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode11 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode11 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                        case NFRCFields.ExtraCode12ID:
                            joinStrings.AppendLine(string.Format("LEFT JOIN NFRCRatingsUniqueExtraCode12 {0}Tbl ON {0}Tbl.ID = data.{0}", colMapping.Key));
                            selectColumns.Add(string.Format("{0}Tbl.ExtraCode12 AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;

                        // These fields are neither selected nor added to the output mapping, so
                        // they never appear in the returned dictionary; GRPID is still used in the
                        // WHERE clause.
                        case NFRCFields.ID:
                        case NFRCFields.GRPID:
                        case NFRCFields.OperatingMainSealProtectionLengthUniqueID:
                        case NFRCFields.OperatingMainSealProtectionLengthRowID:
                        case NFRCFields.OperatingSillMullionJointUniqueID:
                        case NFRCFields.OperatingSillMullionJointRowID:
                        case NFRCFields.OperatingForceVerticalTabPos1RowID:
                        case NFRCFields.OperatingForceVerticalTabPos2RowID:
                        case NFRCFields.OperatingForceVerticalTabPos3RowID:
                        case NFRCFields.OperatingForceVerticalTabPos4RowID:
                        case NFRCFields.OperatingSillMullionJointPctRowID:
                            break;

                        // Any other field is read straight from the data table under the alias
                        // "<column>Val", with no join.
                        default:
                            selectColumns.Add(string.Format("{0} AS {0}Val", colMapping.Key));
                            outputToNFRCFieldMapping.Add(colMapping.Value, colMapping.Key + "Val");
                            break;
                    }
                }

                // The data table is aliased "data" because every JOIN condition above refers to
                // data.<column>.
                var fromString = string.Format("FROM {0} data", tableName);
                // All six parameters named here are bound below; a row must match every one of
                // them.
                var whereString = $@"WHERE CPDManufacturerIdentifierID = @ManfId AND
                                       CPDIACodeID = @IACode AND
                                       CPDProductLineNumber = @ProdLineNumber AND
                                       CPDProductNumber = @ProdNumber AND
                                       CPDProductIndex = @ProdIndex AND
                                       GRPID = @GroupId";

                // Assembled as SELECT list, FROM, JOINs and WHERE, each on its own line, so the
                // JOINs follow FROM as SQL requires.
                var selectQuery = new StringBuilder("SELECT ");
                selectQuery.AppendLine(string.Join(", ", selectColumns.ToArray()));
                selectQuery.AppendLine(fromString);
                selectQuery.AppendLine(joinStrings.ToString());
                selectQuery.AppendLine(whereString);
                using (var selCmd = connection.CreateCommand())
                {
                    selCmd.CommandText = selectQuery.ToString();

                    // Each parameter is created by the command itself so it has the provider's own
                    // type; no DbType is set, so the provider infers it from the value taken from
                    // perfRowData.
                    var param = selCmd.CreateParameter();
                    param.ParameterName = "@ManfId";
                    param.Value = perfRowData.CPDManufacturerID;
                    selCmd.Parameters.Add(param);

                    param = selCmd.CreateParameter();
                    param.ParameterName = "@IACode";
                    param.Value = perfRowData.CPDIACodeID;
                    selCmd.Parameters.Add(param);

                    param = selCmd.CreateParameter();
                    param.ParameterName = "@ProdLineNumber";
                    param.Value = perfRowData.CPDProductLineNumber;
                    selCmd.Parameters.Add(param);

                    param = selCmd.CreateParameter();
                    param.ParameterName = "@ProdNumber";
                    param.Value = perfRowData.CPDProductNumber;
                    selCmd.Parameters.Add(param);

                    param = selCmd.CreateParameter();
                    param.ParameterName = "@ProdIndex";
                    param.Value = perfRowData.CPDProductIndex;
                    selCmd.Parameters.Add(param);

                    param = selCmd.CreateParameter();
                    param.ParameterName = "@GroupId";
                    param.Value = perfRowData.GRPID;
                    selCmd.Parameters.Add(param);

                    using (var reader = selCmd.ExecuteReader())
                    {
                        // Only the first row is read; any further matching rows are ignored, and
                        // with no row the dictionary is returned empty.
                        if (reader.Read() == true)
                        {
                            // Values are looked up by the alias stored in the mapping, so each
                            // alias must match one produced in the SELECT list above.
                            foreach (var kvp in outputToNFRCFieldMapping)
                            {
                                string key = kvp.Value;

                                // A database NULL becomes an empty string, so when a row is found
                                // every selected field has an entry.
                                if (reader[key] != DBNull.Value)
                                {
                                    var stringValue = reader[key].ToString();
                                    double doubleValue;
                                    // An alias ending in "DECVal", compared without case, marks a
                                    // stored scaled value: column WidthDec gives alias
                                    // WidthDecVal, and a stored 125000000 parses to 125000000 and
                                    // is divided by 100000000 to give "1.25". If parsing fails the
                                    // raw text is kept instead.
                                    if (key.EndsWith("DECVal", StringComparison.OrdinalIgnoreCase) && double.TryParse(stringValue, out doubleValue))
                                    {
                                        // The result is formatted with the current culture's
                                        // ToString, so the decimal separator depends on the thread
                                        // culture.
                                        returnDictionary.Add(kvp.Key, (doubleValue / 100000000.0).ToString());
                                    }
                                    else
                                    {
                                        returnDictionary.Add(kvp.Key, stringValue);
                                    }
                                }
                                else
                                {
                                    returnDictionary.Add(kvp.Key, string.Empty);
                                }
                            }
                        }
                    }
                }
            }

            return returnDictionary;
        }

        /// <summary>
        /// Only SqlConnection and SQLiteConnection are accepted; any other connection type throws
        /// before a command is created.
        /// </summary>
        internal static bool DoesTableExist(System.Data.IDbConnection connection, string SchemaName, string TableName)
        {
            var query = string.Empty;
            bool IsSQLServer = false;
            if (connection is SqlConnection)
            {
                // SQL Server matches both schema and table name in INFORMATION_SCHEMA.TABLES.
                query = "SELECT 1 FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_SCHEMA = @SchemaName AND TABLE_NAME = @TableName";
                IsSQLServer = true;
            }
            else if (connection is SQLiteConnection)
            {
                // SQLite has no schema filter here, so SchemaName is ignored for SQLite
                // connections.
                query = "SELECT 1 FROM sqlite_master WHERE type = 'table' AND name = @TableName";
            }
            else
            {
                throw new System.Exception("Invalid database type");
            }

            using (var oCommand = connection.CreateCommand())
            {
                oCommand.CommandText = query;

                // @TableName is needed by both queries, so it is bound before the type check;
                // @SchemaName is added only for SQL Server, whose query is the only one that uses
                // it.
                IDbDataParameter param = oCommand.CreateParameter();
                param.ParameterName = "@TableName";
                param.DbType = System.Data.DbType.String;
                param.Value = TableName;
                oCommand.Parameters.Add(param);

                if (IsSQLServer == true)
                {
                    param = oCommand.CreateParameter();
                    param.ParameterName = "@SchemaName";
                    param.DbType = System.Data.DbType.String;
                    param.Value = SchemaName;
                    oCommand.Parameters.Add(param);
                }

                // ExecuteScalar returns null when the query yields no rows, which is how a missing
                // table produces false below.
                var result = oCommand.ExecuteScalar();

                return result != null && result != DBNull.Value && Convert.ToInt32(result) == 1;
            }
        }

        /// <summary>
        /// Table identifiers cannot be passed as parameters, so the names are quoted in square
        /// brackets with any "]" doubled, e.g. a]b becomes [a]]b]. Any connection that is not
        /// SQLite is given SQL Server syntax, and querying a table that does not exist fails in the
        /// provider rather than returning false, so DoesTableExist is the check to run first.
        /// </summary>
        internal static bool TableHasData(IDbConnection connection, string SchemaName, string TableName)
        {
            using (var oCommand = connection.CreateCommand())
            {
                string query;
                if (connection is SQLiteConnection)
                {
                    // SQLite uses LIMIT 1 and has no schema part, so SchemaName is ignored there.
                    query = $"SELECT 1 FROM [{TableName?.Replace("]", "]]")}] LIMIT 1";
                }
                else // SQL Server
                {
                    // SQL Server uses TOP 1 and a two-part schema.table name.
                    query = $"SELECT TOP 1 1 FROM [{SchemaName?.Replace("]", "]]")}].[{TableName?.Replace("]", "]]")}]";
                }
                oCommand.CommandText = query;

                // An empty table returns no row, so ExecuteScalar gives null and the method
                // returns false.
                var result = oCommand.ExecuteScalar();

                return result != null && result != DBNull.Value && Convert.ToInt32(result) == 1;
            }
        }

        /// <summary>
        /// Because this is an iterator, nothing runs at call time: the connection type check, its
        /// exception and the query all happen on the first MoveNext, and the command and reader
        /// stay open until enumeration ends or the enumerator is disposed.
        /// </summary>
        internal static IEnumerable<string> GetTableColumns(IDbConnection connection, string SchemaName, string TableName)
        {
            bool IsSQLServer = false;
            bool IsSQLite = false;
            var query = string.Empty;
            if (connection is SqlConnection)
            {
                // SQL Server returns one row per column with COLUMN_NAME as its only selected
                // column.
                query = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_SCHEMA = @SchemaName AND TABLE_NAME = @TableName";
                IsSQLServer = true;
            }
            else if (connection is SQLiteConnection)
            {
                query = $"pragma table_info('{TableName?.Replace("'", "''")}')";
                IsSQLite = true;
            }
            else
            {
                throw new Exception("Invalid database type");
            }

            using (var oCommand = connection.CreateCommand())
            {
                oCommand.CommandText = query;

                if (IsSQLServer)
                {
                    IDbDataParameter param = oCommand.CreateParameter();
                    param.ParameterName = "@TableName";
                    param.DbType = System.Data.DbType.String;
                    param.Value = TableName;
                    oCommand.Parameters.Add(param);

                    param = oCommand.CreateParameter();
                    param.ParameterName = "@SchemaName";
                    param.DbType = System.Data.DbType.String;
                    param.Value = SchemaName;
                    oCommand.Parameters.Add(param);
                }

                using (var oReader = oCommand.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        object oCol = null;
                        if (IsSQLServer)
                        {
                            oCol = oReader[0]; // "COLUMN_NAME"
                        }
                        else if (IsSQLite)
                        {
                            oCol = oReader["name"];
                        }
                        // Names are yielded one at a time as rows are read, so a caller that stops
                        // early leaves the remaining rows unread.
                        yield return oCol.ToString();
                    }
                }
            }
        }
    }
}
