/*
 * Saves and reads quote-related data in SQL Server. It writes a quote's order verification fields
 * through stored procedures and may then email the sales rep. It saves and loads custom setup
 * charges, optionally sending the saved values as a JSON sync message, and reads client shipping
 * addresses, client quotes and client summary details. Most methods open their own connection from
 * sDataBaseLocation or GetSqlConnection and dispose it before returning;
 * SaveCustomOrderVerificationFields instead uses the connection the caller passes in. In the
 * verification save, the stored email date is loaded before the save runs, and the email goes out
 * only after the save has completed.
 */
using TormeVex.Quotation;
using TormeVex;
using TormeVex.SeparationMode;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using TormeVex.NameValue;
using System.Data.SqlTypes;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Works in three steps. It decides whether a completion email is owed and records the
        /// result in VerificationCompleteEmailDate, saves every verification field, and then sends
        /// the email if one is owed. The email date written to the database is therefore either the
        /// existing one or the completion date, so a completion on a later day is what triggers a
        /// new email.
        /// </summary>
        private void SaveCustomOrderVerificationFields(clsQuotation quote, SqlConnection pplusConn)
        {
            // Set to true only in the completed branch, when no email date is stored or the stored
            // one falls on an earlier day than the completion.
            bool sendEmail = false;
            // MinValue stands for "no email recorded yet" and stays that way when the load returns
            // no row or a NULL column.
            DateTime lastEmailDate = DateTime.MinValue;

            // Only a completion date above MinValue causes the lookup. Any other value skips it,
            // and the email date is cleared at 57 instead.
            if (quote.OrderVerificationFields.VerificationCompleteDate > DateTime.MinValue)
            {
                // specify the query to use
                using (var command = new SqlCommand("LoadCustomOrderVerification", pplusConn))
                {
                    command.CommandType = CommandType.StoredProcedure;
                    command.CommandTimeout = CommandTimeOut;

                    command.Parameters.AddWithValue("@quoteID", quote.QuotationID);

                    // The reader is disposed before the save command runs on the same connection.
                    // Without MARS, a SqlConnection allows only one open reader at a time.
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        // Only the first returned row is read. With no row, lastEmailDate stays
                        // MinValue, which counts as "never emailed".
                        if (reader.Read())
                        {
                            if (reader["VerificationCompleteEmailDate"] != DBNull.Value)
                            {
                                // Formatting to "yyyy-MM-dd" and parsing the result back drops the
                                // time of day. A value at 14:30 on some day becomes 00:00 on that
                                // same day.
                                lastEmailDate = DateTime.ParseExact(((DateTime)reader["VerificationCompleteEmailDate"]).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "yyyy-MM-dd", CultureInfo.InvariantCulture);
                            }
                        }
                    }

                    // Only the date parts are compared. Suppose the stored email date is day D. A
                    // completion on day D+1 gives D < D+1, so the email is sent. A later
                    // completion on the same day D does not send a second email.
                    if(lastEmailDate.Date == DateTime.MinValue.Date || lastEmailDate.Date < quote.OrderVerificationFields.VerificationCompleteDate.Date)
                    {
                        sendEmail = true;
                        // The full completion DateTime is copied, time included. The time part is
                        // dropped only when this value is sent as a parameter at 105.
                        quote.OrderVerificationFields.VerificationCompleteEmailDate = quote.OrderVerificationFields.VerificationCompleteDate;
                    }
                    else
                    {
                        // Keeping the earlier email date stops the save below from replacing it
                        // with the newer completion date.
                        quote.OrderVerificationFields.VerificationCompleteEmailDate = lastEmailDate;
                    }
                }
            }
            else
            {
                quote.OrderVerificationFields.VerificationCompleteEmailDate = DateTime.MinValue;
            }

            // SqlDateTime.MinValue is the earliest value SQL Server's datetime type accepts. Any
            // date at or below it cannot be stored and is sent as NULL instead.
            var empty = (DateTime)SqlDateTime.MinValue;

            var verificationDateEmpty           = quote.OrderVerificationFields.VerificationDate <= empty;
            var verificationComplateDateEmpty   = quote.OrderVerificationFields.VerificationCompleteDate <= empty;
            var verificationEmailDateEmpty      = quote.OrderVerificationFields.VerificationCompleteEmailDate <= empty;
            var InstallStartDateEmpty           = quote.OrderVerificationFields.InstallationStartDate <= empty;
            var InstallEndDateEmpty             = quote.OrderVerificationFields.InstallationEndDate <= empty;

            // specify the query to use 
            using (var command = new SqlCommand("SaveCustomOrderVerification", pplusConn))
            {
                command.CommandType = CommandType.StoredProcedure;
                command.CommandTimeout = CommandTimeOut;

                command.Parameters.AddWithValue("@quoteID", quote.QuotationID);

                // VerifierName has no null or empty check, unlike the other strings, so it must be
                // non-null here. It is cut to its first 50 characters.
                command.Parameters.AddWithValue("@verifierName",
                                                quote.OrderVerificationFields.VerifierName.Length > 50
                                                    ? quote.OrderVerificationFields.VerifierName.Substring(0, 50)
                                                    : quote.OrderVerificationFields.VerifierName);

                // Each date uses the same pattern: an empty date becomes DBNull, and any other
                // date is normalised through a format round trip.
                if (verificationDateEmpty)
                {
                    command.Parameters.AddWithValue("@verificationDate", DBNull.Value);
                }
                else
                {
                    // The "yyyy-MM-dd HH:mm:ss" round trip keeps the time but drops fractions of a
                    // second. For example, 10:15:30.750 is sent as 10:15:30.
                    command.Parameters.AddWithValue("@verificationDate", DateTime.ParseExact(quote.OrderVerificationFields.VerificationDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
                }

                if (verificationComplateDateEmpty)
                {
                    command.Parameters.AddWithValue("@verificationCompleteDate", DBNull.Value);
                }
                else
                {
                    // The completion date keeps its time, to the second, just like the
                    // verification date.
                    command.Parameters.AddWithValue("@verificationCompleteDate", DateTime.ParseExact(quote.OrderVerificationFields.VerificationCompleteDate.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), "yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
                }

                if (verificationEmailDateEmpty)
                {
                    command.Parameters.AddWithValue("@verificationCompleteEmailDate", DBNull.Value);
                }
                else
                {
                    command.Parameters.AddWithValue("@verificationCompleteEmailDate", DateTime.ParseExact(quote.OrderVerificationFields.VerificationCompleteEmailDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "yyyy-MM-dd", CultureInfo.InvariantCulture));
                }

                // An IncidentID of 0 is stored as NULL rather than 0.
                if (quote.OrderVerificationFields.IncidentID == 0)
                {
                    command.Parameters.AddWithValue("@incidentID", DBNull.Value);
                }
                else
                {
                    command.Parameters.AddWithValue("@incidentID", quote.OrderVerificationFields.IncidentID);
                }

                // A null or empty incident number is stored as NULL.
                if (string.IsNullOrEmpty(quote.OrderVerificationFields.IncidentNumber))
                {
                    command.Parameters.AddWithValue("@incidentNumber", DBNull.Value);
                }
                else
                {
                    command.Parameters.AddWithValue("@incidentNumber", quote.OrderVerificationFields.IncidentNumber);
                }

                if (string.IsNullOrEmpty(quote.OrderVerificationFields.VerificationStatus))
                {
                    command.Parameters.AddWithValue("@VerificationStatus", DBNull.Value);
                }
                else
                {
                    // The status is sent unchanged when its length is at most STD_QUOTE_FIELDS;
                    // otherwise only the first STD_QUOTE_FIELDS characters are sent.
                    command.Parameters.AddWithValue("@VerificationStatus",
                                                    quote.OrderVerificationFields.VerificationStatus.Length <=
                                                    STD_QUOTE_FIELDS
                                                        ? quote.OrderVerificationFields.VerificationStatus
                                                        : quote.OrderVerificationFields.VerificationStatus.Substring(0,
                                                                                                                     STD_QUOTE_FIELDS));
                }

                if (InstallStartDateEmpty)
                {
                    command.Parameters.AddWithValue("@installationStartDate", DBNull.Value);
                }
                else
                {
                    // Both installation dates are sent as dates only, with any time of day
                    // removed.
                    command.Parameters.AddWithValue("@installationStartDate", DateTime.ParseExact(quote.OrderVerificationFields.InstallationStartDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "yyyy-MM-dd", CultureInfo.InvariantCulture));
                }

                if (InstallEndDateEmpty)
                {
                    command.Parameters.AddWithValue("@installationEndDate", DBNull.Value);
                }
                else
                {
                    command.Parameters.AddWithValue("@installationEndDate", DateTime.ParseExact(quote.OrderVerificationFields.InstallationEndDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture), "yyyy-MM-dd", CultureInfo.InvariantCulture));
                }

                if (string.IsNullOrEmpty(quote.OrderVerificationFields.InstallationStatus))
                {
                    command.Parameters.AddWithValue("@installationStatus", DBNull.Value);
                }
                else
                {
                    // Installation status follows the same NULL and truncation rules as
                    // VerificationStatus.
                    command.Parameters.AddWithValue("@installationStatus",
                                                    quote.OrderVerificationFields.InstallationStatus.Length <=
                                                    STD_QUOTE_FIELDS
                                                        ? quote.OrderVerificationFields.InstallationStatus
                                                        : quote.OrderVerificationFields.InstallationStatus.Substring(0,
                                                                                                                     STD_QUOTE_FIELDS));
                }

                if (string.IsNullOrEmpty(quote.OrderVerificationFields.InstallCrew))
                {
                    command.Parameters.AddWithValue("@installCrew", DBNull.Value);
                }
                else
                {
                    // InstallCrew uses the fixed limit of 50 characters that VerifierName uses,
                    // not STD_QUOTE_FIELDS.
                    command.Parameters.AddWithValue("@installCrew",
                                                    quote.OrderVerificationFields.InstallCrew.Length <= 50
                                                        ? quote.OrderVerificationFields.InstallCrew
                                                        : quote.OrderVerificationFields.InstallCrew.Substring(0, 50));
                }

                if (string.IsNullOrEmpty(quote.OrderVerificationFields.InstallDuration))
                {
                    command.Parameters.AddWithValue("@installDuration", DBNull.Value);
                }
                else
                {
                    // InstallDuration is truncated to STD_QUOTE_FIELDS characters.
                    command.Parameters.AddWithValue("@installDuration",
                                                    quote.OrderVerificationFields.InstallDuration.Length <=
                                                    STD_QUOTE_FIELDS
                                                        ? quote.OrderVerificationFields.InstallDuration
                                                        : quote.OrderVerificationFields.InstallDuration.Substring(0,
                                                                                                                  STD_QUOTE_FIELDS));
                }

                command.ExecuteNonQuery();
            }

            if (sendEmail)
            {
                // The email is sent after the save command has completed, using the values already
                // held in quote.
                SendCustomOrderVerificationEmail(quote);
            }
        }

        /// <summary>
        /// Builds the subject and body, takes the sender address from the current gUserID and the
        /// recipient from the quote's sales rep. It sends only when both addresses are non-empty;
        /// otherwise it returns without sending anything.
        /// </summary>
        private void SendCustomOrderVerificationEmail(clsQuotation quote)
        {
            // Set the default Subject/Body
            string Subject = "Order Verification has been completed on quote " + quote.QuoteNumber;
            // The default wording names VerifierName as the person who completed verification.
            string Body = quote.OrderVerificationFields.VerifierName + " has completed order verification on this quote." + System.Environment.NewLine + "Please review and make any necessary changes.  If you have any questions, please contact " + quote.OrderVerificationFields.VerifierName + ".";

            string sSendingEmailAddress = string.Empty;
            string sEmailAddr = string.Empty;
            string fullUserName = string.Empty;

            // The incident wording applies only when there is both a positive IncidentID and a
            // non-empty IncidentNumber.
            bool isIncident = (quote.OrderVerificationFields.IncidentID > 0 && !string.IsNullOrEmpty(quote.OrderVerificationFields.IncidentNumber));

            // When gUserID is Guid.Empty, no sender address is found, so the check at 243 fails
            // and nothing is sent.
            if (this.gUserID != Guid.Empty)// this is a user that should be in the users table
            {
                if (isIncident)
                {
                    // For an incident, the subject and body are replaced with wording that names
                    // the current user's full name instead of VerifierName.
                    fullUserName = GetFullUserName(this.gUserID, false);

                    Subject = "Order Verification updates have been completed on quote " + quote.QuoteNumber;
                    Body = fullUserName + " has completed the order verification updates on this quote. This quote is ready to be booked. Please review. If you have any questions, please contact " + fullUserName + ".";
                }

                sSendingEmailAddress = GetUserEmail(this.gUserID);
            }

            // The recipient is looked up only when a sender address exists, because without one
            // the message could not be sent anyway.
            if (!string.IsNullOrEmpty(quote.SalesRepCode) && !string.IsNullOrEmpty(sSendingEmailAddress))
            {
                // Converts the sales rep code to a rep ID and then to user IDs. Only the email
                // address of the first user ID returned is used.
                List<Guid> salesRepIDs = GetUserIDsForSalesPeople(new List<Guid>() { GetSalesRepID(quote.SalesRepCode) });

                if (salesRepIDs.Count > 0)
                {
                    sEmailAddr = GetUserEmail(salesRepIDs[0]);
                }
            }


            // Both addresses must be non-empty before SendEmailMessage is called, with the
            // recipient passed first and the sender second.
            if (!string.IsNullOrEmpty(sSendingEmailAddress) && !string.IsNullOrEmpty(sEmailAddr))
            {
                SendEmailMessage(sEmailAddr, sSendingEmailAddress, Subject, Body);
            }
        }

        #region Custom Setup Charges

        /// <summary>
        /// Inserts or updates one CustomSetupCharges row through a DataAdapter and
        /// SqlCommandBuilder, and returns the row's ID. When ERP sync is enabled, it then posts the
        /// saved values as JSON. The whole operation, including the sync message, runs under
        /// m_oLockObject, so concurrent calls that take this lock cannot interleave.
        /// </summary>
        public override int SaveCustomSetupCharge(CustomSetupCharge customSetupCharge)
        {
            lock (m_oLockObject)
            {
                bool bUpdate = false;
                int iCustomSetupChargeID;

                SqlConnection sqlConnection = new SqlConnection();
                try
                {
                    sqlConnection.ConnectionString = this.sDataBaseLocation;
                    sqlConnection.Open();

                    // Selecting by ID returns zero or one row. The fill also supplies the schema
                    // that SqlCommandBuilder uses to generate the INSERT or UPDATE command.
                    using (SqlCommand oCommand = new SqlCommand("SELECT CustomSetupCharges.* FROM CustomSetupCharges where ID = " + customSetupCharge.ID.ToString(), sqlConnection))
                    {
                        oCommand.CommandType = CommandType.Text;
                        oCommand.CommandTimeout = CommandTimeOut;
                        SqlDataAdapter da = new SqlDataAdapter(oCommand);
                        // The builder attaches to da, so da.Update at 308 can generate insert and
                        // update commands from this SELECT.
                        SqlCommandBuilder builder = new SqlCommandBuilder(da);
                        // AddWithKey loads the table's primary key information along with its
                        // columns when the data is filled.
                        da.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                        DataSet ds = new DataSet();
                        da.Fill(ds, "CustomSetupCharges");

                        DataRow drChargeRow;
                        // If a row with this ID exists, it is updated in place. If no row has this
                        // ID, a new row is built and inserted.
                        if (ds.Tables[0].Rows.Count > 0)
                        {
                            drChargeRow = ds.Tables[0].Rows[0];
                            bUpdate = true;
                        }
                        else
                        {
                            drChargeRow = ds.Tables[0].NewRow();
                            bUpdate = false;
                        }

                        // Name and Description are trimmed without a null check, so both must be
                        // non-null. A Description that is empty after trimming is stored as NULL.
                        drChargeRow["Name"] = customSetupCharge.Name.Trim();
                        if (customSetupCharge.Description.Trim().Length > 0)
                        {
                            drChargeRow["Description"] = customSetupCharge.Description.Trim();
                        }
                        else
                        {
                            drChargeRow["Description"] = DBNull.Value;
                        }

                        drChargeRow["ListPrice"] = customSetupCharge.ListPrice;
                        drChargeRow["DealerPrice"] = customSetupCharge.DealerPrice;
                        drChargeRow["CustomSetupChargeType"] = (int)customSetupCharge.CustomSetupChargeType;
                        drChargeRow["Active"] = customSetupCharge.Active;
                        drChargeRow["Deleted"] = customSetupCharge.Deleted;
                        // DealerTaxable is stored as the integer value of its enum, and
                        // GetCustomSetupCharges converts it back at 443.
                        drChargeRow["DealerTaxable"] = Convert.ToInt32(customSetupCharge.DealerTaxable);

                        if (!bUpdate)
                        {
                            // A new row only gets inserted if it is added to the table before
                            // Update runs; an updated row is already part of the table.
                            ds.Tables[0].Rows.Add(drChargeRow);
                        }

                        // Runs the generated INSERT or UPDATE for the single row.
                        da.Update(ds, "CustomSetupCharges");

                        if (bUpdate)
                        {
                            iCustomSetupChargeID = customSetupCharge.ID;
                        }
                        else
                        {
                            // For inserts, the new ID comes from GetIdentity, called on the same
                            // connection straight after the update.
                            iCustomSetupChargeID = GetIdentity(sqlConnection);
                        }

                        UpdateUsersLastServerUpdate(sqlConnection);

                        sqlConnection.Close();
                    }
                }
                finally
                {
                    // The finally block disposes the connection even when the fill or the update
                    // throws.
                    if (sqlConnection != null)
                        sqlConnection.Dispose();
                }

                // Sync runs only when AppConfig is set and its SyncDiscountsAndChargesDataToERP
                // flag is true. It happens after the connection is disposed but still inside the
                // lock.
                if (AppConfig != null && AppConfig.DataSyncConfiguration.SyncDiscountsAndChargesDataToERP)
                {
                    const string customSetupChargeUpdateResourcePath = @"fenmero/v1/customsetupcharge";

                    // The payload mirrors the values written to the row, including a blank
                    // Description sent as null, together with the resolved ID.
                    string sMessage = JsonConvert.SerializeObject(new
                    {
                        ID = iCustomSetupChargeID,
                        Name = customSetupCharge.Name.Trim(),
                        Description = customSetupCharge.Description.Trim().Length > 0 ? customSetupCharge.Description.Trim() : null,
                        ListPrice = customSetupCharge.ListPrice,
                        DealerPrice = customSetupCharge.DealerPrice,
                        CustomSetupChargeType = (int)customSetupCharge.CustomSetupChargeType,
                        Active = customSetupCharge.Active,
                        Deleted = customSetupCharge.Deleted,
                        DealerTaxable = Convert.ToInt32(customSetupCharge.DealerTaxable)
                    },
                        Formatting.Indented
                    );

                    // For an update, the message key is the existing ID. For an insert, null is
                    // passed instead.
                    SendUpdateMessage(ApiMessageKeyType.CustomSetupChargeID, bUpdate ? iCustomSetupChargeID.ToString() : null, customSetupChargeUpdateResourcePath, sMessage, "POST");
                }

                return iCustomSetupChargeID;
            }
        }

        /// <summary>
        /// Convenience overload that keeps inactive charges and applies no type filter.
        /// </summary>
        public override CustomSetupChargeList GetCustomSetupCharges(bool bIncludeDeleted)
        {
            return GetCustomSetupCharges(bIncludeDeleted, true, null);
        }

        /// <summary>
        /// Builds the WHERE clause by appending conditions, with bAddedWhere recording whether
        /// WHERE has already been written. For example, bIncludeDeleted=false,
        /// bIncludeInactive=false and two types produce "... WHERE Deleted = 0 AND Active = 1 AND
        /// CustomSetupChargeType IN (x,y)".
        /// </summary>
        public override CustomSetupChargeList GetCustomSetupCharges(bool bIncludeDeleted, bool bIncludeInactive, List<CommonLibrary.Quotation.CustomSetupChargeType> listCustomSetupChargeTypes)
        {
            bool bAddedWhere = false;

            CustomSetupChargeList customSetupChargeList = new CustomSetupChargeList();

            SqlConnection pplusConn = new SqlConnection();

            try
            {
                pplusConn.ConnectionString = this.sDataBaseLocation;
                pplusConn.Open();

                string sSQLString = "SELECT ID, Name, Description, ListPrice, DealerPrice, CustomSetupChargeType, Active, Deleted, DealerTaxable FROM CustomSetupCharges with (nolock)";
                if (!bIncludeDeleted)
                {
                    bAddedWhere = true;

                    sSQLString = sSQLString + " WHERE Deleted = 0";
                }

                if (!bIncludeInactive)
                {
                    if(bAddedWhere)
                    {
                        sSQLString = sSQLString + " AND Active = 1";
                    }
                    else
                    {
                        sSQLString = sSQLString + " WHERE Active = 1";
                    }
                    bAddedWhere = true;
                }

                // A null list skips the type filter altogether.
                if (listCustomSetupChargeTypes != null)
                {
                    if (bAddedWhere)
                    {
                        sSQLString = sSQLString + " AND ";
                    }
                    else
                    {
                        sSQLString = sSQLString + " WHERE ";
                    }

                    bAddedWhere = true;

                    string sSetupChargeTypeInClause = string.Empty;

                    for (int iSetupChargeTypeIndex = 0; iSetupChargeTypeIndex < listCustomSetupChargeTypes.Count; iSetupChargeTypeIndex++)
                    {
                        // Appends each type's integer value, with a comma after every value except
                        // the last. Types with values 1 and 3 give "1,3".
                        sSetupChargeTypeInClause = sSetupChargeTypeInClause + (int)(listCustomSetupChargeTypes[iSetupChargeTypeIndex]) + (iSetupChargeTypeIndex == listCustomSetupChargeTypes.Count - 1 ? "" : ",");
                    }

                    sSQLString = sSQLString + "CustomSetupChargeType IN (" + sSetupChargeTypeInClause + ")";
                }

                using (SqlCommand oCommand = new SqlCommand(sSQLString, pplusConn))
                {
                    oCommand.CommandType = CommandType.Text;
                    oCommand.CommandTimeout = CommandTimeOut;
                    // Columns are read by position below, so their order must match the SELECT
                    // list at 374.
                    SqlDataReader dr = oCommand.ExecuteReader();

                    while (dr.Read())
                    {
                        CustomSetupCharge customSetupCharge = new CustomSetupCharge();

                        // The ID is read without a null check, while every other column is checked
                        // with IsDBNull first.
                        customSetupCharge.ID = dr.GetInt32(0);
                        if (!dr.IsDBNull(1))
                            customSetupCharge.Name = dr.GetString(1);
                        if (!dr.IsDBNull(2))
                            customSetupCharge.Description = dr.GetString(2);
                        if (!dr.IsDBNull(3))
                            customSetupCharge.ListPrice = Convert.ToDouble(dr.GetValue(3));
                        if (!dr.IsDBNull(4))
                            customSetupCharge.DealerPrice = Convert.ToDouble(dr.GetValue(4));
                        // GetByte requires a tinyint column; any other SQL type makes it throw an
                        // InvalidCastException.
                        if (!dr.IsDBNull(5))
                            customSetupCharge.CustomSetupChargeType = (CommonLibrary.Quotation.CustomSetupChargeType)Enum.ToObject(typeof(CommonLibrary.Quotation.CustomSetupChargeType), dr.GetByte(5));
                        if (!dr.IsDBNull(6))
                            customSetupCharge.Active = Convert.ToBoolean(dr.GetValue(6));
                        if (!dr.IsDBNull(7))
                            customSetupCharge.Deleted = Convert.ToBoolean(dr.GetValue(7));
                        // Converts the stored integer back into TaxCalculationTypes, the reverse
                        // of the conversion at 301.
                        if (!dr.IsDBNull(8))
                            customSetupCharge.DealerTaxable = (TaxCalculationTypes)Convert.ToInt32(dr.GetValue(8));

                        customSetupChargeList.Add(customSetupCharge);
                    }

                    dr.Close();
                    pplusConn.Close();
                }
            }
            finally
            {
                if (pplusConn != null)
                    pplusConn.Dispose();
            }

            return customSetupChargeList;
        }

        /// <summary>
        /// Returns null when no row has the given ID; otherwise it fills the fields the same way as
        /// the list loader.
        /// </summary>
        public override CustomSetupCharge GetCustomSetupCharge(int CustomSetupChargeID)
        {
            CustomSetupCharge customSetupCharge = null;

            using (SqlConnection sqlConnection = new SqlConnection())
            {

                sqlConnection.ConnectionString = this.sDataBaseLocation;
                sqlConnection.Open();

                using (SqlCommand oCommand = new SqlCommand("SELECT ID, Name, Description, ListPrice, DealerPrice, CustomSetupChargeType, Active, Deleted, DealerTaxable FROM CustomSetupCharges with (nolock) WHERE ID=" + CustomSetupChargeID.ToString(), sqlConnection))
                {
                    oCommand.CommandType = CommandType.Text;
                    oCommand.CommandTimeout = CommandTimeOut;

                    using (SqlDataReader dr = oCommand.ExecuteReader())
                    {

                        if (dr.Read())
                        {
                            customSetupCharge = new CustomSetupCharge();
                            // The ID is taken from the argument rather than from column 0, which
                            // the WHERE clause makes equal anyway.
                            customSetupCharge.ID = CustomSetupChargeID;
                            if (!dr.IsDBNull(1))
                                customSetupCharge.Name = dr.GetString(1);
                            if (!dr.IsDBNull(2))
                                customSetupCharge.Description = dr.GetString(2);
                            if (!dr.IsDBNull(3))
                                customSetupCharge.ListPrice = Convert.ToDouble(dr.GetValue(3));
                            if (!dr.IsDBNull(4))
                                customSetupCharge.DealerPrice = Convert.ToDouble(dr.GetValue(4));
                            if (!dr.IsDBNull(5))
                                customSetupCharge.CustomSetupChargeType = (TormeVex.Quotation.CustomSetupChargeType)Enum.ToObject(typeof(TormeVex.Quotation.CustomSetupChargeType), dr.GetByte(5));
                            if (!dr.IsDBNull(6))
                                customSetupCharge.Active = Convert.ToBoolean(dr.GetValue(6));
                            if (!dr.IsDBNull(7))
                                customSetupCharge.Deleted = Convert.ToBoolean(dr.GetValue(7));
                            if (!dr.IsDBNull(8))
                                customSetupCharge.DealerTaxable = (TaxCalculationTypes)Convert.ToInt32(dr.GetValue(8));
                        }

                        dr.Close();
                        sqlConnection.Close();
                    }
                }
            }

            return customSetupCharge;
        }

        #endregion


        #region Database functions

        /// <summary>
        /// Defaults the sort to the Name column.
        /// </summary>
        public override DataSet GetClientShippingForUser(Guid UserID)
        {
            return GetClientShippingForUser(UserID, "Name");
        }

        /// <summary>
        /// The sort string is validated by BuildClientShippingOrderBy before the SELECT runs, so an
        /// invalid sort throws ArgumentException and no rows are read.
        /// </summary>
        public override DataSet GetClientShippingForUser(Guid UserID, string SortField)
        {
            DataSet ds;
            using (SqlConnection sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = this.sDataBaseLocation;
                sqlConnection.Open();

                string orderBy = BuildClientShippingOrderBy(SortField, sqlConnection);

                using (SqlCommand oCommand = new SqlCommand("SELECT ClientsShipAddresses.* FROM ClientsShipAddresses ORDER BY " + orderBy, sqlConnection))
                {
                    oCommand.CommandType = CommandType.Text;
                    oCommand.CommandTimeout = CommandTimeOut;
                    SqlDataAdapter da = new SqlDataAdapter(oCommand);
                    ds = new DataSet();
                    da.Fill(ds, "ClientsShipAddresses");

                    sqlConnection.Close();
                }
            }

            return ds;
        }

        /// <summary>
        /// Turns a comma-separated sort list into a quoted ORDER BY list. It first reads the
        /// table's column names with a schema-only query. Each term must name a known column,
        /// optionally prefixed with "ClientsShipAddresses." or wrapped in brackets, and may be
        /// followed by ASC or DESC. For example, "ClientsShipAddresses.[name] desc" becomes "[name]
        /// DESC".
        /// </summary>
        private string BuildClientShippingOrderBy(string sortField, SqlConnection sqlConnection)
        {
            // Matching ignores case, so "name" is accepted for a column named Name.
            var columns = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            using (SqlCommand schemaCommand = new SqlCommand("SELECT ClientsShipAddresses.* FROM ClientsShipAddresses", sqlConnection))
            {
                schemaCommand.CommandType = CommandType.Text;
                schemaCommand.CommandTimeout = CommandTimeOut;
                // SchemaOnly returns column metadata without reading any rows.
                using (SqlDataReader reader = schemaCommand.ExecuteReader(CommandBehavior.SchemaOnly))
                {
                    for (int i = 0; i < reader.FieldCount; i++)
                        columns.Add(reader.GetName(i));
                }
            }

            const string tablePrefix = "ClientsShipAddresses.";
            var terms = new List<string>();
            using (var quoter = new SqlCommandBuilder())
            {
                // A null sortField is treated as empty. That splits into one empty item, which
                // fails the part-count check, so null or empty input throws.
                foreach (string item in (sortField ?? string.Empty).Split(','))
                {
                    // Splits on spaces and tabs and drops empty entries, so "Name   DESC" yields
                    // exactly two parts.
                    string[] parts = item.Trim().Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                    if (parts.Length < 1 || parts.Length > 2)
                        throw new ArgumentException("Invalid sort field.", "sortField");

                    string column = parts[0];
                    if (column.StartsWith(tablePrefix, StringComparison.OrdinalIgnoreCase))
                        column = column.Substring(tablePrefix.Length);
                    // Brackets are trimmed after the prefix is removed, so
                    // "ClientsShipAddresses.[City]" is reduced to "City".
                    column = column.Trim('[', ']');

                    if (!columns.Contains(column))
                        throw new ArgumentException("Invalid sort field.", "sortField");

                    // QuoteIdentifier wraps the name in square brackets and doubles any closing
                    // bracket inside it.
                    string term = quoter.QuoteIdentifier(column);
                    // A second part must be ASC or DESC in any letter case; anything else throws.
                    if (parts.Length == 2)
                    {
                        if (string.Equals(parts[1], "ASC", StringComparison.OrdinalIgnoreCase))
                            term += " ASC";
                        else if (string.Equals(parts[1], "DESC", StringComparison.OrdinalIgnoreCase))
                            term += " DESC";
                        else
                            throw new ArgumentException("Invalid sort field.", "sortField");
                    }

                    terms.Add(term);
                }
            }

            // Terms keep their input order, joined with ", ".
            return string.Join(", ", terms);
        }

        /// <summary>
        /// Returns the client's default ship address found through Clients.DefaultShipAddressID.
        /// The table is empty when the client does not exist or has no default address.
        /// </summary>
        public override DataSet GetClientShippingDefault(Guid ClientID)
        {
            DataSet ds;
            using (SqlConnection sqlConnection = new SqlConnection())
            {
                sqlConnection.ConnectionString = this.sDataBaseLocation;
                sqlConnection.Open();

                using (SqlCommand oCommand = new SqlCommand("SELECT ClientsShipAddresses.* FROM Clients INNER JOIN ClientsShipAddresses ON Clients.DefaultShipAddressID = ClientsShipAddresses.ID WHERE Clients.ClientID = @ClientID", sqlConnection))
                {
                    // The ClientID is sent as a typed uniqueidentifier parameter.
                    SqlParameter paramP = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                    paramP.Value = ClientID;
                    oCommand.Parameters.Add(paramP);

                    oCommand.CommandType = CommandType.Text;
                    oCommand.CommandTimeout = CommandTimeOut;
                    SqlDataAdapter da = new SqlDataAdapter(oCommand);
                    ds = new DataSet();
                    da.Fill(ds, "ClientsShipAddresses");

                    sqlConnection.Close();
                }
            }

            return ds;
        }

        /// <summary>
        /// Lists every quote for the client that has a quote number, as ID and number pairs, and
        /// sorts them with NameGUIDComparerByQuoteNumber after all rows are read.
        /// </summary>
        public override NameGUIDList GetAllQuotesForClient(Guid ClientID)
        {
            NameGUIDList NameGUIDList;
            NameGUID NameGUID;

            SqlConnection pplusConn = new SqlConnection();

            try
            {
                pplusConn.ConnectionString = this.sDataBaseLocation;
                pplusConn.Open();

                NameGUIDList = new NameGUIDList();

                SqlCommand oCommand = new SqlCommand("select QuoteID, QuoteNumber from quotes where quotenumber is not null and quotes.Clientid = '" + ClientID.ToString() + "'", pplusConn);
                oCommand.CommandType = CommandType.Text;
                oCommand.CommandTimeout = CommandTimeOut;
                SqlDataReader dr = oCommand.ExecuteReader();

                while (dr.Read())
                {
                    NameGUID = new NameGUID();
                    NameGUID.ID = dr.GetGuid(0);
                    // GetString throws on NULL, but the WHERE clause has already excluded quotes
                    // whose number is NULL.
                    NameGUID.Name = dr.GetString(1);
                    NameGUIDList.Add(NameGUID);
                }
                NameGUIDList.Sort(new NameGUIDComparerByQuoteNumber());

                dr.Close();
                pplusConn.Close();
            }
            finally
            {
                if (pplusConn != null)
                    pplusConn.Dispose();
            }

            return NameGUIDList;
        }

        /// <summary>
        /// Every out string starts empty and ClientCount is always set. Client details are read
        /// only when the count is positive, clients are not loaded on demand, and the user is not
        /// internal.
        /// </summary>
        public override void GetClientInformationForUserInfoFile(Guid UserID,
                                                                 bool IsInternalUser,
                                                                 bool LoadClientsOnDemand,
                                                                 out int ClientCount,
                                                                 out string ClientName,
                                                                 out string BillCity,
                                                                 out string BillState,
                                                                 out string BillPhone)
        {
            ClientName = string.Empty;
            BillCity = string.Empty;
            BillState = string.Empty;
            BillPhone = string.Empty;

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                // IsInternalUser is passed as bManufacturer, so an internal user gets the count of
                // all clients.
                ClientCount = GetClientsForUserCount(UserID, IsInternalUser, pplusConn);

                if (ClientCount > 0 && !LoadClientsOnDemand && !IsInternalUser)
                {
                    // TOP 1 limits the join to a single linked client, so the outs describe one
                    // client even when ClientCount is larger.
                    SqlCommand command = new SqlCommand
                    {
                        Connection = pplusConn,
                        CommandText = "SELECT C.ClientName, C.BillCity, C.BillState, C.BillPhone " +
                                      "FROM Clients C " +
                                      "INNER JOIN (SELECT TOP 1 ClientID FROM UsersToClients WHERE UserID = @UserID) UserClient " +
                                      "ON UserClient.ClientID = C.ClientID"
                    };
                    var param = new SqlParameter("@UserID", SqlDbType.UniqueIdentifier) { Value = UserID };
                    command.Parameters.Add(param);

                    using (var reader = command.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            // Any column that is NULL leaves its out value as the empty string.
                            var val = reader[0];
                            if (val != DBNull.Value)
                                ClientName = val.ToString();

                            val = reader[1];
                            if (val != DBNull.Value)
                                BillCity = val.ToString();

                            val = reader[2];
                            if (val != DBNull.Value)
                                BillState = val.ToString();

                            val = reader[3];
                            if (val != DBNull.Value)
                                BillPhone = val.ToString();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// For a non-manufacturer, counts the user's UsersToClients links that join to an existing
        /// user and client. For a manufacturer, counts every client. A null or DBNull scalar gives
        /// 0.
        /// </summary>
        private int GetClientsForUserCount(Guid UserID, bool bManufacturer, SqlConnection pplusConn)
        {
            string sCommand;

            int iReturnValue = 0;

            if (!bManufacturer)
            {
                sCommand = "SELECT count(*) FROM Users INNER JOIN (Clients INNER JOIN UsersToClients ON Clients.ClientID = UsersToClients.ClientID) ON Users.UserID = UsersToClients.UserID WHERE (((Users.UserID)='" + UserID.ToString() + "'))";
            }
            else
            {
                sCommand = "SELECT count(*) FROM Clients";
            }

            SqlCommand oCommand = new SqlCommand(sCommand, pplusConn);
            oCommand.CommandType = CommandType.Text;
            oCommand.CommandTimeout = CommandTimeOut;
            object oCount = oCommand.ExecuteScalar();

            if (oCount != null && oCount != DBNull.Value)
                iReturnValue = Convert.ToInt32(oCount);

            return iReturnValue;
        }

        /// <summary>
        /// Calls the private overload using a connection from GetSqlConnection, which is disposed
        /// once the count is returned.
        /// </summary>
        public override int GetClientsForUserCount(Guid UserID, bool bManufacturer)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                return GetClientsForUserCount(UserID, bManufacturer, pplusConn);
            }
        }

        /// <summary>
        /// Always returns an object. When no row matches, ID and Name keep whatever a new NameGUID
        /// holds. When a row is found, ID is set to the argument, and a NULL ClientName becomes "No
        /// Name"; if several rows came back, the last one would win.
        /// </summary>
        public override NameGUID GetLimitedClientInfo(Guid clientID)
        {
            NameGUID namedGuid = new NameGUID();

            using (SqlConnection sqlConnection = GetSqlConnection())
            {
                SqlCommand oCommand = new SqlCommand("SELECT Clients.ClientID, Clients.ClientName FROM Clients where clientid = @ClientID", sqlConnection);
                SqlParameter paramP = new SqlParameter("@ClientID", SqlDbType.UniqueIdentifier);
                paramP.Value = clientID;
                oCommand.Parameters.Add(paramP);
                oCommand.CommandType = CommandType.Text;
                oCommand.CommandTimeout = CommandTimeOut;

                using (SqlDataReader dr = oCommand.ExecuteReader())
                {
                    while (dr.Read())
                    {
                        namedGuid.ID = clientID;

                        if (dr["ClientName"] != DBNull.Value)
                        {
                            namedGuid.Name = (string)dr["ClientName"];
                        }
                        else
                        {
                            namedGuid.Name = "No Name";
                        }
                    }
                }
            }

            return namedGuid;
        }

        /// <summary>
        /// Forwards to the four-argument overload with 0 as the last argument.
        /// </summary>
        public override NameGUIDList GetClientsForUser(Guid UserID, bool bManufacturer, bool DisplayIntegrationID)
        {
            return GetClientsForUser(UserID, bManufacturer, DisplayIntegrationID, 0);
        }
        #endregion
    }

}
