/*
 * Stores and reads records in SQL Server for automation templates, users with a given security
 * setting and contacts, using one short-lived connection per public call from GetSqlConnection.
 * Loading a contact runs the GetContact procedure, copies the first row into a ClientsStruct, then
 * reuses the same connection for preferences, discount codes and linked client IDs once the first
 * reader has closed. Saving a contact inserts or updates the contacts row through a data adapter.
 * It then replaces preferences, discount codes and client links by deleting each set and adding it
 * again. The preference key strings written in SaveContactPreferences must match the switch cases
 * in LoadContactPreferences, or values will not round-trip.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;
using System.Text;
namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
		#region PKTestTemplate
		

		/// <summary>
		/// Returns false when another template of the same type already has this name, and true
		/// otherwise. A positive id leaves that record out of the search, so a template being
		/// edited does not clash with itself. For example, renaming template 7 to "A" when only
		/// template 7 is named "A" excludes ID 7, finds no rows and returns true. name must not be
		/// null, because its Length is read before anything else.
		/// </summary>
		public override bool PKTestTemplateNameUnique(string name, int id, CommonLibrary.PKAutomationTemplateTypeEnum type)
		{
			// Starts as true so that an empty name returns true without running any query.
			bool nameIsUnique = true;

			StringBuilder strSql = new StringBuilder();

			// An empty name skips the database and counts as unique.
			if (name.Length > 0)
			{
				strSql.Append("Select ID from PKAutomationTemplate Where Name = @Name ");
				// The ID filter and its parameter are both added only when id > 0, so the SQL text
				// and the parameter list always agree.
				if (id > 0)
				{
					strSql.Append(" And ID <> @ID");
				}

				// Templates of different types may share a name, since only rows of the same
				// TemplateType are compared.
				strSql.Append(" And TemplateType  = @TemplateType");

				using (SqlConnection pplusConn = GetSqlConnection())
				{
					using (SqlCommand pplusCmd = new SqlCommand(strSql.ToString(), pplusConn))
					{
						pplusCmd.Parameters.AddWithValue("@Name", name);
						if (id > 0)
						{
							pplusCmd.Parameters.AddWithValue("@ID", id);
						}
						// The enum is sent as a byte, so TemplateType values must fit in 0 to 255.
						pplusCmd.Parameters.AddWithValue("@TemplateType", (byte)type);

						using (var reader = pplusCmd.ExecuteReader())
						{
							// Only the presence of a row matters here, so no row is read.
							if (reader.HasRows)
							{
								nameIsUnique = false;
							}
						}
					}
				}
			}
			return nameIsUnique;
		}

        /// <summary>
        /// Deletes the template row whose ID matches template.ID. When no row matches, nothing
        /// happens and no error is raised.
        /// </summary>
        public override void DeletePKTestTemplate(CommonLibrary.PKTestTemplate template)
        {
			using (SqlConnection pplusConn = GetSqlConnection())
			{
				using (SqlCommand pplusCmd = new SqlCommand("Delete From PKAutomationTemplate where ID = @ID", pplusConn))
				{
					pplusCmd.Parameters.AddWithValue("@ID", template.ID);
					pplusCmd.ExecuteNonQuery();
				}
			}
        }
        #endregion //PKTestTemplate



        /// <summary>
        /// Return a userlist containing only the userid and username for users that have accessto the
        /// passed in security.
        /// </summary>
        public override ZALDETIA.User.clsUserList GetLimitedUserInfoBySecurity(string security)
        {
            // Only users with Manufacturer = 1 are returned, and the inner join also drops users
            // whose GroupID matches no group. A user matches when either the group's or the user's
            // own security XML passes the LIKE test. The caller's string is used as the pattern
            // unchanged, so it must carry its own % wildcards to match part of the XML.
            string strSql = "Select Users.UserID, Users.Username From dbo.Users inner join Groups on Users.GroupID = Groups.groupId " + 
                "where Users.Manufacturer = 1 and (Groups.groupSecurityXML like @Security or Users.SecurityXML like @security) order by UserName";
            // Each user in the list has only UserID and UserName filled, in UserName order; an
            // empty list means no user matched.
            User.clsUserList list = new User.clsUserList();
            using (SqlConnection pPlusConn = GetSqlConnection())
            {
                using (SqlCommand pplusCommand = new SqlCommand(strSql, pPlusConn))
                {
                    pplusCommand.Parameters.AddWithValue("@Security", security);
                    using (SqlDataReader reader = pplusCommand.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            User.clsUser user = new User.clsUser();
                            user.UserID = (Guid)reader.GetGuid(0);
                            user.UserName = reader.GetString(1);
                            list.Add(user);
                        }
                    }
                }
            }
            return list;
        }

        #region ClientStructFunctions

        /// <summary>
        /// Returns the contact's last update time from the GetContactLastUpdated procedure, using
        /// the first column of the first row. It returns DateTime.MinValue when the procedure
        /// yields no row or a null value.
        /// </summary>
        public override DateTime GetContactLastUpdated(Guid contactID)
        {
            DateTime lastUpdated = DateTime.MinValue;
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlCommand pplusCmd = new SqlCommand("GetContactLastUpdated", 
                    pplusConn) { CommandType = CommandType.StoredProcedure };
                pplusCmd.Parameters.AddWithValue("@ContactID", contactID);
                // Only the first row is read, so any further rows are ignored.
                using (var reader = pplusCmd.ExecuteReader())
                {
                    if (reader.Read() && !reader.IsDBNull(0)) { lastUpdated = reader.GetDateTime(0); }
                }
            }
            return lastUpdated;
        }

        /// <summary>
        /// Builds a ClientsStruct for one contact. The main GetContact row is read first. The
        /// preference and discount code lists are loaded only when that row marks HavePreferences,
        /// and the linked client IDs are always loaded. When the procedure returns no row, the
        /// struct keeps its defaults apart from ClientID and the lists that follow.
        /// </summary>
        public override CommonLibrary.ClientsStruct GetContact(Guid contactID)
        {
            CommonLibrary.ClientsStruct oCD = new CommonLibrary.ClientsStruct();
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlCommand pplusCmd = new SqlCommand("GetContact", pplusConn) { CommandType = CommandType.StoredProcedure };
                pplusCmd.Parameters.AddWithValue("@ContactID", contactID);
                // The reader is disposed before the helper commands run on pplusConn, because an
                // ordinary SqlConnection allows only one open data reader at a time.
                using (var reader = pplusCmd.ExecuteReader())
                {
                    // ClientID is set before the row is copied so that FillClientStructFromRow
                    // keeps it and does not take ContactID from the row.
                    oCD.ClientID = contactID;
                    FillClientStructFromRow(reader, oCD);
                }
                oCD.ShippingToContact();
                // HavePreferences comes from the row just read, so FillClientStructFromRow must
                // run before this test.
                if (oCD.HavePreferences)
                {
                    LoadContactPreferences(oCD, pplusConn);
                    LoadDiscountCodePreferences(oCD, pplusConn);
                }
                oCD.ClientIDs = LoadContactClientIDs(oCD.ClientID, pplusConn);
            }
            return oCD;
        }

        /// <summary>
        /// Collects the first column of every row from GetContactClientIDS, in the order the
        /// procedure returns them. The connection must already be open and have no reader in use.
        /// </summary>
        private List<Guid> LoadContactClientIDs(Guid contactID, SqlConnection pplusConn)
        {
            List<Guid> clientIDs = new List<Guid>();

            var cmd = new SqlCommand("GetContactClientIDS", pplusConn)
            {
                CommandType = CommandType.StoredProcedure
            };
            cmd.Parameters.AddWithValue("@ContactID", contactID);
            using (var reader = cmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    clientIDs.Add(reader.GetGuid(0));
                }
            }
            return clientIDs;
        }

        /// <summary>
        /// Clears the list and refills it with one DiscountCode per row. The context picks the
        /// procedure: DiscountCodesAndPriceMatrixCodes reads the customer list price codes, and any
        /// other value reads the plain discount codes.
        /// </summary>
        private void LoadDiscountCodePreferences(Guid contactID, CommonLibrary.NameValue.DiscountCodeList DiscountCodeListToLoad,
            CommonLibrary.DiscountCodesContext DiscountCodesContext, SqlConnection pplusConn)
        {
            // Clearing first means the list ends up holding exactly the stored rows, and it is
            // empty when the procedure returns none.
            DiscountCodeListToLoad.Clear();

            SqlCommand pplusCmd = new SqlCommand(DiscountCodesContext == CommonLibrary.DiscountCodesContext.DiscountCodesAndPriceMatrixCodes ?
                "GetContactsToCustomerListPriceCodes" :
                "GetContactsToDiscountCodes", pplusConn) { CommandType = CommandType.StoredProcedure };
            pplusCmd.Parameters.AddWithValue("@contactID", contactID);

            using (SqlDataReader reader = pplusCmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    CommonLibrary.NameValue.DiscountCode discountCode = new CommonLibrary.NameValue.DiscountCode();
                    discountCode.ID = (Guid)reader["DiscountCodeID"];
                    discountCode.Name = (string)reader["Name"];
                    discountCode.Percent = Convert.ToDouble(reader["Percentage"]);
                    // BrandID stays at its default when the column is null. Otherwise its text
                    // form is parsed as an int.
                    if (reader["BrandID"] != System.DBNull.Value)
                    {
                        discountCode.BrandID = int.Parse(reader["BrandID"].ToString());
                    }
                    DiscountCodeListToLoad.Add(discountCode);
                }
            }
        }

        /// <summary>
        /// Loads both code lists of the contact in turn: DiscountCodes with the plain context and
        /// CustomerListPriceCodes with the price matrix context.
        /// </summary>
        private void LoadDiscountCodePreferences(CommonLibrary.ClientsStruct oCD, SqlConnection pplusConn)
        {
            Guid clientID = oCD.ClientID;

            LoadDiscountCodePreferences(clientID, oCD.DiscountCodes,
                CommonLibrary.DiscountCodesContext.DiscountCodes, pplusConn);
            LoadDiscountCodePreferences(clientID, oCD.CustomerListPriceCodes,
                CommonLibrary.DiscountCodesContext.DiscountCodesAndPriceMatrixCodes, pplusConn);
        }

        /// <summary>
        /// Reads every preference row of the contact. Eleven known names go into typed fields of
        /// the struct, and any other name becomes an entry in ConfiguratorPreferences. Rows whose
        /// Name or QuestionAnswerValue is null are skipped entirely.
        /// </summary>
        private void LoadContactPreferences(CommonLibrary.ClientsStruct oCD, SqlConnection pplusConn)
        {
            SqlCommand pplusCmd = new SqlCommand("GetContactPreferences", pplusConn) { CommandType = CommandType.StoredProcedure };
            pplusCmd.Parameters.AddWithValue("@ContactID", oCD.ClientID);

            using (SqlDataReader reader = pplusCmd.ExecuteReader())
            {
                while (reader.Read())
                {
                    if (reader["Name"] != DBNull.Value &&
                        reader["QuestionAnswerValue"] != DBNull.Value)
                    {
                        string name = (string)reader["Name"];
                        // These case labels are the same strings SaveContactPreferences writes,
                        // including "FrieghtTaxable" as spelled, so a key renamed in one place
                        // must be renamed in the other. A configurator preference stored under one
                        // of these names would be read back into the typed field instead of the
                        // list.
                        switch (name)
                        {
                            case "MarkupPct":
                                // Numbers are parsed with the invariant culture, matching how they
                                // are saved. For example, 12.5 is stored as "12.5" and reads back
                                // as 12.5 whatever the current culture's decimal separator is.
                                oCD.MarginPctPreference = System.Convert.ToSingle(reader["QuestionAnswerValue"], System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            case "MarkupAmt":
                                oCD.MarginAmtPreference = System.Convert.ToSingle(reader["QuestionAnswerValue"], System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            case "Tax1":
                                oCD.Tax1Preference = System.Convert.ToDouble(reader["QuestionAnswerValue"], System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            case "Tax2":
                                oCD.Tax2Preference = System.Convert.ToDouble(reader["QuestionAnswerValue"], System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            case "FreightPct":
                                oCD.FreightPctPreference = System.Convert.ToSingle(reader["QuestionAnswerValue"], System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            case "FreightAmt":
                                oCD.FreightAmtPreference = System.Convert.ToSingle(reader["QuestionAnswerValue"], System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            case "LaborAmt":
                                oCD.LaborAmtPreference = System.Convert.ToSingle(reader["QuestionAnswerValue"], System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            case "LaborPct":
                                oCD.LaborPctPreference = System.Convert.ToSingle(reader["QuestionAnswerValue"], System.Globalization.CultureInfo.InvariantCulture);
                                break;
                            case "LaborTaxable":
                                // Boolean preferences are saved with bool.ToString, so the stored
                                // text is "True" or "False", which Convert.ToBoolean parses back.
                                oCD.LaborTaxablePreference = System.Convert.ToBoolean(reader["QuestionAnswerValue"]);
                                break;
                            case "FrieghtTaxable":
                                oCD.FreightTaxablePreference = System.Convert.ToBoolean(reader["QuestionAnswerValue"]);
                                break;
                            case "PricingType":
                                // PricingType is stored as the enum's integer text, for example
                                // "2" becomes 2 before Enum.ToObject. Enum.ToObject does not check
                                // that the number is a defined MarkupTypes member.
                                oCD.MarkupType = (CommonLibrary.Quotation.MarkupTypes)Enum.ToObject(typeof(CommonLibrary.Quotation.MarkupTypes), Convert.ToInt32(reader["QuestionAnswerValue"]));
                                break;
                            // Any other name keeps all its descriptive columns, and each null
                            // column leaves that field of the preference at its default.
                            default:
                                {
                                    CommonLibrary.Preferences.clsPreferences pref = new CommonLibrary.Preferences.clsPreferences();
                                    if (reader["Name"] != DBNull.Value) { pref.Name = (string)reader["Name"]; }
                                    if (reader["QuestionAnswerName"] != DBNull.Value) { pref.AnswerName = (string)reader["QuestionAnswerName"]; }
                                    if (reader["QuestionAnswerValue"] != DBNull.Value) { pref.AnswerValue = (string)reader["QuestionAnswerValue"]; }
                                    if (reader["GroupName"] != DBNull.Value) { pref.GroupName = (string)reader["GroupName"]; }
                                    if (reader["HeaderName"] != DBNull.Value) { pref.HeaderName = (string)reader["HeaderName"]; }
                                    if (reader["BackendGroupName"] != DBNull.Value) { pref.BackendGroupName = reader["BackendGroupName"].ToString(); }
                                    if (reader["BrandID"] != DBNull.Value) { pref.BrandID = Convert.ToInt32(reader["BrandID"]); }

                                    oCD.ConfiguratorPreferences.Add(pref);

                                    break;
                                }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Copies the first row of the reader, if there is one, into the struct, and copies nothing
        /// when the reader is empty. Each column must be present in the result set, since the
        /// reader's name indexer throws for an unknown name. A null column leaves that field
        /// unchanged.
        /// </summary>
        private void FillClientStructFromRow(SqlDataReader oReader, CommonLibrary.ClientsStruct oCD)
        {
            if (oReader.Read())
            {
                // An existing ClientID wins. ContactID from the row is used only when the struct
                // arrives with Guid.Empty.
                if (oCD.ClientID == Guid.Empty && oReader["ContactID"] != DBNull.Value) { oCD.ClientID = (System.Guid)oReader["ContactID"]; }
                if (oReader["LastUpdated"] != DBNull.Value) { oCD.LastServerUpdate = (DateTime)oReader["LastUpdated"]; }
                if (oReader["ShipName"] != DBNull.Value) { oCD.ShipName = (string)oReader["ShipName"]; }
                if (oReader["ShipAddr1"] != DBNull.Value) { oCD.ShipAddr1 = (string)oReader["ShipAddr1"]; }
                if (oReader["ShipAddr2"] != DBNull.Value) { oCD.ShipAddr2 = (string)oReader["ShipAddr2"]; }
                if (oReader["ShipCity"] != DBNull.Value) { oCD.ShipCity = (string)oReader["ShipCity"]; }
                if (oReader["ShipState"] != DBNull.Value) { oCD.ShipState = (string)oReader["ShipState"]; }
                if (oReader["ShipZip"] != DBNull.Value) { oCD.ShipZip = (string)oReader["ShipZip"]; }
                if (oReader["ShipPhone"] != DBNull.Value) { oCD.ShipPhone = (string)oReader["ShipPhone"]; }
                if (oReader["ShipFax"] != DBNull.Value) { oCD.ShipFax = (string)oReader["ShipFax"]; }
                // CreditHold, BillingAsShip and HavePreferences are unboxed as int, so these
                // columns must arrive as int. Any nonzero value becomes true.
                if (oReader["CreditHold"] != DBNull.Value) { oCD.CreditHold = Convert.ToBoolean((int)oReader["CreditHold"]); }

                // The value is unboxed as double and then narrowed to float, so the column must be
                // a SQL float.
                if (oReader["ShipDiscount"] != DBNull.Value) { oCD.ShipDiscount = (float)(double)oReader["ShipDiscount"]; }
                if (oReader["ShipPaymentTerm"] != DBNull.Value) { oCD.ShipPaymentTerm = (string)oReader["ShipPaymentTerm"]; }

                if (oReader["IntegrationID"] != DBNull.Value) { oCD.IntegrationID = Convert.ToString(oReader["IntegrationID"]); }

                if (oReader["BillName"] != DBNull.Value) { oCD.BillName = (string)oReader["BillName"]; }
                if (oReader["BillAddr1"] != DBNull.Value) { oCD.BillAddr1 = (string)oReader["BillAddr1"]; }
                if (oReader["BillAddr2"] != DBNull.Value) { oCD.BillAddr2 = (string)oReader["BillAddr2"]; }
                if (oReader["BillCity"] != DBNull.Value) { oCD.BillCity = (string)oReader["BillCity"]; }
                if (oReader["BillState"] != DBNull.Value) { oCD.BillState = (string)oReader["BillState"]; }
                if (oReader["BillZip"] != DBNull.Value) { oCD.BillZip = (string)oReader["BillZip"]; }
                if (oReader["BillPhone"] != DBNull.Value) { oCD.BillPhone = (string)oReader["BillPhone"]; }
                if (oReader["BillFax"] != DBNull.Value) { oCD.BillFax = (string)oReader["BillFax"]; }
                if (oReader["BillAddr1"] != DBNull.Value) { oCD.BillAddr1 = (string)oReader["BillAddr1"]; }

                if (oReader["BillCustomerInfo"] != DBNull.Value) { oCD.BillCustomerInfo = (string)oReader["BillCustomerInfo"]; }
                if (oReader["ShipCustomerInfo"] != DBNull.Value) { oCD.ShipCustomerInfo = (string)oReader["ShipCustomerInfo"]; }

                if (oReader["BillingAsShip"] != DBNull.Value) { oCD.BillingSameAsShipping = Convert.ToBoolean((int)oReader["BillingAsShip"]); }
                if (oReader["HavePreferences"] != DBNull.Value) { oCD.HavePreferences = Convert.ToBoolean((int)oReader["HavePreferences"]); }
                // The disclaimer is kept as compressed bytes and is expanded here with
                // CommonLibrary.Zip.UnZipData.
                if (oReader["Disclaimer"] != DBNull.Value) { oCD.DisclaimerPreference = CommonLibrary.Zip.UnZipData((byte[])oReader["Disclaimer"]); }
                if (oReader["Lot"] != DBNull.Value) { oCD.Lot = (string)oReader["Lot"]; }

                if (oReader["ShipCountry"] != DBNull.Value) { oCD.ShipCountry = (string)oReader["ShipCountry"]; }
                if (oReader["BillCountry"] != DBNull.Value) { oCD.BillCountry = (string)oReader["BillCountry"]; }
                if (oReader["ShipCounty"] != DBNull.Value) { oCD.ShipCounty = (string)oReader["ShipCounty"]; }
                if (oReader["BillCounty"] != DBNull.Value) { oCD.BillCounty = (string)oReader["BillCounty"]; }
                if (oReader["CustAccountID"] != DBNull.Value) { oCD.CustAccountID = Convert.ToInt32(oReader["CustAccountID"]); }
                // The brand discounts column is also compressed. Its expanded form is handed to
                // ShipBrandDiscounts.LoadSerialization, which fills the existing object rather
                // than replacing it.
                if (oReader["ShipBrandDiscountsComp"] != DBNull.Value) { oCD.ShipBrandDiscounts.LoadSerialization(CommonLibrary.Zip.UnZipData((byte[])oReader["ShipBrandDiscountsComp"])); }
                if (oReader["clientdisclaimerID"] != DBNull.Value) { oCD.ClientDisclaimerID = Convert.ToInt32(oReader["clientdisclaimerID"]); }

                //  Phone / Fax
                if (oReader["ShipPhoneCountry"] != DBNull.Value) { oCD.ShipPhoneCountryCode = Convert.ToString(oReader["ShipPhoneCountry"]); }
                if (oReader["ShipPhoneAreaCode"] != DBNull.Value) { oCD.ShipPhoneAreaCode = Convert.ToInt32(oReader["ShipPhoneAreaCode"]); }
                if (oReader["ShipPhoneNumber"] != DBNull.Value) { oCD.ShipPhoneNumber = Convert.ToInt32(oReader["ShipPhoneNumber"]); }
                if (oReader["ShipPhoneExtension"] != DBNull.Value) { oCD.ShipPhoneExtension = Convert.ToString(oReader["ShipPhoneExtension"]); }

                if (oReader["ShipFaxCountry"] != DBNull.Value) { oCD.ShipFaxCountryCode = Convert.ToString(oReader["ShipFaxCountry"]); }
                if (oReader["ShipFaxAreaCode"] != DBNull.Value) { oCD.ShipFaxAreaCode = Convert.ToInt32(oReader["ShipFaxAreaCode"]); }
                if (oReader["ShipFaxNumber"] != DBNull.Value) { oCD.ShipFaxNumber = Convert.ToInt32(oReader["ShipFaxNumber"]); }
                if (oReader["ShipFaxExtension"] != DBNull.Value) { oCD.ShipFaxExtension = Convert.ToString(oReader["ShipFaxExtension"]); }

                if (oReader["BillPhoneCountry"] != DBNull.Value) { oCD.BillPhoneCountryCode = Convert.ToString(oReader["BillPhoneCountry"]); }
                if (oReader["BillPhoneAreaCode"] != DBNull.Value) { oCD.BillPhoneAreaCode = Convert.ToInt32(oReader["BillPhoneAreaCode"]); }
                if (oReader["BillPhoneNumber"] != DBNull.Value) { oCD.BillPhoneNumber = Convert.ToInt32(oReader["BillPhoneNumber"]); }
                if (oReader["BillPhoneExtension"] != DBNull.Value) { oCD.BillPhoneExtension = Convert.ToString(oReader["BillPhoneExtension"]); }

                if (oReader["BillFaxCountry"] != DBNull.Value) { oCD.BillFaxCountryCode = Convert.ToString(oReader["BillFaxCountry"]); }
                if (oReader["BillFaxAreaCode"] != DBNull.Value) { oCD.BillFaxAreaCode = Convert.ToInt32(oReader["BillFaxAreaCode"]); }
                if (oReader["BillFaxNumber"] != DBNull.Value) { oCD.BillFaxNumber = Convert.ToInt32(oReader["BillFaxNumber"]); }
                if (oReader["BillFaxExtension"] != DBNull.Value) { oCD.BillFaxExtension = Convert.ToString(oReader["BillFaxExtension"]); }
                if (oReader["ShipFirstName"] != DBNull.Value) { oCD.ShipFirstName = (string)oReader["ShipFirstName"]; }
                if (oReader["ShipLastName"] != DBNull.Value) { oCD.ShipLastName = (string)oReader["ShipLastName"]; }
                if (oReader["ShipEmail"] != DBNull.Value) { oCD.ShipEmail = (string)oReader["ShipEmail"]; }
                // Status is converted to int and cast to StatusTypes with no check that the value
                // is defined.
                if (oReader["Status"] != DBNull.Value) { oCD.Status = (CommonLibrary.StatusTypes)Convert.ToInt32(oReader["Status"]); }



                if (oReader["ExtraField1"] != DBNull.Value) { oCD.ContactExtraField1 = (string)oReader["ExtraField1"]; }
                if (oReader["ExtraField2"] != DBNull.Value) { oCD.ContactExtraField2 = (string)oReader["ExtraField2"]; }
                if (oReader["ExtraField3"] != DBNull.Value) { oCD.ContactExtraField3 = (string)oReader["ExtraField3"]; }
            }
        }

        /// <summary>
        /// Removes the contact through the DeleteContact procedure. Any dependent rows are the
        /// procedure's concern.
        /// </summary>
        public override void DeleteContact(System.Guid contactID)
        {
            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlCommand pplusCmd = new SqlCommand("DeleteContact", pplusConn) { CommandType = CommandType.StoredProcedure };
                pplusCmd.Parameters.AddWithValue("@ContactID", contactID);
                pplusCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Inserts or updates the contact row, and then rewrites its preferences, discount codes
        /// and client links over the same connection. A struct with Guid.Empty gets a new Guid,
        /// which is written back into oCD.ClientID so the caller sees the new ID. userID is stored
        /// only when a new row is inserted.
        /// </summary>
        public override void AddContact(CommonLibrary.ClientsStruct oCD, Guid userID)
        {
            string strSql;

            if (oCD.ClientID == Guid.Empty)
            {
                // "where 1=0" returns no rows but still gives the adapter the table's columns, so
                // a new row can be built with the right schema.
                strSql = "Select * from contacts where 1=0";
                oCD.ClientID = Guid.NewGuid();
            }
            else
            {
                // If no contact has this ID, the query returns no rows and the contact is inserted
                // under the given ID.
                strSql = "Select * from contacts where Contactid = @ContactID";
            }

            using (SqlConnection pplusConn = GetSqlConnection())
            {
                SqlDataAdapter pplusDa = new SqlDataAdapter(new SqlCommand(strSql, pplusConn) { CommandType = CommandType.Text });
                // The parameter is added in both branches. The 1=0 query does not use it.
                pplusDa.SelectCommand.Parameters.AddWithValue("@ContactID", oCD.ClientID);
                var clientData = new DataSet();
                // The command builder derives the INSERT and UPDATE commands from the select,
                // which it can do only when the select reads a single table with a key.
                var cb = new SqlCommandBuilder(pplusDa);
                // AddWithKey brings the primary key and column rules into the filled table along
                // with the columns.
                pplusDa.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                pplusDa.Fill(clientData, "Contacts");

                DataRow row;
                // With zero rows a detached new row is made, and it is added to the table only
                // after it has been filled and given its keys.
                if (clientData.Tables[0].Rows.Count == 0)
                {
                    row = clientData.Tables[0].NewRow();
                }
                else
                {
                    row = clientData.Tables[0].Rows[0];
                }
                FillContactRow(row, oCD);

                // ContactID and UserID are set only on a new row, so updating a contact never
                // changes its owning user.
                if (clientData.Tables[0].Rows.Count == 0)
                {
                    row["ContactID"] = oCD.ClientID;
                    row["UserID"] = userID;

                    clientData.Tables[0].Rows.Add(row);
                }

                // Update sends an INSERT for an added row, an UPDATE for a changed existing row,
                // and nothing if the row was not changed.
                pplusDa.Update(clientData, "Contacts");

                // When HavePreferences is false, stored preference and discount code rows are
                // neither deleted nor rewritten.
                if (oCD.HavePreferences)
                {
                    SaveContactPreferences(oCD, pplusConn);
                    SaveDiscountCodePreferences(oCD, pplusConn);
                }

                // Client links are replaced on every save, so an empty ClientIDs list removes all
                // existing links.
                SaveContactClients(oCD, pplusConn);

            }
        }

        /// <summary>
        /// Deletes all links between the contact and clients, then calls AddContactToClient once
        /// for each ID in oCD.ClientIDs, in list order.
        /// </summary>
        private void SaveContactClients(CommonLibrary.ClientsStruct oCD, SqlConnection pplusConn)
        {
            string cmdString = "DeleteContactsToClients";
            var cmd = new SqlCommand(cmdString, pplusConn)
            {
                CommandType = CommandType.StoredProcedure
            };
            cmd.Parameters.AddWithValue("@ContactID", oCD.ClientID);
            // The delete runs first, so the stored links end up matching the list rather than
            // adding to the old links.
            cmd.ExecuteNonQuery();

            cmdString = "AddContactToClient";
            foreach (var clientID in oCD.ClientIDs)
            {
                var addCmd = new SqlCommand(
                    cmdString, pplusConn) { CommandType = CommandType.StoredProcedure };
                addCmd.Parameters.AddWithValue("@ContactID", oCD.ClientID);
                addCmd.Parameters.AddWithValue("@ClientID", clientID);

                addCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Saves both code lists, pairing each with its context the same way
        /// LoadDiscountCodePreferences does, so each list goes back to the table it was read from.
        /// </summary>
        private void SaveDiscountCodePreferences(CommonLibrary.ClientsStruct oCD, SqlConnection pplusConn)
        {
            Guid clientID = oCD.ClientID;

            SaveDiscountCodePreferences(clientID, CommonLibrary.DiscountCodesContext.DiscountCodes, oCD.DiscountCodes, pplusConn);
            SaveDiscountCodePreferences(clientID, CommonLibrary.DiscountCodesContext.DiscountCodesAndPriceMatrixCodes, oCD.CustomerListPriceCodes, pplusConn);
        }

        /// <summary>
        /// Replaces one set of codes for the contact. The context picks both procedures:
        /// DiscountCodesAndPriceMatrixCodes uses the customer list price code procedures and any
        /// other value uses the discount code procedures. Each code sends its ID and Percent.
        /// </summary>
        private void SaveDiscountCodePreferences(Guid contactID, CommonLibrary.DiscountCodesContext DiscountCodesContext,
            CommonLibrary.NameValue.DiscountCodeList DiscountCodeList, SqlConnection pplusConn)
        {
            //  1.  Clear the prefs off of this contact that are relevant to the given context
            SqlCommand pplusCmd = new SqlCommand(DiscountCodesContext == CommonLibrary.DiscountCodesContext.DiscountCodesAndPriceMatrixCodes ?
                "DeleteContactsToCustomerListPriceCodes" :
                "DeleteContactsToDiscountCodes", pplusConn) { CommandType = CommandType.StoredProcedure };
            // The delete always runs, so an empty list clears that set of codes.
            pplusCmd.Parameters.AddWithValue("@contactID", contactID);
            pplusCmd.ExecuteNonQuery();

            //  if we don't have any discount codes, don't save anything
            string strSql = DiscountCodesContext == CommonLibrary.DiscountCodesContext.DiscountCodesAndPriceMatrixCodes ?
                "AddContactsToCustomerListPriceCodes" :
                "AddContactsToDiscountCodes";

            // Each code gets its own command, so one insert runs per code.
            if (DiscountCodeList.Count > 0)
            {
                foreach (CommonLibrary.NameValue.DiscountCode discountCode in DiscountCodeList)
                {
                    pplusCmd = new SqlCommand(strSql, pplusConn) { CommandType = CommandType.StoredProcedure };
                    pplusCmd.Parameters.AddWithValue("@ContactID", contactID);
                    pplusCmd.Parameters.AddWithValue("@DiscountCodeID", discountCode.ID);
                    pplusCmd.Parameters.AddWithValue("@Percentage", discountCode.Percent);
                    pplusCmd.ExecuteNonQuery();
                }
            }

        }

        /// <summary>
        /// Rewrites every preference row of the contact: old rows are deleted, then eleven standard
        /// keys are written from the typed fields, followed by one row per configurator preference.
        /// </summary>
        private void SaveContactPreferences(CommonLibrary.ClientsStruct oCD, SqlConnection pplusConn)
        {
            //  1.  Delete the old records
            string cmdString = "DeleteContactPreferences";
            SqlCommand pplusCmd = new SqlCommand(cmdString, pplusConn) { CommandType = CommandType.StoredProcedure };
            pplusCmd.Parameters.AddWithValue("@ContactID", oCD.ClientID);
            // Deleting first keeps each key stored once per contact, since the rows below are
            // always added rather than updated.
            pplusCmd.ExecuteNonQuery();

            //  2.  add the new records
            //      Standard Preferences
            cmdString = "AddContactPreference";
            // Numbers use the invariant culture so the text can be parsed back the same way by
            // LoadContactPreferences.
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "MarkupPct", oCD.MarginPctPreference.ToString(System.Globalization.CultureInfo.InvariantCulture));
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "MarkupAmt", oCD.MarginAmtPreference.ToString(System.Globalization.CultureInfo.InvariantCulture));
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "Tax1", oCD.Tax1Preference.ToString(System.Globalization.CultureInfo.InvariantCulture));
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "Tax2", oCD.Tax2Preference.ToString(System.Globalization.CultureInfo.InvariantCulture));
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "FreightPct", oCD.FreightPctPreference.ToString(System.Globalization.CultureInfo.InvariantCulture));
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "FreightAmt", oCD.FreightAmtPreference.ToString(System.Globalization.CultureInfo.InvariantCulture));
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "LaborAmt", oCD.LaborAmtPreference.ToString(System.Globalization.CultureInfo.InvariantCulture));
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "LaborPct", oCD.LaborPctPreference.ToString(System.Globalization.CultureInfo.InvariantCulture));
            // bool.ToString writes "True" or "False", which the load side reads with
            // Convert.ToBoolean.
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "LaborTaxable", oCD.LaborTaxablePreference.ToString());
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "FrieghtTaxable", oCD.FreightTaxablePreference.ToString());
            // The enum is stored as its integer text, and the load side converts it back with
            // Convert.ToInt32.
            AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, "PricingType", ((int)oCD.MarkupType).ToString());
            //  Configurator preferences
            foreach (CommonLibrary.Preferences.clsPreferences oPref in oCD.ConfiguratorPreferences)
            {
                // Configurator preferences keep their answer name, group, header, backend group
                // and brand, which the standard keys do not have.
                AddContactPreferenceRow(cmdString, pplusConn, oCD.ClientID, oPref.Name, oPref.AnswerName, oPref.AnswerValue,
                    oPref.GroupName, oPref.HeaderName, oPref.BackendGroupName, oPref.BrandID);
            }
        }

        /// <summary>
        /// Adds one standard preference row through the given procedure, using the same text as
        /// both the answer name and the answer value.
        /// </summary>
        private void AddContactPreferenceRow(string cmdString, SqlConnection pplusConn, Guid contactID,
               string name, string value)
        {
            SqlCommand pplusCmd = new SqlCommand(cmdString, pplusConn) { CommandType = CommandType.StoredProcedure };
            pplusCmd.Parameters.AddWithValue("@ContactID", contactID);
            pplusCmd.Parameters.AddWithValue("@Name", name);
            // The one value is sent twice, so QuestionAnswerName and QuestionAnswerValue hold the
            // same text for standard keys.
            pplusCmd.Parameters.AddWithValue("@QuestionAnswerName", value);
            pplusCmd.Parameters.AddWithValue("@QuestionAnswerValue", value);
            // Standard keys have no group, backend group or brand, so these parameters are sent as
            // SQL NULL.
            pplusCmd.Parameters.AddWithValue("@GroupName", DBNull.Value);
            pplusCmd.Parameters.AddWithValue("@BackendGroupName", DBNull.Value);
            pplusCmd.Parameters.AddWithValue("@BrandID", DBNull.Value);

            pplusCmd.ExecuteNonQuery();
        }
        #endregion



    }
}
