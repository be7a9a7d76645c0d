/*
 * Backs up and restores a caller-given set of tables. The read side loads each named table whole
 * into a DataTable keyed by its name and reports a row count for each. The import side first
 * deletes every table's rows in reverse of the input order, then bulk-copies each table's data in
 * input order, converting values with ToColumnTypes, all in one transaction. Any exception rolls
 * back every step and comes back as an unsuccessful result carrying its message instead of being
 * thrown, so the input order alone decides the order of the deletes and the inserts.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The nomenclature data backup and restore that FormNomenclatureEntryPoint runs (through its progress
    /// window): the named tables read whole, and tables written back whole in one transaction, each emptied first
    /// (the last named first, since the tables come parents first) and then filled, the values converted to the
    /// tables' column types and the IDs kept.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        public async Task<Dictionary<string, DataTable>> GetDataFromNomenclatureTablesAsync(string paradigmPlusConnectionString, IEnumerable<string> tableNames, IProgress<string>? progressReporter = null)
        {
            Dictionary<string, DataTable> tables = new Dictionary<string, DataTable>();
            // The builder is used only for QuoteIdentifier, which wraps each table name in
            // brackets before it is concatenated into SQL.
            SqlCommandBuilder builder = new SqlCommandBuilder();
            using (SqlConnection conn = new SqlConnection(paradigmPlusConnectionString))
            {
                await conn.OpenAsync();
                foreach (string tableName in tableNames)
                {
                    using (SqlCommand cmd = new SqlCommand("SELECT * FROM " + builder.QuoteIdentifier(tableName), conn))
                    using (SqlDataReader reader = await cmd.ExecuteReaderAsync())
                    {
                        DataTable table = new DataTable(tableName);
                        table.Load(reader);
                        // A table name listed twice makes Dictionary.Add throw an
                        // ArgumentException.
                        tables.Add(tableName, table);
                        progressReporter?.Report("Read " + table.Rows.Count + " rows of " + tableName + ".");
                    }
                }
            }
            return tables;
        }

        public async Task<ImportNomenclatureDataIntoDbOperationResult> ImportNomenclatureDataIntoDbAsync(string paradigmPlusConnectionString, IEnumerable<ProcessCSVFileOperationResult> inputs, IProgress<string>? progressReporter = null)
        {
            // Materialized to a list so the inputs can be walked backwards by index and then
            // forwards again.
            List<ProcessCSVFileOperationResult> tables = inputs.ToList();
            SqlCommandBuilder builder = new SqlCommandBuilder();
            using (SqlConnection conn = new SqlConnection(paradigmPlusConnectionString))
            {
                await conn.OpenAsync();
                using (SqlTransaction transaction = conn.BeginTransaction())
                {
                    try
                    {
                        // Deletes run from the last input to the first, the reverse of the insert
                        // order below.
                        for (int i = tables.Count - 1; i >= 0; i--)
                        {
                            using (SqlCommand cmd = new SqlCommand("DELETE FROM " + builder.QuoteIdentifier(tables[i].TableName), conn, transaction))
                                await cmd.ExecuteNonQueryAsync();
                        }
                        foreach (ProcessCSVFileOperationResult input in tables)
                        {
                            string tableName = builder.QuoteIdentifier(input.TableName);
                            // KeepIdentity writes the identity values from the data instead of
                            // generating new ones, and KeepNulls writes NULLs instead of the
                            // columns' defaults.
                            using (SqlBulkCopy copy = new SqlBulkCopy(conn, SqlBulkCopyOptions.KeepIdentity | SqlBulkCopyOptions.KeepNulls, transaction) { DestinationTableName = tableName })
                            {
                                // Columns are mapped by name, so the data's column order need not
                                // match the destination's.
                                foreach (DataColumn column in input.Data.Columns)
                                    copy.ColumnMappings.Add(column.ColumnName, column.ColumnName);
                                // tableName is already quoted here, and ToColumnTypes puts it
                                // straight into its own query.
                                await copy.WriteToServerAsync(ToColumnTypes(conn, transaction, tableName, input.Data));
                            }
                            progressReporter?.Report("Wrote " + input.Data.Rows.Count + " rows of " + input.TableName + ".");
                        }
                        transaction.Commit();
                        return new ImportNomenclatureDataIntoDbOperationResult { Success = true, Message = "Restored " + tables.Count + " tables." };
                    }
                    catch (Exception ex)
                    {
                        // Any failure in a delete, a conversion or a copy lands here, and the
                        // whole restore is undone.
                        transaction.Rollback();
                        return new ImportNomenclatureDataIntoDbOperationResult { Success = false, Message = ex.Message };
                    }
                }
            }
        }

        /// <summary>The rows with their text values as the table's column types.</summary>
        private static DataTable ToColumnTypes(SqlConnection conn, SqlTransaction transaction, string tableName, DataTable data)
        {
            DataTable typed = new DataTable();
            // SELECT TOP 0 returns the table's schema with no rows. The command must carry the
            // transaction because the connection already has one open.
            using (SqlDataAdapter adapter = new SqlDataAdapter(new SqlCommand("SELECT TOP 0 * FROM " + tableName, conn, transaction)))
                adapter.Fill(typed);
            foreach (DataRow row in data.Rows)
            {
                DataRow typedRow = typed.NewRow();
                foreach (DataColumn column in data.Columns)
                {
                    // An input column that the destination table lacks throws here, and the import
                    // turns that into a failed result.
                    Type type = typed.Columns[column.ColumnName].DataType;
                    object value = row[column];
                    // DBNull and values already of the column's type pass through unchanged. Guid
                    // is parsed separately because Convert.ChangeType cannot produce a Guid. Any
                    // other value is converted with the invariant culture, so the text "1.5"
                    // becomes the decimal 1.5 whatever the machine's locale is.
                    typedRow[column.ColumnName] = value == DBNull.Value || type == value.GetType() ? value
                        : type == typeof(Guid) ? Guid.Parse(Convert.ToString(value)) : Convert.ChangeType(value, type, CultureInfo.InvariantCulture);
                }
                typed.Rows.Add(typedRow);
            }
            return typed;
        }
    }
}
