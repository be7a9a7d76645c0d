/*
 * Reads line item and archive data through ADO.NET, and restores an archived quote into the live
 * database. RestoreQuoteFromArchive first asks the live database, through GetArchiveDatabaseName,
 * which archive database holds the quote and which live and archive IDs it maps to. If no archive
 * quote ID comes back, it runs PerformDataRestoration on the archive connection. Otherwise it
 * builds a restoration procedure named per thread or per session, runs it on the live connection,
 * and may drop it afterwards. The private helpers append T-SQL text to a StringBuilder: a HasData
 * flag per archive table, an IF block around that table's inserts, and the INSERT ... SELECT from
 * its AArchiveNew table.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Text;
using System.Xml;

using TormeVex;
using TormeVex.Quotation;
using TormeVex.SeparationMode;
using Newtonsoft.Json;

using ZALDETIA.IDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Public Methods

        /// <summary>
        /// Returns true as soon as one lineitemMaster row names the given ID as its parent. Only
        /// the first row is read, so the result says whether children exist, not how many. It opens
        /// its own connection from sDataBaseLocation rather than using GetSqlConnection.
        /// </summary>
        public override bool LineItemMasterHasChildren(Guid lineItemMasterID)
        {
            bool found = false;
            using (SqlConnection sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = sDataBaseLocation;
                sqlConnection.Open();

                SqlCommand sqlCommand = new SqlCommand(
                    "select 1 from lineitemMaster where ParentLineItemMasterID = @LineItemMasterID",
                    sqlConnection);
                SqlParameter sqlParameter = new SqlParameter("@LineItemMasterID", System.Data.SqlDbType.UniqueIdentifier);
                sqlParameter.Value = lineItemMasterID;
                sqlCommand.Parameters.Add(sqlParameter);
                using (SqlDataReader DataRead = sqlCommand.ExecuteReader())
                {
                    if (DataRead.Read())
                    {
                        found = true;
                    }
                }
            }
            return found;
        }
        #endregion

        #region Private Methods
        /// <summary>
        /// Collects the LineItemIDs of every descendant of lineItem, depth-first in pre-order,
        /// without lineItem's own ID. Take a parent P with children C1 and C2, where C1 has child
        /// G: the result is C1, G, C2. Each level builds its own list and copies it into the
        /// caller's list, and the recursion goes as deep as the tree.
        /// </summary>
        private List<Guid> ProcessChild(clsLineItem lineItem)
        {
            List<Guid> children = new List<Guid>();

            foreach (clsLineItem child in lineItem.LineItems)
            {
                children.Add(child.LineItemID);
                children.AddRange(ProcessChild(child));
            }

            return children;
        }
        #endregion

        #region Archive Methods
        /// <summary>
        /// Calls the GetArchivedQuoteNumber stored procedure and returns the first column of its
        /// first row. An empty string comes back both when no row is returned and when that value
        /// is NULL, so callers cannot tell those two cases apart.
        /// </summary>
        public override string GetArchiveQuoteNumber(Guid QuoteID)
        {
            string sArchiveQuoteNumber = string.Empty;
            using (SqlConnection sqlConnection = GetSqlConnection())
            {
                SqlCommand sqlCommand = new SqlCommand("GetArchivedQuoteNumber", sqlConnection) { CommandType = System.Data.CommandType.StoredProcedure };
                SqlParameter sqlParameter = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
                sqlParameter.Value = QuoteID;
                sqlCommand.Parameters.Add(sqlParameter);
                SqlDataReader DataRead = sqlCommand.ExecuteReader();
                if (DataRead.Read() && !DataRead.IsDBNull(0))
                {
                    sArchiveQuoteNumber = DataRead.GetString(0);
                }
            }
            return sArchiveQuoteNumber;
        }

        /// <summary>
        /// Returns false without touching the database when the archive configuration or its
        /// connection string is missing, or when QuoteNumber is null or empty. A ThreadID marks a
        /// batch caller. It changes the name of the generated procedure, keeps the procedure for
        /// reuse and suppresses the sync message. It also needs
        /// DatabasesWithStoredProcedureAlreadyGenerated to be non-null; without a ThreadID that
        /// list is never read.
        /// </summary>
        public override bool RestoreQuoteFromArchive(string QuoteNumber, int? ThreadID, List<string> DatabasesWithStoredProcedureAlreadyGenerated)
        {
            bool bSuccess = false;
            Guid QuoteID = Guid.Empty;
            if (m_oArchiveConfiguration != null &&
                !String.IsNullOrEmpty(m_oArchiveConfiguration.ArchiveConnectionString) &&
                QuoteNumber != null && QuoteNumber.Length > 0)
            {
                SqlConnection oArchiveConn = null;
                string sArchiveBraberenDatabase = string.Empty;
                string sArchiveDatabaseName;
                string[] archiveConnComponents;

                // Parse the database name and server out of the archive connection string
                sArchiveDatabaseName = string.Empty;
                // The connection string is lowercased before splitting, so the extracted name is
                // lowercase. A component matches only if it begins exactly with database= or
                // initial catalog=. For Server=S;Initial Catalog=ArchDb the name is archdb, while
                // a component with a space before the key does not match.
                archiveConnComponents = this.m_oArchiveConfiguration.ArchiveConnectionString.ToLower().Split(new char[] { ';' });
                foreach (string component in archiveConnComponents)
                {
                    if (component.StartsWith("database=") || component.StartsWith("initial catalog="))
                    {
                        sArchiveDatabaseName = component.Substring(component.IndexOf('=') + 1);
                        break;
                    }
                }
                QuoteID = Guid.Empty;
                // ArchiveQuoteID stays 0 unless the lookup below returns one, and 0 later selects
                // the PerformDataRestoration path.
                long ArchiveQuoteID = 0;

                ///////////////////////////////////////////////
                // First execute the stored procedure that will determine which (if any) the database was archived into.
                if (!string.IsNullOrEmpty(sArchiveDatabaseName))
                {
                    // The lookup runs on the live connection from GetSqlConnection, not on the
                    // archive connection. It passes the parsed archive database name, plus the
                    // linked server name only when one is configured.
                    using (oArchiveConn = GetSqlConnection())
                    {
                        using (SqlCommand sqlCommand = new SqlCommand("GetArchiveDatabaseName", oArchiveConn))
                        {
                            sqlCommand.CommandType = System.Data.CommandType.StoredProcedure;
                            sqlCommand.Parameters.AddWithValue("@QuoteNumber", QuoteNumber);
                            sqlCommand.Parameters.AddWithValue("@ArchiveDatabase", sArchiveDatabaseName);
                            if (!string.IsNullOrEmpty(m_oArchiveConfiguration.ArchiveServerName))
                            {
                                sqlCommand.Parameters.AddWithValue("@ArchiveLinkServer", m_oArchiveConfiguration.ArchiveServerName);
                            }
                            // Three output parameters carry the results; the name is capped at 128
                            // characters, the length of a SQL Server identifier.
                            SqlParameter retDBNameParam = new SqlParameter("@ArchiveDatabaseName", System.Data.SqlDbType.NVarChar, 128);
                            retDBNameParam.Direction = System.Data.ParameterDirection.Output;
                            sqlCommand.Parameters.Add(retDBNameParam);

                            SqlParameter retQuoteIDParam = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
                            retQuoteIDParam.Direction = System.Data.ParameterDirection.Output;
                            sqlCommand.Parameters.Add(retQuoteIDParam);

                            SqlParameter retArchiveQuoteIDParam = new SqlParameter("@ArchiveQuoteID", System.Data.SqlDbType.BigInt);
                            retArchiveQuoteIDParam.Direction = System.Data.ParameterDirection.Output;
                            sqlCommand.Parameters.Add(retArchiveQuoteIDParam);

                            sqlCommand.ExecuteNonQuery();
                            // Output values that come back NULL leave QuoteID as Guid.Empty and
                            // ArchiveQuoteID as 0.
                            if (retQuoteIDParam.Value != null && retQuoteIDParam.Value != DBNull.Value)
                            {
                                QuoteID = (Guid)retQuoteIDParam.Value;
                            }
                            if (retArchiveQuoteIDParam.Value != null && retArchiveQuoteIDParam.Value != DBNull.Value)
                            {
                                ArchiveQuoteID = Convert.ToInt64(retArchiveQuoteIDParam.Value);
                            }

                            if (retDBNameParam.Value != DBNull.Value)
                            {
                                sArchiveBraberenDatabase = retDBNameParam.Value.ToString();
                            }
                            else
                            {
                                // This should NOT happen. The stored procedure should always return a DB name because we are passing in the config DB name if it can't find
                                // a matching archive database.
                                sArchiveBraberenDatabase = m_oArchiveConfiguration.ArchiveBraberenDatabase;
                                // The configured default is only a fallback here, and it must be
                                // set: an empty value aborts the restore with an exception before
                                // anything is written.
                                if (string.IsNullOrEmpty(sArchiveBraberenDatabase))
                                {
                                    throw new Exception("The ArchiveFENMERODatabase configuration setting for the default archive database is not present. Contact your system administrator.");
                                }
                            }
                        }
                    }
                }

                oArchiveConn = null;
                ///////////////////////////////////////////////

                ///////////////////////////////////////////////
                // Perform the data restoration using the data returned by the stored procedure above
                if (ArchiveQuoteID == 0 || !string.IsNullOrEmpty(sArchiveBraberenDatabase))
                {
                    // Restoration runs when no archive quote ID came back, or when an archive
                    // database name is known. If no database name was parsed at all,
                    // ArchiveQuoteID is still 0 and the PerformDataRestoration path is taken. This
                    // connection uses the archive connection string directly and is opened here.
                    using (oArchiveConn = new SqlConnection(m_oArchiveConfiguration.ArchiveConnectionString))
                    {
                        oArchiveConn.Open();
                        // First we have to insert the quote data into the live DB. We can't just insert the data from the archive, because auto-generated IDs and such will just get
                        // copied verbatim. So, we call this stored proc within the application DB which will generate the data inside there, returning us the new ArchiveQuoteID
                        // (same as what we already have above), the live Quote ID (from the LiveConfigurations table), and the Live config ID (from the LiveConfigurations table).
                        if (ArchiveQuoteID == 0)
                        {
                            // Unlike the rest of this method, these values come from
                            // AppConfig.ArchiveConfiguraton, not m_oArchiveConfiguration. All four
                            // archive database parameters get the same ArchiveBraberenDatabase
                            // value, and all four live database parameters get BraberenDatabase.
                            SqlCommand sqlCommand = new SqlCommand("PerformDataRestoration", oArchiveConn);
                            sqlCommand.Parameters.AddWithValue("@ArchiveSchedulerDatabaseName", AppConfig.ArchiveConfiguraton.ArchiveBraberenDatabase);
                            sqlCommand.Parameters.AddWithValue("@ArchiveInventoryDatabaseName", AppConfig.ArchiveConfiguraton.ArchiveBraberenDatabase);
                            sqlCommand.Parameters.AddWithValue("@ArchiveBraberenDatabaseName", AppConfig.ArchiveConfiguraton.ArchiveBraberenDatabase);
                            sqlCommand.Parameters.AddWithValue("@ArchiveFENMERODatabaseName", AppConfig.ArchiveConfiguraton.ArchiveBraberenDatabase);
                            sqlCommand.Parameters.AddWithValue("@SchedulerDatabase", AppConfig.ArchiveConfiguraton.BraberenDatabase);
                            sqlCommand.Parameters.AddWithValue("@InventoryDatabase", AppConfig.ArchiveConfiguraton.BraberenDatabase);
                            sqlCommand.Parameters.AddWithValue("@BraberenDatabase", AppConfig.ArchiveConfiguraton.BraberenDatabase);
                            sqlCommand.Parameters.AddWithValue("@FENMERODatabase", AppConfig.ArchiveConfiguraton.BraberenDatabase);
                            sqlCommand.Parameters.AddWithValue("@QuoteNumber", QuoteNumber);
                            sqlCommand.Parameters.AddWithValue("@LiveLinkedServer", AppConfig.ArchiveConfiguraton.SourceServerName);
                            sqlCommand.Parameters.AddWithValue("@ArchiveLinkedServer", AppConfig.ArchiveConfiguraton.ArchiveServerName);
                            sqlCommand.Parameters.Add("@return_value", System.Data.SqlDbType.Int).Direction = System.Data.ParameterDirection.ReturnValue;
                            sqlCommand.CommandType = System.Data.CommandType.StoredProcedure;
                            // 300 seconds, ten times the 30-second SqlCommand default.
                            sqlCommand.CommandTimeout = 300;
                            sqlCommand.ExecuteNonQuery();

                            // Only a return value of -1 counts as failure; any other value marks
                            // success.
                            if (sqlCommand.Parameters["@return_value"].Value.ToString() == "-1")
                            {
                                throw new ApplicationException("An error occurred while running the PerformDataRestoration stored procedure.  Contact FENMERO Support for assistance.");
                            }
                            bSuccess = true;
                        }

                        // If we have the ArchiveQuoteID (which means we found a match in the archive DB), then we restore all the child tables using this stored proc, which restores
                        // the child data from the archive DB to the live (sets the quoteID and LiveConfigID columns using the two return values from the stored procedure above).
                        // This stored procedure (or, rather, generated stored procedure) backs up the live table, restores the data from the archive DB, and then performs
                        // a rollback if the restoration is detected to have not gone as expected (i.e. we didn't restore the expected LineItems, configurations, or price mods).
                        // All the transactions and backups are handled dynamically within the stored procedure, which is created from the archive DB via a further stored procedure.
                        else
                        {
                            string sStoredProcedureName;
                            int? spid = null;
                            // The procedure name combines the uppercased archive database name
                            // with either the caller's ThreadID or this session's SPID, so
                            // different threads or sessions get different names. For archive
                            // database archdb, ThreadID 3 gives
                            // PerformDataRestorationNewFromARCHDBn3, and with no ThreadID and SPID
                            // 57 it gives PerformDataRestorationNewFromARCHDBspid57.
                            if (ThreadID.HasValue)
                            {
                                sStoredProcedureName = "PerformDataRestorationNewFrom" + sArchiveBraberenDatabase.ToUpper() + "n" + ThreadID.Value.ToString();
                            }
                            else
                            {
                                // @@SPID is taken from the archive connection, while the procedure
                                // is created and run on the live connection.
                                SqlCommand spidCommand = new SqlCommand("SELECT @@SPID", oArchiveConn);
                                spid = Convert.ToInt32(spidCommand.ExecuteScalar());
                                sStoredProcedureName = "PerformDataRestorationNewFrom" + sArchiveBraberenDatabase.ToUpper() + "spid" + spid.ToString();
                            }
                            // Brackets the name and doubles any ] so it can be spliced into DROP
                            // statements as one identifier; ab]c becomes [dbo].[ab]]c].
                            string sQuotedStoredProcedureName = "[dbo].[" + sStoredProcedureName.Replace("]", "]]") + "]";

                            // With a ThreadID, the procedure is generated only the first time each
                            // uppercased database name appears in the caller's list. Without a
                            // ThreadID it is generated on every call.
                            bool bNeedToGenerateStoredProcedure = true;
                            if (ThreadID.HasValue)
                            {
                                bNeedToGenerateStoredProcedure = !DatabasesWithStoredProcedureAlreadyGenerated.Contains(sArchiveBraberenDatabase.ToUpper());
                            }

                            // Dropping, generating and running the procedure all happen on this
                            // live connection, while oArchiveConn stays open and is handed to the
                            // generator.
                            using (SqlConnection oFENMEROConn = GetSqlConnection())
                            {
                                if (bNeedToGenerateStoredProcedure)
                                {
                                    // Drop the procedure if it exists, c/o http://support.microsoft.com/?id=321371
                                    SqlCommand dropCommand = new SqlCommand("IF dbo.DoesStoredProcedureExist('dbo', @ProcedureName) = 1 DROP PROCEDURE " + sQuotedStoredProcedureName, oFENMEROConn);
                                    // The name goes in as a parameter for the existence check, but
                                    // DROP PROCEDURE takes no parameters, so the quoted name is
                                    // concatenated there.
                                    dropCommand.Parameters.AddWithValue("@ProcedureName", sStoredProcedureName);
                                    dropCommand.ExecuteNonQuery();

                                    // m_IsCalnovioEnvironment is passed by ref, so this call may
                                    // update the field.
                                    bool bIsCalnovioEnv = ApplicationDatabaseSchema.IsCalnovioEnvironment(oFENMEROConn, ref m_IsCalnovioEnvironment);
                                    string sChildRestoration = GenerateRestorationStoredProcedure(sStoredProcedureName, oArchiveConn, oFENMEROConn,
                                                                                                sArchiveBraberenDatabase,
                                                                                                m_oArchiveConfiguration.ArchiveServerName, bIsCalnovioEnv,
                                                                                                ThreadID, spid);

                                    try
                                    {
                                        SqlCommand sqlCommand = new SqlCommand(sChildRestoration, oFENMEROConn);
                                        sqlCommand.ExecuteNonQuery();
                                    }
                                    catch (Exception e)
                                    {
                                        // Wraps any failure from running the generated text and
                                        // keeps the original as InnerException. The database is
                                        // then not added to the list, so the next threaded call
                                        // generates the procedure again.
                                        throw new Exception("Error generating restoration stored procedure.", e);
                                    }
                                    if (ThreadID.HasValue)
                                    {
                                        DatabasesWithStoredProcedureAlreadyGenerated.Add(sArchiveBraberenDatabase.ToUpper());
                                    }
                                }

                                try
                                {
                                    // Runs the generated procedure with the two IDs from the
                                    // lookup. The @ErrorMessage, @ErrorLine and @ErrorNumber
                                    // outputs are read only when the return value is -1.
                                    SqlCommand sqlCommand = new SqlCommand("[dbo]." + sStoredProcedureName, oFENMEROConn) { CommandType = System.Data.CommandType.StoredProcedure };
                                    sqlCommand.Parameters.AddWithValue("@ArchiveQuoteID", ArchiveQuoteID);
                                    sqlCommand.Parameters.AddWithValue("@QuoteID", QuoteID);
                                    sqlCommand.Parameters.Add("@ReturnValue", System.Data.SqlDbType.Int).Direction = System.Data.ParameterDirection.ReturnValue;
                                    SqlParameter sqlErrorMsgParameter = new SqlParameter("@ErrorMessage", System.Data.SqlDbType.VarChar, int.MaxValue);
                                    sqlErrorMsgParameter.Direction = System.Data.ParameterDirection.Output;
                                    sqlCommand.Parameters.Add(sqlErrorMsgParameter);
                                    SqlParameter sqlErrorLineParameter = new SqlParameter("@ErrorLine", System.Data.SqlDbType.Int);
                                    sqlErrorLineParameter.Direction = System.Data.ParameterDirection.Output;
                                    sqlCommand.Parameters.Add(sqlErrorLineParameter);
                                    SqlParameter sqlErrorNumberParameter = new SqlParameter("@ErrorNumber", System.Data.SqlDbType.Int);
                                    sqlErrorNumberParameter.Direction = System.Data.ParameterDirection.Output;
                                    sqlCommand.Parameters.Add(sqlErrorNumberParameter);
                                    sqlCommand.CommandTimeout = 300;
                                    sqlCommand.ExecuteNonQuery();

                                    if (sqlCommand.Parameters["@ReturnValue"].Value.ToString() == "-1")
                                    {
                                        string msg = "An error occurred while restoring a quote. ";
                                        msg += sqlErrorMsgParameter.Value?.ToString();
                                        msg += " Line: " + sqlErrorLineParameter.Value?.ToString() + " Error Number: " + sqlErrorNumberParameter.Value?.ToString();
                                        // The message joins the procedure's error text, line and
                                        // number; any output that is null adds nothing, because of
                                        // the ?. operator.
                                        throw new ApplicationException(msg);
                                    }
                                    bSuccess = true;
                                }
                                finally
                                {
                                    // Runs even when the restore threw. Without a ThreadID,
                                    // bNeedToGenerateStoredProcedure is always true, so every
                                    // SPID-named procedure is dropped, while a ThreadID procedure
                                    // is kept for later calls that find its database in the list.
                                    if (bNeedToGenerateStoredProcedure && !ThreadID.HasValue)
                                    {
                                        SqlCommand dropCommand = new SqlCommand("DROP PROCEDURE " + sQuotedStoredProcedureName, oFENMEROConn);
                                        dropCommand.ExecuteNonQuery();
                                    }
                                }
                            }
                        }

                        // A history entry is recorded after either branch unless that branch
                        // threw. QuoteID is whatever the lookup returned, so it is Guid.Empty when
                        // the lookup was skipped or returned NULL.
                        HistoryEntry oHistoryEntry = new HistoryEntry();
                        oHistoryEntry.HistoryAction = HistoryAction.RestoreQuoteFromArchive;
                        oHistoryEntry.ID = Guid.NewGuid();
                        oHistoryEntry.QuoteID = QuoteID;
                        oHistoryEntry.Note = "Quote was restored from archive";

                        // Reassigning oArchiveConn gives the history save its own live connection.
                        // The outer using still disposes the archive connection it opened, because
                        // a using statement keeps its own reference to the original object.
                        using (oArchiveConn = GetSqlConnection())
                        {
                            SaveQuoteHistory(oHistoryEntry, oArchiveConn, DateTime.MinValue);
                        }
                    }
                }
            }

            if (bSuccess == true)
            {
                // Threaded calls never send the sync message, even when the restore succeeds.
                if (AppConfig.DataSyncConfiguration.SyncUserMasterDataToERP && !ThreadID.HasValue)
                {
                    SendRestoreQuoteMessage(QuoteID, UserID);
                }
            }
            return bSuccess;
        }

        /// <summary>
        /// Serializes an anonymous object whose property names come from the variable names, giving
        /// an indented body of the form {"quoteID": "...", "userID": "..."}. It hands this to
        /// SendUpdateMessage with POST, the webmp/salesorder/restore route and the quote ID as the
        /// key.
        /// </summary>
        public void SendRestoreQuoteMessage(Guid quoteID, Guid userID)
        {
            var parameters = new
            {
                quoteID,
                userID
            };

            string messageBody = JsonConvert.SerializeObject(parameters, Newtonsoft.Json.Formatting.Indented);
            SendUpdateMessage(ApiMessageKeyType.QuoteID, quoteID.ToString(), "webmp/salesorder/restore", messageBody, "POST");
        }
        #endregion

        #region Data Restoration Helper Methods

        private void AddArchiveTableHasDataVariable(StringBuilder oSB, string sIndent, string sTableName,
                                                    string sArchiveDatabaseWithLinkedServer)
        {
            oSB.AppendLine(sIndent + "DECLARE @" + sTableName + "HasData bit;");
            oSB.AppendLine(sIndent + "SET @" + sTableName + "HasData = CASE WHEN EXISTS(SELECT 1 FROM " + sArchiveDatabaseWithLinkedServer + ".dbo.AArchiveNew" + sTableName + " WITH (NOLOCK) WHERE ArchiveQuoteID = @ArchiveQuoteID) THEN 1 ELSE 0 END");
        }

        /// <summary>
        /// Adds a delete statement for the specified archive table
        /// </summary>
        private void AddArchiveTableDeletionStatement(StringBuilder oSB, string sIndent, string sArchiveDatabaseWithLinkedServer, string sTableName)
        {
            // Deletes only this quote's rows from the archive table.
            // sArchiveDatabaseWithLinkedServer is prefixed as given, so any quoting it needs must
            // already be part of it.
            oSB.AppendLine(sIndent + "DELETE FROM " + sArchiveDatabaseWithLinkedServer + ".dbo.AArchiveNew" + sTableName + " WHERE ArchiveQuoteID = @ArchiveQuoteID");
        }

        /// <summary>
        /// Wraps the table's inserts in IF @&lt;Table&gt;HasData = 1 BEGIN ... END. With IsElseCase
        /// it emits ELSE IF instead, which chains onto the previous block so this one runs only
        /// when the earlier conditions in the chain were false. Which insert shape is emitted
        /// depends on the table name and on whether the matching deferred conversion has completed.
        /// </summary>
        private void AddArchiveTableHasDataHandling(StringBuilder oSB, string sIndent, string ArchiveTableName, SqlConnection BraberenOrFENMERODatabaseConnection, string sArchiveDatabaseWithLinkedServer, TableToArchive RelevantTableToArchive, bool IsElseCase)
        {
            oSB.AppendLine(sIndent + (IsElseCase ? "ELSE IF" : "IF") + " @" + ArchiveTableName + "HasData = 1");
            oSB.AppendLine(sIndent + "BEGIN");
            IncreaseIndent(ref sIndent);

            // For special tables that have complex relationships, we may need to add additional joins and where clauses to the
            // data restoration code that's generated
            if (ArchiveTableName == "LineItems" && HasDeferredConversionCompleted(TormeVex.DeferredConversion.ConvertLineItemIntToGuid))
            {
                // Special case for LineItems.
                // Restore the live LineItems that were archived first, so that price mods can correctly reference them.
                // Then restore the LineItems that only exists in the archive.
                AddRestorationDataInsertionStatements(oSB, sIndent, ArchiveTableName, sArchiveDatabaseWithLinkedServer, true, RelevantTableToArchive.ColumnList, null, "LineItemIDInt IS NOT NULL", RelevantTableToArchive, null, null);
                // The first insert always uses IDENTITY_INSERT and keeps the archived
                // LineItemIDInt values. This second insert leaves LineItemIDInt out of the column
                // list and runs without IDENTITY_INSERT, so rows that exist only in the archive
                // get new identity values.
                AddRestorationDataInsertionStatements(oSB, sIndent, ArchiveTableName, sArchiveDatabaseWithLinkedServer, false, RelevantTableToArchive.GetColumnListWithExclusion("LineItemIDInt", null), null, "LineItemIDInt IS NULL", RelevantTableToArchive, null, null);
            }
            else if ((ArchiveTableName == "LineItemPriceMods" && HasDeferredConversionCompleted(TormeVex.DeferredConversion.ConvertPriceModsToGuids)) ||
                     (ArchiveTableName == "LineItemCustomerPriceMods" && HasDeferredConversionCompleted(TormeVex.DeferredConversion.ConvertCustomerPriceModsToGuids)))
            {
                // Special case for LineItemPriceMods and LineItemCustomerPriceMods.
                // We remapped the LineItemIDInt to the new GUID, so we need to retrieve those new GUIDs based upon the matching LineItemIDInts from the LineItems table.
                string sColumnListForInsert, sColumnListForSelect, sAdditionalJoinClause, sArchiveTableAlias;
                // The select list takes every column except LineItemIDInt from archive row A and
                // adds B.LineItemIDInt from live LineItems, joined on LineItemID. The insert list
                // adds LineItemIDInt last so the positions line up. The join sees only LineItems
                // already in the live table, so the LineItems block must come earlier in the
                // generated procedure, and archive rows without a matching live line item are not
                // inserted.
                sColumnListForSelect = RelevantTableToArchive.GetColumnListWithExclusion("LineItemIDInt", "A");
                sColumnListForSelect += ",B.LineItemIDInt";
                sAdditionalJoinClause = "INNER JOIN LineItems AS B WITH (NOLOCK) ON A.LineItemID = B.LineItemID";
                sArchiveTableAlias = "A";

                sColumnListForInsert = RelevantTableToArchive.GetColumnListWithExclusion("LineItemIDInt", null);
                sColumnListForInsert += ", LineItemIDInt";

                AddRestorationDataInsertionStatements(oSB, sIndent, ArchiveTableName, sArchiveDatabaseWithLinkedServer, RelevantTableToArchive.HasIdentityColumn, sColumnListForInsert, sColumnListForSelect, null, RelevantTableToArchive, sAdditionalJoinClause, sArchiveTableAlias);
            }
            else
            {
                // Other tables copy the full column list and use IDENTITY_INSERT only if the table
                // has an identity column.
                AddRestorationDataInsertionStatements(oSB, sIndent, ArchiveTableName, sArchiveDatabaseWithLinkedServer, RelevantTableToArchive.HasIdentityColumn, RelevantTableToArchive.ColumnList, null, null, RelevantTableToArchive, null, null);
            }

            DecreaseIndent(ref sIndent);
            oSB.AppendLine(sIndent + "END");
        }

        private void AddRestorationDataInsertionStatements(StringBuilder oSB, string sIndent, string sTableName, string sArchiveDatabaseWithLinkedServer, bool InsertIdentityColumn, string ColumnListForInsert, string ColumnListForSelect, string AdditionalWhereClause, TableToArchive RelevantTableToArchive, string AdditionalJoinClause, string ArchiveTableAlias)
        {
            string sTargetTableName = RelevantTableToArchive.TableName;

            // Without a separate select list, the same columns are used on both sides; either way,
            // the insert and select lists must name their columns in matching order.
            if (string.IsNullOrEmpty(ColumnListForSelect))
            {
                ColumnListForSelect = ColumnListForInsert;
            }
            // SQL Server allows IDENTITY_INSERT ON for only one table per session, so it is
            // switched OFF right after the insert, before the next table's block can switch it on.
            if (InsertIdentityColumn)
            {
                oSB.AppendLine(sIndent + "SET IDENTITY_INSERT [" + sTargetTableName + "] ON");
            }

            string sInsert = sIndent + "INSERT INTO [" + sTargetTableName + "](" + ColumnListForInsert + ") SELECT " + ColumnListForSelect + " FROM " + sArchiveDatabaseWithLinkedServer + ".dbo.AArchiveNew" + sTableName;
            if (!string.IsNullOrEmpty(ArchiveTableAlias))
            {
                sInsert += " AS " + ArchiveTableAlias;
            }
            // NOLOCK reads the archive rows without taking shared locks; the hint follows the
            // archive table and its alias, ahead of any join.
            sInsert += " WITH (NOLOCK) ";
            if (!string.IsNullOrEmpty(AdditionalJoinClause))
            {
                sInsert += AdditionalJoinClause + " ";
            }
            // The WHERE clause is always emitted, and any extra condition, such as LineItemIDInt
            // IS NULL, is joined to it with AND.
            sInsert += "WHERE ArchiveQuoteID = @ArchiveQuoteID";
            if (!string.IsNullOrEmpty(AdditionalWhereClause))
            {
                sInsert += " AND " + AdditionalWhereClause;
            }
            oSB.AppendLine(sInsert);

            if (InsertIdentityColumn)
            {
                oSB.AppendLine(sIndent + "SET IDENTITY_INSERT [" + sTargetTableName + "] OFF");
            }
        }
        #endregion
    }
}
