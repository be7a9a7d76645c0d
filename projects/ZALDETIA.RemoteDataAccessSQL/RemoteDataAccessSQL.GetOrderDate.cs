/*
 * Reads quote dates, security XML and line-item data from SQL Server. Public overrides open their
 * own connection, either from sDataBaseLocation or from GetSqlConnection, and pass it to private
 * helpers that run parameterized commands on it without closing it. LoadLineItem first runs a
 * stored procedure that returns a flag set of line-item side tables. It then loads the main row
 * for the requested schema version and queries only the side tables whose flag is set, putting
 * defaults in place for some of the others. Child lines go to LoadChildLineItems with the same
 * connection, flags and options. The security lookups replace a missing, NULL or blank value with
 * an empty root element, and the price, cost and discount readers turn each row into one list
 * entry.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using TormeVex.Security;
using ZALDETIA.IDataAccess;
using ZALDETIA.StockUnitDataAccess;
using System.Security.Cryptography;
using System.Data.SqlTypes;

namespace ZALDETIA.RemoteDataAccessSQL
{
	/// <summary>
	/// Summary description for RemoteDataAccessSQL.
	/// This is the server component for the IRemoteDataAccess interface. 
	/// It will load and save objects to the SQL database.
	/// It will also handle all functions from IRemoteDataAccess.
	/// </summary>
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
	    /// <summary>
	    /// Returns DateTime.MinValue both when no Quotes row matches QuoteID and when OrderDate is
	    /// NULL, so callers can only detect "no date" by comparing with MinValue.
	    /// </summary>
	    public override DateTime GetOrderDate(Guid QuoteID)
		{

			DateTime dtOrder= DateTime.MinValue;

			using (SqlConnection pplusConn= new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
			 
				pplusConn.Open();

				using (SqlCommand cmdSelect = new SqlCommand("Select OrderDate from Quotes where QuoteID = @QuoteID", pplusConn))
				{
					cmdSelect.CommandTimeout = CommandTimeOut;
					cmdSelect.CommandType = CommandType.Text;
					// The Guid is bound as a UniqueIdentifier parameter rather than spliced into
					// the SQL text.
					cmdSelect.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier).Value = QuoteID;

					using (SqlDataReader sdr = cmdSelect.ExecuteReader())
					{
						// IsDBNull is checked before GetDateTime because GetDateTime throws on a
						// NULL column.
						if (sdr.Read() && !sdr.IsDBNull(0))
						{
							dtOrder = sdr.GetDateTime(0);
						}
						sdr.Close();
						pplusConn.Close();

					}
				}
			}
			
			return dtOrder;
		}


		///<summary>
		/// This returns a given user's security XML.
		/// It is used on login and when a quote is opened in order to check permissions to numerous items.
		///</summary>
		private string GetUserSecurityXML(SqlConnection pplusConn, Guid userID)
		{
			// The result is never empty. It is the stored SecurityXML when that has content, and
			// otherwise "<ZALDETIASecurity />" for a missing user, a NULL column or a blank value.
			string security = "";

			using (SqlCommand cmdSecurity = new SqlCommand("Select SecurityXML from users where UserID = @UserID", pplusConn))
			{
				var param = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
				param.Value = userID;

				cmdSecurity.Parameters.Add(param);
				cmdSecurity.CommandTimeout = CommandTimeOut;
				cmdSecurity.CommandType = CommandType.Text;

				using (SqlDataReader sdr = cmdSecurity.ExecuteReader())
				{
					if (sdr.Read())
					{
						if (sdr.IsDBNull(0))
						{
							security = "<ZALDETIASecurity />";
						}
						else
						{
							security = sdr.GetString(0);

							// A value that is only whitespace, such as "  ", counts as blank, but
							// content that is present is returned untrimmed.
							if (security.Trim() == "")
								security = "<ZALDETIASecurity />";
						}
					}
					else
						security = "<ZALDETIASecurity />";

					sdr.Close();
				}
			}

			return security;
		}
		
		///<summary>
		/// This returns a user's group's security XML.
		///</summary>
		private string GetGroupSecurityXML(SqlConnection pplusConn, Guid userID)
		{
			// Uses the same fallback rules as the user lookup, but reads the group's XML through
			// the user's groupID.
			string security = "";

			// The inner join yields no row for a user whose groupID matches no Groups row, so that
			// user gets the empty root element.
			using (SqlCommand cmdSecurity = new SqlCommand("Select Groups.groupSecurityXML from Users inner join Groups on users.groupID = Groups.GroupID where users.userid = @UserID", pplusConn))
			{
				var param = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
				param.Value = userID;

				cmdSecurity.Parameters.Add(param);
				cmdSecurity.CommandTimeout = CommandTimeOut;
				cmdSecurity.CommandType = CommandType.Text;

				using (SqlDataReader sdr = cmdSecurity.ExecuteReader())
				{
					if (sdr.Read())
					{
						if (sdr.IsDBNull(0))
						{
							security = "<ZALDETIASecurity />";
						}
						else
						{

							security = sdr.GetString(0);
							if (security.Trim() == "")
								security = "<ZALDETIASecurity />";
						}
					}
					else
						security = "<ZALDETIASecurity />";

					sdr.Close();
				}
			}
			

			return security;
		}
		/// <summary>
		/// A Guid.Empty id skips its query and contributes string.Empty. Otherwise the private
		/// overload supplies at least the empty root element. For example, an empty ParentClientID
		/// with a set ClientID gives XMLMerger ("", clientXML), with the parent always passed
		/// first.
		/// </summary>
		public override string GetClientSecurityXML(Guid ParentClientID, Guid ClientID)
		{
			string securityXML = string.Empty;

			// Both client lookups share this one connection, which is disposed after the merge.
			using (SqlConnection pplusConn = GetSqlConnection())
			{
				string parentClientXML = ParentClientID == Guid.Empty ? string.Empty : GetClientSecurityXML(ParentClientID, pplusConn);
				string clientXML = ClientID == Guid.Empty ? string.Empty : GetClientSecurityXML(ClientID, pplusConn);
				var merger = new CommonLibrary.XMLMerger(parentClientXML, clientXML);
				securityXML = merger.MergeXML();
			}

			return securityXML;
		}

		/// <summary>
		/// This overload differs from the public one only in parameter order and applies the same
		/// NULL, blank and missing-row fallback.
		/// </summary>
		private string GetClientSecurityXML(Guid ClientID, SqlConnection pplusConn)
		{
			string security = "";

			using (SqlCommand cmdSecurity = new SqlCommand("Select clientSecurityXML from clients where clientid = @ClientID", pplusConn))
			{
				var param = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
				param.Value = ClientID;

				cmdSecurity.Parameters.Add(param);
				cmdSecurity.CommandTimeout = CommandTimeOut;
				cmdSecurity.CommandType = CommandType.Text;

				using (SqlDataReader sdr = cmdSecurity.ExecuteReader())
				{
					if (sdr.Read())
					{
						if (sdr.IsDBNull(0))
						{
							security = "<ZALDETIASecurity />";
						}
						else
						{

							security = sdr.GetString(0);
							if (security.Trim() == "")
								security = "<ZALDETIASecurity />";
						}
					}
					else
						security = "<ZALDETIASecurity />";

					sdr.Close();
				}
			}

			return security;
		}


		/// <summary>
		/// This function gets a given line item from the DB, along with its child line items.
		/// </summary>
		/// <param name="oLI"></param>
		public override void LoadLineItem(clsLineItem oLI, QuoteRowSchemaVersions quoteRowSchemaVersion)
		{
			// The table flags are queried once here, and the same value is handed down to every
			// child line.
			using (var pplusConn = GetSqlConnection())
			{
				// Unit drawings are skipped only when Context is PluginWeb; every other context
				// loads them.
				var options = new LineLoadingOptions()
				{
					SkipLoadingUnitDrawings = this.Context == RemoteDataAccessSQLContext.PluginWeb
				};

				this.LoadLineItem(
					oLI,
					quoteRowSchemaVersion,
					pplusConn,
					GetLineItemTablesInUse(pplusConn),
					options
				);
			}
		}

		private LineItemTables GetLineItemTablesInUse(SqlConnection pplusConn)
		{
			// The procedure returns nothing but an int output parameter, which is cast to
			// LineItemTables. Each set flag lets LoadLineItem query that table, and each cleared
			// flag skips it.
			using(var cmd = new SqlCommand("dbo.GetLineItemTablesInUse", pplusConn))
			{
				cmd.CommandTimeout = CommandTimeOut;
				cmd.CommandType = CommandType.StoredProcedure;

				var skipTablesParam = new SqlParameter("@LineItemTablesInUse", SqlDbType.Int);
				skipTablesParam.Direction = ParameterDirection.Output;
				cmd.Parameters.Add(skipTablesParam);

				cmd.ExecuteNonQuery();

				return (LineItemTables)Convert.ToInt32(skipTablesParam.Value);
			}
		}

		/// <summary>
		/// An unknown schema version throws before any related data is loaded. When a flag is
		/// cleared, POLineItem, the six dates, the attachment arrays, InstallationCharges,
		/// Retentions and HeldItems get fresh defaults. Additional drawings, EDIString and taxes
		/// are left as oLI already held them.
		/// </summary>
		private void LoadLineItem(
			clsLineItem oLI,
			QuoteRowSchemaVersions quoteRowSchemaVersion,
			SqlConnection pplusConn,
			LineItemTables LineItemTablesInUse,
			LineLoadingOptions loadingOptions
		)
		{
			switch (quoteRowSchemaVersion)
			{
				case QuoteRowSchemaVersions.Version1:
					LoadLineItemSchemaVersionOne(oLI, pplusConn, LineItemTablesInUse, loadingOptions);
					break;
				case QuoteRowSchemaVersions.Version2:
					LoadLineItemSchemaVersionTwo(oLI, pplusConn, LineItemTablesInUse, loadingOptions);
					break;
				default:
					// The exception message includes the version name to show which schema had no
					// loader.
					throw new Exception("Unhandled quote schema version: " + quoteRowSchemaVersion.ToString());
			}

			if((LineItemTablesInUse & LineItemTables.POLineItems) == LineItemTables.None)
			{
				// POLineItem is assigned on both branches, so it is never left unset by this
				// method.
				oLI.POLineItem = new clsPOLineItem();
			}
			else
			{
				oLI.POLineItem = LoadPOLineItem(oLI.LineItemID, pplusConn);
			}

			oLI.LineItems = LoadChildLineItems(oLI.LineItemID, quoteRowSchemaVersion, pplusConn, LineItemTablesInUse, loadingOptions);

			//This has been un-optimized to load only if needed.  I don't yet understand why
			//the QPlus client needs this data if the line has no LineItemDates rows, but
			//for this round of optimization I'm not going to change it and risk breaking something
			//that someone depends on even if we can't explain why.
			if ((LineItemTablesInUse & LineItemTables.LineItemDates) == LineItemTables.None)
			{
				// MinValue is the same "no date" value that GetOrderDate returns.
				oLI.StartOrderDate = DateTime.MinValue;
				oLI.StartQuoteDate = DateTime.MinValue;
				oLI.StartShipDate = DateTime.MinValue;
				oLI.StopOrderDate = DateTime.MinValue;
				oLI.StopQuoteDate = DateTime.MinValue;
				oLI.StopShipDate = DateTime.MinValue;
			}
			else
			{
				LoadLineItemProductGroupDates(oLI, pplusConn);
			}
			// There is no else branch, so additional drawings keep whatever oLI already held.
			if ((LineItemTablesInUse & LineItemTables.LineItemAdditionalDrawings) != LineItemTables.None)
			{
				LoadLineItemAdditionalDrawings(oLI, pplusConn);
			}
			if ((LineItemTablesInUse & LineItemTables.LineitemEDIString) != LineItemTables.None)
			{
				// When the flag is cleared, EDIString is left unchanged rather than reset.
				oLI.EDIString = LoadEDIString(oLI.LineItemID, pplusConn);
			}
			if ((LineItemTablesInUse & LineItemTables.LineItemsSpecialOrderAttachment) == LineItemTables.None)
			{
				// The arrays are empty rather than null, and both stay at length zero so they
				// remain parallel.
				oLI.SpecialOrderAttachmentFileNameMulti = new string[0];
				oLI.SpecialOrderAttachmentDataMulti = new byte[0][];
			}
			else
			{
				LoadLineItemSpecialOrderAttachment(oLI, pplusConn);
			}
			// Taxes have no reset branch and stay as they were when the flag is cleared.
			if ((LineItemTablesInUse & LineItemTables.LineItemsTaxes) != LineItemTables.None)
			{
				LoadLineItemsTaxes(oLI, pplusConn);
			}

			// TouchTimes is emptied whether or not the table is in use, so nothing from before
			// this load remains in it.
			oLI.TouchTimes.Clear();
			if ((LineItemTablesInUse & LineItemTables.LineItemTouchTimes) != LineItemTables.None)
			{
				LoadLineItemTouchTimes(oLI, pplusConn);
			}

			// Warranties are cleared in the same way, before the optional load.
			oLI.Warranties.Clear();
			if ((LineItemTablesInUse & LineItemTables.LineItemWarranties) != LineItemTables.None)
			{
				LoadLineItemWarranties(oLI, pplusConn);
			}
			if ((LineItemTablesInUse & LineItemTables.LineItemInstallationCharges) == LineItemTables.None)
			{
				oLI.InstallationCharges = new ChargeList();
			}
			else
			{
				LoadLineLevelInstallationCharges(oLI, pplusConn);
			}

			// A new list replaces Retentions on every load, whether or not any rows are read.
			oLI.Retentions = new LineItemRetentionList();
			if ((LineItemTablesInUse & LineItemTables.LineItemRetentions) != LineItemTables.None)
			{
				LoadLineItemRetentions(oLI, pplusConn);
			}

			oLI.HeldItems = new LineItemHeldItemList();
			if ((LineItemTablesInUse & LineItemTables.LineItemHeldItems) != LineItemTables.None)
			{
				LoadLineItemHeldItems(oLI, pplusConn);
			}

			// A ClientSKUID of 0 means no client SKU, so that lookup is skipped. Otherwise the
			// description is fetched on the same connection, with -1 passed as the first argument.
			if (oLI.ClientSKUID != 0)
				oLI.ClientSKU = m_oSKUDataAccess.GetStockUnitDescription(-1, oLI.ClientSKUID, pplusConn);
		}

		///<summary>
		/// This function returns the Message table.
		///</summary>
		/// <returns>The Message DataSet</returns>
		public override DataSet GetAllMessages(bool LimitByUser)
		{
			// The whole load runs under m_oLockObject, so concurrent calls on this instance wait
			// for each other.
			lock (m_oLockObject)
			{
				DataSet dataSet;
				// Builds connection.
				using (var pplusConn = new SqlConnection())
				{
					pplusConn.ConnectionString = sDataBaseLocation;

					pplusConn.Open();
					// Builds SqlCommand.
					using (var cmd = new SqlCommand("GetAllMessagesFromMessageQueue", pplusConn))
					{
						// A fixed 1800-second timeout is used here instead of CommandTimeOut.
						cmd.CommandTimeout = 1800;
						cmd.CommandType = CommandType.StoredProcedure;
						CreateParams(cmd, "@LimitByUser", SqlDbType.Bit, LimitByUser);
						// UserID is always sent from the gUserID field, whatever the value of
						// LimitByUser.
						CreateParams(cmd, "@UserID", SqlDbType.UniqueIdentifier, gUserID);

						// Fills the dataset.
						var sda = new SqlDataAdapter(cmd);
						dataSet = new DataSet();
						// The table is named "MessageQueue" inside the returned DataSet, so
						// callers look it up by that name.
						sda.Fill(dataSet, "MessageQueue");

						pplusConn.Close();
					}
				}
				return dataSet;
			}
		}



		/// <summary>
		/// Columns are read by position, so the procedure must return them in this order: name,
		/// value, visible, custom, override, original value, override type, sequence, grouper and
		/// promotion ID.
		/// </summary>
		private clsNameValueVisibleList LoadLineItemDiscounts(Guid LineItemID, SqlConnection pplusConn)
		{
			var dlist = new clsNameValueVisibleList();

			using (var cmdLoad = new SqlCommand("LoadLineItemDiscounts", pplusConn))
			{
				cmdLoad.CommandType = CommandType.StoredProcedure;
				cmdLoad.CommandTimeout = CommandTimeOut;

				var param = new SqlParameter("@LineItemID", SqlDbType.UniqueIdentifier);
				param.Value = LineItemID;
			 
				cmdLoad.Parameters.Add(param);

				using (SqlDataReader sdrLoad = cmdLoad.ExecuteReader())
				{
					while (sdrLoad.Read())
					{
						var oNV = new clsNameValueVisible();

						int i = 0;
						oNV.Name = sdrLoad[i++].ToString();
						// The (decimal) cast requires a non-NULL decimal column and throws an
						// InvalidCastException otherwise.
						oNV.Value = Convert.ToString((decimal)sdrLoad[i++]);
						oNV.Visible = Convert.ToBoolean(sdrLoad[i++]);

						//New color price adder stuff.
						object obj = sdrLoad[i++];
						// A NULL Custom or Override becomes false, and a NULL OriginalValue
						// becomes "0".
						oNV.Custom = obj != DBNull.Value && Convert.ToBoolean(obj);
						obj = sdrLoad[i++];
						oNV.Override = obj != DBNull.Value && Convert.ToBoolean(obj);
						obj = sdrLoad[i++];
						oNV.OriginalValue = (obj == DBNull.Value ? "0" : Convert.ToString(obj));

						// The remaining columns are assigned only when they are not NULL, leaving
						// the object's own defaults in place.
						obj = sdrLoad[i++];
						if (obj != DBNull.Value)
						{
							oNV.ModOverrideType = (PriceModOverrideType)Convert.ToInt32(obj);
						}

						obj = sdrLoad[i++];
						if (obj != DBNull.Value)
						{
							// Unboxing with (int) requires an exact SQL int, so a bigint or
							// smallint column would throw here.
							oNV.SequenceID = (int)obj;
						}

						obj = sdrLoad[i++];
						if (obj != DBNull.Value)
						{
							oNV.Grouper = obj.ToString();
						}

						obj = sdrLoad[i++];
						if (obj != DBNull.Value)
						{
							oNV.PromotionID = Convert.ToInt32(obj);
						}

						dlist.Add(oNV);

					}
				}
			}

			return dlist;
		}

		/// <summary>
		/// Rows are appended to TwoStepCompanyDiscounts without clearing it first, so loading twice
		/// into the same object gives duplicates.
		/// </summary>
		private void LoadLineItemTwoStepCompanyDiscounts(clsLineItem lineItem, SqlConnection connection)
		{
			using (var command = new SqlCommand("dbo.GetLineItemTwoStepCompanyDiscounts", connection))
			{
				command.CommandType = CommandType.StoredProcedure;
				command.CommandTimeout = CommandTimeOut;
				command.Parameters.AddWithValue("@LineItemID", lineItem.LineItemID);

				using(var reader = command.ExecuteReader())
				{
					while(reader.Read())
					{
						// The (string) cast throws on a NULL DiscountName, whereas
						// Convert.ToString handles any DiscountValue type.
						var discount = new clsNameValueVisible((string)reader["DiscountName"], Convert.ToString(reader["DiscountValue"]));
						lineItem.TwoStepCompanyDiscounts.Add(discount);
					}
				}
			}
		}

		/// <summary>
		/// Deleting first makes this a full replace. An empty TwoStepCompanyDiscounts list leaves
		/// the line with no stored rows.
		/// </summary>
		private void SaveLineItemTwoStepCompanyDiscounts(clsLineItem lineItem, SqlConnection connection)
		{
			DeleteLineItemTwoStepCompanyDiscounts(lineItem.LineItemID, connection);

			using (var command = new SqlCommand("dbo.AddLineItemTwoStepCompanyDiscount", connection))
			{
				command.CommandType = CommandType.StoredProcedure;
				command.CommandTimeout = CommandTimeOut;
				foreach(var discount in lineItem.TwoStepCompanyDiscounts)
				{
					// One command is reused for every row, and clearing its parameters each time
					// means every ExecuteNonQuery sends exactly one discount.
					command.Parameters.Clear();
					command.Parameters.AddWithValue("@LineItemID", lineItem.LineItemID);
					command.Parameters.AddWithValue("@DiscountName", discount.Name);
					// ValueD is converted to decimal so the parameter is typed as decimal.
					command.Parameters.AddWithValue("@DiscountValue", Convert.ToDecimal(discount.ValueD));
					command.ExecuteNonQuery();
				}
			}
		}

		private void DeleteLineItemTwoStepCompanyDiscounts(Guid lineItemID, SqlConnection connection)
		{
			using (var command = new SqlCommand("dbo.DeleteLineItemTwoStepCompanyDiscounts", connection))
			{
				command.CommandType = CommandType.StoredProcedure;
				command.CommandTimeout = CommandTimeOut;
				command.Parameters.AddWithValue("@LineItemID", lineItemID);
				command.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Two queries run on one command: the codes come first, and their price mods are then
		/// attached by matching code name.
		/// </summary>
		private DiscountCodeList LoadLineItemDiscountCodes(Guid LineItemID, SqlConnection pplusConn)
		{
			var dcl = new DiscountCodeList();
			using (var cmdLoad = new SqlCommand("dbo.LoadLineItemDiscountCodes", pplusConn))
			{
				cmdLoad.CommandTimeout = CommandTimeOut;
				cmdLoad.CommandType = CommandType.StoredProcedure;

				cmdLoad.Parameters.AddWithValue("@LineItemID", LineItemID);

				using (var dr = cmdLoad.ExecuteReader())
				{
					while (dr.Read())
					{
						var dc = new DiscountCode();
						dc.Name = (string)dr["Name"];
						dc.ID = (Guid)dr["ID"];
						if (dr["AutoGenerated"] != DBNull.Value)
						{
							// Enum.Parse accepts either a member name or a numeric string, and
							// throws ArgumentException for a value that matches no member.
							dc.AutoGenerated = (DiscountCode.AutoGeneratedTypes)Enum.Parse(typeof(DiscountCode.AutoGeneratedTypes), dr["AutoGenerated"].ToString());
						}
						dcl.Add(dc);
					}
					dr.Close();
				}

				// The price-mod query runs only when at least one code was found, because any mod
				// would have no code to attach to.
				if (dcl.Count > 0)
				{
					// Only CommandText changes, so @LineItemID carries over. The first reader is
					// already closed, which lets a second reader open on this connection.
					cmdLoad.CommandText = "dbo.LoadLineItemDiscountCodeToPriceMod";
					using (var dr = cmdLoad.ExecuteReader())
					{
						while (dr.Read())
						{
							var code = dr["DiscountCode"].ToString();
							// Matching is a linear, case-sensitive Equals on Name, so a mod goes
							// to the first code with that exact name. For example, "SPRING"
							// matches "SPRING" but not "Spring". A mod whose code matches nothing
							// is dropped.
							foreach (DiscountCode dc in dcl)
							{
								if (dc.Name.Equals(code))
								{
									dc.AddPricingModifier(dr["PriceMod"].ToString());
									break;
								}
							}
						}
						dr.Close();
					}
				}
			}

			return dcl;
		}

		/// <summary>
		/// Unlike the positional readers, columns here are read by name, so the order of the
		/// procedure's columns does not matter.
		/// </summary>
		private clsNameValueVisibleList LoadLineItemCostMods(Guid LineItemID, SqlConnection pplusConn)
		{
			var dlist = new clsNameValueVisibleList();
			using (var cmdLoad = new SqlCommand("dbo.LoadLineItemCostMods", pplusConn))
			{
				cmdLoad.CommandTimeout = CommandTimeOut;
				cmdLoad.CommandType = CommandType.StoredProcedure;
				cmdLoad.Parameters.AddWithValue("@LineItemID", LineItemID);

				using (var dr = cmdLoad.ExecuteReader())
				{
					while (dr.Read())
					{
						var oNV = new clsNameValueVisible();
						// ModName must not be NULL for the string cast, and ModValue must be a
						// non-NULL decimal.
						oNV.Name = (string)dr["ModName"];
						oNV.Value = Convert.ToString((decimal)dr["ModValue"]);
						oNV.Visible = Convert.ToBoolean(dr["ModVisible"]);



						// Custom and Override fall back explicitly to false when NULL.
						if (dr["Custom"] != DBNull.Value)
						{
							oNV.Custom = Convert.ToBoolean(dr["Custom"]);
						}
						else
						{
							oNV.Custom = false;
						}

						if (dr["override"] != DBNull.Value)
						{
							oNV.Override = Convert.ToBoolean(dr["override"]);
						}
						else
						{
							oNV.Override = false;
						}
							

						// The optional columns are assigned only when they are not NULL.
						// ModQuantity becomes a float, and SequenceID must be an exact int.
						if (dr["ModItemNumber"] != DBNull.Value)
						{
							oNV.ModItemNumber = ((string)(dr["ModItemNumber"]));
						}

						if (dr["ModQuantity"] != DBNull.Value)
						{
							oNV.ModQuantity = Convert.ToSingle(dr["ModQuantity"]);
						}

						if (dr["ModOverrideType"] != DBNull.Value)
						{
							oNV.ModOverrideType = (PriceModOverrideType)Convert.ToInt32(dr["ModOverrideType"]);
						}

						if (dr["SequenceID"] != DBNull.Value)
						{
							oNV.SequenceID = (int)dr["SequenceID"];
						}

						dlist.Add(oNV);
					}
					dr.Close();
				}
			}


			return dlist;
		}

		private clsNameValueVisibleList LoadLineItemPriceMods(Guid LineItemID, SqlConnection pplusConn, long? LineItemIDInt)
		{
			SqlDataReader sdrLoad = null;
			// Loads the Name Value Pair
			var dlist = new clsNameValueVisibleList();

			using (var cmdLoad = new SqlCommand())
			{
				cmdLoad.Connection = pplusConn;
				cmdLoad.CommandType = CommandType.Text;
				cmdLoad.CommandText = "" +
					"SELECT ModName, ModValue, ModVisible, Custom, [OverRide], OriginalValue, ModItemNumber, ModQuantity, ModOverrideType, SequenceID, Grouper " +
					"FROM LineItemPriceMods WITH (NOLOCK) " +
					"WHERE ";
				if (LineItemIDInt.HasValue)
				{
					cmdLoad.CommandText += "LineItemIDInt = @Line ";
					cmdLoad.CommandText += "ORDER BY ModOrder";
					// AddWithValue infers the parameter type from the boxed long, while the Guid
					// branch sets UniqueIdentifier explicitly.
					cmdLoad.Parameters.AddWithValue("@Line", LineItemIDInt);
				}
				else
				{
					cmdLoad.CommandText += "LineItemID = @Line ";
					cmdLoad.CommandText += "ORDER BY ModOrder";
					cmdLoad.Parameters.Add("@Line", SqlDbType.UniqueIdentifier).Value = LineItemID;
				}
				cmdLoad.CommandTimeout = CommandTimeOut;

				using (sdrLoad = cmdLoad.ExecuteReader())
				{
					while (sdrLoad.Read())
					{
						var oNV = new clsNameValueVisible();

						// The indexes follow the SELECT list above, so adding or reordering
						// columns there must be mirrored here.
						int i = 0;
						oNV.Name = sdrLoad[i++].ToString();
						oNV.Value = Convert.ToString((decimal)sdrLoad[i++]);
						oNV.Visible = Convert.ToBoolean(sdrLoad[i++]);

						//New color price adder stuff.
						object obj = sdrLoad[i++];
						oNV.Custom = obj != DBNull.Value && Convert.ToBoolean(obj);
						obj = sdrLoad[i++];
						oNV.Override = obj != DBNull.Value && Convert.ToBoolean(obj);
						obj = sdrLoad[i++];
						// A NULL OriginalValue becomes "0", and a NULL Custom or Override becomes
						// false.
						oNV.OriginalValue = (obj == DBNull.Value ? "0" : Convert.ToString(obj));

						obj = sdrLoad[i++];
						if (obj != DBNull.Value)
						{
							oNV.ModItemNumber = obj.ToString();
						}

						obj = sdrLoad[i++];
						if (obj != DBNull.Value)
						{
							oNV.ModQuantity = Convert.ToSingle(obj);
						}

						obj = sdrLoad[i++];
						if (obj != DBNull.Value)
						{
							oNV.ModOverrideType = (PriceModOverrideType)Convert.ToInt32(obj);
						}

						obj = sdrLoad[i++];
						if (obj != DBNull.Value)
						{
							oNV.SequenceID = (int)obj;
						}

						obj = sdrLoad[i++];
						if (obj != DBNull.Value)
						{
							oNV.Grouper = obj.ToString();
						}

						dlist.Add(oNV);

					}
				}
			}

			return dlist;
		}

		/// <summary>
		/// Runs the same query shape and column mapping as LoadLineItemPriceMods, but against
		/// LineItemCustomerPriceMods. The reader is disposed in a finally block instead of by a
		/// using.
		/// </summary>
		private clsNameValueVisibleList LoadLineItemCustomerPriceMods(Guid LineItemID, SqlConnection pplusConn, long? LineItemIDInt)
		{
			SqlDataReader sdrLoad = null;
			// Loads the Name Value Pair
			var cmdLoad = new SqlCommand();
			cmdLoad.Connection = pplusConn;
			cmdLoad.CommandType = CommandType.Text;
			cmdLoad.CommandText = "" +
				"SELECT ModName, ModValue, ModVisible, Custom, [OverRide], OriginalValue, ModItemNumber, ModQuantity, ModOverrideType, SequenceID, Grouper " +
				"FROM LineItemCustomerPriceMods WITH (NOLOCK) " +
				"WHERE ";
			cmdLoad.CommandTimeout = CommandTimeOut;
			// Picks the integer or Guid filter column exactly as the price-mod loader does, with
			// ORDER BY ModOrder on both branches.
			if (LineItemIDInt.HasValue)
			{
				cmdLoad.CommandText += "LineItemIDInt = @Line ";
				cmdLoad.CommandText += "ORDER BY ModOrder";
				cmdLoad.Parameters.AddWithValue("@Line", LineItemIDInt);
			}
			else
			{
				cmdLoad.CommandText += "LineItemID = @Line ";
				cmdLoad.CommandText += "ORDER BY ModOrder";
				cmdLoad.Parameters.Add("@Line", SqlDbType.UniqueIdentifier).Value = LineItemID;
			}
			var dlist = new clsNameValueVisibleList();
			try
			{
				sdrLoad = cmdLoad.ExecuteReader();
				while (sdrLoad.Read())
				{
					var oNV = new clsNameValueVisible();

					int i = 0;
					oNV.Name = sdrLoad[i++].ToString();
					oNV.Value = Convert.ToString((decimal)sdrLoad[i++]);
					oNV.Visible = Convert.ToBoolean(sdrLoad[i++]);

					//New color price adder stuff.
					object obj = sdrLoad[i++];
					oNV.Custom = obj != DBNull.Value && Convert.ToBoolean(obj);
					obj = sdrLoad[i++];
					oNV.Override = obj != DBNull.Value && Convert.ToBoolean(obj);
					obj = sdrLoad[i++];
					oNV.OriginalValue = (obj == DBNull.Value ? "0" : Convert.ToString(obj));

					obj = sdrLoad[i++];
					if (obj != DBNull.Value)
					{
						oNV.ModItemNumber = obj.ToString();
					}

					obj = sdrLoad[i++];
					if (obj != DBNull.Value)
					{
						oNV.ModQuantity = Convert.ToSingle(obj);
					}

					obj = sdrLoad[i++];
					if (obj != DBNull.Value)
					{
						oNV.ModOverrideType = (PriceModOverrideType)Convert.ToInt32(obj);
					}

					obj = sdrLoad[i++];
					if (obj != DBNull.Value)
					{
						oNV.SequenceID = (int)obj;
					}

					obj = sdrLoad[i++];
					if (obj != DBNull.Value)
					{
						oNV.Grouper = obj.ToString();
					}

					dlist.Add(oNV);
				}
			}
			finally
			{
				// The null check covers the case where ExecuteReader threw before sdrLoad was
				// assigned.
				if (sdrLoad != null)
				{
					sdrLoad.Dispose();
				}
			}
			return dlist;
		}

		private void LoadLineItemPromotions(clsLineItem oLI, SqlConnection pplusConn, long? lineItemIDInt)
		{
			// Promotions can only be looked up by the integer id, so a null value throws before
			// any query is run.
			if (lineItemIDInt.HasValue == false)
			{
				throw new NullReferenceException("Line item promotions require that the LineItems table be updated to use LineItemIDInt values.");
			}

			using (var cmdLoad = new SqlCommand("dbo.LoadLineItemPromotions", pplusConn))
			{
				cmdLoad.CommandType = CommandType.StoredProcedure;
				cmdLoad.CommandTimeout = CommandTimeOut;
				cmdLoad.Parameters.AddWithValue("@LineItemIDInt", lineItemIDInt);

				using (var dr = cmdLoad.ExecuteReader())
				{
					while(dr.Read())
					{
						var promo = new AppliedPromotion();
						// PromotionID is required, while a NULL in either count leaves that
						// property at its default. Each row is appended to AppliedPromotions
						// without clearing it first.
						promo.PromotionID = Convert.ToInt32(dr["PromotionID"]);
						if(dr["QualifyingUnitCount"] != DBNull.Value)
						{
							promo.QualifyingUnitCount = Convert.ToInt32(dr["QualifyingUnitCount"]);
						}
						if(dr["AppliedUnitCount"] != DBNull.Value)
						{
							promo.AppliedUnitCount = Convert.ToInt32(dr["AppliedUnitCount"]);
						}
						oLI.AppliedPromotions.Add(promo);
					}
				}
			}
		}
	}
}
