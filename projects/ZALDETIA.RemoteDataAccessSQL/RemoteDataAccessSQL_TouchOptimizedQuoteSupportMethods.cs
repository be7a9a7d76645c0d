/*
 * Saves a quote's discount settings and calculated discount totals inside the caller's
 * transaction, and loads extra per-line-item data for a quote. Each save method runs one stored
 * procedure per record it keeps and builds a comma-separated list of the IDs it wrote. It then
 * passes that list, with the quote ID, to a matching delete procedure in the same transaction. The
 * loaders come in two forms: quote-wide ones run one join query through m_oRetry.ExecuteWithRetry,
 * buffer (LineItemMasterID, value) pairs and then attach them to line items found in the caller's
 * dictionary, while single-item ones query on the caller's open connection. Shared Read helpers
 * take columns by ordinal, so each column-list constant must keep the order its reader expects.
 */
using TormeVex;
using TormeVex.Quotation;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using FENMERO.ParadigmSqlRetry.SqlServer;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL
    {
        /// <summary>
        /// Does nothing unless CalculatedValues is set, so neither saves nor deletes happen for a
        /// quote without calculated totals. Every command is bound to trans, so all writes commit
        /// or roll back with the caller's transaction.
        /// </summary>
        private void SaveQuoteDiscountCalculatedValues(clsQuotation oQD, SqlConnection pplusConn, SqlTransaction trans)
        {
            if (oQD.QuoteDiscountTotal.CalculatedValues)
            {
                // Saved IDs are kept in two lists split by record type, so the delete step can
                // tell kept line items from kept setup charges. For example, saving line items 5
                // and 9 and setup charge 12 yields "5,9" and "12".
                string lineItemIDs = string.Empty;
                string setupChargeIDs = string.Empty;
                foreach (QuoteDiscountItemLevelTotal oItemQDT in oQD.QuoteDiscountTotal.Values)
                {
                    // Totals whose HasValue is false are neither written nor added to an ID list.
                    if (oItemQDT.HasValue())
                    {
                        SqlCommand oCommand = new SqlCommand("SaveQuoteDiscountItemLevelTotal", pplusConn, trans);
                        oCommand.CommandType = CommandType.StoredProcedure;
                        oCommand.Parameters.AddWithValue("@QuoteID", oQD.QuotationID);
                        oCommand.Parameters.AddWithValue("@ItemID", oItemQDT.ItemID);
                        // The total-type enum is sent as a 16-bit integer. The same enum value
                        // decides below which ID list this item joins.
                        oCommand.Parameters.AddWithValue("@RecordType", Convert.ToInt16(oItemQDT.QuoteDiscountItemLevelTotalType));
                        oCommand.Parameters.AddWithValue("@CustomerPriceDiscount", oItemQDT.CustomerPriceDiscount);
                        oCommand.Parameters.AddWithValue("@CustomerPriceDiscountForChargeCalculation", oItemQDT.CustomerPriceDiscountForChargeCalculation);
                        oCommand.Parameters.AddWithValue("@CustomerFreightAmountDiscount", oItemQDT.CustomerFreightAmountDiscount);
                        oCommand.Parameters.AddWithValue("@CustomerLaborAmountDiscount", oItemQDT.CustomerLaborAmountDiscount);
                        oCommand.Parameters.AddWithValue("@DealerPriceDiscount", oItemQDT.DealerPriceDiscount );
                        oCommand.Parameters.AddWithValue("@DealerPriceDiscountForChargeCalculation", oItemQDT.DealerPriceDiscountForChargeCalculation);
                        oCommand.Parameters.AddWithValue("@DealerShippingChargeDiscount", oItemQDT.DealerShippingChargeDiscount);
                        oCommand.Parameters.AddWithValue("@DealerHandlingChargeDiscount", oItemQDT.DealerHandlingChargeDiscount);
                        oCommand.Parameters.AddWithValue("@DealerMiscChargeDiscount", oItemQDT.DealerMiscChargeDiscount);
                        oCommand.Parameters.AddWithValue("@DealerPackingChargeDiscount", oItemQDT.DealerPackingChargeDiscount);
                        oCommand.ExecuteNonQuery();

                        // Any type other than LineItem goes into the setup-charge list.
                        if (oItemQDT.QuoteDiscountItemLevelTotalType == QuoteDiscountItemLevelTotalTypes.LineItem)
                        {
                            lineItemIDs += oItemQDT.ItemID.ToString() + ",";
                        }
                        else
                        {
                            setupChargeIDs += oItemQDT.ItemID.ToString() + ",";
                        }
                    }
                }
                // Each trim drops the single trailing comma. A list with no saved IDs stays an
                // empty string and is still passed to the delete call.
                if (lineItemIDs.Length > 0)
                {
                    lineItemIDs = lineItemIDs.Substring(0, lineItemIDs.Length - 1);
                }
                if (setupChargeIDs.Length > 0)
                {
                    setupChargeIDs = setupChargeIDs.Substring(0, setupChargeIDs.Length - 1);
                }

                //save line item install charge quote discounts
                string chargeIDs = string.Empty;
                // Install-charge totals are saved with both their line item and charge IDs, but
                // only the charge's ItemID is recorded. chargeIDs can therefore hold the same ID
                // more than once when one charge appears under several line items.
                foreach (QuoteDiscountInstallChargeTotal oCQDT in oQD.QuoteDiscountTotal.InstallCharges.Values)
                {
                    if (oCQDT.HasValue())
                    {
                        SqlCommand oCommand = new SqlCommand("dbo.SaveQuoteDiscountLineItemInstallChargesTotal", pplusConn, trans);
                        oCommand.CommandType = CommandType.StoredProcedure;
                        oCommand.Parameters.AddWithValue("@QuoteID", oQD.QuotationID);
                        oCommand.Parameters.AddWithValue("@LineItemID", oCQDT.LineItemID);
                        oCommand.Parameters.AddWithValue("@ChargeID", oCQDT.ItemID);
                        oCommand.Parameters.AddWithValue("@CustomerPriceDiscount", oCQDT.CustomerPriceDiscount);
                        oCommand.Parameters.AddWithValue("@DealerPriceDiscount", oCQDT.DealerPriceDiscount);
                        oCommand.ExecuteNonQuery();

                        chargeIDs += oCQDT.ItemID.ToString() + ",";
                    }
                }
                if (chargeIDs.Length > 0)
                {
                    chargeIDs = chargeIDs.Substring(0, chargeIDs.Length - 1);
                }

                // Runs only after every save, inside the same transaction, so it receives the
                // complete ID lists. It is called even when all three lists are empty.
                DeleteQuoteDiscountCalculatedValues(oQD.QuotationID, pplusConn, lineItemIDs, setupChargeIDs, chargeIDs, trans);
            }
        }

        /// <summary>
        /// Passes the quote ID and three comma-separated ID strings to the
        /// DeleteQuoteDiscountCalculatedValues procedure inside trans. The IDs travel as plain
        /// text, and any splitting of them happens inside the procedure.
        /// </summary>
        private void DeleteQuoteDiscountCalculatedValues(Guid QuoteID, SqlConnection pplusConn, string LineItemIDs, string SetupChargeIDs, string ChargesIDs, SqlTransaction trans)
        {
            SqlCommand oCommand = new SqlCommand("DeleteQuoteDiscountCalculatedValues", pplusConn, trans);
            oCommand.Parameters.AddWithValue("@QuoteID", QuoteID);
            oCommand.Parameters.AddWithValue("@LineItemIDs", LineItemIDs);
            oCommand.Parameters.AddWithValue("@SetupChargeIDs", SetupChargeIDs);
            oCommand.Parameters.AddWithValue("@ChargeIDs", ChargesIDs);
            oCommand.CommandType = CommandType.StoredProcedure;
            oCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Saves every discount on the quote with no HasValue-style filter, then calls
        /// DeleteQuoteDiscounts with the IDs of all discounts just saved, in the same transaction.
        /// </summary>
        private void SaveQuoteDiscounts(clsQuotation oQD, SqlConnection pplusConn, SqlTransaction trans)
        {
            string ids = string.Empty;
            foreach (QuoteDiscount oQuoteDiscount in oQD.QuoteDiscounts)
            {
                SqlCommand oCommand = new SqlCommand("SaveQuoteDiscount", pplusConn, trans);
                oCommand.CommandType = CommandType.StoredProcedure;
                oCommand.Parameters.AddWithValue("@ID", oQuoteDiscount.ID);
                oCommand.Parameters.AddWithValue("@QuoteID", oQD.QuotationID);
                oCommand.Parameters.AddWithValue("@Name", oQuoteDiscount.Name);
                oCommand.Parameters.AddWithValue("@PriceLevel", Convert.ToInt16(oQuoteDiscount.PriceLevel));
                oCommand.Parameters.AddWithValue("@Value", oQuoteDiscount.Value);
                oCommand.Parameters.AddWithValue("@ValueType", Convert.ToInt16(oQuoteDiscount.ValueType));
                oCommand.Parameters.AddWithValue("@IncludeCharges", oQuoteDiscount.IncludeCharges);
                oCommand.Parameters.AddWithValue("@IncludeSetupCharges", oQuoteDiscount.IncludeSetupCharges);
                // The procedure's first result value is read with ExecuteScalar. When it is a
                // positive number it replaces the discount's ID, so a new discount gets its stored
                // ID on the in-memory object. A null or non-positive result leaves the existing ID
                // as it was.
                object oResult = oCommand.ExecuteScalar();
                if ((oResult != null) && Convert.ToInt32(oResult) > 0)
                {
                    oQuoteDiscount.ID = Convert.ToInt32(oResult);
                }
                // The ID is added whether or not it changed. For example, a discount already
                // holding ID 3 plus a new one returned as 17 give "3,17".
                ids += oQuoteDiscount.ID.ToString() + ",";
            }
            // With no discounts on the quote, ids stays empty and DeleteQuoteDiscounts still runs
            // with an empty string.
            if (ids.Length > 0)
            {
                ids = ids.Substring(0, ids.Length - 1);
            }

            DeleteQuoteDiscounts(oQD.QuotationID, pplusConn, ids, trans);
        }

        /// <summary>
        /// Sends the quote ID and the comma-separated IDs to the DeleteQuoteDiscounts procedure
        /// within trans.
        /// </summary>
        private void DeleteQuoteDiscounts(Guid QuoteID, SqlConnection pplusConn, string IDs, SqlTransaction trans)
        {
            SqlCommand oCommand = new SqlCommand("DeleteQuoteDiscounts", pplusConn, trans);
            oCommand.Parameters.AddWithValue("@QuoteID", QuoteID);
            oCommand.Parameters.AddWithValue("@IDs", IDs);
            oCommand.CommandType = CommandType.StoredProcedure;
            oCommand.ExecuteNonQuery();
        }

        /// <summary>
        /// Reads every line group of one quote with a single text query on the caller's connection.
        /// The NOLOCK hint means the read does not wait on writers' locks and can see uncommitted
        /// rows.
        /// </summary>
        private TouchQuoteLineGroups LoadTouchQuoteLineGroups(Guid quoteID, SqlConnection pplusConn)
        {
            const string query = "select GroupID, GroupName, GroupOrder, ZALRINEXProductCategory, SourceGroupID, BrandID from QuoteLineGroups WITH (NOLOCK) where quoteid = @quoteid";

            TouchQuoteLineGroups ret = new TouchQuoteLineGroups();

            using (SqlCommand cmdd = new SqlCommand(query, pplusConn))
            {
                cmdd.CommandType = CommandType.Text;
                cmdd.Parameters.AddWithValue("@QuoteID", quoteID);
                using (SqlDataReader reader = cmdd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        var qlg = new TouchQuoteLineGroup();
                        // Columns are read by ordinal in select-list order. ID, name and order are
                        // read without a null check, so a NULL in any of those three columns makes
                        // the typed getter throw.
                        qlg.ID = reader.GetGuid(0);
                        qlg.Name = reader.GetString(1);
                        qlg.Order = reader.GetInt32(2);
                        // For the three nullable columns, a NULL leaves the property at the value
                        // the TouchQuoteLineGroup constructor gave it.
                        if (!reader.IsDBNull(3))
                            qlg.ZALRINEXCategoryID = reader.GetInt32(3);
                        if (!reader.IsDBNull(4))
                            qlg.SourceID = reader.GetGuid(4);
                        if (!reader.IsDBNull(5))
                            qlg.BrandID = reader.GetInt32(5);
                        ret.Add(qlg);
                    }
                }
            }

            return ret;
        }

        /// <summary>
        /// Loads takeoff rows for all line items of a quote in one query. It attaches them
        /// afterwards, outside the database call, to the matching entries of lineMapping.
        /// </summary>
        private void LoadQuoteLineItemMasterTouchQuoteTakeoffData(Guid quoteId, Dictionary<Guid, clsLineItemMaster> lineMapping)
        {
            List<Tuple<Guid, TouchQuoteLineItemMasterTakeoffData>> limTakeoffData = null;
            // The list is re-created at the start of the lambda, so a retried attempt starts empty
            // instead of keeping rows from a failed one.
            this.m_oRetry.ExecuteWithRetry(conn =>
            {
                limTakeoffData = new List<Tuple<Guid, TouchQuoteLineItemMasterTakeoffData>>();
                // The column constant is formatted with the alias prefix "LIMTD.", so its columns
                // fill the leading ordinals that ReadTouchQuoteLineItemMasterTakeoffData expects.
                // LineItemMasterID is appended last and read by name.
                String query = "select " + String.Format(LINE_ITEM_MASTER_TOUCH_QUOTE_TAKEOFF_DATA_COLUMNS, "LIMTD.") + ",LIMTD.LineItemMasterID from LineItemMastersTakeoffData LIMTD WITH (NOLOCK) INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LIMTD.LineItemMasterID where LIM.QuoteID = @QuoteID";
                using (SqlCommand cmdd = conn.CreateCommand())
                {
                    cmdd.CommandText = query;
                    cmdd.CommandTimeout = CommandTimeOut;
                    cmdd.Parameters.AddWithValue("@QuoteID", quoteId);
                    using (SqlDataReader reader = cmdd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid limId = (Guid)reader["LineItemMasterID"];
                            TouchQuoteLineItemMasterTakeoffData limTD = ReadTouchQuoteLineItemMasterTakeoffData(reader);
                            limTakeoffData.Add(new Tuple<Guid, TouchQuoteLineItemMasterTakeoffData>(limId, limTD));
                        }
                    }
                }
            });
            // Rows whose line item is not in lineMapping are dropped. The list is created only on
            // the first row for a line item, so a line item with no rows keeps whatever
            // TakeoffData it already had, possibly null. Rows are appended to any list already
            // present.
            foreach (var sTD in limTakeoffData)
            {
                clsLineItemMaster lim;
                if (lineMapping.TryGetValue(sTD.Item1, out lim))
                {
                    if (lim.TouchQuote.TakeoffData == null)
                    {
                        lim.TouchQuote.TakeoffData = new TouchQuoteLineItemMasterTakeoffDataList();
                    }
                    lim.TouchQuote.TakeoffData.Add(sTD.Item2);
                }
            }
        }

        /// <summary>
        /// This single-item version works on the caller's connection. Unlike the quote-wide loader,
        /// it replaces TakeoffData with a new list, but only when at least one row exists. With no
        /// rows, the existing value is left untouched.
        /// </summary>
        private void LoadLineItemMasterTouchQuoteTakeoffData(clsLineItemMaster oIM, SqlConnection pplusConn)
        {
            String query = "select " + String.Format(LINE_ITEM_MASTER_TOUCH_QUOTE_TAKEOFF_DATA_COLUMNS, String.Empty) + " from LineItemMastersTakeoffData WITH (NOLOCK) where LineItemMasterID = @LineItemMasterID";
            using (SqlCommand cmdd = new SqlCommand(query, pplusConn))
            {
                cmdd.CommandType = CommandType.Text;
                cmdd.Parameters.AddWithValue("@LineItemMasterID", oIM.LineItemMasterID);
                using (SqlDataReader reader = cmdd.ExecuteReader())
                {
                    if (reader.HasRows)
                    {
                        TouchQuoteLineItemMasterTakeoffDataList takeoffData = new TouchQuoteLineItemMasterTakeoffDataList();
                        while (reader.Read())
                        {
                            takeoffData.Add(ReadTouchQuoteLineItemMasterTakeoffData(reader));
                        }
                        oIM.TouchQuote.TakeoffData = takeoffData;
                    }
                }
            }
        }

        /// <summary>
        /// Expects a non-null 64-bit ID at ordinal 0 and a non-null name at ordinal 1. The numeric
        /// and string values at ordinals 2 and 3 are optional and keep their defaults when NULL.
        /// </summary>
        private TouchQuoteLineItemMasterTakeoffData ReadTouchQuoteLineItemMasterTakeoffData(SqlDataReader oReader)
        {
            TouchQuoteLineItemMasterTakeoffData oTD = new TouchQuoteLineItemMasterTakeoffData();
            oTD.ID = oReader.GetInt64(0);
            oTD.Name = oReader.GetString(1);
            if (!oReader.IsDBNull(2))
                oTD.NumericValue = oReader.GetDecimal(2);
            if (!oReader.IsDBNull(3))
                oTD.StringValue = oReader.GetString(3);
            return oTD;
        }

        /// <summary>
        /// Follows the same buffer-then-attach pattern as the takeoff loader. Openings are appended
        /// to lim.ViewOpenings and no list is created here, so that collection must already exist
        /// on each mapped line item. Line items missing from the mapping are skipped.
        /// </summary>
        private void LoadQuoteLineItemMasterViewInformation(Guid QuoteID, Dictionary<Guid, clsLineItemMaster> lineMapping)
        {
            List<Tuple<Guid, FENMEROWebViewOpening>> limViewOpenings = null;
            // The list is re-created inside the lambda so that a retry does not duplicate rows
            // read by an earlier attempt.
            this.m_oRetry.ExecuteWithRetry(conn =>
            {
                limViewOpenings = new List<Tuple<Guid, FENMEROWebViewOpening>>();
                String query = "SELECT " + String.Format(LINE_ITEM_MASTER_VIEW_OPENINGS_COLUMNS, "WVO.") + ",WVO.LineItemMasterID from WebViewOpenings WVO WITH (NOLOCK) INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON WVO.LineItemMasterID = LIM.LineItemMasterID where LIM.QuoteID = @QuoteID";
                using (SqlCommand cmdd = conn.CreateCommand())
                {
                    cmdd.CommandText = query;
                    cmdd.CommandTimeout = CommandTimeOut;
                    cmdd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    using (SqlDataReader reader = cmdd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid limId = (Guid)reader["LineItemMasterID"];
                            FENMEROWebViewOpening viewOpening = ReadLineItemMasterViewOpening(reader);
                            limViewOpenings.Add(new Tuple<Guid, FENMEROWebViewOpening>(limId, viewOpening));
                        }
                    }
                }
            });
            foreach (var limViewOpening in limViewOpenings)
            {
                clsLineItemMaster lim;
                if (lineMapping.TryGetValue(limViewOpening.Item1, out lim))
                {
                    lim.ViewOpenings.Add(limViewOpening.Item2);
                }
            }
        }

        /// <summary>
        /// Appends to the existing ViewOpenings rather than replacing it, so calling this twice for
        /// the same line item adds every opening twice.
        /// </summary>
        private void LoadLineItemMasterWebViewInformation(clsLineItemMaster lim, SqlConnection pplusConn)
        {
            String query = "SELECT " + String.Format(LINE_ITEM_MASTER_VIEW_OPENINGS_COLUMNS, String.Empty) + " from WebViewOpenings WITH (NOLOCK) where LineItemMasterID = @LineItemMasterID";
            using (SqlCommand cmdd = new SqlCommand(query, pplusConn))
            {
                cmdd.CommandType = CommandType.Text;
                cmdd.Parameters.AddWithValue("@LineItemMasterID", lim.LineItemMasterID);
                using (SqlDataReader reader = cmdd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        lim.ViewOpenings.Add(ReadLineItemMasterViewOpening(reader));
                    }
                }
            }
        }

        /// <summary>
        /// Ordinals 0 to 6 are read without null checks and must hold values. The eight corner
        /// coordinates at ordinals 7 to 14 and the flag at ordinal 15 are optional and keep their
        /// defaults when NULL.
        /// </summary>
        private FENMEROWebViewOpening ReadLineItemMasterViewOpening(SqlDataReader oReader)
        {
            FENMEROWebViewOpening oOpening = new FENMEROWebViewOpening();
            oOpening.OpeningID = oReader.GetInt32(0);
            oOpening.PhotoID = oReader.GetInt32(1);
            oOpening.Name = oReader.GetString(2);
            oOpening.Width = oReader.GetDecimal(3);
            oOpening.Height = oReader.GetDecimal(4);
            // Both integers are cast straight to their enum types. A number with no matching
            // member is kept as that raw value rather than rejected.
            oOpening.MeasurementType = (ManufacturerMeasurementTypes)oReader.GetInt32(5);
            oOpening.OpeningType = (WcpViewOpeningType)oReader.GetInt32(6);
            if (!oReader.IsDBNull(7))
                oOpening.UpperLeftX = oReader.GetInt32(7);
            if (!oReader.IsDBNull(8))
                oOpening.UpperLeftY = oReader.GetInt32(8);
            if (!oReader.IsDBNull(9))
                oOpening.UpperRightX = oReader.GetInt32(9);
            if (!oReader.IsDBNull(10))
                oOpening.UpperRightY = oReader.GetInt32(10);
            if (!oReader.IsDBNull(11))
                oOpening.LowerLeftX = oReader.GetInt32(11);
            if (!oReader.IsDBNull(12))
                oOpening.LowerLeftY = oReader.GetInt32(12);
            if (!oReader.IsDBNull(13))
                oOpening.LowerRightX = oReader.GetInt32(13);
            if (!oReader.IsDBNull(14))
                oOpening.LowerRightY = oReader.GetInt32(14);
            // The flag is stored as an integer. Convert.ToBoolean gives false for 0 and true for
            // any other value, so both 1 and 2 become true.
            if (!oReader.IsDBNull(15))
                oOpening.Confirmed = Convert.ToBoolean(oReader.GetInt32(15));
            return oOpening;
        }

        /// <summary>
        /// Copies two fields into the existing lim.MyBuild object instead of replacing it. If a
        /// line item has several rows, each overwrites the previous one, so the last row read wins.
        /// </summary>
        private void LoadQuoteLineItemMasterMyBuildLineInformation(Guid QuoteID, Dictionary<Guid, clsLineItemMaster> lineMapping)
        {
            List<Tuple<Guid, LineItemMasterMyBuildInfo>> limMyBuildInfo = null;
            this.m_oRetry.ExecuteWithRetry(conn =>
            {
                limMyBuildInfo = new List<Tuple<Guid, LineItemMasterMyBuildInfo>>();
                String query = "SELECT " + String.Format(LINE_ITEM_MASTER_MY_BUILD_INFORMATION_COLUMNS, "LIMMB.") + ",LIMMB.LineItemMasterID from LineItemMasterMyBuild LIMMB WITH (NOLOCK) INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIMMB.LineItemMasterID = LIM.LineItemMasterID where LIM.QuoteID = @QuoteID";
                using (SqlCommand cmdd = conn.CreateCommand())
                {
                    cmdd.CommandText = query;
                    cmdd.CommandTimeout = CommandTimeOut;
                    cmdd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    using (SqlDataReader reader = cmdd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid limId = (Guid)reader["LineItemMasterID"];
                            LineItemMasterMyBuildInfo myBuildInfo = ReadLineItemMasterMyBuildInfo(reader);
                            limMyBuildInfo.Add(new Tuple<Guid, LineItemMasterMyBuildInfo>(limId, myBuildInfo));
                        }
                    }
                }
            });
            foreach (var limBuildInfo in limMyBuildInfo)
            {
                clsLineItemMaster lim;
                if (lineMapping.TryGetValue(limBuildInfo.Item1, out lim))
                {
                    LineItemMasterMyBuildInfo myBuildInfo = limBuildInfo.Item2;
                    lim.MyBuild.MyBuildLineID = myBuildInfo.LineID;
                    lim.MyBuild.MyBuildDataNative = myBuildInfo.DataNative;
                }
            }
        }

        /// <summary>
        /// Reads at most the first row. With no row, MyBuild is left unchanged.
        /// </summary>
        private void LoadLineItemMasterMyBuildLineInformation(clsLineItemMaster lim, SqlConnection pplusConn)
        {
            String query = "SELECT " + String.Format(LINE_ITEM_MASTER_MY_BUILD_INFORMATION_COLUMNS, String.Empty) + " from LineItemMasterMyBuild WITH (NOLOCK) where LineItemMasterID = @LineItemMasterID";
            using (SqlCommand cmdd = new SqlCommand(query, pplusConn))
            {
                cmdd.CommandType = CommandType.Text;
                cmdd.Parameters.AddWithValue("@LineItemMasterID", lim.LineItemMasterID);
                using (SqlDataReader reader = cmdd.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        LineItemMasterMyBuildInfo mybuildInfo = ReadLineItemMasterMyBuildInfo(reader);
                        lim.MyBuild.MyBuildLineID = mybuildInfo.LineID;
                        lim.MyBuild.MyBuildDataNative = mybuildInfo.DataNative;
                    }
                }
            }
        }

        /// <summary>
        /// Ordinal 0 must be a non-null GUID. Ordinal 1 is cast directly to byte[], so a NULL there
        /// comes back as DBNull and the cast throws.
        /// </summary>
        private LineItemMasterMyBuildInfo ReadLineItemMasterMyBuildInfo(SqlDataReader oReader)
        {
            LineItemMasterMyBuildInfo mybuild = new LineItemMasterMyBuildInfo();
            mybuild.LineID = oReader.GetGuid(0);
            mybuild.DataNative = (byte[])oReader[1];
            return mybuild;
        }


        /// <summary>
        /// Loads configurator XML and version fields for all line items of a quote, using the same
        /// retry-buffered query as the other quote-wide loaders.
        /// </summary>
        private void LoadQuoteLineItemMasteri360LineInformation(Guid quoteId, Dictionary<Guid, clsLineItemMaster> lineMapping)
        {
            List<Tuple<Guid, LineItemMasteri360Info>> limi360Info = null;
            this.m_oRetry.ExecuteWithRetry(conn =>
            {
                limi360Info = new List<Tuple<Guid, LineItemMasteri360Info>>();
                String query = "SELECT " + String.Format(LINE_ITEM_MASTER_I360_LINE_INFORMATION_COLUMNS, "LIMPC360XML.") + ",LIMPC360XML.LineItemMasterID from LineItemMasterProductConfigurator360XML LIMPC360XML WITH (NOLOCK) INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LIMPC360XML.LineItemMasterID where LIM.QuoteID = @QuoteID";
                using (SqlCommand cmdd = conn.CreateCommand())
                {
                    cmdd.CommandText = query;
                    cmdd.CommandTimeout = CommandTimeOut;
                    cmdd.Parameters.AddWithValue("@QuoteID", quoteId);
                    using (SqlDataReader reader = cmdd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid limId = (Guid)reader["LineItemMasterID"];
                            LineItemMasteri360Info i360Config = Readi360ConfigurationInfo(reader);
                            limi360Info.Add(new Tuple<Guid, LineItemMasteri360Info>(limId, i360Config));
                        }
                    }
                }
            });
            foreach (var lim360Info in limi360Info)
            {
                clsLineItemMaster lim;
                // Fills a line item only while its i360LineXML is null or empty. The first row
                // with non-empty XML therefore wins, and a value set before this call is kept. A
                // row with empty XML still lets a later row fill the item.
                if (lineMapping.TryGetValue(lim360Info.Item1, out lim) && String.IsNullOrEmpty(lim.i360LineXML))
                {
                    LineItemMasteri360Info i360Info = lim360Info.Item2;
                    lim.i360LineXML = i360Info.XML;
                    lim.i360ConfiguratorVersion = i360Info.ConfiguratorVersion;
                    lim.i360ConfigurationVersion = i360Info.ConfigurationVersion;
                    lim.i360ConfigurationName = i360Info.ConfigurationName;
                }
            }
        }

        /// <summary>
        /// Because of TOP 1, the loop body runs at most once. Unlike the quote-wide loader, it
        /// overwrites the line item's four values whether or not they were already set.
        /// </summary>
        private void LoadLineItemMasteri360LineInformation(clsLineItemMaster lim, SqlConnection pplusConn)
        {
            String query = "SELECT TOP 1 " + String.Format(LINE_ITEM_MASTER_I360_LINE_INFORMATION_COLUMNS, String.Empty) + " from LineItemMasterProductConfigurator360XML WITH (NOLOCK) where LineItemMasterID = @LineItemMasterID";
            using (SqlCommand cmdd = new SqlCommand(query, pplusConn))
            {
                cmdd.CommandType = CommandType.Text;
                cmdd.Parameters.AddWithValue("@LineItemMasterID", lim.LineItemMasterID);
                using (SqlDataReader reader = cmdd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        LineItemMasteri360Info i360Info = Readi360ConfigurationInfo(reader);
                        lim.i360LineXML = i360Info.XML;
                        lim.i360ConfiguratorVersion = i360Info.ConfiguratorVersion;
                        lim.i360ConfigurationVersion = i360Info.ConfigurationVersion;
                        lim.i360ConfigurationName = i360Info.ConfigurationName;
                    }
                }
            }
        }

        /// <summary>
        /// Reads the four columns by ordinal as objects. Each NULL becomes an empty string rather
        /// than null, so callers that test with IsNullOrEmpty treat NULL and empty alike. ToString
        /// also converts non-string column types.
        /// </summary>
        private LineItemMasteri360Info Readi360ConfigurationInfo(SqlDataReader oReader)
        {
            String xml = String.Empty;
            String i360ConfiguratorVersion = String.Empty;
            String i360ConfigurationVersion = String.Empty;
            String i360ConfigurationName = String.Empty;

            Object obj = oReader[0];
            if (obj != DBNull.Value)
                xml = obj.ToString();

            obj = oReader[1];
            if (obj != DBNull.Value)
                i360ConfiguratorVersion = obj.ToString();

            obj = oReader[2];
            if (obj != DBNull.Value)
                i360ConfigurationVersion = obj.ToString();

            obj = oReader[3];
            if (obj != DBNull.Value)
                i360ConfigurationName = obj.ToString();

            return new LineItemMasteri360Info(xml, i360ConfiguratorVersion, i360ConfigurationVersion, i360ConfigurationName);
        }

        /// <summary>
        /// Loads tablet and assessment data for all line items of a quote, using the same
        /// retry-buffered single query. Line items missing from lineMapping are skipped.
        /// </summary>
        private void LoadQuoteLineItemMasterTouchQuoteTabletInformation(Guid quoteId, Dictionary<Guid, clsLineItemMaster> lineMapping)
        {
            List<Tuple<Guid, TouchQuoteLineItemMasterData>> limTabletInfo = null;
            this.m_oRetry.ExecuteWithRetry(conn =>
            {
                limTabletInfo = new List<Tuple<Guid, TouchQuoteLineItemMasterData>>();
                String query = "select " + String.Format(LINE_ITEM_MASTER_TABLET_INFORMATION_COLUMNS, "LIMTI.") + ",LIMTI.LineItemMasterID from LineItemMasterTabletInformation LIMTI WITH (NOLOCK) INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LIMTI.LineItemMasterID where LIM.QuoteID = @QuoteID";
                using (SqlCommand cmdd = conn.CreateCommand())
                {
                    cmdd.CommandText = query;
                    cmdd.CommandTimeout = CommandTimeOut;
                    cmdd.Parameters.AddWithValue("@QuoteID", quoteId);
                    using (SqlDataReader reader = cmdd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            Guid limId = (Guid)reader["LineItemMasterID"];
                            TouchQuoteLineItemMasterData tildi = ReadTouchQuoteLineItemMasterTabletInformation(reader, null);
                            limTabletInfo.Add(new Tuple<Guid, TouchQuoteLineItemMasterData>(limId, tildi));
                        }
                    }
                }
            });
            // Copies the fields one by one onto the existing lim.TouchQuote rather than replacing
            // that object, so other members such as TakeoffData, set by the takeoff loader, are
            // kept. If one line item has several rows, the last row read overwrites the earlier
            // ones.
            foreach (var sLIM_tildi in limTabletInfo)
            {
                clsLineItemMaster lim;
                if (lineMapping.TryGetValue(sLIM_tildi.Item1, out lim))
                {
                    TouchQuoteLineItemMasterData tildi = sLIM_tildi.Item2;
                    lim.TouchQuote.TabletInformation = tildi.TabletInformation;
                    lim.TouchQuote.AssessmentConfiguratorID = tildi.AssessmentConfiguratorID;
                    lim.TouchQuote.AssessmentConfiguratorVersion = tildi.AssessmentConfiguratorVersion;
                    lim.TouchQuote.AssessmentProductKnowledgeVer = tildi.AssessmentProductKnowledgeVer;
                    lim.TouchQuote.AssessmentBrandID = tildi.AssessmentBrandID;
                    lim.TouchQuote.AssessmentPKCultureID = tildi.AssessmentPKCultureID;
                    lim.TouchQuote.AssessmentUnitConfigurationNative = tildi.AssessmentUnitConfigurationNative;
                    lim.TouchQuote.AssessmentMismatches = tildi.AssessmentMismatches;
                    lim.TouchQuote.AssessmentStackedUnitConfigurationNative = tildi.AssessmentStackedUnitConfigurationNative;
                    lim.TouchQuote.ProductId = tildi.ProductId;
                    lim.TouchQuote.AssessmentGrid = tildi.AssessmentGrid;
                }
            }
        }

    }
}
