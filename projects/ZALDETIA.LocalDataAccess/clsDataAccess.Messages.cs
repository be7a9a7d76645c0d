/*
 * Keeps the user's messages, each local quote's number, status and dirty bit, and the links
 * between quotes in the local database, and creates that database's tables on first use. Every
 * database call opens its own connection through GetDBConnection, which runs CreateLocalTables
 * first, so the tables exist before any statement touches them. Statements go through Execute or
 * ReadMessages, which take parameters as flat name/value pairs built by Command. The public
 * methods lock m_oLockObject, the same lock AddSmartQuote takes, so calls on one instance run one
 * at a time. EditQuote is the write path that ties the quote files to the Quotes and
 * QuotesToQuotes rows.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// The user's messages kept on this machine, and the state of each local quote (its status and
    /// what changed it), in the local database.
    /// </summary>
    public partial class clsDataAccess
    {
        /// <summary>The local tables of the quotes' state, links, messages, excluded ship days, preset discount dates, projects and promotional prices, created on the first connection when missing.</summary>
        private static readonly string[] cLocalTables =
        {
            "CREATE TABLE IF NOT EXISTS Quotes (QuoteID GUID PRIMARY KEY, QuoteNumber TEXT, Status INT, DirtyBit INT)",
            "CREATE TABLE IF NOT EXISTS QuotesToQuotes (ParentQuoteID GUID, ChildQuoteID GUID, comment TEXT, Parentquotenumber TEXT, Childquotenumber TEXT, ChildType INT)",
            "CREATE TABLE IF NOT EXISTS Messages (MessageID GUID PRIMARY KEY, UserID GUID, MessageName TEXT, MessageText TEXT, MessageDate DATETIME, " +
            "BackGroundProcessing INT, DisplayMessageToUser INT, ProcessingFinished INT, MessageRead INT, ErrorOccurred INT, ErrorMessage TEXT, ReasonCode INT)",
            "CREATE TABLE IF NOT EXISTS UsersToBrands (UserID GUID, BrandID INT)",
            "CREATE TABLE IF NOT EXISTS ExcludedDates (ID INTEGER PRIMARY KEY, ExcludedDay DATETIME)",
            "CREATE TABLE IF NOT EXISTS PresetDiscountEffectiveDates (PresetDiscountID GUID, Value REAL, StartDate DATETIME, EndDate DATETIME, LastUpdated DATETIME)",
            "CREATE TABLE IF NOT EXISTS Projects (ProjectID INT, ProjectName TEXT, OpportunityID TEXT)",
            "CREATE TABLE IF NOT EXISTS QuoteCustomerPriceItems (ClientID GUID, QuoteID GUID, ItemName TEXT, Price REAL)",
            cClientsTable,
            cProductGroupShippingBranchesTable,
            cUsersToClientsTable,
            cPOHeaderStatusCodesTable,
            cBrandsTable,
            cPricingProfilesTable, cFavoritesTable
        };

        /// <summary>
        /// The column order here is the order of the VALUES list in SaveMessages, so adding a
        /// column means adding it in both places and to MessageValues.
        /// </summary>
        private const string cMessageColumns = "MessageID, UserID, MessageName, MessageText, MessageDate, BackGroundProcessing, DisplayMessageToUser, ProcessingFinished, MessageRead, ErrorOccurred, ErrorMessage, ReasonCode";

        /// <summary>
        /// Set per instance, so each new clsDataAccess runs the CREATE TABLE IF NOT EXISTS
        /// statements once more on its first connection, which leaves existing tables as they are.
        /// </summary>
        private bool m_bLocalTablesCreated;

        /// <summary>
        /// The cache options given to the constructor, or a new CacheOptions when it was given
        /// null.
        /// </summary>
        public CacheOptions QuoteCacheOptions
        {
            get { return m_oCacheOptions; }
        }

        private void CreateLocalTables(DbConnection connection)
        {
            // GetDBConnection calls this on every connection it opens, so the flag keeps it to one
            // pass per instance.
            if (!m_bLocalTablesCreated)
            {
                foreach (string table in cLocalTables)
                {
                    using (DbCommand command = DBFactory.GetCommand(m_eBraberenDBType, table, connection))
                    {
                        command.ExecuteNonQuery();
                    }
                }
                // Set only after every statement has run, so if one throws, the next connection
                // tries the whole list again.
                m_bLocalTablesCreated = true;
            }
        }

        /// <summary>Runs the statement with its named values; returns the rows it changed.</summary>
        private int Execute(string sql, params object[] nameValues)
        {
            // A fresh connection each call; with the using blocks it is disposed once the rows are
            // counted.
            using (DbConnection connection = GetDBConnection())
            using (DbCommand command = Command(sql, connection, nameValues))
            {
                return command.ExecuteNonQuery();
            }
        }

        private DbCommand Command(string sql, DbConnection connection, object[] nameValues)
        {
            DbCommand command = DBFactory.GetCommand(m_eBraberenDBType, sql, connection);
            // nameValues alternates name and value and must have even length; for example
            // {"@ReasonCode", 5} gives the single parameter @ReasonCode = 5.
            for (int i = 0; i < nameValues.Length; i += 2)
            {
                command.Parameters.Add(DBFactory.GetParameter(m_eBraberenDBType, (string)nameValues[i], nameValues[i + 1]));
            }
            return command;
        }

        /// <summary>The messages the query selects, in its order.</summary>
        private MessageList ReadMessages(string where, params object[] nameValues)
        {
            // An empty list, not null, when no row matches.
            MessageList messages = new MessageList();
            using (DbConnection connection = GetDBConnection())
            using (DbCommand command = Command("SELECT " + cMessageColumns + " FROM Messages WHERE " + where, connection, nameValues))
            using (DbDataReader reader = command.ExecuteReader())
            {
                // The where text is pasted after WHERE as given, so callers put their ORDER BY in
                // it and pass their values as parameters.
                while (reader.Read())
                {
                    // Flags are stored as integers; Convert.ToBoolean turns any nonzero value into
                    // true.
                    messages.Add(new Message
                    {
                        MessageID = (Guid)reader["MessageID"],
                        UserID = (Guid)reader["UserID"],
                        MessageName = reader["MessageName"] as string,
                        MessageText = reader["MessageText"] as string,
                        MessageDate = Convert.ToDateTime(reader["MessageDate"]),
                        BackGroundProcessing = Convert.ToBoolean(reader["BackGroundProcessing"]),
                        DisplayMessageToUser = Convert.ToBoolean(reader["DisplayMessageToUser"]),
                        ProcessingFinished = Convert.ToBoolean(reader["ProcessingFinished"]),
                        MessageRead = Convert.ToBoolean(reader["MessageRead"]),
                        ErrorOccurred = Convert.ToBoolean(reader["ErrorOccurred"]),
                        ErrorMessage = reader["ErrorMessage"] as string,
                        ReasonCode = Convert.ToInt32(reader["ReasonCode"])
                    });
                }
            }
            return messages;
        }

        /// <summary>
        /// The flat name/value pairs Command expects, with the same names serving both the insert
        /// in SaveMessages and the update in UpdateMessage.
        /// </summary>
        private static object[] MessageValues(Message m)
        {
            return new object[]
            {
                "@MessageID", m.MessageID, "@UserID", m.UserID, "@MessageName", m.MessageName, "@MessageText", m.MessageText, "@MessageDate", m.MessageDate,
                "@BackGroundProcessing", m.BackGroundProcessing, "@DisplayMessageToUser", m.DisplayMessageToUser, "@ProcessingFinished", m.ProcessingFinished,
                "@MessageRead", m.MessageRead, "@ErrorOccurred", m.ErrorOccurred, "@ErrorMessage", m.ErrorMessage, "@ReasonCode", m.ReasonCode
            };
        }

        /// <summary>Stores the messages; one already stored under its ID is replaced.</summary>
        public bool SaveMessages(List<Message> alMessages)
        {
            lock (m_oLockObject)
            {
                foreach (Message m in alMessages)
                {
                    // INSERT OR REPLACE swaps out a row with the same MessageID primary key, and
                    // each message is written over its own connection.
                    Execute("INSERT OR REPLACE INTO Messages (" + cMessageColumns + ") VALUES (@MessageID, @UserID, @MessageName, @MessageText, @MessageDate, " +
                        "@BackGroundProcessing, @DisplayMessageToUser, @ProcessingFinished, @MessageRead, @ErrorOccurred, @ErrorMessage, @ReasonCode)", MessageValues(m));
                }
                // True whenever no statement threw; errors propagate to the caller.
                return true;
            }
        }

        public void DeleteLocalMessagesWithReasonCode(int iCodeForMessagesToDelete)
        {
            lock (m_oLockObject)
            {
                // Not limited to the current user: it removes the messages of every user with that
                // reason code.
                Execute("DELETE FROM Messages WHERE ReasonCode = @ReasonCode", "@ReasonCode", iCodeForMessagesToDelete);
            }
        }

        /// <summary>The user's messages not yet read.</summary>
        public int GetUnreadMessageCount()
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT COUNT(*) FROM Messages WHERE UserID = @UserID AND MessageRead = 0", connection, new object[] { "@UserID", gUserID }))
                {
                    // COUNT(*) gives zero when nothing matches, so the result is never null;
                    // gUserID is read now, so setting UserID changes whose messages are counted.
                    return Convert.ToInt32(command.ExecuteScalar());
                }
            }
        }

        /// <summary>The user's messages that name the quote's ID in their text.</summary>
        public List<Message> GetMessagesForQuote(Guid QuoteID)
        {
            lock (m_oLockObject)
            {
                // The ID's default text form is wrapped in % so LIKE finds it anywhere in the
                // text, oldest message first.
                return ReadMessages("UserID = @UserID AND MessageText LIKE @QuoteID ORDER BY MessageDate", "@UserID", gUserID, "@QuoteID", "%" + QuoteID.ToString() + "%");
            }
        }

        /// <summary>The user's oldest background message still to be processed, or null.</summary>
        public Message GetNextMessage()
        {
            lock (m_oLockObject)
            {
                // Reads every pending message and keeps the first, which ORDER BY MessageDate
                // makes the oldest.
                MessageList messages = ReadMessages("UserID = @UserID AND BackGroundProcessing = 1 AND ProcessingFinished = 0 ORDER BY MessageDate", "@UserID", gUserID);
                return messages.Count > 0 ? messages[0] : null;
            }
        }

        /// <summary>
        /// The messages to show the user, newest first: those flagged for display that have
        /// finished processing or were never background work.
        /// </summary>
        public MessageList GetDisplayMessages()
        {
            lock (m_oLockObject)
            {
                // A background message shows only once processing has finished; a message not
                // marked as background shows as soon as it is flagged for display.
                return ReadMessages("UserID = @UserID AND DisplayMessageToUser = 1 AND (ProcessingFinished = 1 OR BackGroundProcessing = 0) ORDER BY MessageDate DESC", "@UserID", gUserID);
            }
        }

        /// <summary>Deletes all the user's messages.</summary>
        public bool DeleteAllMessages()
        {
            lock (m_oLockObject)
            {
                Execute("DELETE FROM Messages WHERE UserID = @UserID", "@UserID", gUserID);
                return true;
            }
        }

        /// <summary>
        /// Deletes by ID alone, whatever the user, and returns true even when no row had that ID.
        /// </summary>
        public bool DeleteMessage(Guid MessageID)
        {
            lock (m_oLockObject)
            {
                Execute("DELETE FROM Messages WHERE MessageID = @MessageID", "@MessageID", MessageID);
                return true;
            }
        }

        /// <summary>Rewrites the stored message from m; false when no message has its ID.</summary>
        public bool UpdateMessage(Message m)
        {
            lock (m_oLockObject)
            {
                // Execute returns the rows changed, and MessageID is the primary key, so this is
                // true exactly when the message was stored.
                return Execute("UPDATE Messages SET UserID = @UserID, MessageName = @MessageName, MessageText = @MessageText, MessageDate = @MessageDate, " +
                    "BackGroundProcessing = @BackGroundProcessing, DisplayMessageToUser = @DisplayMessageToUser, ProcessingFinished = @ProcessingFinished, " +
                    "MessageRead = @MessageRead, ErrorOccurred = @ErrorOccurred, ErrorMessage = @ErrorMessage, ReasonCode = @ReasonCode WHERE MessageID = @MessageID", MessageValues(m)) > 0;
            }
        }

        /// <summary>The status stored for the local quote; Nothing when it has none.</summary>
        public QuoteStatus GetQuoteStatus(Guid QuoteID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT Status FROM Quotes WHERE QuoteID = @QuoteID", connection, new object[] { "@QuoteID", QuoteID }))
                {
                    object status = command.ExecuteScalar();
                    // ExecuteScalar gives null when the quote has no row and DBNull when its
                    // Status is empty; both come back as Nothing, and any other number is cast to
                    // QuoteStatus unchecked.
                    return status == null || status == DBNull.Value ? QuoteStatus.Nothing : (QuoteStatus)Convert.ToInt32(status);
                }
            }
        }

        /// <summary>Records what last changed the local quote.</summary>
        public void UpdateQuoteDirtyBit(Guid QuoteID, LocalQuoteDirtyBit DirtyBit)
        {
            lock (m_oLockObject)
            {
                // Only changes an existing row; a quote not yet saved through EditQuote has no
                // row, so nothing is recorded.
                Execute("UPDATE Quotes SET DirtyBit = @DirtyBit WHERE QuoteID = @QuoteID", "@DirtyBit", (int)DirtyBit, "@QuoteID", QuoteID);
            }
        }

        /// <summary>
        /// Lines stored for the quote that it no longer holds are deleted.
        /// </summary>
        public bool EditQuote(clsQuotation oQD)
        {
            return EditQuote(oQD, true);
        }

        /// <summary>
        /// Saves the quote's file, its lines' files, its number and status and its links to its parent and
        /// child quotes (QuotesToQuotes, which the load reads). A line stored for the quote that
        /// it no longer holds is deleted with DeleteMissingLines, else kept in the quote file (as
        /// for a quote loaded without its lines).
        /// </summary>
        public bool EditQuote(clsQuotation oQD, bool DeleteMissingLines)
        {
            lock (m_oLockObject)
            {
                // The stored quote's lines that oQD lacks and that are kept; SaveQuoteFiles
                // appends them under the new quote file's root.
                List<clsLineItemMaster> keptLines = new List<clsLineItemMaster>();
                string file = QuoteFileName(msSavePath, oQD.QuotationID);
                // Only the save folder is read here, not the cache folder that LoadQuoteFile falls
                // back to.
                if (File.Exists(file))
                {
                    clsQuotation stored = new clsQuotation();
                    stored.LoadSerialization(ReadZipped(file));
                    foreach (clsLineItemMaster master in stored.LineItemMasters)
                    {
                        // A line oQD still holds is written again from oQD by SaveQuoteFiles, so
                        // only the missing ones need handling.
                        if (oQD.GetLineItemMaster(master.LineItemMasterID) != null)
                            continue;
                        // For example, stored lines A, B and C with oQD holding only A: when
                        // deleting, B and C go to DeleteLineItemMaster; otherwise they stay in the
                        // quote file beside A, so a quote loaded without its lines does not lose
                        // them on save.
                        if (DeleteMissingLines)
                            DeleteLineItemMaster(master.LineItemMasterID, oQD.QuotationID);
                        else
                            keptLines.Add(master);
                    }
                }
                // Writes files only for oQD's own lines; the files of kept lines are left as they
                // were.
                SaveQuoteFiles(oQD, keptLines);
                // Update first and insert only when no row changed, so each quote has one Quotes
                // row; the insert leaves DirtyBit empty.
                if (Execute("UPDATE Quotes SET Status = @Status, QuoteNumber = @QuoteNumber WHERE QuoteID = @QuoteID", "@Status", (int)oQD.Status, "@QuoteNumber", oQD.QuoteNumber, "@QuoteID", oQD.QuotationID) == 0)
                {
                    Execute("INSERT INTO Quotes (QuoteID, QuoteNumber, Status) VALUES (@QuoteID, @QuoteNumber, @Status)", "@QuoteID", oQD.QuotationID, "@QuoteNumber", oQD.QuoteNumber, "@Status", (int)oQD.Status);
                }
                // Parent and child links go through the same steps, each stored as a
                // ParentID/ChildID pair.
                foreach (QuoteRelationShip link in oQD.ParentQuotes.Concat(oQD.ChildQuotes))
                {
                    // Deleting the pair before inserting it keeps one row per pair when the quote
                    // is saved again; rows for pairs the quote no longer holds are not touched.
                    Execute("DELETE FROM QuotesToQuotes WHERE ParentQuoteID = @ParentQuoteID AND ChildQuoteID = @ChildQuoteID", "@ParentQuoteID", link.ParentID, "@ChildQuoteID", link.ChildID);
                    Execute("INSERT INTO QuotesToQuotes (ParentQuoteID, ChildQuoteID, comment, Parentquotenumber, Childquotenumber, ChildType) " +
                        "VALUES (@ParentQuoteID, @ChildQuoteID, @comment, @Parentquotenumber, @Childquotenumber, @ChildType)", "@ParentQuoteID", link.ParentID, "@ChildQuoteID", link.ChildID,
                        "@comment", link.Comment, "@Parentquotenumber", link.ParentQuoteNumber, "@Childquotenumber", link.ChildQuoteNumber, "@ChildType", (int)link.ChildType);
                }
                // True whenever nothing threw; failures surface as exceptions.
                return true;
            }
        }
    }
}
