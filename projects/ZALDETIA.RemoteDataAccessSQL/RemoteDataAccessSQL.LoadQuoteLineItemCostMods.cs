/*
 * Loads the cost modifiers, price modifiers, customer price modifiers and applied promotions of
 * line items, and saves promotions, EDI strings and line item masters. Quote-wide loaders run one
 * joined query inside m_oRetry, buffer the rows as (LineItemID, value) pairs, and only after the
 * query finishes attach each value to the matching line item in childLineMapping. Single-line
 * loaders run on a connection the caller supplies and return or fill collections directly. Each
 * cost-mod row goes through ReadLineItemCostMod, and each price-mod row, customer or not, goes
 * through ReadLineItemPriceMod. The caching methods compare hash codes against stored rows, and
 * the AddSmartLineItemMaster overloads all end in one retried, transactional SaveLineItemMaster
 * call.
 */
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;

namespace ZALDETIA.RemoteDataAccessSQL
{
	/// <summary>
	/// Summary description for RemoteDataAccessSQL.
	/// </summary>
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
        #region LINE ITEM COST MODS

        /// <summary>
        /// Attaches every cost modifier of every line item in the quote in one round trip, instead
        /// of one query per line item as in LoadLineItemCostMods. Rows whose LineItemID is not a
        /// key of childLineMapping are read but dropped.
        /// </summary>
        private void LoadQuoteLineItemCostMods(System.Guid QuoteID, Dictionary<Guid, LineItemMetaData> childLineMapping)
		{
			// Declared outside the lambda so the rows are still available after ExecuteWithRetry
			// returns and the connection is gone.
			List<Tuple<Guid, clsNameValueVisible>> costModInfo = null;
			m_oRetry.ExecuteWithRetry(conn =>
			{
				// The list is created inside the lambda, so each retry attempt starts with an
				// empty list and rows from a failed attempt are not added twice.
				costModInfo = new List<Tuple<Guid, clsNameValueVisible>>();
				using (var cmd = conn.CreateCommand())
				{
					// The column list is formatted with the "LICM." alias so it does not clash
					// with the joined tables. LI.LineItemID is added at the end so each row can be
					// routed to its line item. ORDER BY ModOrder runs across the whole quote, but
					// because rows are appended in order, each line's modifiers still end up in
					// ModOrder order.
					cmd.CommandText = "SELECT " +
									  string.Format(LINE_ITEM_COST_MODS_COLUMNS, "LICM.") + ",LI.LineItemID " +
									  "FROM LineItemCostMods LICM WITH (NOLOCK) " +
									  "INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemID = LICM.LineItemID " +
									  "INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID " +
									  "WHERE LIM.QuoteID = @QuoteID " +
									  "ORDER BY LICM.ModOrder";
					cmd.CommandTimeout = CommandTimeOut;
					cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
					using (var myReader = cmd.ExecuteReader())
					{
						while (myReader.Read())
						{
							var lID = (Guid)myReader["LineItemID"];
							costModInfo.Add(new Tuple<Guid, clsNameValueVisible>(lID, ReadLineItemCostMod(myReader)));
						}
					}
				}
			});
			// Mapping to objects happens outside the retry, so a retried query never leaves line
			// items with modifiers added twice.
			foreach (var pair in costModInfo)
			{
				LineItemMetaData mapInfo;
				if (childLineMapping.TryGetValue(pair.Item1, out mapInfo))
				{
					mapInfo.LineItemObject.CostMods.Add(pair.Item2);
				}
			}
		}
		/// <summary>
		/// Per-line variant that returns a new list instead of filling a line item. It uses the
		/// caller's connection with no retry, and returns an empty list when the line has no
		/// modifiers.
		/// </summary>
		private clsNameValueVisibleList LoadLineItemCostMods(Guid LineItemID, SqlConnection pplusConn)
		{
			clsNameValueVisibleList colResults = new clsNameValueVisibleList();
			using (SqlCommand oCmd = pplusConn.CreateCommand())
			{
				//get parameters
				oCmd.CommandTimeout = CommandTimeOut;
				oCmd.Parameters.AddWithValue("@LineItemID", LineItemID);

				//get what needed
				oCmd.CommandText = "SELECT " +
					string.Format(LINE_ITEM_COST_MODS_COLUMNS, string.Empty) +
					" FROM LineItemCostMods WITH (NOLOCK) WHERE LineItemID = @LineItemID ORDER BY ModOrder";
				using (var myReader = oCmd.ExecuteReader())
				{
					while (myReader.Read())
					{
						colResults.Add(ReadLineItemCostMod(myReader));
					}
				}
			}
			return colResults;
		}
		/// <summary>
		/// Reads columns by name, so LINE_ITEM_COST_MODS_COLUMNS must include ModName, ModValue,
		/// ModVisible, Custom, override, ModItemNumber, ModQuantity, ModOverrideType and
		/// SequenceID. ModName, ModValue and ModVisible are cast or converted without a DBNull
		/// check, so a NULL in any of them throws.
		/// </summary>
		private clsNameValueVisible ReadLineItemCostMod(SqlDataReader myReader)
		{
			clsNameValueVisible oResults = new clsNameValueVisible();
			oResults.Name = (string)myReader["ModName"];
			// ModValue must be a SQL decimal for the cast to succeed. Convert.ToString formats it
			// with the current culture, so 12.50 becomes "12.50" or "12,50" depending on the
			// thread's culture settings.
			oResults.Value = Convert.ToString((decimal)myReader["ModValue"]);
			oResults.Visible = Convert.ToBoolean(myReader["ModVisible"]);
			// A NULL Custom or override flag is treated as false, not left unset.
			if (myReader["Custom"] != DBNull.Value)
			{
				oResults.Custom = Convert.ToBoolean(myReader["Custom"]);
			}
			else
			{
				oResults.Custom = false;
			}
			if (myReader["override"] != DBNull.Value)
			{
				oResults.Override = Convert.ToBoolean(myReader["override"]);
			}
			else
			{
				oResults.Override = false;
			}
			// For ModItemNumber, ModQuantity, ModOverrideType and SequenceID, a NULL leaves the
			// property at whatever the new clsNameValueVisible sets by default.
			if (myReader["ModItemNumber"] !=DBNull.Value)
			{
				oResults.ModItemNumber = (string)myReader["ModItemNumber"];
			}
			if (myReader["ModQuantity"] != DBNull.Value)
			{
				oResults.ModQuantity = Convert.ToSingle(myReader["ModQuantity"]);
			}
			if (myReader["ModOverrideType"] != DBNull.Value)
			{
				// The stored integer is cast straight to the enum. A value with no named member
				// still becomes an enum value and is not rejected.
				oResults.ModOverrideType = (TormeVex.PriceModOverrideType)
						Convert.ToInt32(myReader["ModOverrideType"]);
			}
			if (myReader["SequenceID"] != DBNull.Value)
			{
				oResults.SequenceID = (Int32)myReader["SequenceID"];
			}
			return oResults;
		}
        #endregion

