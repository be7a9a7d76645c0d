#region Using Directives

// references within the .NET framework

using System;
using System.Data;
using System.Data.SqlClient;                                // used to connect to SQL Server
using System.Configuration;                                 // used for system configuration stuff
using System.Globalization;
using System.Runtime.Caching;
using System.Text;
using System.Transactions;
using System.Xml;
using Newtonsoft.Json;

// references within application
using ZALDETIA.IDataAccess;
using TormeVex;
using SeparationMode = TormeVex.SeparationMode;
using ZALDETIA.ApplicationConfiguration;
using System.Data.SqlTypes;
using DataTables = System.Collections.Generic.Dictionary<string, System.Data.DataTable>;

#endregion

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// Summary description for DataAccessSQL.
    /// </summary>
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Generates the stored procedure used to restore archived quote data.
        /// </summary>
        /// <returns></returns>
        private string GenerateRestorationStoredProcedure(string StoredProcedureName, SqlConnection ArchiveDatabaseConnection, SqlConnection BraberenOrFENMERODatabaseConnection, string ArchiveDatabaseName, string ArchiveLinkedServer, bool IsCalnovioEnvironment, int? ThreadID, int? SPID)
        {
            // Holds the prefix placed before ".dbo." in every archive object name in the generated
            // text. It is the database name alone, or the linked server and database joined by a
            // dot. For example, server "ArchSrv" with database "QArch" gives "ArchSrv.QArch", so a
            // later table reference reads "ArchSrv.QArch.dbo.AArchiveNewQuotes". With no linked
            // server it reads "QArch.dbo.AArchiveNewQuotes".
            var last = ArchiveDatabaseName;
            
            if (!string.IsNullOrEmpty(ArchiveLinkedServer))
                last = ArchiveLinkedServer + "." + ArchiveDatabaseName;

            // The procedure text is built one line at a time. The indent string is grown and
            // shrunk by two spaces through IncreaseIndent and DecreaseIndent, which only affects
            // the layout of the generated T-SQL. Every increase below is paired with a later
            // decrease, so the indent returns to empty before the final END.
            StringBuilder stringBuilder = new StringBuilder();
            string indent = string.Empty;

            // The procedure name is concatenated without brackets or quoting, so the caller must
            // pass a name that is already a valid T-SQL identifier.
            stringBuilder.AppendLine(indent + "CREATE PROCEDURE [dbo]." + StoredProcedureName);
            // The header comment inside the procedure names the thread when ThreadID has a value
            // and the spid otherwise. At least one of the two must be non-null, because reading
            // SPID.Value on a null SPID throws InvalidOperationException. The timestamp uses local
            // time formatted with the invariant culture.
            stringBuilder.AppendLine(indent + "-- This stored procedure was generated for " + (ThreadID.HasValue ? ("thread " + ThreadID.Value.ToString()) : "spid " + SPID.Value.ToString()) + " at " + DateTime.Now.ToString("MM/dd/yyyy hh:mm:ss", CultureInfo.InvariantCulture));

            IncreaseIndent(ref indent);

            // @QuoteID keys the quote in the main database, while @ArchiveQuoteID keys every row
            // read from the archive tables. The three OUTPUT parameters carry error details back
            // to the caller. Their defaults let a caller omit them.
            stringBuilder.AppendLine(indent + "@QuoteID UNIQUEIDENTIFIER,");
            stringBuilder.AppendLine(indent + "@ArchiveQuoteID BIGINT,");
            stringBuilder.AppendLine(indent + "@ErrorNumber INT = 0 OUTPUT,");
            stringBuilder.AppendLine(indent + "@ErrorLine INT = 0 OUTPUT,");
            stringBuilder.AppendLine(indent + "@ErrorMessage VARCHAR(MAX) = '' OUTPUT");

            DecreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "AS");
            stringBuilder.AppendLine(indent + "BEGIN");

            IncreaseIndent(ref indent);

            // NOCOUNT suppresses the row-count messages the many INSERT and DELETE statements
            // would otherwise send back to the client.
            stringBuilder.AppendLine(indent + "SET NOCOUNT ON");
            // This outer TRY wraps the whole procedure body. Its CATCH near the end fills the
            // output parameters, logs the error and returns -1.
            stringBuilder.AppendLine(indent + "BEGIN TRY");

            IncreaseIndent(ref indent);

            // This query runs now, while the text is being generated, not inside the generated
            // procedure. It needs an open main-database connection. The scalar result is converted
            // to a bool, which chooses the search table name used both by the existence check and
            // by the final removal from the search table.
            var tablesAreConsolidated = Convert.ToBoolean(new SqlCommand( "SELECT dbo.DoesTableExist('dbo','ArchiveQuoteSearchCustom')", BraberenOrFENMERODatabaseConnection).ExecuteScalar());
            var searchTablePrefix = tablesAreConsolidated ? "ArchiveQuoteSearchCustom" : "ArchiveQuoteSearch";

            // Every loop below walks this list in the same order. The DELETEs, copy statements and
            // archive deletions are therefore emitted in list order, which matters wherever tables
            // depend on one another.
            var tableList = TableToArchive.GetTablesToArchive(ArchiveDatabaseConnection, BraberenOrFENMERODatabaseConnection, IsCalnovioEnvironment);

            var index = 0;

            // Counts the tables with a Generation at the start of the list, which are the driving
            // tables: GetTablesToArchive sorts them to the front. The scan has no bound, so the
            // list must contain at least one entry with a null Generation, or indexing runs past
            // the end. Example: with Generation set at positions 0 to 3 and null at 4, index ends
            // at 4.
            for (; tableList[index].Generation != null; index++) ;

            // If the quote has no row in the search table, the generated procedure sets a message
            // and returns -1 before any data is touched. RETURN inside the TRY exits without
            // entering the CATCH.
            stringBuilder.AppendLine(indent + "-- Verify the quote is still archived");
            stringBuilder.AppendLine(indent + "IF NOT EXISTS(SELECT 1 FROM [dbo]." + searchTablePrefix + " WHERE QuoteID = @QuoteID)");
            stringBuilder.AppendLine(indent + "BEGIN");

            IncreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "SET @ErrorMessage = 'This quote is not present in the archive.'");
            stringBuilder.AppendLine(indent + "RETURN -1");

            DecreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "END");

            stringBuilder.AppendLine(indent);

            // Index 0 is skipped because Quotes rows are matched directly by @QuoteID and need no
            // ID list.
            stringBuilder.AppendLine(indent + "-- Declare and populate table variables for each driving table [other than Quotes]");

            // Runs over the driving tables only, positions 1 up to but not including the index
            // found above. Each gets a table variable named @<TableName>ToRestore, keyed by
            // <TableName>ToRestoreID and filled from the archive copy AArchiveNew<TableName> for
            // this @ArchiveQuoteID. The DELETE step later reads these variables to find child rows
            // whose parent is not Quotes.
            for (var i = 1; i < index; i++)
            {
                var tableToArchive = tableList[i];
                var tableName = tableToArchive.TableName;

                stringBuilder.AppendLine(indent + "DECLARE @" + tableName + "ToRestore TABLE");
                stringBuilder.AppendLine(indent + "(");

                IncreaseIndent(ref indent);

                // The key column takes its SQL type from DrivingTableIDColumnType, so that type
                // must match the column selected into it below. Because it is declared PRIMARY
                // KEY, a duplicate ID makes the INSERT fail.
                stringBuilder.AppendLine(indent + tableName + "ToRestoreID " + tableToArchive.DrivingTableIDColumnType + " PRIMARY KEY");

                // LineItems alone also keeps LineItemIDInt. The DELETE step selects LineItemIDInt
                // from the parent table variable for LineItemPromotions and for converted
                // price-mod tables, so their parent variable must carry this column.
                if (tableName == "LineItems")
                    stringBuilder.AppendLine(indent + ",LineItemIDInt BIGINT NULL");

                DecreaseIndent(ref indent);

                stringBuilder.AppendLine(indent + ")");

                var insertToArchive = "INSERT @" + tableName + "ToRestore (";

                insertToArchive += tableName + "ToRestoreID";

                if (tableName == "LineItems")
                    insertToArchive += ",LineItemIDInt";

                insertToArchive += ") SELECT ";

                // DISTINCT is added for these two tables so that repeated driving IDs in the
                // archive rows do not violate the PRIMARY KEY on the table variable.
                if ((tableName == "Assemblies") || (tableName == "PartSequences"))
                    insertToArchive += "DISTINCT ";

                // Example: for table "LineItems" with a driving column of, say, "LineItemID", the
                // finished statement reads "INSERT @LineItemsToRestore
                // (LineItemsToRestoreID,LineItemIDInt) SELECT LineItemID,LineItemIDInt FROM
                // <last>.dbo.AArchiveNewLineItems WITH (NOLOCK) WHERE ArchiveQuoteID =
                // @ArchiveQuoteID".
                insertToArchive += tableToArchive.DrivingTableIDColumn;

                if (tableName == "LineItems")
                    insertToArchive += ",LineItemIDInt";

                insertToArchive += " FROM " + last + ".dbo.AArchiveNew" + tableToArchive.TableName + @" WITH (NOLOCK) WHERE ArchiveQuoteID = @ArchiveQuoteID";

                stringBuilder.AppendLine(indent + insertToArchive);
            }

            stringBuilder.AppendLine(indent);

            // The DELETE and copy steps test a variable named @<name>HasData. The helper called
            // below must therefore declare and set that variable for every name passed to it,
            // including the "New" names.
            stringBuilder.AppendLine(indent + "-- Save off whether each archive table has data");

            foreach (var tableToArchive in tableList)
            {
                var tableName = tableToArchive.TableName;

                AddArchiveTableHasDataVariable(stringBuilder, indent, tableName, last);

                // Once the deferred price-mod conversion has completed, a second flag is emitted
                // for the "New" archive table as well as the flag for the original one.
                if (tableName == "LineItemPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemPriceMods))
                {
                    AddArchiveTableHasDataVariable(stringBuilder, indent, "LineItemPriceModsNew", last);
                }
                if (tableName == "LineItemCustomerPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemCustomerPriceMods))
                {
                    AddArchiveTableHasDataVariable(stringBuilder, indent, "LineItemCustomerPriceModsNew", last);
                }
            }

            stringBuilder.AppendLine(indent);

            // This inner TRY covers only the clean-up DELETEs. Its own CATCH returns -1 before any
            // copying starts, so a failed delete never leads to a partial copy.
            stringBuilder.AppendLine(indent + "-- For any archive tables with data, any existing data is cleared beforehand to avoid the possibility of error");
            stringBuilder.AppendLine(indent + "-- because of a conflict with existing data");

            stringBuilder.AppendLine(indent + "BEGIN TRY");

            IncreaseIndent(ref indent);

            foreach (var tableToArchive in tableList)
            {
                var tableName = tableToArchive.TableName;
                // tableVariableName only chooses which HasData flag guards the DELETE. The DELETE
                // itself still targets the base table tableName, even when the converted "New"
                // flag is the one tested.
                var tableVariableName = tableName;

                if (tableName == "LineItemPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemPriceMods))
                {
                    tableVariableName = "LineItemPriceModsNew";
                }
                else if (tableName == "LineItemCustomerPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemCustomerPriceMods))
                {
                    tableVariableName = "LineItemCustomerPriceModsNew";
                }

                stringBuilder.AppendLine(indent + "IF @" + tableVariableName + "HasData = 1");
                stringBuilder.AppendLine(indent + "BEGIN");

                IncreaseIndent(ref indent);

                string columnName;
                // Quotes is treated as its own parent, so its rows, and those of any table whose
                // ParentRelatedTable is "Quotes", are deleted by @QuoteID instead of through a
                // table variable.
                string parentTableName = tableName == "Quotes" ? "Quotes" : tableToArchive.ParentRelatedTable;
                string parentColumnName;

                // Picks the column to match and the column to read from the parent's ID list.
                // Converted price-mod tables and LineItemPromotions match on LineItemIDInt. Every
                // other table uses its own ColumnName against the parent's <Parent>ToRestoreID
                // key.
                if (tableName == "Quotes") 
                {
                    columnName = "QuoteID";
                    parentColumnName = null;
                }
                else if (tableName == "LineItemPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemPriceMods))
                {
                    columnName = "LineItemIDInt";
                    parentColumnName = "LineItemIDInt";
                }
                else if (tableName == "LineItemCustomerPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemCustomerPriceMods))
                {
                    columnName = "LineItemIDInt";
                    parentColumnName = "LineItemIDInt";
                }
                else if (tableName == "LineItemPromotions")
                {
                    columnName = "LineItemIDInt";
                    parentColumnName = "LineItemIDInt";
                }
                else
                {
                    // Example: a table with ParentRelatedTable "LineItems" and ColumnName, say,
                    // "LineItemID" yields "DELETE FROM [<table>] WHERE LineItemID IN (SELECT
                    // LineItemsToRestoreID FROM @LineItemsToRestore)".
                    columnName = tableToArchive.ColumnName;
                    parentColumnName = parentTableName + "ToRestoreID";
                }

                var cleanExisting = "DELETE FROM [" + tableName + "] WHERE ";

                // The IN branch reads a table variable that exists only for driving tables 1 to
                // index-1. ParentRelatedTable must therefore name Quotes or one of those tables,
                // or the generated procedure will not compile.
                if (parentTableName == "Quotes")
                    cleanExisting += columnName + " = @QuoteID";
                else
                    cleanExisting += columnName + " IN (SELECT " + parentColumnName + " FROM @" + parentTableName + "ToRestore)";

                stringBuilder.AppendLine(indent + cleanExisting);

                DecreaseIndent(ref indent);

                stringBuilder.AppendLine(indent + "END");
            }

            stringBuilder.AppendLine(indent + "END TRY");
            stringBuilder.AppendLine(indent + "BEGIN CATCH");

            IncreaseIndent(ref indent);

            // The output parameters are filled before logging, so the caller gets the original
            // error even though the INSERT below resets nothing they depend on.
            stringBuilder.AppendLine(indent + "SET @ErrorMessage = ERROR_MESSAGE()");
            stringBuilder.AppendLine(indent + "SET @ErrorLine = ERROR_LINE()");
            stringBuilder.AppendLine(indent + "SET @ErrorNumber = ERROR_NUMBER()");

            // The error row is written through the archive prefix, so it lands in the archive
            // database's ApplicationErrors table rather than the main one.
            stringBuilder.AppendLine(indent + "INSERT " + last + ".dbo.ApplicationErrors(UserName,ErrorNumber,ErrorSeverity,ErrorState,ErrorMessage,OccurrenceTime,Notes) VALUES (SUSER_SNAME(),ERROR_NUMBER(),ERROR_SEVERITY(),ERROR_STATE(),ERROR_MESSAGE(),GETDATE(),'Error restoring quote verifying existing data is not present')");
            stringBuilder.AppendLine(indent + "RETURN -1");

            DecreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "END CATCH");
            stringBuilder.AppendLine(indent);

            // These flags record whether each application lock is currently held, so the copy
            // block's CATCH releases only the locks that were taken. Each is set to 1 right after
            // sp_getapplock and back to 0 just before the matching release.
            stringBuilder.AppendLine(indent + "DECLARE @NeedReleaseUnitDrawingHashesLock BIT;");
            stringBuilder.AppendLine(indent + "DECLARE @NeedReleaseUnitConfigHashesLock BIT;");
            stringBuilder.AppendLine(indent + "SET @NeedReleaseUnitDrawingHashesLock = 0;");
            stringBuilder.AppendLine(indent + "SET @NeedReleaseUnitConfigHashesLock = 0;");
            stringBuilder.AppendLine(indent);

            stringBuilder.AppendLine(indent + "-- Copy the data from the archive database to the main database for any archive tables with data for the quote.");
            stringBuilder.AppendLine(indent + "-- This should succeed since any previously existing data for those tables for the quote was cleared.");

            // This TRY covers copying all listed tables and both hash tables. Its CATCH also
            // deletes the Quotes row for @QuoteID.
            stringBuilder.AppendLine(indent + "BEGIN TRY");

            IncreaseIndent(ref indent);

            foreach (var tableToArchive in tableList)
            {
                var tableName = tableToArchive.TableName;

                // The last argument is false for the base table and true for the extra "New"
                // table. When the deferred conversion has completed, both are emitted for the same
                // entry.
                AddArchiveTableHasDataHandling(stringBuilder, indent, tableName, BraberenOrFENMERODatabaseConnection, last, tableToArchive, false);

                if (tableName == "LineItemPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemPriceMods))
                {
                    AddArchiveTableHasDataHandling(stringBuilder, indent, "LineItemPriceModsNew", BraberenOrFENMERODatabaseConnection, last, tableToArchive, true);
                }
                else if (tableName == "LineItemCustomerPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemCustomerPriceMods))
                {
                    AddArchiveTableHasDataHandling(stringBuilder, indent, "LineItemCustomerPriceModsNew", BraberenOrFENMERODatabaseConnection, last, tableToArchive, true);
                }
            }

            stringBuilder.AppendLine(indent);
            // The two hash tables are not in tableList, so descriptors are built here with only
            // TableName and ColumnList set. ColumnList comes from the main database's schema as a
            // comma-separated list and serves both as the INSERT column list and, once prefixed,
            // as the SELECT list.
            var tableToArchivUnitConfigurationHahes = new TableToArchive();
            tableToArchivUnitConfigurationHahes.TableName = "UnitConfigurationHashes";
            tableToArchivUnitConfigurationHahes.ColumnList = TableToArchive.GetColumnList("UnitConfigurationHashes", false, BraberenOrFENMERODatabaseConnection);

            string tableToAchivColumnNames;
            TableToArchive tableToArchiveUnitDrawingHashes = new TableToArchive();
            tableToArchiveUnitDrawingHashes.TableName = "UnitDrawingHashes";
            tableToArchiveUnitDrawingHashes.ColumnList = TableToArchive.GetColumnList("UnitDrawingHashes", false, BraberenOrFENMERODatabaseConnection);

            stringBuilder.AppendLine(indent + "-- Try to get the lock to insert into unit configuration hashes table");
            stringBuilder.AppendLine(indent + "DECLARE @UnitConfigLockResult INT");
            // The lock is taken in Exclusive mode, so only one restore at a time can insert
            // hashes. It is owned by the session, so it must be released explicitly here and in the
            // CATCH.
            stringBuilder.AppendLine(indent + "EXEC @UnitConfigLockResult = sp_getapplock @Resource = 'UnitConfigurationHashesLock',@LockMode = 'Exclusive',@LockOwner = 'Session';");
            // The flag is raised even before the result is checked, so a failure anywhere after
            // this line makes the CATCH issue a release for this lock.
            stringBuilder.AppendLine(indent + "SET @NeedReleaseUnitConfigHashesLock = 1;");
            stringBuilder.AppendLine(string.Empty);
            stringBuilder.AppendLine(indent + "-- Make sure we successfully acquired the lock");
            // sp_getapplock returns 0 or 1 when the lock is granted and a negative value when it
            // is not. On a negative result the whole copy of configuration hashes is skipped, but
            // execution continues to the release statement.
            stringBuilder.AppendLine(indent + "IF @UnitConfigLockResult >= 0");
            stringBuilder.AppendLine(indent + "BEGIN");
            IncreaseIndent(ref indent);
            stringBuilder.AppendLine(indent + "-- Handle unit configurations");
            // Keyed on the (HashCode, Checksum) pair. The UNION below removes duplicate pairs
            // across its two SELECTs, which keeps the INSERT from violating this key.
            stringBuilder.AppendLine(indent + "DECLARE @UnitConfigurationHashes TABLE");
            stringBuilder.AppendLine(indent + "(");
            IncreaseIndent(ref indent);
            stringBuilder.AppendLine(indent + "HashCode CHAR(128),");
            stringBuilder.AppendLine(indent + "[Checksum] INT,");
            stringBuilder.AppendLine(indent + "SourceID BIGINT,");
            stringBuilder.AppendLine(indent + "PRIMARY KEY (HashCode,[Checksum])");
            DecreaseIndent(ref indent);
            stringBuilder.AppendLine(indent + ")");
            stringBuilder.AppendLine(indent);

            // Qualifies every column with the archive alias. For example, a ColumnList of
            // "ID,HashCode,[Checksum]" becomes "ID,UCHA.HashCode,UCHA.[Checksum]" after Replace,
            // then "UCHA.ID,UCHA.HashCode,UCHA.[Checksum]" after the prefix.
            tableToAchivColumnNames = tableToArchivUnitConfigurationHahes.ColumnList.Replace(",", ",UCHA.");
            tableToAchivColumnNames = "UCHA." + tableToAchivColumnNames;

            stringBuilder.AppendLine(indent + "--Find all unit config hash combinations used in the quote");
            stringBuilder.AppendLine(indent + "INSERT INTO @UnitConfigurationHashes (HashCode, [Checksum])");
            // Collects both the current and the original-order hash pairs from the archived line
            // item master rows. A row where either the code or its check digit is NULL is skipped.
            stringBuilder.AppendLine(indent + "(SELECT UnitConfigHashCode, UnitConfigHashCodeCheckDigit FROM " + last + ".dbo.AArchiveNewLineItemMaster WHERE ArchiveQuoteID = @ArchiveQuoteID AND UnitConfigHashCode IS NOT NULL AND UnitConfigHashCodeCheckDigit IS NOT NULL)");
            stringBuilder.AppendLine(indent + "UNION");
            stringBuilder.AppendLine(indent + "(SELECT OriginalUnitConfigHashCodeOrder, OriginalUnitConfigHashCodeCheckDigitOrder FROM " + last + ".dbo.AArchiveNewLineItemMaster WHERE ArchiveQuoteID = @ArchiveQuoteID AND OriginalUnitConfigHashCodeOrder IS NOT NULL AND OriginalUnitConfigHashCodeCheckDigitOrder IS NOT NULL)");
            stringBuilder.AppendLine(indent);

            stringBuilder.AppendLine(indent + "--skip hashes that are already present in the main database");
            // A LEFT JOIN filtered on a non-null right side works as a match test. It removes
            // pairs the main table already has, so only missing hashes are copied and no
            // duplicates are inserted.
            stringBuilder.AppendLine(indent + "DELETE UCHV");
            stringBuilder.AppendLine(indent + "FROM @UnitConfigurationHashes UCHV");
            stringBuilder.AppendLine(indent + "LEFT JOIN UnitConfigurationHashes UCHC ON UCHV.HashCode = UCHC.HashCode AND UCHV.[Checksum] = UCHC.[Checksum]");
            stringBuilder.AppendLine(indent + "WHERE UCHC.HashCode IS NOT NULL;");

            stringBuilder.AppendLine(indent);

            stringBuilder.AppendLine(indent + "--identify a single row for each hash to copy from the archive DB to the main DB ");
            // The archive may hold several rows for one pair. TOP 1 with no ORDER BY keeps one
            // arbitrary ID per pair, so exactly one source row is copied. A pair with no archive
            // row keeps a NULL SourceID and drops out at the INNER JOIN below.
            stringBuilder.AppendLine(indent + "UPDATE UCHV");
            stringBuilder.AppendLine(indent + "SET SourceID = (SELECT TOP 1 UCHA.ID FROM " + last + ".dbo.UnitConfigurationHashes UCHA WHERE UCHV.HashCode = UCHA.HashCode AND UCHV.[Checksum] = UCHA.[Checksum])");
            stringBuilder.AppendLine(indent + "FROM @UnitConfigurationHashes UCHV;");
            stringBuilder.AppendLine(indent);

            stringBuilder.AppendLine(indent + "--copy hash rows from the archive DB to the main DB");
            // IDENTITY_INSERT lets the archived ID values be written as they are. Only one table
            // per session may have it ON at a time, which is why it is switched OFF straight after
            // this INSERT and before the drawing-hash table turns it ON.
            stringBuilder.AppendLine(indent + "SET IDENTITY_INSERT UnitConfigurationHashes ON;");
            stringBuilder.AppendLine(indent + "INSERT INTO UnitConfigurationHashes (" + tableToArchivUnitConfigurationHahes.ColumnList + ")");
            stringBuilder.AppendLine(indent + "SELECT " + tableToAchivColumnNames);
            stringBuilder.AppendLine(indent + "FROM " + last + ".dbo.UnitConfigurationHashes UCHA");
            stringBuilder.AppendLine(indent + "INNER JOIN @UnitConfigurationHashes UCHV ON UCHV.SourceID = UCHA.ID;");
            stringBuilder.AppendLine(indent + "SET IDENTITY_INSERT UnitConfigurationHashes OFF;");
            DecreaseIndent(ref indent);
            stringBuilder.AppendLine(indent + "END");
            stringBuilder.AppendLine(string.Empty);
            stringBuilder.AppendLine(indent + "-- Release the lock so the next insert can occur");
            // The flag is cleared before the release, so an error raised after this point does not
            // make the CATCH try to release this lock again.
            stringBuilder.AppendLine(indent + "SET @NeedReleaseUnitConfigHashesLock = 0;");
            stringBuilder.AppendLine(indent + "EXEC sp_releaseapplock @Resource = 'UnitConfigurationHashesLock',@LockOwner = 'Session';");
            stringBuilder.AppendLine(string.Empty);

            // The drawing hashes follow the same pattern under a separate lock. The configuration
            // lock has already been released, so this procedure never holds both locks at once.
            stringBuilder.AppendLine(indent + "-- Try to get the lock to insert into unit drawing hashes table");
            stringBuilder.AppendLine(indent + "DECLARE @DrawingLockResult INT");
            stringBuilder.AppendLine(indent + "EXEC @DrawingLockResult = sp_getapplock @Resource = 'UnitDrawingHashesLock',@LockMode = 'Exclusive',@LockOwner = 'Session';");
            stringBuilder.AppendLine(indent + "SET @NeedReleaseUnitDrawingHashesLock = 1;");
            stringBuilder.AppendLine(string.Empty);
            stringBuilder.AppendLine(indent + "-- Make sure we successfully acquired the lock");
            stringBuilder.AppendLine(indent + "IF @DrawingLockResult >= 0");
            stringBuilder.AppendLine(indent + "BEGIN");
            IncreaseIndent(ref indent);
            stringBuilder.AppendLine(indent);
            stringBuilder.AppendLine(indent + "-- Handle unit drawings");
            stringBuilder.AppendLine(indent + "DECLARE @UnitDrawingHashes TABLE");
            stringBuilder.AppendLine(indent + "(");
            IncreaseIndent(ref indent);
            stringBuilder.AppendLine(indent + "HashCode CHAR(128),");
            stringBuilder.AppendLine(indent + "[Checksum] INT,");
            stringBuilder.AppendLine(indent + "SourceID BIGINT,");
            stringBuilder.AppendLine(indent + "PRIMARY KEY (HashCode,[Checksum])");
            DecreaseIndent(ref indent);
            stringBuilder.AppendLine(indent + ")");
            stringBuilder.AppendLine(indent);

            tableToAchivColumnNames = tableToArchiveUnitDrawingHashes.ColumnList.Replace(",", ",UDHA.");
            tableToAchivColumnNames = "UDHA." + tableToAchivColumnNames;

            stringBuilder.AppendLine(indent + "--Find all drawing hash combinations used in the quote");
            stringBuilder.AppendLine(indent + "INSERT INTO @UnitDrawingHashes (HashCode, [Checksum])");
            // Drawing hash pairs are gathered from four archived tables. UNION merges them into
            // one set of distinct pairs, and rows with a NULL code or check digit are left out.
            stringBuilder.AppendLine(indent + "(SELECT UnitDrawingHashCode,UnitDrawingHashCodeCheckDigit FROM " + last + ".dbo.AArchiveNewLineItemMaster WHERE ArchiveQuoteID = @ArchiveQuoteID AND UnitDrawingHashCode IS NOT NULL AND UnitDrawingHashCodeCheckDigit IS NOT NULL)");
            stringBuilder.AppendLine(indent + "UNION");
            stringBuilder.AppendLine(indent + "(SELECT UnitDrawingHashCode,UnitDrawingHashCodeCheckDigit FROM " + last + ".dbo.AArchiveNewLineItems WHERE ArchiveQuoteID = @ArchiveQuoteID AND UnitDrawingHashCode IS NOT NULL AND UnitDrawingHashCodeCheckDigit IS NOT NULL)");
            stringBuilder.AppendLine(indent + "UNION");
            stringBuilder.AppendLine(indent + "(SELECT UnitDrawingHashCode,UnitDrawingHashCodeCheckDigit FROM " + last + ".dbo.AArchiveNewLineItemMasterAdditionalDrawings WHERE ArchiveQuoteID = @ArchiveQuoteID AND UnitDrawingHashCode IS NOT NULL AND UnitDrawingHashCodeCheckDigit IS NOT NULL)");
            stringBuilder.AppendLine(indent + "UNION");
            stringBuilder.AppendLine(indent + "(SELECT UnitDrawingHashCode,UnitDrawingHashCodeCheckDigit FROM " + last + ".dbo.AArchiveNewLineItemAdditionalDrawings WHERE ArchiveQuoteID = @ArchiveQuoteID AND UnitDrawingHashCode IS NOT NULL AND UnitDrawingHashCodeCheckDigit IS NOT NULL)");
            stringBuilder.AppendLine(indent);

            stringBuilder.AppendLine(indent + "--skip hashes that are already present in the main database");
            stringBuilder.AppendLine(indent + "DELETE UDHV");
            stringBuilder.AppendLine(indent + "FROM @UnitDrawingHashes UDHV");
            stringBuilder.AppendLine(indent + "LEFT JOIN UnitDrawingHashes UDHC ON UDHV.HashCode = UDHC.HashCode AND UDHV.[Checksum] = UDHC.[Checksum]");
            stringBuilder.AppendLine(indent + "WHERE UDHC.HashCode IS NOT NULL;");
            stringBuilder.AppendLine(indent);
            stringBuilder.AppendLine(indent + "--identify a single row for each hash to copy from the archive DB to the main DB ");
            stringBuilder.AppendLine(indent + "UPDATE UDHV");
            // As with configuration hashes, this keeps one arbitrary archive ID per missing pair.
            // Pairs without a matching archive row keep a NULL SourceID and are not copied.
            stringBuilder.AppendLine(indent + "SET SourceID = (SELECT TOP 1 UDHA.ID FROM " + last + ".dbo.UnitDrawingHashes UDHA WHERE UDHV.HashCode = UDHA.HashCode AND UDHV.[Checksum] = UDHA.[Checksum])");
            stringBuilder.AppendLine(indent + "FROM @UnitDrawingHashes UDHV;");
            stringBuilder.AppendLine(indent);

            stringBuilder.AppendLine(indent + "--copy hash rows from the archive DB to the main DB");
            stringBuilder.AppendLine(indent + "SET IDENTITY_INSERT UnitDrawingHashes ON;");
            stringBuilder.AppendLine(indent + "INSERT INTO UnitDrawingHashes (" + tableToArchiveUnitDrawingHashes.ColumnList + ")");
            stringBuilder.AppendLine(indent + "SELECT " + tableToAchivColumnNames);
            stringBuilder.AppendLine(indent + "FROM " + last + ".dbo.UnitDrawingHashes UDHA");
            stringBuilder.AppendLine(indent + "INNER JOIN @UnitDrawingHashes UDHV ON UDHV.SourceID = UDHA.ID;");
            stringBuilder.AppendLine(indent + "SET IDENTITY_INSERT UnitDrawingHashes OFF;");

            DecreaseIndent(ref indent);
            stringBuilder.AppendLine(indent + "END");
            stringBuilder.AppendLine(string.Empty);
            stringBuilder.AppendLine(indent + "-- Release the lock so the next insert can occur");
            stringBuilder.AppendLine(indent + "SET @NeedReleaseUnitDrawingHashesLock = 0;");
            stringBuilder.AppendLine(indent + "EXEC sp_releaseapplock @Resource = 'UnitDrawingHashesLock',@LockOwner = 'Session';");
            stringBuilder.AppendLine(string.Empty);

            // Closes the indent opened for the copy TRY, so the END TRY lines up with its BEGIN
            // TRY.
            DecreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "END TRY");
            stringBuilder.AppendLine(indent + "BEGIN CATCH");

            IncreaseIndent(ref indent);

            // Locks owned by the session survive the error that reached this CATCH, so any lock
            // still marked as held is released here before the procedure returns.
            stringBuilder.AppendLine(indent + "IF @NeedReleaseUnitDrawingHashesLock = 1 EXEC sp_releaseapplock @Resource = 'UnitDrawingHashesLock', @LockOwner = 'Session';");
            stringBuilder.AppendLine(indent + "IF @NeedReleaseUnitConfigHashesLock = 1 EXEC sp_releaseapplock @Resource = 'UnitConfigurationHashesLock', @LockOwner = 'Session';");
            stringBuilder.AppendLine(string.Empty);
            //If exception occurs then delete quote and records from quote, so that the screen won't navigate to locator but will come back to search.
            stringBuilder.AppendLine(indent + "DELETE FROM Quotes WHERE QuoteID = @QuoteID");

            stringBuilder.AppendLine(indent + "SET @ErrorMessage = ERROR_MESSAGE()");
            stringBuilder.AppendLine(indent + "SET @ErrorLine = ERROR_LINE()");
            stringBuilder.AppendLine(indent + "SET @ErrorNumber = ERROR_NUMBER()");

            // The note text in each logged row tells apart the three CATCH blocks: clean-up, copy
            // and the outer block.
            stringBuilder.AppendLine(indent + "INSERT " + last + ".dbo.ApplicationErrors(UserName,ErrorNumber,ErrorSeverity,ErrorState,ErrorMessage,OccurrenceTime,Notes) VALUES (SUSER_SNAME(),ERROR_NUMBER(),ERROR_SEVERITY(),ERROR_STATE(),ERROR_MESSAGE(),GETDATE(),'Error restoring quote data')");

            stringBuilder.AppendLine(indent + "RETURN -1");

            DecreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "END CATCH");
            stringBuilder.AppendLine(indent);

            stringBuilder.AppendLine(indent + "-- remove from search table");
            // Removing the search row is what the existence check at the start tests, so running
            // the procedure again for the same quote returns -1 with the "not present" message.
            stringBuilder.AppendLine(indent + "DELETE FROM [dbo]." + searchTablePrefix + " WHERE QuoteID = @QuoteID");

            stringBuilder.AppendLine(indent);

            stringBuilder.AppendLine(indent + "-- mark the quote as restored");
            // This is reached only after the copy block succeeds, because every CATCH above
            // returns -1.
            stringBuilder.AppendLine(indent + "UPDATE Quotes SET ArchiveRestoreDate = GETDATE() WHERE QuoteID = @QuoteID");

            stringBuilder.AppendLine(indent);

            stringBuilder.AppendLine(indent + "-- remove the data from the archive database");

            // The archive rows are deleted only after the main-database copy has succeeded. This
            // loop follows the same list order and the same "New" variants as the copy loop. A
            // failure here falls to the outer CATCH.
            foreach (var tableToArchive in tableList)
            {
                var tableName = tableToArchive.TableName;

                AddArchiveTableDeletionStatement(stringBuilder, indent, last, tableName);

                if (tableName == "LineItemPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemPriceMods))
                {
                    AddArchiveTableDeletionStatement(stringBuilder, indent, last, "LineItemPriceModsNew");
                }
                else if (tableName == "LineItemCustomerPriceMods" && HasDeferredConversionCompleted(DeferredConversion.LineItemCustomerPriceMods))
                {
                    AddArchiveTableDeletionStatement(stringBuilder, indent, last, "LineItemCustomerPriceModsNew");
                }
            }

            stringBuilder.AppendLine(indent);

            DecreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "END TRY");
            stringBuilder.AppendLine(indent + "BEGIN CATCH");

            IncreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "SET @ErrorMessage = ERROR_MESSAGE()");
            stringBuilder.AppendLine(indent + "SET @ErrorLine = ERROR_LINE()");
            stringBuilder.AppendLine(indent + "SET @ErrorNumber = ERROR_NUMBER()");

            stringBuilder.AppendLine(indent + "INSERT " + last + ".dbo.ApplicationErrors(UserName,ErrorNumber,ErrorSeverity,ErrorState,ErrorMessage,OccurrenceTime,Notes) VALUES (SUSER_SNAME(),ERROR_NUMBER(),ERROR_SEVERITY(),ERROR_STATE(),ERROR_MESSAGE(),GETDATE(),'Error in PerformDataRestorationNew')");
            stringBuilder.AppendLine(indent + "RETURN -1");

            DecreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "END CATCH");

            // The generated procedure returns 0 on success and -1 from every handled failure, with
            // the details in the output parameters.
            stringBuilder.AppendLine(indent + "RETURN 0");

            DecreaseIndent(ref indent);

            stringBuilder.AppendLine(indent + "END");

            // Only the script text is returned. This method does not execute it; its own database
            // work is limited to reads that shape the text, such as the search-table check and the
            // table and column lists.
            return stringBuilder.ToString();
        }

        /// <summary>
        /// Appends two spaces, so each nesting level of the generated SQL is indented by two.
        /// </summary>
        private void IncreaseIndent(ref string Indent)
        {
            Indent += "  ";
        }

        /// <summary>
        /// Removes the last two characters. Called on a string shorter than two characters,
        /// Substring throws ArgumentOutOfRangeException, so each call must follow a matching
        /// IncreaseIndent.
        /// </summary>
        private void DecreaseIndent(ref string Indent)
        {
            Indent = Indent.Substring(0, Indent.Length - 2);
        }

        /// <summary>
        /// Checks to see if the specified credit memo type is used by any credit memos
        /// </summary>
        /// <param name="CreditMemoTypeID">The ID of the credit memo type to check for</param>
        public override bool IsUsedCreditMemoType(Guid CreditMemoTypeID)
        {
            //check to see if this is used by any credit memos
            String strSQL = "Select 1 FROM CreditMemos WHERE CreditMemoTypeID = @CreditMemoTypeID"; 
            // Read returns true as soon as one matching row exists, so the result is true when at
            // least one credit memo uses the type.
            bool isUsed = false;

            // A new connection is opened from sDataBaseLocation for each call, and the using
            // blocks close it when the method returns.
            using (SqlConnection sqlConnection = new SqlConnection(this.sDataBaseLocation))
            {
      
                // open session to the databse
                sqlConnection.Open();

                using (SqlCommand sqlCommand = new SqlCommand(strSQL, sqlConnection))
                {
                    // The ID is sent as a typed uniqueidentifier parameter rather than being
                    // concatenated into the SQL.
                    sqlCommand.Parameters.Add("@CreditMemoTypeID", SqlDbType.UniqueIdentifier).Value = CreditMemoTypeID;

                    // execute the statement
                    using (SqlDataReader myReader = sqlCommand.ExecuteReader())
                    {
                        isUsed = myReader.Read();
                    }
                }
            }

            return isUsed;
        }

        /// <summary>
        /// Saves/Updates the specified CreditMemoType
        /// </summary>
        /// <param name="creditMemoType">The CreditMemoType to persist</param>
        /// <returns>True-indicates save was successful, otherwise False.</returns>
        public override bool SaveCreditMemoType(TormeVex.CreditMemoType creditMemoType)
        {
            // Any exception in the block, from the database write or from the sync message, is
            // swallowed and reported only as false.
            bool bIsSuccess = true;

            try
            {
                string strQuery;

                //see if this is a new credit memo type
                if (creditMemoType.ID == Guid.Empty)
                {
                    //generate an id for the new credit memo type
                    creditMemoType.ID = Guid.NewGuid();

                    // An ID of Guid.Empty is the "new" marker. The passed object is given its new
                    // ID before the INSERT runs, so the caller sees that ID even if the save later
                    // fails.
                    strQuery = " INSERT INTO [CreditMemoType] ([ID], [Name]) VALUES(@ID, @Name) ";
                }
                else
                {
                    // An update that matches no row raises no error, so the method still returns
                    // true in that case.
                    strQuery = " Update [CreditMemoType] Set [Name]=@Name Where ID=@ID ";
                }

                using (SqlConnection sqlConnection = GetSqlConnection())
                using (SqlCommand sqlCommand = CreateCommand(sqlConnection, strQuery, CommandType.Text))
                {
                
                    CreateParams(sqlCommand, "@ID", SqlDbType.UniqueIdentifier, creditMemoType.ID);
                    CreateParams(sqlCommand, "@Name", SqlDbType.NVarChar, creditMemoType.Name);

                    sqlCommand.ExecuteNonQuery();
                }

                // The sync message is sent only after the database write. If it throws, the method
                // returns false even though the row was already saved.
                if (this.AppConfig != null && this.AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
                {
                    // The payload is an anonymous object with properties Value1 (the ID) and
                    // Value2 (the name), serialized as indented JSON, for example {"Value1":
                    // "<id>", "Value2": "Net 30"}.
                    var payload = JsonConvert.SerializeObject(new { Value1 = creditMemoType.ID, Value2 = creditMemoType.Name }, new JsonSerializerSettings
                    {
                        Formatting = Newtonsoft.Json.Formatting.Indented
                    });
                    // Sent with POST, keyed by the ID's string form, for inserts and updates
                    // alike.
                    SendUpdateMessage(TormeVex.SeparationMode.ApiMessageKeyType.CreditMemoType, creditMemoType.ID.ToString(), "fenmero/v1/creditmemotype", payload, "POST");
                }
            }
            catch (Exception)
            {
                //there was a problem saving the credit memo type
                bIsSuccess = false;
            }
            return bIsSuccess;
        }

        /// <summary>
        /// Deletes the specified creditMemoType
        /// </summary>
        /// <param name="creditMemoTypeID">The creditMemoType to delete</param>
        public override bool DeleteCreditMemoType(Guid creditMemoTypeID)
        {
            // Follows the same pattern as the save: any exception makes the result false,
            // including one from the sync message sent after the DELETE.
            bool bIsSuccess = true;

            try
            {


                using (SqlConnection sqlConnection = GetSqlConnection())
                using (SqlCommand sqlCommand = CreateCommand(sqlConnection, " Delete From [CreditMemoType] Where ID=@ID ", CommandType.Text))
                {                   
                    CreateParams(sqlCommand, "@ID", SqlDbType.UniqueIdentifier, creditMemoTypeID);
                    // Deleting an ID that does not exist affects no rows and still counts as
                    // success.
                    sqlCommand.ExecuteNonQuery();
                }

                if (this.AppConfig != null && this.AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
                {
                    // The delete message puts the ID both in the message key and at the end of the
                    // endpoint path.
                    SendDeleteMessage(TormeVex.SeparationMode.ApiMessageKeyType.CreditMemoType, creditMemoTypeID.ToString(), "fenmero/v1/creditmemotype/" + creditMemoTypeID.ToString());
                }
            }
            catch (Exception)
            {
                bIsSuccess = false;
            }

            return bIsSuccess;
        }

        /// <summary>
        /// Get all the CreditMemoTypes as a table
        /// </summary>  
        /// <param name="IncludeNew">Determines if the empty list should be included or not.</param>      
        public override DataTable GetAllCreditMemoType(bool IncludeNew)
        {
            // With IncludeNew, a placeholder row with ID Guid.Empty and an empty Name is added by
            // UNION. SQL Server converts the string literal to uniqueidentifier to match the table
            // column. UNION also removes duplicate rows, and with no ORDER BY the row order is not
            // fixed.
            string strQuery = string.Empty;
            DataTable ds = new DataTable();

            if (IncludeNew)
            {
                strQuery = " Select '" + System.Guid.Empty.ToString() + "' AS ID, '' AS Name " + 
                           "  Union " +
                           "Select CreditMemoType.ID, CreditMemoType.Name From CreditMemoType With(NoLock) ";
            }
            else
            {
                strQuery = " Select CreditMemoType.ID, CreditMemoType.Name From CreditMemoType With(NoLock) ";
            }
            
            using (SqlConnection sqlConnection = new SqlConnection(this.sDataBaseLocation))
            {
                // open session to the databse
                sqlConnection.Open();

                // Fill loads the result rows and their columns into the new DataTable. An empty
                // table still yields a DataTable with the columns and no rows.
                using (SqlCommand cmd = new SqlCommand(strQuery, sqlConnection))
                {
                    // feed it to a SQLDataAdapter
                    SqlDataAdapter sda = new SqlDataAdapter(cmd);

                    // fill the dataset
                    sda.Fill(ds);
                }
            }

            return ds;
        }

        /// <summary>
        /// Get all the CreditMemoTypes as a table
        /// </summary>        
        public override DataTable GetAllCreditMemoType()
        {
            // This overload never includes the placeholder row.
            return GetAllCreditMemoType(false);
        }

        /// <summary>
        /// Gets the specified creditMemoType type
        /// </summary>
        /// <param name="CreditMemoTypeID">The ID of the creditMemoType to query for</param>
        /// <returns>The requested creditMemoType or empty if not found</returns>
        public override TormeVex.CreditMemoType GetCreditMemoType(Guid CreditMemoTypeID)
        {
            string strQuery = string.Empty;
            // When no row matches, this freshly constructed object is returned unchanged, so
            // callers detect "not found" from its default values.
            TormeVex.CreditMemoType creditMemoType = new TormeVex.CreditMemoType();
            strQuery = " Select * From CreditMemoType With(NoLock) Where ID=@ID";
            
            using (SqlConnection sqlConnection = new SqlConnection(this.sDataBaseLocation))
            {
                // open session to the databse
                sqlConnection.Open();

                using (SqlCommand sqlCommand = new SqlCommand(strQuery, sqlConnection))
                {
                    sqlCommand.Parameters.Add("@ID", SqlDbType.UniqueIdentifier).Value = CreditMemoTypeID;

                    // execute the statement
                    using (SqlDataReader myReader = sqlCommand.ExecuteReader())
                    {
                        //build the credit memo type object
                        if (myReader.Read())
                        {
                            creditMemoType.ID = (Guid)myReader["ID"];
                            // The direct cast throws InvalidCastException if Name is NULL in the
                            // database.
                            creditMemoType.Name = (string)myReader["Name"];
                        }
                    }
                }
            }

            return creditMemoType;
        }

        /// <summary>
        /// Gets the vendor of the specified purchase order
        /// </summary>
        /// <param name="POID">The ID of the purchase order</param>
        /// <param name="schedulerDataBaseLocation">Connection string to the scheduler database</param>
        /// <returns>The vendor ID or empty if not found</returns>
        public override Guid GetVendorID(Guid POID, string schedulerDataBaseLocation)
        {
            // The lock serializes every call that locks m_oLockObject on this instance, so the
            // whole connect-and-query sequence runs one thread at a time.
            lock (m_oLockObject)
            {
                Guid vendorID = Guid.Empty;

                using (SqlConnection sqlConnection = new SqlConnection())
                {
                    // This method connects with the scheduler connection string passed in, not
                    // with sDataBaseLocation.
                    sqlConnection.ConnectionString = schedulerDataBaseLocation;

                    // open session to the databse
                    sqlConnection.Open();

                    using (SqlCommand sqlCommand = new SqlCommand("SELECT VendorID FROM PurchaseOrder WHERE PurchaseOrderID = @PurchaseOrderID", sqlConnection))
                    {
                        sqlCommand.CommandTimeout = CommandTimeOut;
                        sqlCommand.CommandType = CommandType.Text;
                        sqlCommand.Parameters.Add("@PurchaseOrderID", SqlDbType.UniqueIdentifier).Value = POID;

                        // execute the statement
                        using (SqlDataReader myReader = sqlCommand.ExecuteReader())
                        {
                            // A missing purchase order and a NULL VendorID both leave the result
                            // at Guid.Empty.
                            if (myReader.Read() && myReader["VendorID"] != DBNull.Value)
                            {
                                vendorID = (Guid)myReader["VendorID"];
                            }
                        }
                    }
                }

                return vendorID;
            }
        }
    }
}
