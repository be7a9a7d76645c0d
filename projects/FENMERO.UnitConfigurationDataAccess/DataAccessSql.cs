/*
 * Reads and writes unit configuration data in SQL Server through plain queries and stored
 * procedures, with sync and async variants of most reads. ObtainUnitConfiguration looks up a line
 * item master's row and picks compressed binary, XML text or a hash reference. A hash reference is
 * resolved through a caller callback first and then the LoadUnitConfigHash procedure on the same
 * connection. Reads mostly use a connection string with enlistment turned off. SaveUnitConfigHash
 * and the existence checks use the original string, under a caller-supplied lock, and pass the
 * open connection on to DataAccessInternalSql.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Threading.Tasks;
using static FENMERO.UnitConfigurationDataAccess.Configuration;

namespace FENMERO.UnitConfigurationDataAccess
{
    internal class DataAccessSql
    {
        /// <summary>
        /// Command timeout in seconds (30 minutes). Every command here uses it, except that
        /// UnitHashExists takes its timeout from the caller.
        /// </summary>
        private const int DefaultTimeout = 1800;
        /// <summary>
        /// Connection string as configured. It is used by SaveUnitConfigHash,
        /// LoadAttributeHistoryXml and the existence-check wrappers.
        /// </summary>
        private readonly string _connectionString;
        /// <summary>
        /// The same connection string with Enlist=false, so connections opened from it do not join
        /// an ambient System.Transactions transaction.
        /// </summary>
        private readonly string _connectionStringNoEnlist;

        public DataAccessSql(SqlConfiguration configuration)
        {
            _connectionString = configuration.SqlConnectionString;
            // The builder parses the configured string and only overrides the Enlist keyword;
            // every other setting is kept.
            var connectionStringBuilder = new SqlConnectionStringBuilder(_connectionString) {Enlist = false};
            _connectionStringNoEnlist = connectionStringBuilder.ConnectionString;
        }

        /// <summary>
        /// Returns the stored hash code and check digit for one line item master, or null when no
        /// row matches.
        /// </summary>
        internal async Task<UnitConfigurationHashCode> GetHashCodeForLineItemMasterAsync(Guid lineItemMasterId)
        {
            using (var oConn = new SqlConnection(_connectionStringNoEnlist))
            {
                await oConn.OpenAsync().ConfigureAwait(false);
                using (var command = new SqlCommand("select UnitConfigHashCode, UnitConfigHashCodeCheckDigit from lineitemmaster where lineitemmasterid = @lineitemmasterid", oConn))
                {
                    command.CommandTimeout = DefaultTimeout;
                    command.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterId);

                    using (var reader = await command.ExecuteReaderAsync().ConfigureAwait(false))
                    {
                        if (await reader.ReadAsync().ConfigureAwait(false))
                        {
                            // A NULL hash column becomes an empty string and a NULL check digit
                            // becomes -1, so a found row always yields an object, even when both
                            // columns are NULL.
                            var sUnitConfigurationHashCode = string.Empty;
                            var iUnitConfigHashCodeCheckDigit = -1;

                            if (!reader.IsDBNull(0))
                            {
                                sUnitConfigurationHashCode = reader.GetString(0);
                            }
                            if (!reader.IsDBNull(1))
                            {
                                iUnitConfigHashCodeCheckDigit = reader.GetInt32(1);
                            }

                            return new UnitConfigurationHashCode(sUnitConfigurationHashCode, iUnitConfigHashCodeCheckDigit);
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Blocking twin of GetHashCodeForLineItemMasterAsync with the same query, defaults and
        /// null-on-no-row result.
        /// </summary>
        internal UnitConfigurationHashCode GetHashCodeForLineItemMaster(Guid lineItemMasterId)
        {
            using (var conn = new SqlConnection(_connectionStringNoEnlist))
            {
                conn.Open();
                using (var command = new SqlCommand("select UnitConfigHashCode, UnitConfigHashCodeCheckDigit from lineitemmaster where lineitemmasterid = @lineitemmasterid", conn))
                {
                    command.CommandTimeout = DefaultTimeout;
                    command.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterId);

                    using (var reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            var sUnitConfigurationHashCode = string.Empty;
                            var iUnitConfigHashCodeCheckDigit = -1;

                            if (!reader.IsDBNull(0))
                            {
                                sUnitConfigurationHashCode = reader.GetString(0);
                            }
                            if (!reader.IsDBNull(1))
                            {
                                iUnitConfigHashCodeCheckDigit = reader.GetInt32(1);
                            }

                            return new UnitConfigurationHashCode(sUnitConfigurationHashCode, iUnitConfigHashCodeCheckDigit);
                        }
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Resolves the configuration for a line item master from the first row of
        /// LoadLineItemMasterUnitConfiguration. If the row has no stored configuration but has a
        /// hash code, the bytes are fetched by hash from loadFromSecondaryStorage and, failing
        /// that, from LoadUnitConfigHash.
        /// </summary>
        public async Task<UnitConfigurationResult> ObtainUnitConfigurationAsync(Guid lineItemMasterId, Func<string, int, byte[]> loadFromSecondaryStorage)
        {
            var sUnitConfigurationXml = string.Empty;
            byte[] btUnitConfigurationNative = null;
            byte[] btUnitConfigurationFromServer = null;
            string sUnitConfigurationHashCode = "";
            int iUnitConfigHashCodeCheckDigit = -1;

            if (!string.IsNullOrEmpty(_connectionStringNoEnlist))
            {
                using (var oConn = new SqlConnection(_connectionStringNoEnlist))
                {
                    await oConn.OpenAsync().ConfigureAwait(false);
                    using (var oCommand = new SqlCommand("LoadLineItemMasterUnitConfiguration", oConn))
                    {
                        oCommand.CommandTimeout = DefaultTimeout;
                        oCommand.CommandType = CommandType.StoredProcedure;
                        oCommand.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterId);

                        // Set inside the reader block but acted on only after the reader is
                        // disposed. The second command on oConn cannot run while this reader is
                        // still open on the connection.
                        bool loadHash = false;

                        using (var oReader = await oCommand.ExecuteReaderAsync().ConfigureAwait(false))
                        {
                            if (await oReader.ReadAsync().ConfigureAwait(false))
                            {
                                // hash code
                                if (oReader["UnitConfigHashCode"] != DBNull.Value)
                                {
                                    sUnitConfigurationHashCode = (string)oReader["UnitConfigHashCode"];
                                }

                                // TryParse writes 0 into the check digit when it fails, so the
                                // branch resets it to -1. For example, a value of "abc" ends as
                                // -1, while "7" parses to 7. A NULL column short-circuits and
                                // keeps the initial -1.
                                if (oReader["UnitConfigHashCodeCheckDigit"] != DBNull.Value && !int.TryParse(oReader["UnitConfigHashCodeCheckDigit"].ToString(), out iUnitConfigHashCodeCheckDigit))
                                {
                                    iUnitConfigHashCodeCheckDigit = -1;
                                }

                                // Order of preference: both configuration columns NULL with a
                                // non-empty hash means load by hash. Otherwise the compressed
                                // column wins over the XML column when both are present. A row
                                // with no configuration and no hash leaves all three results
                                // empty.
                                if (oReader["UnitConfigurationComp"] == DBNull.Value && oReader["UnitConfiguration"] == DBNull.Value && !string.IsNullOrEmpty(sUnitConfigurationHashCode))
                                {
                                    loadHash = true;
                                }
                                else if (oReader["UnitConfigurationComp"] != DBNull.Value)
                                {
                                    btUnitConfigurationNative = (byte[])oReader["UnitConfigurationComp"];
                                }
                                else if (oReader["UnitConfiguration"] != DBNull.Value)
                                {
                                    sUnitConfigurationXml = (string)oReader["UnitConfiguration"];
                                }
                            }
                        }

                        if (loadHash)
                        {
                            if (loadFromSecondaryStorage != null)
                            {
                                // The callback receives the hash and check digit and may return
                                // null to fall through to the database lookup.
                                btUnitConfigurationFromServer = loadFromSecondaryStorage.Invoke(sUnitConfigurationHashCode, iUnitConfigHashCodeCheckDigit);
                            }
                            if(btUnitConfigurationFromServer == null)
                            {
                                // Database fallback on the still-open connection; it also runs
                                // when no callback was given.
                                btUnitConfigurationFromServer = LoadUnitConfigHash(oConn, sUnitConfigurationHashCode, iUnitConfigHashCodeCheckDigit);
                            }
                        }
                    }
                }
            }

            // Hash-loaded bytes are flagged true and bytes from the compressed column are flagged
            // false.
            if (btUnitConfigurationFromServer != null)
            {
                return new UnitConfigurationResult(btUnitConfigurationFromServer, true);
            }

            if (btUnitConfigurationNative != null)
            {
                return new UnitConfigurationResult(btUnitConfigurationNative, false);
            }

            // Reached with the XML text, or with an empty string when no row was read or neither
            // hash loader returned bytes.
            return sUnitConfigurationXml != null ? new UnitConfigurationResult(sUnitConfigurationXml) : new UnitConfigurationResult();
        }

        /// <summary>
        /// Blocking twin of ObtainUnitConfigurationAsync with the same column priority, fallback
        /// order and result flags.
        /// </summary>
        public UnitConfigurationResult ObtainUnitConfiguration(Guid lineItemMasterId, Func<string, int, byte[]> loadFromSecondaryStorage)
        {
            var sUnitConfigurationXml = string.Empty;
            byte[] btUnitConfigurationNative = null;
            byte[] btUnitConfigurationFromServer = null;
            string sUnitConfigurationHashCode = "";
            int iUnitConfigHashCodeCheckDigit = -1;

            if (!string.IsNullOrEmpty(_connectionStringNoEnlist))
            {
                using (var conn = new SqlConnection(_connectionStringNoEnlist))
                {
                    conn.Open();
                    using (var command = new SqlCommand("LoadLineItemMasterUnitConfiguration", conn))
                    {
                        command.CommandTimeout = DefaultTimeout;
                        command.CommandType = CommandType.StoredProcedure;
                        command.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterId);

                        bool loadHash = false;

                        using (SqlDataReader oReader = command.ExecuteReader())
                        {
                            if (oReader.Read())
                            {
                                // hash code
                                if (oReader["UnitConfigHashCode"] != DBNull.Value)
                                {
                                    sUnitConfigurationHashCode = (string)oReader["UnitConfigHashCode"];
                                }

                                if (oReader["UnitConfigHashCodeCheckDigit"] != DBNull.Value && !int.TryParse(oReader["UnitConfigHashCodeCheckDigit"].ToString(), out iUnitConfigHashCodeCheckDigit))
                                {
                                    iUnitConfigHashCodeCheckDigit = -1;
                                }

                                if (oReader["UnitConfigurationComp"] == DBNull.Value && oReader["UnitConfiguration"] == DBNull.Value && !string.IsNullOrEmpty(sUnitConfigurationHashCode))
                                {
                                    loadHash = true;
                                }
                                else if (oReader["UnitConfigurationComp"] != DBNull.Value)
                                {
                                    btUnitConfigurationNative = (byte[])oReader["UnitConfigurationComp"];
                                }
                                else if (oReader["UnitConfiguration"] != DBNull.Value)
                                {
                                    sUnitConfigurationXml = (string)oReader["UnitConfiguration"];
                                }
                            }
                        }

                        if (loadHash)
                        {
                            if (loadFromSecondaryStorage != null)
                            {
                                btUnitConfigurationFromServer = loadFromSecondaryStorage.Invoke(sUnitConfigurationHashCode, iUnitConfigHashCodeCheckDigit);
                            }
                            if (btUnitConfigurationFromServer == null)
                            {
                                btUnitConfigurationFromServer = LoadUnitConfigHash(conn, sUnitConfigurationHashCode, iUnitConfigHashCodeCheckDigit);
                            }
                        }
                    }
                }
            }

            if (btUnitConfigurationFromServer != null)
            {
                return new UnitConfigurationResult(btUnitConfigurationFromServer, true);
            }

            if (btUnitConfigurationNative != null)
            {
                return new UnitConfigurationResult(btUnitConfigurationNative, false);
            }

            return sUnitConfigurationXml != null ? new UnitConfigurationResult(sUnitConfigurationXml) : new UnitConfigurationResult();
        }

        /// <summary>
        /// Groups the parent/child ID rows of AcquireLineItemIDTableForLineItemMaster into a map
        /// from each parent ID to its distinct child IDs. The result is empty when no rows come
        /// back.
        /// </summary>
        public Dictionary<Guid, List<Guid>> AcquireLineItemIDsForLineItemMaster(Guid lineItemMasterId)
        {
            var oLIDColl = new Dictionary<Guid, List<Guid>>();

            using (var oConn = new SqlConnection(_connectionStringNoEnlist))
            {
                oConn.Open();
                using (SqlCommand oCommand = new SqlCommand("AcquireLineItemIDTableForLineItemMaster", oConn))
                {
                    oCommand.CommandTimeout = DefaultTimeout;
                    oCommand.CommandType = CommandType.StoredProcedure;
                    oCommand.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterId);

                    using (var oReader = oCommand.ExecuteReader())
                    {

                        while (oReader.Read())
                        {
                            // The columns are parsed from their string form. A NULL column becomes
                            // an empty string, which the Guid constructor rejects with a
                            // FormatException.
                            var oLineItemID = new Guid(oReader["ParentID"].ToString());
                            var oSubLIDArray = new Guid(oReader["ChildID"].ToString());
                            List<Guid> oSubLIDColl;
                            // Removing and re-adding the key puts the same list object back, so
                            // its contents carry over. For example, the rows (A,x), (A,y), (A,x)
                            // give {A: [x, y]}.
                            if (oLIDColl.ContainsKey(oLineItemID))
                            {
                                oSubLIDColl = oLIDColl[oLineItemID];
                                oLIDColl.Remove(oLineItemID);
                            }
                            else
                            {
                                oSubLIDColl = new List<Guid>();
                            }

                            if (!oSubLIDColl.Contains(oSubLIDArray))
                            {
                                oSubLIDColl.Add(oSubLIDArray);
                            }

                            oLIDColl.Add(oLineItemID, oSubLIDColl);
                        }
                    }
                }
            }

            return oLIDColl;
        }

        /// <summary>
        /// Opens a connection from the enlisting string, so the save joins any ambient transaction,
        /// then delegates to the overload below.
        /// </summary>
        public void SaveUnitConfigHash(bool isUnitConfigurationLoaded, string hashCode, int checkSum, string oldHashCode, int oldCheckSum, byte[] unitConfigurationNative, Func<byte[]> historyData, object syncLocker)
        {
            using (var conn = new SqlConnection(_connectionString))
            {
                conn.Open();
                SaveUnitConfigHash(isUnitConfigurationLoaded, hashCode, checkSum, conn, oldHashCode, oldCheckSum, unitConfigurationNative, historyData, syncLocker);
            }
        }

        /// <summary>
        /// Records a hash in the hash store. historyData is invoked exactly once when
        /// isUnitConfigurationLoaded is true and never otherwise. A null or empty hashCode returns
        /// before any lock or database call.
        /// </summary>
        public void SaveUnitConfigHash(bool isUnitConfigurationLoaded, string hashCode, int checkSum, SqlConnection conn, string oldHashCode, int oldCheckSum, byte[] unitConfigurationNative, Func<byte[]> historyData, object syncLocker)
        {
            if (string.IsNullOrEmpty(hashCode))
            {
                return;
            }

            // The existence check and the insert that follows it run under the caller's lock, so
            // callers sharing one locker do not both insert the same hash. A null locker makes the
            // lock statement throw.
            lock (syncLocker)
            {

                // When no configuration was loaded, only the hash row's date is refreshed and the
                // native bytes are ignored.
                if (!isUnitConfigurationLoaded)
                {
                    DataAccessInternalSql.UpdateUnitConfigHashDate(hashCode, checkSum, conn, DefaultTimeout);

                }
                else
                {

                    byte[] bt = null;
                    // For a new hash, the native configuration, the history bytes and the previous
                    // hash and checksum are stored together.
                    if (!UnitHashExists(hashCode, checkSum, false, conn, DefaultTimeout))
                    {
                        bt = historyData();
                        DataAccessInternalSql.AddUnitConfigHash(hashCode, checkSum, unitConfigurationNative, bt, conn, DefaultTimeout, oldHashCode, oldCheckSum);
                    }
                    else
                    {
                        DataAccessInternalSql.UpdateUnitConfigHashDate(hashCode, checkSum, conn, DefaultTimeout);
                        byte[] bt2 = historyData();
                        // For an existing hash, history XML is attached only when the callback
                        // returned data and none is stored yet, so an existing history entry is
                        // never overwritten.
                        if (bt2 != null && bt2.Length > 0 && !UnitHashAttributeXmlExists(hashCode, checkSum, conn))
                        {
                            DataAccessInternalSql.AddAttributeHistoryXmlToUnitConfigHash(hashCode, checkSum, bt2, conn);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Opens a connection from the enlisting string and delegates to the overload below.
        /// </summary>
        public byte[] LoadAttributeHistoryXml(Guid lineitemMasterId, string hashCode, int checkDigit)
        {
            using (var conn = new SqlConnection(_connectionString))
            {
                conn.Open();
                return LoadAttributeHistoryXml(lineitemMasterId, hashCode, checkDigit, conn);
            }
        }

        public byte[] LoadAttributeHistoryXml(Guid lineitemMasterId, string hashCode, int checkDigit, SqlConnection conn)
        {
            // Returns null without a query only when both lookup keys are missing. If either is
            // present, the procedure receives both, with a null hash sent as an empty string.
            if (string.IsNullOrEmpty(hashCode) && lineitemMasterId == Guid.Empty)
            {
                return null;
            }

            using (var oCommand = new SqlCommand("GetAttributeHistoryXML", conn))
            {
                oCommand.CommandTimeout = DefaultTimeout;
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@LineitemMasterID", lineitemMasterId);
                oCommand.Parameters.AddWithValue("@CheckDigit", checkDigit);
                oCommand.Parameters.AddWithValue("@HashCode", hashCode ?? string.Empty);

                using (SqlDataReader r = oCommand.ExecuteReader())
                {
                    // Returns null both when no row comes back and when the first column is NULL.
                    if (r.Read() && !r.IsDBNull(0))
                    {
                        return (byte[])r[0];
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Opens its own non-enlisting connection and returns the bytes stored for the hash and
        /// check digit, or null.
        /// </summary>
        public async Task<byte[]> LoadUnitConfigHashAsync(string hashCode, int checkDigit)
        {
            using (var oConn = new SqlConnection(_connectionStringNoEnlist))
            {
                await oConn.OpenAsync().ConfigureAwait(false);
                return await LoadUnitConfigHashAsync(oConn, hashCode, checkDigit).ConfigureAwait(false);
            }
        }

        private async Task<byte[]> LoadUnitConfigHashAsync(SqlConnection conn, string hashCode, int checkDigit)
        {
            byte[] unitConfigHash = null;
            using (var oCommand = new SqlCommand("LoadUnitConfigHash", conn))
            {
                oCommand.CommandTimeout = DefaultTimeout;
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@CheckDigit", checkDigit);
                // The hash is sent as fixed-length char rather than the nvarchar that AddWithValue
                // would infer from a string.
                oCommand.Parameters.Add(new SqlParameter("@HashCode", hashCode) { SqlDbType = SqlDbType.Char });

                using (var oReader = await oCommand.ExecuteReaderAsync().ConfigureAwait(false))
                {
                    if (await oReader.ReadAsync().ConfigureAwait(false) && !await oReader.IsDBNullAsync(0).ConfigureAwait(false))
                    {
                        unitConfigHash = (byte[])oReader[0];
                    }
                }
            }

            return unitConfigHash;
        }

        public byte[] LoadUnitConfigHash(string hashCode, int checkDigit)
        {
            using (var conn = new SqlConnection(_connectionStringNoEnlist))
            {
                conn.Open();
                return LoadUnitConfigHash(conn, hashCode, checkDigit);
            }
        }

        /// <summary>
        /// Blocking twin of the async lookup. ObtainUnitConfiguration also calls it on its own open
        /// connection.
        /// </summary>
        private byte[] LoadUnitConfigHash(SqlConnection conn, string hashCode, int checkDigit)
        {
            byte[] unitConfigHash = null;
            using (var oCommand = new SqlCommand("LoadUnitConfigHash", conn))
            {
                oCommand.CommandTimeout = DefaultTimeout;
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@CheckDigit", checkDigit);
                oCommand.Parameters.Add(new SqlParameter("@HashCode", hashCode) { SqlDbType = SqlDbType.Char });

                using (var oReader = oCommand.ExecuteReader())
                {
                    if (oReader.Read() && !oReader.IsDBNull(0))
                    {
                        unitConfigHash = (byte[])oReader[0];
                    }
                }
            }

            return unitConfigHash;
        }

        /// <summary>
        /// Opens a connection from the enlisting string and delegates to the overload below.
        /// </summary>
        public bool UnitHashAttributeXmlExists(string hashCode, int checkDigit)
        {
            using (var conn = new SqlConnection(_connectionString))
            {
                conn.Open();
                return UnitHashAttributeXmlExists(hashCode, checkDigit, conn);
            }
        }

        public bool UnitHashAttributeXmlExists(string hashCode, int checkDigit, SqlConnection pplusConn)
        {
            using (var oCommand = new SqlCommand("UnitHashAttributeXMLExists", pplusConn))
            {
                oCommand.CommandTimeout = DefaultTimeout;
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@CheckSum", checkDigit);
                oCommand.Parameters.Add(new SqlParameter("@HashCode", hashCode) { SqlDbType = SqlDbType.Char });

                using (SqlDataReader r = oCommand.ExecuteReader())
                {
                    // Any row returned counts as existing; the row's contents are not inspected.
                    return r.Read();
                }
            }
        }

        /// <summary>
        /// Opens a connection from the enlisting string and checks with DefaultTimeout.
        /// </summary>
        public bool UnitHashExists(string hashCode, int checkDigit, bool checkAttributeXml)
        {
            using (var conn = new SqlConnection(_connectionString))
            {
                conn.Open();
                return UnitHashExists(hashCode, checkDigit, checkAttributeXml, conn, DefaultTimeout);
            }
        }

        public bool UnitHashExists(string hashCode, int checkDigit, bool checkAttributeXml, SqlConnection pplusConn, int commandTimeOut)
        {
            using (var oCommand = new SqlCommand("UnitHashExists", pplusConn))
            {
                oCommand.CommandTimeout = commandTimeOut;
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@CheckSum", checkDigit);
                oCommand.Parameters.Add(new SqlParameter("@HashCode", hashCode) { SqlDbType = SqlDbType.Char });
                // The flag is sent as 0 or 1.
                oCommand.Parameters.AddWithValue("@CheckAttributeXML", Convert.ToInt32(checkAttributeXml));

                // ExecuteScalar returns null only when no row comes back. A row whose first column
                // is NULL yields DBNull and still counts as existing.
                return oCommand.ExecuteScalar() != null;
            }
        }

        /// <summary>
        /// Registers a hash with no native or history data, on a non-enlisting connection. Nothing
        /// is written when the hash already exists, so repeated calls add at most one entry. There
        /// is no lock here, unlike SaveUnitConfigHash.
        /// </summary>
        public void AddUnitConfigHash(string hashCode, int checkDigit, string oldHashCode, int oldCheckSum)
        {
            using (var plusConn = new SqlConnection(_connectionStringNoEnlist))
            {
                plusConn.Open();
                if (!UnitHashExists(hashCode, checkDigit, false, plusConn, DefaultTimeout))
                {
                    DataAccessInternalSql.AddUnitConfigHash(hashCode, checkDigit, null, null, plusConn, DefaultTimeout, oldHashCode, oldCheckSum);
                }
            }
        }

        /// <summary>
        /// Refreshes the date on a hash entry through a non-enlisting connection.
        /// </summary>
        public void UpdateUnitConfigHashDate(string hashCode, int checkDigit)
        {
            using (var conn = new SqlConnection(_connectionStringNoEnlist))
            {
                conn.Open();
                DataAccessInternalSql.UpdateUnitConfigHashDate(hashCode, checkDigit, conn, DefaultTimeout);
            }
        }
    }
}