        #region LINE ITEM PRICE MODS

        /// <summary>
        /// The same quote-wide batching as the cost-mod loader, shared by standard and customer
        /// price mods. ForCustomerPriceMods picks the source table, the deferred-conversion flag
        /// that is checked, and the target collection on the line item.
        /// </summary>
        private void LoadQuoteLineItemPriceMods(System.Guid QuoteID, Dictionary<Guid, LineItemMetaData> childLineMapping, bool ForCustomerPriceMods)
		{
            // Load the data
            string tableName;
            DeferredConversion col;
            if (ForCustomerPriceMods)
            {
                col = DeferredConversion.LineItemCustomerPriceModsIntPrimaryKey;
                tableName = "LineItemCustomerPriceMods";
            }
            else
            {
                col = DeferredConversion.LineItemPriceModsIntPrimaryKey;
                tableName = "LineItemPriceMods";
            }
            // Checked once, before the retry loop. When the integer-key conversion for the chosen
            // table has completed, the join uses LineItemIDInt; otherwise it falls back to the
            // GUID LineItemID column.
            var deferredConversionRun = HasDeferredConversionCompleted(col);
			List<Tuple<Guid, clsNameValueVisible>> priceModInfo = null;
            m_oRetry.ExecuteWithRetry(conn =>
            {
				priceModInfo = new List<Tuple<Guid, clsNameValueVisible>>();
                using (var cmd = conn.CreateCommand())
                {
                    String joinColumns = string.Format(LINE_ITEM_PRICE_MODS_COLUMNS, "LIPM.");
                    string onColumn;
                    if (deferredConversionRun)
                    {
                        onColumn = "LI.LineItemIDInt = LIPM.LineItemIDInt";
                    }
                    else
                    {
                        onColumn = "LI.LineItemID = LIPM.LineItemID";
                    }
                    // The table name is spliced into the SQL, but it only ever comes from the two
                    // literals chosen above. LI.LineItemID is placed after the price-mod columns
                    // so ReadLineItemPriceMod's positional reads are not shifted.
                    cmd.CommandText = "SELECT " + joinColumns + ",LI.LineItemID " +
                                        "FROM " + tableName + " LIPM WITH (NOLOCK) " +
                                        "INNER JOIN LineItems LI WITH (NOLOCK) ON " + onColumn + " " +
                                        "INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LIM.LineItemMasterID = LI.LineItemMasterID " +
                                        "WHERE LIM.QuoteID = @QuoteID " +
                                        "ORDER BY LIPM.ModOrder";
                    cmd.CommandTimeout = CommandTimeOut;
                    cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                    using (var myReader = cmd.ExecuteReader())
                    {
                        while (myReader.Read())
                        {
                            var lID = (Guid)myReader["LineItemID"];
                            priceModInfo.Add(new Tuple<Guid, clsNameValueVisible>(lID, ReadLineItemPriceMod(myReader)));
                        }
                    }
                }
            });
			// Rows go to PricingModifiersCustomer or PricingModifiers according to the same flag
			// that picked the table, so the two kinds never mix.
			foreach (var pair in priceModInfo)
			{
                LineItemMetaData mapInfo;
                if (childLineMapping.TryGetValue(pair.Item1, out mapInfo))
                {
                    var lineItem = mapInfo.LineItemObject;
                    (ForCustomerPriceMods ? lineItem.PricingModifiersCustomer : lineItem.PricingModifiers).Add(pair.Item2);
                }
            }
		}
        private clsNameValueVisibleList LoadLineItemPriceMods(Guid LineItemID, SqlConnection pplusConn, long? LineItemIDInt)
		{
			SqlDataReader myReader = null;
			clsNameValueVisibleList colResults = new clsNameValueVisibleList();
			using (var oCmd = new SqlCommand())
			{
				oCmd.Connection = pplusConn;
				oCmd.CommandType = CommandType.Text;
				oCmd.CommandText = "SELECT " +
					string.Format(LINE_ITEM_PRICE_MODS_COLUMNS, string.Empty) +
					" FROM LineItemPriceMods WITH (NOLOCK) WHERE ";

				if (LineItemIDInt.HasValue)
				{
					oCmd.CommandText += "LineItemIDInt = @Line ORDER BY ModOrder";
					oCmd.Parameters.AddWithValue("@Line", LineItemIDInt);
				}
				else
				{
					oCmd.CommandText += "LineItemID = @Line ORDER BY ModOrder";
					// The GUID parameter is given the UniqueIdentifier type explicitly, while the
					// integer branch lets AddWithValue infer the type from the long value.
					oCmd.Parameters.Add("@Line", SqlDbType.UniqueIdentifier).Value = LineItemID;
				}
				oCmd.CommandTimeout = CommandTimeOut;

				using (myReader = oCmd.ExecuteReader())
				{
					while (myReader.Read())
					{
						colResults.Add(ReadLineItemPriceMod(myReader));
					}
				}
			}

			return colResults;
		}
		/// <summary>
		/// Reads by position, not by name, so LINE_ITEM_PRICE_MODS_COLUMNS must start with exactly
		/// these eleven columns in this order: name, value, visible, custom, override, original
		/// value, item number, quantity, override type, sequence and grouper. Extra columns such as
		/// the appended LineItemID may only come after them.
		/// </summary>
		private clsNameValueVisible ReadLineItemPriceMod(SqlDataReader oReader)
		{
			clsNameValueVisible oResults = new clsNameValueVisible();
			// Each read advances pos with a post-increment. Inserting or removing a read shifts
			// every later column and silently maps the wrong fields.
			int pos = 0;
			oResults.Name = oReader[pos++].ToString();
			oResults.Value = Convert.ToString((decimal)oReader[pos++]);
			oResults.Visible = Convert.ToBoolean(oReader[pos++]);

			object o1 = oReader[pos++];
			// The && short-circuits, so Convert.ToBoolean is never called on DBNull and a NULL
			// flag becomes false.
			oResults.Custom = (o1 != DBNull.Value) && Convert.ToBoolean(o1);

			o1 = oReader[pos++];
			oResults.Override = (o1 != DBNull.Value && Convert.ToBoolean(o1));

			o1 = oReader[pos++];
			// A NULL original value becomes the string "0" rather than staying unset, unlike the
			// optional fields below.
			oResults.OriginalValue = o1 == DBNull.Value ? "0" : Convert.ToString(o1);

			o1 = oReader[pos++];
			if (o1 != DBNull.Value)
				oResults.ModItemNumber = o1.ToString();

			o1 = oReader[pos++];
			if (o1 != DBNull.Value)
				oResults.ModQuantity = Convert.ToSingle(o1);

			o1 = oReader[pos++];
			if (o1 != DBNull.Value)
				oResults.ModOverrideType = (PriceModOverrideType)Convert.ToInt32(o1);

			// SequenceID is unboxed directly as Int32, so the column must be an SQL int. A bigint
			// or smallint would throw an InvalidCastException.
			o1 = oReader[pos++];
			if (o1 != DBNull.Value)
				oResults.SequenceID = (Int32)o1;

			o1 = oReader[pos++];
			if (o1 != DBNull.Value)
				oResults.Grouper = o1.ToString();
			return oResults;
		}
		/// <summary>
		/// Mirrors LoadLineItemPriceMods against LineItemCustomerPriceMods and uses the same column
		/// list and row reader. The command and reader are released in the finally block instead of
		/// in using blocks.
		/// </summary>
		private clsNameValueVisibleList LoadLineItemCustomerPriceMods(Guid LineItemID, SqlConnection pplusConn, long? LineItemIDInt)
		{
			SqlDataReader myReader = null;
			SqlCommand oCmd = new SqlCommand();
			oCmd.Connection = pplusConn;
			oCmd.CommandType = CommandType.Text;
			oCmd.CommandText = "SELECT " +
				string.Format(LINE_ITEM_PRICE_MODS_COLUMNS, string.Empty) +
				" FROM LineItemCustomerPriceMods WITH (NOLOCK) WHERE ";
			oCmd.CommandTimeout = CommandTimeOut;

			if (LineItemIDInt.HasValue)
			{
				oCmd.CommandText += "LineItemIDInt = @Line ORDER BY ModOrder";
				oCmd.Parameters.AddWithValue("@Line", LineItemIDInt);
			}
			else
			{
				oCmd.CommandText += "LineItemID = @Line ORDER BY ModOrder";
				oCmd.Parameters.Add("@Line", SqlDbType.UniqueIdentifier).Value = LineItemID;
			}

			clsNameValueVisibleList colResults = new clsNameValueVisibleList();

			// The finally block disposes the reader only if ExecuteReader returned one, and always
			// disposes the command, even when reading throws.
			try
			{
				myReader = oCmd.ExecuteReader();
				while (myReader.Read())
				{
					colResults.Add(ReadLineItemPriceMod(myReader));
				}
			}
			finally
			{
				if (myReader != null)
				{
					myReader.Dispose();
				}
				oCmd.Dispose();
			}

			return colResults;
		}
        #endregion

