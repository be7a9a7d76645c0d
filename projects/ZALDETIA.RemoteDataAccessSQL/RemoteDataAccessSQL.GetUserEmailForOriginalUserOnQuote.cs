/*
 * Reads and writes user, quote and preference rows in a SQL Server database through ADO.NET, with
 * each public method either opening its own connection from a stored connection string or sharing
 * one from GetSqlConnection across several private helpers. GetUserPreferences gathers
 * configurator settings, pricing values and two discount-code lists over one connection, and
 * SaveQuotePrefs and SaveUserDiscountCodes write the same data back for the instance's UserID. The
 * pricing values are stored as invariant-culture strings, so the save and load paths must keep
 * using the same culture to round-trip. SetQuoteStatus chains into SetLastUpdateTime, which in
 * turn writes a quote history entry on its own connection.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Text;
using System.Linq;

using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;
using TormeVex.Preferences;
using ZALDETIA.IDataAccess;
using WeltaRia;


namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
	{
	  #region IDataAccessable Members

		/// <summary>
		/// Joins the quote to the user who owns it and returns that user's e-mail, or an empty
		/// string when the quote is unknown, the user's Status is non-zero, or the e-mail column is
		/// null.
		/// </summary>
		public override string GetUserEmailForOriginalUserOnQuote(Guid QuoteID)
		{
			string sReturn = "";

			using (var oConn = new SqlConnection())
			{
				oConn.ConnectionString = sDataBaseLocation;
				oConn.Open();
				using (var command = new SqlCommand("SELECT Users.eMail" + @"
                              FROM Users WITH (NOLOCK)
                              INNER JOIN Quotes WITH (NOLOCK) ON Quotes.UserID = Users.UserID
                              WHERE Quotes.QuoteID = @QuoteID
                              AND ISNULL(Users.Status, 0) = 0",
					oConn))
				{
					command.CommandTimeout = CommandTimeOut;
					command.CommandType = CommandType.Text;
					command.Parameters.AddWithValue("QuoteID", QuoteID);
					using (var reader = command.ExecuteReader())
					{
						// Only the first row is read; the IsDBNull check keeps GetString from
						// throwing on a null e-mail.
						if (reader.Read() && reader.IsDBNull(0) == false)
						{
							sReturn = reader.GetString(0);
						}
						reader.Close();
						oConn.Close();
						return sReturn;
					}
				}
			}
		}

		/// <summary>
		/// Same lookup as the quote-based overload but keyed directly on UserID; users with a
		/// non-zero Status count as not found and yield an empty string.
		/// </summary>
		public override string GetUserEmail(Guid UserID)
		{
			string sReturn = "";

			using (var oConn = new SqlConnection())
			{
				oConn.ConnectionString = sDataBaseLocation;
				oConn.Open();
				using (var command = new SqlCommand("SELECT eMail FROM Users WHERE UserID = @UserID " + "AND ISNULL(Status, 0) = 0",
					oConn))
				{
					command.CommandTimeout = CommandTimeOut;
					command.CommandType = CommandType.Text;
					command.Parameters.AddWithValue("UserID", UserID);
					using (var reader = command.ExecuteReader())
					{
						if (reader.Read() && reader.IsDBNull(0) == false)
						{
							sReturn = reader.GetString(0);
						}
						reader.Close();
						oConn.Close();
						return sReturn;
					}
				}
			}
		}

		/// <summary>
		/// Looks a user up by name rather than by ID and returns an empty string when no active row
		/// or no non-null e-mail is found.
		/// </summary>
		public override string GetUserEmail(string UserName)
		{
			string sReturn = string.Empty;

			using (var oConn = new SqlConnection())
			{
				oConn.ConnectionString = sDataBaseLocation;
				oConn.Open();
				using (var command = new SqlCommand("SELECT eMail FROM Users WHERE UserName = @UserName " + "AND ISNULL(Status,0) = 0",
					oConn))
				{
					command.CommandTimeout = CommandTimeOut;
					command.CommandType = CommandType.Text;
					// The parameter type comes from GetVarCharType for this connection string and
					// is capped at 50 characters; a null name is sent as an empty string so the
					// query still runs and simply matches nothing.
					command.Parameters.Add("@UserName", ParadigmPlus.DetermineI18NStatus.GetVarCharType(sDataBaseLocation), 50).Value =
					UserName ?? string.Empty;
					using (var reader = command.ExecuteReader())
					{
						// All rows are read and each non-null e-mail overwrites the last, so if
						// two active users share a name the last row returned wins.
						while (reader.Read())
						{
							if (reader[0] != System.DBNull.Value)
							{
								sReturn = reader.GetString(0);
							}
						}
						reader.Close();
						oConn.Close();
						return sReturn;
					}
				}
			}
		}

		/// <summary>
		/// Uses m_sFENMEROConnectionNoEnlist rather than sDataBaseLocation, so this lookup runs on
		/// a separate connection string from the other user queries in this class.
		/// </summary>
		public override string GetUserName(Guid UserID)
		{
			string sRetVal = null;
			using (SqlConnection conn = new SqlConnection())
			{
				conn.ConnectionString = m_sFENMEROConnectionNoEnlist;
				conn.Open();
				sRetVal = GetUserName(UserID, conn);
				conn.Close();
			}
			return sRetVal;
		}

		/// <summary>
		/// Runs on a connection the caller has already opened and leaves it open, so the caller
		/// owns its lifetime; returns an empty string when no row matches and does not filter on
		/// Status.
		/// </summary>
		private string GetUserName(Guid UserID, SqlConnection pplusConn)
		{
			SqlDataReader reader;
			string sRetVal = "";

			SqlCommand command = new SqlCommand("Select UserName from Users where UserID = @UserID",
				pplusConn);
			SqlParameter parm = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
			parm.Value = UserID;
			command.Parameters.Add(parm);
			command.CommandTimeout = CommandTimeOut;
			command.CommandType = CommandType.Text;
			reader = command.ExecuteReader();
			if (reader.Read())
			{
				sRetVal = reader.GetString(0);
			}
			reader.Close();
			return sRetVal;
		}

		/// <summary>
		/// ExecuteScalar yields null when no row matches, so an unknown name returns Guid.Empty;
		/// the connection is opened only after the command is built.
		/// </summary>
		public override Guid GetUserID(string userName)
		{
			Guid retVal = Guid.Empty;

			using (var conn = new SqlConnection(sDataBaseLocation))
			{
				using (var command = new SqlCommand("SELECT UserID FROM Users WHERE UserName = @UserName", conn))
				{
					command.Parameters.AddWithValue("@UserName", userName);

					conn.Open();
					var result = command.ExecuteScalar();
					if (result != null)
					{ retVal = (Guid)result; }
				}
			}

			return retVal;
		}

		/// <summary>
		/// Reads first and last name for UserID and joins them; for example "Ann" and "Lee" give
		/// "Lee, Ann" when lastNameFirst is true and "Ann Lee" otherwise, and no matching row gives
		/// an empty string.
		/// </summary>
		private string GetFullUserName(Guid UserID, bool lastNameFirst)
		{
			//By default format is firstname lastname.  If lastNameFirst is true then
			//user name is returned as lastname, firstname
			string sRetVal = "";

			string sSQL = "Select userFirstName, userLastName from Users where UserID = @UserID";

			using (var pplusConn = GetSqlConnection())
			{
				using (var command = new SqlCommand(sSQL, pplusConn))
				{
					SqlParameter parm = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
					parm.Value = UserID;
					command.Parameters.Add(parm);
					command.CommandTimeout = CommandTimeOut;
					command.CommandType = CommandType.Text;
					using (var reader = command.ExecuteReader())
					{
						if (reader.Read())
						{
							// Both columns are read with GetString, which throws on a null first
							// or last name.
							sRetVal = reader.GetString(0);
							string last = reader.GetString(1);

							if (lastNameFirst)
							{
								sRetVal = last + ", " + sRetVal;
							}
							else
							{
								sRetVal = sRetVal + (" ") + last;
							}
						}
					}
				}
			}

			return sRetVal;
		}

		/// <summary>
		/// Returns the stored Salt bytes for the user on a connection the caller supplies and keeps
		/// open, or null when no row exists or the column is not a byte array, such as DBNull.
		/// </summary>
		public static byte[] GetSavedSaltForUser(Guid UserID, SqlConnection pplusConn)
		{
			using (var command = new SqlCommand("SELECT Salt " + "FROM Users " + "WHERE userid = @UserId;", pplusConn))
			{
				command.Parameters.Add(new SqlParameter("UserId", UserID));
				using (var reader = command.ExecuteReader())
				{
					if (reader.Read() && reader["Salt"] is byte[] == true)
					{
						return (byte[])(reader["Salt"]);
					}
				}
			}

			return null;
		}

		/// <summary>
		/// Same as the ID-based overload but matched on UserName; when several rows share the name
		/// only the first row read is considered.
		/// </summary>
		public static byte[] GetSavedSaltForUser(string UserName, SqlConnection pplusConn)
		{
			using (var command = new SqlCommand("SELECT Salt " + "FROM Users " + "WHERE UserName = @UserName;", pplusConn))
			{
				command.Parameters.Add(new SqlParameter("UserName", UserName));
				using (var reader = command.ExecuteReader())
				{
					if (reader.Read() && reader["Salt"] is byte[] == true)
					{
						return (byte[])(reader["Salt"]);
					}
				}
			}

			return null;
		}

		/// <summary>
		/// Upserts or stores pricing preferences for the instance's UserID through the
		/// SaveUserPricingPreferences stored procedure.
		/// </summary>
		public override void SaveQuotePrefs(float marginAmt, float marginPct, double tax1, double tax2,
			float freightPct, float freightAmt, float laborAmt, float laborPct,
			bool freightTaxable, bool laborTaxable, float cpcMarginAmt,
			float cpcMarginPct, Quotation.MarkupTypes pricingType, string disclaimer)
		{
      // The lock serializes concurrent saves that share m_oLockObject.
      lock (m_oLockObject)
      {
        using (var sqlConnection = GetSqlConnection())
        {
          using (var sqlCommand = new SqlCommand("SaveUserPricingPreferences", sqlConnection))
          {
            sqlCommand.CommandType = CommandType.StoredProcedure;

            sqlCommand.Parameters.AddWithValue("@UserID", UserID);

            // Numbers are sent as invariant-culture text so the decimal separator is always a dot;
            // GetUserPreferencesPricing parses them back with the same culture, and changing
            // either side alone would misread values such as 12.5 on a comma-decimal machine.
            sqlCommand.Parameters.AddWithValue("@MarginAmount", marginAmt.ToString(CultureInfo.InvariantCulture));
            sqlCommand.Parameters.AddWithValue("@MarginPercent", marginPct.ToString(CultureInfo.InvariantCulture));
            sqlCommand.Parameters.AddWithValue("@Tax1", tax1.ToString(CultureInfo.InvariantCulture));
            sqlCommand.Parameters.AddWithValue("@Tax2", tax2.ToString(CultureInfo.InvariantCulture));
            sqlCommand.Parameters.AddWithValue("@FreightPercent", freightPct.ToString(CultureInfo.InvariantCulture));
            sqlCommand.Parameters.AddWithValue("@FreightAmount", freightAmt.ToString(CultureInfo.InvariantCulture));
            sqlCommand.Parameters.AddWithValue("@LaborAmount", laborAmt.ToString(CultureInfo.InvariantCulture));
            sqlCommand.Parameters.AddWithValue("@LaborPercent", laborPct.ToString(CultureInfo.InvariantCulture));
            sqlCommand.Parameters.AddWithValue("@FreightTaxable", freightTaxable);
            sqlCommand.Parameters.AddWithValue("@LaborTaxable", laborTaxable);
            sqlCommand.Parameters.AddWithValue("@CPCMarginAmount", cpcMarginAmt.ToString(CultureInfo.InvariantCulture));
            sqlCommand.Parameters.AddWithValue("@CPCMarginPercent", cpcMarginPct.ToString(CultureInfo.InvariantCulture));
            // The enum goes through AddWithValue as its numeric value, which
            // GetUserPreferencesPricing reads back with Convert.ToInt32.
            sqlCommand.Parameters.AddWithValue("@PricingType", pricingType);
            sqlCommand.Parameters.AddWithValue("@Disclaimer", disclaimer);

            sqlCommand.ExecuteNonQuery();
          }
        }
			}
		}

		/// <summary>
		/// Builds a QuotingPreferences object from four reads on one shared connection:
		/// configurator settings, pricing, discount codes and customer list price codes.
		/// </summary>
		public override QuotingPreferences GetUserPreferences()
		{
			QuotingPreferences userPrefs = new QuotingPreferences();
      // Do NOT initialize these to anything other than zero or empty - UpdatePreferences works off of them
      float marginAmt = 0.0f;
			float marginPct = 0.0f;
			float cpcMarginAmt = 0.0f;
			float cpcMarginPct = 0.0f;
			double tax1 = 0.0d;
			double tax2 = 0.0d;
			float freightPct = 0.0f;
			float freightAmt = 0.0f;
			float laborAmt = 0.0f;
			float laborPct = 0.0f;
			bool freightTaxable = false;
			bool laborTaxable = false;
			string disclaimer = string.Empty;
			// StandardCost is the value kept when no pricing row exists or its PricingType is
			// null.
			Quotation.MarkupTypes markupType = Quotation.MarkupTypes.StandardCost;

			using (var braberenConnection = GetSqlConnection())
			{
				userPrefs.ConfiguratorPreferences = GetUserPreferencesAll(braberenConnection);
				// Pricing values arrive through ref locals and are copied onto userPrefs after the
				// connection is disposed.
				GetUserPreferencesPricing(ref marginAmt, ref marginPct, ref tax1, ref tax2, ref freightPct, ref freightAmt, ref laborAmt, ref laborPct, ref freightTaxable, ref laborTaxable, ref cpcMarginAmt, ref cpcMarginPct, ref markupType, ref disclaimer, braberenConnection);
				userPrefs.DiscountCodes = GetUserDiscountCodes(DiscountCodesContext.DiscountCode, braberenConnection);
        userPrefs.CustomerListPriceCodes = GetUserDiscountCodes(DiscountCodesContext.CustomerListPriceCodes, braberenConnection);
			}
			userPrefs.MarginAmt = marginAmt;
			userPrefs.MarginPct = marginPct;
			userPrefs.Tax1 = tax1;
			userPrefs.Tax2 = tax2;
			userPrefs.FreightPct = freightPct;
			userPrefs.FreightAmt = freightAmt;
			userPrefs.LaborAmt = laborAmt;
			userPrefs.LaborPct = laborPct;
			userPrefs.FreightTaxable = freightTaxable;
			userPrefs.LaborTaxable = laborTaxable;
			userPrefs.CPCMarkupAmt = cpcMarginAmt;
			userPrefs.CPCMarkupPct = cpcMarginPct;
			userPrefs.MarkupType = markupType;
			userPrefs.Disclaimer = disclaimer;
			return userPrefs;
		}

	  private DiscountCodeList GetUserDiscountCodes(DiscountCodesContext DiscountCodesContext, SqlConnection pplusConn)
		{
			DiscountCodeList theList = new DiscountCodeList();
      // Only CustomerListPriceCodes selects the customer list table; every other context value
      // falls back to UsersToDiscountCodes.
      string strModuleName = DiscountCodesContext == DiscountCodesContext.CustomerListPriceCodes ? "UsersToCustomerListPriceCodes" : "UsersToDiscountCodes";

      StringBuilder str = new StringBuilder();
			str.Append("SELECT ");
			str.Append(strModuleName);
			// DiscountCodeID and Percentage are qualified with the link table name because
			// DiscountCodeID exists in both joined tables.
			str.Append(".DiscountCodeID,");
			str.Append(strModuleName);
			str.Append(".Percentage,DiscountCodes.Name,DiscountCodes.BrandID, DiscountCodes.AutoGenerated FROM ");
			str.Append(strModuleName + " WITH (NOLOCK)");
			str.Append(" INNER JOIN DiscountCodes WITH (NOLOCK) ON ");
			str.Append(strModuleName);
			str.Append(".DiscountCodeID = DiscountCodes.DiscountCodeID where UserID = @UserID");
		
			using (var command = new SqlCommand(str.ToString(), pplusConn))
			{
				command.CommandType = CommandType.Text;
				command.Parameters.AddWithValue("@UserID", UserID);
				using (var reader = command.ExecuteReader())
				{
					while (reader.Read())
					{
						DiscountCode code = new DiscountCode();
						code.ID = (Guid)reader["DiscountCodeID"];
						code.Name = (string)reader["Name"];
						if (reader["Percentage"] != System.DBNull.Value)
							code.Percent = (System.Convert.ToDouble(reader["Percentage"]));
						if (reader["BrandID"] != System.DBNull.Value)
							code.BrandID = int.Parse(reader["BrandID"].ToString());
						if (reader["AutoGenerated"] != System.DBNull.Value)
							code.AutoGenerated = (DiscountCode.AutoGeneratedTypes)(Enum.Parse(typeof(DiscountCode.AutoGeneratedTypes), reader["AutoGenerated"].ToString()));
						theList.Add(code);
					}
				}
			}
			return theList;
		}

		/// <summary>
		/// Reads at most one UserPricingPreferences row for UserID on the caller's open connection
		/// and overwrites only the ref arguments whose columns are not null.
		/// </summary>
		private void GetUserPreferencesPricing(ref float marginAmt, ref float marginPct, ref double tax1,
			ref double tax2, ref float freightPct, ref float freightAmt,
			ref float laborAmt, ref float laborPct, ref bool freightTaxable,
			ref bool laborTaxable, ref float cpcMarginAmt, ref float cpcMarginPct, 
			ref Quotation.MarkupTypes pricingType, ref string disclaimer,
			SqlConnection braberenConnection)
		{
			using (var command = new SqlCommand("SELECT * FROM UserPricingPreferences WHERE UserID = @UserID",
				braberenConnection))
			{
				command.CommandType = CommandType.Text;
				command.Parameters.AddWithValue("@UserID", UserID);
				using (var reader = command.ExecuteReader())
				{
					if (reader.Read())
					{
						// A column that is null keeps the caller's starting value, which is why
						// GetUserPreferences initialises the locals before calling this.
						if (reader["MarginAmount"] != System.DBNull.Value)
							marginAmt = System.Single.Parse(reader["MarginAmount"].ToString(), CultureInfo.InvariantCulture);

						if (reader["MarginPercent"] != System.DBNull.Value)
							marginPct = System.Single.Parse(reader["MarginPercent"].ToString(), CultureInfo.InvariantCulture);

						if (reader["Tax1"] != System.DBNull.Value)
							tax1 = System.Double.Parse(reader["Tax1"].ToString(), CultureInfo.InvariantCulture);

						if (reader["Tax2"] != System.DBNull.Value)
							tax2 = System.Double.Parse(reader["Tax2"].ToString(), CultureInfo.InvariantCulture);

						if (reader["FreightPercent"] != System.DBNull.Value)
							freightPct = System.Single.Parse(reader["FreightPercent"].ToString(), CultureInfo.InvariantCulture);

						if (reader["FreightAmount"] != System.DBNull.Value)
							freightAmt = System.Single.Parse(reader["FreightAmount"].ToString(), CultureInfo.InvariantCulture);

						if (reader["LaborAmount"] != System.DBNull.Value)
							laborAmt = System.Single.Parse(reader["LaborAmount"].ToString(), CultureInfo.InvariantCulture);

						if (reader["LaborPercent"] != System.DBNull.Value)
							laborPct = System.Single.Parse(reader["LaborPercent"].ToString(), CultureInfo.InvariantCulture);

						if (reader["FreightTaxable"] != System.DBNull.Value)
							freightTaxable = System.Convert.ToBoolean(reader["FreightTaxable"].ToString());

						if (reader["LaborTaxable"] != System.DBNull.Value)
							laborTaxable = System.Convert.ToBoolean(reader["LaborTaxable"].ToString());

						if (reader["CPCMarginAmount"] != System.DBNull.Value)
							cpcMarginAmt = System.Single.Parse(reader["CPCMarginAmount"].ToString(), CultureInfo.InvariantCulture);

						if (reader["CPCMarginPercent"] != System.DBNull.Value)
							cpcMarginPct = System.Single.Parse(reader["CPCMarginPercent"].ToString(), CultureInfo.InvariantCulture);

						if (reader["PricingType"] != System.DBNull.Value)
							pricingType = (Quotation.MarkupTypes)System.Convert.ToInt32(reader["PricingType"].ToString());

						if (reader["Disclaimer"] != System.DBNull.Value)
							disclaimer = reader["Disclaimer"].ToString();
					}
				}
			}
		}

		/// <summary>
		/// Replaces the user's whole set of codes in the table chosen by the context: every
		/// existing row for UserID is deleted, then each code in the list is inserted, all inside
		/// one transaction.
		/// </summary>
		public override void SaveUserDiscountCodes(DiscountCodeList discountCodes, DiscountCodesContext discountCodesContext)
		{
      string strTableName = discountCodesContext == DiscountCodesContext.CustomerListPriceCodes ? "UsersToCustomerListPriceCodes" : "UsersToDiscountCodes";
      DataSet userDataSet;
			DataRow userRow;

			using (var pplusConn = GetSqlConnection())
			using (var transaction = pplusConn.BeginTransaction())
			{
				// Table name comes only from the two fixed names above, so the concatenation
				// cannot carry outside text.
				using (var deleteCommand = new SqlCommand("DELETE FROM " + strTableName + " WHERE UserID = @UserID", pplusConn))
				{
					deleteCommand.Transaction = transaction;
					deleteCommand.CommandType = CommandType.Text;
					deleteCommand.Parameters.AddWithValue("@UserID", UserID);
					deleteCommand.ExecuteNonQuery();
				}

				// After the delete this select returns no rows; it is used for the table schema so
				// NewRow has the right columns and SqlCommandBuilder can derive an INSERT.
				using (var userDBAdapter = new SqlCommand("SELECT * FROM " + strTableName + " WHERE UserID = @UserID", pplusConn))
				{
					userDBAdapter.Transaction = transaction;
					userDBAdapter.CommandType = CommandType.Text;
					userDBAdapter.Parameters.AddWithValue("@UserID", UserID);
					using (var userAdapter = new SqlDataAdapter(userDBAdapter))
					{
            // The builder attaches itself to the adapter and supplies the insert command used by
            // Update, so it needs no variable.
            new SqlCommandBuilder(userAdapter);

						userDataSet = new DataSet();
						userAdapter.Fill(userDataSet, strTableName);

						// A null or empty list skips the inserts but the delete still commits,
						// leaving the user with no codes in that table.
						if (discountCodes != null && discountCodes.Count > 0)
						{
							foreach (DiscountCode discountCode in discountCodes)
							{
								userRow = userDataSet.Tables[strTableName].NewRow();
								userRow["UserID"] = UserID;
								userRow["DiscountCodeID"] = discountCode.ID;
								userRow["Percentage"] = discountCode.Percent;
								userDataSet.Tables[strTableName].Rows.Add(userRow);
							}

							userAdapter.Update(userDataSet, strTableName);
						}
					}
				}
				// If anything above throws, Commit is never reached and disposing the transaction
				// rolls the delete back.
				transaction.Commit();
			}
		}

		/// <summary>
		/// Reconciles the error log for one machine and user against the errors in info.QuoteInfo,
		/// marking stored errors that are no longer reported as resolved and inserting reported
		/// errors that are not stored yet.
		/// </summary>
		public override void SendUploadQuoteLoggingInfo(UploadQuoteErrorLoggingInfo info)
    {
			using (var conn = new SqlConnection(sDataBaseLocation))
			{
				conn.Open();

				using (var command = new SqlCommand())
				{
					command.Connection = conn;
					// ErrorStatus 1 marks an open error and 0 a resolved one, as the later UPDATE
					// and INSERT show.
					command.CommandText = "SELECT ErrorID, QuoteID, ErrorMessage FROM UploadQuoteErrorLogging "
            + "WHERE ErrorStatus = 1 AND MachineID = @MachineID AND UserID = @UserID";

					SqlParameter parm1 = new SqlParameter("@MachineID", SqlDbType.UniqueIdentifier);
          parm1.Value = info.MachineID;
          command.Parameters.Add(parm1);

          SqlParameter parm2 = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier);
          parm2.Value = info.UserID;
          command.Parameters.Add(parm2);

          command.CommandTimeout = CommandTimeOut;
		      command.CommandType = CommandType.Text;

          List<Guid> IDsToDelete = new List<Guid>();
          using (var reader = command.ExecuteReader())
          {
            while (reader.Read())
            {
              Guid QuoteID = (Guid)reader["QuoteID"];
              string ErrorMessage = (string)reader["ErrorMessage"];
              // For example, with open errors A and B stored and B and C reported, A is queued for
              // resolving, B is removed from info.QuoteInfo so it is not inserted again, and C is
              // left to be inserted.
              var item = info.QuoteInfo[QuoteID, ErrorMessage];
              if (item == null)
              {
                IDsToDelete.Add((Guid)reader["ErrorID"]);
              }
              else
              {
                info.QuoteInfo.Remove(item);
              }
            }
          }

          // Clearing lets the same command be reused for the UPDATE and INSERT, and lets parm1 and
          // parm2 be added again later.
          command.Parameters.Clear();

          // Remove all resolved errors
          if (IDsToDelete.Count > 0)
          {
            // One parameter per ID builds a list such as "IN (@ErrorID0,@ErrorID1,", and the
            // trailing comma is then swapped for the closing parenthesis.
            command.CommandText = "UPDATE UploadQuoteErrorLogging SET ErrorStatus = 0, LastUpdated = GETDATE() WHERE ErrorID IN (";
            int index = 0;
            foreach (Guid ID in IDsToDelete)
            {
              string parameterName = "@ErrorID" + index++;
              command.CommandText += parameterName + ",";
              command.Parameters.AddWithValue(parameterName, ID);
            }
            command.CommandText = command.CommandText.Remove(command.CommandText.Length - 1) + ")";
            command.ExecuteNonQuery();
            command.Parameters.Clear();
          }

          // Remove duplicates and insert new errors
          if (info.QuoteInfo.Count > 0)
          {
            // Whatever remains in info.QuoteInfo after the read loop is inserted as a new open
            // error with a server-generated ID and timestamp.
            command.CommandText = "INSERT INTO UploadQuoteErrorLogging "
              + "(ErrorID, QuoteID, QuoteName, ErrorStatus, ErrorMessage, MachineID, UserID, ApplicationVersion, LastUpdated) "
              + "VALUES (NEWID(), @QuoteID, @QuoteName, @ErrorStatus, @ErrorMessage, @MachineID, @UserID, @ApplicationVersion, GETDATE())";

            command.Parameters.Add(new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier)); // QuoteID from info.QuoteInfo[].ID
            command.Parameters.Add(new SqlParameter("@QuoteName", SqlDbType.NVarChar)); // QuoteName from info.QuoteInfo[].Name
            command.Parameters.Add(new SqlParameter("@ErrorStatus", SqlDbType.TinyInt)); 
            command.Parameters.Add(new SqlParameter("@ErrorMessage", SqlDbType.NVarChar)); // ErrorMessage from info.QuoteInfo[].Value
            command.Parameters.Add(parm1);
            command.Parameters.Add(parm2);
            command.Parameters.Add(new SqlParameter("@ApplicationVersion", SqlDbType.NVarChar));

            // Parameters are created once and only their values change per quote, so each insert
            // reuses the same command.
            command.Parameters["@ErrorStatus"].Value = 1;
            command.Parameters["@ApplicationVersion"].Value = info.ApplicationVersion;

            foreach (NameGuidValue quote in (NameGuidValues)info.QuoteInfo)
            {
              command.Parameters["@QuoteID"].Value = quote.ID;
              command.Parameters["@QuoteName"].Value = quote.Name;
              command.Parameters["@ErrorMessage"].Value = quote.Value;
              command.ExecuteNonQuery();
            }
          }
				}
			}
		}

		/// <summary>
		/// Writes the status as its integer value, then calls SetLastUpdateTime with the time from
		/// GetServerTime, which also records a history entry.
		/// </summary>
		public override void SetQuoteStatus(Guid QuoteID, QuoteStatus status)
		{
			using (var sqlConnection = new SqlConnection())
			{
				sqlConnection.ConnectionString = sDataBaseLocation;
				sqlConnection.Open();

				using (var command = new SqlCommand("update quotes set status = @Status" +
					" where quoteid = @QuoteID", sqlConnection))
				{
					command.Parameters.AddWithValue("@Status", Convert.ToInt32(status));
					SqlParameter parm = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
					parm.Value = QuoteID;
					command.Parameters.Add(parm);
					command.CommandTimeout = CommandTimeOut;
					command.ExecuteNonQuery();
					// The connection is closed before SetLastUpdateTime runs, because that call
					// opens its own connection.
					sqlConnection.Close();
				}
			}
			SetLastUpdateTime(QuoteID, GetServerTime(), "SetQuoteStatus");
		}

		/// <summary>
		/// Sets the quote's lastserverupdate column and writes a history entry noting the new
		/// value; MinValue clears the column, MaxValue substitutes the time from GetServerTime, and
		/// any other value is stored as given. It returns true whenever it finishes; failures
		/// surface as exceptions.
		/// </summary>
		public override bool SetLastUpdateTime(Guid QuoteID, DateTime LastServerUpdate, string source = "Source not set")
		{
			SqlConnection sqlConnection = new SqlConnection();
			string SQLCommand;
			try
			{
				sqlConnection.ConnectionString = sDataBaseLocation;
				sqlConnection.Open();
				bool ValuePresent = true;
				System.DateTime loadedTime = System.DateTime.MinValue;
				if (LastServerUpdate == System.DateTime.MinValue)
				{
					SQLCommand = "update quotes set lastserverupdate = null where quoteid = @QuoteID";
					// No parameter is added on this path, so the history note shows loadedTime
					// still at MinValue, "0001-01-01 00:00:00".
					ValuePresent = false;
				}
				else if (LastServerUpdate == System.DateTime.MaxValue)
				{
					// Formatting and re-parsing to the second drops fractions, so 10:15:30.789 is
					// stored as 10:15:30.
					loadedTime = DateTime.ParseExact(GetServerTime().ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
					SQLCommand = "update quotes set lastserverupdate = @LastServerUpdate where quoteid = @QuoteID";
				}
				else
				{
					loadedTime = DateTime.ParseExact(LastServerUpdate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture);
					SQLCommand = "update quotes set lastserverupdate = @LastServerUpdate where quoteid = @QuoteID";
				}
				using (var command = new SqlCommand(SQLCommand, sqlConnection))
				{

					SqlParameter parm = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
					parm.Value = QuoteID;
					command.Parameters.Add(parm);

					if (ValuePresent)
					{
						SqlParameter parm1 = new SqlParameter("@LastServerUpdate", SqlDbType.DateTime);
						parm1.Value = loadedTime;
						command.Parameters.Add(parm1);
					}

					command.CommandTimeout = CommandTimeOut;
					command.ExecuteNonQuery();

					// output history
					HistoryEntry history = new HistoryEntry();
					history.QuoteID = QuoteID;
					// Sequence 0 and MinValue are passed to SaveQuoteHistory as given; its
					// handling of them is up to that method.
					history.Sequence = 0;
					history.ID = Guid.NewGuid();
					history.HistoryAction = TormeVex.Quotation.HistoryAction.UpdateMisc;
					history.Note = "Update LastServerUpdate: " + loadedTime.ToString("yyyy-MM-dd HH:mm:ss");
					// A null or empty source leaves AdditionalDetail unset.
					if (!string.IsNullOrEmpty(source))
					{
						history.AdditionalDetail = source;
					}

					SaveQuoteHistory(history, sqlConnection, DateTime.MinValue);

					sqlConnection.Close();
				}
			}
			finally
			{
				// The finally block disposes the connection even when the update or history write
				// throws, since it is not wrapped in a using.
				if (sqlConnection != null)
					sqlConnection.Dispose();
			}
			return true;
		}

		/// <summary>
		/// Stores the flag as an int, 1 for true and 0 for false, on the quote row; no history
		/// entry or last-update time is written.
		/// </summary>
		public override void SetQuoteChangedFlag(Guid QuoteID, bool Changed)
		{
			using (var sqlConnection = new SqlConnection())
			{
				sqlConnection.ConnectionString = sDataBaseLocation;
				sqlConnection.Open();
				using (var command = new SqlCommand("update quotes set QuoteChanged = @QuoteChanged where quoteid = @QuoteID",
					sqlConnection))
				{
					SqlParameter parm = new SqlParameter("@QuoteChanged", SqlDbType.Int);
					parm.Value = Convert.ToInt32(Changed);
					command.Parameters.Add(parm);
					parm = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
					parm.Value = QuoteID;
					command.Parameters.Add(parm);
					command.CommandTimeout = CommandTimeOut;
					command.ExecuteNonQuery();
					sqlConnection.Close();
				}
			}
		}
	  #endregion
	}
}
