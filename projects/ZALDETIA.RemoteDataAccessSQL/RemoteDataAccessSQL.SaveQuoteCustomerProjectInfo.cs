/*
 * Writes one quote's customer, job-site, shipping and project-owner details to SQL Server and
 * reads back its stored flag message. The two save methods use the connection the caller passes in
 * and never open or close it themselves. SaveQuoteCustomerProjectInfo sends every non-blank,
 * trimmed and length-capped field to the stored procedure dbo.SaveQuoteCustomerProjectInfo, or
 * calls DeleteQuoteCustomerProjectInfo when no field qualified. SaveQuoteShippingAddress loads the
 * single QuoteShippingAddress row for the quote into a DataSet, fills its columns, and lets a
 * SqlDataAdapter write it back as an insert or an update. GetQuoteFlagMessage opens its own
 * connection from sDataBaseLocation and decompresses the stored message bytes with
 * TormeVex.Zip.UnZipData.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Quotation;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        #region SaveQuoteCustomerProjectInfo
        /// <summary>
        /// Builds the stored-procedure call one optional parameter at a time, so the procedure only
        /// receives the fields that hold text. Client fields come from oQuote.clientinfo and owner
        /// fields from oQuote.ProjectOwner, and either object may be null. The connection must
        /// already be open, because ExecuteNonQuery does not open it.
        /// </summary>
        private void SaveQuoteCustomerProjectInfo(clsQuotation oQuote, Guid quoteID, SqlConnection pplusConn)
        {
            // The command gets no explicit timeout here, unlike the adapter command in
            // SaveQuoteShippingAddress, so the SqlCommand default applies.
            SqlCommand myCommand = new SqlCommand("dbo.SaveQuoteCustomerProjectInfo", pplusConn);
            myCommand.CommandType = CommandType.StoredProcedure;

            // QuoteID is always added first and is the only parameter that is always present,
            // which is what the Count > 1 test at the end depends on.
            myCommand.Parameters.AddWithValue("@QuoteID", quoteID);
            // A null clientinfo skips all address and job fields, and only owner fields, if any,
            // can then be sent.
            if (oQuote.clientinfo != null)
            {
                // Every field below follows the same rule: null or whitespace-only values add no
                // parameter at all rather than DBNull, and the trimmed value is cut to a fixed
                // maximum. For example, "  12 Oak Rd  " is sent as "12 Oak Rd", while a trimmed
                // address of 130 characters is sent as its first 100.
                if (oQuote.clientinfo.ShipAddr1 != null && oQuote.clientinfo.ShipAddr1.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.ShipAddr1.Trim().Length > 100)
                        myCommand.Parameters.AddWithValue("@Address1", oQuote.clientinfo.ShipAddr1.Trim().Substring(0, 100));
                    else
                        myCommand.Parameters.AddWithValue("@Address1", oQuote.clientinfo.ShipAddr1.Trim());
                }
                if (oQuote.clientinfo.ShipAddr2 != null && oQuote.clientinfo.ShipAddr2.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.ShipAddr2.Trim().Length > 100)
                        myCommand.Parameters.AddWithValue("@Address2", oQuote.clientinfo.ShipAddr2.Trim().Substring(0, 100));
                    else myCommand.Parameters.AddWithValue("@Address2", oQuote.clientinfo.ShipAddr2.Trim());
                }
                if (oQuote.clientinfo.Lot != null && oQuote.clientinfo.Lot.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.Lot.Trim().Length > 100)
                        myCommand.Parameters.AddWithValue("@Lot", oQuote.clientinfo.Lot.Trim().Substring(0, 100));
                    else myCommand.Parameters.AddWithValue("@Lot", oQuote.clientinfo.Lot.Trim());
                }
                // City, state, county, country and postal code are capped at 50 characters, not
                // the 100 used for the address lines and Lot.
                if (oQuote.clientinfo.ShipCity != null && oQuote.clientinfo.ShipCity.Trim().Length > 0)
                {

                    if (oQuote.clientinfo.ShipCity.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@City", oQuote.clientinfo.ShipCity.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@City", oQuote.clientinfo.ShipCity.Trim());
                }
                if (oQuote.clientinfo.ShipState != null && oQuote.clientinfo.ShipState.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.ShipState.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@State", oQuote.clientinfo.ShipState.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@State", oQuote.clientinfo.ShipState.Trim());
                }
                if (oQuote.clientinfo.ShipCounty != null && oQuote.clientinfo.ShipCounty.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.ShipCounty.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@County", oQuote.clientinfo.ShipCounty.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@County", oQuote.clientinfo.ShipCounty.Trim());
                }
                if (oQuote.clientinfo.ShipCountry != null && oQuote.clientinfo.ShipCountry.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.ShipCountry.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@Country", oQuote.clientinfo.ShipCountry.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@Country", oQuote.clientinfo.ShipCountry.Trim());
                }
                if (oQuote.clientinfo.ShipZip != null && oQuote.clientinfo.ShipZip.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.ShipZip.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@PostalCode", oQuote.clientinfo.ShipZip.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@PostalCode", oQuote.clientinfo.ShipZip.Trim());
                }

                // The job-site fields use the same pattern, with a cap of 100 for names and
                // addresses and 50 for city, state, zip and phone numbers.
                if (oQuote.clientinfo.JobName != null && oQuote.clientinfo.JobName.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobName.Trim().Length > 100)
                        myCommand.Parameters.AddWithValue("@JobName", oQuote.clientinfo.JobName.Trim().Substring(0, 100));
                    else myCommand.Parameters.AddWithValue("@JobName", oQuote.clientinfo.JobName.Trim());
                }
                if (oQuote.clientinfo.JobName2 != null && oQuote.clientinfo.JobName2.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobName2.Trim().Length > 100)
                        myCommand.Parameters.AddWithValue("@JobName2", oQuote.clientinfo.JobName2.Trim().Substring(0, 100));
                    else myCommand.Parameters.AddWithValue("@JobName2", oQuote.clientinfo.JobName2.Trim());
                }
                if (oQuote.clientinfo.JobAddress != null && oQuote.clientinfo.JobAddress.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobAddress.Trim().Length > 100)
                        myCommand.Parameters.AddWithValue("@JobAddress", oQuote.clientinfo.JobAddress.Trim().Substring(0, 100));
                    else myCommand.Parameters.AddWithValue("@JobAddress", oQuote.clientinfo.JobAddress.Trim());
                }

                if (oQuote.clientinfo.JobAddress2 != null && oQuote.clientinfo.JobAddress2.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobAddress2.Trim().Length > 100)
                        myCommand.Parameters.AddWithValue("@JobAddress2", oQuote.clientinfo.JobAddress2.Trim().Substring(0, 100));
                    else myCommand.Parameters.AddWithValue("@JobAddress2", oQuote.clientinfo.JobAddress2.Trim());
                }
                if (oQuote.clientinfo.JobCity != null && oQuote.clientinfo.JobCity.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobCity.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@JobCity", oQuote.clientinfo.JobCity.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@JobCity", oQuote.clientinfo.JobCity.Trim());
                }
                if (oQuote.clientinfo.JobState != null && oQuote.clientinfo.JobState.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobState.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@JobState", oQuote.clientinfo.JobState.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@JobState", oQuote.clientinfo.JobState.Trim());
                }

                if (oQuote.clientinfo.JobZip != null && oQuote.clientinfo.JobZip.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobZip.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@JobZip", oQuote.clientinfo.JobZip.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@JobZip", oQuote.clientinfo.JobZip.Trim());
                }

                if (oQuote.clientinfo.JobPhone != null && oQuote.clientinfo.JobPhone.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobPhone.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@JobPhone", oQuote.clientinfo.JobPhone.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@JobPhone", oQuote.clientinfo.JobPhone.Trim());
                }
                if (oQuote.clientinfo.JobBusinessPhone != null && oQuote.clientinfo.JobBusinessPhone.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobBusinessPhone.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@JobBusinessPhone", oQuote.clientinfo.JobBusinessPhone.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@JobBusinessPhone", oQuote.clientinfo.JobBusinessPhone.Trim());
                }
                if (oQuote.clientinfo.JobBusinessPhone2 != null && oQuote.clientinfo.JobBusinessPhone2.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobBusinessPhone2.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@JobBusinessPhone2", oQuote.clientinfo.JobBusinessPhone2.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@JobBusinessPhone2", oQuote.clientinfo.JobBusinessPhone2.Trim());
                }
                if (oQuote.clientinfo.JobMobilePhone != null && oQuote.clientinfo.JobMobilePhone.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobMobilePhone.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@JobMobilePhone", oQuote.clientinfo.JobMobilePhone.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@JobMobilePhone", oQuote.clientinfo.JobMobilePhone.Trim());
                }
                if (oQuote.clientinfo.JobMobilePhone2 != null && oQuote.clientinfo.JobMobilePhone2.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobMobilePhone2.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@JobMobilePhone2", oQuote.clientinfo.JobMobilePhone2.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@JobMobilePhone2", oQuote.clientinfo.JobMobilePhone2.Trim());
                }
                if (oQuote.clientinfo.JobFax != null && oQuote.clientinfo.JobFax.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobFax.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@JobFax", oQuote.clientinfo.JobFax.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@JobFax", oQuote.clientinfo.JobFax.Trim());
                }
                // The job email is capped at 100 characters, which differs from the 200-character
                // cap on Email in SaveQuoteShippingAddress.
                if (oQuote.clientinfo.JobEmail != null && oQuote.clientinfo.JobEmail.Trim().Length > 0)
                {
                    if (oQuote.clientinfo.JobEmail.Trim().Length > 100)
                        myCommand.Parameters.AddWithValue("@JobEmail", oQuote.clientinfo.JobEmail.Trim().Substring(0, 100));
                    else myCommand.Parameters.AddWithValue("@JobEmail", oQuote.clientinfo.JobEmail.Trim());
                }
            }
            // The owner's name, phone, email and salutation are added independently of whether
            // clientinfo was null.
            if (oQuote.ProjectOwner != null)
            {
                if (oQuote.ProjectOwner.ShipName != null && oQuote.ProjectOwner.ShipName.Trim().Length > 0)
                {
                    // The trimmed name is split on single spaces, and the first piece becomes the
                    // first name. For example, "Ann Lee" gives "Ann" as the first name and "Lee"
                    // as the last.
                    string[] fullname = oQuote.ProjectOwner.ShipName.Trim().Split(' ');
                    if (fullname.Length != 0)
                    {
                        if (fullname[0].Trim().Length > 50)
                            myCommand.Parameters.AddWithValue("@OwnerFirstName", fullname[0].Trim().Substring(0, 50));
                        else myCommand.Parameters.AddWithValue("@OwnerFirstName", fullname[0].Trim());
                    }
                    // All pieces after the first are trimmed and joined with no separator. "Mary
                    // Jo Smith" gives the last name "JoSmith", and the result is then capped at 50
                    // characters. A double space produces an empty piece that adds nothing to the
                    // join.
                    if (fullname.Length > 1)
                    {
                        string Lastname = "";
                        for (int k = 1; k < fullname.Length; k++)
                        {
                            Lastname += fullname[k].Trim();
                        }
                        if (Lastname.Length > 50)
                            myCommand.Parameters.AddWithValue("@OwnerLastName", Lastname.Substring(0, 50));
                        else myCommand.Parameters.AddWithValue("@OwnerLastName", Lastname);

                    }
                }

                // Phone is capped at 50 characters, email at 100 and salutation at 10.
                if (oQuote.ProjectOwner.ShipPhone != null && oQuote.ProjectOwner.ShipPhone.Trim().Length > 0)
                {
                    if (oQuote.ProjectOwner.ShipPhone.Trim().Length > 50)
                        myCommand.Parameters.AddWithValue("@OwnerPhone", oQuote.ProjectOwner.ShipPhone.Trim().Substring(0, 50));
                    else myCommand.Parameters.AddWithValue("@OwnerPhone", oQuote.ProjectOwner.ShipPhone.Trim());
                }
                if (oQuote.ProjectOwner.ShipEmail != null && oQuote.ProjectOwner.ShipEmail.Trim().Length > 0)
                {
                    if (oQuote.ProjectOwner.ShipEmail.Trim().Length > 100)
                        myCommand.Parameters.AddWithValue("@OwnerEmail", oQuote.ProjectOwner.ShipEmail.Trim().Substring(0, 100));
                    else myCommand.Parameters.AddWithValue("@OwnerEmail", oQuote.ProjectOwner.ShipEmail.Trim());
                }
                if (oQuote.ProjectOwner.ShipSalutation != null && oQuote.ProjectOwner.ShipSalutation.Trim().Length > 0)
                {
                    if (oQuote.ProjectOwner.ShipSalutation.Trim().Length > 10)
                        myCommand.Parameters.AddWithValue("@OwnerSalutation", oQuote.ProjectOwner.ShipSalutation.Trim().Substring(0, 10));
                    else myCommand.Parameters.AddWithValue("@OwnerSalutation", oQuote.ProjectOwner.ShipSalutation.Trim());
                }
            }

            // A count of 1 means only @QuoteID was added, because every client and owner field was
            // null, blank or its parent object was null.
            if (myCommand.Parameters.Count > 1)
            {
                myCommand.ExecuteNonQuery();
            }
            else
            {
                // When there is nothing to save, DeleteQuoteCustomerProjectInfo is called with the
                // same quote ID and connection instead of executing the procedure.
                DeleteQuoteCustomerProjectInfo(quoteID, pplusConn);
            }
        }
        #endregion

        #region SaveQuoteShippingAddress
        /// <summary>
        /// Upserts the one QuoteShippingAddress row keyed by QuoteID using the read, modify and
        /// write-back pattern of SqlDataAdapter. Unlike SaveQuoteCustomerProjectInfo, blank values
        /// are written as DBNull rather than omitted. Values are not trimmed, so length checks and
        /// truncation count any surrounding spaces.
        /// </summary>
        private void SaveQuoteShippingAddress(QuoteShippingInfo quoteShippingInfo, ClientsStruct projectOwner, Guid quoteID, SqlConnection pplusConn)
        {
            SqlDataAdapter myAdapter;
            DataSet myDataSet;
            DataRow myRow;
            bool bRowExists = false;

            // Only the first row returned for this quote is used, and any further rows matching
            // the same QuoteID are left untouched.
            SqlCommand myCommand = new SqlCommand("Select * from QuoteShippingAddress where QuoteID = @QuoteID", pplusConn);
            // set up the parameters
            SqlParameter parameter_QUoteID = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
            parameter_QUoteID.Value = quoteID;
            // add the parameters
            myCommand.Parameters.Add(parameter_QUoteID);
            // CommandTimeOut is a member of the class and is applied to the select, which is the
            // command the adapter uses for Fill.
            myCommand.CommandTimeout = CommandTimeOut;
            myCommand.CommandType = CommandType.Text;
            myAdapter = new SqlDataAdapter(myCommand);
            myDataSet = new DataSet();
            // The command builder derives the INSERT and UPDATE commands from the select text at
            // Update time, so the select must return the table's key columns for it to generate
            // them.
            SqlCommandBuilder myBuilder = new SqlCommandBuilder(myAdapter);

            // AddWithKey loads the primary key into the DataTable schema, which the generated
            // UPDATE needs in order to locate the existing row.
            myAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
            // Fill opens the connection itself if it is closed and restores its prior state
            // afterwards. The single filled table is the one reached as Tables[0] below.
            myAdapter.Fill(myDataSet, "QuoteShippingAddress");
            // bRowExists decides at the end whether the row must be attached before Update. An
            // existing row is edited in place and becomes Modified.
            if (myDataSet.Tables[0].Rows.Count > 0)
            {
                bRowExists = true;
                myRow = myDataSet.Tables[0].Rows[0];
            }
            else
            {
                // NewRow creates a detached row with the table's schema. It is not part of the
                // table, and is not inserted, until Rows.Add is called near the end.
                myRow = myDataSet.Tables[0].NewRow();
                myRow["QuoteID"] = quoteID;
                bRowExists = false;
            }

            // Each text column is set to the value truncated to its cap, or to DBNull when the
            // value is null or empty. Name and address lines are capped at 100 characters, so a
            // 105-character name stores its first 100.
            if (quoteShippingInfo.Name != null && quoteShippingInfo.Name.Length > 0)
            {
                if (quoteShippingInfo.Name.Length > 100)
                    myRow["Name"] = quoteShippingInfo.Name.Substring(0, 100);
                else myRow["Name"] = quoteShippingInfo.Name;
            }
            else myRow["Name"] = System.DBNull.Value;
            if (quoteShippingInfo.Address1 != null && quoteShippingInfo.Address1.Length > 0)
            {
                if (quoteShippingInfo.Address1.Length > 100)
                    myRow["Address1"] = quoteShippingInfo.Address1.Substring(0, 100);
                else myRow["Address1"] = quoteShippingInfo.Address1;
            }
            else myRow["Address1"] = System.DBNull.Value;
            if (quoteShippingInfo.Address2 != null && quoteShippingInfo.Address2.Length > 0)
            {
                if (quoteShippingInfo.Address2.Length > 100)
                    myRow["Address2"] = quoteShippingInfo.Address2.Substring(0, 100);
                else myRow["Address2"] = quoteShippingInfo.Address2;
            }
            else myRow["Address2"] = System.DBNull.Value;
            if (quoteShippingInfo.Address3 != null && quoteShippingInfo.Address3.Length > 0)
            {
                if (quoteShippingInfo.Address3.Length > 100)
                    myRow["Address3"] = quoteShippingInfo.Address3.Substring(0, 100);
                else myRow["Address3"] = quoteShippingInfo.Address3;
            }
            else myRow["Address3"] = System.DBNull.Value;

            // Lot, like the three custom fields below, is copied whole with no length cap, leaving
            // any column limit to the database.
            if (!(String.IsNullOrEmpty(quoteShippingInfo.Lot)))
                myRow["Lot"] = quoteShippingInfo.Lot;
            else
                myRow["Lot"] = System.DBNull.Value;

            // City, state, country, county, postal code, the phone numbers and fax are capped at
            // 50 characters.
            if (quoteShippingInfo.City != null && quoteShippingInfo.City.Length > 0)
            {
                if (quoteShippingInfo.City.Length > 50)
                    myRow["City"] = quoteShippingInfo.City.Substring(0, 50);
                else myRow["City"] = quoteShippingInfo.City;
            }
            else myRow["City"] = System.DBNull.Value;
            if (quoteShippingInfo.State != null && quoteShippingInfo.State.Length > 0)
            {
                if (quoteShippingInfo.State.Length > 50)
                    myRow["State"] = quoteShippingInfo.State.Substring(0, 50);
                else myRow["State"] = quoteShippingInfo.State;
            }
            else myRow["State"] = System.DBNull.Value;
            if (quoteShippingInfo.Country != null && quoteShippingInfo.Country.Length > 0)
            {
                if (quoteShippingInfo.Country.Length > 50)
                    myRow["Country"] = quoteShippingInfo.Country.Substring(0, 50);
                else myRow["Country"] = quoteShippingInfo.Country;
            }
            else myRow["Country"] = System.DBNull.Value;
            if (quoteShippingInfo.County != null && quoteShippingInfo.County.Length > 0)
            {
                if (quoteShippingInfo.County.Length > 50)
                    myRow["County"] = quoteShippingInfo.County.Substring(0, 50);
                else myRow["County"] = quoteShippingInfo.County;
            }
            else myRow["County"] = System.DBNull.Value;

            if (quoteShippingInfo.PostalCode != null && quoteShippingInfo.PostalCode.Length > 0)
            {
                if (quoteShippingInfo.PostalCode.Length > 50)
                    myRow["PostalCode"] = quoteShippingInfo.PostalCode.Substring(0, 50);
                else myRow["PostalCode"] = quoteShippingInfo.PostalCode;
            }
            else myRow["PostalCode"] = System.DBNull.Value;

            if (quoteShippingInfo.Phone != null && quoteShippingInfo.Phone.Length > 0)
            {
                if (quoteShippingInfo.Phone.Length > 50)
                    myRow["Phone"] = quoteShippingInfo.Phone.Substring(0, 50);
                else myRow["Phone"] = quoteShippingInfo.Phone;
            }
            else myRow["Phone"] = System.DBNull.Value;
            if (quoteShippingInfo.MobilePhone != null && quoteShippingInfo.MobilePhone.Length > 0)
            {
                if (quoteShippingInfo.MobilePhone.Length > 50)
                    myRow["MobilePhone"] = quoteShippingInfo.MobilePhone.Substring(0, 50);
                else myRow["MobilePhone"] = quoteShippingInfo.MobilePhone;
            }
            else myRow["MobilePhone"] = System.DBNull.Value;
            // Email has the largest cap in this file, 200 characters.
            if (quoteShippingInfo.Email != null && quoteShippingInfo.Email.Length > 0)
            {
                if (quoteShippingInfo.Email.Length > 200)
                    myRow["Email"] = quoteShippingInfo.Email.Substring(0, 200);
                else myRow["Email"] = quoteShippingInfo.Email;
            }
            else myRow["Email"] = System.DBNull.Value;
            if (quoteShippingInfo.Fax != null && quoteShippingInfo.Fax.Length > 0)
            {
                if (quoteShippingInfo.Fax.Length > 50)
                    myRow["Fax"] = quoteShippingInfo.Fax.Substring(0, 50);
                else myRow["Fax"] = quoteShippingInfo.Fax;
            }
            else myRow["Fax"] = System.DBNull.Value;
            // Guid.Empty is treated as "no linked shipping record" and is stored as DBNull.
            if (quoteShippingInfo.ClientShippingRecordID != Guid.Empty)
                myRow["ClientShippingRecordID"] = quoteShippingInfo.ClientShippingRecordID;
            else myRow["ClientShippingRecordID"] = System.DBNull.Value;
            // AddressOverride is always written, converted to an integer.
            myRow["AddressOverride"] = Convert.ToInt32(quoteShippingInfo.AddressOverride);

            if (quoteShippingInfo.CustomField1 != null && quoteShippingInfo.CustomField1.Length > 0)
            {
                myRow["CustomField1"] = quoteShippingInfo.CustomField1;
            }
            else
                myRow["CustomField1"] = System.DBNull.Value;
            if (quoteShippingInfo.CustomField2 != null && quoteShippingInfo.CustomField2.Length > 0)
            {
                myRow["CustomField2"] = quoteShippingInfo.CustomField2;
            }
            else
                myRow["CustomField2"] = System.DBNull.Value;
            if (quoteShippingInfo.CustomField3 != null && quoteShippingInfo.CustomField3.Length > 0)
            {
                myRow["CustomField3"] = quoteShippingInfo.CustomField3;
            }
            else
                myRow["CustomField3"] = System.DBNull.Value;


            // Owner name columns are touched only when the owner has a non-empty name. Otherwise
            // an existing row keeps its previous owner name, and a new row keeps the column
            // defaults.
            if (projectOwner != null && projectOwner.ShipName != null && projectOwner.ShipName.Length > 0)
            {
                string[] fullname = projectOwner.ShipName.Trim().Split(' ');
                // The name is trimmed and then split on single spaces before the piece count picks
                // a case. "Ann" sets only the first name, "Ann Lee" sets "Ann" and "Lee", and
                // three or more pieces fall to default.
                switch (fullname.Length)
                {
                    case 0: break;
                    case 1:
                        if (fullname[0].Trim().Length > 50)
                            myRow["OwnerFirstName"] = fullname[0].Trim().Substring(0, 50);
                        else myRow["OwnerFirstName"] = fullname[0].Trim();
                        break;
                    case 2:
                        if (fullname[0].Trim().Length > 50)
                            myRow["OwnerFirstName"] = fullname[0].Trim().Substring(0, 50);
                        else myRow["OwnerFirstName"] = fullname[0].Trim();
                        if (fullname[1].Trim().Length > 50)
                            myRow["OwnerLastName"] = fullname[1].Trim().Substring(0, 50);
                        else myRow["OwnerLastName"] = fullname[1].Trim();
                        break;
                    // The first piece becomes the first name and the remaining pieces are joined
                    // with no spaces. "Mary Jo Smith" stores "Mary" and "JoSmith", and "Ann  Lee"
                    // with two spaces splits into three pieces and stores "Ann" and "Lee".
                    default:
                        if (fullname[0].Trim().Length > 50)
                            myRow["OwnerFirstName"] = fullname[0].Trim().Substring(0, 50);
                        else myRow["OwnerFirstName"] = fullname[0].Trim();
                        string Lastname = "";
                        for (int k = 1; k < fullname.Length; k++)
                        {
                            Lastname += fullname[k].Trim();
                        }
                        if (Lastname.Length > 50)
                            myRow["OwnerLastName"] = Lastname.Substring(0, 50);
                        else myRow["OwnerLastName"] = Lastname;
                        break;
                }
            }

            // A new row must be attached to the table before Update runs, or the adapter sees no
            // change and inserts nothing.
            if (!bRowExists)
            {
                myDataSet.Tables[0].Rows.Add(myRow);
            }
            // Update sends an INSERT for an added row and an UPDATE for a modified one, using the
            // commands produced by the command builder.
            myAdapter.Update(myDataSet, "QuoteShippingAddress");
        }
        #endregion

        #region Load quote Flag Message
        /// <summary>
        /// Returns the decompressed flag message for the quote, or an empty string when no
        /// QuoteFlagMessage row exists. It does not take a connection from its caller.
        /// </summary>
        private string GetQuoteFlagMessage(Guid quoteID)
        {
            string FlagComp = "";
            // The using blocks close the connection, command and reader even if the query or the
            // decompression throws.
            using (SqlConnection pplusConn = new SqlConnection())
            {
                pplusConn.ConnectionString = sDataBaseLocation ;
                pplusConn.Open();
                using (SqlCommand myCommand = new SqlCommand("select FlagMessageComp from QuoteFlagMessage where quoteid = @QuoteID", pplusConn))
                {
                    myCommand.Parameters.AddWithValue("@QuoteID", quoteID);
                    // Only the first matching row is read, and any further rows for the same quote
                    // are ignored.
                    using (SqlDataReader myReader = myCommand.ExecuteReader())
                    {
                        if (myReader.Read())
                        {
                            // The first column is cast directly to byte[], so a NULL
                            // FlagMessageComp raises InvalidCastException instead of returning an
                            // empty string. The bytes are decompressed to text by
                            // TormeVex.Zip.UnZipData.
                            FlagComp = TormeVex.Zip.UnZipData((byte[])myReader[0]);
                        }
                    }
                }
            }
            // FlagComp keeps its initial empty string when Read finds no row.
            return FlagComp;
        }
        #endregion
    }
}
