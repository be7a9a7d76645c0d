/*
 * Quote persistence helpers on the partial data-access class, all working on a connection the
 * caller supplies and opens. The delete methods remove every child row tied to a quote or PK test
 * ID. The save methods either call a stored procedure or follow one pattern: fill a DataSet,
 * change or add a single row, then let a SqlCommandBuilder generate the SQL for the adapter's
 * Update. The two address loaders read one row each and share LoadCommonAddressInfo for the
 * columns both address types have. The two attribute savers only insert rows and never remove
 * stored ones, so the matching delete method is what clears earlier attributes for the same ID.
 */
using System;
using System.Collections;
using System.Data;
using System.Data.SqlClient;

using TormeVex;
using TormeVex.Quotation;
using TormeVex.NameValue;

using ZALDETIA.IDataAccess;
using ZALDETIA.StockUnitDataAccess;

using Newtonsoft.Json;
using System.Linq;


using System.Reflection.Emit;
using System.Xml.Serialization;
using System.Data.OleDb;
using System.Web.UI.WebControls;


namespace ZALDETIA.RemoteDataAccessSQL
{
     public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
     {
          #region Functions

          #region Quote Functions

          #region Delete Functions

          /// <summary>
          /// Removes all attribute rows stored for the quote, the rows
          /// SaveQuoteTotalLinePKAttributes inserts; no matching rows is not an error, and
          /// ExecuteNonQuery needs pplusConn to be open already.
          /// </summary>
          private void DeleteQuoteTotalLinePKAttributes(Guid quoteID, SqlConnection pplusConn)
          {
               SqlCommand deleteCmd = new SqlCommand("delete FROM QuotesToTotalExtraFields where QuoteID = @QuoteID", pplusConn);
               SqlParameter tmpQuoteID = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
               tmpQuoteID.Value = quoteID;
               deleteCmd.Parameters.Add(tmpQuoteID);
               deleteCmd.ExecuteNonQuery();
          }

          /// <summary>
          /// Same as DeleteQuoteTotalLinePKAttributes but for PK test attributes, keyed by an int
          /// PKTestID rather than a Guid.
          /// </summary>
          private void DeletePKTestTotalLinePKAttributes(int pkTestID, SqlConnection pplusConn)
          {
               SqlCommand deleteCmd = new SqlCommand("delete FROM PKTestToTotalExtraFields where PKTestID = @PKTestID", pplusConn);
               SqlParameter tmpPKTestID = new SqlParameter("@PKTestID", System.Data.SqlDbType.Int);
               tmpPKTestID.Value = pkTestID;
               deleteCmd.Parameters.Add(tmpPKTestID);
               deleteCmd.ExecuteNonQuery();
          }

          /// <summary>
          /// Deletes every CustomerProjectInformation row for the quote; the parameter is typed
          /// UniqueIdentifier so the Guid is sent without string conversion.
          /// </summary>
          private void DeleteQuoteCustomerProjectInfo(Guid quoteID, SqlConnection pplusConn)
          {
               SqlCommand deleteCmd = new SqlCommand("delete FROM CustomerProjectInformation where QuoteID = @QuoteID", pplusConn);
               SqlParameter tmpQuoteID = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
               tmpQuoteID.Value = quoteID;
               deleteCmd.Parameters.Add(tmpQuoteID);
               deleteCmd.ExecuteNonQuery();
          }

          /// <summary>
          /// Deletes every QuoteSpecialOrderUnit row for the quote, with the same open-connection
          /// requirement as the other deletes.
          /// </summary>
          private void DeleteQuoteSpecialOrderUnit(Guid quoteID, SqlConnection pplusConn)
          {
               SqlCommand deleteCmd = new SqlCommand("delete FROM QuoteSpecialOrderUnit where QuoteID = @QuoteID", pplusConn);
               SqlParameter tmpQuoteID = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
               tmpQuoteID.Value = quoteID;
               deleteCmd.Parameters.Add(tmpQuoteID);
               deleteCmd.ExecuteNonQuery();
          }

          #endregion

          #region Save Functions

          /// <summary>
          /// Hands the work to dbo.SaveQuoteOrderAck; whether it inserts or updates is decided by
          /// the procedure, not here.
          /// </summary>
          public override void SaveQuoteOrderAck(string orderAck, Guid quoteID, SqlConnection pplusConn)
          {
               SqlCommand saveQuoteOrderAckCmd = new SqlCommand("dbo.SaveQuoteOrderAck", pplusConn)
               {
                    CommandType = CommandType.StoredProcedure
               };
               saveQuoteOrderAckCmd.Parameters.AddWithValue("@QuoteID", quoteID);
               // The text is stored as the output of Zip.ZipData; SaveQuoteOpportunity shows the
               // reverse, TormeVex.Zip.UnZipData on the byte[] column, when a stored value is read
               // back.
               saveQuoteOrderAckCmd.Parameters.AddWithValue("@OrderAckComp", Zip.ZipData(orderAck));
               saveQuoteOrderAckCmd.ExecuteNonQuery();
          }

          /// <summary>
          /// Upserts the flag message for a quote: it loads the existing row, or builds a new one,
          /// and writes the encoded message into it.
          /// </summary>
          private void SaveQuoteFlagMessage(string message, Guid quoteID, SqlConnection pplusConn)
          {
               SqlCommand quoteCmd = new SqlCommand("Select ID, QuoteID, FlagMessageComp from QuoteFlagMessage where QuoteID = @QuoteID", pplusConn);
               SqlParameter tmpQuoteID = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
               tmpQuoteID.Value = quoteID;
               quoteCmd.Parameters.Add(tmpQuoteID);
               quoteCmd.CommandTimeout = CommandTimeOut;
               quoteCmd.CommandType = CommandType.Text;

               SqlDataAdapter quoteDA = new SqlDataAdapter(quoteCmd);
               DataSet quoteDS = new DataSet();

               SqlCommandBuilder quoteCB = new SqlCommandBuilder(quoteDA);
               // AddWithKey loads the primary key into the table schema, and SqlCommandBuilder
               // needs that key to generate the UPDATE command used when a row already exists.
               quoteDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
               quoteDA.Fill(quoteDS, "QuoteFlagMessage");

               DataRow quoteDR;
               bool rowExist = false;
               // If the query returns more than one row for the quote, only the first is changed;
               // the rest stay as they are.
               if (quoteDS.Tables[0].Rows.Count > 0)
               {
                    rowExist = true;
                    quoteDR = quoteDS.Tables[0].Rows[0];
               }
               else
               {
                    quoteDR = quoteDS.Tables[0].NewRow();
                    // QuoteID is set only on a new row, since an existing row already carries it;
                    // ID is left for the database to supply.
                    quoteDR["QuoteID"] = quoteID;
                    rowExist = false;
               }

               quoteDR["FlagMessageComp"] = Zip.ZipData(message);

               if (!rowExist)
               {
                    // Adding the row marks it Added, so Update sends an INSERT; an existing row is
                    // Modified by the assignment above and gets an UPDATE instead.
                    quoteDS.Tables[0].Rows.Add(quoteDR);
               }

               quoteDA.Update(quoteDS, "QuoteFlagMessage");
          }

          /// <summary>
          /// Upserts the opportunity payload and account status for a quote and refreshes
          /// QuoteLinkDate only when the linked opportunity ID changes.
          /// </summary>
          private void SaveQuoteOpportunity(string Opportunity, Guid quoteID, SqlConnection pplusConn, string accountStatus, string OpportunityID)
          {
               SqlCommand quoteCmd = new SqlCommand("Select ID, QuoteID, OpportunityComp, AccountStatus, QuoteLinkDate from QuoteOpportunities where QuoteID = @QuoteID", pplusConn);
               SqlParameter tmpQuoteID = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
               tmpQuoteID.Value = quoteID;
               quoteCmd.Parameters.Add(tmpQuoteID);
               quoteCmd.CommandTimeout = CommandTimeOut;
               quoteCmd.CommandType = CommandType.Text;

               SqlDataAdapter quoteDA = new SqlDataAdapter(quoteCmd);
               DataSet quoteDS = new DataSet();

               SqlCommandBuilder quoteCB = new SqlCommandBuilder(quoteDA);
               quoteDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
               quoteDA.Fill(quoteDS, "QuoteOpportunities");

               DataRow quoteDR;
               bool rowExist = false;
               // A fresh Opportunity is used only to read the stored ID for the comparison below;
               // the value written back is the Opportunity string parameter, not this object.
               Opportunity data = new Opportunity();
               if (quoteDS.Tables[0].Rows.Count > 0)
               {
                    rowExist = true;
                    quoteDR = quoteDS.Tables[0].Rows[0];
                    // Unpacks the stored payload so its ID can be compared with the incoming
                    // OpportunityID.
                    data.LoadSerialization(TormeVex.Zip.UnZipData((byte[])quoteDR["OpportunityComp"]));
               }
               else
               {
                    quoteDR = quoteDS.Tables[0].NewRow();
                    quoteDR["QuoteID"] = quoteID;
                    rowExist = false;
               }
               // Example: stored ID "A" and incoming "A" keeps the old link date, while incoming
               // "B" stamps a new one. For a new row the comparison is against the ID of an
               // unloaded Opportunity, so the date is set unless that default equals
               // OpportunityID.
               if(data.ID!= OpportunityID)
               {
                    // DateTime.Now is local server time, not UTC.
                    quoteDR["QuoteLinkDate"] = System.DateTime.Now;
               }
               quoteDR["OpportunityComp"] = Zip.ZipData(Opportunity);
               quoteDR["AccountStatus"] = accountStatus;

               if (!rowExist)
               {
                    quoteDS.Tables[0].Rows.Add(quoteDR);
               }

               quoteDA.Update(quoteDS, "QuoteOpportunities");
          }

          /// <summary>
          /// Accepts a null connection: it then opens its own from sDataBaseLocation, calls itself
          /// once with that open connection and disposes it when the using block ends.
          /// </summary>
          public override void SaveQuoteCertification(string certification, Guid quoteID, SqlConnection pplusConn)
          {
               if (pplusConn == null)
               {
                    using (SqlConnection sConn = new SqlConnection(sDataBaseLocation))
                    {
                         sConn.Open();
                         SaveQuoteCertification(certification, quoteID, sConn);
                    }
               }
               else
               {
                    // Only this branch touches the database; the null branch just supplies a
                    // connection and recurses into it.
                    SqlCommand saveQuoteCertificationCmd = new SqlCommand("dbo.SaveQuoteCertification", pplusConn)
                    {
                         CommandType = CommandType.StoredProcedure
                    };
                    saveQuoteCertificationCmd.Parameters.AddWithValue("@QuoteID", quoteID);
                    saveQuoteCertificationCmd.Parameters.AddWithValue("@CertificationComp", Zip.ZipData(certification));
                    saveQuoteCertificationCmd.ExecuteNonQuery();
               }
          }

          /// <summary>
          /// Upserts the additional-fields blob for a quote with the same fill, change or add,
          /// Update pattern as SaveQuoteFlagMessage, including updating only the first row when
          /// several match.
          /// </summary>
          private void SaveQuoteAdditionalFields(string additionalFields, Guid quoteID, SqlConnection pplusConn)
          {
               SqlCommand quoteCmd = new SqlCommand("Select ID, QuoteID, AdditionalFieldsComp from QuoteAdditionalFields where QuoteID = @QuoteID", pplusConn);
               SqlParameter tmpQuoteID = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
               tmpQuoteID.Value = quoteID;
               quoteCmd.Parameters.Add(tmpQuoteID);
               quoteCmd.CommandTimeout = CommandTimeOut;
               quoteCmd.CommandType = CommandType.Text;

               SqlDataAdapter quoteDA = new SqlDataAdapter(quoteCmd);
               DataSet quoteDS = new DataSet();

               SqlCommandBuilder quoteCB = new SqlCommandBuilder(quoteDA);
               quoteDA.MissingSchemaAction = MissingSchemaAction.AddWithKey;
               quoteDA.Fill(quoteDS, "QuoteAdditionalFields");

               DataRow quoteDR;
               bool rowExist = false;
               if (quoteDS.Tables[0].Rows.Count > 0)
               {
                    rowExist = true;
                    quoteDR = quoteDS.Tables[0].Rows[0];
               }
               else
               {
                    quoteDR = quoteDS.Tables[0].NewRow();
                    quoteDR["QuoteID"] = quoteID;
                    rowExist = false;
               }

               quoteDR["AdditionalFieldsComp"] = Zip.ZipData(additionalFields);

               if (!rowExist)
               {
                    quoteDS.Tables[0].Rows.Add(quoteDR);
               }

               quoteDA.Update(quoteDS, "QuoteAdditionalFields");
          }

          #endregion

          #region Load Functions

          /// <summary>
          /// Builds a QuoteShippingInfo from the first row that dbo.LoadQuoteShippingAddress
          /// returns; with no row the object comes back with its default values, never null.
          /// </summary>
          private QuoteShippingInfo LoadQuoteShippingAddress(Guid quoteID, SqlConnection fenmeroConn)
          {
               QuoteShippingInfo quoteShippingInfo = new QuoteShippingInfo();

               using (SqlCommand loadQuoteShippingAddressCmd = new SqlCommand("dbo.LoadQuoteShippingAddress", fenmeroConn))
               {
                    loadQuoteShippingAddressCmd.CommandTimeout = CommandTimeOut;
                    loadQuoteShippingAddressCmd.CommandType = CommandType.StoredProcedure;
                    loadQuoteShippingAddressCmd.Parameters.AddWithValue("@QuoteID", quoteID);

                    using (SqlDataReader shippingReader = loadQuoteShippingAddressCmd.ExecuteReader())
                    {
                         // Only one row is read; any further rows from the procedure are ignored
                         // when the reader is disposed.
                         if (shippingReader.Read())
                         {
                              // Fills the shared address columns first, then the shipping-only
                              // ones below; each field is assigned only when its column is not
                              // DBNull, so nulls leave the object's default.
                              LoadCommonAddressInfo(shippingReader, quoteShippingInfo);

                              if (shippingReader["CustomField1"] != DBNull.Value)
                                   quoteShippingInfo.CustomField1 = Convert.ToString(shippingReader["CustomField1"]);

                              if (shippingReader["CustomField2"] != DBNull.Value)
                                   quoteShippingInfo.CustomField2 = Convert.ToString(shippingReader["CustomField2"]);

                              if (shippingReader["CustomField3"] != DBNull.Value)
                                   quoteShippingInfo.CustomField3 = Convert.ToString(shippingReader["CustomField3"]);

                              if (shippingReader["AddressOverride"] != DBNull.Value)
                                   quoteShippingInfo.AddressOverride = Convert.ToBoolean(shippingReader["AddressOverride"]);

                              // A direct cast, so the column must hold a uniqueidentifier; any
                              // other type throws InvalidCastException instead of being converted.
                              if (shippingReader["ClientShippingRecordID"] != DBNull.Value)
                                   quoteShippingInfo.ClientShippingRecordID = (Guid)shippingReader["ClientShippingRecordID"];

                              if (shippingReader["Lot"] != DBNull.Value)
                                   quoteShippingInfo.Lot = Convert.ToString(shippingReader["Lot"]);
                         }
                    }
               }

               return quoteShippingInfo;
          }

          /// <summary>
          /// Builds a QuoteBillingInfo from the first QuoteBillingAddress row for the quote; with
          /// no row it returns the default object.
          /// </summary>
          private QuoteBillingInfo LoadQuoteBillingAddress(Guid quoteID, SqlConnection fenmeroConn)
          {
               QuoteBillingInfo quoteBillingInfo = new QuoteBillingInfo();

               // SELECT * is used, so every column read below, including those in
               // LoadCommonAddressInfo, must exist in the table; the reader's string indexer
               // throws IndexOutOfRangeException on a missing column.
               using (SqlCommand billingAddressCmd = new SqlCommand("SELECT * FROM dbo.QuoteBillingAddress WHERE QuoteID = @QuoteID", fenmeroConn))
               {
                    billingAddressCmd.CommandTimeout = CommandTimeOut;
                    billingAddressCmd.Parameters.AddWithValue("@QuoteID", quoteID);

                    using (SqlDataReader billingReader = billingAddressCmd.ExecuteReader())
                    {
                         if (billingReader.Read())
                         {
                              LoadCommonAddressInfo(billingReader, quoteBillingInfo);

                              if (billingReader["CustomField1"] != DBNull.Value)
                                   quoteBillingInfo.CustomField1 = Convert.ToString(billingReader["CustomField1"]);

                              if (billingReader["CustomField2"] != DBNull.Value)
                                   quoteBillingInfo.CustomField2 = Convert.ToString(billingReader["CustomField2"]);

                              if (billingReader["CustomField3"] != DBNull.Value)
                                   quoteBillingInfo.CustomField3 = Convert.ToString(billingReader["CustomField3"]);

                              if (billingReader["AddressOverride"] != DBNull.Value)
                                   quoteBillingInfo.AddressOverride = Convert.ToBoolean(billingReader["AddressOverride"]);

                              // Instructions and IntegrationID are billing-only columns; shipping
                              // reads CustomField and Lot columns in their place.
                              if (billingReader["Instructions"] != DBNull.Value)
                                   quoteBillingInfo.Instructions = Convert.ToString(billingReader["Instructions"]);

                              if (billingReader["IntegrationID"] != DBNull.Value)
                                   quoteBillingInfo.IntegrationID = Convert.ToString(billingReader["IntegrationID"]);
                         }
                    }
               }

               return quoteBillingInfo;
          }

          /// <summary>
          /// Copies the address columns both loaders share into any AddressInfo; the reader must
          /// already be on a row, meaning Read returned true, or the indexer throws.
          /// </summary>
          private void LoadCommonAddressInfo(SqlDataReader reader, AddressInfo addressInfo)
          {
               if (reader["Name"] != DBNull.Value)
                    addressInfo.Name = Convert.ToString(reader["Name"]);

               if (reader["Address1"] != DBNull.Value)
                    addressInfo.Address1 = Convert.ToString(reader["Address1"]);

               if (reader["Address2"] != DBNull.Value)
                    addressInfo.Address2 = Convert.ToString(reader["Address2"]);

               if (reader["Address3"] != DBNull.Value)
                    addressInfo.Address3 = Convert.ToString(reader["Address3"]);

               if (reader["City"] != DBNull.Value)
                    addressInfo.City = Convert.ToString(reader["City"]);

               if (reader["State"] != DBNull.Value)
                    addressInfo.State = Convert.ToString(reader["State"]);

               if (reader["PostalCode"] != DBNull.Value)
                    addressInfo.PostalCode = Convert.ToString(reader["PostalCode"]);

               if (reader["Country"] != DBNull.Value)
                    addressInfo.Country = Convert.ToString(reader["Country"]);

               if (reader["County"] != DBNull.Value)
                    addressInfo.County = Convert.ToString(reader["County"]);

               if (reader["Phone"] != DBNull.Value)
                    addressInfo.Phone = Convert.ToString(reader["Phone"]);

               if (reader["MobilePhone"] != DBNull.Value)
                    addressInfo.MobilePhone = Convert.ToString(reader["MobilePhone"]);

               if (reader["Fax"] != DBNull.Value)
                    addressInfo.Fax = Convert.ToString(reader["Fax"]);

               if (reader["Email"] != DBNull.Value)
                    addressInfo.Email = Convert.ToString(reader["Email"]);
          }

          #endregion

          #region Save Ext Prop Functions

          /// <summary>
          /// Inserts one QuotesToTotalExtraFields row for each usable name/value pair on the quote;
          /// it never updates or deletes rows already stored.
          /// </summary>
          private void SaveQuoteTotalLinePKAttributes(clsQuotation quote, Guid quoteID, SqlConnection pplusConn)
          {
               // The 1 = 0 filter returns no rows, so Fill loads only the column layout into an
               // empty table that the new rows are added to.
               string TotalExtraFields = "Select * from QuotesToTotalExtraFields where 1 = 0";
               SqlCommand cmdTotalExtraFields = new SqlCommand(TotalExtraFields, pplusConn);
               cmdTotalExtraFields.CommandTimeout = CommandTimeOut;
               cmdTotalExtraFields.CommandType = CommandType.Text;


               SqlDataAdapter totalExtraFieldsDA = new SqlDataAdapter(cmdTotalExtraFields);
               DataSet totalExtraFieldsDS = new DataSet();




               bool IsTableStructureExist = false;
               SqlCommandBuilder totalExtraFieldsCB = new SqlCommandBuilder(totalExtraFieldsDA);
               totalExtraFieldsDA.Fill(totalExtraFieldsDS, "QuotesToTotalExtraFields");

               // Since the select returns no rows, the table is empty after Fill and this flag is
               // set on each call.
               if (totalExtraFieldsDS.Tables[0].Rows.Count == 0)
               {
                    IsTableStructureExist = true;
               }

               // LinePKAttributes holds clsNameValue pairs.
               foreach (clsNameValue nv in quote.LinePKAttributes)
               {
                    // Pairs with a null or empty Name or Value are skipped. Example:
                    // ("Color","Red") and ("Size","") give one row, for Color.
                    if (!string.IsNullOrEmpty(nv.Name) && !string.IsNullOrEmpty(nv.Value))
                    {
                         DataRow quoteTotalExtraFieldsDR = totalExtraFieldsDS.Tables[0].NewRow();
                         quoteTotalExtraFieldsDR["QuoteID"] = quoteID;
                         quoteTotalExtraFieldsDR["Name"] = nv.Name;
                         quoteTotalExtraFieldsDR["Value"] = nv.Value;
                         totalExtraFieldsDS.Tables[0].Rows.Add(quoteTotalExtraFieldsDR);
                    }
               }

               // When no pair qualifies, no rows were added and the database is not called at all.
               if (totalExtraFieldsDS.Tables[0].Rows.Count > 0)
               {
                    if (IsTableStructureExist)
                    {
                         // Asks the builder to generate its INSERT statement from the loaded
                         // schema before Update runs; the returned command is not kept.
                         totalExtraFieldsCB.GetInsertCommand();
                    }

                    // Every row in the table is in the Added state, so Update sends one INSERT per
                    // row.
                    totalExtraFieldsDA.Update(totalExtraFieldsDS, "QuotesToTotalExtraFields");
               }
          }

          /// <summary>
          /// Same as SaveQuoteTotalLinePKAttributes but writes PKTestToTotalExtraFields rows keyed
          /// by the int pkTestID.
          /// </summary>
          private void SavePKTestTotalLinePKAttributes(PKTest pkTest, int pkTestID, SqlConnection pplusConn)
          {
               string SelString = "Select * from PKTestToTotalExtraFields where 1 = 0";
               SqlCommand cmd = new SqlCommand(SelString, pplusConn);
               cmd.CommandTimeout = CommandTimeOut;
               cmd.CommandType = CommandType.Text;


               SqlDataAdapter totalExtraFieldsDA = new SqlDataAdapter(cmd);
               DataSet totalExtraFieldsDS = new DataSet();

               bool IsTableStructureExist = false;
               SqlCommandBuilder totalExtraFieldsCB = new SqlCommandBuilder(totalExtraFieldsDA);
               totalExtraFieldsDA.Fill(totalExtraFieldsDS, "PKTestToTotalExtraFields");

               if (totalExtraFieldsDS.Tables[0].Rows.Count == 0)
               {
                    IsTableStructureExist = true;
               }

               // A null LinePKAttributes collection makes the foreach throw
               // NullReferenceException; an empty one adds nothing and leads to no database write.
               foreach (clsNameValue nv in pkTest.LinePKAttributes)
               {
                    if (!string.IsNullOrEmpty(nv.Name) && !string.IsNullOrEmpty(nv.Value))
                    {
                         DataRow totalExtraFieldsDR = totalExtraFieldsDS.Tables[0].NewRow();
                         totalExtraFieldsDR["PKTestID"] = pkTestID;
                         totalExtraFieldsDR["Name"] = nv.Name;
                         totalExtraFieldsDR["Value"] = nv.Value;
                         totalExtraFieldsDS.Tables[0].Rows.Add(totalExtraFieldsDR);
                    }
               }

               // Rows are only ever added here, so Update inserts them all; earlier rows for the
               // same PK test stay unless DeletePKTestTotalLinePKAttributes has been called.
               if (totalExtraFieldsDS.Tables[0].Rows.Count > 0)
               {
                    if (IsTableStructureExist)
                    {
                         totalExtraFieldsCB.GetInsertCommand();
                    }

                    totalExtraFieldsDA.Update(totalExtraFieldsDS, "PKTestToTotalExtraFields");
               }
          }

          #endregion

          #endregion

          #endregion
     }
}
