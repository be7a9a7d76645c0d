/*
 * Saves the parts of a quotation that live in tables beside the main quote row, and checks whether
 * the lineitems table has a description column. SaveQuoteRowSchemaVersionTwoTables is the entry
 * point: it runs one saver per section in a fixed order, all on the caller's connection. Most
 * savers follow one pattern: if the section holds data, an overload taking the extracted values
 * writes it; otherwise the quote's rows in that table are deleted by QuoteID, so nothing stale
 * remains. Payment and deposit data is upserted through a DataSet and SqlCommandBuilder. Contact,
 * billing and sold-to data go through stored procedures that receive only the fields that are
 * filled in.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Data;
using System.Linq;

using TormeVex;
using TormeVex.StockUnits;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;


namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Private

        /// <summary>
        /// Probes the schema by running a query that names the column. It opens its own connection
        /// from sDataBaseLocation, so it needs no caller connection. Open sits outside the try, so
        /// a connection failure propagates. Any error from the query itself, such as the column not
        /// existing, is swallowed and reported as false.
        /// </summary>
        private bool HaveDescriptionColumn()
        {
            // Stays false unless the probe query completes without throwing.
            bool haveDescriptionColumn = false;

            using (SqlConnection oTestConnection = new SqlConnection())
            {
                oTestConnection.ConnectionString = sDataBaseLocation;
                oTestConnection.Open();
                // The WHERE 1=0 filter returns no rows, but SQL Server still has to bind the
                // column list. An unknown "description" column therefore raises an error while an
                // existing one succeeds cheaply.
                using (SqlCommand oTestCommand = new SqlCommand("select description from lineitems where 1=0", oTestConnection))
                {
                    try
                    {
                        oTestCommand.ExecuteNonQuery();
                        // Reached only when ExecuteNonQuery did not throw, which is taken to mean
                        // the column exists.
                        haveDescriptionColumn = true;
                    }
                    catch
                    {
                    }
                }
            }
            return haveDescriptionColumn;
        }

        /// <summary>
        /// The caller must pass an open connection, because most of these savers run commands on it
        /// directly. Only the certification and order-ack savers open their own connection when
        /// given null. quoteLastModified reaches only the contact and billing savers, which forward
        /// it to their stored procedures. Each step either writes or deletes its own table, so
        /// after the whole call every section's table reflects the quote's current state.
        /// </summary>
        private void SaveQuoteRowSchemaVersionTwoTables(clsQuotation oQuote, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            SaveQuoteAdditionalFields(oQuote, pplusConn);
            SaveQuoteCertification(oQuote, pplusConn);
            SaveQuoteContact(oQuote, pplusConn, quoteLastModified);
            SaveQuoteFlagMessage(oQuote, pplusConn);
            SaveQuoteOrderAck(oQuote, pplusConn);
            SaveQuoteShippingAddress(oQuote, pplusConn);
            SaveQuoteBillingAddress(oQuote, pplusConn, quoteLastModified);
            SaveQuoteSoldToInfo(oQuote, pplusConn);
            SaveQuotePaymentDepositInformation(oQuote, pplusConn);
            SaveQuoteOpportunity(oQuote, pplusConn);
            SaveQuoteSpecialOrderUnit(oQuote, pplusConn);
            SaveQuoteCustomerProjectInfo(oQuote, pplusConn);
            SaveQuoteTotalLinePKAttributes(oQuote, pplusConn);
        }

        /// <summary>
        /// Payment and deposit are handled independently with the same code, and the prefix string
        /// picks both the table and its column names. For example, "Deposit" gives the table
        /// QuoteDepositInformation, the key column DepositQuoteID, and columns such as
        /// DepositAmount.
        /// </summary>
        private void SaveQuotePaymentDepositInformation(
            clsQuotation oQuote,
            SqlConnection pplusConn)
        {
            // A missing object and one whose HaveData returns false are treated alike. The stored
            // row is removed, so a quote that drops its payment details does not keep the old row.
            if (oQuote.PaymentInformation != null && oQuote.PaymentInformation.HaveData())
            {
                SaveQuotePaymentDepositInformation(oQuote, oQuote.PaymentInformation, "Payment", pplusConn);
            }
            else DeleteQuotePaymentDepositInformation(oQuote, "Payment", pplusConn);

            if (oQuote.DepositInformation != null && oQuote.DepositInformation.HaveData())
            {
                SaveQuotePaymentDepositInformation(oQuote, oQuote.DepositInformation, "Deposit", pplusConn);
            }
            else DeleteQuotePaymentDepositInformation(oQuote, "Deposit", pplusConn);
        }

        /// <summary>
        /// Removes every row keyed to this quote from QuotePaymentInformation or
        /// QuoteDepositInformation, chosen by the prefix. Here it is only called with "Payment" or
        /// "Deposit". Deleting when no row exists simply affects zero rows.
        /// </summary>
        private void DeleteQuotePaymentDepositInformation(
            clsQuotation oQuote,
            string p,
            SqlConnection pplusConn)
        {
            SqlCommand command = new SqlCommand("delete FROM Quote" + p + "Information where " + p + "QuoteID = @QuoteID", pplusConn);
            SqlParameter pTransactionId = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            pTransactionId.Value = oQuote.QuotationID;
            command.Parameters.Add(pTransactionId);
            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Upserts one row: it loads the quote's existing row if there is one, otherwise creates a
        /// new row with its key set. It then overwrites the columns from oPI, and Update sends an
        /// UPDATE or an INSERT depending on the row's state.
        /// </summary>
        private void SaveQuotePaymentDepositInformation(
            clsQuotation oQuote,
            PaymentInformation oPI,
            string p,
            SqlConnection pplusConn)
        {
            SqlCommand oCmd = null;
            DataSet dsPaymentDepositInformation;
            DataRow oPaymentDepositInformationRow;
            // Records whether the row came from the database (update) or was just created
            // (insert). This decides whether the row must be added to the table before Update.
            bool bUpdatePaymenDepositInformation = false;

            // SELECT * loads every column of the table. The command builder generates its INSERT
            // and UPDATE statements from this query's column list.
            oCmd = new SqlCommand("SELECT * FROM Quote" + p + "Information WHERE " + p + "QuoteID = @QuoteID", pplusConn);

            //USE SPECIFIC PARAMETERS!!!
            SqlParameter pTransactionId = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);

            pTransactionId.Value = oQuote.QuotationID;

            // Add the Parameter to the parameters of the Command.
            oCmd.Parameters.Add(pTransactionId);

            oCmd.CommandTimeout = CommandTimeOut;
            oCmd.CommandType = CommandType.Text;

            SqlDataAdapter odAd = new SqlDataAdapter(oCmd);
            dsPaymentDepositInformation = new DataSet();

            // The builder attaches to the adapter and produces the insert and update commands when
            // Update runs. Generating an UPDATE requires the select to return a primary key or
            // unique column.
            SqlCommandBuilder oSCB = new SqlCommandBuilder(odAd);

            // AddWithKey makes Fill load the key information the command builder needs. Without
            // it, updating an existing row fails when the update command is generated.
            odAd.MissingSchemaAction = MissingSchemaAction.AddWithKey;

            // The DataSet is new, so the table filled here is always Tables[0], as the code below
            // assumes.
            odAd.Fill(dsPaymentDepositInformation, "Quote" + p + "Information");

            // Only the first row is used. When a matching row exists, the insert branch below is
            // never taken.
            if (dsPaymentDepositInformation.Tables[0].Rows.Count > 0)
            {
                bUpdatePaymenDepositInformation = true;
                oPaymentDepositInformationRow = dsPaymentDepositInformation.Tables[0].Rows[0];
            }
            else
            {
                oPaymentDepositInformationRow = dsPaymentDepositInformation.Tables[0].NewRow();
                // The key column is set only on new rows. Existing rows already carry it and keep
                // it unchanged.
                oPaymentDepositInformationRow[p + "QuoteID"] = oQuote.QuotationID;
                bUpdatePaymenDepositInformation = false;
            }
            // DateTime.MinValue stands for "no date" and is stored as NULL instead of the year-one
            // value.
            if (oPI.PaymentDate != DateTime.MinValue)
            {
                oPaymentDepositInformationRow[p + "Date"] = oPI.PaymentDate;
            }
            else
            {
                oPaymentDepositInformationRow[p + "Date"] = DBNull.Value;
            }

            oPaymentDepositInformationRow[p + "Amount"] = oPI.Amount;
            oPaymentDepositInformationRow[p + "DiscountPercentage"] = oPI.DiscountPercentage;
            oPaymentDepositInformationRow[p + "CheckNumber"] = oPI.CheckNumber;
            // The enum is stored as its integer value.
            oPaymentDepositInformationRow[p + "CreditCardType"] = (int)oPI.CreditCardType;

            // The encrypted card number is written only when one is supplied. With an empty
            // number, an existing row keeps its stored value and a new row gets the column's
            // default. This differs from the authorization and account numbers below, which are
            // set to NULL.
            if (oPI.CreditCardNumber.Length > 0)
            {
                oPaymentDepositInformationRow[p + "CreditCardNumber"] =
                    EnCrypt(oPI.CreditCardNumber);
            }
            //added this because apparently the date we're trying to parse
            //isn't always in a valid format.
            DateTime tmpDate;
            // The raw string is stored, not tmpDate, so the parse only checks that the value is
            // readable. The check uses the current culture. A string equal to DateTime.MinValue
            // formatted as yyyy-MM-dd also counts as "no expiration" and becomes NULL.
            if (DateTime.TryParse(oPI.ExpirationDate, out tmpDate)
                && oPI.ExpirationDate != DateTime.MinValue.ToString("yyyy-MM-dd"))
            {
                oPaymentDepositInformationRow[p + "ExpirationDate"] = oPI.ExpirationDate;
            }
            else
            {
                oPaymentDepositInformationRow[p + "ExpirationDate"] = DBNull.Value;
            }
            oPaymentDepositInformationRow[p + "TaxExemptNumber"] = oPI.TaxExemptNumber;
            oPaymentDepositInformationRow[p + "Notes"] = oPI.PaymentNotes;
            // The plain authorization and account columns are always cleared. These values are
            // kept only in the encrypted columns set below.
            oPaymentDepositInformationRow[p + "AuthorizationNumber"] = DBNull.Value;
            oPaymentDepositInformationRow[p + "AccountNumber"] = DBNull.Value;
            // When the method is NotSet the column is left alone. An existing row keeps its
            // previous method, and a new row gets the database default.
            if (oPI.PaymentMethod != PaymentMethod.NotSet)
            {
                oPaymentDepositInformationRow[p + "Method"] = ((int)oPI.PaymentMethod);
            }

            // Null and empty both store NULL. A non-empty value is encrypted before storage.
            if (oPI.AuthorizationNumber != null && oPI.AuthorizationNumber.Length > 0)
            {
                oPaymentDepositInformationRow[p + "AuthorizationNumberEnc"] =
                    EnCrypt(oPI.AuthorizationNumber);
            }
            else
            {
                oPaymentDepositInformationRow[p + "AuthorizationNumberEnc"] = DBNull.Value;
            }

            if (oPI.AccountNumber != null && oPI.AccountNumber.Length > 0)
            {
                oPaymentDepositInformationRow[p + "AccountNumberEnc"] =
                    EnCrypt(oPI.AccountNumber);
            }
            else
            {
                oPaymentDepositInformationRow[p + "AccountNumberEnc"] = DBNull.Value;
            }

            oPaymentDepositInformationRow[p + "SubscriptionId"] = oPI.SubscriptionId;

            // An existing row was changed in place and is already tracked as modified. A new row
            // must be added to the table, or Update would ignore it.
            if (bUpdatePaymenDepositInformation == false)
            {
                dsPaymentDepositInformation.Tables[0].Rows.Add(oPaymentDepositInformationRow);
            }
            // Sends one statement per changed row: an INSERT for a newly added row, an UPDATE for
            // a modified one.
            odAd.Update(dsPaymentDepositInformation, "Quote" + p + "Information");
        }
        /// <summary>
        /// Saves the certification.
        /// </summary>
        /// <param name="oQuote">The o quote.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        public override void SaveQuoteCertification(clsQuotation oQuote, SqlConnection pplusConn)
        {
            // With no connection, it opens a temporary one and calls itself. The recursive call
            // takes one of the branches below, and the using block closes the connection
            // afterwards. A null, empty or literal "Empty" certificate deletes the stored
            // certification instead of saving it.
            if (pplusConn == null)
            {
                using (SqlConnection newconn = new SqlConnection(this.sDataBaseLocation))
                {
                    newconn.Open();
                    SaveQuoteCertification(oQuote, newconn);
                }
            }
            else if (oQuote.XMLCertificate != null
                && oQuote.XMLCertificate.Length > 0
                && oQuote.XMLCertificate != "Empty")
            {
                SaveQuoteCertification(oQuote.XMLCertificate, oQuote.QuotationID, pplusConn);
            }
            else DeleteQuoteCertification(oQuote.QuotationID, pplusConn);
        }

        /// <summary>
        /// Contact data is saved only when both clientinfo and ProjectOwner are present. If either
        /// one is null, the QuoteContact row is deleted, even though the other could still hold
        /// data.
        /// </summary>
        private void SaveQuoteContact(clsQuotation oQuote, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            if (oQuote.clientinfo != null && oQuote.ProjectOwner != null)
            {
                using (SqlCommand command = CreateCommand(pplusConn, "dbo.SaveQuoteContact", CommandType.StoredProcedure))
                {
                    command.Parameters.AddWithValue("@QuoteID", oQuote.QuotationID);
                    // Both objects are serialized and passed through Zip.ZipData before being
                    // sent. The procedure therefore receives transformed values, not the plain
                    // serialization.
                    command.Parameters.AddWithValue("@ContactComp", Zip.ZipData(oQuote.clientinfo.GetSerialization()));
                    command.Parameters.AddWithValue("@ProjectOwnerComp", Zip.ZipData(oQuote.ProjectOwner.GetSerialization()));
                    command.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                    command.ExecuteNonQuery();
                }
            }
            else
            {
                // Deleting by QuoteID affects zero rows when no contact was stored, so this branch
                // is harmless for a quote that never had one.
                using (SqlCommand command = CreateCommand(pplusConn,
                    "delete FROM QuoteContact where QuoteID = @QuoteID", CommandType.Text))
                {
                    SqlParameter quoteID = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    quoteID.Value = oQuote.QuotationID;
                    command.Parameters.Add(quoteID);
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Saves the opportunity.
        /// </summary>
        /// <param name="oQuote">The o quote.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        private void SaveQuoteOpportunity(clsQuotation oQuote, SqlConnection pplusConn)
        {
            // An opportunity whose ID is the string "-1" is treated as absent, and any stored
            // opportunity for the quote is deleted.
            if (oQuote.Opportunity != null && oQuote.Opportunity.ID != "-1")
            {
                SaveQuoteOpportunity(oQuote.Opportunity.GetSerialization(),
                    oQuote.QuotationID,
                    pplusConn,
                    oQuote.Opportunity.AccountStatus,
                    oQuote.Opportunity.ID);
            }
            else DeleteQuoteOpportunity(oQuote.QuotationID, pplusConn);
        }

        private void SaveQuoteFlagMessage(clsQuotation oQuote, SqlConnection pplusConn)
        {
            // Whitespace-only messages count as empty and cause a delete. A message that is kept
            // is stored trimmed.
            if (oQuote.QuoteFlagMessage != null && oQuote.QuoteFlagMessage.Trim().Length > 0)
            {
                SaveQuoteFlagMessage(
                    oQuote.QuoteFlagMessage.Trim(),
                    oQuote.QuotationID, pplusConn);
            }
            else DeleteQuoteFlagMessage(oQuote.QuotationID, pplusConn);
        }

        private void SaveQuoteAdditionalFields(clsQuotation oQuote, SqlConnection pplusConn)
        {
            // A null or zero-length AdditionalFields deletes the quote's additional-fields rows.
            // Otherwise the whole value is passed to the overload.
            if (oQuote.AdditionalFields != null && oQuote.AdditionalFields.Length > 0)
            {
                SaveQuoteAdditionalFields(
                    oQuote.AdditionalFields,
                    oQuote.QuotationID, pplusConn);
            }
            else DeleteQuoteAdditionalFields(oQuote.QuotationID, pplusConn);
        }

        /// <summary>
        /// Saves the order ack.
        /// </summary>
        /// <param name="oQuote">The quote.</param>
        /// <param name="pplusConn">The pplus conn.</param>
        private void SaveQuoteOrderAck(clsQuotation oQuote, SqlConnection pplusConn)
        {
            // Uses the same null-connection handling as SaveQuoteCertification. A temporary
            // connection is opened, the method calls itself, and the connection closes when the
            // using block ends. A null, empty or "Empty" acknowledgement deletes the stored one.
            if (pplusConn == null)
            {
                using (SqlConnection newconn = new SqlConnection(sDataBaseLocation))
                {
                    newconn.Open();
                    SaveQuoteOrderAck(oQuote, newconn);
                }
            }
            else if (oQuote.XMLAcknowledgement != null &&
                oQuote.XMLAcknowledgement.Length > 0 &&
                oQuote.XMLAcknowledgement != "Empty")
            {
                SaveQuoteOrderAck(
                    oQuote.XMLAcknowledgement,
                    oQuote.QuotationID, pplusConn);
            }
            else DeleteQuoteOrderAck(oQuote.QuotationID, pplusConn);
        }

        private void SaveQuoteCustomerProjectInfo(clsQuotation oQuote, SqlConnection pplusConn)
        {
            // Only the presence of clientinfo decides whether project info is saved or deleted.
            // The whole quote is handed to the overload.
            if (oQuote.clientinfo != null)
            {
                SaveQuoteCustomerProjectInfo(oQuote, oQuote.QuotationID, pplusConn);
            }
            else DeleteQuoteCustomerProjectInfo(oQuote.QuotationID, pplusConn);
        }

        /// <summary>
        /// Deletes first and then reinserts, so the stored attributes always match the current list
        /// exactly. An empty list leaves the test with no stored attributes. LinePKAttributes must
        /// not be null, because Count is read directly.
        /// </summary>
        private void SavePKTestTotalLinePKAttributes(PKTest pkTest, SqlConnection pplusConn)
        {
            DeletePKTestTotalLinePKAttributes(pkTest.PKTestID, pplusConn);

            if (pkTest.LinePKAttributes.Count > 0)
            {
                SavePKTestTotalLinePKAttributes(pkTest, pkTest.PKTestID, pplusConn);
            }
        }

        /// <summary>
        /// Same delete-then-reinsert approach as for PK tests, applied to the quote's own
        /// LinePKAttributes. Removed entries therefore disappear from the database rather than
        /// lingering.
        /// </summary>
        private void SaveQuoteTotalLinePKAttributes(clsQuotation quote, SqlConnection pplusConn)
        {
            DeleteQuoteTotalLinePKAttributes(quote.QuotationID, pplusConn);

            if (quote.LinePKAttributes.Count > 0)
            {
                SaveQuoteTotalLinePKAttributes(quote, quote.QuotationID, pplusConn);
            }
        }

        private void SaveQuoteShippingAddress(
            clsQuotation oQuote,
            SqlConnection pplusConn)
        {
            // quoteShippingInfo is dereferenced without a null check, so it must always be set. A
            // shipping row is kept if either the shipping info has fields or the project owner has
            // a shipping name. Only when neither holds is it deleted.
            if (oQuote.quoteShippingInfo.HasShippingFields()
                || (oQuote.ProjectOwner != null && oQuote.ProjectOwner.HaveShippingName))
            {
                SaveQuoteShippingAddress(oQuote.quoteShippingInfo,
                    oQuote.ProjectOwner,
                    oQuote.QuotationID, pplusConn);
            }
            else DeleteQuoteQuoteShippingAddress(oQuote.QuotationID, pplusConn);
        }

        /// <summary>
        /// Only non-empty billing fields are sent as parameters, so the stored procedure must
        /// declare defaults for every optional parameter. Otherwise SQL Server rejects the call as
        /// missing a parameter. QuoteBillingInfo must not be null, because HasBillingInfo is read
        /// directly.
        /// </summary>
        private void SaveQuoteBillingAddress(clsQuotation quote, SqlConnection brabeRenConn, DateTime quoteLastModified)
        {
            if (quote.QuoteBillingInfo.HasBillingInfo)
            {
                using (SqlCommand command = CreateCommand(brabeRenConn, "SaveQuoteBillingAddress", CommandType.StoredProcedure))
                {
                    command.Parameters.AddWithValue("@QuoteID", quote.QuotationID);
                    command.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);

                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.Name))
                        command.Parameters.AddWithValue("@Name", quote.QuoteBillingInfo.Name);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.Address1))
                        command.Parameters.AddWithValue("@Address1", quote.QuoteBillingInfo.Address1);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.Address2))
                        command.Parameters.AddWithValue("@Address2", quote.QuoteBillingInfo.Address2);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.Address3))
                        command.Parameters.AddWithValue("@Address3", quote.QuoteBillingInfo.Address3);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.City))
                        command.Parameters.AddWithValue("@City", quote.QuoteBillingInfo.City);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.County))
                        command.Parameters.AddWithValue("@County", quote.QuoteBillingInfo.County);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.State))
                        command.Parameters.AddWithValue("@State", quote.QuoteBillingInfo.State);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.Country))
                        command.Parameters.AddWithValue("@Country", quote.QuoteBillingInfo.Country);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.PostalCode))
                        command.Parameters.AddWithValue("@PostalCode", quote.QuoteBillingInfo.PostalCode);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.Phone))
                        command.Parameters.AddWithValue("@Phone", quote.QuoteBillingInfo.Phone);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.MobilePhone))
                        command.Parameters.AddWithValue("@MobilePhone", quote.QuoteBillingInfo.MobilePhone);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.Email))
                        command.Parameters.AddWithValue("@Email", quote.QuoteBillingInfo.Email);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.Fax))
                        command.Parameters.AddWithValue("@Fax", quote.QuoteBillingInfo.Fax);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.CustomField1))
                        command.Parameters.AddWithValue("@CustomField1", quote.QuoteBillingInfo.CustomField1);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.CustomField2))
                        command.Parameters.AddWithValue("@CustomField2", quote.QuoteBillingInfo.CustomField2);
                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.CustomField3))
                        command.Parameters.AddWithValue("@CustomField3", quote.QuoteBillingInfo.CustomField3);

                    // AddressOverride is always sent, unlike the string fields around it, so the
                    // procedure always receives its current value.
                    command.Parameters.AddWithValue("@AddressOverride", quote.QuoteBillingInfo.AddressOverride);

                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.Instructions))
                        command.Parameters.AddWithValue("@Instructions", quote.QuoteBillingInfo.Instructions);

                    if (!string.IsNullOrEmpty(quote.QuoteBillingInfo.IntegrationID))
                        command.Parameters.AddWithValue("@IntegrationID", quote.QuoteBillingInfo.IntegrationID);


                    command.ExecuteNonQuery();
                }
            }
            else
            {
                // When HasBillingInfo is false, a separate stored procedure removes the billing
                // address. It needs only the quote ID.
                using (SqlCommand command = CreateCommand(brabeRenConn, "DeleteQuoteBillingAddress", CommandType.StoredProcedure))
                {
                    command.Parameters.AddWithValue("@QuoteID", quote.QuotationID);

                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Does nothing when AppConfig is null. Otherwise it handles shipping, billing and job-info
        /// addresses in turn, and EnableSoldToSearch decides which of them run. One command object
        /// is reused for all three, and each section fills it with only the non-empty fields. The
        /// section then calls the Save procedure if any field was added and the Delete procedure if
        /// none was.
        /// </summary>
        private void SaveQuoteSoldToInfo(clsQuotation Quote, SqlConnection BrabeRenConn)
        {
            if (AppConfig == null)
                return;
            using (SqlCommand cmdQuote = new SqlCommand())
            {
                cmdQuote.Connection = BrabeRenConn;

                cmdQuote.CommandType = System.Data.CommandType.StoredProcedure;
                cmdQuote.CommandTimeout = CommandTimeOut;
                cmdQuote.Parameters.Clear();
                // With clientinfo null, no field parameters are added, so the section falls
                // through to the delete procedure.
                if (AppConfig.EnableSoldToSearch.Contains("Shipping"))
                {
                    if (Quote.clientinfo != null)
                    {
                    if (!String.IsNullOrEmpty(Quote.clientinfo.ShipName))
                        cmdQuote.Parameters.AddWithValue("@Name", Quote.clientinfo.ShipName);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.ShipAddr1))
                        cmdQuote.Parameters.AddWithValue("@Address1", Quote.clientinfo.ShipAddr1);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.ShipAddr2))
                        cmdQuote.Parameters.AddWithValue("@Address2", Quote.clientinfo.ShipAddr2);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.ShipCity))
                        cmdQuote.Parameters.AddWithValue("@City", Quote.clientinfo.ShipCity);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.ShipState))
                        cmdQuote.Parameters.AddWithValue("@State", Quote.clientinfo.ShipState);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.ShipZip))
                        cmdQuote.Parameters.AddWithValue("@PostalCode", Quote.clientinfo.ShipZip);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.ShipPhone))
                        cmdQuote.Parameters.AddWithValue("@Phone", Quote.clientinfo.ShipPhone);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.ShipMobilePhone))
                        cmdQuote.Parameters.AddWithValue("@MobilePhone", Quote.clientinfo.ShipMobilePhone);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.ShipEmail))
                        cmdQuote.Parameters.AddWithValue("@Email", Quote.clientinfo.ShipEmail);
                    }
                    // The parameter count is checked before @QuoteID is added, so the ID never
                    // counts as data. For example, a quote whose only shipping value is ShipCity
                    // has Count 1 and calls SaveQuoteSoldToShippingAddress with @City and
                    // @QuoteID. A quote with no shipping values has Count 0 and calls the delete
                    // procedure.
                    if (cmdQuote.Parameters.Count != 0)
                        cmdQuote.CommandText = "SaveQuoteSoldToShippingAddress";
                    else
                        cmdQuote.CommandText = "DeleteQuoteSoldToShippingAddress";
                    // Both the save and the delete procedure receive the quote ID, added last so
                    // it does not affect the decision above.
                    cmdQuote.Parameters.AddWithValue("@QuoteID", Quote.QuotationID);
                    cmdQuote.ExecuteNonQuery();
                }
                // The billing section must clear the parameters first, because the shipping
                // section's parameters, including @QuoteID, are still on the shared command.
                if (AppConfig.EnableSoldToSearch.Contains("Billing"))
                {
                    cmdQuote.Parameters.Clear();
                    if (Quote.clientinfo != null)
                    {
                    // The billing and job-info sections reuse the same parameter names as
                    // shipping. Each is sent to its own procedure, so the names never clash within
                    // one call.
                    if (!String.IsNullOrEmpty(Quote.clientinfo.BillName))
                        cmdQuote.Parameters.AddWithValue("@Name", Quote.clientinfo.BillName);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.BillAddr1))
                        cmdQuote.Parameters.AddWithValue("@Address1", Quote.clientinfo.BillAddr1);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.BillAddr2))
                        cmdQuote.Parameters.AddWithValue("@Address2", Quote.clientinfo.BillAddr2);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.BillCity))
                        cmdQuote.Parameters.AddWithValue("@City", Quote.clientinfo.BillCity);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.BillState))
                        cmdQuote.Parameters.AddWithValue("@State", Quote.clientinfo.BillState);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.BillZip))
                        cmdQuote.Parameters.AddWithValue("@PostalCode", Quote.clientinfo.BillZip);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.BillPhone))
                        cmdQuote.Parameters.AddWithValue("@Phone", Quote.clientinfo.BillPhone);
                    if (!string.IsNullOrEmpty(Quote.clientinfo.BillMobilePhone))
                        cmdQuote.Parameters.AddWithValue("@MobilePhone", Quote.clientinfo.BillMobilePhone);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.BillEmail))
                        cmdQuote.Parameters.AddWithValue("@Email", Quote.clientinfo.BillEmail);
                    }
                    // Billing uses the same count rule as shipping. Only the Bill* fields added
                    // just above are counted, because the parameters were cleared first.
                    if (cmdQuote.Parameters.Count != 0)
                        cmdQuote.CommandText = "SaveQuoteSoldToBillingAddress";
                    else
                        cmdQuote.CommandText = "DeleteQuoteSoldToBillingAddress";
                    cmdQuote.Parameters.AddWithValue("@QuoteID", Quote.QuotationID);
                    cmdQuote.ExecuteNonQuery();
                }

                // Job info is the third optional section and follows the same clear, fill, count
                // and execute sequence.
                if (AppConfig.EnableSoldToSearch.Contains("Job Info"))
                {
                    cmdQuote.Parameters.Clear();
                    if (Quote.clientinfo != null)
                    {
                    if (!String.IsNullOrEmpty(Quote.clientinfo.JobName))
                        cmdQuote.Parameters.AddWithValue("@Name", Quote.clientinfo.JobName);
                    // JobAddress is sent as @Address1, matching the first address line of the
                    // other sections.
                    if (!String.IsNullOrEmpty(Quote.clientinfo.JobAddress))
                        cmdQuote.Parameters.AddWithValue("@Address1", Quote.clientinfo.JobAddress);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.JobAddress2))
                        cmdQuote.Parameters.AddWithValue("@Address2", Quote.clientinfo.JobAddress2);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.JobCity))
                        cmdQuote.Parameters.AddWithValue("@City", Quote.clientinfo.JobCity);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.JobState))
                        cmdQuote.Parameters.AddWithValue("@State", Quote.clientinfo.JobState);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.JobZip))
                        cmdQuote.Parameters.AddWithValue("@PostalCode", Quote.clientinfo.JobZip);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.JobPhone))
                        cmdQuote.Parameters.AddWithValue("@Phone", Quote.clientinfo.JobPhone); 
                    if (!string.IsNullOrEmpty(Quote.clientinfo.JobMobilePhone))
                        cmdQuote.Parameters.AddWithValue("@MobilePhone", Quote.clientinfo.JobMobilePhone);
                    if (!String.IsNullOrEmpty(Quote.clientinfo.JobEmail))
                        cmdQuote.Parameters.AddWithValue("@Email", Quote.clientinfo.JobEmail);
                    }
                    // An empty job-info section, whether from a null clientinfo or blank fields,
                    // calls the delete procedure.
                    if (cmdQuote.Parameters.Count != 0)
                        cmdQuote.CommandText = "SaveQuoteSoldToJobInfoAddress";
                    else
                        cmdQuote.CommandText = "DeleteQuoteSoldToJobInfoAddress";
                    cmdQuote.Parameters.AddWithValue("@QuoteID", Quote.QuotationID);
                    cmdQuote.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// Delegates to m_oResourceSchedulingDataAccess and passes no connection, so it runs
        /// outside the connection the other savers share.
        /// </summary>
        public override void SaveQuoteNotes(Guid quoteID, string quoteNotes)
        {
            m_oResourceSchedulingDataAccess.SaveQuoteNotes(quoteID, quoteNotes);
        }

        private void SaveQuoteSpecialOrderUnit(clsQuotation oQuote, SqlConnection pplusConn)
        {
            // HasSpecialOrderData decides the branch. When the quote has no special-order data,
            // the stored special-order unit is deleted.
            if (oQuote.HasSpecialOrderData())
            {
                SaveQuoteSpecialOrderUnit(oQuote, pplusConn, oQuote.QuotationID);
            }

            else DeleteQuoteSpecialOrderUnit(oQuote.QuotationID, pplusConn);
        }


        /// <summary>
        /// Each delete helper removes every row for the quote from one fixed table, with QuoteID
        /// passed as a typed uniqueidentifier parameter. A quote with no rows simply affects zero
        /// rows and raises no error.
        /// </summary>
        private void DeleteQuoteAdditionalFields(Guid quoteID, SqlConnection pplusConn)
        {
            SqlCommand command = new SqlCommand(
                "delete FROM QuoteAdditionalFields where QuoteID = @QuoteID", pplusConn);

            SqlParameter pQuoteiD = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            pQuoteiD.Value = quoteID;
            command.Parameters.Add(pQuoteiD);

            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Called when the certificate is null, empty or the literal "Empty".
        /// </summary>
        private void DeleteQuoteCertification(Guid quoteID, SqlConnection pplusConn)
        {
            SqlCommand command = new SqlCommand(
                "delete FROM QuoteCertification where QuoteID = @QuoteID", pplusConn);

            SqlParameter pQuoteiD = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            pQuoteiD.Value = quoteID;
            command.Parameters.Add(pQuoteiD);

            command.ExecuteNonQuery();
        }

        /// <summary>
        /// The table here is QuoteOpportunities, plural, unlike the singular names of the other
        /// tables.
        /// </summary>
        private void DeleteQuoteOpportunity(Guid quoteID, SqlConnection pplusConn)
        {
            SqlCommand command = new SqlCommand(
                "delete FROM QuoteOpportunities where QuoteID = @QuoteID", pplusConn);

            SqlParameter pQuoteiD = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            pQuoteiD.Value = quoteID;
            command.Parameters.Add(pQuoteiD);

            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Runs when the trimmed flag message is empty, so a whitespace-only message also clears
        /// the stored one.
        /// </summary>
        private void DeleteQuoteFlagMessage(Guid quoteID, SqlConnection pplusConn)
        {
            SqlCommand command = new SqlCommand(
                "delete FROM QuoteFlagMessage where QuoteID = @QuoteID", pplusConn);

            SqlParameter pQuoteiD = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            pQuoteiD.Value = quoteID;
            command.Parameters.Add(pQuoteiD);

            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Reached from SaveQuoteOrderAck only after a connection is available, either the caller's
        /// or the temporary one it opened.
        /// </summary>
        private void DeleteQuoteOrderAck(Guid quoteID, SqlConnection pplusConn)
        {
            SqlCommand command = new SqlCommand(
                "delete FROM QuoteOrderAck where QuoteID = @QuoteID", pplusConn);

            SqlParameter pQuoteiD = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            pQuoteiD.Value = quoteID;
            command.Parameters.Add(pQuoteiD);

            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Despite the doubled "Quote" in its name, this deletes from the QuoteShippingAddress
        /// table. It is used when neither the shipping info nor the project owner supplies shipping
        /// data.
        /// </summary>
        private void DeleteQuoteQuoteShippingAddress(Guid quoteID, SqlConnection pplusConn)
        {
            SqlCommand command = new SqlCommand(
                "delete FROM QuoteShippingAddress where QuoteID = @QuoteID", pplusConn);

            SqlParameter pQuoteiD = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            pQuoteiD.Value = quoteID;
            command.Parameters.Add(pQuoteiD);

            command.ExecuteNonQuery();
        }
        #endregion
    }
}
