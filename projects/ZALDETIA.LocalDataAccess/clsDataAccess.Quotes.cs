using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Threading;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.LocalDataAccess
{
    /// <summary>
    /// What the quoting client asks of a local quote without loading it whole: its state in the
    /// Quotes table (status and dirty bit) and its summary from its file.
    /// </summary>
    public partial class clsDataAccess
    {
        /// <summary>The processing locks taken on each local database, by its path.</summary>
        private static readonly Dictionary<string, Guid> s_oProcessingLocks = new Dictionary<string, Guid>();

        /// <summary>
        /// Takes the local database's processing lock, which keeps one worker at a time changing its
        /// quotes (a download, a message), waiting while another holds it; returns the lock's ID.
        /// </summary>
        public static Guid ObtainProcessingLockID(clsDataAccess dataAccess)
        {
            lock (s_oProcessingLocks)
            {
                while (s_oProcessingLocks.ContainsKey(dataAccess.m_sDatabasePath))
                {
                    Monitor.Wait(s_oProcessingLocks);
                }
                Guid lockID = Guid.NewGuid();
                s_oProcessingLocks.Add(dataAccess.m_sDatabasePath, lockID);
                return lockID;
            }
        }

        /// <summary>Gives back the processing lock of that ID; another ID leaves the lock held.</summary>
        public static void RemoveProcessingLockID(Guid lockID, clsDataAccess dataAccess)
        {
            lock (s_oProcessingLocks)
            {
                Guid held;
                if (s_oProcessingLocks.TryGetValue(dataAccess.m_sDatabasePath, out held) && held == lockID)
                {
                    s_oProcessingLocks.Remove(dataAccess.m_sDatabasePath);
                    Monitor.PulseAll(s_oProcessingLocks);
                }
            }
        }

        /// <summary>
        /// Saves the quote (EditQuote: its file, its lines' files and its status) and records what
        /// changed it, when dirtyBit is given.
        /// </summary>
        public bool AddSmartQuote(clsQuotation quote, Guid userID, bool deleteMissingLines, LocalQuoteDirtyBit? dirtyBit)
        {
            bool saved = EditQuote(quote, deleteMissingLines);
            if (saved && dirtyBit.HasValue)
            {
                UpdateQuoteDirtyBit(quote.QuotationID, dirtyBit.Value);
            }
            return saved;
        }

        /// <summary>Keeps the server's extra fields of the client (Fields[0] is ExtraField1).</summary>
        public void SaveClientExtraFields(Guid ClientID, string[] Fields)
        {
            lock (m_oLockObject)
            {
                // The client's row keeps its name and integration ID; only its extra fields change.
                Execute("INSERT OR IGNORE INTO Clients (ClientID) VALUES (@ClientID)", "@ClientID", ClientID);
                List<object> values = new List<object> { "@ClientID", ClientID };
                string columns = "ClientID = @ClientID";
                for (int i = 0; i < Fields.Length && i < cNumberOfExtraFields; i++)
                {
                    columns += ", ExtraField" + (i + 1) + " = @ExtraField" + (i + 1);
                    values.Add("@ExtraField" + (i + 1));
                    values.Add(Fields[i] ?? string.Empty);
                }
                Execute("UPDATE Clients SET " + columns + " WHERE ClientID = @ClientID", values.ToArray());
            }
        }

        /// <summary>No one else can lock a local quote, so no lock time is known.</summary>
        public DateTime GetLockTime(Guid QuoteID)
        {
            return default(DateTime);
        }

        /// <summary>The quote's status, names and flags from its file; its child quotes' too when LoadChildren. Null when the quote is not here.</summary>
        public QuoteLimitedInfo GetQuoteLimitedInfo(Guid QuoteID, bool LoadChildren)
        {
            clsQuotation quote = new clsQuotation { QuotationID = QuoteID };
            if (!LoadQuote(ref quote, false))
            {
                return null;
            }
            QuoteLimitedInfo info = new QuoteLimitedInfo
            {
                QuoteID = QuoteID,
                Status = quote.Status,
                QuoteName = quote.QuotationName,
                ProjectName = quote.ProjectName,
                QuoteNumber = quote.QuoteNumber,
                QuoteError = quote.QuoteError,
                QuoteFlag = quote.QuoteFlag,
                ReadOnly = quote.ReadOnly,
                ChildType = quote.ChildType,
                HasChildQuotes = quote.ChildQuotes.Count > 0,
                Location = quote.Location,
                CreationDate = quote.CreationDate,
                PONumber = quote.PONumber,
                QuoteType = quote.QuoteType,
                HasLinesThatHaveNotBeenOrdered = quote.HasLinesThatHaveNotBeenOrdered,
                Children = new QuoteLimitedInfoList()
            };
            if (LoadChildren)
            {
                foreach (QuoteRelationShip child in quote.ChildQuotes)
                {
                    QuoteLimitedInfo childInfo = GetQuoteLimitedInfo(child.ChildID, true);
                    if (childInfo != null)
                    {
                        info.Children.Add(childInfo);
                    }
                }
            }
            return info;
        }

        /// <summary>The local database's configurator of the type; Guid.Empty when there is none.</summary>
        public Guid GetConfiguratorID(TormeVex.ConfiguratorTypes type)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT ConfiguratorID FROM Configurators WHERE ConfiguratorType = @ConfiguratorType", connection, new object[] { "@ConfiguratorType", (int)type }))
                {
                    object id = command.ExecuteScalar();
                    return id == null || id == DBNull.Value ? Guid.Empty : new Guid(Convert.ToString(id));
                }
            }
        }

        /// <summary>When the server last updated the local quote (its LastServerUpdate); DateTime.MinValue when it is not here.</summary>
        public DateTime GetLastUpdateTime(Guid QuoteID)
        {
            clsQuotation quote = new clsQuotation { QuotationID = QuoteID };
            return LoadQuote(ref quote, false) ? quote.LastServerUpdate : DateTime.MinValue;
        }

        /// <summary>
        /// The local database's quotes that the project tree lists at the start: those not deleted
        /// and no other quote's child (a child quote is shown under its parent).
        /// </summary>
        public TormeVex.QuoteInfoList GetQuoteIDs()
        {
            TormeVex.QuoteInfoList list = new TormeVex.QuoteInfoList();
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT QuoteID, QuoteNumber FROM Quotes WHERE Status <> @Deleted AND QuoteID NOT IN (SELECT ChildQuoteID FROM QuotesToQuotes)",
                    connection, new object[] { "@Deleted", (int)QuoteStatus.eDeleted }))
                using (DbDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        list.Add(new TormeVex.QuoteInfo { QuoteID = (Guid)reader["QuoteID"], QuoteNumber = reader["QuoteNumber"] as string });
                    }
                }
            }
            return list;
        }

        /// <summary>Whether the local store holds the quote's file.</summary>
        public bool QuoteExists(Guid QuoteID)
        {
            return System.IO.File.Exists(QuoteFileName(msSavePath, QuoteID));
        }

        /// <summary>What last changed the local quote; ZALDETIASync when nothing is recorded.</summary>
        public LocalQuoteDirtyBit GetQuoteDirtyBit(Guid QuoteID)
        {
            lock (m_oLockObject)
            {
                using (DbConnection connection = GetDBConnection())
                using (DbCommand command = Command("SELECT DirtyBit FROM Quotes WHERE QuoteID = @QuoteID", connection, new object[] { "@QuoteID", QuoteID }))
                {
                    object dirtyBit = command.ExecuteScalar();
                    return dirtyBit == null || dirtyBit == DBNull.Value ? LocalQuoteDirtyBit.ZALDETIASync : (LocalQuoteDirtyBit)Convert.ToInt32(dirtyBit);
                }
            }
        }
    }
}