        #region LINE ITEM PROMOTIONS
        /// <summary>
        /// Quote-wide promotion loader that uses the same buffer-then-attach pattern as the
        /// modifier loaders. Unlike price mods, the join always uses LineItemIDInt and never falls
        /// back to the GUID, and no ORDER BY is applied.
        /// </summary>
        private void LoadQuoteLineItemPromotions(Guid QuoteID, Dictionary<Guid, LineItemMetaData> childLineMapping)
		{
			List<Tuple<Guid, AppliedPromotion>> promotionInfo = null;
			m_oRetry.ExecuteWithRetry(conn =>
			{
				promotionInfo = new List<Tuple<Guid, AppliedPromotion>>();
				using (var cmd = conn.CreateCommand())
				{
					String joinColumns = string.Format(LINE_ITEM_PROMOTIONS_COLUMNS, "LIP.");
					// LI.LineItemID is appended to the promotion columns because
					// ReadLineItemPromotion reads by name and the routing key is read separately.
					cmd.CommandText = "SELECT " + joinColumns + ",LI.LineItemID " +
										"FROM LineItemPromotions LIP WITH (NOLOCK) " +
										"INNER JOIN LineItems LI WITH (NOLOCK) ON LI.LineItemIDInt = LIP.LineItemIDInt " +
										"INNER JOIN LineItemMaster LIM WITH (NOLOCK) ON LI.LineItemMasterID = LIM.LineItemMasterID " +
										"WHERE LIM.QuoteID = @QuoteID";
					cmd.CommandTimeout = CommandTimeOut;
					cmd.Parameters.AddWithValue("@QuoteID", QuoteID);
					using (var myReader = cmd.ExecuteReader())
					{
						while (myReader.Read())
						{
							var lID = (Guid)myReader["LineItemID"];
							promotionInfo.Add(new Tuple<Guid, AppliedPromotion>(lID, ReadLineItemPromotion(myReader)));
						}
					}
				}
			});
			foreach (var pair in promotionInfo)
			{
				LineItemMetaData mapInfo;
				if (childLineMapping.TryGetValue(pair.Item1, out mapInfo))
				{
					mapInfo.LineItemObject.AppliedPromotions.Add(pair.Item2);
				}
			}
		}
		/// <summary>
		/// Adds promotions straight to oLI.AppliedPromotions without clearing it first, so calling
		/// this twice on the same object duplicates entries.
		/// </summary>
		private void LoadLineItemPromotions(clsLineItem oLI, SqlConnection pplusConn, long? lineItemIDInt)
		{
			if (lineItemIDInt.HasValue)
			{
				using (var cmd = pplusConn.CreateCommand())
				{
					cmd.CommandText = "SELECT " +
						string.Format(LINE_ITEM_PROMOTIONS_COLUMNS, string.Empty) +
						" FROM LineItemPromotions WHERE LineItemIDInt = @LineItemIDInt";
					cmd.CommandTimeout = CommandTimeOut;
					cmd.Parameters.AddWithValue("@LineItemIDInt", lineItemIDInt);

					using (var myReader = cmd.ExecuteReader())
					{
						while (myReader.Read())
						{
							oLI.AppliedPromotions.Add(ReadLineItemPromotion(myReader));
						}
					}
				}
			}
			else
			{
				// Promotions are stored only against integer line keys, so a line without one
				// fails here instead of loading an empty set.
				throw new NullReferenceException("Line item promotions require that the LineItems table be updated to use LineItemIDInt values.");
			}
		}
		/// <summary>
		/// PromotionID has no DBNull check, so a NULL there throws. Null unit counts leave the
		/// AppliedPromotion defaults in place.
		/// </summary>
		private AppliedPromotion ReadLineItemPromotion(SqlDataReader reader)
		{
			AppliedPromotion loPromotion = new AppliedPromotion();
			loPromotion.PromotionID = Convert.ToInt32(reader["PromotionID"]);
			if (reader["QualifyingUnitCount"] != DBNull.Value)
			{
				loPromotion.QualifyingUnitCount = Convert.ToInt32(reader["QualifyingUnitCount"]);
			}
			if (reader["AppliedUnitCount"] != DBNull.Value)
			{
				loPromotion.AppliedUnitCount = Convert.ToInt32(reader["AppliedUnitCount"]);
			}
			return loPromotion;
		}
		/// <summary>
		/// Replaces the stored promotions of a line: existing rows are deleted first and the
		/// current list is then inserted, all within the caller's transaction. An empty
		/// AppliedPromotions list therefore just clears the stored rows.
		/// </summary>
		private void UpdateLineItemPromotions(clsLineItem oLI, SqlConnection pplusConn, long? lineItemIDInt, SqlTransaction trans)
		{
			// DeleteLineItemPromotions does nothing when there is no integer key. In that case, a
			// line with promotions reaches the exception below, and a line without promotions
			// returns quietly.
			DeleteLineItemPromotions(lineItemIDInt, pplusConn, trans);
			if (oLI.AppliedPromotions.Count > 0)
			{
				if (lineItemIDInt.HasValue)
				{
					// One command is built once with its parameters, and only their values change
					// on each loop pass. For example, three promotions make three ExecuteNonQuery
					// calls with the same @LineItemIDInt.
					using (var cmd = new SqlCommand("dbo.AddLineItemPromotion", pplusConn, trans))
					{
						cmd.CommandType = CommandType.StoredProcedure;
						cmd.CommandTimeout = CommandTimeOut;
						cmd.Parameters.AddWithValue("@LineItemIDInt", lineItemIDInt);
						cmd.Parameters.Add("@PromotionID", SqlDbType.Int);
						cmd.Parameters.Add("@QualifyingUnitCount", SqlDbType.Int);
						cmd.Parameters.Add("@AppliedUnitCount", SqlDbType.Int);
						foreach (var promo in oLI.AppliedPromotions)
						{
							cmd.Parameters["@PromotionID"].Value = promo.PromotionID;
							cmd.Parameters["@QualifyingUnitCount"].Value = promo.QualifyingUnitCount;
							cmd.Parameters["@AppliedUnitCount"].Value = promo.AppliedUnitCount;
							cmd.ExecuteNonQuery();
						}
					}
				}
				else
				{
					throw new NullReferenceException("Line item promotions require that the LineItems table be updated to use LineItemIDInt values.");
				}
			}
		}
        #endregion

