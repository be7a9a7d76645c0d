/*
 * Runs single parameterized SQL statements and stored procedures on a connection that the caller
 * supplies, opens and owns, so each helper can take part in that caller's work; none of them
 * opens, closes or disposes it. Reads return neutral values (empty string, Guid.Empty, the enum's
 * zero value, 0 or null) when no row or a NULL matches, since ExecuteScalar gives null for no row
 * and DBNull for a NULL column. Binary columns go through Zip both ways:
 * EnsureUnitDrawingHashEntryExists zips the drawings that LoadUnitDrawingHash unzips.
 * DiscountTranslations is shared static state that GetDiscountTranslationData replaces as a whole.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using ZALDETIA.UpdatePKBusinessLogic;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// The server data access's helpers that work on an open connection alone, so that other data
    /// accesses (LineItemOptions, the archive) can use them inside their own connection. Unit
    /// drawings are stored once per hash code and check digit in UnitDrawingHashes.
    /// </summary>
    public static class RemoteDataAccessSQLStatic
    {
        /// <summary>The line item's BOM XML (stored zipped), or an empty string when it has none.</summary>
        public static string GetBomXML(SqlConnection connection, int commandTimeout, Guid lineItemID)
        {
            // commandTimeout is in seconds, as SqlCommand.CommandTimeout takes it, and 0 waits
            // without limit.
            using (SqlCommand command = new SqlCommand("SELECT BOM FROM LineItems WHERE LineItemID = @LineItemID", connection))
            {
                command.CommandTimeout = commandTimeout;
                command.Parameters.AddWithValue("@LineItemID", lineItemID);
                object bom = command.ExecuteScalar();
                // The cast assumes BOM is a binary column; the unzipped data comes back as a
                // string.
                return bom == null || bom == DBNull.Value ? string.Empty : Zip.UnZipData((byte[])bom);
            }
        }

        /// <summary>The IDs of the master's line items, in line number order.</summary>
        public static List<Guid> GetLineItemIDsFromLineItemMasterID(SqlConnection connection, int commandTimeout, Guid lineItemMasterID)
        {
            List<Guid> ids = new List<Guid>();
            // Ordering by LineNumber is what gives the list its order; a master with no lines
            // yields an empty list, not null.
            using (SqlCommand command = new SqlCommand("SELECT LineItemID FROM LineItems WHERE LineItemMasterID = @LineItemMasterID ORDER BY LineNumber", connection))
            {
                command.CommandTimeout = commandTimeout;
                command.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                        ids.Add(reader.GetGuid(0));
                }
            }
            return ids;
        }

        /// <summary>
        /// The master's line items as a tree (each line with the lines whose ParentLineItemID it
        /// is); their IDs are also added to lineItemIDs, in line number order.
        /// </summary>
        public static LineItemIDList GetLineItemIDListForUnitConfigConversion(SqlConnection connection, int commandTimeout, Guid lineItemMasterID, ref List<Guid> lineItemIDs)
        {
            // Each pair holds a line's ID and its parent's ID, with Guid.Empty standing for a
            // top-level line whose ParentLineItemID is NULL.
            List<KeyValuePair<Guid, Guid>> lines = new List<KeyValuePair<Guid, Guid>>();
            using (SqlCommand command = new SqlCommand("SELECT LineItemID, ParentLineItemID FROM LineItems WHERE LineItemMasterID = @LineItemMasterID ORDER BY LineNumber", connection))
            {
                command.CommandTimeout = commandTimeout;
                command.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                        lines.Add(new KeyValuePair<Guid, Guid>(reader.GetGuid(0), reader.IsDBNull(1) ? Guid.Empty : reader.GetGuid(1)));
                }
            }
            // Because lineItemIDs is passed by ref, a null list is replaced by a new one that the
            // caller receives; an existing list is appended to and not cleared, so two calls with
            // the same list add each ID twice.
            if (lineItemIDs == null)
                lineItemIDs = new List<Guid>();
            foreach (KeyValuePair<Guid, Guid> line in lines)
                lineItemIDs.Add(line.Key);
            LineItemIDList tree = new LineItemIDList();
            // Starting from Guid.Empty picks out the top-level lines; a line whose parent is not
            // among this master's lines is never reached, so it appears in lineItemIDs but not in
            // the tree.
            AddChildren(tree, lines, Guid.Empty);
            return tree;
        }

        /// <summary>
        /// Scans every line for each parent, so children keep line number order; for lines A (top
        /// level), B (parent A) and C (top level), the tree is A with child B, then C.
        /// </summary>
        private static void AddChildren(LineItemIDList list, List<KeyValuePair<Guid, Guid>> lines, Guid parentID)
        {
            foreach (KeyValuePair<Guid, Guid> line in lines)
            {
                if (line.Value != parentID)
                    continue;
                // ParentLineItemID is set to the line's own ID, and the recursion fills ChildIDs
                // before the node is added to the list.
                LineItemID id = new LineItemID { ParentLineItemID = line.Key };
                AddChildren(id.ChildIDs, lines, line.Key);
                list.Add(id);
            }
        }

        /// <summary>Adds the client's groupings (those not deleted) to the list.</summary>
        public static void GetClientGroupingsForClient(SqlConnection connection, Guid clientID, List<ClientGrouping> groupings)
        {
            // NOLOCK reads both tables without taking shared locks, and a grouping counts as live
            // when Deleted is NULL or 0; no timeout is set here, so the SqlCommand default of 30
            // seconds applies.
            using (SqlCommand command = new SqlCommand("SELECT CG.ClientGroupingID, CG.IntegrationID, CG.IntegrationID2 FROM ClientsToClientGroupings CTCG WITH (NOLOCK) INNER JOIN ClientGroupings CG WITH (NOLOCK) ON CG.ClientGroupingID = CTCG.ClientGroupingID WHERE CTCG.ClientID = @ClientID AND (CG.Deleted IS NULL OR CG.Deleted = 0)", connection))
            {
                command.Parameters.AddWithValue("@ClientID", clientID);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        // Rows are appended to the caller's list without clearing it, and NULL
                        // integration IDs become empty strings.
                        groupings.Add(new ClientGrouping
                        {
                            ClientGroupingID = reader.GetGuid(0),
                            IntegrationID = reader.IsDBNull(1) ? string.Empty : reader.GetString(1),
                            IntegrationID2 = reader.IsDBNull(2) ? string.Empty : reader.GetString(2)
                        });
                    }
                }
            }
        }

        /// <summary>The quote of the line item master; empty when there is no such master.</summary>
        public static Guid GetQuoteIDFromLineItemMaster(SqlConnection connection, int commandTimeout, Guid lineItemMasterID)
        {
            using (SqlCommand command = new SqlCommand("SELECT QuoteID FROM LineItemMaster WHERE LineItemMasterID = @LineItemMasterID", connection))
            {
                command.CommandTimeout = commandTimeout;
                command.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                object id = command.ExecuteScalar();
                // No matching master (null) and a NULL QuoteID (DBNull) both give Guid.Empty.
                return id == null || id == DBNull.Value ? Guid.Empty : (Guid)id;
            }
        }

        /// <summary>The quote's status as the Quotes table stores it (its number).</summary>
        public static QuoteStatus GetQuoteStatus(SqlConnection connection, int commandTimeout, Guid quoteID)
        {
            using (SqlCommand command = new SqlCommand("SELECT Status FROM Quotes WHERE QuoteID = @QuoteID", connection))
            {
                command.CommandTimeout = commandTimeout;
                command.Parameters.AddWithValue("@QuoteID", quoteID);
                object status = command.ExecuteScalar();
                // Convert.ToInt32 accepts any integer column width; a missing quote or a NULL
                // status gives the enum's zero value, which callers cannot tell apart from a
                // stored 0.
                return status == null || status == DBNull.Value ? default(QuoteStatus) : (QuoteStatus)Convert.ToInt32(status);
            }
        }

        /// <summary>The serialized drawing stored under the hash code and check digit (the server's LoadUnitDrawingHash, which LineItemOptions calls too); null when none is.</summary>
        public static byte[] LoadUnitDrawingHash(string hashCode, int checkDigit, SqlConnection connection, int commandTimeout)
        {
            // Runs the LoadUnitDrawingHash stored procedure and passes the check digit and the
            // hash code as named parameters.
            using (SqlCommand command = new SqlCommand("LoadUnitDrawingHash", connection) { CommandType = CommandType.StoredProcedure })
            {
                command.CommandTimeout = commandTimeout;
                command.Parameters.AddWithValue("@CheckDigit", checkDigit);
                command.Parameters.AddWithValue("@HashCode", hashCode);
                object primes = command.ExecuteScalar();
                // The stored bytes were zipped by EnsureUnitDrawingHashEntryExists, so they are
                // unzipped here before being returned.
                return primes == null || primes == DBNull.Value ? null : Zip.UnZipDataByte((byte[])primes);
            }
        }

        public static bool UnitDrawingHashExists(string hashCode, int checkDigit, SqlConnection connection, int commandTimeout)
        {
            // The check digit is matched against the [Checksum] column, and any count above zero
            // means a drawing is stored.
            using (SqlCommand command = new SqlCommand("SELECT COUNT(*) FROM UnitDrawingHashes WHERE HashCode = @HashCode AND [Checksum] = @Checksum", connection))
            {
                command.CommandTimeout = commandTimeout;
                command.Parameters.AddWithValue("@HashCode", hashCode);
                command.Parameters.AddWithValue("@Checksum", checkDigit);
                return Convert.ToInt32(command.ExecuteScalar()) > 0;
            }
        }

        /// <summary>
        /// Stores the drawing under its hash code and check digit unless one is stored already
        /// (drawings without a hash code or without data are not stored). The prior hash code and
        /// check digit are those the line's saved row holds: when they are the same, its drawing is
        /// stored already.
        /// </summary>
        public static void EnsureUnitDrawingHashEntryExists(string hashCode, int checkDigit, byte[] serializedDrawingPrimes, SqlConnection connection, int commandTimeout, string priorHashCode, int priorCheckDigit)
        {
            // Returns without a query for a null or empty hash code, for missing drawing data, or
            // for a hash code and check digit equal to the prior ones; a line first saved with a
            // null priorHashCode and a new hash code goes on to the insert.
            if (string.IsNullOrEmpty(hashCode) || serializedDrawingPrimes == null || (hashCode == priorHashCode && checkDigit == priorCheckDigit))
                return;
            // Because the check and the insert run in one batch, saving the same drawing again
            // from another line leaves only one row per hash code and check digit.
            using (SqlCommand command = new SqlCommand("IF NOT EXISTS (SELECT 1 FROM UnitDrawingHashes WHERE HashCode = @HashCode AND [Checksum] = @Checksum) INSERT INTO UnitDrawingHashes (HashCode, [Checksum], DrawingPrimes) VALUES (@HashCode, @Checksum, @DrawingPrimes)", connection))
            {
                command.CommandTimeout = commandTimeout;
                command.Parameters.AddWithValue("@HashCode", hashCode);
                command.Parameters.AddWithValue("@Checksum", checkDigit);
                // The drawing is zipped before it is stored, matching the unzip in
                // LoadUnitDrawingHash.
                command.Parameters.AddWithValue("@DrawingPrimes", Zip.ZipData(serializedDrawingPrimes));
                command.ExecuteNonQuery();
            }
        }

        /// <summary>The version of the licence agreement the user accepted (Users.EULAVersion, as user management keeps it); 0 when none.</summary>
        public static int GetEULAAcceptedVersion(SqlConnection connection, Guid userID)
        {
            using (SqlCommand command = new SqlCommand("SELECT EULAVersion FROM Users WHERE UserID = @UserID", connection))
            {
                command.Parameters.AddWithValue("@UserID", userID);
                object version = command.ExecuteScalar();
                // A missing user and a NULL EULAVersion both read as 0.
                return version == null || version == DBNull.Value ? 0 : Convert.ToInt32(version);
            }
        }

        public static void UpdateEULAAcceptance(SqlConnection connection, Guid userID, int acceptedVersion)
        {
            // An unknown user ID updates no row and raises no error, since the affected row count
            // is not checked.
            using (SqlCommand command = new SqlCommand("UPDATE Users SET EULAVersion = @Version WHERE UserID = @UserID", connection))
            {
                command.Parameters.AddWithValue("@Version", acceptedVersion);
                command.Parameters.AddWithValue("@UserID", userID);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>The translated names and descriptions of the discounts, by discount and culture (LCID); loaded by GetDiscountTranslationData.</summary>
        public static Dictionary<Guid, Dictionary<int, KeyValuePair<string, string>>> DiscountTranslations { get; private set; } = new Dictionary<Guid, Dictionary<int, KeyValuePair<string, string>>>();

        /// <summary>
        /// Builds a fresh dictionary and assigns it only after every row has been read, so readers
        /// of DiscountTranslations see either the old set or the new one whole, and a failed read
        /// keeps the old set.
        /// </summary>
        public static void GetDiscountTranslationData(SqlConnection connection)
        {
            Dictionary<Guid, Dictionary<int, KeyValuePair<string, string>>> translations = new Dictionary<Guid, Dictionary<int, KeyValuePair<string, string>>>();
            using (SqlCommand command = new SqlCommand("SELECT DiscountID, LCID, TranslatedName, TranslatedDescription FROM DiscountTranslations", connection))
            using (SqlDataReader reader = command.ExecuteReader())
            {
                while (reader.Read())
                {
                    Dictionary<int, KeyValuePair<string, string>> byCulture;
                    // The first row of a discount creates its per-culture dictionary, and later
                    // rows for that discount reuse it.
                    if (!translations.TryGetValue(reader.GetGuid(0), out byCulture))
                        translations[reader.GetGuid(0)] = byCulture = new Dictionary<int, KeyValuePair<string, string>>();
                    // A repeated pair of discount and LCID keeps the last row read, and NULL texts
                    // become empty strings.
                    byCulture[reader.GetInt32(1)] = new KeyValuePair<string, string>(reader.IsDBNull(2) ? string.Empty : reader.GetString(2), reader.IsDBNull(3) ? string.Empty : reader.GetString(3));
                }
            }
            DiscountTranslations = translations;
        }

        /// <summary>The PK update results of the quote's masters (stored zipped, as SaveLineItemMasterUpdatePKResult writes them), by master.</summary>
        public static UpdatePKResultDictionary GetUpdatePKResultsForQuote(Guid quoteID, SqlConnection connection)
        {
            // Results are keyed by master ID (the LIMID column), and a repeated master keeps its
            // last row.
            UpdatePKResultDictionary results = new UpdatePKResultDictionary();
            using (SqlCommand command = new SqlCommand("GetUpdatePKResultsForQuote", connection))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.Parameters.AddWithValue("@QuoteID", quoteID);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        UpdatePKResult result = new UpdatePKResult();
                        // The Result column is cast straight to bytes and unzipped before
                        // LoadSerialization parses it.
                        result.LoadSerialization(Zip.UnZipData((byte[])reader["Result"]));
                        results[(Guid)reader["LIMID"]] = result;
                    }
                }
            }
            return results;
        }

        public static void MarkLineItemMasterUpdatePKResultAsViewed(Guid lineItemMasterID, bool viewed, SqlConnection connection)
        {
            using (SqlCommand command = new SqlCommand("MarkUpdatePKResultsForLIMAsViewed", connection))
            {
                command.CommandType = CommandType.StoredProcedure;
                // Sets the viewed flag of the master's PK update results through the stored
                // procedure; passing false marks them as not viewed.
                command.Parameters.AddWithValue("@LIMID", lineItemMasterID);
                command.Parameters.AddWithValue("@Viewed", viewed);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>How the quote's hash codes were made (Quotes2, where the quote save writes it); the first version when the quote stores none.</summary>
        public static QuoteHashCodeTypeVersion GetQuoteHashCodeTypeVersion(Guid quoteID, SqlConnection connection)
        {
            using (SqlCommand command = new SqlCommand("SELECT HashCodeTypeVersion FROM Quotes2 WHERE QuoteID = @QuoteID", connection))
            {
                command.Parameters.AddWithValue("@QuoteID", quoteID);
                object version = command.ExecuteScalar();
                // default(QuoteHashCodeTypeVersion) is the enum's zero value, which is taken here
                // when there is no row or the column is NULL.
                return version == null || version == DBNull.Value ? default(QuoteHashCodeTypeVersion) : (QuoteHashCodeTypeVersion)Convert.ToInt32(version);
            }
        }

        public static void UpdateQuoteErrorStatusAndMessage(Guid quoteID, QuoteErrors errorStatus, string errorStatusMessage, int commandTimeout, SqlConnection connection)
        {
            using (SqlCommand command = new SqlCommand("UPDATE Quotes SET ErrorStatus = @ErrorStatus, ErrorStatusMessage = @ErrorStatusMessage WHERE QuoteID = @QuoteID", connection))
            {
                command.CommandTimeout = commandTimeout;
                // The enum is sent as its integer value.
                command.Parameters.AddWithValue("@ErrorStatus", (int)errorStatus);
                // A null message is sent as DBNull so the column is set to NULL; AddWithValue with
                // a plain null would leave the parameter unsent, and the command would fail.
                command.Parameters.AddWithValue("@ErrorStatusMessage", (object)errorStatusMessage ?? DBNull.Value);
                command.Parameters.AddWithValue("@QuoteID", quoteID);
                command.ExecuteNonQuery();
            }
        }
    }
}
