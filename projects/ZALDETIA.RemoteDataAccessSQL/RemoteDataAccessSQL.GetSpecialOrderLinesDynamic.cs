/*
 * Builds SQL text for special-order line and quote searches, runs it on a new SqlConnection opened
 * from sDataBaseLocation, and maps each row into a SpecialOrderDisplay added to a
 * SpecialOrderDisplayList. The line queries first call GetSpecialOrderStatuses, which opens its
 * own connection, to find the ID of the status named "Error" so those lines can be left out.
 * SwitchToLatestDBSchemaVersion decides, in both the SQL and the row mapping, whether approval,
 * work status and comments come from LineItemsSpecialOrderUnit or from LineItems. The file also
 * reads the status table, a client's ship addresses and the default shipping method of one ship
 * address.
 */
using System;
using System.Text;
using System.Data.SqlClient;
using ZALDETIA.IDataAccess;
using TormeVex;

namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		#region Get methods

		/// <summary>
		/// Returns the special-order lines of quotes in Engineer status, sorted by quote number,
		/// master line number and line number. SearchCriteria is appended as raw SQL right after
		/// the WHERE filters, so it must begin with a connector such as " AND ". DateParameters,
		/// when not null, needs at least six entries: start and end creation date, start and end
		/// engineering date, and start and end first-sent-to-engineering date.
		/// </summary>
		public override SpecialOrderDisplayList GetSpecialOrderLinesDynamic(int SpecialUnitStatus, string QuoteNumber, string SearchCriteria, DateTime[] DateParameters)
		{
			string SQLCommand;
			SpecialOrderDisplayList list = new SpecialOrderDisplayList();

			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();

				// Looking this up by name means the status table needs a row called "Error"; the
				// ID is then excluded in both status branches below.
				int SpecialOrderErrorID = GetSpecialOrderStatuses().FindSpecialOrderID("Error");
				// Decides whether lineitems.Description can be selected. The same flag later
				// chooses between mapping DescriptionComp with a plain-text fallback and mapping
				// DescriptionComp alone.
				bool bDescColumn = HaveDescriptionColumn();

				// The fixed column list ends with a comma, so one of the schema-specific column
				// groups below must always follow it.
				SQLCommand = "select Lineitems.lineitemid, quotes.quotenumber, quotes.ClientID, lineitems.LineNumber, lineitemmaster.linenumber as masternumber, lineitemmaster.ItemID, lineitems.SpecialOrderStatusID, lineitemmaster.lineitemmasterid, quotes.quoteid, quotes.userid, quotes.SpecialOrderEngineerOnOrder, Quotes.EngineeringDate, Quotes.SpecialOrderAssignedToUserID, Quotes.SpecialOrderOwnerUserID, Quotes.Token, Quotes.OrderDate, Quotes.FirstSentToEngineeringDate, ";
				// The newer schema keeps approval, work status and the compressed changes document
				// in LineItemsSpecialOrderUnit. The older one keeps approval and an uncompressed
				// changes document on LineItems and has no work status column.
				if (SwitchToLatestDBSchemaVersion)
				{
					SQLCommand += " LineItemsSpecialOrderUnit.SpecialOrderApproval, LineItemsSpecialOrderUnit.SpecialOrderWorkStatus, LineItemsSpecialOrderUnit.SpecialOrderChangesDocumentComp, ";
				}
				else
				{
					SQLCommand += " Lineitems.SpecialOrderApproval, Lineitems.SpecialOrderChangesDocument, ";
				}

				// The description group carries no trailing comma and closes the select list, so
				// any further columns have to go before it.
				if (bDescColumn)
				{
					SQLCommand += "lineitems.Description, lineitems.DescriptionComp ";
				}
				else
				{
					SQLCommand += "lineitems.DescriptionComp ";
				}

                SQLCommand += " from lineitems with (NOLOCK) inner join lineitemmaster on lineitemmaster.lineitemmasterid = lineitems.lineitemmasterid inner join quotes on quotes.quoteid = lineitemmaster.quoteid ";

                // The inner join keeps only lines that have a LineItemsSpecialOrderUnit row, and
                // it supplies the columns chosen at the top of the select.
                if (SwitchToLatestDBSchemaVersion)
				{
					SQLCommand += " INNER JOIN LineItemsSpecialOrderUnit ON LineItemsSpecialOrderUnit.LineItemID = lineitems.lineitemid ";
				}

				// A status of -1 means any status except Error. Any other value must match
				// exactly, so with 5 the filter becomes "SpecialOrderStatusID = 5 and
				// SpecialOrderStatusID <> errorID".
				if (SpecialUnitStatus == -1)
				{
					SQLCommand += " where status = " + Convert.ToInt32(Quotation.QuoteStatus.Engineer).ToString();
					// The older schema treats a line as special when either SpecialOrderUnit or
					// SpecialOrderUnitTiny is 1. The newer one checks only SpecialOrderUnitTiny.
					if (! SwitchToLatestDBSchemaVersion)
					{
						SQLCommand += " and (lineitems.SpecialOrderUnit = 1 or lineitems.SpecialOrderUnitTiny = 1) ";
					}
					else
					{
						SQLCommand += " and (lineitems.SpecialOrderUnitTiny = 1) ";
					}
					SQLCommand += " and lineitems.SpecialOrderStatusID <> " + SpecialOrderErrorID.ToString();
				}
				else
				{
					SQLCommand += " where status = " + Convert.ToInt32(Quotation.QuoteStatus.Engineer).ToString();
					if (! SwitchToLatestDBSchemaVersion)
					{
						SQLCommand += " and (lineitems.SpecialOrderUnit = 1 or lineitems.SpecialOrderUnitTiny = 1) ";
					}
					else
					{
						SQLCommand += " and (lineitems.SpecialOrderUnitTiny = 1) ";
					}
					SQLCommand += " and lineitems.SpecialOrderStatusID = " + SpecialUnitStatus.ToString() + " and lineitems.SpecialOrderStatusID <> " + SpecialOrderErrorID.ToString();
				}

				// Null and empty quote numbers add no filter. Otherwise the text passes through
				// both SQLHelper calls before it is placed inside the quoted LIKE pattern.
				if (QuoteNumber != null && QuoteNumber.Length > 0)
				{
					SQLCommand += " AND quotes.quotenumber like '" + SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeNoQuotes(QuoteNumber)) + "'";
				}

				// This has to come after the WHERE clause and before ORDER BY, because it extends
				// the filter.
				SQLCommand += SearchCriteria;

				SQLCommand += " order by quotes.quotenumber, lineitemmaster.linenumber, lineitems.linenumber";

				using (SqlCommand cmd = new SqlCommand(SQLCommand, pplusConn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = System.Data.CommandType.Text;
					// A DateTime.MinValue entry means that bound was not supplied, and no
					// parameter is added for it. Parameters are only bound by name, so
					// SearchCriteria must refer to @StartCreationDate and the others for them to
					// take effect.
					if (DateParameters != null)
					{
						if (DateParameters[0] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@StartCreationDate", DateParameters[0]));
						}
						if (DateParameters[1] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@EndCreationDate", DateParameters[1]));
						}
						if (DateParameters[2] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@StartEngineeringDate", DateParameters[2]));
						}
						if (DateParameters[3] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@EndEngineeringDate", DateParameters[3]));
						}

						if (DateParameters[4] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@StartFirstEngineeringDate", DateParameters[4]));
						}
						if (DateParameters[5] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@EndFirstEngineeringDate", DateParameters[5]));
						}
					}

				// Rows are read one at a time over the open connection, and each one becomes a new
				// SpecialOrderDisplay.
				using (SqlDataReader reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default))
					{
						while (reader.Read())
						{
							SpecialOrderDisplay item = new SpecialOrderDisplay();
							// These columns are cast with no DBNull check, so a null in any of
							// them throws InvalidCastException and stops the whole read. The
							// indexer finds "Clientid" even though the select names it ClientID,
							// because a case-insensitive match is tried when the exact name fails.
							item.ClientID = (Guid)reader["Clientid"];
							item.LineItemID = (Guid)reader["LineItemID"];
							item.LineItemMasterID = (Guid)reader["LineItemMasterID"];
							item.LineNumber = (int)reader["LineNumber"];
							item.MasterNumber = (int)reader["MasterNumber"];
							item.QuoteID = (Guid)reader["QuoteID"];
							item.QuoteNumber = (string)reader["QuoteNumber"];
							item.UserID = (Guid)reader["UserID"];

							// Nullable columns are assigned only when present, so the item keeps
							// its own defaults for missing dates, users and item IDs. Token and
							// OrderPending are set explicitly to empty and false instead.
							if (reader["ItemID"] != DBNull.Value)
							{
								item.ItemID = (int)reader["ItemID"];
							}
							if (reader["FirstSentToEngineeringDate"] != DBNull.Value)
							{
								item.FirstSentToEngineeringDate = Convert.ToDateTime(reader["FirstSentToEngineeringDate"]);
							}
							if (reader["EngineeringDate"] != DBNull.Value)
							{
								item.EngineeringDate = Convert.ToDateTime(reader["EngineeringDate"]);
							}
							if (reader["OrderDate"] != DBNull.Value)
							{
								item.OrderDate = Convert.ToDateTime(reader["OrderDate"]);
							}
							if (reader["SpecialOrderAssignedToUserID"] != DBNull.Value)
							{
								item.AssignedToUserID = (Guid)reader["SpecialOrderAssignedToUserID"];
							}
							if (reader["SpecialOrderOwnerUserID"] != DBNull.Value)
							{
								item.OwnerUserID = (Guid)reader["SpecialOrderOwnerUserID"];
							}
							if (reader["Token"] != DBNull.Value)
							{
								item.Token = reader["Token"].ToString();
							}
							else
							{
								item.Token = string.Empty;
							}
							if (reader["SpecialOrderEngineerOnOrder"] != DBNull.Value)
							{
								item.OrderPending = Convert.ToBoolean(reader["SpecialOrderEngineerOnOrder"]);
							}
							else
							{
								item.OrderPending = false;
							}

							if (reader["SpecialOrderStatusID"] != DBNull.Value)
							{
								item.SpecialOrderStatusID = (int)reader["SpecialOrderStatusID"];
							}
							// The && stops the indexer from being reached under the older schema,
							// where SpecialOrderWorkStatus is not in the select list and indexing
							// it would throw. Both that case and a null value map to NoWorkStatus.
							if (SwitchToLatestDBSchemaVersion && reader["SpecialOrderWorkStatus"] != DBNull.Value)
							{
								// The value goes through ToString and int.Parse, so any stored
								// numeric type converts before the enum cast.
								item.SpecialOrderWorkStatus = (Quotation.SpecialOrderWorkStatuses)int.Parse(reader["SpecialOrderWorkStatus"].ToString());
							}
							else
							{
								item.SpecialOrderWorkStatus = Quotation.SpecialOrderWorkStatuses.NoWorkStatus;
							}

							// The newer schema's approval value is converted through Int16 and
							// then widened. The older one converts straight to Int32.
							if (reader["SpecialOrderApproval"] != DBNull.Value)
							{
								if (! SwitchToLatestDBSchemaVersion)
								{
									item.Approval = Convert.ToInt32(reader["SpecialOrderApproval"]);
								}
								else
								{
									item.Approval = (int)Convert.ToInt16(reader["SpecialOrderApproval"]);
								}
							}

							// The compressed column wins whenever it is non-null. The plain
							// Description is used only as a fallback, and only when that column
							// exists and was selected.
							if (bDescColumn)
							{
								if (reader["DescriptionComp"] != DBNull.Value)
								{
									item.Description = Zip.UnZipData((byte[])reader["DescriptionComp"]);
								}
								else if (reader["Description"] != DBNull.Value)
								{
									item.Description = (string)reader["Description"];
								}
							}
							else
							{
								if (reader["DescriptionComp"] != DBNull.Value)
								{
									item.Description = Zip.UnZipData((byte[])reader["DescriptionComp"]);
								}
							}

							// Each schema stores the comments in its own column: compressed under
							// the newer schema, plain text under the older.
							if (SwitchToLatestDBSchemaVersion)
							{
								if (reader["SpecialOrderChangesDocumentComp"] != DBNull.Value)
								{
									item.UserComments = Zip.UnZipData((byte[])reader["SpecialOrderChangesDocumentComp"]);
								}
							}
							else
							{
								if (reader["SpecialOrderChangesDocument"] != DBNull.Value)
								{
									item.UserComments = reader["SpecialOrderChangesDocument"].ToString();
								}
							}

							list.Add(item);
						}
						// The using blocks would also dispose the reader and connection, so these
						// explicit closes only release them a little sooner.
						reader.Close();
						pplusConn.Close();
					}
				}
			}

			return list;
		}

		/// <summary>
		/// Like the four-argument overload, but it can also left-join Clients and add caller-chosen
		/// columns from it to the select list. When
		/// AppConfig.ShowAllLinesForSpecialOrderLIMsInCustomProcess is set, the filtered query is
		/// wrapped as a subquery on lineitemmasterid.
		/// </summary>
		public override SpecialOrderDisplayList GetSpecialOrderLinesDynamic(int SpecialUnitStatus, string QuoteNumber, string SearchCriteria, bool IncludeClientsTable, string ColumnsFromClientsTable, DateTime[] DateParameters)
		{
			// Without the Clients table, ColumnsFromClientsTable is ignored and the simpler
			// overload does all the work.
			if (! IncludeClientsTable)
			{
				return GetSpecialOrderLinesDynamic(SpecialUnitStatus, QuoteNumber, SearchCriteria, DateParameters);
			}

			string SQLCommand;
			SpecialOrderDisplayList list = new SpecialOrderDisplayList();

			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();

				int SpecialOrderErrorID = GetSpecialOrderStatuses().FindSpecialOrderID("Error");
				bool bDescColumn = HaveDescriptionColumn();

				// A trailing comma is added if missing, because the schema columns are appended
				// straight after. For example, "Clients.TerritoryID" becomes
				// "Clients.TerritoryID," before " LineItemsSpecialOrderUnit.SpecialOrderApproval"
				// follows. ColumnsFromClientsTable must not be null, or EndsWith throws.
				if (! ColumnsFromClientsTable.EndsWith(","))
				{
					ColumnsFromClientsTable += ",";
				}
				SQLCommand = "select Lineitems.lineitemid, quotes.quotenumber, quotes.ClientID, lineitems.LineNumber, lineitemmaster.linenumber as masternumber, lineitemmaster.ItemID, lineitems.SpecialOrderStatusID, lineitemmaster.lineitemmasterid, quotes.quoteid, quotes.userid, quotes.SpecialOrderEngineerOnOrder, Quotes.EngineeringDate, Quotes.SpecialOrderAssignedToUserID, Quotes.SpecialOrderOwnerUserID, Quotes.Token, Quotes.OrderDate, Quotes.FirstSentToEngineeringDate, " + ColumnsFromClientsTable;
				if (SwitchToLatestDBSchemaVersion)
				{
					SQLCommand += " LineItemsSpecialOrderUnit.SpecialOrderApproval, LineItemsSpecialOrderUnit.SpecialOrderWorkStatus, LineItemsSpecialOrderUnit.SpecialOrderChangesDocumentComp, ";
				}
				else
				{
					SQLCommand += " Lineitems.SpecialOrderApproval, Lineitems.SpecialOrderChangesDocument, ";
				}

				if (bDescColumn)
				{
					SQLCommand += "lineitems.Description, lineitems.DescriptionComp ";
				}
				else
				{
					SQLCommand += "lineitems.DescriptionComp ";
				}

				// With this setting, the outer query selects every line whose lineitemmasterid is
				// returned by the filtered inner query. All lines of a master that has at least
				// one matching line are listed, not only the matching ones.
				if(AppConfig.ShowAllLinesForSpecialOrderLIMsInCustomProcess)
				{
					SQLCommand += " from lineitems with (NOLOCK) inner join lineitemmaster on lineitemmaster.lineitemmasterid = lineitems.lineitemmasterid inner join quotes on quotes.quoteid = lineitemmaster.quoteid ";
					SQLCommand += " LEFT OUTER JOIN Clients WITH (NOLOCK) ON Clients.ClientID = Quotes.ClientID ";
					if (SwitchToLatestDBSchemaVersion)
					{
						SQLCommand += " left JOIN LineItemsSpecialOrderUnit WITH (NOLOCK) ON LineItemsSpecialOrderUnit.LineItemID = lineitems.lineitemid ";
					}

					// The subquery opened here stays open until the closing parenthesis appended
					// after SearchCriteria. Everything between, including the joins, WHERE
					// filters, quote number and SearchCriteria, belongs to the inner query.
					SQLCommand += "where lineitems.lineitemmasterid in (";
					SQLCommand += "select lineitems.lineitemmasterid "; // Pick up all lineitems the LIMID is wanted

					SQLCommand += " from lineitems with (NOLOCK) inner join lineitemmaster on lineitemmaster.lineitemmasterid = lineitems.lineitemmasterid inner join quotes on quotes.quoteid = lineitemmaster.quoteid ";

				}
				else
				{
					// Without the setting there is a single query, and the joins and filters below
					// apply to it directly.
					SQLCommand += " FROM LineItems WITH (NOLOCK) INNER JOIN LineItemMaster WITH (NOLOCK) on LineItemMaster.LineItemMasterID = LineItems.LineItemMasterID INNER JOIN Quotes WITH (NOLOCK) ON Quotes.QuoteID = LineItemMaster.QuoteID ";
				}
				
				// In the subquery form, this join and the Clients join below belong to the inner
				// query. So SearchCriteria can refer to Clients columns in either form.
				if (SwitchToLatestDBSchemaVersion)
				{
					SQLCommand += " INNER JOIN LineItemsSpecialOrderUnit WITH (NOLOCK) ON LineItemsSpecialOrderUnit.LineItemID = lineitems.lineitemid ";
				}

                SQLCommand += " LEFT OUTER JOIN Clients WITH (NOLOCK) ON Clients.ClientID = Quotes.ClientID ";

                if (SpecialUnitStatus == -1)
				{
					SQLCommand += " where Quotes.status = " + Convert.ToInt32(Quotation.QuoteStatus.Engineer).ToString();
					if (! SwitchToLatestDBSchemaVersion)
					{
						SQLCommand += " and (lineitems.SpecialOrderUnit = 1 or lineitems.SpecialOrderUnitTiny = 1) ";
					}
					else
					{
						SQLCommand += " and (lineitems.SpecialOrderUnitTiny = 1) ";
					}
					SQLCommand += " and lineitems.SpecialOrderStatusID <> " + SpecialOrderErrorID.ToString();
				}
				else
				{
					SQLCommand += " where Quotes.status = " + Convert.ToInt32(Quotation.QuoteStatus.Engineer).ToString();
					if (! SwitchToLatestDBSchemaVersion)
					{
						SQLCommand += " and (lineitems.SpecialOrderUnit = 1 or lineitems.SpecialOrderUnitTiny = 1) ";
					}
					else
					{
						SQLCommand += " and (lineitems.SpecialOrderUnitTiny = 1) ";
					}
					SQLCommand += " and lineitems.SpecialOrderStatusID = " + SpecialUnitStatus.ToString() + " and lineitems.SpecialOrderStatusID <> " + SpecialOrderErrorID.ToString();
				}

				if (QuoteNumber != null && QuoteNumber.Length > 0)
				{
					SQLCommand += " AND quotes.quotenumber like '" + SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeNoQuotes(QuoteNumber)) + "'";
				}

				SQLCommand += SearchCriteria;

				// This closes the subquery opened in the WHERE clause, so ORDER BY applies to the
				// outer result.
				if (AppConfig.ShowAllLinesForSpecialOrderLIMsInCustomProcess)
				{
					SQLCommand += ") ";
				}

				SQLCommand += " order by quotes.quotenumber, lineitemmaster.linenumber, lineitems.linenumber";

				using (SqlCommand cmd = new SqlCommand(SQLCommand, pplusConn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = System.Data.CommandType.Text;
					if (DateParameters != null)
					{
						if (DateParameters[0] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@StartCreationDate", DateParameters[0]));
						}
						if (DateParameters[1] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@EndCreationDate", DateParameters[1]));
						}
						if (DateParameters[2] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@StartEngineeringDate", DateParameters[2]));
						}
						if (DateParameters[3] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@EndEngineeringDate", DateParameters[3]));
						}

						if (DateParameters[4] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@StartFirstEngineeringDate", DateParameters[4]));
						}
						if (DateParameters[5] != DateTime.MinValue)
						{
							cmd.Parameters.Add(new SqlParameter("@EndFirstEngineeringDate", DateParameters[5]));
						}
					}

				using (SqlDataReader reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default))
					{
						while (reader.Read())
						{
							SpecialOrderDisplay item = new SpecialOrderDisplay();
							item.ClientID = (Guid)reader["Clientid"];
							item.LineItemID = (Guid)reader["LineItemID"];
							item.LineItemMasterID = (Guid)reader["LineItemMasterID"];
							item.LineNumber = (int)reader["LineNumber"];
							item.MasterNumber = (int)reader["MasterNumber"];
							item.QuoteID = (Guid)reader["QuoteID"];
							item.QuoteNumber = (string)reader["QuoteNumber"];
							item.UserID = (Guid)reader["UserID"];

							if (reader["ItemID"] != DBNull.Value)
							{
								item.ItemID = (int)reader["ItemID"];
							}
							if (reader["FirstSentToEngineeringDate"] != DBNull.Value)
							{
								item.FirstSentToEngineeringDate = Convert.ToDateTime(reader["FirstSentToEngineeringDate"]);
							}
							// TerritoryID is read by name, so the select list must return that
							// column, normally through ColumnsFromClientsTable, or the indexer
							// throws. Unlike the four-argument overload, this one fills
							// TerritoryID when the value is present.
							if (reader["TerritoryID"] != DBNull.Value)
							{
								item.TerritoryID = (string)reader["TerritoryID"];
							}
							if (reader["EngineeringDate"] != DBNull.Value)
							{
								item.EngineeringDate = Convert.ToDateTime(reader["EngineeringDate"]);
							}
							if (reader["OrderDate"] != DBNull.Value)
							{
								item.OrderDate = Convert.ToDateTime(reader["OrderDate"]);
							}
							if (reader["SpecialOrderAssignedToUserID"] != DBNull.Value)
							{
								item.AssignedToUserID = (Guid)reader["SpecialOrderAssignedToUserID"];
							}
							if (reader["SpecialOrderOwnerUserID"] != DBNull.Value)
							{
								item.OwnerUserID = (Guid)reader["SpecialOrderOwnerUserID"];
							}
							if (reader["Token"] != DBNull.Value)
							{
								item.Token = reader["Token"].ToString();
							}
							else
							{
								item.Token = string.Empty;
							}
							if (reader["SpecialOrderEngineerOnOrder"] != DBNull.Value)
							{
								item.OrderPending = Convert.ToBoolean(reader["SpecialOrderEngineerOnOrder"]);
							}
							else
							{
								item.OrderPending = false;
							}

							if (reader["SpecialOrderStatusID"] != DBNull.Value)
							{
								item.SpecialOrderStatusID = (int)reader["SpecialOrderStatusID"];
							}
							if (SwitchToLatestDBSchemaVersion && reader["SpecialOrderWorkStatus"] != DBNull.Value)
							{
								item.SpecialOrderWorkStatus = (Quotation.SpecialOrderWorkStatuses)int.Parse(reader["SpecialOrderWorkStatus"].ToString());
							}
							else
							{
								item.SpecialOrderWorkStatus = Quotation.SpecialOrderWorkStatuses.NoWorkStatus;
							}

							if (reader["SpecialOrderApproval"] != DBNull.Value)
							{
								if (! SwitchToLatestDBSchemaVersion)
								{
									item.Approval = Convert.ToInt32(reader["SpecialOrderApproval"]);
								}
								else
								{
									item.Approval = (int)Convert.ToInt16(reader["SpecialOrderApproval"]);
								}
							}

							if (bDescColumn)
							{
								if (reader["DescriptionComp"] != DBNull.Value)
								{
									item.Description = Zip.UnZipData((byte[])reader["DescriptionComp"]);
								}
								else if (reader["Description"] != DBNull.Value)
								{
									item.Description = (string)reader["Description"];
								}
							}
							else
							{
								if (reader["DescriptionComp"] != DBNull.Value)
								{
									item.Description = Zip.UnZipData((byte[])reader["DescriptionComp"]);
								}
							}

							if (SwitchToLatestDBSchemaVersion)
							{
								if (reader["SpecialOrderChangesDocumentComp"] != DBNull.Value)
								{
									item.UserComments = Zip.UnZipData((byte[])reader["SpecialOrderChangesDocumentComp"]);
								}
							}
							else
							{
								if (reader["SpecialOrderChangesDocument"] != DBNull.Value)
								{
									item.UserComments = reader["SpecialOrderChangesDocument"].ToString();
								}
							}

							list.Add(item);
						}
						reader.Close();
						pplusConn.Close();
					}
				}
			}

			return list;
		}


		/// <summary>
		/// Returns one row per quote in Engineer status that is flagged as a special-order quote or
		/// has a user-requested review, and whose QuoteSpecialOrderUnit status equals
		/// SpecialUnitStatus, sorted by quote number. Here -1 gets no special handling and is
		/// compared like any other value.
		/// </summary>
		public override SpecialOrderDisplayList GetSpecialOrderQuotesDynamic(int SpecialUnitStatus, string QuoteNumber)
		{
			string SQLCommand;
			SpecialOrderDisplayList list = new SpecialOrderDisplayList();

			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();

				Quotation.SpecialOrderStatusList specialOrderStatuses = GetSpecialOrderStatuses();
				// The status list is fetched once, on its own connection, and the Error ID is
				// taken from it to exclude errored quotes.
				int SpecialOrderErrorID = specialOrderStatuses.FindSpecialOrderID("Error");
				int newSpecialOrderId = specialOrderStatuses.DefaultStatusID(Quotation.SpecialOrderTypes.Both);
				int finalSpecialOrderId = specialOrderStatuses.FinalStatusID;

				SQLCommand  = "SELECT Quotes.QuoteNumber, Quotes.ClientID, Quotes.QuoteID, Quotes.UserID, Quotes.QuoteName, Quotes.EngineeringDate, Quotes.FirstSentToEngineeringDate, ";
				SQLCommand += "QuoteSpecialOrderUnit.SpecialOrderStatusID, QuoteSpecialOrderUnit.SpecialOrderWorkStatus ";
				SQLCommand += "FROM Quotes WITH (NOLOCK) INNER JOIN QuoteSpecialOrderUnit ON QuoteSpecialOrderUnit.QuoteID = Quotes.QuoteID ";

				SQLCommand += " WHERE Status = " + Convert.ToInt32(Quotation.QuoteStatus.Engineer).ToString();
				SQLCommand += " AND (QuoteSpecialOrderUnit.SpecialOrderQuote = 1 OR QuoteSpecialOrderUnit.SpecialOrderUserRequestedReview = 1) ";
				// The exact-match test comes first, so passing the Error ID itself returns no
				// rows.
				SQLCommand += " AND QuoteSpecialOrderUnit.SpecialOrderStatusID = " + SpecialUnitStatus.ToString() + " AND QuoteSpecialOrderUnit.SpecialOrderStatusID <> " + SpecialOrderErrorID.ToString();

				if (QuoteNumber != null && QuoteNumber.Length > 0)
				{
					SQLCommand += " AND quotes.quotenumber like '" + SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeNoQuotes(QuoteNumber)) + "'";
				}
				SQLCommand += " ORDER BY Quotes.QuoteNumber";

				using (SqlCommand cmd = new SqlCommand(SQLCommand, pplusConn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = System.Data.CommandType.Text;

					using (SqlDataReader reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default))
					{
						while (reader.Read())
						{
							// Every column here is checked for DBNull, so a missing value leaves
							// the item's default instead of throwing.
							SpecialOrderDisplay item = new SpecialOrderDisplay();
							if (reader["Clientid"] != DBNull.Value)
							{
								item.ClientID = (Guid)reader["Clientid"];
							}
							if (reader["QuoteID"] != DBNull.Value)
							{
								item.QuoteID = (Guid)reader["QuoteID"];
							}
							if (reader["QuoteNumber"] != DBNull.Value)
							{
								item.QuoteNumber = reader["QuoteNumber"].ToString();
							}
							if (reader["SpecialOrderStatusID"] != DBNull.Value)
							{
								item.SpecialOrderStatusID = (int)reader["SpecialOrderStatusID"];
							}
							if (reader["SpecialOrderWorkStatus"] != DBNull.Value)
							{
								item.SpecialOrderWorkStatus = (Quotation.SpecialOrderWorkStatuses)int.Parse(reader["SpecialOrderWorkStatus"].ToString());
							}
							else
							{
								item.SpecialOrderWorkStatus = Quotation.SpecialOrderWorkStatuses.NoWorkStatus;
							}
							if (reader["UserID"] != DBNull.Value)
							{
								item.UserID = (Guid)reader["UserID"];
							}
							if (reader["QuoteName"] != DBNull.Value)
							{
								// The quote name is stored in Description, the same field that
								// line queries fill with the line description.
								item.Description = reader["QuoteName"].ToString();
							}
							if (reader["FirstSentToEngineeringDate"] != DBNull.Value)
							{
								item.FirstSentToEngineeringDate = Convert.ToDateTime(reader["FirstSentToEngineeringDate"]);
							}
							if (reader["EngineeringDate"] != DBNull.Value)
							{
								item.EngineeringDate = Convert.ToDateTime(reader["EngineeringDate"]);
							}

							// Quote-level rows have no line, so empty IDs and -1 line numbers set
							// them apart from line rows in the same list type.
							item.LineItemID = Guid.Empty;
							item.LineItemMasterID = Guid.Empty;
							item.LineNumber = -1;
							item.MasterNumber = -1;
							list.Add(item);
						}
						reader.Close();
						pplusConn.Close();
					}
				}
			}

			return list;
		}

		/// <summary>
		/// Reads every row of SpecialOrderStatuses, ordered by Name, into a new list on its own
		/// connection. The line and quote searches call this first to resolve status IDs.
		/// </summary>
		public override Quotation.SpecialOrderStatusList GetSpecialOrderStatuses()
		{
			Quotation.SpecialOrderStatusList list = new Quotation.SpecialOrderStatusList();

			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();
				if (pplusConn != null)
				{
					using (SqlCommand cmd = new SqlCommand("SELECT ID, Name, DefaultFor, IsFinal FROM SpecialOrderStatuses ORDER BY Name", pplusConn))
					{
						cmd.CommandType = System.Data.CommandType.Text;
						cmd.CommandTimeout = CommandTimeOut;
						using (SqlDataReader reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default))
						{
							while (reader.Read())
							{
								Quotation.SpecialOrderStatusDynamic item = new Quotation.SpecialOrderStatusDynamic();
								// ID and Name are read by ordinal with typed getters, so a null in
								// either throws. IsFinal and DefaultFor are optional and keep the
								// item's defaults when null.
								item.ID = reader.GetInt32(0);
								item.Name = reader.GetString(1);
								if (reader["IsFinal"] != DBNull.Value)
								{
									item.IsFinal = Convert.ToBoolean(reader["IsFinal"]);
								}
								if (reader["DefaultFor"] != DBNull.Value)
								{
									// DefaultFor is stored as an integer and cast to
									// SpecialOrderTypes. A value with no named member still
									// converts.
									item.DefaultFor = (Quotation.SpecialOrderTypes)Convert.ToInt32(reader["DefaultFor"]);
								}
								
								list.Add(item);
							}
							reader.Close();
							pplusConn.Close();
						}
					}
				}
			}
			return list;
		}

		/// <summary>
		/// Fills a DataSet with one table named "ClientsShipAddresses", holding the client's ship
		/// addresses ordered by Name. The filled DataSet keeps its rows in memory, so it can still
		/// be used after the connection is closed before returning.
		/// </summary>
		public override System.Data.DataSet GetClientAddressList(Guid ClientID)
		{
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();
				// The GUID's default ToString form is placed inside a quoted string literal that
				// SQL Server compares against clientid.
				using (SqlCommand cmd = new SqlCommand("select ID, Name, DefaultShipAddress, ExtraData from ClientsShipAddresses where clientid = '" + ClientID.ToString() + "' order by Name", pplusConn))
				{
					cmd.CommandTimeout = CommandTimeOut;
					cmd.CommandType = System.Data.CommandType.Text;
					SqlDataAdapter da = new SqlDataAdapter(cmd);
					System.Data.DataSet ds = new System.Data.DataSet();
					da.Fill(ds, "ClientsShipAddresses");
					pplusConn.Close();
					return ds;
				}
			}
		}

		/// <summary>
		/// Returns the DefaultShippingMethodID of one ship address, using the caller's connection,
		/// which must already be open. Guid.Empty is returned without any query when ShippingID is
		/// empty, and also when no row matches or the column is null. No CommandTimeout is set, so
		/// the SqlCommand default applies.
		/// </summary>
		private Guid GetDefaultShippingMethod(Guid ShippingID, SqlConnection pplusConn)
		{
			Guid retval = Guid.Empty;
			if (ShippingID != Guid.Empty)
			{
				using (SqlCommand cmd = new SqlCommand("SELECT DefaultShippingMethodID from ClientsShipAddresses where ID = '" + ShippingID.ToString() + "'", pplusConn))
				{
					cmd.CommandType = System.Data.CommandType.Text;
					using (SqlDataReader reader = cmd.ExecuteReader(System.Data.CommandBehavior.Default))
					{
						// Only the first row is read, and IsDBNull is checked before GetGuid,
						// which would throw on a null value.
						if (reader.Read() && ! reader.IsDBNull(0)) 
						{
							retval = reader.GetGuid(0);
						}
					}
					
				}
			}

			return retval;
		}

		/// <summary>
		/// Checks for an empty ShippingID before creating a connection, so an empty ID costs no
		/// database round trip and returns Guid.Empty.
		/// </summary>
		public override Guid GetDefaultShippingMethod(Guid ShippingID)
		{
			Guid retval = Guid.Empty;
			if (ShippingID != Guid.Empty)
			{
				// The connection from GetSqlConnection is disposed when the using block ends. The
				// private overload then runs its query on that connection.
				using (SqlConnection pplusConn = GetSqlConnection())
				{
					retval = GetDefaultShippingMethod(ShippingID, pplusConn);
				}
			}

			return retval;
		}

		#endregion Get methods
	}
}
