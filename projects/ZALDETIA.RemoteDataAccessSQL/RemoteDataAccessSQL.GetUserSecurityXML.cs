/*
 * Reads security XML for users, groups and clients, loads one line item together with its optional
 * related tables, fetches queued messages, and reads and writes several kinds of line item
 * discount data. Public overrides run their work through m_oRetry.ExecuteWithRetry, which hands in
 * the connection, while the private helpers take an already open SqlConnection (plus a transaction
 * for writes) from their caller. Line item loading first asks the database which optional tables
 * are in use, as a flag set, and queries only the tables whose flag is set, filling empty defaults
 * for most of the others. The quote-level discount loaders read every row for a quote in one query
 * and then attach each row to its line through a dictionary keyed by LineItemID.
 */
using System;
using System.Data;
using System.Web;
using System.Linq;
using System.Text;
using System.Data.SqlClient;
using System.Collections.Generic;

using ZALDETIA.DataLayer;
using ZALDETIA.DataLayer.Material;
using ZALDETIA.DataLayer.Security;
using ZALDETIA.Language;
using ZALDETIA.ClientBusinessLayer;
using TormeVex;
using TormeVex.FreightRouting;
using TormeVex.Calendar;
using TormeVex.CutOffs;
using TormeVex.NameValue;
using TormeVex.POBuilderClasses;
using TormeVex.POSimulationClasses;
using TormeVex.QuoteConfigurations;
using TormeVex.Quotation;
using TormeVex.Quote.Options;
using TormeVex.UnitPricing;
using TormeVex.UnitPricing.DealerTransfer;
using TormeVex.UnitPricing.OutdoorStatusAdjustment;
using ZALDETIA.DataLayer;

using IServiceContext = ZALDETIA.IDataAccess.IServiceContext;
using QuoteRowSchemaVersions = TormeVex.Quotation.QuoteRowSchemaVersions;
using LineModTypes = TormeVex.Quotation.LineModTypes;
using ModificationNamespace = ZALDETIA.DataLayer.QuoteModification;
using TormeVex.CRM;
using ZALDETIA.DataLayer.Interface;
using ZALDETIA.DataLayer.Option;
using ZALDETIA.LanguageFramework.Classes;
using ZALDETIA.WebServicesCommon.Enumerations;
using ZALDETIA.WebServicesCommon.QSignature;

using RemoteDataAccessSPs;
using FENMERO.ParadigmSqlRetry.SqlServer;
using ZALDETIA.RemoteDataAccessSQL.DataQuality;

using ZALDETIA.UnitConfigurationDataAccess;
using ZALDETIA.StockUnitDataAccess.Api;
using ZALDETIA.StockUnitDataAccess;

using UnitConfiguration = TormeVex.Unit.UnitConfiguration;

using PriceModOverrideType = TormeVex.PriceModOverrideType;


namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns DateTime.MinValue both when no quote has this ID and when its OrderDate is NULL,
        /// so callers cannot tell those two cases apart from a real date.
        /// </summary>
        public override DateTime GetOrderDate(Guid QuoteID)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                // Declared inside the lambda so each retry attempt starts again from MinValue
                // instead of keeping a value from a failed attempt.
                var Result = DateTime.MinValue;
                using (SqlCommand OrderDateCmd = new SqlCommand("Select OrderDate from Quotes where QuoteID = @QuoteID", conn))
                {
                    OrderDateCmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = QuoteID;
                    OrderDateCmd.CommandTimeout = CommandTimeOut;
                    OrderDateCmd.CommandType = CommandType.Text;
                    using (var OrderDateReader = OrderDateCmd.ExecuteReader())
                    {
                        if (OrderDateReader.Read())
                        {
                            if (!OrderDateReader.IsDBNull(0))
                            {
                                Result = OrderDateReader.GetDateTime(0);
                            }
                        }
                    } //using (SqlDataReader OrderDateReader
                } //using (SqlCommand
                return Result;
            });
        }

        /// <summary>
        /// Never returns an empty string: a missing user, a NULL value or a whitespace-only value
        /// all give an empty ZALDETIASecurity element, so callers can always parse the result as
        /// XML.
        /// </summary>
        private string GetUserSecurityXML(SqlConnection pplusConn, Guid userID)
        {
            // Every branch below overwrites this empty start value with either the stored XML or
            // the empty ZALDETIASecurity element.
            var Result = "";
            using (SqlCommand SecCmd = new SqlCommand("Select SecurityXML from users where UserID = @UserID",
                pplusConn))
            {
                SqlParameter sparam = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
                sparam.Value = userID;
                SecCmd.Parameters.Add(sparam);
                SecCmd.CommandTimeout = CommandTimeOut;
                SecCmd.CommandType = CommandType.Text;
                using (SqlDataReader SecReader = SecCmd.ExecuteReader())
                {
                    if (SecReader.Read())
                    {
                        if (SecReader.IsDBNull(0))
                            Result = "<ZALDETIASecurity />";
                        else
                        {
                            Result = SecReader.GetString(0);
                            // Only the test is trimmed; a non-blank value is returned exactly as
                            // stored, including any surrounding whitespace.
                            if (Result.Trim() == "")
                                Result = "<ZALDETIASecurity />";
                        }
                    }
                    else
                        Result = "<ZALDETIASecurity />";
                } //using (SqlDataReader SecReader
            } //using (SqlCommand SecCmd 
            return Result;
        }
        /// <summary>
        /// Reads the security XML of the user's group by joining Users to Groups on groupID, using
        /// the same fallbacks as the user version. The inner join returns no row when the user does
        /// not exist or has no matching group, and that case also yields the empty ZALDETIASecurity
        /// element.
        /// </summary>
        private string GetGroupSecurityXML(SqlConnection pplusConn, Guid userID)
        {
            var Result = "";
            using (SqlCommand SecCmd = new SqlCommand("Select Groups.groupSecurityXML " +
                "from Users inner join Groups on users.groupID = Groups.GroupID "
                + "where users.userid = @UserID", pplusConn))
            {
                SqlParameter sparam = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
                sparam.Value = userID;
                SecCmd.Parameters.Add(sparam);
                SecCmd.CommandTimeout = CommandTimeOut;
                SecCmd.CommandType = CommandType.Text;
                using (SqlDataReader SecReader = SecCmd.ExecuteReader())
                {
                    if (SecReader.Read())
                    {
                        if (SecReader.IsDBNull(0))
                            Result = "<ZALDETIASecurity />";
                        else
                        {
                            Result = SecReader.GetString(0);
                            if (Result.Trim() == "")
                                Result = "<ZALDETIASecurity />";
                        }
                    }
                    else
                        Result = "<ZALDETIASecurity />";
                } //using (SqlDataReader SecReader 
            } //using (SqlCommand SecCmd 
            return Result;
        }
        /// <summary>
        /// Merges the parent client's security XML with the client's own through XMLMerger and
        /// returns the merged text. Both reads run on the same connection within one retry attempt,
        /// so a retry repeats both.
        /// </summary>
        public override string GetClientSecurityXML(Guid ParentClientID, Guid ClientID)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                var revisedXML = string.Empty;

                // An empty Guid skips the query and passes string.Empty rather than the empty
                // ZALDETIASecurity element; for example, an empty ParentClientID with a real
                // ClientID gives the merger an empty string and the client's XML.
                var parentClientXML = ParentClientID == Guid.Empty ? string.Empty : GetClientSecurityXML(ParentClientID, conn);
                var clientXML = ClientID == Guid.Empty ? string.Empty : GetClientSecurityXML(ClientID, conn);

                var merge = new XMLMerger(parentClientXML, clientXML);
                revisedXML = merge.MergeXML();

                return revisedXML;
            });
        }
        /// <summary>
        /// This private overload takes (Guid, SqlConnection), which is what separates it from the
        /// public (Guid, Guid) method. A missing client, a NULL column or a whitespace-only value
        /// each give the empty ZALDETIASecurity element.
        /// </summary>
        private string GetClientSecurityXML(Guid ClientID, SqlConnection pplusConn)
        {
            var Result = "";
            using (SqlCommand SecCmd = new SqlCommand("Select clientSecurityXML from " +
                "clients where clientid = @ClientID", pplusConn))
            {
                SqlParameter sparam = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                sparam.Value = ClientID;
                SecCmd.Parameters.Add(sparam);
                SecCmd.CommandTimeout = CommandTimeOut;
                SecCmd.CommandType = CommandType.Text;
                using (SqlDataReader SecReader = SecCmd.ExecuteReader())
                {
                    if (SecReader.Read())
                    {
                        if (SecReader.IsDBNull(0))
                            Result = "<ZALDETIASecurity />";
                        else
                        {
                            Result = SecReader.GetString(0);
                            if (Result.Trim() == "")
                                Result = "<ZALDETIASecurity />";
                        }
                    }
                    else
                        Result = "<ZALDETIASecurity />";
                } //using (SqlDataReader SecReader
            }//using (SqlCommand SecCmd
            return Result;
        }

        public override clsLineItem LoadLineItem(Guid lineItemId, QuoteRowSchemaVersions quoteRowSchemaVersion)
        {
            // Options and the in-use table flags are rebuilt on every attempt, so each retry
            // re-reads the flags on its own connection.
            return m_oRetry.ExecuteWithRetry(oPPlusConn =>
            {
                // Unit drawings are skipped only when this instance's Context is AllUnits; every
                // other context loads them.
                var loadingOptions = new ZALDETIA.IDataAccess.LineLoadingOptions
                {
                    SkipLoadingUnitDrawings = this.Context == ZALDETIA.IDataAccess.RemoteDataAccessSQLContext.AllUnits
                };

                return this.LoadLineItem(
                    lineItemId,
                    quoteRowSchemaVersion,
                    oPPlusConn,
                    GetLineItemTablesInUse(oPPlusConn), loadingOptions);
            });
        }

        private LineItemTables GetLineItemTablesInUse(SqlConnection pplusConn)
        {
            using (var cmd = new SqlCommand("dbo.GetLineItemTablesInUse", pplusConn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.CommandType = CommandType.StoredProcedure;

                SqlParameter parmLineItemTablesInUse = new SqlParameter("@LineItemTablesInUse", SqlDbType.Int);
                parmLineItemTablesInUse.Direction = ParameterDirection.Output;
                cmd.Parameters.Add(parmLineItemTablesInUse);

                cmd.ExecuteNonQuery();

                // Each bit in the returned integer marks one optional line item table that the
                // loader is expected to query.
                return (LineItemTables)Convert.ToInt32(parmLineItemTablesInUse.Value);
            }
        }

        /// <summary>
        /// Builds a clsLineItem by first running the loader for the given schema version and then
        /// filling the optional child tables according to the in-use flags. An unknown schema
        /// version throws before any query runs.
        /// </summary>
        private clsLineItem LoadLineItem(
            Guid lineItemId,
            QuoteRowSchemaVersions quoteRowSchemaVersion,
            SqlConnection pplusConn,
            LineItemTables LineItemTablesInUse,
            ZALDETIA.IDataAccess.LineLoadingOptions loadingOptions)
        {
            clsLineItem lineItem = new clsLineItem() { LineItemID = lineItemId };

            switch (quoteRowSchemaVersion)
            {
                case QuoteRowSchemaVersions.Version1:
                    this.LoadLineItemSchemaVersionOne(lineItem, pplusConn, LineItemTablesInUse, loadingOptions);
                    break;
                case QuoteRowSchemaVersions.Version2:
                    this.LoadLineItemSchemaVersionTwo(lineItem, pplusConn, LineItemTablesInUse, loadingOptions);
                    break;
                default:
                    throw new Exception("Unhandled quote schema version: " + quoteRowSchemaVersion);
            }

            // The test (flags & X) == None means table X is not in use. When the POLineItems bit
            // is clear, a blank clsPOLineItem is assigned so POLineItem still holds an object.
            if ((LineItemTablesInUse & LineItemTables.POLineItems) == LineItemTables.None)
            {
                lineItem.POLineItem = new TormeVex.Quotation.clsPOLineItem();
            }
            else
            {
                lineItem.POLineItem = LoadPOLineItem(lineItem.LineItemID, pplusConn);
            }
            // Child lines get the same flags and loading options, so they skip the same tables as
            // their parent.
            lineItem.LineItems = LoadChildLineItems(lineItem.LineItemID, quoteRowSchemaVersion, pplusConn, LineItemTablesInUse, loadingOptions);
            // With the LineItemDates flag clear, all six start and stop dates are set to
            // DateTime.MinValue instead of being queried.
            if ((LineItemTablesInUse & LineItemTables.LineItemDates) == LineItemTables.None)
            {
                lineItem.StartOrderDate = DateTime.MinValue;
                lineItem.StartQuoteDate = DateTime.MinValue;
                lineItem.StartShipDate = DateTime.MinValue;

                lineItem.StopOrderDate = DateTime.MinValue;
                lineItem.StopQuoteDate = DateTime.MinValue;
                lineItem.StopShipDate = DateTime.MinValue;
            }
            else
            {
                LoadLineItemProductGroupDates(lineItem, pplusConn);
            }

            // Unlike the dates, drawings and the EDI string are left as they are when their flag
            // is clear, so they keep whatever the schema loader set.
            if ((LineItemTablesInUse & LineItemTables.LineItemAdditionalDrawings) != LineItemTables.None)
            {
                LoadLineItemAdditionalDrawings(lineItem, pplusConn);
            }

            if ((LineItemTablesInUse & LineItemTables.LineitemEDIString) != LineItemTables.None)
            {
                lineItem.EDIString = LoadEDIString(lineItem.LineItemID, pplusConn);
            }

            // Empty arrays rather than null are assigned so the two attachment arrays stay the
            // same length, zero, when the table is not in use.
            if ((LineItemTablesInUse & LineItemTables.LineItemsSpecialOrderAttachment) == LineItemTables.None)
            {
                lineItem.SpecialOrderAttachmentFileNameMulti = new string[] { };
                lineItem.SpecialOrderAttachmentDataMulti = new byte[][] { };
            }
            else
            {
                LoadLineItemSpecialOrderAttachment(lineItem, pplusConn);
            }

            if ((LineItemTablesInUse & LineItemTables.LineItemsTaxes) != LineItemTables.None)
            {
                LoadLineItemsTaxes(lineItem, pplusConn);
            }

            // Cleared before the optional load, so the list ends up empty whenever the touch-times
            // table is not in use.
            lineItem.TouchTimes.Clear();
            if ((LineItemTablesInUse & LineItemTables.LineItemTouchTimes) != LineItemTables.None)
            {
                LoadLineItemTouchTimes(lineItem, pplusConn);
            }

            // Cleared the same way, so warranties are empty when that table is not in use.
            lineItem.Warranties.Clear();
            if ((LineItemTablesInUse & LineItemTables.LineItemWarranties) != LineItemTables.None)
            {
                LoadLineItemWarranties(lineItem, pplusConn);
            }

            if ((LineItemTablesInUse & LineItemTables.LineItemInstallationCharges) == LineItemTables.None)
            {
                lineItem.InstallationCharges = new ChargeList();
            }
            else
            {
                lineItem.InstallationCharges = LoadLineLevelInstallationCharges(lineItem.LineItemID, pplusConn);
            }

            // A fresh list replaces any existing one before the optional load, which gives the
            // same empty result when the flag is clear.
            lineItem.Retentions = new LineItemRetentionList();
            if ((LineItemTablesInUse & LineItemTables.LineItemRetentions) != LineItemTables.None)
            {
                LoadLineItemRetentions(lineItem, pplusConn);
            }

            lineItem.HeldItems = new LineItemHeldItemList();
            if ((LineItemTablesInUse & LineItemTables.LineItemHeldItems) != LineItemTables.None)
            {
                LoadLineItemHeldItems(lineItem, pplusConn);
            }

            // A ClientSKUID of 0 means no lookup; otherwise the description is fetched on the same
            // connection, using whatever ClientSKUID the steps above left on the item.
            if (lineItem.ClientSKUID != 0)
            {
                lineItem.ClientSKU = m_oSKUDataAccess.GetStockUnitDescription(-1
                , lineItem.ClientSKUID, pplusConn);
            }

            return lineItem;
        }
        public override DataSet GetAllMessages(bool LimitByUser)
        {
            // The lock covers the whole retry loop, so concurrent calls on this instance run one
            // after another, including all their retries.
            lock (m_oLockObject)
            {
                return m_oRetry.ExecuteWithRetry(conn =>
                {
                    DataSet Result;
                    using (SqlCommand cmd = new SqlCommand("GetAllMessagesFromMessageQueue", conn))
                    {
                        cmd.CommandTimeout = CommandTimeOut;
                        cmd.CommandType = CommandType.StoredProcedure;
                        CreateParams(cmd, "@LimitByUser", SqlDbType.Bit, LimitByUser);
                        // The instance's gUserID is always sent; @LimitByUser tells the procedure
                        // whether to filter by it.
                        CreateParams(cmd, "@UserID", SqlDbType.UniqueIdentifier, gUserID);
                        SqlDataAdapter adapter = new SqlDataAdapter(cmd);
                        // A new DataSet on each attempt stops a retry from adding rows to a set
                        // that a failed attempt had already partly filled.
                        Result = new DataSet();
                        adapter.Fill(Result, "MessageQueue");
                    }
                    return Result;
                });

            }

        }

        /// <summary>
        /// Load quote-level line item discount data into the given child line dictionary.
        /// </summary>
        private void LoadQuoteLineItemDiscounts(
            Guid QuoteID,
            Dictionary<Guid, LineItemMetaData> childLineMapping)
        {
            List<Tuple<Guid, clsNameValueVisible>> discountInfo = null;

            m_oRetry.ExecuteWithRetry(conn =>
            {
                // Recreated at the start of each attempt, so rows read before a failure are thrown
                // away and not duplicated when the query is retried.
                discountInfo = new List<Tuple<Guid, clsNameValueVisible>>();

                using (var cmd = conn.CreateCommand())
                {
                    // The column list is formatted with the "LID." alias so it can be shared with
                    // the single-line query, which formats it with no prefix. LineItemID is
                    // appended after the shared columns because ReadLineItemDiscount reads by
                    // position, starting at the first column.
                    cmd.CommandText =
                        "SELECT " + String.Format(LINE_ITEM_DISCOUNTS_COLUMNS, "LID.")
                        + ",LI.LineItemID "
                        + "FROM LineItemDiscounts LID WITH (NOLOCK) "
                        + "INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemID = LID.LineItemID "
                        + "INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID "
                        + "WHERE LIM.QuoteID = @QuoteID "
                        + "ORDER BY LID.DiscountOrder";
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var lineItemID = (Guid)reader["LineItemID"];
                            discountInfo.Add(new Tuple<Guid, clsNameValueVisible>(
                                lineItemID,
                                ReadLineItemDiscount(reader)));
                        }
                    }
                }
            });

            // Attachment runs after the retry has finished, outside the connection. Rows whose
            // LineItemID is not in childLineMapping are silently skipped.
            foreach (var discount in discountInfo)
            {
                LineItemMetaData lineItemData;
                if (childLineMapping.TryGetValue(discount.Item1, out lineItemData))
                {
                    lineItemData.LineItemObject.Discounts.Add(discount.Item2);
                }
            }
        }

        /// <summary>
        /// Per-line version of the discount load. It uses the same column list without an alias and
        /// the same DiscountOrder ordering, and returns an empty list when the line has no
        /// discounts.
        /// </summary>
        private clsNameValueVisibleList LoadLineItemDiscounts(Guid LineItemID, SqlConnection pplusConn)
        {
            clsNameValueVisibleList list = new clsNameValueVisibleList();

            using (SqlCommand cmd = new SqlCommand(
                "SELECT " + String.Format(LINE_ITEM_DISCOUNTS_COLUMNS, String.Empty)
                + " FROM LineItemDiscounts WITH (NOLOCK) WHERE LineItemID = @LineItemID ORDER BY DiscountOrder",
                pplusConn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                SqlParameter sparam = new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier);
                sparam.Value = LineItemID;
                cmd.Parameters.Add(sparam);
                SqlDataReader LineItemsReader = null;
                using (LineItemsReader = cmd.ExecuteReader())
                {
                    while (LineItemsReader.Read())
                    {
                        list.Add(ReadLineItemDiscount(LineItemsReader));
                    }
                } //using (SqlDataReader LineItemsReader 
            }
            return list;
        }

        /// <summary>
        /// Reads ten columns by position, in the order LINE_ITEM_DISCOUNTS_COLUMNS lists them:
        /// name, value, visible, custom, override, original value, override type, sequence, grouper
        /// and promotion. Reordering that constant changes which field each column lands in.
        /// </summary>
        private clsNameValueVisible ReadLineItemDiscount(SqlDataReader oReader)
        {
            var discount = new clsNameValueVisible();

            var ordinal = 0;
            discount.Name = oReader[ordinal++].ToString();
            // The value is unboxed straight to decimal, so a NULL or a column of any other type
            // throws InvalidCastException instead of defaulting.
            discount.Value = Convert.ToString((decimal)oReader[ordinal++]);
            discount.Visible = Convert.ToBoolean(oReader[ordinal++]);

            var dbValue = oReader[ordinal++];
            // A NULL Custom or Override column reads as false.
            discount.Custom = dbValue != DBNull.Value && Convert.ToBoolean(dbValue);

            dbValue = oReader[ordinal++];
            discount.Override = dbValue != DBNull.Value && Convert.ToBoolean(dbValue);

            dbValue = oReader[ordinal++];
            // A NULL original value becomes the string "0" rather than an empty string.
            discount.OriginalValue = dbValue == DBNull.Value ? "0" : Convert.ToString(dbValue);

            dbValue = oReader[ordinal++];
            // When the column is NULL, ModOverrideType, SequenceID, Grouper and PromotionID each
            // keep whatever value a new clsNameValueVisible starts with.
            if (dbValue != DBNull.Value)
            {
                discount.ModOverrideType = (PriceModOverrideType)Convert.ToInt32(dbValue);
            }

            dbValue = oReader[ordinal++];
            if (dbValue != DBNull.Value)
            {
                // A direct unboxing cast, so the column must come back as a SQL int; PromotionID
                // below goes through Convert and is more tolerant.
                discount.SequenceID = (int)dbValue;
            }

            dbValue = oReader[ordinal++];
            if (dbValue != DBNull.Value)
            {
                discount.Grouper = dbValue.ToString();
            }

            dbValue = oReader[ordinal++];
            if (dbValue != DBNull.Value)
            {
                discount.PromotionID = Convert.ToInt32(dbValue);
            }

            return discount;
        }

        /// <summary>
        /// Load quote-level line item two-step discounts data into the given child line dictionary.
        /// </summary>
        private void LoadQuoteLineItemTwoStepCompanyDiscounts(
            Guid QuoteID,
            Dictionary<Guid, LineItemMetaData> childLineMapping)
        {
            List<Tuple<Guid, clsNameValueVisible>> twoStepCompanyDiscountInfo = null;

            m_oRetry.ExecuteWithRetry(conn =>
            {
                // Reset on each retry attempt for the same reason as in the discount loader, so a
                // failed attempt leaves no partial rows.
                twoStepCompanyDiscountInfo = new List<Tuple<Guid, clsNameValueVisible>>();

                using (var cmd = conn.CreateCommand())
                {
                    // This query has no ORDER BY, so within each line the two-step discounts come
                    // back in whatever order the server returns them.
                    cmd.CommandText =
                        "SELECT " + String.Format(LINE_ITEM_TWO_STEP_COMPANY_DISCOUNTS_COLUMNS, "LITSCD.")
                        + ",LI.LineItemID "
                        + "FROM dbo.LineItemTwoStepCompanyDiscounts LITSCD WITH (NOLOCK) "
                        + "INNER JOIN LineItems LI WITH (NOLOCK) ON LITSCD.LineItemID = LI.LineItemID "
                        + "INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LI.LineItemMasterID = LIM.LineItemMasterID "
                        + "WHERE LIM.QuoteID = @QuoteID";
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var lineItemID = (Guid)reader["LineItemID"];
                            twoStepCompanyDiscountInfo.Add(new Tuple<Guid, clsNameValueVisible>(
                                lineItemID,
                                ReadLineItemTwoStepCompanyDiscount(reader)));
                        }
                    }
                }
            });

            // As with plain discounts, rows for lines missing from childLineMapping are dropped.
            foreach (var discount in twoStepCompanyDiscountInfo)
            {
                LineItemMetaData lineItemData;
                if (childLineMapping.TryGetValue(discount.Item1, out lineItemData))
                {
                    lineItemData.LineItemObject.TwoStepCompanyDiscounts.Add(discount.Item2);
                }
            }
        }

        /// <summary>
        /// Appends to the line's existing TwoStepCompanyDiscounts collection and does not clear it
        /// first, so calling it twice for the same item adds the rows twice.
        /// </summary>
        private void LoadLineItemTwoStepCompanyDiscounts(clsLineItem lineItem, SqlConnection connection)
        {
            using (var command = connection.CreateCommand())
            {
                command.CommandText =
                    "SELECT " + String.Format(LINE_ITEM_TWO_STEP_COMPANY_DISCOUNTS_COLUMNS, String.Empty)
                    + " FROM dbo.LineItemTwoStepCompanyDiscounts WITH (NOLOCK) WHERE LineItemID = @LineItemID";
                command.CommandTimeout = CommandTimeOut;
                command.Parameters.AddWithValue("@LineItemID", lineItem.LineItemID);

                using (SqlDataReader reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        lineItem.TwoStepCompanyDiscounts.Add(this.ReadLineItemTwoStepCompanyDiscount(reader));
                    }
                }
            }
        }

        /// <summary>
        /// Reads by column name, so the extra LineItemID column in the quote-level query does not
        /// shift anything. DiscountName is cast directly to string, so a NULL there throws.
        /// </summary>
        private clsNameValueVisible ReadLineItemTwoStepCompanyDiscount(SqlDataReader oReader)
        {
            return new clsNameValueVisible(
                (string)oReader["DiscountName"],
                Convert.ToString(oReader["DiscountValue"]));
        }

        /// <summary>
        /// Replaces the stored set by deleting every two-step discount row for the line and then
        /// inserting one row per item, all within the caller's transaction. An empty collection
        /// therefore leaves the line with no rows, and a failed insert rolls back with the delete
        /// only if the caller rolls back.
        /// </summary>
        private void SaveLineItemTwoStepCompanyDiscounts(clsLineItem lineItem, SqlConnection connection, SqlTransaction trans)
        {
            this.DeleteLineItemTwoStepCompanyDiscounts(lineItem.LineItemID, connection, trans);

            using (var command = new SqlCommand("dbo.AddLineItemTwoStepCompanyDiscount", connection, trans))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandTimeout = CommandTimeOut;

                foreach (var discount in lineItem.TwoStepCompanyDiscounts)
                {
                    // One command is reused for every insert, so clearing the parameters here
                    // stops each iteration from piling up duplicate @LineItemID, @DiscountName and
                    // @DiscountValue entries.
                    command.Parameters.Clear();
                    command.Parameters.AddWithValue("@LineItemID", lineItem.LineItemID);
                    command.Parameters.AddWithValue("@DiscountName", discount.Name);
                    // The value is saved from ValueD converted to decimal, not from the Value
                    // string that the loader fills.
                    command.Parameters.AddWithValue("@DiscountValue", Convert.ToDecimal(discount.ValueD));
                    command.ExecuteNonQuery();
                }
            }
        }

        private void DeleteLineItemTwoStepCompanyDiscounts(Guid lineItemID, SqlConnection connection, SqlTransaction trans)
        {
            using (var command = new SqlCommand("dbo.DeleteLineItemTwoStepCompanyDiscounts", connection, trans))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandTimeout = CommandTimeOut;
                command.Parameters.AddWithValue("@LineItemID", lineItemID);
                command.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Load quote-level line item discount codes data into the given child line dictionary.
        /// </summary>
        private void LoadQuoteLineItemDiscountCodes(
            Guid QuoteID,
            Dictionary<Guid, LineItemMetaData> childLineMapping)
        {
            List<Tuple<Guid, DiscountCode>> discountCodeInfo = null;

            m_oRetry.ExecuteWithRetry(conn =>
            {
                // Reset on each retry attempt; the price-modifier query below fills these same
                // objects, so both queries have to run in the same attempt.
                discountCodeInfo = new List<Tuple<Guid, DiscountCode>>();

                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText =
                        "SELECT " + String.Format(LINE_ITEM_DISCOUNT_CODES_COLUMNS, "LIDC.")
                        + ",LI.LineItemID "
                        + "FROM LineItemDiscountCodes LIDC WITH (NOLOCK) "
                        + "INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemID = LIDC.LineItemID "
                        + "INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID "
                        + "WHERE LIM.QuoteID = @QuoteID";
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (SqlDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var lineItemID = (Guid)reader["LineItemID"];
                            discountCodeInfo.Add(new Tuple<Guid, DiscountCode>(
                                lineItemID,
                                ReadLineItemDiscountCode(reader)));
                        }
                    }

                    // The price-modifier query runs only when at least one code was found. It
                    // reuses cmd, so the @QuoteID parameter added above still applies.
                    if (discountCodeInfo.Count > 0)
                    {
                        cmd.CommandText =
                            "SELECT " + String.Format(LINE_ITEM_DISCOUNT_CODE_TO_PRICE_MOD_COLUMNS, "LIDCPM.")
                            + ",LI.LineItemID "
                            + "FROM LineItemDiscountCodeToPriceMod LIDCPM WITH (NOLOCK) "
                            + "INNER JOIN LineItems LI WITH (NOLOCK) ON LIDCPM.LineItemID = LI.LineItemID "
                            + "INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LI.LineItemMasterID = LIM.LineItemMasterID "
                            + "WHERE LIM.QuoteID = @QuoteID";

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                Guid lineItemID = (Guid)reader["LineItemID"];
                                string discountCodeName = reader["DiscountCode"].ToString();

                                // Linear search that matches both the line ID and the code name;
                                // the first match gets the modifier. Modifier rows with no
                                // matching code are ignored. For example, 3 codes and 10 modifier
                                // rows need at most 30 comparisons.
                                foreach (var discountCode in discountCodeInfo)
                                {
                                    // String.Equals here is an ordinal, case-sensitive comparison,
                                    // so code names must match exactly.
                                    if (discountCode.Item1 == lineItemID && discountCode.Item2.Name.Equals(discountCodeName))
                                    {
                                        discountCode.Item2.AddPricingModifier(reader["PriceMod"].ToString());
                                        break;
                                    }
                                }
                            }
                        }
                    }
                }
            });

            // Codes are attached only after their pricing modifiers have been added, and codes for
            // lines missing from childLineMapping are dropped.
            foreach (var discountCode in discountCodeInfo)
            {
                LineItemMetaData lineItemData;
                if (childLineMapping.TryGetValue(discountCode.Item1, out lineItemData))
                {
                    lineItemData.LineItemObject.DiscountCodes.Add(discountCode.Item2);
                }
            }
        }

        /// <summary>
        /// Per-line version of the discount code load. It reads the codes first and, if there are
        /// any, runs a second query on the same command for their pricing modifiers. Modifiers are
        /// matched to codes by exact name, and the first code with that name receives each one.
        /// </summary>
        private DiscountCodeList LoadLineItemDiscountCodes(Guid LineItemID, SqlConnection pplusConn)
        {
            var discountCodes = new DiscountCodeList();

            using (var command = pplusConn.CreateCommand())
            {
                command.CommandText =
                    "SELECT " + String.Format(LINE_ITEM_DISCOUNT_CODES_COLUMNS, String.Empty)
                    + " FROM LineItemDiscountCodes WITH (NOLOCK) WHERE LineItemID = @LineItemID";
                command.CommandTimeout = CommandTimeOut;
                command.Parameters.AddWithValue("@LineItemID", LineItemID);

                using (var reader = command.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        discountCodes.Add(ReadLineItemDiscountCode(reader));
                    }
                }

                if (discountCodes.Count > 0)
                {
                    command.CommandText =
                        "SELECT " + String.Format(LINE_ITEM_DISCOUNT_CODE_TO_PRICE_MOD_COLUMNS, String.Empty)
                        + " FROM LineItemDiscountCodeToPriceMod WITH (NOLOCK) WHERE LineItemID = @LineItemID";

                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            var discountCodeName = reader["DiscountCode"].ToString();
                            foreach (DiscountCode discountCode in discountCodes)
                            {
                                if (discountCode.Name.Equals(discountCodeName))
                                {
                                    discountCode.AddPricingModifier(reader["PriceMod"].ToString());
                                    break;
                                }
                            }
                        }
                        reader.Close();
                    }
                }
            }

            return discountCodes;
        }

        private DiscountCode ReadLineItemDiscountCode(SqlDataReader myReader)
        {
            DiscountCode discountCode = new DiscountCode();

            discountCode.Name = (string)myReader["Name"];
            discountCode.ID = (Guid)myReader["ID"];

            if (myReader["AutoGenerated"] != DBNull.Value)
            {
                discountCode.AutoGenerated = (DiscountCode.AutoGeneratedTypes)Enum.Parse(
                    typeof(DiscountCode.AutoGeneratedTypes),
                    myReader["AutoGenerated"].ToString());
            }

            return discountCode;
        }
    }
}
