/*
 * Reads and writes quote records and related rows in SQL Server through ADO.NET, and each query
 * here runs on a connection opened from sDataBaseLocation inside the method that issues it. Child
 * quotes are loaded by joining Quotes with QuotesToQuotes and recursing into any child that is
 * itself a parent, which builds a tree of QuoteLimitedInfo objects. Single-column writes use a
 * fill, modify and update cycle: a one-row DataSet is filled with key metadata, a
 * SqlCommandBuilder derives the INSERT or UPDATE, and the adapter sends the change back. Flag
 * methods first ask GetQuoteSchemaVersion whether a quote's flag text lives in its own row or in a
 * separate history store. The ship calendar methods map per-weekday ship flags and load days
 * between ClientShipCalenderData and ClientsShipAddresses rows.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using System.Windows.Forms;
using TormeVex.Quotation;
using TormeVex.Security;
using TormeVex.Scheduling;
using TormeVex;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;
namespace ZALDETIA.RemoteDataAccessSQL
{
	/// <summary>
	/// Our DataAccess that uses SQL Server to access data
	/// </summary>
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
		#region overrides from ARemoteDataAccessSQL
		/// <summary>
		/// Get information about any child quote attached to this one
		/// </summary>
		/// <param name="QuoteID">The quote ID of the parent quote to get the children for</param>
		/// <returns>The QuoteLimitedInfo list of the child quotes</returns>
		public override QuoteLimitedInfoList GetQuoteChildren(Guid QuoteID)
		{
			// The result list is returned empty, not null, when the parent has no rows in
			// QuotesToQuotes.
			QuoteLimitedInfoList children = new QuoteLimitedInfoList();

			using (SqlConnection connection = new SqlConnection(this.sDataBaseLocation))
			{
				connection.Open();

				QuoteLimitedInfo worksheet;

				// The haschildquotes subquery yields 1 when this child is itself a parent in
				// QuotesToQuotes, and NULL otherwise because MAX over no rows is NULL. NOLOCK lets
				// that lookup read without waiting on locks. Rows are ordered by quotenumber, so
				// the children list keeps that order.
				SqlCommand workSheetInfoCommand = new SqlCommand("Select QuoteID, QuoteName, ProjectName, status, quotelocation, quotenumber, errorstatus, readonly, IsInvoiced, Quotes.ChildType, ManufacturingStatus, "
					+ "PONumber, CreationDate, QuoteType, TotalDealerPrice, TotalTwoStepPrice, TotalCustomerPrice, "
					+ "haschildquotes = (SELECT MAX(1) FROM QuotesToQuotes WITH (NOLOCK) WHERE QuotesToQuotes.ParentQuoteID = Quotes.QuoteID) "
					+ "from quotes inner join quotestoquotes on quotes.quoteid=quotestoquotes.childquoteid where quotestoquotes.parentquoteid = @ParentQuoteID order by quotenumber"
					,
					connection);

				// The finally block disposes the command even if ExecuteReader or a cast below
				// throws; the connection is disposed by the enclosing using.
				try
				{
					// add the quote id
					SqlParameter quoteIDParameter = new SqlParameter("@ParentQuoteID", SqlDbType.UniqueIdentifier);
					quoteIDParameter.Value = QuoteID;
					workSheetInfoCommand.Parameters.Add(quoteIDParameter);

					workSheetInfoCommand.CommandType = CommandType.Text;
					workSheetInfoCommand.CommandTimeout = CommandTimeOut;

					using (SqlDataReader worksheetDataReader = workSheetInfoCommand.ExecuteReader())
					{
						while (worksheetDataReader.Read())
						{
							worksheet = new QuoteLimitedInfo();
							// This default is always replaced by the Status column below, which is
							// read without a DBNull check, so Status and QuoteLocation must be
							// non-null for every child row.
							worksheet.Status = QuoteStatus.Working;

							// Lookups by name such as "QuoteNumber" still find the lower-case
							// "quotenumber" column because the reader falls back to a
							// case-insensitive match.
							worksheet.QuoteID = (Guid)worksheetDataReader["QuoteID"];
							if (worksheetDataReader["QuoteName"] != DBNull.Value)
							{
								worksheet.QuoteName = (string)worksheetDataReader["QuoteName"];
							}
							if (worksheetDataReader["ProjectName"] != DBNull.Value)
							{
								worksheet.ProjectName = (string)worksheetDataReader["ProjectName"];
							}
							if (worksheetDataReader["QuoteNumber"] != DBNull.Value)
							{
								worksheet.QuoteNumber = (string)worksheetDataReader["QuoteNumber"];
							}
							if (worksheetDataReader["ErrorStatus"] != DBNull.Value)
							{
								// ErrorStatus is converted through Int16 before being cast to
								// QuoteErrors, so the value must fit in 16 bits.
								worksheet.QuoteError = (QuoteErrors)Convert.ToInt16(worksheetDataReader["ErrorStatus"]);
							}
							if (worksheetDataReader["ReadOnly"] != DBNull.Value)
							{
								// ReadOnly is unboxed as int, so the column must hold int values.
								// Any nonzero value becomes true: 1 gives true and 0 gives false,
								// which matches how UpdateReadOnlyFlag writes it.
								worksheet.ReadOnly = Convert.ToBoolean((int)worksheetDataReader["ReadOnly"]);
							}
							// Unboxing straight to an enum only works when the stored value's type
							// matches the enum's underlying type.
							worksheet.Status = (QuoteStatus)worksheetDataReader["Status"];
							worksheet.Location = (QuoteLocations)worksheetDataReader["QuoteLocation"];
							if (worksheetDataReader["ChildType"] != DBNull.Value)
							{
								worksheet.ChildType = (ChildQuoteTypes)Convert.ToInt32(worksheetDataReader["ChildType"]);
							}
							if (worksheetDataReader["IsInvoiced"] != DBNull.Value)
							{
								worksheet.Invoiced = Convert.ToBoolean(worksheetDataReader["IsInvoiced"]);
							}
							if (worksheetDataReader["HasChildQuotes"] != DBNull.Value)
							{
								// A subquery result of 1 sets HasChildQuotes to true. A NULL
								// result leaves the property as constructed, so no recursion
								// happens for that row.
								worksheet.HasChildQuotes = Convert.ToBoolean(worksheetDataReader["HasChildQuotes"]);
							}
							if (worksheetDataReader["ManufacturingStatus"] != DBNull.Value)
							{
								worksheet.ManufacturingStatus = (ScheduledStatus)Convert.ToInt32(worksheetDataReader["ManufacturingStatus"]);
							}
							if (worksheetDataReader["PONumber"] != DBNull.Value)
							{
								worksheet.PONumber = (string)worksheetDataReader["PONumber"];
							}
							if (worksheetDataReader["CreationDate"] != DBNull.Value)
							{
								worksheet.CreationDate = Convert.ToDateTime(worksheetDataReader["CreationDate"]);
							}
							if (worksheetDataReader["QuoteType"] != DBNull.Value)
							{
								worksheet.QuoteType = (QuoteTypes)Convert.ToInt32(worksheetDataReader["QuoteType"]);
							}
							if (worksheetDataReader["TotalDealerPrice"] != DBNull.Value)
							{
								worksheet.TotalDealerPrice = Convert.ToDouble(worksheetDataReader["TotalDealerPrice"]);
							}
							if (worksheetDataReader["TotalTwoStepPrice"] != DBNull.Value)
							{
								worksheet.TotalTwoStepPrice = Convert.ToDouble(worksheetDataReader["TotalTwoStepPrice"]);
							}
							if (worksheetDataReader["TotalCustomerPrice"] != DBNull.Value)
							{
								worksheet.TotalCustomerPrice = Convert.ToDouble(worksheetDataReader["TotalCustomerPrice"]);
							}

							// Recursion opens a new connection for each level while this reader
							// stays open. For example, with A→B→C, loading A's children holds two
							// connections at once while B's children are read. The QuotesToQuotes
							// links must form no cycle, or the calls never end.
							if (worksheet.HasChildQuotes)
							{
								worksheet.Children = GetQuoteChildren(worksheet.QuoteID);
							}

							children.Add(worksheet);
						}
						// These explicit closes happen before the return. The using blocks would
						// also close the reader and connection on any exit path.
						worksheetDataReader.Close();
						connection.Close();
						return children;
					}
				}
				finally
				{
					if (workSheetInfoCommand != null)
					{
						workSheetInfoCommand.Dispose();
					}
				}
			}
		}


		/// <summary>
		/// Clears the Quote's error flag
		/// </summary>
		/// <param name="QuoteID">The quote to clear the error for</param>
		public override void ClearQuoteError(Guid QuoteID)
		{
			// Clearing an error means storing NoError with a null message through the shared error
			// update.
			UpdateQuoteErrorStatusAndMessage(QuoteID, QuoteErrors.NoError, null);
		}

		public override void UpdateReadOnlyFlag(Guid QuoteID, bool ReadOnly)
		{
			// The boolean is stored as an int column: true becomes 1 and false becomes 0, the form
			// GetQuoteChildren expects when it reads ReadOnly.
			SetFieldForQuote(QuoteID, "ReadOnly", Convert.ToInt32(ReadOnly), typeof(int));
		}

		/// <summary>
		/// This will cause the quote object to lock the quote if neccesary
		/// </summary>
		public override void SetQuoteFlag(Guid QuoteID, QuoteFlags Flag, string FlagMessage)
		{
			// The quote's schema version decides where the message text goes. An unhandled version
			// throws before FlagStatus is written, so no partial flag is saved in that case.
			QuoteRowSchemaVersions QuoteSchemaVersionToSave = GetQuoteSchemaVersion(QuoteID);

			switch (QuoteSchemaVersionToSave)
			{
				case QuoteRowSchemaVersions.FlagTextInQuoteRow:
					SetFieldForQuote(QuoteID, "FlagMessage", FlagMessage, typeof(string));
					break;
				case QuoteRowSchemaVersions.FlagTextInHistoryTable:
			  // On the history-table path, a message that is not blank is trimmed and saved, and a
			  // null or whitespace-only message deletes the stored one. For example, "  " deletes
			  // it and " Hold " saves "Hold". Both helpers run on this one connection.
			  using (SqlConnection connection = new SqlConnection())
			  {
				connection.ConnectionString = this.sDataBaseLocation;
				connection.Open();
				if (FlagMessage != null && FlagMessage.Trim().Length > 0)
				{
					SaveQuoteFlagMessage(FlagMessage.Trim(), QuoteID, connection);
				}
				else
				{
					DeleteQuoteFlagMessage(QuoteID, connection);
				}
				connection.Close();
			  }
			  break;
			default:
				  throw new Exception("ERROR - QuoteSchema " + QuoteSchemaVersionToSave.ToString() + " is not handled");
			  }

			// FlagStatus is written as the enum's int value. ((int)Flag).GetType() is
			// System.Int32, which selects the int32 branch in SetFieldForQuote.
			SetFieldForQuote(QuoteID, "FlagStatus", (int)Flag, ((int)Flag).GetType());
		}

		public override void ViewQuoteFlag(Guid QuoteID, ref QuoteFlags Flag, ref string FlagMessage)
		{
			// These placeholders are replaced only when ViewFieldForQuote finds the quote row. If
			// no row matches, objFlag stays a plain object and the Convert.ToInt32 below throws.
			object objFlag = new object();
			object objFlagMessage = new object();

			QuoteRowSchemaVersions QuoteSchemaVersionToSave = GetQuoteSchemaVersion(QuoteID);

			switch (QuoteSchemaVersionToSave)
			{
				case QuoteRowSchemaVersions.FlagTextInQuoteRow:
					// FlagMessage.GetType() needs a non-null FlagMessage from the caller on this
					// branch. Its string type selects the string case, so a NULL column comes back
					// as "".
					ViewFieldForQuote(QuoteID, "FlagMessage", ref objFlagMessage, FlagMessage.GetType());
					FlagMessage = Convert.ToString(objFlagMessage);
					break;
				case QuoteRowSchemaVersions.FlagTextInHistoryTable:
					FlagMessage = GetQuoteFlagMessage(QuoteID);
					break;
				default:
					throw new Exception("ERROR - QuoteSchema " + QuoteSchemaVersionToSave.ToString() + " is not handled");
			}

			// The Int32 type makes ViewFieldForQuote return an int, with NULL mapped to 0, which
			// the next line casts to QuoteFlags.
			ViewFieldForQuote(QuoteID, "FlagStatus", ref objFlag, ((int)Flag).GetType());
			Flag = (QuoteFlags)Convert.ToInt32(objFlag);
		}

		public override void ClearQuoteFlag(Guid QuoteID)
		{
			using (SqlConnection connection = new SqlConnection())
			{
				connection.ConnectionString = this.sDataBaseLocation;
				connection.Open();

				string sSql;
				// Both branches reset FlagStatus to NoFlag's int value. Only the quote-row schema
				// also nulls the FlagMessage column. The history schema deletes its stored text
				// through DeleteQuoteFlagMessage before the UPDATE runs.
				QuoteRowSchemaVersions QuoteSchemaVersionToSave = GetQuoteSchemaVersion(QuoteID);

				switch (QuoteSchemaVersionToSave)
				{
					case QuoteRowSchemaVersions.FlagTextInQuoteRow:
						sSql = "update quotes set FlagStatus = " + Convert.ToInt32(QuoteFlags.NoFlag).ToString() + ", FlagMessage = null where quoteid = '" + QuoteID.ToString() + "'";
						break;
					case QuoteRowSchemaVersions.FlagTextInHistoryTable:
						sSql = "update quotes set FlagStatus = " + Convert.ToInt32(QuoteFlags.NoFlag).ToString() + " where quoteid = '" + QuoteID.ToString() + "'";
						DeleteQuoteFlagMessage(QuoteID, connection);
						break;
					default:
						throw new Exception("ERROR - QuoteSchema " + QuoteSchemaVersionToSave.ToString() + " is not handled");
				}

				using (SqlCommand FlagCommand = new SqlCommand(sSql, connection))
				{
					FlagCommand.CommandTimeout = CommandTimeOut;
					FlagCommand.ExecuteNonQuery();
					connection.Close();
				}
			}
		}

		#region Generic Field Accessors

		/// <summary>
		/// The method selects the key, QuoteLastModified and the target column for one quote, edits
		/// that column in memory and lets the adapter write it back. It returns true whether or not
		/// a row matched.
		/// </summary>
		public override bool SetFieldForQuote(Guid QuoteID, string columnName, object data, Type type)
		{
			using (SqlConnection productConnection = new SqlConnection())
			{
				productConnection.ConnectionString = this.sDataBaseLocation;
				productConnection.Open(); 
				// The column name is bracket-quoted through QuoteSqlName for the SQL text, while
				// the DataRow indexer below uses the raw columnName.
				using (SqlCommand productCommand = new SqlCommand("Select QuoteID, QuoteLastModified, " + QuoteSqlName(columnName) + " from Quotes where Quoteid = '" + QuoteID.ToString() + "'", productConnection))
				{
					productCommand.CommandTimeout = CommandTimeOut;
					productCommand.CommandType = CommandType.Text;

					SqlDataAdapter productDataAdapter = new SqlDataAdapter(productCommand);
					DataSet productDataSet = new DataSet();
					SqlCommandBuilder changes = new SqlCommandBuilder(productDataAdapter);

					// AddWithKey loads primary key information with the schema. SqlCommandBuilder
					// needs that key to build the UPDATE that Update runs.
					productDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					productDataAdapter.Fill(productDataSet, "Quotes");

					DataRow productDataRow = productDataSet.Tables[0].Rows.Count > 0 ? productDataSet.Tables[0].Rows[0] : null;

					if (productDataRow != null)
					{
						// Null data writes DBNull. Otherwise type.Name is lower-cased, for example
						// "String" to "string" and "Int32" to "int32". Any other type matches no
						// case, leaves the row unchanged, and Update then has nothing to send.
						if (data == null)
						{
							productDataRow[columnName] = DBNull.Value;
						}
						else
						{
							switch (type.Name.ToLower())
							{
								case "string":
									productDataRow[columnName] = (string)data;
									break;
								case "int32":
									productDataRow[columnName] = (int)data;
									break;
								case "guid":
									productDataRow[columnName] = (Guid)data;
									break;
							}
						}

						// Update only sends rows whose state changed, so it issues at most one
						// UPDATE here.
						productDataAdapter.Update(productDataSet, "Quotes");
					}
					productConnection.Close();
				}
			}

			return true;
		}

		public override void SetFieldForTable(string TableName, string SelectCriteriaColumn, string SelectCriteriaValue, string ColumnNameToUpdate, object data, Type type)
		{
						// The lock serializes this method with the other code paths in this class
						// that take m_oLockObject, such as SetSpecialOrderStatusAssignment.
						lock (m_oLockObject)
						{
							using (SqlConnection productConnection = new SqlConnection(this.sDataBaseLocation))
							{
			  productConnection.Open(); 
			  // Table and column names are bracket-quoted and the criteria value is bound as a
			  // parameter. A null value is sent as an empty string, so it matches rows whose
			  // column equals '' rather than NULL.
			  using (SqlCommand productCommand = new SqlCommand("SELECT * FROM " + QuoteSqlName(TableName) + " WHERE " + QuoteSqlName(SelectCriteriaColumn) + " = @SelectCriteriaValue", productConnection))
			  {
				productCommand.Parameters.AddWithValue("@SelectCriteriaValue", (object)SelectCriteriaValue ?? string.Empty);
				productCommand.CommandTimeout = CommandTimeOut;
				productCommand.CommandType = CommandType.Text;

				SqlDataAdapter productDataAdapter = new SqlDataAdapter(productCommand);
				DataSet productDataSet = new DataSet();
				SqlCommandBuilder changes = new SqlCommandBuilder(productDataAdapter);

				productDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
				productDataAdapter.Fill(productDataSet, TableName);

				// Only the first matching row is changed and other matches are left as they are.
				// With no match nothing is written.
				DataRow productDataRow = productDataSet.Tables[0].Rows.Count > 0 ? productDataSet.Tables[0].Rows[0] : null;

				if (productDataRow != null)
				{
				  if (data == null)
				  {
					productDataRow[ColumnNameToUpdate] = DBNull.Value;
				  }
				  else
				  {
					// This adds a byte[] case to the quote version, because typeof(byte[]).Name is
					// "Byte[]". Strings go through data.ToString(), so any object is accepted, and
					// int32 goes through Convert.ToInt32, so "42" becomes 42.
					switch (type.Name.ToLower())
					{
					  case "string":
						productDataRow[ColumnNameToUpdate] = data.ToString();
						break;
					  case "int32":
						productDataRow[ColumnNameToUpdate] = Convert.ToInt32(data);
						break;
					  case "guid":
						productDataRow[ColumnNameToUpdate] = (Guid)data;
						break;
					  case "byte[]":
						productDataRow[ColumnNameToUpdate] = (byte[])data;
						break;
					}
				  }

				   productDataAdapter.Update(productDataSet, TableName);
				}
				   productConnection.Close();
			  }
							}
						}
		}

		/// <summary>
		/// Reads one column of one quote into data. The value is set only when the row exists and
		/// the type is string or Int32, and a NULL column maps to "" or 0. The method returns true
		/// even when no row is found.
		/// </summary>
		public override bool ViewFieldForQuote(Guid QuoteID, string columnName, ref object data, Type type)
		{
			using (SqlConnection productConnection = new SqlConnection())
			{
				productConnection.ConnectionString = this.sDataBaseLocation;
				productConnection.Open();
				using (SqlCommand productCommand = new SqlCommand(
					 "SELECT " + QuoteSqlName(columnName) + " FROM Quotes WHERE Quoteid = '" + QuoteID.ToString() + "'", productConnection))
				{
					productCommand.CommandTimeout = CommandTimeOut;
					productCommand.CommandType = CommandType.Text;

					using (SqlDataReader productDataReader = productCommand.ExecuteReader())
					{
						if (productDataReader.Read())
						{
							if (productDataReader[columnName] != DBNull.Value)
							{
								switch (type.Name.ToLower())
								{
									case "string":
										data = productDataReader[columnName].ToString();
										break;
									case "int32":
										// The value goes through its text form, so a smallint 7
										// becomes "7" and then 7, while text that is not an
										// integer, such as "7.5", makes Convert.ToInt32 throw.
										data = Convert.ToInt32(productDataReader[columnName].ToString());
										break;
								}
							}
							else
							{
								switch (type.Name.ToLower())
								{
									case "string":
										data = "";
										break;
									case "int32":
										data = Convert.ToInt32("0");
										break;
								}
							}
						}
						productConnection.Close();
						return true;
					}
				}
			}
		}

		/// <summary>
		/// Splits a possibly dotted name, removes any existing brackets from each part, then
		/// re-brackets it. For example, "dbo.Quotes" gives "[dbo].[Quotes]" and "[FlagStatus]"
		/// stays "[FlagStatus]" without doubled brackets. QuoteIdentifier escapes any ']' inside a
		/// part.
		/// </summary>
		private static string QuoteSqlName(string name)
		{
			SqlCommandBuilder builder = new SqlCommandBuilder();
			string[] parts = name.Split('.');
			for (int i = 0; i < parts.Length; i++)
			{
				parts[i] = builder.QuoteIdentifier(builder.UnquoteIdentifier(parts[i].Trim()));
			}
			return string.Join(".", parts);
		}
		#endregion

		public override bool SetSpecialOrderAssignment(Guid QuoteID, Guid AssignedToUserID)
		{
			// Passing Guid.Empty as the owner leaves SpecialOrderOwnerUserID unchanged.
			return SetSpecialOrderAssignment(QuoteID, AssignedToUserID, Guid.Empty);
		}

		public override bool SetSpecialOrderAssignment(Guid QuoteID, Guid AssignedToUserID, Guid OwnerUserID)
		{
			string strSql;
			int rows = 0;
			using (SqlConnection productConnection = new SqlConnection())
			{
				productConnection.ConnectionString = this.sDataBaseLocation;
				productConnection.Open();
				// An empty assignee is written as SQL NULL. For example, an empty assignee and an
				// empty owner give "UPDATE Quotes SET SpecialOrderAssignedToUserID=null WHERE
				// QuoteID='…'".
				strSql = "UPDATE Quotes SET SpecialOrderAssignedToUserID=" + (AssignedToUserID == Guid.Empty ? "null" : "'" + AssignedToUserID.ToString() + "'");

				if (OwnerUserID != Guid.Empty)
				{
					strSql += ", SpecialOrderOwnerUserID='" + OwnerUserID.ToString() + "'";
				}
				strSql += " WHERE QuoteID='" + QuoteID.ToString() + "'";

				using (SqlCommand productCommand = new SqlCommand(strSql, productConnection))
				{
					productCommand.CommandTimeout = CommandTimeOut;
					rows = productCommand.ExecuteNonQuery();
					productConnection.Close();
				}
			}
			// True only when exactly one row changed, so an unknown QuoteID gives false.
			return (rows == 1);
		}

		/// <summary>
		/// Returns Guid.Empty both when no assignment row exists and when its assignee is NULL, so
		/// callers get the same result in both cases.
		/// </summary>
		public override Guid GetSpecialOrderStatusAssignment(Guid QuoteID, int Status)
		{
			Guid userID = Guid.Empty;
			using (SqlConnection productConnection = new SqlConnection())
			{
				productConnection.ConnectionString = this.sDataBaseLocation;
				productConnection.Open();
				using (SqlCommand productCommand = new SqlCommand("SELECT SpecialOrderAssignedToUserID FROM QuoteSpecialOrderStatusAssignment WHERE QuoteID = '" + QuoteID.ToString() + "' AND SpecialOrderStatusID=" + Status.ToString(), productConnection))
				{
					productCommand.CommandTimeout = CommandTimeOut;
					productCommand.CommandType = CommandType.Text;

					using (SqlDataReader productDataReader = productCommand.ExecuteReader())
					{
						if (productDataReader.Read())
						{
							if (productDataReader["SpecialOrderAssignedToUserID"] != DBNull.Value)
							{
								userID = (Guid)productDataReader["SpecialOrderAssignedToUserID"];
							}
						}
						productDataReader.Close();
						productConnection.Close();
					}
				}
			}
			return userID;
		}

		/// <summary>
		/// Inserts or updates the assignment row keyed by QuoteID and status under m_oLockObject,
		/// so two calls in this instance cannot both see no row and both insert.
		/// </summary>
		public override void SetSpecialOrderStatusAssignment(Guid QuoteID, int Status, Guid UserID)
		{
			lock (m_oLockObject)
			{
				using (SqlConnection productConnection = new SqlConnection())
				{
					productConnection.ConnectionString = this.sDataBaseLocation;
					productConnection.Open();
					using (SqlCommand productCommand = new SqlCommand("SELECT * FROM QuoteSpecialOrderStatusAssignment WHERE QuoteID = '" + QuoteID.ToString() + "' AND SpecialOrderStatusID=" + Status.ToString(), productConnection))
					{
						productCommand.CommandTimeout = CommandTimeOut;
						productCommand.CommandType = CommandType.Text;

						SqlDataAdapter productDataAdapter = new SqlDataAdapter(productCommand);
						DataSet productDataSet = new DataSet();
						SqlCommandBuilder changes = new SqlCommandBuilder(productDataAdapter);

						productDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
						productDataAdapter.Fill(productDataSet, "QuoteSpecialOrderStatusAssignment");

						DataRow productDataRow;

						// With no row, a new one gets all three values and Update issues an
						// INSERT. Otherwise only the assignee changes and Update issues an UPDATE.
						// Guid.Empty is stored as that value here, not as NULL as in
						// SetSpecialOrderAssignment.
						if (productDataSet.Tables[0].Rows.Count == 0)
						{
							productDataRow = productDataSet.Tables[0].NewRow();
							productDataRow["QuoteID"] = QuoteID;
							productDataRow["SpecialOrderStatusID"] = Status;
							productDataRow["SpecialOrderAssignedToUserID"] = UserID;
							productDataSet.Tables[0].Rows.Add(productDataRow);
						}
						else
						{
							productDataRow = productDataSet.Tables[0].Rows[0];
							productDataRow["SpecialOrderAssignedToUserID"] = UserID;
						}
						productDataAdapter.Update(productDataSet, "QuoteSpecialOrderStatusAssignment");
						productConnection.Close();
					}
				}
			}
		}

		#endregion

		#region Client Calendar Info

		/// <summary>
		/// Inserts or updates the ClientsShipAddresses row with this ID. ClientID is written only
		/// when a new row is created, so an existing row keeps its client.
		/// </summary>
		public override void SaveClientShipCalenderData(Guid ID, Guid ClientID, ClientShipCalenderData data)
		{
			using (SqlConnection productConnection = new SqlConnection())
			{
				productConnection.ConnectionString = this.sDataBaseLocation;
				productConnection.Open();
				using (SqlCommand productCommand = new SqlCommand("Select * from ClientsShipAddresses where ID = @ShipID", productConnection))
				{
					productCommand.Parameters.AddWithValue("ShipID", ID);
					productCommand.CommandTimeout = CommandTimeOut;
					productCommand.CommandType = CommandType.Text;

					SqlDataAdapter productDataAdapter = new SqlDataAdapter(productCommand);
					DataSet productDataSet = new DataSet();
					SqlCommandBuilder changes = new SqlCommandBuilder(productDataAdapter);

					productDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
					productDataAdapter.Fill(productDataSet, "ClientsShipAddresses");

					DataRow productDataRow;
					bool bUpdateRow = false;
					if (productDataSet.Tables[0].Rows.Count > 0)
					{
						bUpdateRow = true;
						productDataRow = productDataSet.Tables[0].Rows[0];
					}
					else
					{
						productDataRow = productDataSet.Tables[0].NewRow();
						productDataRow["ID"] = ID;
						productDataRow["ClientID"] = ClientID;

						bUpdateRow = false;
					}
					productDataRow["ShipMonday"] = data.ShipMonday;
					productDataRow["ShipTuesday"] = data.ShipTuesday; 
					productDataRow["ShipWenesday"] = data.ShipWenesday; 
					productDataRow["ShipThursday"] = data.ShipThursday; 
					productDataRow["ShipFriday"] = data.ShipFriday; 
					productDataRow["ShipSaturday"] = data.ShipSaturday; 
					productDataRow["ShipSunday"] = data.ShipSunday; 

					// A load day of -1 or lower means none and is stored as NULL, while 0 and
					// above are stored as given. For example, -1 stores NULL and 2 stores 2. When
					// GetClientShipCalendarData reads NULL, it leaves the property at its
					// constructed value.
					if (data.ShipMondayLoadDay > -1)
					{
						productDataRow["ShipMondayLoadDay"] = data.ShipMondayLoadDay;
					}
					else
					{
						productDataRow["ShipMondayLoadDay"] = DBNull.Value;
					}

					if (data.ShipTuesdayLoadDay > -1)
					{
						productDataRow["ShipTuesdayLoadDay"] = data.ShipTuesdayLoadDay;
					}
					else
					{
						productDataRow["ShipTuesdayLoadDay"] = DBNull.Value;
					}

					if (data.ShipWenesdayLoadDay > -1)
					{
						productDataRow["ShipWenesdayLoadDay"] = data.ShipWenesdayLoadDay;
					}
					else
					{
						productDataRow["ShipWenesdayLoadDay"] = DBNull.Value;
					}

					if (data.ShipThursdayLoadDay > -1)
					{
						productDataRow["ShipThursdayLoadDay"] = data.ShipThursdayLoadDay;
					}
					else
					{
						productDataRow["ShipThursdayLoadDay"] = DBNull.Value;
					}

					if (data.ShipFridayLoadDay > -1)
					{
						productDataRow["ShipFridayLoadDay"] = data.ShipFridayLoadDay;
					}
					else
					{
						productDataRow["ShipFridayLoadDay"] = DBNull.Value;
					}

					if (data.ShipSaturdayLoadDay > -1)
					{
						productDataRow["ShipSaturdayLoadDay"] = data.ShipSaturdayLoadDay;
					}
					else
					{
						productDataRow["ShipSaturdayLoadDay"] = DBNull.Value;
					}

					if (data.ShipSundayLoadDay > -1)
					{
						productDataRow["ShipSundayLoadDay"] = data.ShipSundayLoadDay;
					}
					else
					{
						productDataRow["ShipSundayLoadDay"] = DBNull.Value;
					}

					// The new row is added only after every field is set, so the INSERT carries
					// all the values together.
					if (!bUpdateRow)
					{
						productDataSet.Tables[0].Rows.Add(productDataRow);
					}

					// The connection is closed when the using block disposes it.
					productDataAdapter.Update(productDataSet, "ClientsShipAddresses");
				}
			}
		}

		/// <summary>
		/// A missing row returns a freshly constructed ClientShipCalenderData. If several rows
		/// shared the ID, the later rows would overwrite the fields set by earlier ones.
		/// </summary>
		public override ClientShipCalenderData GetClientShipCalendarData(Guid ID)
		{
			ClientShipCalenderData data = new ClientShipCalenderData(); 
			using (SqlConnection productConnection = new SqlConnection())
			{
				productConnection.ConnectionString = this.sDataBaseLocation;
				productConnection.Open();
				using (SqlCommand productCommand = new SqlCommand("Select * from ClientsShipAddresses where ID = '" + ID.ToString() + "'", productConnection))
				{
					productCommand.CommandType = CommandType.Text;
					productCommand.CommandTimeout = CommandTimeOut;
					using (SqlDataReader productDataReader = productCommand.ExecuteReader())
					{
						while (productDataReader.Read())
						{
							if (productDataReader["ShipMonday"] != DBNull.Value)
							{
								// The day flags are unboxed as int, so these columns must hold int
								// values. Any nonzero value reads as true.
								data.ShipMonday = Convert.ToBoolean((int)productDataReader["ShipMonday"]);
							}

							if (productDataReader["ShipTuesday"] != DBNull.Value)
							{
								data.ShipTuesday = Convert.ToBoolean((int)productDataReader["ShipTuesday"]);
							}

							if (productDataReader["ShipWenesday"] != DBNull.Value)
							{
								data.ShipWenesday = Convert.ToBoolean((int)productDataReader["ShipWenesday"]);
							}

							if (productDataReader["ShipThursday"] != DBNull.Value)
							{
								data.ShipThursday = Convert.ToBoolean((int)productDataReader["ShipThursday"]);
							}

							if (productDataReader["ShipFriday"] != DBNull.Value)
							{
								data.ShipFriday = Convert.ToBoolean((int)productDataReader["ShipFriday"]);
							}

							if (productDataReader["ShipSaturday"] != DBNull.Value)
							{
								data.ShipSaturday = Convert.ToBoolean((int)productDataReader["ShipSaturday"]);
							}
							if (productDataReader["ShipSunday"] != DBNull.Value)
							{
								data.ShipSunday = Convert.ToBoolean((int)productDataReader["ShipSunday"]);
							}

							// Load days are unboxed as int, and a NULL leaves the constructed
							// value, the reverse of how Save maps values below zero to NULL.
							if (productDataReader["ShipMondayLoadDay"] != DBNull.Value)
							{
								data.ShipMondayLoadDay = (int)productDataReader["ShipMondayLoadDay"];
							}

							if (productDataReader["ShipTuesdayLoadDay"] != DBNull.Value)
							{
								data.ShipTuesdayLoadDay = (int)productDataReader["ShipTuesdayLoadDay"];
							}

							if (productDataReader["ShipWenesdayLoadDay"] != DBNull.Value)
							{
								data.ShipWenesdayLoadDay = (int)productDataReader["ShipWenesdayLoadDay"];
							}

							if (productDataReader["ShipThursdayLoadDay"] != DBNull.Value)
							{
								data.ShipThursdayLoadDay = (int)productDataReader["ShipThursdayLoadDay"];
							}
							
							if (productDataReader["ShipFridayLoadDay"] != DBNull.Value)
							{
								data.ShipFridayLoadDay = (int)productDataReader["ShipFridayLoadDay"];
							}

							if (productDataReader["ShipSaturdayLoadDay"] != DBNull.Value)
							{
								data.ShipSaturdayLoadDay = (int)productDataReader["ShipSaturdayLoadDay"];
							}

							if (productDataReader["ShipSundayLoadDay"] != DBNull.Value)
							{
								data.ShipSundayLoadDay = (int)productDataReader["ShipSundayLoadDay"];
							}
						}
						productDataReader.Close();
						productConnection.Close();
					}
				}
			}
			return data;
		}



		/// <summary>
		/// Calls the GetClientDefaultShippingCalendarData stored procedure and fills only the seven
		/// day flags, not the load days. The procedure's ShipWednesday column is read into the
		/// ShipWenesday property.
		/// </summary>
		public override ClientShipCalenderData GetClientDefaultShipCalendarData(Guid ClientID)
		{
			ClientShipCalenderData data = new ClientShipCalenderData();
			using (SqlConnection productConnection = new SqlConnection(this.sDataBaseLocation))
			{          
			  productConnection.Open();

			  SqlCommand productCommand = new SqlCommand("GetClientDefaultShippingCalendarData", productConnection) { CommandType = CommandType.StoredProcedure };
			  productCommand.Parameters.AddWithValue("@ClientID", ClientID);

			  using (SqlDataReader productDataReader = productCommand.ExecuteReader())
			  {
				// When the procedure returns more than one row, each non-null flag in a later row
				// overrides the one read before it.
				while (productDataReader.Read())
				{
				  if (productDataReader["ShipMonday"] != DBNull.Value)
				  {
					data.ShipMonday = Convert.ToBoolean((int)productDataReader["ShipMonday"]);
				  }

				  if (productDataReader["ShipTuesday"] != DBNull.Value)
				  {
					data.ShipTuesday = Convert.ToBoolean((int)productDataReader["ShipTuesday"]);
				  }

				  if (productDataReader["ShipWednesday"] != DBNull.Value)
				  {
					data.ShipWenesday = Convert.ToBoolean((int)productDataReader["ShipWednesday"]);
				  }

				  if (productDataReader["ShipThursday"] != DBNull.Value)
				  {
					data.ShipThursday = Convert.ToBoolean((int)productDataReader["ShipThursday"]);
				  }

				  if (productDataReader["ShipFriday"] != DBNull.Value)
				  {
					data.ShipFriday = Convert.ToBoolean((int)productDataReader["ShipFriday"]);
				  }

				  if (productDataReader["ShipSaturday"] != DBNull.Value)
				  {
					data.ShipSaturday = Convert.ToBoolean((int)productDataReader["ShipSaturday"]);
				  }
				  if (productDataReader["ShipSunday"] != DBNull.Value)
				  {
					data.ShipSunday = Convert.ToBoolean((int)productDataReader["ShipSunday"]);
				  }
				}
				productDataReader.Close();
			  }
			}
			return data;
		}
		#endregion
	}
}