        /// <summary>
        /// Saves the EDI string only when the line item exists and its string is non-empty. A null
        /// or empty EDIString leaves any stored value untouched instead of clearing it.
        /// quoteLastModified is passed to the stored procedure with the string.
        /// </summary>
        private void UpdateLineItemCustomerIntegrationData(clsLineItem LineItem, SqlConnection PPlusConn, DateTime quoteLastModified, SqlTransaction trans)
		{
			if (LineItem != null &&
				!string.IsNullOrEmpty(LineItem.EDIString) )
			{
				using (SqlCommand oCmd = new SqlCommand("dbo.SaveLineItemEDIString", PPlusConn, trans))
				{
					oCmd.CommandType = CommandType.StoredProcedure;
					oCmd.CommandTimeout = CommandTimeOut;
					oCmd.Parameters.AddWithValue("@LineItemID", LineItem.LineItemID);
					oCmd.Parameters.AddWithValue("@EDIString", LineItem.EDIString);
					oCmd.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
					oCmd.ExecuteNonQuery();
				}
			}
		}
        /// <summary>
        /// Runs within the caller's transaction, so if that transaction rolls back, the deletions
        /// are undone together with any re-inserts.
        /// </summary>
        private void DeleteLineItemPromotions(long? lineItemIDInt, SqlConnection pplusConn, SqlTransaction trans)
		{
			if (lineItemIDInt.HasValue)
			{
				using (SqlCommand oCmd = new SqlCommand("dbo.DeleteLineItemPromotions", pplusConn, trans))
				{
					oCmd.CommandTimeout = CommandTimeOut;
					oCmd.CommandType = System.Data.CommandType.StoredProcedure;
					//get parameters
					oCmd.Parameters.AddWithValue("@LineItemIDInt", lineItemIDInt);
					oCmd.ExecuteNonQuery();
				}
			}
		}
        #region CACHING
        /// <summary>
        /// Retreives a list of line item master hash codes for the given quote.
        /// </summary>
        /// <param name="QuoteID">The quote ID</param>
        /// <returns></returns>
        public override LineItemMasterHashCodeList GetHashCodesForLineItemMasters(Guid QuoteID)
        {
            // The list is built inside the lambda, so a retried attempt returns only its own rows.
            // A quote with no line item masters yields an empty list, not null.
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                LineItemMasterHashCodeList hashCodes = new LineItemMasterHashCodeList();
                using (SqlCommand cmd = new SqlCommand("select LineItemMasterID, HashCode, HashCodeNoLineItemNumbers, HashCodeLineItemNumbers from lineitemmaster where quoteid = @QuoteID", conn))
                {
                    SqlParameter guidParam = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    guidParam.Value = QuoteID;
                    cmd.Parameters.Add(guidParam);
                    using (SqlDataReader dr = cmd.ExecuteReader())
                    {
                        while (dr.Read())
                        {
                            LineItemMasterHashCode hashCode = new LineItemMasterHashCode();
                            hashCode.LineItemMasterID = dr.GetGuid(0);
                            // The hash columns are read by ordinal, matching the SELECT order.
                            // NULL columns leave the matching property unset rather than assigning
                            // an empty string.
                            if (!dr.IsDBNull(1))
                            {
                                hashCode.HashCode = dr.GetString(1);
                            }
                            if (!dr.IsDBNull(2))
                            {
                                hashCode.HashCodeNoLineItemNumbers = dr.GetString(2);
                            }
                            if (!dr.IsDBNull(3))
                            {
                                hashCode.HashCodeLineNumbers = dr.GetString(3);
                            }
                            hashCodes.Add(hashCode);
                        }
                    }
                }
                return hashCodes;
            });
        }

		/// <summary>
		/// Reports which of the client's hashes the server already holds. Only hashes that are
		/// found produce an entry, each echoing the caller's ID with ServerHasData set to true.
		/// Hashes not found are simply absent from the result, so an empty list means nothing
		/// matched.
		/// </summary>
		public override LineItemMasterHashCodeReturnDataList CheckLineItemMasterUnitHashCodes(LineItemMasterHashCodeData data)
		{
			//either UnitData.Unit or LineItems in non-complete and non-complete-prime quotes
			LineItemMasterHashCodeReturnDataList returnData = new LineItemMasterHashCodeReturnDataList();

            //Unit Config
            if (data.UnitConfigurationHash.HashCode != null &&
                data.UnitConfigurationHash.HashCode.Length > 0)
            {
                //check if we have unit config hash code
                if (UnitHashExists(data.UnitConfigurationHash.HashCode, data.UnitConfigurationHash.CheckDigit, true))
                {
                    LineItemMasterHashCodeReturnData returnObject =
                        new LineItemMasterHashCodeReturnData();
                    returnObject.ID = data.UnitConfigurationHash.ID;
                    returnObject.ServerHasData = true;
                    returnData.Add(returnObject);
                }
            }
            // Main Drawing
            if (data.UnitDrawingHash.HashCode != null &&
                data.UnitDrawingHash.HashCode.Length > 0)
            {
                // The main drawing, like the unit configuration, is checked only when its hash is
                // non-null and non-empty.
                if (UnitDrawingHashExists(data.UnitDrawingHash.HashCode, data.UnitDrawingHash.CheckDigit))
                {
                    LineItemMasterHashCodeReturnData returnObject =
                        new LineItemMasterHashCodeReturnData();
                    returnObject.ID = data.UnitDrawingHash.ID;
                    returnObject.ServerHasData = true;
                    returnData.Add(returnObject);
                }
            }
            // Additional Drawings
            foreach (var drawing in data.AdditionalDrawings)
            {
                // Top-level additional drawings are passed to UnitDrawingHashExists as they are,
                // with no null-or-empty test before the call.
                if (UnitDrawingHashExists(drawing.HashCode, drawing.CheckDigit))
                {
                    LineItemMasterHashCodeReturnData returnObject =
                        new LineItemMasterHashCodeReturnData();
                    returnObject.ID = drawing.ID;
                    returnObject.ServerHasData = true;
                    returnData.Add(returnObject);
                }
            }
            // Each line item contributes its main drawing and additional drawings, each tested for
            // a non-empty hash. The result therefore mixes IDs from the quote level and every
            // line, in the order they were checked.
            foreach (var lineItem in data.LineItems)
            {
                // Main Drawing in each Line Item
                if (lineItem.UnitDrawingHash.HashCode != null &&
                    lineItem.UnitDrawingHash.HashCode.Length > 0)
                {
                    if (UnitDrawingHashExists(lineItem.UnitDrawingHash.HashCode, lineItem.UnitDrawingHash.CheckDigit))
                    {
                        LineItemMasterHashCodeReturnData returnObject = new LineItemMasterHashCodeReturnData();
                        returnObject.ID = lineItem.UnitDrawingHash.ID;
                        returnObject.ServerHasData = true;
                        returnData.Add(returnObject);
                    }
                }
                // Additional Drawings in each Line Item
                foreach (var drawing in lineItem.AdditionalDrawings)
                {
                    if (drawing.HashCode != null &&
                        drawing.HashCode.Length > 0)
                    {
                        if (UnitDrawingHashExists(drawing.HashCode, drawing.CheckDigit))
                        {
                            LineItemMasterHashCodeReturnData returnObject = new LineItemMasterHashCodeReturnData();
                            returnObject.ID = drawing.ID;
                            returnObject.ServerHasData = true;
                            returnData.Add(returnObject);
                        }
                    }
                }
            }
            // Only found hashes are listed. For example, if the unit configuration and two of five
            // drawings exist, the list has three entries.
            return returnData;
        }

        #endregion

        #region SMART

        /// <summary>
        /// Saves the information of a line item master into the remote schema
        /// </summary>
        /// <param name="QuoteID">The Quote GUID</param>
        /// <param name="oIM">The Line Item to save</param>
        /// <returns></returns>
        public override bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM)
        {
            // Defaults to Guid.Empty for the history ID and saves only the changed lines.
            return AddSmartLineItemMaster(QuoteID, oIM, Guid.Empty, false);
        }
        /// <summary>
        /// Saves the information of a line item master into the remote schema
        /// </summary>
        /// <param name="QuoteID">The Quote GUID</param>
        /// <param name="oIM">The Line Item to save</param>
		/// <param name="quoteHistoryID">The quote history ID of the change.</param>
        /// <returns></returns>
		public override bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID)
        {
            return AddSmartLineItemMaster(QuoteID, oIM, quoteHistoryID, false);
        }
		/// <summary>
		/// Saves the information of a line item master into the remote schema. Added in the flag to save all lines
		/// </summary>
		/// <param name="QuoteID">The Quote GUID.</param>
		/// <param name="oIM">The Line Item to save.</param>
		/// <param name="quoteHistoryID">The quote history ID of the change.</param>
		/// <param name="ForceSaveAllLines">Whether to force saving all line items or just the ones that have changed</param>
		/// <returns>Is the save successful or not</returns>
		public bool AddSmartLineItemMaster(
			Guid QuoteID, 
			clsLineItemMaster oIM, 
			Guid quoteHistoryID, 
			bool ForceSaveAllLines)
		{
			// Passes null for quoteLastModified, overrideHistoryAction and
			// quoteHashCodeTypeVersion, so the full overload's defaults apply.
			return AddSmartLineItemMaster(QuoteID, oIM, quoteHistoryID, ForceSaveAllLines, null, null, null);
		}

		/// <summary>
		/// Saves the information of a line item master into the remote schema. Added in the flag to save all lines
		/// </summary>
		/// <param name="QuoteID">The quote</param>
		/// <param name="oIM">The line master object</param>
		/// <param name="ForceSaveAllLines">Whether to force saving all line items or just the ones that have changed</param>
		/// <param name="overrideHistoryAction">The history action to use for the history entry. Leave null to automatically decide upon one.</param>
		/// <returns>Whether the bulk of the save was successful or not.</returns>
		public override bool AddSmartLineItemMaster(
			Guid QuoteID, 
			clsLineItemMaster oIM, 
			Guid quoteHistoryID, 
			bool ForceSaveAllLines, 
			DateTime? quoteLastModified, 
			HistoryAction? overrideHistoryAction, 
			QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion)
        {
            // Every overload ends here. SaveLineItemMaster runs with a connection and transaction
            // supplied by the retry helper, so a failed attempt can be retried with a new
            // connection and transaction. The method's result is passed back as the overall
            // success flag.
            return m_oRetry.ExecuteWithRetry((conn, trans) =>
            {
                return SaveLineItemMaster(QuoteID, oIM, quoteHistoryID, ForceSaveAllLines, quoteLastModified, overrideHistoryAction, conn, null, quoteHashCodeTypeVersion, trans);
            });
        }
    }
	#endregion
}
