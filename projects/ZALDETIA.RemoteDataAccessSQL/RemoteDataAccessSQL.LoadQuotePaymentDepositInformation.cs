/*
 * Loads quote-related records from SQL Server over a connection the caller opens and keeps. The
 * records are a quote's payment or deposit details, its warranty header and warranty line items,
 * its managed accessories, total-line name/value attributes for a quote or a PK test, and a line
 * item master row under two row schema versions. Each method runs a parameterized command, copies
 * the non-null columns of each row onto a new or passed-in object, and closes its reader before it
 * returns or runs another command on the same connection. The two line item master loaders first
 * fill the object from one row. They can then fetch the unit drawing by its hash, and only when a
 * row was found do they call LoadAllLineItemsForMaster and then SetStopTypeForAll.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data;
using System.Data.SqlClient;

using System.Drawing;
using System.IO;
using System.Runtime.InteropServices;

using ZALDETIA.IDataAccess;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Quotation;



/***************************
 * Group:       Remote Data Access
 * Tier:        Remote Data Access SQL
 * Description: Part of dataset read/write methods of SerializationInfo of the enterprise pricing library 
 *              that are specific to SQL Server's 2000 and beyond implementation. 
 *              This object contains all the SQL specific reading/writing and parsing for database 
 *              manipulation for Quotes, LineItems, and LineItemMaster. when extending the local 
 *              dataset library you must make custom calls to allow your derived object to read 
 *              from other data sources.    
 **********************************/

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// This object contains all the SQL specific reading/writing and parsing for database manipulation for 
    /// Quotes, LineItems, and LineItemMaster. when extending the local dataset library you must make custom 
    /// calls to allow your derived object to read from other data sources.
    ///</summary>
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Build 206 Code

        /// <summary>
        /// Reads at most one row for the quote from a table and columns whose names are built from
        /// the prefix. For example, "Deposit" gives table QuoteDepositInformation, filter column
        /// DepositQuoteID and value columns such as DepositAmount. A null prefix passes the check
        /// and concatenates as nothing, giving QuoteInformation and QuoteID. When no row matches,
        /// the caller gets the object built with (false, -1) and none of its fields are set from
        /// the database.
        /// </summary>
        private TormeVex.PaymentInformation LoadQuotePaymentDepositInformation(System.Guid QuoteID,
            string quotePaymentOrDeposit, SqlConnection pplusConn)
        {
            // the prefix is part of the table and column names, so only letters and digits are allowed
            if (quotePaymentOrDeposit != null && !quotePaymentOrDeposit.All(char.IsLetterOrDigit))
                throw new ArgumentException("Invalid payment or deposit prefix.", "quotePaymentOrDeposit");

            // run the information for the quote
            TormeVex.PaymentInformation mPayment = new TormeVex.PaymentInformation(false, -1);
            // Only the quote id travels as a SQL parameter; the prefix is pasted into the text,
            // which is why the letters-and-digits check above has to run before this line.
            SqlCommand cmd = new SqlCommand("Select * from Quote" +quotePaymentOrDeposit+"Information where "+quotePaymentOrDeposit+"QuoteID = @QuoteID", pplusConn);

            // The parameter is typed UniqueIdentifier so the Guid is sent as a SQL
            // uniqueidentifier and matches the key column without a string conversion.
            SqlParameter prmQuoteID = new SqlParameter("@QuoteID",
            System.Data.SqlDbType.UniqueIdentifier);
            prmQuoteID.Value = QuoteID;
            cmd.Parameters.Add(prmQuoteID);
            // The timeout comes from the shared static CommandTimeOut, the same value every
            // command in this class uses.
            cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
            cmd.CommandType = CommandType.Text;

            // Only the first row is read with the single Read call below; any further rows for the
            // same quote are ignored.
            SqlDataReader dr = cmd.ExecuteReader();
            // Build a Quote Object

            if (dr.Read())
            {
                // Load it into the QuoteObject
                if (dr[quotePaymentOrDeposit + "Date"] != System.DBNull.Value) mPayment.PaymentDate = (DateTime)dr[quotePaymentOrDeposit + "Date"];
                // The amount goes through its string form before float.Parse, so any numeric
                // column type is accepted. Both ToString and Parse use the current culture, so the
                // decimal separator round-trips consistently.
                if (dr[quotePaymentOrDeposit + "Amount"] != System.DBNull.Value) mPayment.Amount = float.Parse(dr[quotePaymentOrDeposit + "Amount"].ToString());
                // Same string round trip as the amount; a stored value of 10 becomes 10f, and the
                // code does not scale it as a fraction.
                if (dr[quotePaymentOrDeposit + "DiscountPercentage"] != System.DBNull.Value) mPayment.DiscountPercentage = float.Parse(dr[quotePaymentOrDeposit + "DiscountPercentage"].ToString());
                // A present but empty byte array leaves CreditCardNumber unset instead of passing
                // zero bytes to DeCrypt.
                if (dr[quotePaymentOrDeposit + "CreditCardNumber"] != System.DBNull.Value)
                {
                    byte[] CC = (byte[])dr[quotePaymentOrDeposit + "CreditCardNumber"];
                    if (CC.Length != 0)
                        mPayment.CreditCardNumber = this.DeCrypt(CC);
                }
                // Text fields are copied with ToString, so a non-string column type is stored as
                // its string form, not rejected.
                if (dr[quotePaymentOrDeposit + "CheckNumber"] != System.DBNull.Value) mPayment.CheckNumber = dr[quotePaymentOrDeposit + "CheckNumber"].ToString();
                if (dr[quotePaymentOrDeposit + "ExpirationDate"] != System.DBNull.Value) mPayment.ExpirationDate = dr[quotePaymentOrDeposit + "ExpirationDate"].ToString();
                if (dr[quotePaymentOrDeposit + "TaxExemptNumber"] != System.DBNull.Value) mPayment.TaxExemptNumber = dr[quotePaymentOrDeposit + "TaxExemptNumber"].ToString();
                if (dr[quotePaymentOrDeposit + "Notes"] != System.DBNull.Value) mPayment.PaymentNotes = dr[quotePaymentOrDeposit + "Notes"].ToString();
                if (dr[quotePaymentOrDeposit + "AuthorizationNumber"] != System.DBNull.Value) mPayment.AuthorizationNumber = dr[quotePaymentOrDeposit + "AuthorizationNumber"].ToString();
                if (dr[quotePaymentOrDeposit + "AccountNumber"] != System.DBNull.Value) mPayment.AccountNumber = dr[quotePaymentOrDeposit + "AccountNumber"].ToString();
                // The integer is cast straight to the enum; C# does not check the value, so a
                // number with no matching member is kept as a raw enum value.
                if (dr[quotePaymentOrDeposit + "Method"] != System.DBNull.Value) mPayment.PaymentMethod = (TormeVex.PaymentMethodEnum)Convert.ToInt32(dr[quotePaymentOrDeposit + "Method"]);
                if (dr[quotePaymentOrDeposit + "CreditCardType"] != System.DBNull.Value) mPayment.CreditCardType = (TormeVex.CreditCardTypes)Convert.ToInt32(dr[quotePaymentOrDeposit + "CreditCardType"]);
                // The encrypted columns are read after the plain ones. When both hold data, the
                // value returned by DeCrypt overwrites AuthorizationNumber set above. Unlike the
                // card number, an empty array is not filtered out here.
                if (dr[quotePaymentOrDeposit + "AuthorizationNumberEnc"] != System.DBNull.Value) mPayment.AuthorizationNumber = DeCrypt((Byte[])dr[quotePaymentOrDeposit + "AuthorizationNumberEnc"]);
                // Same order rule as the authorization number: a non-null AccountNumberEnc
                // replaces the plain AccountNumber read earlier.
                if (dr[quotePaymentOrDeposit + "AccountNumberEnc"] != System.DBNull.Value) mPayment.AccountNumber = DeCrypt((Byte[])dr[quotePaymentOrDeposit + "AccountNumberEnc"]);
                if (dr[quotePaymentOrDeposit + "SubscriptionId"] != System.DBNull.Value) mPayment.SubscriptionId = dr[quotePaymentOrDeposit + "SubscriptionId"].ToString();
            }
            // Closing here frees the connection for the caller's next command, since a connection
            // without multiple active result sets allows only one open reader.
            dr.Close();

            // The result is never null: it is either the filled object or the default one created
            // at the top.
            return mPayment;
        }


        /// <summary>
        /// Private inline function to load and populate a QuoteWarrantyInfo
        /// </summary>
        /// <param name="QuoteID">The QuoteID of the WarrantyInfo to load</param>
        /// <param name="pplusConn">The database connection</param>
        /// <returns>The populated QuoteWarrantyInfo class</returns>
        private QuoteWarrantyInfo LoadWarrantyInfo(System.Guid QuoteID, SqlConnection pplusConn)
        {
            // Load the basic Quote warranty information
            SqlCommand cmd = new SqlCommand(QuoteWarrantyInfo.CommandString(true), pplusConn);
            // The header query text comes from QuoteWarrantyInfo.CommandString(true) and takes the
            // quote id as its only parameter.
            SqlParameter prmQuoteID = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
            prmQuoteID.Value = QuoteID;
            cmd.Parameters.Add(prmQuoteID);
            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.Text;
            SqlDataReader dr = cmd.ExecuteReader();

            // A new object is created before the read, so a quote with no warranty row still gets
            // an empty QuoteWarrantyInfo back, not null.
            QuoteWarrantyInfo lreturn = new QuoteWarrantyInfo();
            if (dr.Read())
            {
                // Load the warranty information from the DB
                lreturn.LoadWarrantyInfo(dr);
            }

            // Close the reader
            dr.Close();

            // Now load the line item information
            // Create the command based on whether they have a pre-existing main object or not
            cmd = new SqlCommand(QuoteWarrantyLineItem.CommandString(lreturn.ID != 0), pplusConn);
            // ID is non-zero only if the header load set it. The same test chooses the line item
            // query variant above, and only that variant gets the @QuoteWarrantyInfoID parameter.
            if (lreturn.ID != 0)
            {
                // The header's integer ID keys the line items, so this second query depends on the
                // first reader having been read and closed.
                SqlParameter prmWarrantyID = new SqlParameter("@QuoteWarrantyInfoID", System.Data.SqlDbType.Int);
                prmWarrantyID.Value = lreturn.ID;
                cmd.Parameters.Add(prmWarrantyID);
            }
            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.Text;
            // The variable dr is reused; the first reader was closed above, which the connection
            // needs before a second reader can open.
            dr = cmd.ExecuteReader();

            // Load all of the line items
            while (dr.Read())
            {
                // Create, load, and add the line item
                QuoteWarrantyLineItem li = new QuoteWarrantyLineItem();
                // Each row is loaded into its own new line item, so rows never share state; they
                // are appended in the order the query returns them.
                li.LoadWarrantyInfoLineItem(dr);
                lreturn.LineItems.Add(li);
            }

            // Close the reader
            dr.Close();

            // LineItems may be empty when no rows match; the header fields stay as loaded, or as
            // defaults if no header row was found.
            return lreturn;
        }

        /// <summary>
        /// Private inline function to load and populate a ManagedAccessory
        /// </summary>
        /// <param name="QuoteID">The QuoteID of the ManagedAccessories to load</param>
        /// <param name="pplusConn">The database connection</param>
        /// <returns>The populated list of ManagedAccessories</returns>
        private List<ManagedAccessory> LoadManagedAccessories(System.Guid QuoteID, SqlConnection pplusConn)
        {
            // Build the query
            SqlCommand cmd = new SqlCommand(ManagedAccessory.LoadCommandString(true), pplusConn);
            // ManagedAccessory.LoadCommandString(true) supplies the query, and it is bound to the
            // quote by this single Guid parameter.
            SqlParameter prmQuoteID = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
            prmQuoteID.Value = QuoteID;
            cmd.Parameters.Add(prmQuoteID);
            cmd.CommandTimeout = CommandTimeOut;
            cmd.CommandType = CommandType.Text;
            // Every matching row becomes one accessory, so the reader is drained in the loop
            // below, not read once.
            SqlDataReader dr = cmd.ExecuteReader();

            // Make the return object
            List<ManagedAccessory> lReturn = new List<ManagedAccessory>();

            // Load the accessories
            while (dr.Read())
            {
                // Load the object
                ManagedAccessory ma = new ManagedAccessory();
                // Column mapping is left to LoadQuoteDataRow; this method only creates, fills and
                // collects the objects.
                ma.LoadQuoteDataRow(dr);

                // Add it to the list
                lReturn.Add(ma);
            }

            // Close the reader
            dr.Close();
            // An empty list, not null, is returned when the quote has no accessories.
            return lReturn;
        }


        /// <summary>
        /// LoadQuoteTotalLinePKAttributes() - Reads the total line PK attributes for a given quote
        /// </summary>
        /// <param name="quoteID">The quote ID</param>
        /// <param name="pplusConn">the connection object to the database</param>
        private clsNameValueList LoadQuoteTotalLinePKAttributes(System.Guid quoteID, SqlConnection pplusConn)
        {
            // The reader starts as null so the finally block can tell whether ExecuteReader ever
            // returned one.
            SqlDataReader dr = null;
            clsNameValueList TotalLinePKAttributes = new clsNameValueList();
            // Each row in this table is one name/value pair linked to the quote.
            string SQLString = "Select * FROM QuotesToTotalExtraFields WHERE QuoteID = @QuoteID";
            try
            {
                SqlCommand cmd = new SqlCommand(SQLString, pplusConn);
                SqlParameter prmQuoteID = new SqlParameter("@QuoteID",
                    System.Data.SqlDbType.UniqueIdentifier);
                prmQuoteID.Value = quoteID;
                cmd.Parameters.Add(prmQuoteID);
                cmd.CommandTimeout = CommandTimeOut;
                cmd.CommandType = CommandType.Text;
                // If ExecuteReader throws, dr stays null and the finally block skips the Close.
                dr = cmd.ExecuteReader();
                while (dr.Read())
                {
                    clsNameValue attributeNV = new clsNameValue();
                    // A null Name or Value leaves that property at whatever a new clsNameValue
                    // holds, and the pair is still added.
                    if (dr["Name"] != System.DBNull.Value) attributeNV.Name = dr["Name"].ToString();
                    if (dr["Value"] != System.DBNull.Value) attributeNV.Value = dr["Value"].ToString();
                    // Rows are added in reader order and duplicate names are all kept; the code
                    // does no merging.
                    TotalLinePKAttributes.Add(attributeNV);
                }
            }
            finally
            {
                // The finally block closes the reader even when a Read or ToString call throws
                // midway, so the caller's connection is not left with an open reader.
                if (dr != null && !dr.IsClosed)
                {
                    dr.Close();
                }
            }
            // Any pairs gathered before an exception are lost with the exception; on success the
            // list may be empty but is never null.
            return TotalLinePKAttributes;
        }

        /// <summary>
        /// Same pair-loading logic as the quote version, but keyed by an integer test id and scoped
        /// with using blocks instead of try/finally.
        /// </summary>
        private clsNameValueList LoadPKTestTotalLinePKAttributes(Int32 pkTestID,SqlConnection pplusConn)
        {
            
            clsNameValueList TotalLinePKAttributes = new clsNameValueList();
            // Only the two needed columns are selected, so the indexer lookups below match this
            // column list.
            string SQLString = "Select Name, Value FROM PKTestToTotalExtraFields WHERE PKTestID = @PKTestID";
            // CreateCommand builds the command; the using block disposes it once the reader has
            // been drained.
            using (var command = CreateCommand(pplusConn, SQLString, CommandType.Text))
            {
                // AddWithValue infers the SQL type from the boxed Int32, so the parameter is sent
                // as int.
                command.Parameters.AddWithValue("@PKTestID", pkTestID);
                using (var reader = command.ExecuteReader())
                {
                    // Each row is turned into one pair; rows with both columns null still add a
                    // pair with default name and value.
                    while (reader.Read())
                    {
                        clsNameValue attributeNV = new clsNameValue();
                        if (reader["Name"] != System.DBNull.Value) attributeNV.Name = reader["Name"].ToString();
                        if (reader["Value"] != System.DBNull.Value) attributeNV.Value = reader["Value"].ToString();
                        TotalLinePKAttributes.Add(attributeNV);
                    }
                }
            }
            
            // The list is returned after both using blocks end, so the reader and the command are
            // already disposed.
            return TotalLinePKAttributes;
        }

        /// <summary>
        /// This function is executed for clsLineItemMaster objects created by schema version 1.
        /// After the reading is complete it calls SetStopTypeForAll to assure all objects got set.
        /// </summary>
        /// <param name="oIM">The line item master to load</param>
        /// <param name="loadingOptions">Loading options for unit drawings</param>
        /// <param name="conn">The sql connection</param>
        private void LoadLineItemMasterSchemaVersionOne(ref clsLineItemMaster oIM, LineLoadingOptions loadingOptions, SqlConnection conn)
        {
            // Set only when the master row exists; it gates the child line item load and the stop
            // type pass at the end.
            bool blnReadRow = false;
            System.IO.MemoryStream objStream;
            // The same buffer variable is reused for each drawing and image decoded below.
            byte[] bytes = null;
            // Becomes true only when both drawing columns are null. It then allows the drawing to
            // be fetched later by its hash code.
            bool skipUnitDrawing = false;

            // The column list is explicit: every name read through the indexer below must appear
            // here, or the lookup throws IndexOutOfRangeException.
            string sql = "Select LineItemMasterID, UnitDrawingComp, UnitDrawing, UnitDrawingImage, SpecialUnitDrawingComp, " +
                            "SpecialUnitDrawingSet, " +
                            "SpecialUnitDrawing, HashCode, HashCodeNoLineItemNumbers, HashCodeLineItemNumbers, " +
                            "CallConfiguratorOnQtyChange, Quantity, " +
                            "GenerateBOM, QuantityCanHaveDecimal, ItemID, LeadTime, PurchasingLeadTime, TotalPrice, " +
                            "MasterName, ConfiguratorID, ConfiguratorVersion, PKVersion, Description, " +
                            "Room, LineNumber, NumberLocked, UnitConfigHashCode, UnitConfigHashCodeCheckDigit, UnitDrawingHashCode, UnitDrawingHashCodeCheckDigit, Token " +
                            ",SourceLineItemMaster, DescriptionXML, NeedsExtraServerProcessing, FromQuoteTemplate " +
                            ", ContractAdjustment, LineItemOptionsExtracted, StopType " +
                            ", ReturnLIM, PKVersionNumber, ExcludeFromPostOrderIntegrations, UnitConfigLastModified, DealerVendorID, DealerVendorQuoteID " +
                            ", LineItemMaster.ConfiguratorClass, LineItemMaster.CustomHashCode, LineItemMaster.CustomIntegrationHashCode, LineItemMaster.BrandID, LineItemMaster.Deleted, IsDealerQuoteLine, SelectedEstimateLine, LineItemMaster.LastPKModification " +
                            ", QuoteVerificationStatus, QuoteVerificationCompletedUserID, QuoteVerificationStatusModifiedUserID, LastEngineeringTime, DMSServicePlaceholder " +
                            ", ClientSKUID, ClientSKUVersion, ReportValues, BOMFailedRegeneration " +
                            ", PartUnitOfMeasureSource " +
                            ", PKCultureID, CanceledTiny " +
                            "from LineItemMaster ";

            // The filter is kept apart from the select text and joined to it when the command is
            // created.
            string strWhere = "where LineItemMasterID = @LineItemMasterID";
            
            object objClientSKUID;
            object objClientSKUVersion;

            using (SqlCommand cmd = new SqlCommand(sql + strWhere, conn))
            {
                cmd.CommandType = CommandType.Text;

                cmd.CommandTimeout = CommandTimeOut;

                // The master id is read from the passed object, so the caller must set
                // LineItemMasterID before calling.
                cmd.Parameters.AddWithValue("@LineItemMasterID", oIM.LineItemMasterID);

                // The reader lives only inside this using block, so it is disposed before the
                // drawing-by-hash query and the line item load that follow.
                using (SqlDataReader dr = cmd.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        blnReadRow = true;
                        // The loaded id is also recorded as the original id, so both match right
                        // after a load.
                        oIM.OriginalLineItemMasterID = oIM.LineItemMasterID;

                        // Both checks read the row before either drawing is decoded, which fixes
                        // skipUnitDrawing for this row.
                        if (dr["UnitDrawingComp"] == DBNull.Value && dr["UnitDrawing"] == DBNull.Value) skipUnitDrawing = true;
                        // The binary UnitDrawingComp wins; the base64 UnitDrawing text is decoded
                        // only when the binary column is null.
                        if (dr["UnitDrawingComp"] != DBNull.Value)
                        {
                            oIM.SerializedDrawingPrimesNative = (byte[])dr["UnitDrawingComp"];
                        }
                        else
                        {
                            if (dr["UnitDrawing"] != System.DBNull.Value)
                            {
                                // FromBase64String throws FormatException if the stored text is
                                // not valid base64.
                                bytes = Convert.FromBase64String((string)dr["UnitDrawing"]);
                                objStream = new System.IO.MemoryStream();
                                // After Write the stream position sits at the end of the bytes;
                                // the stream is passed on as it is.
                                objStream.Write(bytes, 0, bytes.Length);

                                //set the Drawing object to our loaded drawing.
                                oIM.SerializedDrawingPrimes = objStream;
                            }
                        }

                        if (dr["UnitDrawingImage"] != System.DBNull.Value)
                        {
                            // The image bytes are unzipped, then wrapped in a stream for the
                            // Bitmap. The stream is not disposed here, which GDI+ needs for a
                            // Bitmap built from a stream.
                            bytes = TormeVex.Zip.UnZipDataByte((byte[])dr["UnitDrawingImage"]);
                            objStream = new System.IO.MemoryStream();
                            objStream.Write(bytes, 0, bytes.Length);

                            //set the drawing image object to the given image.
                            oIM.SetImage(new Bitmap(objStream));
                        }

                        //Load any Special Drawings that were for this line item
                        if (dr["SpecialUnitDrawingComp"] != System.DBNull.Value)
                        {
                            // The binary and base64 forms of the special drawing are read
                            // independently, so both can end up set from one row.
                            oIM.SpecialUnitDrawingNative = (byte[])dr["SpecialUnitDrawingComp"];

                        }

                        if (dr["SpecialUnitDrawing"] != System.DBNull.Value)
                        {
                            // Same base64 decoding as the legacy unit drawing, with the same
                            // FormatException risk on bad text.
                            bytes = Convert.FromBase64String((string)dr["SpecialUnitDrawing"]);
                            objStream = new System.IO.MemoryStream();
                            objStream.Write(bytes, 0, bytes.Length);

                            //set the Drawing object to our loaded drawing.
                            oIM.SpecialUnitDrawing = objStream;
                        }

                        if (dr["SpecialUnitDrawingSet"] != System.DBNull.Value)
                        {
                            // Convert.ToBoolean maps a bit or any non-zero number to true and zero
                            // to false.
                            oIM.SpecialUnitDrawingSet = Convert.ToBoolean(dr["SpecialUnitDrawingSet"]);
                        }

                        // Reference hashcode values for optimized performance
                        if (dr["HashCode"] != System.DBNull.Value)
                        {
                            // The direct string cast requires a character column; any other type
                            // throws InvalidCastException.
                            oIM.HashCode = (string)dr["HashCode"];
                        }
                        if (dr["HashCodeNoLineItemNumbers"] != System.DBNull.Value)
                        {
                            oIM.HashCodeNoLineNumbers = (string)dr["HashCodeNoLineItemNumbers"];
                        }
                        if (dr["HashCodeLineItemNumbers"] != System.DBNull.Value)
                        {
                            oIM.HashCodeLineItemNumbers = (string)dr["HashCodeLineItemNumbers"];
                        }

                        // Load the verification status.
                        if (dr["QuoteVerificationStatus"] != System.DBNull.Value)
                        {
                            // The stored integer is cast to the status enum without range
                            // checking.
                            oIM.QuoteVerificationStatus = (QuoteVerificationStatuses)Convert.ToInt32(dr["QuoteVerificationStatus"]);
                        }
                        if (dr["QuoteVerificationCompletedUserID"] != System.DBNull.Value)
                        {
                            // The direct Guid casts require uniqueidentifier columns.
                            oIM.QuoteVerificationCompletedUserID = (System.Guid)dr["QuoteVerificationCompletedUserID"];
                        }
                        if (dr["QuoteVerificationStatusModifiedUserID"] != System.DBNull.Value)
                        {
                            oIM.QuoteVerificationStatusModifiedUserID = (System.Guid)dr["QuoteVerificationStatusModifiedUserID"];
                        }

                        if (dr["UnitConfigHashCode"] != System.DBNull.Value)
                        {
                            oIM.UnitConfigurationHashCode = (string)dr["UnitConfigHashCode"];
                            // The loaded hash is also saved as the original hash, so both start
                            // out equal after a load.
                            oIM.OriginalUnitConfigurationHashCode = oIM.UnitConfigurationHashCode;
                        }
                        if (dr["UnitConfigHashCodeCheckDigit"] != System.DBNull.Value)
                        {
                            // The (int) cast unboxes, so it works only when the column is a SQL
                            // int; a smallint or bigint column would throw.
                            oIM.UnitConfigurationHashCheckDigit = (int)dr["UnitConfigHashCodeCheckDigit"];
                        }
                        if (dr["UnitDrawingHashCode"] != System.DBNull.Value)
                        {
                            // UnitDrawingHashCode also feeds the drawing-by-hash fetch after the
                            // reader closes.
                            oIM.UnitDrawingHashCode = (string)dr["UnitDrawingHashCode"];
                        }
                        if (dr["CustomHashCode"] != System.DBNull.Value)
                        {
                            oIM.CustomHashCode = (string)dr["CustomHashCode"];
                        }
                        if (dr["CustomIntegrationHashCode"] != System.DBNull.Value)
                        {
                            oIM.CustomIntegrationHashCode = (string)dr["CustomIntegrationHashCode"];
                        }
                        // This check digit is passed along with the hash when the drawing is
                        // fetched by hash below.
                        if (dr["UnitDrawingHashCodeCheckDigit"] != System.DBNull.Value)
                        {
                            oIM.UnitDrawingHashCheckDigit = (int)dr["UnitDrawingHashCodeCheckDigit"];
                        }

                        //load whether to call the configurator again when the qty is changed
                        if (dr["CallConfiguratorOnQtyChange"] != System.DBNull.Value)
                            oIM.CallConfiguratorOnQtyChange = Convert.ToBoolean((Int32)dr["CallConfiguratorOnQtyChange"]);

                        //load the new quantity
                        if (dr["Quantity"] != System.DBNull.Value)
                            oIM.Quantity = Convert.ToSingle(dr["Quantity"]);

                        //load the new GenerateBOM
                        if (dr["GenerateBOM"] != System.DBNull.Value)
                            oIM.GenerateBOM = Convert.ToBoolean((Int32)dr["GenerateBOM"]);

                        // The direct string cast requires a character column for the token.
                        if (dr["Token"] != System.DBNull.Value)
                            oIM.Token = (string)dr["Token"];

                        if (dr["DescriptionXML"] != System.DBNull.Value)
                        {
                            oIM.DescriptionXML = (string)dr["DescriptionXML"];
                        }

                        // load the skuid for tracking purposes only - no logic
                        objClientSKUID = dr["ClientSKUID"];
                        // The value is read once into an object so the null test and the unboxing
                        // use the same fetched value.
                        if (objClientSKUID != System.DBNull.Value)
                        {
                            oIM.ClientSKUID = (int)objClientSKUID;
                        }

                        // load the sku version for tracking purposes only - no logic
                        objClientSKUVersion = dr["ClientSKUVersion"];
                        if (objClientSKUVersion != System.DBNull.Value)
                        {
                            // Unboxing with (int) requires the column to be a SQL int.
                            oIM.ClientSKUVersion = (int)objClientSKUVersion;
                        }

                        //version 4.5.3.3 - load whether it was maid from a template or not
                        if (dr["FromQuoteTemplate"] != System.DBNull.Value)
                        {
                            // Convert.ToBoolean accepts a bit or numeric column here, unlike the
                            // Int32 unboxing used for the quantity flags.
                            oIM.isFromQuoteTemplate = Convert.ToBoolean(dr["FromQuoteTemplate"]);
                        }

                        //load if the unit can have a decimal value quantity
                        if (dr["QuantityCanHaveDecimal"] != System.DBNull.Value)
                        {
                            oIM.QuantityCanHaveDecimal = Convert.ToBoolean(dr["QuantityCanHaveDecimal"]);
                        }

                        if (dr["ItemID"] != System.DBNull.Value)
                        {
                            // ItemID is unboxed directly and needs an int column.
                            oIM.ItemID = (Int32)dr["ItemID"];
                        }

                        // The raw value, DBNull included, goes to GetLeadTimeFromDatabaseValue
                        // without a null check, so null handling lies in that method.
                        oIM.LeadTime = LeadTimeStatic.GetLeadTimeFromDatabaseValue(dr["LeadTime"]);

                        oIM.PurchasingLeadTime = LeadTimeStatic.GetLeadTimeFromDatabaseValue(dr["PurchasingLeadTime"]);

                        // The price passes through decimal before double; a stored 12.50 becomes
                        // 12.5.
                        if (dr["TotalPrice"] != System.DBNull.Value) oIM.Price = Convert.ToDouble(Convert.ToDecimal(dr["TotalPrice"]));
                        if (dr["MasterName"] != System.DBNull.Value) oIM.LineItemMasterName = (string)dr["MasterName"];
                        if (dr["ConfiguratorID"] != System.DBNull.Value) oIM.ConfiguratorID = (System.Guid)dr["ConfiguratorID"];
                        if (dr["ConfiguratorVersion"] != System.DBNull.Value) oIM.ConfiguratorVersion = (System.Guid)dr["ConfiguratorVersion"];
                        // The PKVersion column lands on ProductKnowledgeVer and must be an int
                        // column for the unboxing.
                        if (dr["PKVersion"] != System.DBNull.Value) oIM.ProductKnowledgeVer = (Int32)dr["PKVersion"];
                        if (dr["Description"] != System.DBNull.Value) oIM.Description = (string)dr["Description"];
                        if (dr["Room"] != System.DBNull.Value) oIM.Room = (string)dr["Room"];
                        if (dr["LineNumber"] != System.DBNull.Value)
                        {
                            // The line number is copied to OrigNumber as well, so both start equal
                            // after a load.
                            oIM.Number = (Int32)dr["LineNumber"];
                            oIM.OrigNumber = oIM.Number;
                        }
                        if (dr["NumberLocked"] != System.DBNull.Value)
                        {
                            // NumberLocked is read with Convert.ToBoolean, so zero means unlocked
                            // and any other value means locked.
                            oIM.NumberLocked = Convert.ToBoolean(dr["NumberLocked"]);
                        }
                        if (dr["SourceLineItemMaster"] != System.DBNull.Value)
                        {
                            oIM.SourceLineItemMaster = (System.Guid)dr["SourceLineItemMaster"];
                        }
                        if (dr["NeedsExtraServerProcessing"] != System.DBNull.Value)
                        {
                            oIM.NeedsExtraServerProcessing = Convert.ToBoolean(dr["NeedsExtraServerProcessing"]);
                        }
                        if (dr["SelectedEstimateLine"] != System.DBNull.Value)
                        {
                            oIM.SelectedEstimateLine = Convert.ToBoolean(dr["SelectedEstimateLine"]);
                        }
                        if (dr["IsDealerQuoteLine"] != System.DBNull.Value)
                        {
                            oIM.IsDealerQuoteLine = Convert.ToBoolean(dr["IsDealerQuoteLine"]);
                        }
                        //version 5.5
                        if (dr["ReportValues"] != System.DBNull.Value)
                        {
                            // ReportValues holds zipped bytes that are unzipped first and then
                            // loaded through LoadBinarySerialization into the existing
                            // ReportValues object.
                            oIM.ReportValues.LoadBinarySerialization(TormeVex.Zip.UnZipDataByte((byte[])dr["ReportValues"]));
                        }
                        if (dr["ContractAdjustment"] != System.DBNull.Value)
                        {
                            oIM.ContractAdjustment = Convert.ToBoolean(dr["ContractAdjustment"]);
                        }
                        if (dr["LineItemOptionsExtracted"] != System.DBNull.Value)
                        {
                            // The enum columns from here on are converted with Convert.ToInt32,
                            // which also accepts smaller integer types, before the unchecked enum
                            // cast.
                            oIM.LineItemOptionsExtracted = (LineItemOptionsExtractedStatus)Convert.ToInt32(dr["LineItemOptionsExtracted"]);
                        }
                        if (dr["StopType"] != System.DBNull.Value)
                        {
                            // StopType set here is applied to every line item by SetStopTypeForAll
                            // once the line items are loaded.
                            oIM.StopType = (StopTypeEnum)Convert.ToInt32(dr["StopType"]);
                        }
                        if (dr["ReturnLIM"] != System.DBNull.Value)
                        {
                            oIM.ReturnLIM = (ReturnLIMTypes)Convert.ToInt32(dr["ReturnLIM"]);
                        }
                        if (dr["PKVersionNumber"] != System.DBNull.Value)
                        {
                            oIM.PKVersionNumber = Convert.ToInt32(dr["PKVersionNumber"]);
                        }
                        if (dr["ExcludeFromPostOrderIntegrations"] != System.DBNull.Value)
                        {
                            oIM.ExcludeFromPostOrderIntegrations = Convert.ToBoolean(dr["ExcludeFromPostOrderIntegrations"]);
                        }
                        if (dr["ConfiguratorClass"] != System.DBNull.Value)
                        {
                            oIM.ConfiguratorClass = (ConfiguratorClasses)Convert.ToInt32(dr["ConfiguratorClass"]);
                        }
                        if (dr["UnitConfigLastModified"] != System.DBNull.Value)
                        {
                            oIM.UnitConfigLastModified = Convert.ToDateTime(dr["UnitConfigLastModified"]);
                        }
                        if (dr["DealerVendorID"] != System.DBNull.Value)
                        {
                            // Dealer vendor id and quote id are written onto the existing
                            // DealerVendor object, not onto a new one.
                            oIM.DealerVendor.VendorID = (Int32)dr["DealerVendorID"];
                        }
                        if (dr["DealerVendorQuoteID"] != System.DBNull.Value)
                        {
                            oIM.DealerVendor.QuoteID = (Guid)dr["DealerVendorQuoteID"];
                        }
                        if (dr["BrandID"] != System.DBNull.Value)
                        {
                            oIM.BrandID = Convert.ToInt32(dr["BrandID"]);
                        }
                        if (dr["Deleted"] != System.DBNull.Value)
                        {
                            oIM.Deleted = Convert.ToBoolean(dr["Deleted"]);
                        }
                        // A null LastPKModification becomes DateTime.MinValue, so the property
                        // always ends with a value after a row is read.
                        if (dr["LastPKModification"] == DBNull.Value)
                        {
                            oIM.LastPKModification = DateTime.MinValue;
                        }
                        else
                        {
                            oIM.LastPKModification = Convert.ToDateTime(dr["LastPKModification"]);
                        }
                        if (dr["LastEngineeringTime"] == DBNull.Value)
                        {
                            // Same MinValue default as LastPKModification when the engineering
                            // time is null.
                            oIM.LastEngineeringTime = DateTime.MinValue;
                        }
                        else
                        {
                            oIM.LastEngineeringTime = Convert.ToDateTime(dr["LastEngineeringTime"]);
                        }
                        if (dr["DMSServicePlaceholder"] == DBNull.Value)
                        {
                            // A null placeholder flag reads as false. A non-null value is unboxed
                            // with (bool), which requires a bit column.
                            oIM.DMSServicePlaceholder = false;
                        }
                        else
                        {
                            oIM.DMSServicePlaceholder = (bool)dr["DMSServicePlaceholder"];
                        }
                        //Build test 341 - load the part UoM source
                        if (dr["PartUnitOfMeasureSource"] != System.DBNull.Value)
                        {
                            // Convert.ToByte throws OverflowException for stored values outside 0
                            // to 255 before the enum cast.
                            oIM.PartUnitOfMeasureSource = (PartUnitOfMeasureSource)Convert.ToByte(dr["PartUnitOfMeasureSource"]);
                        }

                        //v5101150 - PK Culture ID
                        if (dr["PKCultureID"] != DBNull.Value)
                        {
                            oIM.PKCultureID = Convert.ToInt32(dr["PKCultureID"]);
                        }

                        //v5101203 - Load the cancelled status
                        if (dr["CanceledTiny"] != DBNull.Value)
                        {
                            // CanceledTiny is stored as an int in CanceledValue; the code does not
                            // map it to a bool.
                            oIM.CanceledValue = Convert.ToInt32(dr["CanceledTiny"]);
                        }
                    }
                }
            }

            // The drawing is fetched by hash only when the options allow drawings, both drawing
            // columns were null and the hash is non-empty. The single & still evaluates both
            // sides, which gives the same result here.
            if (!loadingOptions.SkipLoadingUnitDrawings &
                skipUnitDrawing && oIM.UnitDrawingHashCode != null && oIM.UnitDrawingHashCode.Length > 0)
            {
                // This query runs after the reader has been disposed, which frees the shared
                // connection for it.
                oIM.SerializedDrawingPrimesNative = RemoteDataAccessSQLStatic.LoadUnitDrawingHash(oIM.UnitDrawingHashCode, oIM.UnitDrawingHashCheckDigit, conn, CommandTimeOut);
            }
            if (blnReadRow)
            {
                // Line items load only for a found master, using the version one schema marker so
                // the child loader reads the matching layout.
                LoadAllLineItemsForMaster(oIM.LineItemMasterID, oIM, QuoteRowSchemaVersions.VersionOne, loadingOptions, conn);

                // The stop type is pushed down after the line items exist, so each loaded item
                // gets the master's StopType.
                oIM.SetStopTypeForAll(oIM.StopType);
            }
        }

        /// <summary>
        /// This function is executed for clsLineItemMaster objects created by schema version 2.
        /// After the reading is complete it calls SetStopTypeForAll to assure all objects got set.
        /// </summary>
        /// <param name="lim">The line item master to load</param>
        /// <param name="loadingOptions">Loading options for unit drawings</param>
        /// <param name="conn">The sql connection</param>
        private void LoadLineItemMasterSchemaVersionTwo(ref clsLineItemMaster lim, LineLoadingOptions loadingOptions, SqlConnection conn)
        {
            // Plays the same gating role as blnReadRow in the version one loader.
            bool canLoadLIM = false;
            bool skipUnitDrawing = false;

            // Version two uses the LoadLineItemMasterV2 stored procedure instead of inline SQL
            // text.
            using (var command = new SqlCommand("LoadLineItemMasterV2", conn))
            {
                command.CommandType = System.Data.CommandType.StoredProcedure;
                command.CommandTimeout = CommandTimeOut;
                command.Parameters.AddWithValue("@LineItemMasterID", lim.LineItemMasterID);

                using (SqlDataReader dr = command.ExecuteReader())
                {
                    if (dr.Read())
                    {
                        canLoadLIM = true;
                        // FillLineItemMasterObject copies the row onto lim and can set
                        // skipUnitDrawing through the ref argument, which drives the hash fetch
                        // below.
                        FillLineItemMasterObject(lim, dr, ref skipUnitDrawing);
                    }
                }
            }

            // Same three conditions as the version one loader decide whether the drawing is
            // fetched by its hash.
            if (!loadingOptions.SkipLoadingUnitDrawings &
                skipUnitDrawing && lim.UnitDrawingHashCode != null && lim.UnitDrawingHashCode.Length > 0)
            {
                lim.SerializedDrawingPrimesNative = RemoteDataAccessSQLStatic.LoadUnitDrawingHash(lim.UnitDrawingHashCode, lim.UnitDrawingHashCheckDigit, conn, CommandTimeOut);
            }

            if (canLoadLIM)
            {
                // Line items load with the version two marker and only when the procedure returned
                // a row; otherwise lim keeps only what the caller set.
                LoadAllLineItemsForMaster(lim.LineItemMasterID, lim, QuoteRowSchemaVersions.VersionTwo, loadingOptions, conn);

                // As in version one, the master's stop type is applied to all items only after
                // they have been loaded.
                lim.SetStopTypeForAll(lim.StopType);
            }
        }

        #endregion
    }
}
