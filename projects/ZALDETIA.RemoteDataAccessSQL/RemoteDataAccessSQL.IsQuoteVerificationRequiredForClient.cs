/*
 * Reads and writes quote data in SQL Server. It answers per-client and per-line flags through
 * stored procedures, and it builds a full clsQuotation by loading a header for the quote's schema
 * version and then a fixed series of child collections. It also reads QuoteHistory rows and
 * inserts new ones. Queries run inside m_oRetry.ExecuteWithRetry, which supplies the connection
 * and, for writes, a transaction; private helpers take that connection as a parameter, so one
 * quote load or one history save stays on a single connection. History reads walk the active and
 * archive sources listed by m_oArchiveConfiguration, resolve each one to a connection string
 * through GetSqlConnection, and unzip detail XML kept in QuoteHistoryDetail.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;

using FENMERO.ParadigmSqlRetry.SqlServer;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.StockUnitDataAccess;
using ZALDETIA.UnitConfigurationDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Returns false when the stored procedure yields no row or a NULL
        /// RequireQuoteVerification. Otherwise the value is read as an integer, so any nonzero
        /// result becomes true. Only the first row is examined.
        /// </summary>
        public override bool IsQuoteVerificationRequiredForClient(Guid ClientID)
        {
            // The lock on m_oLockObject serializes this call with every other method in the class
            // that locks the same object, and it is held for the full ExecuteWithRetry call.
            lock (m_oLockObject)
            {
                return m_oRetry.ExecuteWithRetry(conn =>
                {
                    bool RequireQuoteVerification = false;

                    using (SqlCommand cmd = new SqlCommand("IsQuoteVerificationRequiredForClient", conn))
                    {
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.Parameters.Add("@ClientID", SqlDbType.UniqueIdentifier);
                        cmd.Parameters[0].Value = ClientID;
                        cmd.CommandTimeout = CommandTimeOut;

                        using (SqlDataReader oRDR = cmd.ExecuteReader())
                        {
                            // Read() is checked first so an empty result set leaves the default
                            // false; the DBNull test keeps Convert.ToInt32 from throwing on a NULL
                            // column.
                            if (oRDR.Read() && oRDR["RequireQuoteVerification"] != DBNull.Value)
                            {
                                // Going through Convert.ToInt32 accepts either a bit or a numeric
                                // column, e.g. a bit true becomes 1 and then true, and a stored 2
                                // also becomes true.
                                RequireQuoteVerification = Convert.ToBoolean(Convert.ToInt32(oRDR["RequireQuoteVerification"]));
                            }
                        }
                    }

                    return RequireQuoteVerification;
                });
            }//lock oLockObject
        }

        public override bool LinesNeedEngineering(Guid QuoteID, Guid LineItemMasterID)
        {
            lock (m_oLockObject)
            {
                return m_oRetry.ExecuteWithRetry(conn =>
                {
                    bool LinesNeedEngineering = false;

                    using (SqlCommand cmd = new SqlCommand("LinesNeedEngineering", conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add("@QuoteID", SqlDbType.UniqueIdentifier);
                        cmd.Parameters[0].Value = QuoteID;
                        cmd.Parameters.Add("@LineItemMasterID", SqlDbType.UniqueIdentifier);
                        cmd.Parameters[1].Value = LineItemMasterID;
                        cmd.CommandTimeout = CommandTimeOut;

                        using (SqlDataReader oRDR = cmd.ExecuteReader())
                        {
                            if (oRDR.Read() && oRDR["LinesNeedEngineering"] != DBNull.Value)
                            {
                                LinesNeedEngineering = Convert.ToBoolean(Convert.ToInt32(oRDR["LinesNeedEngineering"]));
                            }
                        }
                    }

                    return LinesNeedEngineering;
                });
            }//lock oLockObject
        }

        /// <summary>
        /// Uses an inline query with no explicit CommandTimeout, so the command keeps the default
        /// timeout. Unlike the two methods above, it takes no lock. A missing client row or a NULL
        /// MarkupType yields the enum value 0.
        /// </summary>
        public override MarkupTypes GetClientMarkupType(Guid ClientID)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                MarkupTypes ClientMarkupType = 0;

                using (SqlCommand oSQLCMD = new SqlCommand("SELECT MarkupType FROM Clients WHERE ClientID = @ClientID", conn))
                {
                    oSQLCMD.Parameters.AddWithValue("@ClientID", ClientID);

                    using (SqlDataReader oRDR = oSQLCMD.ExecuteReader())
                    {
                        if (oRDR.Read() && !oRDR.IsDBNull(0))
                        {
                            // GetInt32 requires an int column. The number is cast straight to
                            // MarkupTypes without checking that it is a defined member, so an
                            // unknown value passes through as it is.
                            ClientMarkupType = (MarkupTypes)oRDR.GetInt32(0);
                        }
                    }
                }

                return ClientMarkupType;
            });
        } 
        
        /// <summary>
        /// Looks up the stored schema version first, then runs the full load with HashList handed
        /// on to LoadQuoteAttachments; the other public LoadQuote overloads pass null there
        /// instead.
        /// </summary>
        public clsQuotation LoadQuoteAndSetAttachmentHashCodeList(Guid quoteId, AttachmentHashCodeList HashList)
        {
            return this.LoadQuote(quoteId, GetQuoteSchemaVersion(quoteId), HashList);
        }

        /// <summary>
        /// The caller supplies the schema version, so no version lookup happens; attachments load
        /// with a null hash code list.
        /// </summary>
        public override clsQuotation LoadQuote(Guid quoteId, QuoteRowSchemaVersions Version)
        {
            return this.LoadQuote(quoteId, Version, null);
        }

        /// <summary>
        /// A new clsQuotation is built inside the retry lambda, so each invocation of the lambda
        /// starts from an empty object. The version-specific loader fills the header, and the child
        /// loaders run only when it reports success. They all share one connection, and each one
        /// writes into quote. A failed header load returns null rather than a partly filled quote.
        /// </summary>
        private clsQuotation LoadQuote(Guid quoteId, QuoteRowSchemaVersions Version, AttachmentHashCodeList attachmentHashCodeList)
        {
            return m_oRetry.ExecuteWithRetry(oPPlusConn =>
            {
                bool success;

                clsQuotation quote = new clsQuotation();

                // The version loader receives only quote and the connection, and every child query
                // below keys on quote.QuotationID, so the ID must be on the object before anything
                // else runs.
                quote.QuotationID = quoteId;

                switch (Version)
                {
                    case QuoteRowSchemaVersions.Version1:
                        success = LoadQuoteSchemaVersionOne(quote, oPPlusConn);
                        break;

                    case QuoteRowSchemaVersions.Version2:
                        success = LoadQuoteSchemaVersionTwo(quote, oPPlusConn);
                        break;

                    default:
                        // A schema version other than Version1 or Version2 throws before any child
                        // loader runs; supporting a new version needs a case here as well as its
                        // loader.
                        throw new Exception("Unhandled quote schema version: " + Version.ToString());
                }

                if (success)
                {
                    // Load payment info (if present)
                    quote.PaymentInformation = LoadQuotePaymentDepositInformation(quote.QuotationID, "Payment", oPPlusConn);

                    // Load deposit info (if present)
                    quote.DepositInformation = LoadQuotePaymentDepositInformation(quote.QuotationID, "Deposit", oPPlusConn);

                    // Load quote product groups with their dates
                    LoadQuoteProductGroupDates(quote, oPPlusConn);

                    // Load quote special order attachment (if present)
                    LoadQuoteSpecialOrderAttachment(quote, oPPlusConn);

                    // Load dealer vendor quotes (if present)
                    LoadDealerVendorQuotes(quote, oPPlusConn);

                    // Load attachments
                    LoadQuoteAttachments(quote, oPPlusConn, attachmentHashCodeList);

                    // Load web photos
                    LoadQuoteWebView(quote, oPPlusConn);

                    // Load project data
                    LoadProjectData(quote, oPPlusConn, false);

                    //Load  Quote Workflow Info
                    quote.QuoteWFInfo = GetQuoteWFInfo(quote.QuotationID, oPPlusConn);

                    //Load Quote Payments
                    quote.QuotePayments = LoadQuotePayments(quote.QuotationID, oPPlusConn);
                    
                    // Load Insurance Charges
                    quote.InsuranceCharges = GetInsuranceChargesForQuote(quote.QuotationID, oPPlusConn);

                    // Discounts are loaded after the child collections above, and then the
                    // touch-quote collections, custom verification fields and test codes follow on
                    // the same connection.
                    quote.QuoteDiscounts = LoadQuoteDiscounts(quote.QuotationID, oPPlusConn);
                    // When TouchQuote is null the touch-specific collections are skipped. Line
                    // groups load only for Product and Project touch quotes, while product
                    // categories load for every quote whose TouchQuote is set.
                    if (quote.TouchQuote != null)
                    {
                        if (quote.TouchQuote.QuoteType == TabletQuoteType.Product ||
                            quote.TouchQuote.QuoteType == TabletQuoteType.Project)
                        {
                            quote.TouchQuote.LineGroups = LoadTouchQuoteLineGroups(quote.QuotationID, oPPlusConn);
                        }
                        quote.TouchQuote.ProductCategories = LoadTouchQuoteProductCategories(quote.QuotationID, oPPlusConn);
                    }
                    LoadCustomVerificationFields(quote, oPPlusConn);
                    quote.SetTestCodes(GetTestCodesForQuote(quote.QuotationID, oPPlusConn));

                }

                // null signals that the header could not be loaded;
                // SaveResourceSchedulingQuoteNotesHistory tests for it before writing anything.
                return success ? quote : null;
            });
        }
                         
        /// <summary>
        /// Runs on the caller's connection and adds one InsuranceCharge per row, in the procedure's
        /// row order; each item fills itself from the reader through LoadData. No rows gives an
        /// empty list, never null.
        /// </summary>
        private InsuranceChargeList GetInsuranceChargesForQuote(Guid QuoteID, SqlConnection oConnection)
        {
            InsuranceChargeList Items = new InsuranceChargeList();
            
            using (SqlCommand oCmd = new SqlCommand("GetInsuranceChargesForQuote", oConnection))
            {
                oCmd.CommandType = CommandType.StoredProcedure;
                oCmd.CommandTimeout = CommandTimeOut;
                oCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                using (SqlDataReader oRDR = oCmd.ExecuteReader())
                {
                    while (oRDR.Read())
                    {
                        InsuranceCharge oItem = new InsuranceCharge();
                        oItem.LoadData(oRDR);
                        Items.Add(oItem);
                    }
                }
            }

            return Items;
        }
        
        /// <summary>
        /// Maps a history source to its connection string. QuoteHistoryActive uses
        /// ArchiveConnectionString, and the three archive years ask the archive configuration for
        /// their database. Logging, LICQuoteHistory and DeletedQuote all share the main
        /// SQLServerConnectionString. A source not listed leaves the result as string.Empty. In
        /// LoadQuoteHistory, that shared main string is what lets those three sources reuse the
        /// retry connection.
        /// </summary>
        private string GetSqlConnection(ArchiveLogViewSource source)
        {
            string strConn = string.Empty;
            switch (source)
            {
                case ArchiveLogViewSource.QuoteHistoryActive:
                    strConn = m_oArchiveConfiguration.ArchiveConnectionString;
                    break;
                case ArchiveLogViewSource.QuoteHistoryArchiveYear1:
                    strConn = m_oArchiveConfiguration.ArchiveDatabaseConnectionString(ArchiveDatabaseType.Year1);
                    break;
                case ArchiveLogViewSource.QuoteHistoryArchiveYear2:
                    strConn = m_oArchiveConfiguration.ArchiveDatabaseConnectionString(ArchiveDatabaseType.Year2);
                    break;
                case ArchiveLogViewSource.QuoteHistoryArchiveYear3:
                    strConn = m_oArchiveConfiguration.ArchiveDatabaseConnectionString(ArchiveDatabaseType.Year3);
                    break;
                case ArchiveLogViewSource.Logging:
                    strConn = this.AppConfig.SQLServerConnectionString;
                    break;
                case ArchiveLogViewSource.LICQuoteHistory:
                    strConn = this.AppConfig.SQLServerConnectionString;
                    break;
                case ArchiveLogViewSource.DeletedQuote:
                    strConn = this.AppConfig.SQLServerConnectionString;
                    break;
            }
            return strConn;
        }

        /// <summary>
        /// Creates commands that may have to join a transaction: it applies CommandTimeOut, sets
        /// the text only when one is given, and enlists trans only when it is non-null. The caller
        /// owns the returned command and must dispose it, as SaveQuoteHistory does with using.
        /// </summary>
        private SqlCommand CreateCommand(SqlConnection conn, string command, System.Data.CommandType cmdType, SqlTransaction trans = null)
        {
            SqlCommand cmd = new SqlCommand();

            // Add timeout 
            cmd.CommandTimeout = CommandTimeOut;
            // A null or empty command leaves CommandText unset, so the caller must assign it
            // before executing.
            if (!string.IsNullOrEmpty(command))
            {
                cmd.CommandText = command;
            }

            cmd.CommandType = cmdType;
            cmd.Connection = conn;
            if (trans != null)
            {
                cmd.Transaction = trans;
            }
            return cmd;
        }

        /// <summary>
        /// Opens the connection if it is closed, because ExecuteNonQuery throws on a closed
        /// connection. It then sets READ COMMITTED, which in SQL Server lasts for that session
        /// until changed. It does not close a connection it opened.
        /// </summary>
        private void ResetIsolationLevel(SqlConnection conn)
        {
            if (conn.State == ConnectionState.Closed)
            {
                conn.Open();
            }
            using (SqlCommand oCmd = new SqlCommand("SET TRANSACTION ISOLATION LEVEL READ COMMITTED", conn))
            {
                oCmd.ExecuteNonQuery();
            }
        }
        
        /// <summary>
        /// Two steps: GetQuoteSchemaVersion picks the loader, then the version-specific overload
        /// performs the load with no attachment hash list.
        /// </summary>
        public override clsQuotation LoadQuote(Guid quoteId)
        {
            QuoteRowSchemaVersions version = GetQuoteSchemaVersion(quoteId);
            return this.LoadQuote(quoteId, version);
        }

        /// <summary>
        /// Delegates to LoadQuote(quoteId), so the same version lookup and child loads run here as
        /// for a full load.
        /// </summary>
        public override clsQuotation LoadQuoteWithoutLineInformation(Guid quoteId)
        {
            return this.LoadQuote(quoteId);
        }

        public override int GetQuoteDirtyBit(Guid QuoteID)
        {
            return 0;
        }

        #region Quote Web View Photos

        /// <summary>
        /// Appends one photo to quote.ViewPhotos per row and does not clear the list first. WITH
        /// (NOLOCK) reads without taking shared locks, so rows from uncommitted writes can appear.
        /// </summary>
        private void LoadQuoteWebView(clsQuotation quote, SqlConnection pplusConn)
        {
            using (SqlCommand oSQLCMD = new SqlCommand("SELECT PhotoID, Name, Width, Height, Container, Path, PhotoType, StorageAccount, CreationDate, ThumbnailContainer, ThumbnailPath, ThumbnailStorageAccount from WebViewPhotos WITH (NOLOCK) where QuoteID = @QuoteID", pplusConn))
            {
                oSQLCMD.CommandType = CommandType.Text;
                oSQLCMD.Parameters.AddWithValue("@QuoteID", quote.QuotationID);

                using (SqlDataReader oRDR = oSQLCMD.ExecuteReader())
                {
                    while (oRDR.Read())
                    {
                        FENMEROWebViewPhoto webPhoto = new FENMEROWebViewPhoto();
                        // Columns are read by ordinal, so the order here must match the SELECT
                        // list. Ordinals 0 through 8 use typed getters that throw on NULL, so
                        // those columns must be non-null. Only the three thumbnail columns may be
                        // NULL, and they become null strings.
                        webPhoto.PhotoID = oRDR.GetInt32(0);
                        webPhoto.Name = oRDR.GetString(1);
                        webPhoto.Width = oRDR.GetInt32(2);
                        webPhoto.Height = oRDR.GetInt32(3);
                        webPhoto.Container = oRDR.GetString(4);
                        webPhoto.Path = oRDR.GetString(5);
                        webPhoto.PhotoType = (WcpViewPhotoType)oRDR.GetInt32(6);
                        webPhoto.StorageAccount = oRDR.GetString(7);

                        webPhoto.CreatedDate = oRDR.GetDateTime(8);
                        webPhoto.ThumbnailContainer = oRDR.IsDBNull(9) ? null : oRDR.GetString(9);
                        webPhoto.ThumbnailPath = oRDR.IsDBNull(10) ? null: oRDR.GetString(10);
                        webPhoto.ThumbnailStorageAccount = oRDR.IsDBNull(11) ? null : oRDR.GetString(11);

                        quote.ViewPhotos.Add(webPhoto);
                    }
                }//using oRDR
            }//using oSQLCMD
        }
        #endregion

        /// <summary>
        /// Builds one SetupCharge per row. Any column read with a plain cast or Convert and no
        /// DBNull test must be non-null, because a NULL there throws; a guarded column left NULL
        /// keeps the property as the new SetupCharge had it. Custom and FreightTaxable are unboxed
        /// with (int), so those columns must come back as int. LaborTaxable and OverrideDealerPrice
        /// go through Convert.ToBoolean and accept either a bit or a number.
        /// </summary>
        private SetupChargeList LoadSetupCharges(Guid QuoteID, SqlConnection pplusConn)
        {
            //QuoteSetupCharges
            SetupChargeList items = new SetupChargeList();
            using (SqlCommand oSQLCMD = new SqlCommand("LoadSetupCharges", pplusConn))
            {
                oSQLCMD.CommandTimeout = CommandTimeOut;
                oSQLCMD.CommandType = CommandType.StoredProcedure;
                oSQLCMD.Parameters.AddWithValue("@QuoteID", QuoteID);

                using (SqlDataReader oRDR = oSQLCMD.ExecuteReader())
                {
                    while (oRDR.Read())
                    {
                        SetupCharge item = new SetupCharge();
                        item.DealerPrice = Convert.ToSingle(oRDR["DealerPrice"]);
                        if (oRDR["Description"] != DBNull.Value)
                            item.Description = (string)oRDR["Description"];
                        item.ListPrice = Convert.ToSingle(oRDR["ListPrice"]);
                        item.Name = (string)oRDR["Name"];
                        item.SetupChargeID = (Guid)oRDR["SetupChargeID"];
                        item.Custom = Convert.ToBoolean((int)oRDR["Custom"]);
                        item.CustomerPrice = Convert.ToSingle(oRDR["CustomerPrice"]);
                        item.FreightCharge = Convert.ToSingle(oRDR["FreightCharge"]);
                        item.FreightPct = Convert.ToSingle(oRDR["FreightPct"]);
                        item.FreightTaxable = Convert.ToBoolean((int)oRDR["FreightTaxable"]);
                        item.LaborBucketAmt = Convert.ToSingle(oRDR["LaborBucketAmt"]);
                        item.LaborBucketPct = Convert.ToSingle(oRDR["LaborBucketPct"]);
                        item.LaborTaxable = Convert.ToBoolean(oRDR["LaborTaxable"]);
                        item.MarkupAmt = Convert.ToSingle(oRDR["MarkupAmt"]);
                        item.MarkupPct = Convert.ToSingle(oRDR["MarkupPct"]);
                        if (oRDR["DealerMarkupAmt"] != DBNull.Value)
                        {
                            item.DealerMarkupAmt = Convert.ToSingle(oRDR["DealerMarkupAmt"]);
                        }
                        if (oRDR["DealerMarkupPct"] != DBNull.Value)
                        {
                            item.DealerMarkupPct = Convert.ToSingle(oRDR["DealerMarkupPct"]);
                        }
                        item.OriginalDealerPrice = Convert.ToSingle(oRDR["OriginalDealerPrice"]);
                        item.OverrideDealerPrice = Convert.ToBoolean(oRDR["OverrideDealerPrice"]);
                        item.Tax1 = Convert.ToDouble(oRDR["Tax1"]);
                        item.Tax2 = Convert.ToDouble(oRDR["Tax2"]);
                        item.Tax3 = Convert.ToDouble(oRDR["Tax3"]);
                        item.Tax4 = Convert.ToDouble(oRDR["Tax4"]);
                        item.TwoStepMarkupAmt = Convert.ToSingle(oRDR["TwoStepMarkupAmt"]);
                        item.TwoStepMarkupPct = Convert.ToSingle(oRDR["TwoStepMarkupPct"]);
                        item.TwoStepPrice = Convert.ToSingle(oRDR["TwoStepPrice"]);
                        item.DealerFreight = Convert.ToSingle(oRDR["DealerFreight"]);
                        item.DealerHandling = Convert.ToSingle(oRDR["DealerHandling"]);
                        item.DealerMisc = Convert.ToSingle(oRDR["DealerMisc"]);

                        if (oRDR["CustomSetupChargeID"] != DBNull.Value)
                            item.CustomSetupChargeID = Convert.ToInt32(oRDR["CustomSetupChargeID"]);
                        // Enum.ToObject converts the stored integer without checking that it is a
                        // defined member, e.g. a stored 99 yields a CustomSetupChargeType whose
                        // value is 99.
                        if (oRDR["CustomSetupChargeType"] != DBNull.Value)
                            item.CustomSetupChargeType = (CustomSetupChargeType)Enum.ToObject(typeof(CustomSetupChargeType), Convert.ToInt32(oRDR["CustomSetupChargeType"]));
                        if (oRDR["CustomSetupChargeEdited"] != DBNull.Value)
                            item.CustomSetupChargeEdited = Convert.ToBoolean(oRDR["CustomSetupChargeEdited"]);

                        if (oRDR["DealerFreightTaxable"] != DBNull.Value)
                            item.DealerFreightTaxable = (TaxCalculationTypes)Convert.ToInt32(oRDR["DealerFreightTaxable"]);

                        if (oRDR["DealerHandlingTaxable"] != DBNull.Value)
                            item.DealerHandlingTaxable = (TaxCalculationTypes)Convert.ToInt32(oRDR["DealerHandlingTaxable"]);

                        if (oRDR["DealerMiscTaxable"] != DBNull.Value)
                            item.DealerMiscTaxable = (TaxCalculationTypes)Convert.ToInt32(oRDR["DealerMiscTaxable"]);

                        if (oRDR["DealerTaxable"] != DBNull.Value)
                            item.DealerTaxable = (TaxCalculationTypes)Convert.ToInt32(oRDR["DealerTaxable"]);

                        if (oRDR["SurtaxAmount"] != DBNull.Value)
                            item.TotalSurtaxAmt = Convert.ToDecimal(oRDR["SurtaxAmount"]);

                        if (oRDR["BrandID"] != DBNull.Value)
                            item.BrandID = Convert.ToInt32(oRDR["BrandID"]);

                        if (oRDR["ProductCode"] != DBNull.Value)
                            item.ProductCode = (string)oRDR["ProductCode"];

                        if (oRDR["DealerVendorID"] != DBNull.Value)
                            item.DealerVendorID = (Guid)oRDR["DealerVendorID"];

                        //load setup charge line items
                        item.LineItems = GetSetupChargeLineItems(item.SetupChargeID);
                        // LineItems was fetched just above by GetSetupChargeLineItems. That call
                        // makes its own ExecuteWithRetry call instead of using pplusConn, so there
                        // is one extra query per row while this reader is still open.
                        items.Add(item);
                    }

                    oRDR.Close();
                }
            }
            return items;
        }

        /// <summary>
        /// Returns one SetupChargeLineItem per link row, carrying only LineItemID. An unknown
        /// SetupChargeID gives an empty list. GetGuid requires the column to be a non-null
        /// uniqueidentifier.
        /// </summary>
        private SetupChargeLineItemList GetSetupChargeLineItems(Guid SetupChargeID)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                SetupChargeLineItemList items = new SetupChargeLineItemList();
                using (SqlCommand oSQLCMD = new SqlCommand("Select LineItemID from QuoteSetupChargesToLineItems where SetupChargeID = @SetupChargeID", conn))
                {
                    SqlParameter param = new SqlParameter("@SetupChargeID", SqlDbType.UniqueIdentifier);
                    param.Value = SetupChargeID;
                    oSQLCMD.Parameters.Add(param);
                    oSQLCMD.CommandTimeout = CommandTimeOut;
                    oSQLCMD.CommandType = CommandType.Text;

                    using (SqlDataReader oRDR = oSQLCMD.ExecuteReader())
                    {
                        while (oRDR.Read())
                        {
                            SetupChargeLineItem item = new SetupChargeLineItem();
                            item.LineItemID = oRDR.GetGuid(0);
                            items.Add(item);
                        }
                    }
                }

                return items;
            });
        }

        /// <summary>
        /// Guid.Empty returns an empty list without touching the database. Otherwise one command is
        /// built once and pointed at the connection for each source from GetArchiveViewList, in
        /// that list's order. Rows are ordered by Sequence within each source, but the combined
        /// list runs source after source, so it is not sorted by Sequence overall.
        /// </summary>
        public override HistoryEntryList LoadQuoteHistory(Guid QuoteID)
        {
            if (QuoteID == Guid.Empty)
            {
                return new HistoryEntryList();
            }

            return m_oRetry.ExecuteWithRetry(oConn =>
            {
                HistoryEntryList heList = new HistoryEntryList();

                // SELECT * is read by column name below, so each named column must exist in every
                // source database this command is run against.
                using (SqlCommand spreviousCMD = new SqlCommand("SELECT * FROM QuoteHistory WHERE QuoteID = @QuoteID Order BY Sequence", oConn))
                {
                    SqlParameter QuoteParam;

                    spreviousCMD.CommandTimeout = CommandTimeOut;

                    spreviousCMD.CommandType = CommandType.Text;

                    QuoteParam = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                    QuoteParam.Value = QuoteID;
                    spreviousCMD.Parameters.Add(QuoteParam);

                    #region FULL DATASET

                    //return records from ALL History
                    List<ArchiveLogViewSource> archiveViewList = new List<ArchiveLogViewSource>(m_oArchiveConfiguration.GetArchiveViewList());
                    // OpenConnection is created from the main connection string and the archive
                    // configuration. Its SQLServerConnection is reused below for any source whose
                    // string equals its SQLServerConnectionString, and the using disposes it after
                    // all sources have been read.
                    using (OpenConnection oOpenConn = new OpenConnection(this.AppConfig.SQLServerConnectionString, this.m_oArchiveConfiguration))
                    {
                        foreach (var ds in archiveViewList)
                        {
                            // Get SQL connection string
                            string strConn = this.GetSqlConnection(ds);

                            // Generate SQL connection
                            SqlConnection conn = null;
                            bool needs_to_close = false;
                            // The connection is chosen in this order. A source on the main
                            // connection string runs on the retry connection oConn; one matching
                            // the OpenConnection's string reuses that connection. Anything else
                            // gets a new SqlConnection, flagged by needs_to_close so that the
                            // finally block disposes it. For example, Logging resolves to
                            // SQLServerConnectionString in GetSqlConnection and so takes the first
                            // branch.
                            if (this.AppConfig.SQLServerConnectionString == strConn)
                            {
                                conn = oConn;
                            }
                            else if (oOpenConn.SQLServerConnectionString == strConn)
                            {
                                conn = oOpenConn.SQLServerConnection;
                            }
                            else
                            {
                                needs_to_close = true;
                                conn = new SqlConnection(strConn);
                            }
                            try
                            {

                            spreviousCMD.Connection = conn;
                            // Opens only when needed, since opening an already open SqlConnection
                            // throws.
                            if (spreviousCMD.Connection.State != ConnectionState.Open)
                            {
                                spreviousCMD.Connection.Open();
                            }

                            HistoryEntry he;
                            // process the current dataset
                            using (SqlDataReader oRDR = spreviousCMD.ExecuteReader())
                            {
                                while (oRDR.Read())
                                {
                                    he = new HistoryEntry();
                                    he.ID = (Guid)oRDR["ID"];
                                    he.QuoteID = (Guid)oRDR["QuoteID"];
                                    // HistoryAction and QuoteStatus are unboxed straight from the
                                    // column value, so those columns must hold the enum's
                                    // underlying type. ID, QuoteID, UserName, MachineID and
                                    // Sequence are cast directly and must be non-null.
                                    he.HistoryAction = (HistoryAction)oRDR["HistoryAction"];
                                    he.UserName = (string)oRDR["UserName"];
                                    he.MachineID = (Guid)oRDR["MachineID"];
                                    he.Sequence = (int)oRDR["Sequence"];
                                    he.Status = (QuoteStatus)oRDR["QuoteStatus"];
                                    if (oRDR["Note"] != DBNull.Value)
                                        he.Note = (string)oRDR["Note"];
                                    if (oRDR["AdditionalDetail"] != DBNull.Value)
                                        he.AdditionalDetail = (string)oRDR["AdditionalDetail"];

                                    // Detail XML is fetched only for ADD and CHANGE entries that
                                    // have a DetailFK, through one GetQuoteHistoryXML call per
                                    // such row while the reader is open. Other entries keep
                                    // whatever HistoryEntryDetailHeaderList a new HistoryEntry
                                    // starts with.
                                    if ((he.HistoryAction == HistoryAction.ADD ||
                                                                   he.HistoryAction == HistoryAction.CHANGE) &&
                                        oRDR["DetailFK"] != DBNull.Value)
                                    {

                                        string compressedXml = this.GetQuoteHistoryXML((Guid)oRDR["DetailFK"]);

                                        if (compressedXml != null)
                                        {
                                            // The stored text is compressed, and Zip.UnzipData
                                            // restores the serialized header list that the
                                            // constructor parses. Line number, sub-line number,
                                            // sub-item number and line type are then taken from
                                            // the first header only, so an empty header list
                                            // leaves them unset.
                                            he.HistoryEntryDetailHeaderList = new HistoryEntryDetailHeaderList(Zip.UnzipData(compressedXml));

                                            if (he.HistoryEntryDetailHeaderList.Count > 0)
                                            {
                                                he.LineNumber = HistoryEntry.LineNumberFromAdditionalDetail(he.HistoryEntryDetailHeaderList[0].AdditionalDetail);
                                                he.SubLineNumber = HistoryEntry.SubLineNumberFromAdditionalDetail(he.HistoryEntryDetailHeaderList[0].AdditionalDetail);
                                                he.SubItemNumber = HistoryEntry.SubItemNumberFromAdditionalDetail(he.HistoryEntryDetailHeaderList[0].AdditionalDetail);
                                                he.LineType = he.HistoryEntryDetailHeaderList[0].LineType;
                                            }
                                        }
                                        else
                                        {
                                            // When no XML comes back, the entry still gets a
                                            // non-null empty header list, so code that reads its
                                            // Count, such as SaveQuoteHistory, does not hit a
                                            // null.
                                            he.HistoryEntryDetailHeaderList = new HistoryEntryDetailHeaderList();

                                        }
                                    }

                                    // Tagging each entry with its source lets callers tell rows
                                    // from the active history apart from rows out of an archive
                                    // year.
                                    he.dataSource = ds;     //assign the data source
                                    heList.Add(he);
                                }
                            }

                            he = null;
                            /*Dispose of All Open/Close Connections here.
                             * 
                             */
                            if (conn != null)
                            {
                                conn.Close();
                            }
                            }
                            finally
                            {
                                // no longer using using because we want to leave the control on non Active Database open for the loop.
                                if (needs_to_close)
                                {
                                    // Only a connection created in this iteration is disposed
                                    // here; oConn belongs to ExecuteWithRetry, and the
                                    // OpenConnection one belongs to its using block.
                                    conn.Dispose();
                                }
                            }
                        }
                    }

                    #endregion
                }

                return heList;
            });//oConn
        }

        /// <summary>
        /// An empty Guid short-circuits to an empty collection. Each row passes the integers in its
        /// first two columns to AddItem, in the procedure's row order, so both columns must be
        /// non-null ints.
        /// </summary>
        public override LineItemMasterLineNumbers GetLineItemHistoryLineNumbers(Guid QuoteID)
        {
            if (QuoteID == Guid.Empty)
            {
                return new LineItemMasterLineNumbers();
            }

            return m_oRetry.ExecuteWithRetry(conn =>
            {
                LineItemMasterLineNumbers lineList = new LineItemMasterLineNumbers();

                using (SqlCommand pplusCMD = new SqlCommand("GetLineItemHistoryLinenumbersForQuote", conn))
                {
                    pplusCMD.CommandTimeout = CommandTimeOut;
                    pplusCMD.CommandType = CommandType.StoredProcedure;
                    pplusCMD.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (SqlDataReader pplusRDR = pplusCMD.ExecuteReader())
                    {
                        while (pplusRDR.Read())
                        {
                            lineList.AddItem(pplusRDR.GetInt32(0), pplusRDR.GetInt32(1));
                        }
                    }
                }

                return lineList;
            });
        }

        /// <summary>
        /// Joins QuoteHistory to QuoteHistoryDetail, so history rows without a matching detail row
        /// are excluded. The ADD and CHANGE codes are written into the SQL as integers. The major
        /// number is matched as text: it is left-padded with zeros to five characters, so 12
        /// becomes '00012'. It is then compared with the slice of the detail row's AdditionalDetail
        /// that starts one past LineNumberStart, because T-SQL SUBSTRING counts from 1. Results are
        /// ordered by Sequence.
        /// </summary>
        public override HistoryEntryList LoadLineItemMasterHistory(Guid quoteID, int majorNumber)
        {
            if (quoteID == Guid.Empty)
            {
                return new HistoryEntryList();
            }
            return m_oRetry.ExecuteWithRetry(conn =>
            {
                string commandText;
                HistoryEntryList heList = new HistoryEntryList();
                commandText = "SELECT Qh.* FROM QuoteHistory Qh, QuoteHistoryDetail Dt WHERE Qh.DetailFK = Dt.ID And Qh.QuoteID = @QuoteID AND Qh.HistoryAction IN(" + ((int)HistoryAction.ADD).ToString() + ", " + ((int)HistoryAction.CHANGE).ToString() + ") AND SUBSTRING(Dt.AdditionalDetail, " + ((int)DetailHeaderAdditionalDetailPosition.LineNumberStart + 1).ToString() + ", " + DetailHeaderAdditionalDetailPosition.Length.LineNumber.ToString() + ") = '" + majorNumber.ToString().PadLeft(5, Convert.ToChar("0")) + "' Order BY Qh.Sequence";

                using (SqlCommand spreviousCMD = new SqlCommand(commandText, conn))
                {
                    spreviousCMD.CommandTimeout = CommandTimeOut;
                    spreviousCMD.CommandType = CommandType.Text;
                    spreviousCMD.Parameters.AddWithValue("@QuoteID", quoteID);

                    using (SqlDataReader pplusRDR = spreviousCMD.ExecuteReader())
                    {
                        while (pplusRDR.Read())
                        {
                            HistoryEntry he = new HistoryEntry();
                            he.ID = (Guid)pplusRDR["ID"];
                            he.QuoteID = (Guid)pplusRDR["QuoteID"];
                            he.HistoryAction = (HistoryAction)pplusRDR["HistoryAction"];
                            he.UserName = (string)pplusRDR["UserName"];
                            he.MachineID = (Guid)pplusRDR["MachineID"];
                            he.Sequence = (int)pplusRDR["Sequence"];
                            he.Status = (QuoteStatus)pplusRDR["QuoteStatus"];
                            if (pplusRDR["Note"] != DBNull.Value)
                            {
                                he.Note = (string)pplusRDR["Note"];
                            }
                            if (pplusRDR["AdditionalDetail"] != DBNull.Value)
                            {
                                he.AdditionalDetail = (string)pplusRDR["AdditionalDetail"];
                            }
                            // Here detail XML is loaded for any row with a DetailFK, whatever the
                            // action. A null XML leaves the header list as the new HistoryEntry
                            // created it, and no line numbers are parsed out.
                            if (pplusRDR["DetailFK"] != DBNull.Value)
                            {
                              string   compressedXml = this.GetQuoteHistoryXML((Guid)pplusRDR["DetailFK"]);
                                if (compressedXml != null)
                                {
                                    he.HistoryEntryDetailHeaderList = new HistoryEntryDetailHeaderList(Zip.UnzipData(compressedXml));
                                }
                            }
                            heList.Add(he);
                        }
                    }
                }

                return heList;
            });
        }

        /// <summary>
        /// Filters on QuoteHistory's own AdditionalDetail, with no join, so entries without a
        /// DetailFK are included. In T-SQL, SUBSTRING from start 0 returns one character fewer than
        /// the given length, so SUBSTRING(AdditionalDetail, 0, LineNumber + 1) yields the first
        /// LineNumber characters. Both parts are compared against zero-padded five-character text,
        /// e.g. major 3 and minor 14 must match '00003' and '00014'.
        /// </summary>
        public override HistoryEntryList LoadLineItemHistory(Guid QuoteID, int majorNumber, int minorNumber)
        {
            if (QuoteID == Guid.Empty)
            {
                return new HistoryEntryList();
            }

            return m_oRetry.ExecuteWithRetry(conn =>
            {
                HistoryEntryList heList = new HistoryEntryList();
                string commandText = "SELECT * FROM QuoteHistory WHERE QuoteID = @QuoteID AND HistoryAction IN(" + ((int)HistoryAction.ADD).ToString() + ", " + ((int)HistoryAction.CHANGE).ToString() + ") AND SUBSTRING(AdditionalDetail, 0, " + (DetailHeaderAdditionalDetailPosition.Length.LineNumber + 1).ToString() + ") = '" + majorNumber.ToString().PadLeft(5, Convert.ToChar("0")) + "' AND SUBSTRING(AdditionalDetail, " + ((int)DetailHeaderAdditionalDetailPosition.SubLineNumberStart + 1).ToString() + ", " + DetailHeaderAdditionalDetailPosition.Length.SubLineNumber.ToString() + ") = '" + minorNumber.ToString().PadLeft(5, Convert.ToChar("0")) + "' Order BY Sequence";

                using (SqlCommand spreviousCMD = new SqlCommand(commandText, conn))
                {
                    spreviousCMD.CommandTimeout = CommandTimeOut;
                    spreviousCMD.CommandType = CommandType.Text;
                    spreviousCMD.Parameters.AddWithValue("@QuoteID", QuoteID);

                    using (SqlDataReader pplusRDR = spreviousCMD.ExecuteReader())
                    {
                        while (pplusRDR.Read())
                        {
                            string compressedXml;
                            HistoryEntry he = new HistoryEntry();
                            he.ID = (Guid)pplusRDR["ID"];
                            he.QuoteID = (Guid)pplusRDR["QuoteID"];
                            he.HistoryAction = (HistoryAction)pplusRDR["HistoryAction"];
                            he.UserName = (string)pplusRDR["UserName"];
                            he.MachineID = (Guid)pplusRDR["MachineID"];
                            he.Sequence = (int)pplusRDR["Sequence"];
                            he.Status = (QuoteStatus)pplusRDR["QuoteStatus"];
                            if (pplusRDR["Note"] != DBNull.Value)
                                he.Note = (string)pplusRDR["Note"];
                            if (pplusRDR["AdditionalDetail"] != DBNull.Value)
                                he.AdditionalDetail = (string)pplusRDR["AdditionalDetail"];
                            if (pplusRDR["DetailFK"] != DBNull.Value)
                            {
                                compressedXml = GetQuoteHistoryXML((Guid)pplusRDR["DetailFK"]);

                                if (compressedXml != null)
                                {
                                    he.HistoryEntryDetailHeaderList = new HistoryEntryDetailHeaderList(Zip.UnzipData(compressedXml));
                                }
                            }

                            heList.Add(he);
                        }
                    }
                }

                return heList;
            });
        }

        /// <summary>
        /// Saves Special Notes to Quote History
        /// </summary>
        public override void SaveResourceSchedulingQuoteNotesHistory(HistoryEntry he, Guid quoteId)
        {
            // The quote is loaded in full outside the retry call below and before any transaction.
            // A missing quote skips all writes and raises InvalidDataException instead.
            var oQuote = LoadQuote(quoteId);
            if (oQuote != null)
            {
                m_oRetry.ExecuteWithRetry((SqlConnection pplusConn, SqlTransaction trans) =>
                {
                    // Within one transaction, this reads the current stored state and gets the
                    // prior history XML, creating it if needed. It then builds a fresh history
                    // snapshot from oQuote and passes it, with the old XML, to
                    // GenerateQuoteHistory, whose result supplies the detail headers. The caller's
                    // he keeps its own ID, action, note and user name, but takes those headers and
                    // the current quote status.
                    QuoteExistingData existingQuote = GetExistingQuote(oQuote.QuotationID, pplusConn, trans);
                    string oldQuoteXML = LoadOrCreateQuoteHistoryXML(oQuote.QuotationID, existingQuote, pplusConn, trans);

                    _ = oQuote.Notes;

                    HistoryXMLCreation historyXMLCreation = new HistoryXMLCreation(this, this.AppConfig);
                    QuoteHistory newQuoteHistory = historyXMLCreation.CreateQuoteHistoryXML(oQuote, pplusConn, trans);
                    var newHE = historyXMLCreation.GenerateQuoteHistory(oQuote, newQuoteHistory, oldQuoteXML, he.HistoryAction, pplusConn, trans);
                    he.HistoryEntryDetailHeaderList = newHE.HistoryEntryDetailHeaderList;
                    he.Status = GetQuoteStatus(oQuote.QuotationID);
                    // The new snapshot is saved before the entry is inserted, and both go through
                    // the same transaction. The insert carries existingQuote.NewQuoteLastModified,
                    // so that timestamp reaches AddQuoteHistoryDetail and the stored procedure.
                    SaveQuoteHistoryXML(oQuote.QuotationID, newQuoteHistory.GetSerialization(), pplusConn, trans);
                    SaveQuoteHistory(he, pplusConn, existingQuote.NewQuoteLastModified, trans);
                });

                return;
            }

            throw new InvalidDataException($"quote {quoteId} was not found in the database");
        }

        public override void SaveQuoteHistory(HistoryEntry he)
        {
            lock (m_oLockObject)
            {
                //Create command to perform insert into QuoteHistory table
                m_oRetry.ExecuteWithRetry((SqlConnection conn, SqlTransaction trans) =>
                {
                    SaveQuoteHistory(he, conn, DateTime.MinValue, trans);
                });

            }//lock oLockObject
        }

        /// <summary>
        /// Inserts one QuoteHistory row through InsertQuoteHistory inside trans.
        /// he.HistoryEntryDetailHeaderList must not be null, since its Count is read. When gUserID
        /// is set, the stored user name comes from GetUserName and overrides he.UserName. MachineID
        /// always comes from gMachineID, not from he. Empty Note and AdditionalDetail strings are
        /// stored as NULL. The return value is the caller-supplied he.ID, not a newly generated
        /// key.
        /// </summary>
        private Guid SaveQuoteHistory(HistoryEntry he, SqlConnection pplusConn, DateTime quoteLastModified, SqlTransaction trans)
        {
            using (SqlCommand cmd = CreateCommand(pplusConn, "InsertQuoteHistory", System.Data.CommandType.StoredProcedure, trans))
            {
                //Param for ID is GUID so CreateGUID
                cmd.Parameters.AddWithValue("@ID", he.ID);

                //create a parameter for the quoteID GUID alwaus passed
                cmd.Parameters.AddWithValue("@QuoteID", he.QuoteID);

                // create a parameter for the HistoryAction, this is now enum type passed, converted
                // to an int and assigned
                cmd.Parameters.AddWithValue("@HistoryAction", Convert.ToInt32(he.HistoryAction));

                //This is kind of funky but we parse it out for each history type per request of the db
                //dev crew.  08.23.2005
                if (gUserID != Guid.Empty)
                {
                    cmd.Parameters.AddWithValue("@UserName", this.GetUserName(gUserID));
                }
                else
                {
                    if (!string.IsNullOrEmpty(he.UserName))
                    {
                        cmd.Parameters.AddWithValue("@UserName", he.UserName);
                    }
                    else
                    {
                        cmd.Parameters.AddWithValue("@UserName", System.DBNull.Value);
                    }
                }

                //create a parameter for the MachineID GUID always passed
                cmd.Parameters.AddWithValue("@MachineID", gMachineID);

                //create a parameter for the Sequence number int always passed
                cmd.Parameters.AddWithValue("@Sequence", he.Sequence);

                //create a parameter for the Status. enum passed, converted to int
                //and assigned as parm data
                cmd.Parameters.AddWithValue("@QuoteStatus", Convert.ToInt32(he.Status));

                //create a parameter for the Note also string always passed but can
                //be empty or null.
                if (he.Note != null && he.Note.Length > 0)
                {
                    cmd.Parameters.AddWithValue("@Note", he.Note);
                }
                else
                {
                    cmd.Parameters.AddWithValue("@Note", System.DBNull.Value);
                }

                //create a parameter for the Additonal Detal string always passed
                // can  be empty or null
                if (he.AdditionalDetail != null && he.AdditionalDetail.Length > 0)
                {
                    cmd.Parameters.AddWithValue("@AdditionalDetail", he.AdditionalDetail);
                }
                else
                {
                    cmd.Parameters.AddWithValue("@AdditionalDetail", System.DBNull.Value);
                }

                //create a parameter for the DetailFk Guid always sent but can be
                // empty.  The DetailFK is the GUID for the record in the QuoteHistoryDetail
                // table.
                if (he.HistoryEntryDetailHeaderList.Count > 0)
                {
                    // The headers are serialized, compressed with Zip.ZipData and written first
                    // through AddQuoteHistoryDetail on the same connection and transaction. Its
                    // return value becomes @DetailFK, so the detail row is written before the
                    // history row that refers to it.
                    cmd.Parameters.AddWithValue("@DetailFK", this.AddQuoteHistoryDetail(pplusConn, Zip.ZipData(he.HistoryEntryDetailHeaderList.GetSerialization()), quoteLastModified, trans));
                }
                else
                {
                    cmd.Parameters.AddWithValue("@DetailFK", System.DBNull.Value);
                }

                // DateTime.MinValue stands for no timestamp: the parameter is left off entirely,
                // so the procedure receives no @QuoteLastModified argument.
                if (quoteLastModified != DateTime.MinValue)
                {
                    cmd.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                }

                cmd.ExecuteNonQuery();
            }

            return he.ID;
        }
    }   //end class
} //end namespace
