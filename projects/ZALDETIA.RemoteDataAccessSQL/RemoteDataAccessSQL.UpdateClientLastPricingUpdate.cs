/*
 * Reads and writes SQL Server data for pricing promotions, delayed-release screens, chunked
 * support files, queued emails, archived error logs and touch times. Each method runs a stored
 * procedure or a parameterized text query on its own connection, except the two promotion loaders,
 * which use a connection the caller passes in. GetActivePromotions runs three queries in a fixed
 * order on one command: promotions, then their discounts, then client overrides. The overrides can
 * only change discounts that the earlier pass has already collected. ID lists go to stored
 * procedures as comma-terminated strings, and the two email senders and the group lookup turn any
 * exception into a false result.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.NameValue;
using ZALDETIA.IDataAccess;
using ZALDETIA.UpdatePKBusinessLogic;


using Newtonsoft.Json;

using static TormeVex.Calendar;
using static TormeVex.TouchImport;
using static TormeVex.WorkOrderScreen;
using static TormeVex.WorkOrderScreen.CompletedScreen;
using static System.Convert;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL:ARemoteDataAccessSQL
	{
        #region Pricing

        /// <summary>
        /// When PromotionID is greater than zero, only the promotion ID matters and
        /// SpecifiedClients is not read. When PromotionID is zero or negative, the client GUIDs are
        /// joined into one string. A null SpecifiedClients in that case throws a
        /// NullReferenceException in the foreach before any database call.
        /// </summary>
        public override void UpdateClientLastPricingUpdate(int PromotionID, List<Guid> SpecifiedClients)
        {
            // The connection from GetSqlConnection is used without Open, so it must come back
            // already open; the using block disposes it when the call ends.
            using (SqlConnection oConn = GetSqlConnection())
            {
                // With a positive PromotionID this stays an empty string, so the procedure gets ''
                // for @ClientIDs rather than NULL.
                string ClientsIDs = "";
                if (PromotionID <= 0)
                {
                    StringBuilder oClientBuilder = new StringBuilder();
                    foreach (Guid gClientID in SpecifiedClients)
                    {
                        oClientBuilder.Append(gClientID.ToString());
                        // Every ID, including the last, is followed by a comma, so two clients
                        // give "guid1,guid2," and an empty list gives "".
                        oClientBuilder.Append(",");
                    }
                    ClientsIDs = oClientBuilder.ToString();
                }

                using (SqlCommand oCommand = new SqlCommand("ClientSetLastPricingUpdateForPromotion", oConn))
                {
                    oCommand.CommandType = CommandType.StoredProcedure;
                    oCommand.CommandTimeout = CommandTimeOut;

                    oCommand.Parameters.Add(new SqlParameter("@PromotionID", PromotionID));
                    oCommand.Parameters.Add(new SqlParameter("@ClientIDs", ClientsIDs));

                    // The procedure's result set, if any, is not read; only its side effect on the
                    // clients matters here.
                    oCommand.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns true as soon as one promotion linked to the client has started or stopped inside
        /// the window since the last check. Stop dates count in the half-open range
        /// [LastCheckedDate, CurrentDate), start dates in (LastCheckedDate, CurrentDate]. For
        /// example, with a last check on day 1 and a current date of day 10, a stop on day 1 counts
        /// and a stop on day 10 does not. A start on day 10 counts and a start on day 1 does not.
        /// </summary>
        public override bool PromotionsOutOfDate(Guid ClientID, DateTime LastCheckedDate, DateTime CurrentDate)
        {
            bool bRetVal = false;

            using (SqlConnection oConn = GetSqlConnection())
            {
                // Deleted promotions and those flagged SelectedOnQuoteHeader are excluded; in SQL,
                // a NULL flag also fails the <> 1 test, so those rows are dropped too.
                using (SqlCommand oCommand = new SqlCommand("SELECT Promotions.StartDate, Promotions.StopDate " +
                                                            "FROM Promotions " +
                                                            "INNER JOIN PromotionsToClients ON Promotions.ID = PromotionsToClients.PromotionID " +
                                                            "WHERE Promotions.Deleted=0 AND PromotionsToClients.ClientID = @ClientID and Promotions.SelectedOnQuoteHeader <> 1", oConn))
                {
                    oCommand.CommandType = CommandType.Text;
                    oCommand.CommandTimeout = CommandTimeOut;
                    // The client ID is sent as its string form and compared by SQL Server against
                    // the stored uniqueidentifier, unlike the typed UniqueIdentifier parameters in
                    // the loaders below.
                    oCommand.Parameters.AddWithValue("@ClientID", ClientID.ToString());

                    using (SqlDataReader oReader = oCommand.ExecuteReader())
                    {
                        while (oReader.Read())
                        {
                            // A direct cast, so a NULL StopDate or StartDate in a row throws
                            // InvalidCastException and ends the check with an exception rather
                            // than false.
                            DateTime dtStopDate = (DateTime)oReader["StopDate"];
                            if (dtStopDate >= LastCheckedDate &&
                                dtStopDate < CurrentDate)
                            {
                                bRetVal = true;
                                // Stopping at the first match leaves the rest of the rows unread;
                                // disposing the reader discards them.
                                break;
                            }
                            DateTime dtStartDate = (DateTime)oReader["StartDate"];
                            if (dtStartDate > LastCheckedDate &&
                                dtStartDate <= CurrentDate)
                            {
                                bRetVal = true;
                                break;
                            }
                        }
                    }
                }
            }

            return bRetVal;
        }

        /// <summary>
        /// Returns the header-level promotions of the client that are active on EffectiveDate, plus
        /// the promotion QuotePromotionID whatever its dates. The caller owns pplusConn, which must
        /// already be open and is not closed here.
        /// </summary>
        private PromotionList GetActivePromotionsFromDatabaseForQuoteHeader(Guid ClientID, DateTime EffectiveDate, Int32 QuotePromotionID, SqlConnection pplusConn)
        {
            // Dropping the time lets an afternoon effective date on the last day still pass
            // StopDate when StopDate is stored at midnight: 15:30 on the stop day becomes 00:00
            // and satisfies <=.
            DateTime EffectiveDateToCheck = EffectiveDate.Date;
            PromotionList oPromotions = new PromotionList();

            SortedList<int, object> oPromotionsAlreadyAdded = new SortedList<int, object>();

            // The OR lets the quote's own promotion through even when it is not a header
            // promotion; a QuotePromotionID that matches no linked promotion only removes that
            // extra row.
            using (SqlCommand oCommand = new SqlCommand("SELECT Promotions.* " +
                                                        "FROM Promotions " +
                                                        "INNER JOIN PromotionsToClients ON Promotions.ID = PromotionsToClients.PromotionID " +
                                                        "WHERE Promotions.Deleted=0 AND PromotionsToClients.ClientID = @ClientID and (Promotions.SelectedOnQuoteHeader = 1 or Promotions.ID = @QuotePromotionID)"
                                                        , pplusConn))
            {
                SqlParameter oClientIDParam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                oClientIDParam.Value = ClientID;
                oCommand.Parameters.Add(oClientIDParam);
                SqlParameter oQuotePromoID = new SqlParameter("@QuotePromotionID", SqlDbType.Int);
                oQuotePromoID.Value = QuotePromotionID;
                oCommand.Parameters.Add(oQuotePromoID);
                oCommand.CommandType = CommandType.Text;
                oCommand.CommandTimeout = CommandTimeOut;

                using (SqlDataReader oReader = oCommand.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        DateTime StartDate = (DateTime)oReader["StartDate"];
                        DateTime StopDate = (DateTime)oReader["StopDate"];
                        int PromotionID = Convert.ToInt32(oReader["ID"]);
                        // Rows outside their date range are kept only when they are the quote's
                        // promotion. The query already restricts rows to header promotions or that
                        // ID, so both kinds face the same date test.
                        if ((EffectiveDateToCheck >= StartDate && EffectiveDateToCheck <= StopDate) || QuotePromotionID == PromotionID)
                        {
                            Promotion oPromotion = new Promotion();
                            oPromotion.ID = PromotionID;
                            oPromotion.Name = oReader["Name"].ToString();
                            oPromotion.StartDate = StartDate;
                            oPromotion.StopDate = StopDate;
                            oPromotion.Description = oReader["Description"].ToString();
                            oPromotion.LastUpdated = (DateTime)oReader["LastUpdated"];
                            // When Backendname or SelectedOnQuoteHeader is NULL, the Promotion
                            // keeps whatever default its constructor gives those properties.
                            if (oReader["Backendname"] != System.DBNull.Value)
                            {
                                oPromotion.BackendName = oReader["Backendname"].ToString();
                            }
                            if (oReader["SelectedOnQuoteHeader"] != System.DBNull.Value)
                            {
                                oPromotion.SelectedOnQuoteHeader = Convert.ToBoolean(oReader["SelectedOnQuoteHeader"]);
                            }

                            oPromotions.Add(oPromotion);

                            oPromotionsAlreadyAdded[PromotionID] = null;
                        }
                    }
                }
            }

            return oPromotions;
        }

        /// <summary>
        /// Fills Promotions with the client's non-header promotions that are active on
        /// EffectiveDate, plus any whose ID is in forcedPromotions. It then fills Discounts with
        /// those promotions' discounts as fractions, with client-specific overrides applied. Both
        /// out lists are always assigned, even when they end up empty. pplusConn belongs to the
        /// caller and must be open.
        /// </summary>
        private void GetActivePromotions(Guid ClientID, DateTime EffectiveDate, out PromotionList Promotions, out DiscountInfoList Discounts, List<int> forcedPromotions, SqlConnection pplusConn)
        {
            DateTime EffectiveDateToCheck = EffectiveDate.Date;
            Promotions = new PromotionList();
            Discounts = new DiscountInfoList();

            SortedList<int, object> oPromotionsAlreadyAdded = new SortedList<int, object>();

            string strIDsSpecified = string.Empty;
            // A null or empty forcedPromotions adds no clause, so only non-header promotions in
            // their date range can be returned.
            if (forcedPromotions != null && forcedPromotions.Count > 0)
            {
                // The forced IDs become a literal IN list in the statement text, and the OR lets a
                // forced promotion through even if it is a header promotion.
                strIDsSpecified = " OR Promotions.ID IN (" + HelperFunctions.ConvertIntListToCommaDelimitedList(forcedPromotions) + ")";
            }

            using SqlCommand oCommand = new SqlCommand("SELECT Promotions.* " +
                                                 "FROM Promotions " +
                                                 "INNER JOIN PromotionsToClients ON Promotions.ID = PromotionsToClients.PromotionID " +
                                                 "WHERE Promotions.Deleted=0 AND PromotionsToClients.ClientID = @ClientID and (Promotions.SelectedOnQuoteHeader <> 1" + strIDsSpecified + ")",
                                                 pplusConn);
            // The parameter is typed as UniqueIdentifier and stays on the command for all three
            // queries below, which each refer to @ClientID.
            SqlParameter oClientIDParam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
            oClientIDParam.Value = ClientID;
            oCommand.Parameters.Add(oClientIDParam);
            oCommand.CommandType = CommandType.Text;
            oCommand.CommandTimeout = CommandTimeOut;

            using (SqlDataReader oReader = oCommand.ExecuteReader())
            {
                while (oReader.Read())
                {
                    DateTime StartDate = (DateTime)oReader["StartDate"];
                    DateTime StopDate = (DateTime)oReader["StopDate"];
                    int PromotionID = Convert.ToInt32(oReader["ID"]);
                    // Forced promotions skip the date test, so an expired promotion in
                    // forcedPromotions is still returned.
                    if ((EffectiveDateToCheck >= StartDate && EffectiveDateToCheck <= StopDate) || (forcedPromotions != null && forcedPromotions.Contains(PromotionID)))
                    {
                        Promotion oPromotion = new Promotion();
                        oPromotion.ID = PromotionID;
                        oPromotion.Name = oReader["Name"].ToString();
                        oPromotion.StartDate = StartDate;
                        oPromotion.StopDate = StopDate;
                        oPromotion.Description = oReader["Description"].ToString();
                        oPromotion.LastUpdated = (DateTime)oReader["LastUpdated"];
                        if (oReader["Backendname"] != System.DBNull.Value)
                        {
                            oPromotion.BackendName = oReader["Backendname"].ToString();
                        }
                        if (oReader["SelectedOnQuoteHeader"] != System.DBNull.Value)
                        {
                            oPromotion.SelectedOnQuoteHeader = Convert.ToBoolean(oReader["SelectedOnQuoteHeader"]);
                        }

                        Promotions.Add(oPromotion);

                        // The recorded IDs restrict the discount and override passes to promotions
                        // that passed the filter above.
                        oPromotionsAlreadyAdded[PromotionID] = null;
                    }
                }
            }

            // With no qualifying promotion, Discounts stays empty and the two later queries are
            // skipped.
            if (Promotions.Count == 0)
            {
                return;
            }

            // Reusing the command keeps the @ClientID parameter; the earlier reader has already
            // been disposed, which is needed because a connection normally allows only one open
            // reader at a time.
            oCommand.CommandText = "SELECT PromotionsToDiscounts.*, Discounts.DiscountName FROM PromotionsToDiscounts " +
                                     "INNER JOIN Promotions ON Promotions.ID = PromotionsToDiscounts.PromotionID " +
                                     "INNER JOIN PromotionsToClients ON Promotions.ID = PromotionsToClients.PromotionID " +
                                     "INNER JOIN Discounts ON Discounts.DiscountID = PromotionsToDiscounts.DiscountID " +
                                     "WHERE Promotions.Deleted=0 AND PromotionsToClients.ClientID = @ClientID";

            using (SqlDataReader oReader = oCommand.ExecuteReader())
            {
                while (oReader.Read())
                {
                    int PromotionID = Convert.ToInt32(oReader["PromotionID"]);
                    // The query returns discounts for every non-deleted promotion of the client,
                    // including ones left out above, so this lookup filters them.
                    if (oPromotionsAlreadyAdded.ContainsKey(PromotionID))
                    {
                        DiscountInfo oDiscountInfo = new DiscountInfo();
                        oDiscountInfo.Source = DiscountInfo.DiscountSourceEnum.Promotion;
                        oDiscountInfo.PromotionID = PromotionID;
                        oDiscountInfo.Name = oReader["DiscountName"].ToString();
                        oDiscountInfo.ID = (Guid)oReader["DiscountID"];
                        // The stored percentage is turned into a fraction, so a DiscountPercentage
                        // of 15 becomes 0.15f.
                        oDiscountInfo.Value = Convert.ToSingle(oReader["DiscountPercentage"]) / 100.0f;
                        Discounts.Add(oDiscountInfo);
                    }
                }
            }

            // The join matches both promotion and client, so only this client's overrides for its
            // linked promotions come back.
            oCommand.CommandText = "SELECT PromotionClientDiscountOverrides.PromotionID, PromotionClientDiscountOverrides.DiscountID, PromotionClientDiscountOverrides.DiscountPercentage "
                                  + "FROM Promotions "
                                   + "INNER JOIN PromotionsToClients ON PromotionsToClients.PromotionID = Promotions.ID "
                                   + "INNER JOIN PromotionClientDiscountOverrides ON PromotionClientDiscountOverrides.PromotionID = Promotions.ID AND PromotionsToClients.ClientID = PromotionClientDiscountOverrides.ClientID "
                                   + "WHERE Promotions.Deleted=0 AND PromotionsToClients.ClientID = @ClientID";

            using (SqlDataReader oReader = oCommand.ExecuteReader())
            {
                while (oReader.Read())
                {
                    int PromotionID = Convert.ToInt32(oReader["PromotionID"]);
                    if (oPromotionsAlreadyAdded.ContainsKey(PromotionID))
                    {
                        Guid DiscountID = (Guid)oReader["DiscountID"];
                        // Linear search by discount ID and promotion ID; the first matching entry
                        // is updated. An override with no matching base discount is ignored. For
                        // example, a base value of 10 (0.10f) with an override of 12 becomes
                        // 0.12f.
                        foreach (DiscountInfo oDiscountInfo in Discounts)
                        {
                            if (oDiscountInfo.ID == DiscountID && oDiscountInfo.PromotionID == PromotionID)
                            {
                                oDiscountInfo.Value = Convert.ToSingle(oReader["DiscountPercentage"]) / 100.0f;
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets the list of quotes with screens marked to be released delayed.
        /// </summary>
        /// <returns>A list of quotes with screens marked to be released delayed.</returns>
        public override QuoteWithReleasableScreensList GetQuotesWithReleasableScreens(Int32 ReleaseScreensOption)
        {
            QuoteWithReleasableScreensList oReleasableScreenList = new QuoteWithReleasableScreensList();

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand Command = new SqlCommand("RetrieveDelayedReleaseScreens", conn))
                {
                    // The option is passed through as an integer; the procedure decides which
                    // screens it selects.
                    Command.Parameters.Add(new SqlParameter("@Option", ReleaseScreensOption));
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.CommandTimeout = CommandTimeOut;

                    SqlDataReader reader = Command.ExecuteReader();

                    while (reader.Read())
                    {
                        QuoteWithReleasableScreens oQuoteWithReleasableScreens = new QuoteWithReleasableScreens();

                        oQuoteWithReleasableScreens.QuoteID = (Guid)(reader["QuoteID"]);

                        // NULL Lot and Address1 become empty strings, so callers never see null in
                        // these fields.
                        if (reader["Lot"] == System.DBNull.Value)
                        {
                            oQuoteWithReleasableScreens.Lot = "";
                        }
                        else
                        {
                            oQuoteWithReleasableScreens.Lot = reader["Lot"].ToString();
                        }

                        if (reader["Address1"] == System.DBNull.Value)
                        {
                            oQuoteWithReleasableScreens.Address1 = "";
                        }
                        else
                        {
                            oQuoteWithReleasableScreens.Address1 = reader["Address1"].ToString();
                        }

                        oQuoteWithReleasableScreens.ClientID = (Guid)(reader["ClientID"]);
                        // No NULL check here; a NULL ClientName becomes an empty string through
                        // DBNull's ToString.
                        oQuoteWithReleasableScreens.ClientName = reader["ClientName"].ToString();
                        TormeVex.ReleaseScreensOption eOption;
                        if (reader["ReleaseScreensOption"] == System.DBNull.Value)
                        {
                            // A NULL option is treated as no flags set, so
                            // RequireReleaseAllScreensSecurity ends up false.
                            eOption = 0;
                        }
                        else
                        {
                            eOption = (TormeVex.ReleaseScreensOption)Convert.ToInt32(reader["ReleaseScreensOption"]);
                        }

                        // A flags test: the result is true only when every bit of
                        // ReleaseAllScreens is set in the stored value, whatever other bits are
                        // present.
                        oQuoteWithReleasableScreens.RequireReleaseAllScreensSecurity = ((eOption & TormeVex.ReleaseScreensOption.ReleaseAllScreens) == TormeVex.ReleaseScreensOption.ReleaseAllScreens);

                        if (reader["PlanShipDate"] == System.DBNull.Value)
                        {
                            // DateTime.MinValue marks a quote with no planned ship date.
                            oQuoteWithReleasableScreens.ShipDate = DateTime.MinValue;
                        }
                        else
                        {
                            oQuoteWithReleasableScreens.ShipDate = Convert.ToDateTime(reader["PlanShipDate"]);
                        }

                        oReleasableScreenList.Add(oQuoteWithReleasableScreens);
                    }

                    reader.Close();
                }
            }

            return oReleasableScreenList;
        }

        /// <summary>
        /// Releases all marked to be released delayed screens for the given quotes.
        /// </summary>
        /// <param name="QuoteIDs">List of quotes to where the marked to be released delayed screens to be released.</param>
        /// <returns>True if successfull.</returns>
        public override bool ReleaseDelayedReleaseScreenLinesForQuotes(List<Guid> QuoteIDs, bool MarkAsReadyForRelease, DateTime ShipDate, Guid UserID, string ShippingInstructions)
        {
            // For each quote, writes a history entry first when MarkAsReadyForRelease is set, on
            // the same connection, and then calls the release procedure once with all quote IDs.
            // The method can only return true; any failure comes out as an exception.
            using (SqlConnection conn = GetSqlConnection())
            {
                string strQuoteIDs;
                StringBuilder oQuoteIDsBuilder = new StringBuilder();

                foreach (Guid gQuoteID in QuoteIDs)
                {
                    oQuoteIDsBuilder.Append(gQuoteID.ToString());
                    oQuoteIDsBuilder.Append(",");

                    // History is written only when marking quotes ready for release; a plain
                    // release adds no history entry here.
                    if (MarkAsReadyForRelease)
                    {
                        TormeVex.Quotation.HistoryEntry oHistoryOfShipByMarkedReadyForRelease = new TormeVex.Quotation.HistoryEntry(gQuoteID);
                        oHistoryOfShipByMarkedReadyForRelease.ID = Guid.NewGuid();
                        oHistoryOfShipByMarkedReadyForRelease.MachineID = gMachineID;
                        oHistoryOfShipByMarkedReadyForRelease.HistoryAction = TormeVex.Quotation.HistoryAction.MarkedDelayedReleaseItemsReadyForRelease;
                        oHistoryOfShipByMarkedReadyForRelease.Status = TormeVex.Quotation.QuoteStatus.ReadyForRelease;
                        TormeVex.Quotation.HistoryEntryDetailHeaderList oHistoryOfShipByMarkedReadyForReleaseDetail = new TormeVex.Quotation.HistoryEntryDetailHeaderList();
                        // The entry records the ship date as changed from DateTime.MinValue
                        // ("0001-01-01") to the requested date, written in invariant culture as
                        // yyyy-MM-dd.
                        oHistoryOfShipByMarkedReadyForReleaseDetail.AddHistoryEntryDetail(
                            "Quote Information",
                            TormeVex.Quotation.HistoryDetailHandling.ValueChanged,
                            "Requested Screen Ship Date",
                            DateTime.MinValue.ToString("yyyy-MM-dd"),
                            ShipDate.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture));
                        oHistoryOfShipByMarkedReadyForRelease.HistoryEntryDetailHeaderList = oHistoryOfShipByMarkedReadyForReleaseDetail;
                        SaveQuoteHistory(oHistoryOfShipByMarkedReadyForRelease, conn, DateTime.MinValue);
                    }
                }

                // Built the same way as the client list above: comma-terminated, and "" for an
                // empty QuoteIDs list, in which case no history is written either.
                strQuoteIDs = oQuoteIDsBuilder.ToString();

                using (SqlCommand oCommand = new SqlCommand("ReleaseDelayedReleaseScreenLinesForQuotes", conn))
                {
                    oCommand.CommandType = CommandType.StoredProcedure;
                    oCommand.CommandTimeout = CommandTimeOut;

                    oCommand.Parameters.Add(new SqlParameter("@QuoteIDs", strQuoteIDs));
                    oCommand.Parameters.Add(new SqlParameter("@MarkAsReadyForRelease", MarkAsReadyForRelease));
                    oCommand.Parameters.Add(new SqlParameter("@ShipDate", ShipDate));
                    oCommand.Parameters.Add(new SqlParameter("@UserID", UserID));
                    // The configured notes-field setting goes to the procedure as its string form,
                    // next to the shipping instructions text.
                    oCommand.Parameters.AddWithValue("@LineItemNotesField", AppConfig.LineItemNotesFieldForReleaseScreensShippingInstructions.ToString());
                    oCommand.Parameters.AddWithValue("@ShippingInstructions", ShippingInstructions);

                    oCommand.ExecuteNonQuery();
                }
            }
            return true;
        }

        public override void UpdateLastQuoteHeaderChange(Guid QuoteID)
        {
            // Unlike most methods here, this one builds and opens its own connection from
            // sDataBaseLocation and then hands it to the overload that takes a connection.
            using (SqlConnection oConn = new SqlConnection(sDataBaseLocation))
            {
                oConn.Open();
                UpdateLastQuoteHeaderChange(QuoteID, oConn);
            }
        }

        /// <summary>
        /// Writes every stored chunk of the given support-file record to disk as a separate file
        /// and returns the shared base path. The base is appPath, a backslash, the uploader's user
        /// name, " SupportFiles " and the table ID. Chunk 2 is written to that base plus
        /// ".zip.b64.2". Existing files with the same name are overwritten. The method does not
        /// join the chunks. It returns "" when no row matches, and otherwise the base path built
        /// from the last row read.
        /// </summary>
        public override string LoadSupportData(string appPath, System.Guid tableID)
        {
            int sequence;
            string decompressionSourceFile = "";

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                using (SqlCommand command = new SqlCommand("SELECT UserID, Created, ChunkSequence, ChunkData FROM CompressedMessagesNQuotes2 WHERE TableType = '3' AND TableID = @TableID", conn))
                {
                    command.Parameters.AddWithValue("@TableID", tableID.ToString());

                    using (SqlDataReader zipBlockReader = command.ExecuteReader())
                    {
                        while (zipBlockReader.Read())
                        {
                            System.DateTime created = Convert.ToDateTime(zipBlockReader["Created"]);
                            System.Guid userID;

                            userID = new System.Guid(zipBlockReader["UserID"].ToString());
                            // The sequence only names each file, so the unordered rows still land
                            // in the right files; values above the Int16 range throw
                            // OverflowException.
                            sequence = Convert.ToInt16(zipBlockReader["ChunkSequence"]);
                            // The base path is rebuilt on every row from that row's UserID and
                            // GetUserName, so the returned value reflects the last row.
                            decompressionSourceFile = appPath + @"\" + GetUserName(userID) + " SupportFiles " + tableID.ToString();
                            File.WriteAllBytes(decompressionSourceFile + ".zip.b64." + sequence.ToString(), (byte[])zipBlockReader["ChunkData"]);
                        }
                    }
                }
            }

            return decompressionSourceFile;
        }

        /// <summary>
        /// Lists one line per stored support upload by reading only each upload's first chunk,
        /// newest first. Each line has the form "user name - created - table ID". Passing
        /// Guid.Empty lists uploads from all users instead of one.
        /// </summary>
        public override List<string> RetreiveSupportFileList(Guid userID)
        {
            DateTime created;
            Guid guidUserID;
            Guid guidTableID;

            List<string> fileList = new List<string>();

            using (SqlConnection conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();

                String cmdText = "";
                if (userID != System.Guid.Empty)
                {
                    cmdText = "SELECT UserID, TableID, Created FROM CompressedMessagesNQuotes2 WHERE TableType = '3' AND ChunkSequence = '1' AND UserID = @UserID";
                }
                else
                {
                    cmdText = "SELECT UserID, TableID, Created FROM CompressedMessagesNQuotes2 WHERE TableType = '3' AND ChunkSequence = '1'";
                }
                // Appended after either branch, so both the filtered and the unfiltered query are
                // ordered by creation time.
                cmdText += " ORDER BY Created DESC";

                using (SqlCommand command = new SqlCommand(cmdText, conn))
                {
                    if (userID != System.Guid.Empty)
                    {
                        // The parameter is added only in the filtered case, matching the only
                        // statement text that refers to @UserID.
                        command.Parameters.AddWithValue("@UserID", userID.ToString());
                    }

                    using (SqlDataReader zipBlockReader = command.ExecuteReader())
                    {
                        while (zipBlockReader.Read())
                        {
                            guidUserID = new System.Guid(zipBlockReader["UserID"].ToString());
                            guidTableID = new System.Guid(zipBlockReader["TableID"].ToString());

                            created = Convert.ToDateTime(zipBlockReader["Created"]);

                            // The created time is formatted with the current culture, so the text
                            // of these entries varies with the machine's regional settings.
                            fileList.Add(GetUserName(guidUserID) + " - " + created.ToString() + " - " + guidTableID.ToString());
                        }
                    }
                }
            }

            return fileList;
        }
        #endregion

        /// <summary>
        /// Queues an email tied to a quote through the SendReportEmail procedure, with every
        /// report-related argument set to NULL and normal priority. Any exception, from opening the
        /// connection to running the procedure, is swallowed and reported only as false.
        /// </summary>
        public override bool SendEmailMessage(Guid quoteID, String subject, String emailAddress, String fromEmail, string emailMessage)
        {
            bool result = true;
            try
            {
                using (SqlConnection sqlConn = new SqlConnection(sDataBaseLocation))
                {
                    sqlConn.Open();
                    using (SqlCommand sqlCmd = new SqlCommand("SendReportEmail", sqlConn))
                    {
                        sqlCmd.CommandType = CommandType.StoredProcedure;

                        // A fresh GUID per call, so repeated sends of the same message create
                        // separate entries.
                        sqlCmd.Parameters.AddWithValue("@ID", Guid.NewGuid());
                        sqlCmd.Parameters.AddWithValue("@QuoteID", quoteID);
                        sqlCmd.Parameters.AddWithValue("@LineItemID", Guid.Empty);
                        sqlCmd.Parameters.AddWithValue("@MessageFrom", fromEmail);
                        sqlCmd.Parameters.AddWithValue("@MailPriority", Convert.ToInt32(EmailPriority.NORMAL));

                        sqlCmd.Parameters.AddWithValue("@Message", emailMessage);
                        sqlCmd.Parameters.AddWithValue("@MessageSubject", subject);
                        sqlCmd.Parameters.AddWithValue("@MessageTo", emailAddress);

                        sqlCmd.Parameters.AddWithValue("@Report", System.DBNull.Value);
                        sqlCmd.Parameters.AddWithValue("@ReportOptionXML", System.DBNull.Value);
                        sqlCmd.Parameters.AddWithValue("@NonQuoteReportType", System.DBNull.Value);
                        // This null parameter is given an explicit Image type, while the other
                        // NULL parameters leave their type to be inferred from DBNull.
                        sqlCmd.Parameters.Add("@NonQuoteReportDataSourceXMLComp", SqlDbType.Image).Value = System.DBNull.Value;

                        sqlCmd.ExecuteNonQuery();
                    }
                }
            }
            catch
            {
                result = false;
            }

            return result;
        }

        public override bool SendEmailMessage(String emailTo, String emailFrom, String emailSubject, string emailMessage)
        {
            bool result = true;
            try
            {
                using (SqlConnection sqlConn = new SqlConnection(sDataBaseLocation))
                {
                    sqlConn.Open();
                    using (SqlCommand sqlCmd = new SqlCommand("SendReportEmail", sqlConn))
                    {
                        sqlCmd.CommandType = CommandType.StoredProcedure;

                        sqlCmd.Parameters.AddWithValue("@ID", Guid.NewGuid());
                        sqlCmd.Parameters.AddWithValue("@QuoteID", System.DBNull.Value);
                        sqlCmd.Parameters.AddWithValue("@LineItemID", Guid.Empty);
                        sqlCmd.Parameters.AddWithValue("@MessageFrom", emailFrom);
                        sqlCmd.Parameters.AddWithValue("@MailPriority", Convert.ToInt32(EmailPriority.NORMAL));

                        sqlCmd.Parameters.AddWithValue("@Message", emailMessage);
                        sqlCmd.Parameters.AddWithValue("@MessageSubject", emailSubject);
                        sqlCmd.Parameters.AddWithValue("@MessageTo", emailTo);

                        sqlCmd.Parameters.AddWithValue("@Report", System.DBNull.Value);
                        sqlCmd.Parameters.AddWithValue("@ReportOptionXML", System.DBNull.Value);
                        sqlCmd.Parameters.AddWithValue("@NonQuoteReportType", System.DBNull.Value);
                        sqlCmd.Parameters.Add("@NonQuoteReportDataSourceXMLComp", SqlDbType.Image).Value = System.DBNull.Value;

                        sqlCmd.ExecuteNonQuery();
                    }
                }
            }
            catch
            {
                result = false;
            }

            return result;
        }

        /// <summary>
        /// Returns true only when the first ClientsGroups row for the client has a non-empty,
        /// non-NULL POMSBranch. Any further rows are ignored. A missing row gives false, and so
        /// does any exception, such as a non-string column making GetString throw.
        /// </summary>
        public override bool GetClientGroupsIntegration(Guid ClientID)
        {
           bool result = false;
            try
            {
                using (SqlConnection sqlConn = new SqlConnection(this.sDataBaseLocation))
                {
                    sqlConn.Open();
                    string strSQLStatement = "select POMSBranch from ClientsGroups where clientid = @ClientID";
                    using (SqlCommand sqlCmd = new SqlCommand(strSQLStatement, sqlConn))
                    {
                        sqlCmd.Parameters.AddWithValue("@ClientID", ClientID.ToString());

                        using (SqlDataReader oReader = sqlCmd.ExecuteReader())
                        {
                            if (oReader.Read() && !oReader.IsDBNull(0))
                            {
                                if (oReader.GetString(0).Length > 0)
                                {
                                    result = true;
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
                return false;
            }

            return result;
        }

        /// <summary>
        /// Returns the distinct user names in the ApplicationErrors table of the database chosen by
        /// source, sorted by name and with NULL names skipped. When GetSqlConnection(source)
        /// returns null, the list comes back empty; a using block with a null resource is allowed
        /// in C#.
        /// </summary>
        public override List<String> GetArchiveUsers(ArchiveLogViewSource source)
        {
            List<String> oUserNames = new List<String>();

            using (SqlConnection sqlConn = this.GetSqlConnection(source))
            {
                if (sqlConn != null)
                {
                    string strSQLStatement = "select distinct UserName from ApplicationErrors order by username";
                    using (SqlCommand sqlCmd = new SqlCommand(strSQLStatement, sqlConn))
                    {
                        sqlCmd.CommandType = CommandType.Text;
                        using (SqlDataReader oReader = sqlCmd.ExecuteReader())
                        {
                            while (oReader.Read())
                            {
                                if (!oReader.IsDBNull(0))
                                {
                                    oUserNames.Add(oReader.GetString(0));
                                }
                            }
                        }
                    }
                }
            }

            return oUserNames;
        }


        /// <summary>
        /// Returns up to search.MaxRecords application errors for the chosen source, newest first,
        /// limited to a day range and, optionally, to one user name. Both dates must be set, or a
        /// plain Exception is thrown before any connection is made. A null connection for the
        /// source gives an empty list.
        /// </summary>
        public override ArchiveApplicationErrorList GetArchiveApplicationErrors(ArchiveLogSearch search, ArchiveLogViewSource source)
        {
            ArchiveApplicationErrorList oErrorList = new ArchiveApplicationErrorList();

            // If the start date or stop date is empty, inform the user
            if ((search.StartDate == DateTime.MinValue) || (search.StopDate == DateTime.MinValue))
                throw new Exception("ERROR - start/stop dates must be specified");

            // based on the ArchiveLogViewSource open a different sql connection to retrieve the archived data
            using (SqlConnection sqlConn = this.GetSqlConnection(source))
            {
                if (sqlConn != null)
                {
                    // SQL Command Statement
                    string strSQLStatement = "select top (@MaxRecords)  WareHouseID, UserName, ErrorNumber, ErrorSeverity, ErrorState, ErrorMessage, OccurrenceTime, Notes from ApplicationErrors";
                    // Converting OccurrenceTime to a ten-character date string drops its time, so
                    // the BETWEEN test compares whole days with both bounds inclusive against the
                    // date-only parameters.
                    strSQLStatement += " Where Convert(varchar(10),OccurrenceTime,101) Between Convert(dateTime,@StartDate) AND Convert(dateTime,@StopDate) ";

                    // A null or empty UserName adds no filter; the same test below decides whether
                    // @UserName is added, so the text and the parameters stay in step.
                    if (search.UserName != null && (search.UserName.Length > 0))
                        strSQLStatement += " and UserName = @UserName";

                    strSQLStatement += " order by OccurrenceTime DESC ";

                    using (SqlCommand sqlCmd = new SqlCommand(strSQLStatement, sqlConn))
                    {
                        sqlCmd.CommandType = CommandType.Text;
                        // TOP takes the parameter value directly, so a MaxRecords of 0 returns no
                        // rows.
                        sqlCmd.Parameters.AddWithValue("@MaxRecords", search.MaxRecords);
                        sqlCmd.Parameters.AddWithValue("@StartDate", search.StartDate.Date);
                        sqlCmd.Parameters.AddWithValue("@StopDate", search.StopDate.Date);
                        if (search.UserName != null && (search.UserName.Length > 0))
                            sqlCmd.Parameters.AddWithValue("@UserName", search.UserName);

                        using (SqlDataReader oReader = sqlCmd.ExecuteReader())
                        {
                            while (oReader.Read())
                            {
                                ArchiveApplicationError oError = new ArchiveApplicationError();
                                // WarehouseID and UserName are read without a NULL check, so a
                                // NULL in either throws SqlNullValueException; the other columns
                                // keep their defaults when NULL.
                                oError.WarehouseID = oReader.GetInt32(0);
                                oError.UserName = oReader.GetString(1);
                                if (!oReader.IsDBNull(2))
                                    oError.ErrorNumber = oReader.GetInt32(2);
                                if (!oReader.IsDBNull(3))
                                    oError.ErrorSeverity = oReader.GetInt32(3);
                                if (!oReader.IsDBNull(4))
                                    oError.ErrorState = oReader.GetInt32(4);
                                if (!oReader.IsDBNull(5))
                                    oError.ErrorMessage = oReader.GetString(5);
                                if (!oReader.IsDBNull(6))
                                    oError.OccurenceTime = oReader.GetDateTime(6);
                                if (!oReader.IsDBNull(7))
                                    oError.Notes = oReader.GetString(7);

                                oErrorList.Add(oError);
                            }
                        }
                    }
                }
            }

            return oErrorList;
        }


        /// <summary>
        /// Same flow as GetArchiveApplicationErrors but against DMOAutomationErrors, whose row
        /// holds source, command and notes instead of error number, severity and state. Both dates
        /// are required before connecting, the day range is inclusive, and the user filter is
        /// optional.
        /// </summary>
        public override ArchiveDMOAutomationErrorList GetArchiveDMOAutomationErrors(ArchiveLogSearch search, ArchiveLogViewSource source)
        {
            ArchiveDMOAutomationErrorList oErrorList = new ArchiveDMOAutomationErrorList();

            // If the start date or stop date is empty, inform the user
            if ((search.StartDate == DateTime.MinValue) || (search.StopDate == DateTime.MinValue))
                throw new Exception("ERROR - start/stop dates must be specified");

            // based on the ArchiveLogViewSource open a different sql connection to retrieve the archived data
            using (SqlConnection sqlConn = this.GetSqlConnection(source))
            {
                if (sqlConn != null)
                {
                    // SQL Command Statement
                    string strSQLStatement = "select top (@MaxRecords)  WareHouseID, UserName, Source, ErrorMessage, OccurrenceTime, Command, Notes"
                        + " from DMOAutomationErrors";
                    strSQLStatement += " Where Convert(varchar(10),OccurrenceTime,101) Between Convert(dateTime,@StartDate) AND Convert(dateTime,@StopDate) ";

                    if (search.UserName != null && (search.UserName.Length > 0))
                        strSQLStatement += " and UserName = @UserName";

                    strSQLStatement += " order by OccurrenceTime DESC ";

                    // Build data from query
                    using (SqlCommand sqlCmd = new SqlCommand(strSQLStatement, sqlConn))
                    {
                        sqlCmd.CommandType = CommandType.Text;
                        sqlCmd.Parameters.AddWithValue("@MaxRecords", search.MaxRecords);
                        sqlCmd.Parameters.AddWithValue("@StartDate", search.StartDate.Date);
                        sqlCmd.Parameters.AddWithValue("@StopDate", search.StopDate.Date);
                        if (search.UserName != null && (search.UserName.Length > 0))
                            sqlCmd.Parameters.AddWithValue("@UserName", search.UserName);

                        using (SqlDataReader oReader = sqlCmd.ExecuteReader())
                        {
                            while (oReader.Read())
                            {
                                ArchiveDMOAutomationError oError = new ArchiveDMOAutomationError();
                                // As in the application-error reader, only these first two columns
                                // are read without a NULL check.
                                oError.WarehouseID = oReader.GetInt32(0);
                                oError.UserName = oReader.GetString(1);
                                if (!oReader.IsDBNull(2))
                                    oError.Source = oReader.GetString(2);
                                if (!oReader.IsDBNull(3))
                                    oError.ErrorMessage = oReader.GetString(3);
                                if (!oReader.IsDBNull(4))
                                    oError.OccurenceTime = oReader.GetDateTime(4);
                                if (!oReader.IsDBNull(5))
                                    oError.Command = oReader.GetString(5);
                                if (!oReader.IsDBNull(6))
                                    oError.Notes = oReader.GetString(6);

                                oErrorList.Add(oError);
                            }
                        }
                    }
                }
            }

            return oErrorList;
        }

        /// <summary>
        /// Reads at most one row from the GetTouchTime procedure. When no row comes back, or when
        /// ID or Time is NULL, the matching fields keep their defaults from the new TouchTime, so
        /// callers get an object rather than null.
        /// </summary>
        public override TouchTime GetTouchTime(Int32 ID)
        {
            TouchTime oTouchTime = new TouchTime();

            using (SqlConnection conn = GetSqlConnection())
            {
                using (SqlCommand Command = new SqlCommand("GetTouchTime", conn))
                {
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.CommandTimeout = CommandTimeOut;
                    Command.Parameters.AddWithValue("@ID", ID);

                    SqlDataReader reader = Command.ExecuteReader();

                    if (reader.Read())
                    {
                        if (reader["ID"] != System.DBNull.Value)
                        {
                            // Convert.ToInt32 accepts any numeric column type the procedure
                            // returns, not only int.
                            oTouchTime.ID = System.Convert.ToInt32(reader["ID"]);
                        }
                        if (reader["Time"] != System.DBNull.Value)
                        {
                            oTouchTime.Time = System.Convert.ToInt32(reader["Time"]);
                        }
                    }

                    reader.Close();
                }
            }
            return oTouchTime;
        }
    }
}
