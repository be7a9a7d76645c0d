/*
 * Reads and writes quote-related data in SQL Server: a quote's client contact, line item IDs and
 * BOM XML, credit checks, hash code audit records, saved BraberenView definitions and quote header
 * expandable fields. Each public method creates its own connection and disposes it before
 * returning. The connection comes from sDataBaseLocation, from m_sFENMEROConnectionNoEnlist, or
 * from GetSqlConnection, which is used here with no Open call. Several methods hand the connection
 * to RemoteDataAccessSQLStatic or to an overload that takes an open connection.
 * SwitchToLatestDBSchemaVersion picks which table holds the contact data. The BraberenView write
 * methods call UpdateUsersLastServerUpdate on the same connection after their change.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Data;
using System.Xml.Serialization;
using System.Text;
using System.Transactions;
using System.Security.Cryptography;
using System.Security.AccessControl;
using System.Data.SqlClient;
using Newtonsoft.Json;

using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {

        //------------------------------------------------------------------------
        public override ClientsStruct GetQuoteClientInfo(Guid gQuoteID)
        {
            // cs starts as an empty struct, so a quote with no matching row returns an empty
            // ClientsStruct rather than null in both schemas; only the older schema's NULL Contact
            // branch returns null.
            ClientsStruct cs = new ClientsStruct();

            String cmdText;
            using (SqlConnection connection = new SqlConnection())
            {
                connection.ConnectionString = sDataBaseLocation;
                connection.Open();

                // The newer schema keeps the contact compressed in QuoteContact.ContactComp, and
                // the older one keeps it in Quotes.Contact. The reader loop repeats this same test
                // so that the column it reads matches the selected query.
                if (SwitchToLatestDBSchemaVersion)
                {
                    cmdText = "select Q.ContactComp from QuoteContact Q WHERE Q.QuoteID = @QuoteID";
                }
                else
                {
                    cmdText = "select Q.Contact from Quotes Q WHERE Q.QuoteID = @QuoteID";
                }

                using (SqlCommand command = new SqlCommand(cmdText, connection))
                {
                    command.CommandTimeout = CommandTimeOut;
                    command.CommandType = CommandType.Text;
                    command.Parameters.AddWithValue("@QuoteID", gQuoteID);

                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        // Each row read overwrites cs, so if several rows match the quote, the
                        // last row decides the result.
                        while (reader.Read())
                        {
                            if (SwitchToLatestDBSchemaVersion)
                            {
                                if (reader["ContactComp"] != DBNull.Value)
                                {
                                    // In the newer schema a NULL ContactComp is skipped and leaves
                                    // cs as it was, empty unless an earlier row filled it.
                                    cs = new ClientsStruct();
                                    // ContactComp holds compressed bytes; UnZipData expands them
                                    // and the result is passed to LoadSerialization.
                                    cs.LoadSerialization(TormeVex.Zip.UnZipData(
                                            (byte[])reader["ContactComp"]));
                                }
                            }
                            else
                            {
                                if (reader["Contact"] != DBNull.Value)
                                {
                                    cs.LoadSerialization(reader["Contact"].ToString());
                                }
                                else
                                {
                                    // A NULL Contact in the older schema yields null, which is
                                    // unlike the newer schema's empty-struct result.
                                    cs = null;
                                }
                            }

                        }
                    }
                }
            }
            return cs;
        }

        public override List<Guid> GetLineItemIDsFromLineItemMasterID(Guid LineItemMasterID)
        {
            // This method uses a different connection string from the others and opens the
            // connection itself before the static helper runs its query on it.
            using (SqlConnection connection = new SqlConnection(m_sFENMEROConnectionNoEnlist))
            {
                connection.Open();
                return RemoteDataAccessSQLStatic.GetLineItemIDsFromLineItemMasterID(connection, CommandTimeOut, 
                    LineItemMasterID);
            }
        }

        //------------------------------------------------------------------------
        public override String GetBomXML(Guid lineItemID)
        {
            using (SqlConnection connection = GetSqlConnection())
            {
                // The helper receives the connection exactly as GetSqlConnection returns it, with
                // no Open call made here.
                return RemoteDataAccessSQLStatic.GetBomXML(connection, CommandTimeOut, lineItemID);
            }
        }

        //------------------------------------------------------------------------
        public override LineItemIDList GetLineItemIDListForUnitConfigConversion(
                Guid LIMasterID, ref List<Guid> LineItemIDList)
        {
            using (SqlConnection connection = GetSqlConnection())
            {
                // LineItemIDList is passed by ref, so the helper can fill or replace the caller's
                // list as well as return its own LineItemIDList.
                return RemoteDataAccessSQLStatic.GetLineItemIDListForUnitConfigConversion(connection, CommandTimeOut, LIMasterID, ref LineItemIDList);
            }
        }

        //------------------------------------------------------------------------
        public override bool WillQuoteExceedClientCreditLimit(Guid ClientID, Guid QuoteID, double QuotePrice, decimal CashDeposits,
                bool CalculateQuoteInfoOnServer, bool CheckOutstandingQuotes, bool DeductCashDeposits,
                bool DeductCreditMemos, bool PackingChargeInHandling, bool PackingChargeUseQuantity)
        {
            // The stored procedure makes the credit decision. The initial true is overwritten on
            // every path that reaches the return, because a failing ExecuteNonQuery throws instead
            // of returning.
            bool exceedsCreditLimit = true;

            using (SqlConnection connection = new SqlConnection(this.sDataBaseLocation))
            {
                connection.Open();
                using (SqlCommand command = new SqlCommand("WillQuoteExceedCreditLimit", connection))
                {
                    command.CommandTimeout = CommandTimeOut;
                    command.CommandType = CommandType.StoredProcedure;

                    // All inputs are forwarded unchanged, and AddWithValue infers each SQL type
                    // from its CLR type: Guid as uniqueidentifier, bool as bit, double as float,
                    // decimal as decimal.
                    command.Parameters.AddWithValue("@QuoteID", QuoteID);
                    command.Parameters.AddWithValue("@CalculateQuoteInfoOnServer", CalculateQuoteInfoOnServer);
                    command.Parameters.AddWithValue("@QuotePrice", QuotePrice);
                    command.Parameters.AddWithValue("@CashDeposits", CashDeposits);
                    command.Parameters.AddWithValue("@ClientID", ClientID);
                    command.Parameters.AddWithValue("@CheckOutstandingQuotes", CheckOutstandingQuotes);
                    command.Parameters.AddWithValue("@DeductCashDeposits", DeductCashDeposits);
                    command.Parameters.AddWithValue("@DeductCreditMemos", DeductCreditMemos);
                    command.Parameters.AddWithValue("@PackingChargeInHandling", PackingChargeInHandling);
                    command.Parameters.AddWithValue("@PackingChargeUseQuantity", PackingChargeUseQuantity);

                    // The procedure sets this bit output parameter, and its Value can be read only
                    // after ExecuteNonQuery has run.
                    SqlParameter returnParam = new SqlParameter("@ExceedsCreditLimit", SqlDbType.Bit);
                    returnParam.Direction = ParameterDirection.Output;
                    command.Parameters.Add(returnParam);

                    command.ExecuteNonQuery();
                    exceedsCreditLimit = Convert.ToBoolean(returnParam.Value);
                }
            }
            return exceedsCreditLimit;
        }

        public override bool IsClientOnCreditHold(Guid clientID)
        {
			using (SqlConnection connection = GetSqlConnection())
			{
				using (SqlCommand command = CreateCommand(connection, "dbo.GetClientCreditHold", CommandType.StoredProcedure))
				{
					command.Parameters.AddWithValue("@ClientID", clientID);

					using (SqlDataReader reader = command.ExecuteReader())
					{
						// A client counts as on hold when the procedure returns at least one row;
						// the row's columns are never read, and an empty result gives false.
						return reader.Read();
					}
				}
			}
        }

		public override void AddHashCodeAuditRecord(Guid LineItemMasterID, string HashCode, string XML)
		{
			using (SqlConnection connection = new SqlConnection(sDataBaseLocation))
			{
				connection.Open();
				// A null note reaches the inner overload, which stores it as SQL NULL.
				AddHashCodeAuditRecord(LineItemMasterID, HashCode, XML, null, connection);
			}
		}

		/// <summary>
		/// Runs on the caller's open connection, and the caller keeps ownership of it. Date is
		/// filled by GetDate() on the server, so the timestamp follows the database clock, not the
		/// client's.
		/// </summary>
		internal void AddHashCodeAuditRecord(Guid LineItemMasterID, string HashCode, string XML, string note, SqlConnection pplusConn)
		{
			using (SqlCommand cmd = new SqlCommand(
					"insert into HashCodeAudit" +
					"\r\n\t\t                                (LineItemMasterID, HashCode, XML, Date, Note)" +
					"\r\n\t                                Values" +
					"\r\n\t\t                                (@LineItemMasterID, @HashCode, @XML, GetDate(), @Note)", pplusConn))
			{
				cmd.CommandType = CommandType.Text;
				cmd.CommandTimeout = CommandTimeOut;
				cmd.Parameters.AddWithValue("@LineItemMasterID", LineItemMasterID);
				// HashCode is explicitly typed as Char instead of taking the NVarChar type
				// AddWithValue would infer for a string.
				cmd.Parameters.Add(new SqlParameter("@HashCode", HashCode) {SqlDbType = SqlDbType.Char});
				cmd.Parameters.AddWithValue("@XML", XML);
				// Both null and empty notes are written as NULL, so an empty string is never
				// stored in Note.
				if (string.IsNullOrEmpty(note))
				{
					cmd.Parameters.AddWithValue("@Note", DBNull.Value);
				}
				else
				{
					cmd.Parameters.AddWithValue("@Note", note);
				}
				cmd.ExecuteNonQuery();
			}
		}

		public override void AddHashCodeAuditRecord(Guid LineItemMasterID, string HashCode, string XML, string Note)
		{
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();
				// Same as the three-argument overload but carries the caller's note into the
				// insert.
				AddHashCodeAuditRecord(LineItemMasterID, HashCode, XML, Note, pplusConn);
			}
		}

		public override LineItemMasterHashCodeAuditList GetLineItemMasterHashCodes(Guid LineItemMasterID)
		{
			LineItemMasterHashCodeAuditList hashCodes = new LineItemMasterHashCodeAuditList();

			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();
				using (SqlCommand cmd = new SqlCommand("GetLineItemMasterHashCodes", pplusConn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.CommandTimeout = CommandTimeOut;

					// Each returned row becomes one audit entry.
					cmd.Parameters.AddWithValue("@LineItemMasterID", LineItemMasterID);

					using (SqlDataReader reader = cmd.ExecuteReader())
					{
						while (reader.Read())
						{
							LineItemMasterHashCodeAudit hashCode = new LineItemMasterHashCodeAudit();
							// ID, HashCode and Date are cast directly, so these columns must be
							// non-NULL; only Note is checked for NULL.
							hashCode.ID = (int)reader["ID"];
							hashCode.HashCode = (string)reader["HashCode"];
							hashCode.Date = (DateTime)reader["Date"];
							if (reader["Note"] != DBNull.Value)
							{
								// The XML text is not loaded here; callers fetch it per entry by
								// passing ID to GetLineItemMasterHashCodeXML.
								hashCode.Note = (string)reader["Note"];
							}

							hashCodes.Add(hashCode);
						}
					}
				}
			}

			return hashCodes;
		}

		public override string GetLineItemMasterHashCodeXML(int ID)
		{
			// The method returns an empty string when no row has this ID.
			string xml = "";
			
			using (SqlConnection pplusConn = new SqlConnection())
			{
				pplusConn.ConnectionString = sDataBaseLocation;
				pplusConn.Open();
				using (SqlCommand cmd = new SqlCommand("GetLineItemMasterHashCodeXML", pplusConn))
				{
					cmd.CommandType = CommandType.StoredProcedure;
					cmd.CommandTimeout = CommandTimeOut;

					cmd.Parameters.AddWithValue("@ID", ID);

					using (SqlDataReader reader = cmd.ExecuteReader())
					{
						if (reader.Read())
						{
							// Only the first column of the first row is used.
							xml = reader.GetString(0);
						}
					}
				}
			}

			return xml;
		}

		public override LineItemMasterLimitedList GetLimitedLineItemMasterInfo(string QuoteNumber)
		{
			LineItemMasterLimitedList lims = new LineItemMasterLimitedList();
			// The quote number is first resolved to its ID. When GetQuoteID returns Guid.Empty,
			// the line item query is skipped and an empty list is returned.
			Guid gQuoteID = GetQuoteID(QuoteNumber);
			if (gQuoteID != Guid.Empty)
			{
				using (SqlConnection connection = new SqlConnection())
				{
					connection.ConnectionString = sDataBaseLocation;
					connection.Open();

					using (SqlCommand command = new SqlCommand(
							"GetLimitedLineItemMasterInfo", connection))
					{
						command.CommandType = CommandType.StoredProcedure;
						command.CommandTimeout = CommandTimeOut;
						command.Parameters.AddWithValue("@QuoteID", gQuoteID);
						using (SqlDataReader reader = command.ExecuteReader())
						{
							while (reader.Read())
							{
								// Only LineItemMasterID and LineNumber are filled for each row.
								LineItemMasterLimited lim = new LineItemMasterLimited();
								lim.LineItemMasterID = (Guid)reader["LineItemMasterID"];
								lim.LineNumber = (int)reader["LineNumber"];
								lims.Add(lim);
							}
						}
					}
				}
			}

			return lims;
		}

		public override BraberenView GetDefaultBraberenView(BraberenViewTypes type, int userDefaultView)
		{
			BraberenView view = null;
			// userDefaultView of -1 skips the database and goes straight to the built-in default
			// view below. Any other value of 0 or less, including values below -1, loads only
			// views flagged IsDefault.
			if(userDefaultView != -1)
			{
				using (var connection = new SqlConnection(sDataBaseLocation))
				{
					connection.Open();
                    string cmdText;
                    // A positive ID asks for that view together with all default views of the
                    // type, so the default still turns up if the user's view no longer exists.
                    if(userDefaultView > 0) {
                        cmdText = "SELECT BrabeRenView.* from braberenview where Type = @Type and (ViewID = @ViewID or IsDefault = 1)";
                    }
                    else {
                        cmdText = "SELECT BrabeRenView.* from braberenview where Type = @Type and IsDefault = 1";
                    }
					SqlCommand command = new SqlCommand(cmdText, connection);
					command.CommandType = CommandType.Text;
					// The enum is passed as its integer value and cast back from the Type column
					// at read time.
					command.Parameters.AddWithValue("@Type", Convert.ToInt32(type));
                    if(userDefaultView > 0)
    					command.Parameters.AddWithValue("@ViewID", userDefaultView);
					using (SqlDataReader reader = command.ExecuteReader())
					{
						var list = new BraberenViewList();
						while (reader.Read())
						{
							view = new BraberenView();
							view.ViewID = Convert.ToInt32(reader["ViewID"]);
							view.Name = (string)reader["Name"];
							view.Description = (string)reader["Description"];
							view.IsDefault = Convert.ToBoolean(reader["IsDefault"]);
							view.GroupChildren = Convert.ToBoolean(reader["GroupChildren"]);
							view.BraberenViewType = (BraberenViewTypes)Convert.ToInt32(reader["Type"]);
							// DefinitionXML is deserialized into the view's field list.
							view.Fields.LoadSerialization((string)reader["DefinitionXML"]);
							list.Add(view);
						}

						// Example: userDefaultView 7, and the rows returned are default view 2 and
						// view 7; the list holds two views and the loop picks 7. With one row,
						// that row is used. With several rows and no match, view stays the last
						// row read.
						if (list.Count > 1)
						{
							foreach (BraberenView v in list)
							{
								if (v.ViewID == userDefaultView)
								{
									view = v;
									break;
								}
							}
						}
						
						reader.Close();
					}

					connection.Close();
				}
			}

			// This fallback covers userDefaultView of -1 and also any query that returned no rows.
			if (view == null)
			{
				view = BraberenView.CreateDefaultView(type);
			}

			return view;
		}

		public override ProjectGridDisplayQuoteInfo GetProjectGridDisplayQuoteInfo(DisplayFieldMetaDataList metaData, Guid quoteID)
		{
			// The false flag is passed through to LoadQuoteDisplayInfo. Only the first entry is
			// returned, or null when the list is empty.
			ProjectGridDisplayQuoteInfoList qiList = LoadQuoteDisplayInfo(metaData, quoteID, false);
			if (qiList.Count > 0)
			{
				return qiList[0];
			}
			else 
			{
				return null;
			}
		}

		public override BraberenViewDBList GetAllBraberenViews(bool includeDefinitionXML)
		{
			BraberenViewDBList views = new BraberenViewDBList();

			using (SqlConnection connection = GetSqlConnection())
			{
				SqlCommand command = new SqlCommand("dbo.GetAllBraberenViews", connection);
				command.CommandType = CommandType.StoredProcedure;
				// The flag is sent as 0 or 1. DefinitionXML is read only when requested, so the
				// result set need not include that column otherwise.
				command.Parameters.AddWithValue("@IncludeDefinitionXML", Convert.ToInt32(includeDefinitionXML));
				using (SqlDataReader reader = command.ExecuteReader())
				{
					while (reader.Read())
					{
						BraberenViewDB view = new BraberenViewDB();
						view.ViewID = Convert.ToInt32(reader["ViewID"]);
						view.Name = (string)reader["Name"];
						view.Description = (string)reader["Description"];
						view.BraberenViewType = (BraberenViewTypes)Convert.ToInt32(reader["Type"]);
						view.IsDefault = Convert.ToBoolean(reader["IsDefault"]);
						view.GroupChildren = Convert.ToBoolean(reader["GroupChildren"]);
						if (includeDefinitionXML)
						{
							view.DefinitionXML = (string)reader["DefinitionXML"];
						}
						views.Add(view);
					}
					reader.Close();
				}
			}

			return views;
		}

		public override BraberenViewDB GetBraberenView(int id)
		{
			// The method returns null when no view has this ID.
			BraberenViewDB view = null;

			using (SqlConnection connection = GetSqlConnection())
			{
				SqlCommand command = new SqlCommand("dbo.GetBraberenView", connection);
				command.CommandType = CommandType.StoredProcedure;
				command.Parameters.AddWithValue("@ViewID", id);
				using (SqlDataReader reader = command.ExecuteReader())
				{
					if (reader.Read())
					{
						view = new BraberenViewDB();
						view.ViewID = Convert.ToInt32(reader["ViewID"]);
						view.Name = (string)reader["Name"];
						view.Description = (string)reader["Description"];
						view.BraberenViewType = (BraberenViewTypes)Convert.ToInt32(reader["Type"]);
						view.IsDefault = Convert.ToBoolean(reader["IsDefault"]);
						view.GroupChildren = Convert.ToBoolean(reader["GroupChildren"]);
						view.DefinitionXML = (string)reader["DefinitionXML"];
					}
					reader.Close();
				}
			}

			return view;
		}

		public override int SaveBraberenView(BraberenViewDB view)
		{
			int viewID = 0;

			using (SqlConnection connection = GetSqlConnection())
			{
				SqlCommand command = new SqlCommand("dbo.SaveBraberenView", connection);
				command.CommandType = CommandType.StoredProcedure;
				command.Parameters.AddWithValue("@ViewID", view.ViewID);
				command.Parameters.AddWithValue("@Name", view.Name);
				command.Parameters.AddWithValue("@Description", view.Description);
				command.Parameters.AddWithValue("@DefinitionXML", view.DefinitionXML);
				// Type and both flags are sent as Int16 values.
				command.Parameters.AddWithValue("@Type", Convert.ToInt16(view.BraberenViewType));
				command.Parameters.AddWithValue("@IsDefault", Convert.ToInt16(view.IsDefault));
				command.Parameters.AddWithValue("@GroupChildren", Convert.ToInt16(view.GroupChildren));

				// return the view id
				object objViewID = command.ExecuteScalar();
				// A missing or NULL scalar leaves viewID at 0, which the caller gets back in place
				// of an ID.
				if (objViewID != null && objViewID != DBNull.Value)
				{
					viewID = Convert.ToInt32(objViewID);
				}
				// The user update stamp runs only after the save has completed without throwing.
				UpdateUsersLastServerUpdate(connection);
			}

			return viewID;
		}

		public override void SetBraberenviewDefaultFlag(int id, BraberenViewTypes type, bool isDefault)
		{
			using (SqlConnection connection = GetSqlConnection())
			{
				SqlCommand command = new SqlCommand("dbo.SetBraberenViewAsDefault", connection);
				command.CommandType = CommandType.StoredProcedure;
				command.Parameters.AddWithValue("@ViewID", id);
				command.Parameters.AddWithValue("@ViewType", Convert.ToInt32(type));
				// Passes the view's type along with its ID; what other views of that type undergo
				// is left to the stored procedure.
				command.Parameters.AddWithValue("@Default", Convert.ToBoolean(isDefault));
				command.ExecuteNonQuery();
				UpdateUsersLastServerUpdate(connection);
			}
		}

		public override void DeleteBraberenview(int id)
		{
			using (SqlConnection connection = GetSqlConnection())
			{
				SqlCommand command = new SqlCommand("dbo.DeleteBraberenView", connection);
				command.CommandType = CommandType.StoredProcedure;
				command.Parameters.AddWithValue("@ViewID", id);
				command.ExecuteNonQuery();
				// The update stamp runs on the same connection right after the delete.
				UpdateUsersLastServerUpdate(connection);
			}
		}

		//------------------------------------------------------------------------------------------
		public override bool QuoteHasMissingData(Guid QuoteID)
		{
			// The method always returns false without touching the database.
			return false;
		}

		//------------------------------------------------------------------------------------------
		/// <summary>
		/// Marks the given quote as having no manufacturer lines
		/// </summary>
		/// <param name="gQuoteID"></param>
		public override void QuoteHasNoManufacturerLines(Guid gQuoteID)
		{
			using (SqlConnection connection = new SqlConnection())
			{
				connection.ConnectionString = this.sDataBaseLocation;
				connection.Open();
				// No CommandTimeout is set here, so SqlCommand's default of 30 seconds applies,
				// unlike the methods that use CommandTimeOut.
				using (SqlCommand command = new SqlCommand("QuoteHasNoManufacturerLines", connection))
				{
					command.CommandType = CommandType.StoredProcedure;
					command.Parameters.AddWithValue("@QuoteID", gQuoteID);
					command.ExecuteNonQuery();
				}
			}
		}
		/// <summary>
		/// Uses the caller's open connection. Edit mode returns every row, deactivated ones
		/// included. Otherwise deactivated rows are dropped, internal users lose external-only rows
		/// and external users lose internal-only rows. NULL flags count as false in every filter.
		/// </summary>
		private QuoteHeaderExpandableFieldList GetQuoteHeaderExpandableFields(bool InternalUser, bool EditMode, SqlConnection pplusConn)
		{
			QuoteHeaderExpandableFieldList expFields = new QuoteHeaderExpandableFieldList();
			string cmdText = "";
			if (EditMode)
			{
				cmdText = "SELECT * FROM QuoteHeaderExpandableFields";
			}
			else
			{
				if (InternalUser)
				{
					cmdText = "SELECT * FROM QuoteHeaderExpandableFields WHERE (IsDeactivated IS NULL OR IsDeactivated = 0) AND (IsExternalOnly IS NULL OR IsExternalOnly = 0)";
				}
				else //external
				{
					cmdText = "SELECT * FROM QuoteHeaderExpandableFields WHERE (IsDeactivated IS NULL OR IsDeactivated = 0) AND (IsInternalOnly IS NULL OR IsInternalOnly = 0)";
				}
			}

			SqlCommand cmd = new SqlCommand(cmdText, pplusConn);
			cmd.CommandType = CommandType.Text;

			using (SqlDataReader reader = cmd.ExecuteReader())
			{
				while (reader.Read())
				{
					QuoteHeaderExpandableField expField = new QuoteHeaderExpandableField();
					expField.ID = (int)reader["ID"];

					// When a column is NULL, the property is left at whatever default
					// QuoteHeaderExpandableField gives it.
					if (reader["FieldValue"] != DBNull.Value)
					{
						expField.Value = reader["FieldValue"].ToString();
					}

					if (reader["Description"] != DBNull.Value)
					{
						expField.Description = reader["Description"].ToString();
					}

					if (reader["IsDeactivated"] != DBNull.Value)
					{
						// Active is stored inverted, as IsDeactivated.
						expField.Active = !(bool)reader["IsDeactivated"];
					}

					if (reader["IsInternalOnly"] != DBNull.Value)
					{
						expField.InternalOnly = (bool)reader["IsInternalOnly"];
					}

					if (reader["IsExternalOnly"] != DBNull.Value)
					{
						expField.ExternalOnly = (bool)reader["IsExternalOnly"];
					}

					expFields.Add(expField);
				}
			}

			return expFields;
		}

		public override QuoteHeaderExpandableFieldList GetQuoteHeaderExpandableFields(bool InternalUser, bool EditMode)
		{
			using (SqlConnection connection = GetSqlConnection())
			{
				// The connection is disposed once the private overload has read every row into the
				// list.
				return GetQuoteHeaderExpandableFields(InternalUser, EditMode, connection);
			}
		}

		public override string GetQuoteHeaderExpandableFieldValueByID(int ID, bool includeTitle)
		{
			// Example: FieldValue "A1" and Description "Steel" with includeTitle give "A1 -
			// Steel". A NULL FieldValue gives " - Steel", a NULL Description gives "A1 - ", and a
			// missing row gives "".
			string val = "";
			using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
			{
				pplusConn.Open();

				using (SqlCommand cmd = new SqlCommand("SELECT FieldValue, Description FROM QuoteHeaderExpandableFields WHERE ID = @ID", pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@ID", ID);

					using (SqlDataReader reader = cmd.ExecuteReader())
					{
						if (reader.Read())
						{
							if (reader["FieldValue"]!=DBNull.Value)
							{
								val = reader["FieldValue"].ToString();
							}

							if (includeTitle)
							{
								val = val + " - " + reader["Description"].ToString();
							}
						}
					}
				}
			}
			return val;
		}

		public override void DeleteQuoteHeaderExpandableField(int ID)
		{
			using (SqlConnection pplusConn = new SqlConnection(sDataBaseLocation))
			{
				pplusConn.Open();
				// Deletion is soft: the row remains with IsDeactivated set, so edit mode still
				// lists it and the other modes leave it out.
				using (SqlCommand cmd = new SqlCommand("UPDATE QuoteHeaderExpandableFields SET IsDeactivated = 1 WHERE ID = @ID", pplusConn))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@ID", ID);
					cmd.ExecuteNonQuery();
				}
			}
		}
	}
}
