/*
 * Sends a quote-field update notice and loads a quote's line item masters, their line items and
 * its payments from SQL Server stored procedures. PostUpdateQuoteFieldsMessage opens a connection,
 * builds an XML message with CreateUpdateQuoteFieldsMessage and hands it to PostMessageForQuote on
 * that same connection. GetAllIntegrationLineItemMasters reads masters on the caller's connection
 * and, for each master row, calls GetAllIntegrationLineItems, which opens its own connection and
 * reader. Both loaders pick V1 or V2 procedures by schema version and take option flags from a
 * settings dictionary (the shape GetSettingsDictionary builds), read through
 * GetAdditionalIntegrationSettingBool. Result columns past the expected standard count are
 * collected as AdditionalField name/value pairs.
 */
using System;
using ZALDETIA.DealerIntegration.Framework;
using System.Data.SqlClient;
using System.Data;
using System.Text;
using System.Xml;
using TormeVex.Quotation;
using TormeVex;
using TormeVex.NameValue;
using System.Collections.Generic;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// The primary mechanism for client-server communication.  Will pass messages
    /// (Commands), as well as queue data requests and inserts.
    /// </summary>
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        /// <summary>
        /// Opens a dedicated connection, builds the update message and posts it for the quote. The
        /// result is whatever PostMessageForQuote returns. There is no catch, so a failure while
        /// opening the connection, building the XML or posting reaches the caller after the finally
        /// block has closed the connection. userIDtoSkip is not used here and is only passed on to
        /// PostMessageForQuote.
        /// </summary>
        public override bool PostUpdateQuoteFieldsMessage(Guid quoteID, Guid userIDtoSkip, string quoteNumber, clsNameValueList updateFields,
            bool backgroundProcessing, bool displayMessageToUser, DateTime lastServerUpdate)
        {
            //Add the data to the database
            SqlConnection pplusConn = null;
            bool bResult = false;

            try
            {
                pplusConn = new SqlConnection();
                // sDataBaseLocation is the connection string shared by every method in this class
                // that opens its own connection.
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                string sMessage = CreateUpdateQuoteFieldsMessage(quoteID, quoteNumber, updateFields, backgroundProcessing, displayMessageToUser, lastServerUpdate);
                // The caption is built from the quote number; for quoteNumber "Q100" it reads
                // "Quote Q100 updated fields". The same open connection is passed on so the post
                // runs before the finally block closes it.
                bResult = PostMessageForQuote(quoteID, sMessage, "Quote " + quoteNumber + " updated fields", backgroundProcessing, displayMessageToUser, userIDtoSkip, pplusConn);
            }
            finally
            {
                // Close is only attempted on an open connection. If Open itself threw, the state
                // is not Open and nothing is closed.
                if (pplusConn != null && pplusConn.State == ConnectionState.Open)
                {
                    pplusConn.Close();
                }
            }

            return bResult;
        }

        /// <summary>
        /// Get the line item masters, with their line items, for this quote.
        /// </summary>
        /// <param name="quoteID">ID of the quote to get line item masters for</param>
        private StandardLineItemMasterList GetAllIntegrationLineItemMasters(Guid quoteID, SqlConnection pplusConn, QuoteRowSchemaVersions version, Dictionary<string, string> additionalSettings)
        {
            StandardLineItemMasterList allMasters;
            StandardLineItemMaster aMaster;
            SqlDataReader readerLineItems = null;
            double dDoubleTemp = 0.0;
            int nIntTemp = 0;
            int nLinePos = 0;
            bool bBoolTemp;
            bool bBoolTempCanceled;
            // The expected count of standard master columns. Any reader column at or past this
            // index is treated as an extended field.
            int nLineItemMasterFieldCount = STD_LIM_FIELDS;
            bool bIncludeDrawings = false;
            bool bIncludeUnitConfigXML = false;

            try
            {
                // Both options default to false and keep that value when the key is absent.
                // additionalSettings must be non-null, because the lookup calls ContainsKey on it.
                GetAdditionalIntegrationSettingBool(additionalSettings, "IncludeDrawings", ref bIncludeDrawings);
                GetAdditionalIntegrationSettingBool(additionalSettings, "IncludeUnitConfigXML", ref bIncludeUnitConfigXML);

                allMasters = new StandardLineItemMasterList();

                string sLoadAllIntegrationLineItemMasterStoredProcedureName;
                // Only V2 selects the V2 procedure. Every other version value falls through to the
                // V1 procedure.
                if ((QuoteRowSchemaVersions) version == QuoteRowSchemaVersions.V2)
                    sLoadAllIntegrationLineItemMasterStoredProcedureName = "LoadAllIntegrationLineItemMasterV2";
                else
                    sLoadAllIntegrationLineItemMasterStoredProcedureName = "LoadAllIntegrationLineItemMasterV1";
                
                SqlCommand cmdLoad = new SqlCommand(sLoadAllIntegrationLineItemMasterStoredProcedureName, pplusConn);
                cmdLoad.CommandType = CommandType.StoredProcedure;
                cmdLoad.CommandTimeout = CommandTimeOut;
                cmdLoad.Parameters.AddWithValue("@QuoteID", quoteID);
                // The two flags tell the procedure which optional column groups to return. The
                // field-count arithmetic below assumes that the drawing and config columns are
                // absent when their flag is false.
                cmdLoad.Parameters.AddWithValue("@IncludeDrawingInfo", bIncludeDrawings);
                cmdLoad.Parameters.AddWithValue("@IncludeUnitConfigXML", bIncludeUnitConfigXML);
                readerLineItems = cmdLoad.ExecuteReader();

                while (readerLineItems.Read())
                {
                    aMaster = new StandardLineItemMaster();
                    // The count is reset for each row because each row subtracts the omitted
                    // option groups again. Without the reset, the subtractions would pile up from
                    // row to row.
                    nLineItemMasterFieldCount = STD_LIM_FIELDS;

                    aMaster.LineItemMasterID = (Guid)readerLineItems["LineItemMasterID"];

                    // Values are parsed from their ToString form, and the TryParse result is
                    // ignored. A DBNull gives "" and the out value becomes 0, so a null Quantity,
                    // LineNumber or ItemID is stored as 0 rather than skipped.
                    double.TryParse(readerLineItems["Quantity"].ToString(), out dDoubleTemp);
                    aMaster.Quantity = dDoubleTemp;

                    Int32.TryParse(readerLineItems["LineNumber"].ToString(), out nLinePos);
                    aMaster.LineNumber = nLinePos;

                    Int32.TryParse(readerLineItems["ItemID"].ToString(), out nIntTemp);
                    aMaster.ItemID = nIntTemp;

                    // A SQL bit column prints as "True" or "False", which Boolean.TryParse
                    // accepts. A NULL prints as "" and yields false.
                    Boolean.TryParse(readerLineItems["Deleted"].ToString(), out bBoolTemp);
                    aMaster.Deleted = bBoolTemp;
                    
                    Boolean.TryParse(readerLineItems["Canceled"].ToString(), out bBoolTempCanceled);
                    aMaster.Canceled = bBoolTempCanceled;

                    if (bIncludeDrawings)
                    {
                        // A stored drawing blob is used directly when present. Otherwise the
                        // drawing is fetched on demand through the hash code and check digit.
                        if (readerLineItems["UnitDrawingComp"] == DBNull.Value)
                        {
                            String sUnitDrawingHashCode = readerLineItems["UnitDrawingHashCode"].ToString();
                            Int32 nUnitDrawingHashCodeCheckDigit = 0;
                            Int32.TryParse(readerLineItems["UnitDrawingHashCodeCheckDigit"].ToString(), out nUnitDrawingHashCodeCheckDigit);
                            // The on-demand load needs a non-empty hash and a check digit above
                            // zero. A check digit of 0, a NULL or an unparsable value leaves
                            // SerializedDrawingPrimesNative unset.
                            if (!String.IsNullOrEmpty(sUnitDrawingHashCode) && nUnitDrawingHashCodeCheckDigit > 0)
                            {
                                aMaster.SerializedDrawingPrimesNative = LoadUnitDrawingHash(sUnitDrawingHashCode, nUnitDrawingHashCodeCheckDigit);
                            }
                        }
                        else
                        {
                            aMaster.SerializedDrawingPrimesNative = (byte[])readerLineItems["UnitDrawingComp"];
                        }
                    }
                    else
                    {
                        // With drawings off, those three columns are not expected, so extended
                        // columns are looked for three positions earlier.
                        nLineItemMasterFieldCount -= 3; //three fields: UnitDrawingHashCode, UnitDrawingHashCodeCheckDigit & UnitDrawingCom
                    }

                    if (bIncludeUnitConfigXML)
                    {
                        // There are three cases, in order: both config columns NULL means an
                        // on-demand hash lookup; otherwise stored UnitConfigurationComp bytes win;
                        // otherwise the plain UnitConfiguration text is run through Zip.ZipData.
                        if (readerLineItems["UnitConfigurationComp"] == DBNull.Value &&
                            readerLineItems["UnitConfiguration"] == DBNull.Value)
                        {
                            // on-demand mode:
                            string sUnitConfigHashCode = "";
                            // -1 marks "no usable check digit". Unlike the drawing case, 0 is
                            // accepted here, because the test below is > -1.
                            int nUnitConfigHashCodeCheckDigit = -1;
                            if (readerLineItems["UnitConfigHashCode"] != DBNull.Value)
                                sUnitConfigHashCode = readerLineItems["UnitConfigHashCode"].ToString();
                            // A NULL column keeps -1. A non-null but unparsable value is reset to
                            // -1, because a failed TryParse has already written 0, which would
                            // otherwise pass the > -1 test.
                            if (readerLineItems["UnitConfigHashCodeCheckDigit"] != DBNull.Value && !Int32.TryParse(readerLineItems["UnitConfigHashCodeCheckDigit"].ToString(), out nUnitConfigHashCodeCheckDigit))
                                nUnitConfigHashCodeCheckDigit = -1;

                            if (!String.IsNullOrEmpty(sUnitConfigHashCode) && nUnitConfigHashCodeCheckDigit > -1)
                            {
                                aMaster.UnitConfigurationNative = LoadUnitConfigHash(sUnitConfigHashCode, nUnitConfigHashCodeCheckDigit);
                            }
                        }
                        else if (readerLineItems["UnitConfigurationComp"] != DBNull.Value)
                            aMaster.UnitConfigurationNative = (byte[])readerLineItems["UnitConfigurationComp"];
                        else // readerLineItems["UnitConfiguration"] != DBNull.Value 
                        {
                            // zip on the fly
                            String sUnitConfig = readerLineItems["UnitConfiguration"].ToString();
                            // An empty UnitConfiguration string leaves UnitConfigurationNative
                            // unset instead of storing zipped empty text.
                            if (!String.IsNullOrEmpty(sUnitConfig))
                                aMaster.UnitConfigurationNative = Zip.ZipData(sUnitConfig);
                        }
                    }
                    else
                    {
                        // With both options off, the expected count ends at STD_LIM_FIELDS minus 7
                        // (3 drawing columns plus 4 config columns).
                        nLineItemMasterFieldCount -= 4; // four fields: UnitConfiguration, UnitConfigurationComp, UnitConfigHashCodeCheckDigit, UnitConfigHashCode
                    }
                    
                    int nReaderFieldCount = readerLineItems.FieldCount;

                    // Extended fields exist only when the reader returns more columns than
                    // expected. For example, three extra columns, one of them NULL, give two
                    // AdditionalField entries. AdditionalFields is left untouched when there are
                    // no extra columns, and can be an empty list when every extra value is NULL.
                    if (nReaderFieldCount > nLineItemMasterFieldCount)
                    {
                        var lstExtendedProps = new AdditionalFieldList();

                        for (int nCurrField = nLineItemMasterFieldCount; nCurrField < nReaderFieldCount; nCurrField++)
                        {
                            if (readerLineItems[nCurrField] != DBNull.Value)
                            {
                                AdditionalField aProp = new AdditionalField();
                                // The field name is the result column name, so extended fields
                                // keep whatever aliases the procedure returns.
                                aProp.FieldName = readerLineItems.GetName(nCurrField);
                                aProp.Value = readerLineItems[nCurrField].ToString();
                                lstExtendedProps.Add(aProp);
                            }
                        }

                        aMaster.AdditionalFields = lstExtendedProps;
                    }

                    // The master reader is still open on pplusConn at this point. The nested line
                    // item query therefore runs on the connection that GetAllIntegrationLineItems
                    // opens itself, one connection per master row.
                    aMaster.LineItems = GetAllIntegrationLineItems(aMaster.LineItemMasterID, version, bIncludeDrawings, additionalSettings);

                    allMasters.Add(aMaster);
                }
            }
            finally
            {
                // Only the reader is closed here. The connection belongs to the caller and stays
                // open.
                if (readerLineItems != null && !readerLineItems.IsClosed)
                {
                    readerLineItems.Close();
                }
            }

            return allMasters;
        }


        /// <summary>
        /// Get the all of the line item information for a particular line item master.
        /// </summary>
        /// <param name="lineItemMasterID">ID of the line item master to get related line items for</param>
        private StandardLineItemList GetAllIntegrationLineItems(Guid lineItemMasterID, QuoteRowSchemaVersions version, bool includeDrawings, Dictionary<string,string> additionalSettings)
        {
            StandardLineItemList allLineItems;
            StandardLineItem aLineItem;
            double dDoubleTemp = 0.0;
            int nIntTemp = 0;
            bool bBoolTemp;
            bool bIncludeExtraData = false;

            int nLineItemFieldCount = STD_LI_FIELDS;
            SqlConnection pplusConn = null;
            SqlDataReader readerLineItems = null;

            try
            {
                allLineItems = new StandardLineItemList();

                // A fresh connection is opened for each call, so this method does not depend on
                // the state of the caller's connection.
                pplusConn = new SqlConnection();
                pplusConn.ConnectionString = sDataBaseLocation;
                pplusConn.Open();

                // IncludeLineExtraData is not sent to the procedure. It only decides whether the
                // ExtraData or ExtraDataComp column is read into ExtraDataNative.
                GetAdditionalIntegrationSettingBool(additionalSettings, "IncludeLineExtraData", ref bIncludeExtraData);

                string sLoadAllIntegrationLineItemStoredProcedureName;
                if ((QuoteRowSchemaVersions) version == QuoteRowSchemaVersions.V2)
                    sLoadAllIntegrationLineItemStoredProcedureName = "LoadAllIntegrationLineItemV2";
                else
                    sLoadAllIntegrationLineItemStoredProcedureName = "LoadAllIntegrationLineItemV1";

                SqlCommand cmdLoad = new SqlCommand(sLoadAllIntegrationLineItemStoredProcedureName, pplusConn);
                cmdLoad.CommandType = CommandType.StoredProcedure;
                cmdLoad.CommandTimeout = CommandTimeOut;
                // Only the drawing flag is passed to the procedure. The three drawing columns are
                // subtracted from the expected count below when it is false.
                cmdLoad.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                cmdLoad.Parameters.AddWithValue("@IncludeDrawingInfo", includeDrawings);

                readerLineItems = cmdLoad.ExecuteReader();

                while (readerLineItems.Read())
                {
                    aLineItem = new StandardLineItem();
                    nLineItemFieldCount = STD_LI_FIELDS;
                    aLineItem.LineItemID = (Guid)readerLineItems["LineItemID"];
                    // Each numeric and boolean field is assigned only when parsing succeeds. A
                    // NULL or unparsable column leaves the property at the value StandardLineItem
                    // was constructed with.
                    if (Int32.TryParse(readerLineItems["LineNumber"].ToString(), out nIntTemp))
                    {
                        aLineItem.LineNumber = nIntTemp;
                    }

                    if (Int32.TryParse(readerLineItems["SeqID"].ToString(), out nIntTemp))
                    {
                        aLineItem.SeqID = nIntTemp;
                    }

                    if (Int32.TryParse(readerLineItems["LineItemOrder"].ToString(), out nIntTemp))
                    {
                        aLineItem.LineItemOrder = nIntTemp;
                    }

                    if (Int32.TryParse(readerLineItems["ConfiguratorType"].ToString(), out nIntTemp))
                    {
                        aLineItem.ConfiguratorType = nIntTemp;
                    }

                    if (Boolean.TryParse(readerLineItems["Deleted"].ToString(), out bBoolTemp))
                    {
                        aLineItem.Deleted = bBoolTemp;
                    }

                    if (Boolean.TryParse(readerLineItems["Canceled"].ToString(), out bBoolTemp))
                    {
                        aLineItem.Canceled = bBoolTemp;
                    }

                    if (Boolean.TryParse(readerLineItems["SpecialOrderUnit"].ToString(), out bBoolTemp))
                    {
                        aLineItem.SpecialOrderUnit = bBoolTemp;
                    }

                    if (Double.TryParse(readerLineItems["Quantity"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.Quantity = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["DealerPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.DealerPrice = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["DealerExtendedPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.DealerExtendedPrice = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["DealerQuotePrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.DealerQuotePrice = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["CustomerPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.CustomerPrice = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["CustomerExtendedPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.CustomerExtendedPrice = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["CustomerListPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.CustomerListPrice = dDoubleTemp;
                    }
                    
                    if (Double.TryParse(readerLineItems["CustomerDiscountableAmount"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.CustomerDiscountableAmount = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["ManufacturerPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.ManufacturerPrice = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["ManufacturerExtendedPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.ManufacturerExtendedPrice = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["ManufacturerCost"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.ManufacturerCost = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["ManufacturerExtendedCost"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.ManufacturerExtendedCost = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["ListPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.ListPrice = dDoubleTemp;
                    }
                    if (Double.TryParse(readerLineItems["OriginalDealerPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.OriginalDealerPrice = dDoubleTemp;
                    }
                    if (Double.TryParse(readerLineItems["OriginalListPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.OriginalListPrice = dDoubleTemp;
                    }
                    if (Double.TryParse(readerLineItems["OriginalManufacturerPrice"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.OriginalManufacturerPrice = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["MarkupPct"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.MarkupPct = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["MarkupAmt"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.MarkupAmt = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["DealerHandling"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.DealerHandling = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["DealerMisc"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.DealerMisc = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["FreightCharge"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.FreightCharge = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["Tax1"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.Tax1 = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["Tax2"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.Tax2 = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["Tax3"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.Tax3 = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["Tax4"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.Tax4 = dDoubleTemp;
                    }

                    if (Double.TryParse(readerLineItems["ManufacturerFreight"].ToString(), out dDoubleTemp))
                    {
                        aLineItem.ManufacturerFreight = dDoubleTemp;
                    }

                    // Date columns are cast only when not NULL, so nullable dates stay unassigned.
                    // The cast assumes the procedure returns a datetime value.
                    if (readerLineItems["ShipDate"] != DBNull.Value)
                    {
                        aLineItem.ShipDate = (DateTime)readerLineItems["ShipDate"];
                    }
                    if (readerLineItems["DateInvoiced"] != DBNull.Value)
                    {
                        aLineItem.DateInvoiced = (DateTime)readerLineItems["DateInvoiced"];
                    }
                    if (readerLineItems["DateShipped"] != DBNull.Value)
                    {
                        aLineItem.DateShipped = (DateTime)readerLineItems["DateShipped"];
                    }

                    // DBNull.ToString() returns an empty string, so a NULL ProductCode or
                    // IntegrationID becomes "" rather than null.
                    aLineItem.ProductCode = readerLineItems["ProductCode"].ToString();
                    aLineItem.IntegrationID = readerLineItems["IntegrationID"].ToString();

                    int nReaderFieldCount;

                    // V2 rows carry compressed DescriptionComp and RoomComp bytes, which are
                    // unzipped into text. V1 rows carry the plain Description and Room text.
                    if ((QuoteRowSchemaVersions) version == QuoteRowSchemaVersions.V2)
                    {
                        if (readerLineItems["DescriptionComp"] != DBNull.Value)
                            aLineItem.Description = Zip.UnZipData((byte[])readerLineItems["DescriptionComp"]);

                        if (readerLineItems["RoomComp"] != DBNull.Value)
                            aLineItem.Room = Zip.UnZipData((byte[])readerLineItems["RoomComp"]);

                        // V2 ExtraDataComp bytes are stored as they are, and only when the
                        // IncludeLineExtraData option is on.
                        if(bIncludeExtraData && readerLineItems["ExtraDataComp"] != DBNull.Value)
                            aLineItem.ExtraDataNative = (byte[])readerLineItems["ExtraDataComp"];

                        nReaderFieldCount = readerLineItems.FieldCount;    // check for extra props
                    }
                    else
                    {
                        if (readerLineItems["Description"] != DBNull.Value)
                            aLineItem.Description = readerLineItems["Description"].ToString();
                        if (readerLineItems["Room"] != DBNull.Value)
                            aLineItem.Room = readerLineItems["Room"].ToString();

                        // V1 ExtraData is text. It is passed through Zip.ZipData so that
                        // ExtraDataNative receives bytes, as in the V2 branch. Empty text leaves
                        // it unset.
                        if (bIncludeExtraData && readerLineItems["ExtraData"] != DBNull.Value)
                        {
                            var sExtraData = readerLineItems["ExtraData"].ToString();
                            if(!String.IsNullOrEmpty(sExtraData))
                                aLineItem.ExtraDataNative = Zip.ZipData(sExtraData);
                        }

                        nReaderFieldCount = readerLineItems.FieldCount;    // check for extra props
                    }

                    // Drawing handling matches the master loader: a stored blob is preferred, and
                    // otherwise a hash lookup runs when the hash is non-empty and the check digit
                    // is positive.
                    if (includeDrawings)
                    {
                        if (readerLineItems["UnitDrawingComp"] == DBNull.Value)
                        {
                            String sUnitDrawingHashCode = readerLineItems["UnitDrawingHashCode"].ToString();
                            Int32 nUnitDrawingHashCodeCheckDigit = 0;
                            Int32.TryParse(readerLineItems["UnitDrawingHashCodeCheckDigit"].ToString(), out nUnitDrawingHashCodeCheckDigit);
                            if (!String.IsNullOrEmpty(sUnitDrawingHashCode) && nUnitDrawingHashCodeCheckDigit > 0)
                            {
                                aLineItem.SerializedDrawingPrimesNative = LoadUnitDrawingHash(sUnitDrawingHashCode, nUnitDrawingHashCodeCheckDigit);
                            }
                        }
                        else
                        {
                            aLineItem.SerializedDrawingPrimesNative = (byte[])readerLineItems["UnitDrawingComp"];
                        }
                    }
                    else
                    {
                        nLineItemFieldCount -= 3; //three fields: UnitDrawingHashCode, UnitDrawingHashCodeCheckDigit & UnitDrawingCom
                    }

                    // Columns from nLineItemFieldCount up to the reader's FieldCount become
                    // extended props, skipping NULL values. This uses the same index arithmetic as
                    // the master loader.
                    if (nReaderFieldCount > nLineItemFieldCount)    // need to add extended props
                    {
                        var lstExtendedProps = new AdditionalFieldList();

                        for (int nCurrField = nLineItemFieldCount; nCurrField < nReaderFieldCount; nCurrField++)
                        {
                            if (readerLineItems[nCurrField] != DBNull.Value)
                            {
                                AdditionalField aProp = new AdditionalField();
                                aProp.FieldName = readerLineItems.GetName(nCurrField);
                                aProp.Value = readerLineItems[nCurrField].ToString();
                                lstExtendedProps.Add(aProp);
                            }
                        }

                        aLineItem.AdditionalFields = lstExtendedProps;
                    }

                    allLineItems.Add(aLineItem);
                }
            }
            finally
            {
                // Both the connection opened here and its reader are released in the finally
                // block, also when a row fails to map.
                if (pplusConn != null && pplusConn.State == ConnectionState.Open)
                {
                    pplusConn.Close();
                }

                if (readerLineItems != null && !readerLineItems.IsClosed)
                {
                    readerLineItems.Close();
                }
            }

            return allLineItems;
        }

        /// <summary>
        /// Get the all of the Quote payment information for a particular Quote
        /// </summary>
        /// <param name="quoteID">ID of the quote to get related payments for</param>
        private StandardQuotePaymentList GetAllIntegrationQuotePayments(Guid quoteID, SqlConnection pplusConn)
        {
            StandardQuotePaymentList allPayments;
            StandardQuotePayment aPayment;
            SqlDataReader readerPayments = null;

            try
            {
                allPayments = new StandardQuotePaymentList();

                // Runs on the caller's connection, which must already be open. The reader is
                // closed below, but the connection is not.
                SqlCommand cmdLoad = new SqlCommand("LoadAllIntegrationQuotePayments", pplusConn);
                cmdLoad.CommandType = CommandType.StoredProcedure;
                cmdLoad.CommandTimeout = CommandTimeOut;
                cmdLoad.Parameters.AddWithValue("@QuoteID", quoteID);

                readerPayments = cmdLoad.ExecuteReader();

                while (readerPayments.Read())
                {
                    aPayment = new StandardQuotePayment();

                    // When the first column is not named Amount (compared case-insensitively
                    // through ToUpper), no row passes the test and an empty list is returned.
                    if (readerPayments.GetName(0).ToUpper().Equals("AMOUNT")) //there was a major upgrade to the LoadAllIntegrationQuotePayments SP for a specific client which has this same SP so make sure the upgrade hasnt be broken by accident
                    {
                        float fFloatTemp = 0f;
                        // Amount is parsed as a float. On failure, Amount keeps the value it was
                        // constructed with.
                        if (float.TryParse(readerPayments["Amount"].ToString(), out fFloatTemp))
                        {
                            aPayment.Amount = fFloatTemp;
                        }

                        // Payments whose Amount is zero are dropped entirely, so a procedure row
                        // with a 0 amount never reaches the list.
                        if (aPayment.Amount != 0)
                        {
                            aPayment.Description = readerPayments["Description"].ToString();
                            aPayment.IntegrationID = readerPayments["IntegrationID"].ToString();
                            if (readerPayments["Date"] != DBNull.Value)
                            {
                                // Date is set only for non-NULL values. The integer status fields
                                // are set only when they parse.
                                aPayment.Date = (DateTime)readerPayments["Date"];
                            }

                            int nIntTemp;
                            if (Int32.TryParse(readerPayments["PaymentType"].ToString(), out nIntTemp))
                            {
                                aPayment.PaymentType = nIntTemp;
                            }
                            if (Int32.TryParse(readerPayments["PaymentStatus"].ToString(), out nIntTemp))
                            {
                                aPayment.PaymentStatus = nIntTemp;
                            }
                            if (Int32.TryParse(readerPayments["VoidStatus"].ToString(), out nIntTemp))
                            {
                                aPayment.VoidStatus = nIntTemp;
                            }

                            allPayments.Add(aPayment);
                        }
                    }
                }
            }
            finally
            {
                if (readerPayments != null && !readerPayments.IsClosed)
                {
                    readerPayments.Close();
                }
            }

            return allPayments;
        }
        /// <summary>
        /// Build the XML for the message to pass along the notification of a quote update
        /// </summary>
        /// <param name="quoteID">ID of the quote that has changed</param>
        /// <param name="quoteNumber">Quote number of the quote that has changed</param>
        private string CreateUpdateQuoteFieldsMessage(Guid quoteID, string quoteNumber, clsNameValueList updateFields, bool backgroundProcessing, bool displayMessageToUser, DateTime lastServerUpdate)
        {
            StringBuilder sb = new StringBuilder();
            // The XmlWriter writes into sb. The text is read only after Flush and Close below have
            // pushed all output into the builder.
            XmlWriter oWriter = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            // The resulting shape is ZALDETIAMessage type="updatequote" containing messagedata
            // (usermessage, updatedatabase/quote with quoteid, quotenumber, one element per
            // updated field and an optional LastServerUpdate), followed by backgroundprocessing
            // and displaymessagetouser.
            oWriter.WriteStartElement("ZALDETIAMessage");
            oWriter.WriteAttributeString("type", "updatequote");
            var provider = System.Globalization.CultureInfo.InvariantCulture;

            //MessageData tag
            oWriter.WriteStartElement("messagedata");

            //User message
            oWriter.WriteStartElement("usermessage");
            oWriter.WriteString("Quote " + quoteNumber + " updated");
            oWriter.WriteEndElement();

            //Database Update
            oWriter.WriteStartElement("updatedatabase");

            //Quote 
            oWriter.WriteStartElement("quote");

            //QuoteID
            oWriter.WriteStartElement("quoteid");
            // Guid.ToString() uses the hyphenated 32-digit "D" format.
            oWriter.WriteString(quoteID.ToString());
            oWriter.WriteEndElement();

            //QuoteNumber
            oWriter.WriteStartElement("quotenumber");
            oWriter.WriteString(quoteNumber);
            oWriter.WriteEndElement();

            // Each name/value pair becomes an element named after the field, in list order, and
            // duplicate names are written twice. A name that is not a valid XML name makes
            // WriteStartElement throw an ArgumentException.
            foreach (clsNameValue aUpdateField in updateFields)
            {
                //Updated field
                oWriter.WriteStartElement(aUpdateField.Name);
                oWriter.WriteString(aUpdateField.Value);
                oWriter.WriteEndElement();
            }

            // Last Updated time so the client can prevent double updating it's data
            if (lastServerUpdate != DateTime.MinValue)
            {
                // DateTime.MinValue acts as the "no timestamp" value and omits this element. Other
                // values are written as yyyy-MM-dd HH:mm:ss with the invariant culture, so the
                // text does not depend on the server's locale.
                oWriter.WriteStartElement("LastServerUpdate");
                oWriter.WriteString(lastServerUpdate.ToString("yyyy-MM-dd HH:mm:ss", provider));
                oWriter.WriteEndElement();
            }

            //End quote tag
            oWriter.WriteEndElement();

            //End database update tag
            oWriter.WriteEndElement();

            //End messagedata tag
            oWriter.WriteEndElement();

            // These two flags sit inside the root, after messagedata, not inside it.
            // bool.ToString() writes "True" or "False".
            oWriter.WriteStartElement("backgroundprocessing");
            oWriter.WriteString(backgroundProcessing.ToString());
            oWriter.WriteEndElement();
            oWriter.WriteStartElement("displaymessagetouser");
            oWriter.WriteString(displayMessageToUser.ToString());
            oWriter.WriteEndElement();

            //End message tag
            oWriter.WriteEndElement();

            // Without the Flush, buffered output might not yet be in sb when it is read.
            oWriter.Flush();
            oWriter.Close();

            return sb.ToString();
        }
        
        /// <summary>
        /// Turns the additional-settings string into a name/value dictionary. Null or empty input
        /// returns null rather than an empty dictionary. A bare "true" or "false" (any case)
        /// becomes a single IncludeDrawings entry. Any other text must be well-formed XML, or
        /// LoadXml throws an XmlException.
        /// </summary>
        private Dictionary<string, string> GetSettingsDictionary(string additionalSettingsXML)
        {
            Dictionary<string, string> dicAdditionalSettings = null;
            
            if (!String.IsNullOrEmpty(additionalSettingsXML))
            {
                dicAdditionalSettings = new Dictionary<string, string>();

                bool bFound;
                // For example, "True" yields { IncludeDrawings: "True" } and no XML is parsed.
                if (Boolean.TryParse(additionalSettingsXML, out bFound))
                {
                    dicAdditionalSettings.Add("IncludeDrawings", bFound.ToString());
                }
                else
                {
                    XmlDocument xdSettings = new XmlDocument();
                    xdSettings.LoadXml(additionalSettingsXML);
                    // Only direct child elements of the root are read, and comments and text nodes
                    // are skipped. When a name repeats, the first occurrence wins: two
                    // IncludeDrawings elements holding true and then false keep "true". InnerText
                    // joins all descendant text of a nested element.
                    foreach (XmlNode xnSetting in xdSettings.DocumentElement.ChildNodes)
                    {
                        if (xnSetting.NodeType == XmlNodeType.Element && !dicAdditionalSettings.ContainsKey(xnSetting.Name))
                            dicAdditionalSettings.Add(xnSetting.Name, xnSetting.InnerText);
                    }
                }
            }

            return dicAdditionalSettings;
        }

        /// <summary>
        /// An absent key leaves the caller's default in settingValue. A present but unparsable
        /// value such as "yes" makes TryParse write false, which overwrites any default of true.
        /// </summary>
        private void GetAdditionalIntegrationSettingBool(Dictionary<string, string> additionalSettings, string settingName, ref bool settingValue)
        {
            string sValue = "";
            if (GetValueFromAdditionalIntegrationSettings(additionalSettings, settingName, ref sValue))
            {
                Boolean.TryParse(sValue, out settingValue);
            }
        }

        /// <summary>
        /// Copies the value into variable and returns true only when the key exists; otherwise
        /// variable is left as it was. additionalSettings must not be null.
        /// </summary>
        private bool GetValueFromAdditionalIntegrationSettings(Dictionary<string, string> additionalSettings, string settingName, ref string variable)
        {
            bool bFound = false;
            if (additionalSettings.ContainsKey(settingName))
            {
                variable = additionalSettings[settingName];
                bFound = true;
            }
            return bFound;
        }

        /// <summary>
        /// Each member is a distinct bit, so values combine with bitwise OR. For example,
        /// LineItemDates | LineItemDiscounts is 16 + 32 = 48, and None (0) means no tables are
        /// selected.
        /// </summary>
        [Flags]
        enum LineItemTables
        {
            None = 0,
            LineItemAccessoryManagement = (1 << 0),
            LineItemAdditionalDrawings = (1 << 1),
            LineItemCostMods = (1 << 2),
            LineItemCustomerPriceMods = (1 << 3),
            LineItemDates = (1 << 4),
            LineItemDiscounts = (1 << 5),
            LineItemDiscountCodes = (1 << 6),
            LineItemHeldItems = (1 << 7),
            LineItemInstallationCharges = (1 << 8), 
            LineItemRetentions = (1 << 9),
            LineItemsSpecialOrderAttachment = (1 << 10),
            LineItemsTaxes = (1 << 11),
            LineItemTouchTimes = (1 << 12),
            LineItemWarranties = (1 << 13),
            POLineItems = (1 << 14),
            LineItemTwoStepCompanyDiscounts = (1 << 15),
            LineItemPromotions = (1 << 16),
            LineItemCustomerPromotions = (1 << 17),
            LineitemEDIString = (1 << 18)
        }

    }
}
