/*
 * Builds, installs and runs a generated SQL Server stored procedure that copies one quote's
 * manufacturing data back from an archive database into the main database, and searches the lists
 * of archived quotes. CreateRestoreManufacturingDataStoredProcedure gets the script from
 * GetRestorationStoredProcedureScript and replaces the procedure in the main database.
 * RestoreManufacturingDataForQuoteAsync later calls that procedure while holding a quote lock and
 * a transaction. The two search methods each build a base SELECT and pass it to GetArchivedQuotes,
 * which appends parameterised filters and turns rows into SalesOrder objects. The choice of quote
 * search table and the optional columns of the custom table are looked up once and cached in
 * static fields for the life of the process.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Task = System.Threading.Tasks.Task;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    public static class ManufacturingDataArchiveLogic
    {
        public const string SEARCH_TABLE_FOR_MP_ARCHIVING = "ArchiveQuotesForMPData";
        public const string SEARCH_TABLE_FOR_QUOTE_ARCHIVING = "ArchiveQuoteSearch";
        public const string CUSTOM_SEARCH_TABLE_FOR_QUOTE_ARCHIVING = "ArchiveQuoteSearchCustom";
        /// <summary>
        /// Name of the generated restore procedure. The same constant is used to drop it, to write
        /// its CREATE statement and to call it, so changing it here keeps all three in step.
        /// </summary>
        public const string STORED_PROC_NAME_FOR_RESTORE_MANUFACTURING_DATA = "RestoreManufacturingDataForQuote";

        /// <summary>
        /// Cached result of GetSearchTableNameForQuoteArchiving. Once it is set it is returned
        /// without querying the database, so a custom table created later is not picked up until
        /// the process restarts.
        /// </summary>
        private static string _searchTableForQuoteArchiving;
        /// <summary>
        /// Upper-cased names of the columns the custom search table has, limited to QUOTENAME and
        /// PROJECTNAME. Null means the columns have not been read yet; an empty list means neither
        /// column exists.
        /// </summary>
        private static List<string> _extraColumnsInCustomQuoteArchiveSearchTable;

        /// <summary>
        /// Either argument can supply the database. With no connection, one is opened from the
        /// connection string and the method calls itself with it, so the probe below always runs on
        /// an open connection.
        /// </summary>
        public static async Task<string> GetSearchTableNameForQuoteArchiving(string fenmeroConnectionString = null, SqlConnection connection = null)
        {
            // A non-empty cached name always wins, so both arguments are ignored after the first
            // call that got this far.
            if (!string.IsNullOrEmpty(_searchTableForQuoteArchiving))
                return _searchTableForQuoteArchiving;
            if (connection == null)
            {
                using (connection = new SqlConnection(fenmeroConnectionString))
                {
                    await connection.OpenAsync().ConfigureAwait(false);
                    return await GetSearchTableNameForQuoteArchiving(null, connection).ConfigureAwait(false);
                }
            }

            string sql = "SELECT dbo.DoesTableExist('dbo', 'ArchiveQuoteSearchCustom')";

            using (SqlCommand command = new SqlCommand(sql, connection))
            {
                object oRecordCount = await command.ExecuteScalarAsync().ConfigureAwait(false);
                // A bit result comes back as a boolean whose text is True or False, which
                // bool.TryParse accepts. Null, DBNull, unparsable text or False all fall back to
                // the standard search table.
                if(oRecordCount != null && oRecordCount != DBNull.Value && bool.TryParse(oRecordCount.ToString(), out bool parsedResult) && parsedResult)
                    _searchTableForQuoteArchiving = CUSTOM_SEARCH_TABLE_FOR_QUOTE_ARCHIVING;
                else
                    _searchTableForQuoteArchiving = SEARCH_TABLE_FOR_QUOTE_ARCHIVING;
            }

            return _searchTableForQuoteArchiving;
        }

        /// <summary>
        /// Opens both connections and builds the full script before dropping anything, so a failure
        /// while reading table metadata leaves any existing procedure in place. The drop and the
        /// create then run as separate commands on the main connection, because CREATE PROCEDURE
        /// has to start its own batch.
        /// </summary>
        public static async Task CreateRestoreManufacturingDataStoredProcedure(string fenmeroConnectionString, string archiveConnectionString, string archiveFenmeroDbName, string archiveLinkedServerName)
        {
            using (SqlConnection archiveConnection = new SqlConnection(archiveConnectionString))
            {
                using (SqlConnection fenmeroConnection = new SqlConnection(fenmeroConnectionString))
                {
                    await archiveConnection.OpenAsync().ConfigureAwait(false);
                    await fenmeroConnection.OpenAsync().ConfigureAwait(false);

                    string procedureCreationScript = await GetRestorationStoredProcedureScript(archiveConnection, fenmeroConnection, archiveFenmeroDbName, archiveLinkedServerName).ConfigureAwait(false);
                    string sDropScript = $"IF dbo.DoesStoredProcedureExist('dbo','{STORED_PROC_NAME_FOR_RESTORE_MANUFACTURING_DATA}') = 1 DROP PROCEDURE [dbo].{STORED_PROC_NAME_FOR_RESTORE_MANUFACTURING_DATA}";
                    using (SqlCommand command = new SqlCommand(sDropScript, fenmeroConnection))
                        await command.ExecuteNonQueryAsync().ConfigureAwait(false);

                    using (SqlCommand command = new SqlCommand(procedureCreationScript, fenmeroConnection))
                        await command.ExecuteNonQueryAsync().ConfigureAwait(false);
                }
            }
        }

        public static async Task<string> GetRestorationStoredProcedureScript(SqlConnection ArchiveDatabaseConnection, SqlConnection BraberenOrFENMERODatabaseConnection, string ArchiveDatabaseName, string ArchiveLinkedServer)
        {
            // For example, linked server ARCH1 and database QuoteArchive give ARCH1.QuoteArchive,
            // so archive tables are addressed as ARCH1.QuoteArchive.dbo.AArchiveNewParts. With no
            // linked server the name stays QuoteArchive, and the archive database is then
            // addressed on the same server.
            string sArchiveDatabaseWithLinkedServer = ArchiveDatabaseName;
            if (!string.IsNullOrEmpty(ArchiveLinkedServer))
                sArchiveDatabaseWithLinkedServer = ArchiveLinkedServer + "." + ArchiveDatabaseName;

            // The metadata read is synchronous, so it runs on the thread pool. The true argument
            // is passed through unchanged to GetTablesToArchive.
            List<TableToArchive> lstTablesToArchive = await Task.Run(() => TableToArchive.GetTablesToArchive(ArchiveDatabaseConnection, BraberenOrFENMERODatabaseConnection, true)).ConfigureAwait(false);
            int i;
            // Counts the leading entries that have a Generation. Afterwards i is the index of the
            // first entry without one, and only entries 1 to i-1 get a driving-table variable
            // below. For example, if entries 0 to 3 have a generation and entry 4 does not, i ends
            // as 4.
            for (i = 0; lstTablesToArchive[i].Generation.HasValue; i++)
            {
            }

            // For the first table (top of table generation list), just find the lineItems table id's for the quote.
            // LineItemMasterID links to Quotes, LineItemID links to LineItems (the child of LineItemMaster)
            string sRestoreStoredProcedure = @"
        DECLARE @LineItemsToRestore TABLE (LineItemsToRestoreID uniqueidentifier PRIMARY KEY)
        INSERT INTO @LineItemsToRestore (LineItemsToRestoreID)
        SELECT LI.LineItemID
        FROM LineItems LI
        INNER JOIN LineItemMaster LIM ON LIM.LineItemMasterID = LI.LineItemMasterID
        WHERE LIM.QuoteID = @QuoteID";

            // For all remaining tables (all except LineItems), copy out the primary driving table ID from the 
            // archive table into a local table variable - this progressively determines which rows across all
            // the tables are tied to the requested quote, starting from the Line Items and worked out the 
            // generation hierarchy
            for (int i2 = 1; i2 < i; i2++)
            {
                // Entry 0 is covered by the fixed LineItems block above, which is why this loop
                // starts at 1.
                TableToArchive table = lstTablesToArchive[i2];
                string sTableName = table.TableName;
                // The table variable declared below has a primary key. Without DISTINCT, a driving
                // ID repeated in these two archive tables would break that key.
                string distinct = (sTableName == "Assemblies" || sTableName == "PartSequences") ? "DISTINCT" : "";
                // Each block declares @<Table>ToRestore, and later delete conditions refer to that
                // variable by the parent table's name. A parent table's variable therefore has to
                // be declared here before any child table's condition uses it.
                sRestoreStoredProcedure += $@"

        DECLARE @{sTableName}ToRestore TABLE ({sTableName}ToRestoreID {table.DrivingTableIDColumnType} PRIMARY KEY)
        INSERT @{sTableName}ToRestore ({sTableName}ToRestoreID)
        SELECT {distinct} {table.DrivingTableIDColumn} FROM {sArchiveDatabaseWithLinkedServer}.dbo.AArchiveNew{table.TableName} WHERE ArchiveQuoteID = @ArchiveQuoteID";
            }
            // The four loops below check, clear, copy and purge only these tables, and each loop
            // walks this list in the same order.
            List<TableToArchive> lstArchiveOnlyTables = lstTablesToArchive.Where(t => t.IsUsedWhenArchivingMPOnly).ToList();

            // Save off which archive tables contain anything for this quote ahead of time
            string sArchiveTablesToCheckBeforeRestoring = "";
            foreach (TableToArchive table in lstArchiveOnlyTables)
            {
                // Every flag is set before any archive row is deleted, so later steps see the
                // archive as it was when the procedure started.
                sArchiveTablesToCheckBeforeRestoring += $@"
        DECLARE @{table.TableName}HasData bit = CASE WHEN EXISTS(SELECT 1 FROM {sArchiveDatabaseWithLinkedServer}.dbo.AArchiveNew{table.TableName} WHERE ArchiveQuoteID = @ArchiveQuoteID) THEN 1 ELSE 0 END";
                // These two tables also have a V2 archive table, which gets its own flag.
                if (table.TableName == "AssemblyInstructions" || table.TableName == "PartInstructions")
                    sArchiveTablesToCheckBeforeRestoring += $@"
        DECLARE @{table.TableName}V2HasData bit = CASE WHEN EXISTS(SELECT 1 FROM {sArchiveDatabaseWithLinkedServer}.dbo.AArchiveNew{table.TableName}V2 WHERE ArchiveQuoteID = @ArchiveQuoteID) THEN 1 ELSE 0 END";
            }

            // Replace any existing data for the quote with the same data that's in the archive
            string sArchiveTablesToDeleteBeforeCopyingData = "";
            foreach (TableToArchive table in lstArchiveOnlyTables)
            {
                // For example, ParentRelatedTable Assemblies with ColumnName AssemblyID gives
                // AssemblyID IN (SELECT AssembliesToRestoreID FROM @AssembliesToRestore). A Quotes
                // parent compares the quote ID directly, because no @QuotesToRestore variable is
                // ever declared.
                string sConditionForRemovingData = table.ParentRelatedTable == "Quotes"
                    ? "QuoteID = @QuoteID"
                    : $"{table.ColumnName} IN (SELECT {table.ParentRelatedTable}ToRestoreID FROM @{table.ParentRelatedTable}ToRestore)";
                // Existing rows are deleted only where the archive holds data, so a table with
                // nothing archived for the quote keeps its current rows.
                sArchiveTablesToDeleteBeforeCopyingData += $@"
            IF @{table.TableName}HasData = 1
            BEGIN
                DELETE FROM [{table.TableName}] WHERE {sConditionForRemovingData}
            END";
                if (table.TableName == "AssemblyInstructions" || table.TableName == "PartInstructions")
                    sArchiveTablesToDeleteBeforeCopyingData += $@"
            IF @{table.TableName}V2HasData = 1
            BEGIN
                DELETE FROM [{table.TableName}] WHERE {sConditionForRemovingData}
            END";
            }

            string sArchiveTableCopyAfterDelete = "";
            foreach (TableToArchive table in lstArchiveOnlyTables)
            {
                // The archive table has to expose every column in ColumnList. IDENTITY_INSERT lets
                // archived identity values be written back unchanged. SQL Server allows it on only
                // one table per session at a time, so it is switched off again right after each
                // insert.
                sArchiveTableCopyAfterDelete += $@"
            IF @{table.TableName}HasData = 1
            BEGIN
                {(table.HasIdentityColumn ? $"SET IDENTITY_INSERT [{table.TableName}] ON" : "")}
                INSERT INTO[{table.TableName}]({table.ColumnList})
                SELECT {table.ColumnList} FROM {sArchiveDatabaseWithLinkedServer}.dbo.AArchiveNew{table.TableName} WHERE ArchiveQuoteID = @ArchiveQuoteID
                {(table.HasIdentityColumn ? $"SET IDENTITY_INSERT [{table.TableName}] OFF" : "")}
            END";
                // The V2 archive rows are inserted into the same main table using the same column
                // list.
                if (table.TableName == "AssemblyInstructions" || table.TableName == "PartInstructions")
                    sArchiveTableCopyAfterDelete += $@"
            IF @{table.TableName}V2HasData = 1
            BEGIN
                {(table.HasIdentityColumn ? $"SET IDENTITY_INSERT [{table.TableName}] ON" : "")}
                INSERT INTO[{table.TableName}]({table.ColumnList})
                SELECT {table.ColumnList} FROM {sArchiveDatabaseWithLinkedServer}.dbo.AArchiveNew{table.TableName}V2 WHERE ArchiveQuoteID = @ArchiveQuoteID
                {(table.HasIdentityColumn ? $"SET IDENTITY_INSERT [{table.TableName}] OFF" : "")}
            END";
            }

            // After restoration, remove all the archive tables for this quote
            string sArchiveTableCleearAfterCopy = "";
            foreach (TableToArchive table in lstArchiveOnlyTables)
            {
                // These deletes sit after the copy in the procedure, and a failed copy returns -1
                // before reaching them, so archive rows are removed only once they have been
                // copied back.
                sArchiveTableCleearAfterCopy += $@"
        DELETE FROM {sArchiveDatabaseWithLinkedServer}.dbo.AArchiveNew{table.TableName} WHERE ArchiveQuoteID = @ArchiveQuoteID";
                if (table.TableName == "AssemblyInstructions" || table.TableName == "PartInstructions")
                    sArchiveTableCleearAfterCopy += $@"
        DELETE FROM {sArchiveDatabaseWithLinkedServer}.dbo.AArchiveNew{table.TableName}V2 WHERE ArchiveQuoteID = @ArchiveQuoteID";
            }

            // Add final version of the script along with error handling
            string sStoredProcedureToCreate = $@"
CREATE PROCEDURE [dbo].{STORED_PROC_NAME_FOR_RESTORE_MANUFACTURING_DATA}
/* This stored procedure was generated for restoration from CalnoVio at {DateTime.Now.ToString("MM/dd/yyyy hh:mm:ss", CultureInfo.InvariantCulture)} */
    @QuoteID UNIQUEIDENTIFIER,
    @ErrorNumber INT = 0 OUTPUT,
    @ErrorLine INT = 0 OUTPUT,
    @ErrorMessage VARCHAR(MAX) = '' OUTPUT
AS
BEGIN
    SET NOCOUNT ON
    BEGIN TRY
        DECLARE @ArchiveQuoteID BIGINT
        SET @ArchiveQuoteID = (SELECT TOP 1 ArchiveQuoteID FROM [dbo].ArchiveQuotesForMPData WHERE QuoteID = @QuoteID)
        IF (@ArchiveQuoteID IS NULL)
        BEGIN
            SET @ErrorMessage = 'This quote is not present in the archive.'
            RETURN -1
        END
        
        /* Declare and populate table variables for each driving table */
        {sRestoreStoredProcedure}
        
        /* Save off whether each archive table has data */
        {sArchiveTablesToCheckBeforeRestoring}
        
        /* For any archive tables with data, any existing data is cleared from main db
           beforehand to avoid the possibility of error because of a conflict with existing data */
        BEGIN TRY
            {sArchiveTablesToDeleteBeforeCopyingData}
        END TRY
        BEGIN CATCH
            SET @ErrorMessage = ERROR_MESSAGE()
            SET @ErrorLine = ERROR_LINE()
            SET @ErrorNumber = ERROR_NUMBER()
            INSERT {sArchiveDatabaseWithLinkedServer}.dbo.ApplicationErrors(UserName,ErrorNumber,ErrorSeverity,ErrorState,ErrorMessage,OccurrenceTime,Notes) VALUES (SUSER_SNAME(),ERROR_NUMBER(),ERROR_SEVERITY(),ERROR_STATE(),ERROR_MESSAGE(),GETDATE(),'Error restoring quote verifying existing data is not present')
            RETURN -1
        END CATCH
        
        /* Copy the data from the archive database to the main database for any archive tables with data for the quote.
           This should succeed since any previously existing data for those tables for the quote was cleared. */
        BEGIN TRY
            {sArchiveTableCopyAfterDelete}
        END TRY
        BEGIN CATCH
            SET @ErrorMessage = ERROR_MESSAGE()
            SET @ErrorLine = ERROR_LINE()
            SET @ErrorNumber = ERROR_NUMBER()
            INSERT {sArchiveDatabaseWithLinkedServer}.dbo.ApplicationErrors(UserName,ErrorNumber,ErrorSeverity,ErrorState,ErrorMessage,OccurrenceTime,Notes) VALUES (SUSER_SNAME(),ERROR_NUMBER(),ERROR_SEVERITY(),ERROR_STATE(),ERROR_MESSAGE(),GETDATE(),'Error restoring quote data')
            RETURN -1
        END CATCH
        
        /* remove from search table */
        DELETE FROM [dbo].ArchiveQuotesForMPData WHERE QuoteID = @QuoteID

        /* mark the quote as restored */
        UPDATE Quotes SET ArchiveRestoreDate = GETDATE() WHERE QuoteID = @QuoteID

        /* remove the data from the archive database */
        {sArchiveTableCleearAfterCopy}
    END TRY
    BEGIN CATCH
        SET @ErrorMessage = ERROR_MESSAGE()
        SET @ErrorLine = ERROR_LINE()
        SET @ErrorNumber = ERROR_NUMBER()
        INSERT {sArchiveDatabaseWithLinkedServer}.dbo.ApplicationErrors(UserName,ErrorNumber,ErrorSeverity,ErrorState,ErrorMessage,OccurrenceTime,Notes) VALUES (SUSER_SNAME(),ERROR_NUMBER(),ERROR_SEVERITY(),ERROR_STATE(),ERROR_MESSAGE(),GETDATE(),'Error in PerformDataRestorationNew')
        RETURN -1
    END CATCH
    RETURN 0
END
";

            // The returned text is a single CREATE PROCEDURE batch. It maps @QuoteID to an
            // ArchiveQuoteID through ArchiveQuotesForMPData and returns -1 with a message if none
            // is found. It then runs the driving-table, flag, delete, copy and archive-cleanup
            // blocks in that order. Each failure sets the output error parameters, writes a row to
            // ApplicationErrors in the archive database and returns -1. On success it deletes the
            // search row, sets Quotes.ArchiveRestoreDate and returns 0.
            return sStoredProcedureToCreate;
        }

        /// <summary>
        /// Lists quotes that have a row in ArchiveQuotesForMPData, taking their names from the live
        /// Quotes table. The left join keeps quotes that have no client, and their ClientName
        /// becomes an empty string.
        /// </summary>
        public static async Task<List<SalesOrder>> GetQuotesWithManufacturingDataArchivedAsync(CancellationTokenSource cancellationToken, List<(string, string)> inclusionFilters, List<(string, string)> exclusionFilters, string fenmeroConnectionString, int commandTimeout)
        {
            string query = @"
                SELECT Q.QuoteID, Q.QuoteNumber, Q.QuoteName, Q.ProjectName, C.ClientName
                FROM ArchiveQuotesForMPData A
                INNER JOIN Quotes Q ON Q.QuoteID = A.QuoteID
                LEFT JOIN Clients C ON C.ClientID = Q.ClientID";

            return await GetArchivedQuotes(cancellationToken, inclusionFilters, exclusionFilters, query, fenmeroConnectionString, commandTimeout).ConfigureAwait(false);
        }

        public static async Task<List<SalesOrder>> GetQuotesFullyArchivedAsync(CancellationTokenSource cancellationToken, List<(string, string)> inclusionFilters, List<(string, string)> exclusionFilters, string fenmeroConnectionString, int commandTimeout)
        {
            // Only the connection string is passed, so the first call opens its own connection for
            // the probe.
            string searchTableName = await GetSearchTableNameForQuoteArchiving(fenmeroConnectionString).ConfigureAwait(false);

            // Unlike the method above, names and client ID come from the search table itself, not
            // from Quotes.
            string query = @"
                SELECT A.QuoteID, A.QuoteNumber, A.QuoteName, A.ProjectName, C.ClientName
                FROM " + searchTableName + @" A
                LEFT JOIN Clients C ON C.ClientID = A.ClientID";

            if (searchTableName == CUSTOM_SEARCH_TABLE_FOR_QUOTE_ARCHIVING)
            {
                // The column list is read from the database once per process and then reused from
                // the static field.
                List<string> extraColumns = _extraColumnsInCustomQuoteArchiveSearchTable;
                if (extraColumns == null)
                {
                    extraColumns = new List<string>();

                    // Only the QUOTENAME and PROJECTNAME entries are kept, upper-cased, so the
                    // Contains checks below compare in one case.
                    string columnQuery = "SELECT COLUMN_NAME FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @TableName";
                    using (SqlConnection connection = new SqlConnection(fenmeroConnectionString))
                    {
                        await connection.OpenAsync().ConfigureAwait(false);
                        using (SqlCommand command = new SqlCommand(columnQuery, connection))
                        {
                            command.Parameters.AddWithValue("@TableName", searchTableName);
                            using (SqlDataReader reader = await command.ExecuteReaderAsync().ConfigureAwait(false))
                            {
                                while (await reader.ReadAsync().ConfigureAwait(false))
                                {
                                    string sColumn = reader[0]?.ToString();
                                    if (sColumn != null && (sColumn.ToUpperInvariant() == "QUOTENAME" || sColumn.ToUpperInvariant() == "PROJECTNAME"))
                                        extraColumns.Add(sColumn.ToUpperInvariant());
                                }
                            }
                        }
                    }
                    _extraColumnsInCustomQuoteArchiveSearchTable = extraColumns;
                }

                if (!extraColumns.Contains("QUOTENAME"))
                {
                    // For example, without QuoteName the select list becomes A.QuoteID,
                    // A.QuoteNumber, A.ProjectName, C.ClientName. The removals change the caller's
                    // own filter lists; a filter that stayed would name a column the table does
                    // not have.
                    query = query.Replace(", A.QuoteName", "");        // Remove the join on quote name           
                    inclusionFilters.RemoveAll(f => f.Item1.ToUpperInvariant() == "QUOTENAME");   // Remove any filters for this column
                    exclusionFilters.RemoveAll(f => f.Item1.ToUpperInvariant() == "QUOTENAME");   // Remove any filters for this column
                }

                if (!extraColumns.Contains("PROJECTNAME"))
                {
                    // ProjectName is handled the same way. GetArchivedQuotes checks each row's
                    // columns, so a column dropped here simply maps to an empty string.
                    query = query.Replace(", A.ProjectName", "");        // Remove the join on project name           
                    inclusionFilters.RemoveAll(f => f.Item1.ToUpperInvariant() == "PROJECTNAME");   // Remove any filters for this column
                    exclusionFilters.RemoveAll(f => f.Item1.ToUpperInvariant() == "PROJECTNAME");   // Remove any filters for this column
                }
            }         

            return await GetArchivedQuotes(cancellationToken, inclusionFilters, exclusionFilters, query, fenmeroConnectionString, commandTimeout).ConfigureAwait(false);
        }

        /// <summary>
        /// Appends the filters to baseQuery, runs it and returns one SalesOrder per row that has a
        /// non-empty QuoteNumber. If the token is cancelled, it returns whatever rows were read
        /// before the command was stopped.
        /// </summary>
        private static async Task<List<SalesOrder>> GetArchivedQuotes(CancellationTokenSource cancellationToken, List<(string, string)> inclusionFilters, List<(string, string)> exclusionFilters, 
            string baseQuery, string fenmeroConnectionString, int commandTimeout)
        {
            string query = baseQuery;

            // WHERE 1=1 lets every filter below begin with AND. When there are no filters, no
            // WHERE clause is added.
            if (inclusionFilters.Any() || exclusionFilters.Any())
            {
                query += @"
                WHERE 1=1 ";
            }

            // Parameter numbers continue from the inclusion list into the exclusion list. For
            // example, inclusion (QuoteNumber, Q1*) and exclusion (ClientName, Test) add AND
            // [QuoteNumber] LIKE @Filter0 AND [ClientName] <> @Filter1. A * anywhere in the text
            // selects the LIKE forms.
            int i = 0;
            foreach ((string filterField, string filterText) in inclusionFilters)
            {
                string sFilterString = filterText.Contains("*") ? "LIKE" : "=";
                query += $@"
                    AND {QuoteColumnName(filterField)} {sFilterString} @Filter{i++}";
            }
            foreach ((string filterField, string filterText) in exclusionFilters)
            {
                string sFilterString = filterText.Contains("*") ? "NOT LIKE" : "<>";
                query += $@"
                    AND {QuoteColumnName(filterField)} {sFilterString} @Filter{i++}";
            }

            List<SalesOrder> quotes = new List<SalesOrder>();
            bool queryAborted = false;
            try
            {
                using (SqlConnection connection = new SqlConnection(fenmeroConnectionString))
                {
                    await connection.OpenAsync().ConfigureAwait(false);
                    using (SqlCommand command = new SqlCommand(query, connection))
                    {
                        // Cancelling sets queryAborted before stopping the command, so the catch
                        // below can tell a cancelled query from a real SQL error.
                        cancellationToken.Token.Register(() =>
                        {
                            queryAborted = true;
                            command.Cancel();
                        });

                        // Resets the counter and walks both lists in the same order as above, so
                        // each value lands on the parameter name already written into the query.
                        i = 0;
                        foreach ((string filterField, string filterText) in inclusionFilters)
                            command.Parameters.AddWithValue("@Filter" + i++, SQLHelper.MakeSQLStatementForWCSearchWithSQLWCSupport(filterText).Replace("''", "'"));
                        foreach ((string filterField, string filterText) in exclusionFilters)
                            command.Parameters.AddWithValue("@Filter" + i++, SQLHelper.MakeSQLStatementForWCSearchWithSQLWCSupport(filterText).Replace("''", "'"));
                        command.CommandTimeout = commandTimeout;

                        using (SqlDataReader reader = await command.ExecuteReaderAsync().ConfigureAwait(false))
                        {
                            while (await reader.ReadAsync().ConfigureAwait(false))
                            {
                                // The select list may leave out QuoteName or ProjectName, so their
                                // presence is checked against the reader's column names before
                                // either is read.
                                bool bHasQuoteName = Enumerable.Range(0, reader.FieldCount).Any(col => string.Equals(reader.GetName(col), "QuoteName", StringComparison.OrdinalIgnoreCase));
                                bool bHasProjectName = Enumerable.Range(0, reader.FieldCount).Any(col => string.Equals(reader.GetName(col), "ProjectName", StringComparison.OrdinalIgnoreCase));
                                string sQuoteNumber = reader["QuoteNumber"] == DBNull.Value ? null : reader["QuoteNumber"].ToString();
                                // Rows whose QuoteNumber is null or empty are skipped entirely.
                                if (!string.IsNullOrEmpty(sQuoteNumber))
                                {
                                    quotes.Add(new SalesOrder
                                    {
                                        QuoteID = Guid.Parse(reader["QuoteID"].ToString()),
                                        SalesOrderNumber = sQuoteNumber,
                                        QuoteName =   !bHasQuoteName || reader["QuoteName"] == DBNull.Value ? string.Empty : reader["QuoteName"].ToString(),
                                        ProjectName = !bHasProjectName || reader["ProjectName"] == DBNull.Value ? string.Empty : reader["ProjectName"].ToString(),
                                        ClientName =  reader["ClientName"] == DBNull.Value ? string.Empty : reader["ClientName"].ToString()
                                    });
                                }
                            }
                        }
                    }
                }
            }
            catch (SqlException)
            {
                // Only a SqlException raised after cancellation is absorbed. Any other
                // SqlException is rethrown with its original stack.
                if (!queryAborted)
                    throw;
                return quotes;
            }

            return quotes;
        }

        /// <summary>
        /// Wraps a filter field in square brackets and doubles any closing bracket inside it. For
        /// example, Quote]Name becomes [Quote]]Name], and null becomes [].
        /// </summary>
        private static string QuoteColumnName(string columnName)
        {
            return "[" + (columnName ?? string.Empty).Replace("]", "]]") + "]";
        }

        /// <summary>
        /// Takes a restore lock on the quote, runs the generated procedure inside a transaction,
        /// and removes the lock again whether or not the restore succeeded.
        /// </summary>
        public static async Task RestoreManufacturingDataForQuoteAsync(Guid quoteID, string quoteNumber, Guid userID, Guid machineID, string fenmeroConnectionString, int commandTimeout)
        {
            using (SqlConnection connection = new SqlConnection(fenmeroConnectionString))
            {
                await connection.OpenAsync().ConfigureAwait(false);

                // Place a lock on the quote, as per usual.
                int lockKey = 0;
                using (SqlCommand command = new SqlCommand("AddRestoreQuoteLock", connection))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.AddWithValue("@UserID", userID);
                    command.Parameters.AddWithValue("@MachineID", machineID);
                    command.Parameters.AddWithValue("@QuoteNumber", quoteNumber);
                    command.Parameters.AddWithValue("@ServerProcessingLockID", 999876543);
                    command.CommandTimeout = commandTimeout;
                    object oLockKey =  await command.ExecuteScalarAsync().ConfigureAwait(false);
                    // A null, DBNull or non-integer result leaves lockKey at 0, which is treated
                    // as a failed lock.
                    if (oLockKey != null && oLockKey != DBNull.Value && int.TryParse(oLockKey.ToString(), out int iLockKey))
                        lockKey = iLockKey;
                }

                // This throws before the try block, so no lock removal is attempted when no lock
                // was placed.
                if (lockKey == 0)
                    throw new Exception($"Error trying to restore quote {quoteNumber}: Unable to place lock on the quote.");

                try
                {
                    // Many changes are being made during restoration, so perform everything within a transaction,
                    // so it can roll everything back if an error occurs during restoration
                    using (SqlTransaction transaction = connection.BeginTransaction())
                    {
                        using (SqlCommand command = new SqlCommand(STORED_PROC_NAME_FOR_RESTORE_MANUFACTURING_DATA, connection, transaction))
                        {
                            command.CommandType = CommandType.StoredProcedure;
                            command.Parameters.AddWithValue("@QuoteID", quoteID);
                            // Receives the procedure's RETURN value: -1 on any failure the
                            // procedure handles, 0 on success.
                            command.Parameters.Add("@ReturnValue", SqlDbType.Int).Direction = ParameterDirection.ReturnValue;
                            SqlParameter oErrorMessage = new SqlParameter("@ErrorMessage", SqlDbType.VarChar, Int32.MaxValue) { Direction = ParameterDirection.Output };
                            command.Parameters.Add(oErrorMessage);
                            SqlParameter oErrorLine = new SqlParameter("@ErrorLine", SqlDbType.Int) { Direction = ParameterDirection.Output };
                            command.Parameters.Add(oErrorLine);
                            SqlParameter oErrorNumber = new SqlParameter("@ErrorNumber", SqlDbType.Int) { Direction = ParameterDirection.Output };
                            command.Parameters.Add(oErrorNumber);
                            command.CommandTimeout = commandTimeout;

                            await command.ExecuteNonQueryAsync().ConfigureAwait(false);
                            // The procedure catches its own errors, so a failure usually arrives
                            // as -1 rather than as an exception. Throwing here skips Commit, and
                            // disposing the uncommitted transaction rolls back every change the
                            // procedure made.
                            if (command.Parameters["@ReturnValue"].Value.ToString() == "-1")
                            {
                                string sErrorMessage = $"An error occurred while restoring manufacturing data for quote {quoteNumber}. ";
                                sErrorMessage += oErrorMessage.Value?.ToString();
                                sErrorMessage += " Line: " + oErrorLine.Value?.ToString() + " Error Number: " + oErrorNumber.Value?.ToString();
                                throw new ApplicationException(sErrorMessage);
                            }

                            transaction.Commit();
                        }
                    }
                }
                finally
                {
                    // Remove the lock on the quote, as per usual.
                    using (SqlCommand command = new SqlCommand("RemoveRestoreQuoteLock", connection))
                    {
                        // This runs after the transaction has been disposed, so the command needs
                        // no transaction and is not rolled back with a failed restore. It releases
                        // the lock using the key returned by AddRestoreQuoteLock.
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.AddWithValue("@LockKey", lockKey);
                        command.CommandTimeout = commandTimeout;
                        await command.ExecuteNonQueryAsync().ConfigureAwait(false);
                    }
                }
            }
        }

    }
}
