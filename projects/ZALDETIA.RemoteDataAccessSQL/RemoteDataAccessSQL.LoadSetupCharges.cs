/*
 * Reads a quote's setup charges and its quote-level, line-item and line-item-master history from
 * SQL Server, and writes history rows back. Each loader runs a stored procedure (or one text
 * query) and maps every row onto a domain object; columns that may be DBNull are checked first, so
 * those properties keep their defaults. The history Data column holds a zipped serialization that
 * is unzipped into HistoryEntryDetailHeaderList. The writers reverse this: when an entry has
 * detail headers, they first insert the zipped bytes through an Add...Detail helper and pass the
 * returned Guid as @DetailFK of the history row. A quoteLastModified of DateTime.MinValue means
 * "not supplied", so no @QuoteLastModified parameter is sent to any of those procedures.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using System.Data.Common;
using System.Linq;
using ZALDETIA.StockUnitDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region Load Quotes
        /// <summary>
        /// The caller must pass an already open pplusConn; this method never opens or closes it.
        /// With no rows the result is an empty list. Each row becomes one SetupCharge, and each
        /// charge then makes its own extra query for its line item links, so N charges cost N+1
        /// round trips.
        /// </summary>
        private SetupChargeList LoadSetupCharges(Guid QuoteID, SqlConnection pplusConn)
        {
            SetupChargeList setupLst = new SetupChargeList();

            using (SqlCommand Command = new SqlCommand("LoadSetupCharges", pplusConn))
            {

                Command.CommandTimeout = CommandTimeOut;
                Command.CommandType = CommandType.StoredProcedure;

                Command.Parameters.AddWithValue("@QuoteID", QuoteID);

                using (SqlDataReader dr = Command.ExecuteReader())
                {

                    while (dr.Read())
                    {

                        SetupCharge oSetup = new SetupCharge();

                        // Unguarded columns must never be NULL: Convert.ToSingle(DBNull.Value)
                        // throws InvalidCastException and aborts the whole load. Prices are
                        // narrowed to float here, while the Tax1 to Tax4 columns below are read as
                        // double.
                        oSetup.DealerPrice = Convert.ToSingle(dr["DealerPrice"]);
                        if (dr["Description"] != System.DBNull.Value)
                        {
                            oSetup.Description = (string)dr["Description"];
                        }
                        oSetup.ListPrice = Convert.ToSingle(dr["ListPrice"]);
                        oSetup.Name = (string)dr["Name"];
                        oSetup.SetupChargeID = (Guid)dr["SetupChargeID"];
                        // The (int) unbox works only if the column comes back as a boxed int; a
                        // bit column arrives as bool and would throw. Any non-zero value maps to
                        // true, so 2 gives true just as 1 does. LaborTaxable and
                        // OverrideDealerPrice below pass the raw value to Convert.ToBoolean
                        // instead, which accepts bool or numeric values.
                        oSetup.Custom = Convert.ToBoolean((int)dr["Custom"]);

                        oSetup.CustomerPrice = Convert.ToSingle(dr["CustomerPrice"]);
                        oSetup.FreightCharge = Convert.ToSingle(dr["FreightCharge"]);
                        oSetup.FreightPct = Convert.ToSingle(dr["FreightPct"]);

                        oSetup.FreightTaxable = Convert.ToBoolean((int)dr["FreightTaxable"]);
                        oSetup.LaborBucketAmt = Convert.ToSingle(dr["LaborBucketAmt"]);

                        oSetup.LaborBucketPct = Convert.ToSingle(dr["LaborBucketPct"]);
                        oSetup.LaborTaxable = Convert.ToBoolean(dr["LaborTaxable"]);
                        oSetup.MarkupAmt = Convert.ToSingle(dr["MarkupAmt"]);
                        oSetup.MarkupPct = Convert.ToSingle(dr["MarkupPct"]);

                        // Nullable dealer markup columns are only copied when present, so a NULL
                        // keeps whatever SetupCharge initialises these properties to.
                        if (dr["DealerMarkupAmt"] != System.DBNull.Value)
                        {
                            oSetup.DealerMarkupAmt = Convert.ToSingle(dr["DealerMarkupAmt"]);
                        }
                        if (dr["DealerMarkupPct"] != System.DBNull.Value)
                        {
                            oSetup.DealerMarkupPct = Convert.ToSingle(dr["DealerMarkupPct"]);
                        }

                        oSetup.OriginalDealerPrice = Convert.ToSingle(dr["OriginalDealerPrice"]);
                        oSetup.OverrideDealerPrice = Convert.ToBoolean(dr["OverrideDealerPrice"]);
                        oSetup.Tax1 = Convert.ToDouble(dr["Tax1"]);
                        oSetup.Tax2 = Convert.ToDouble(dr["Tax2"]);
                        oSetup.Tax3 = Convert.ToDouble(dr["Tax3"]);
                        oSetup.Tax4 = Convert.ToDouble(dr["Tax4"]);
                        oSetup.TwoStepMarkupAmt = Convert.ToSingle(dr["TwoStepMarkupAmt"]);
                        oSetup.TwoStepMarkupPct = Convert.ToSingle(dr["TwoStepMarkupPct"]);
                        oSetup.TwoStepPrice = Convert.ToSingle(dr["TwoStepPrice"]);

                        oSetup.DealerFreight = Convert.ToSingle(dr["DealerFreight"]);
                        oSetup.DealerHandling = Convert.ToSingle(dr["DealerHandling"]);
                        oSetup.DealerMisc = Convert.ToSingle(dr["DealerMisc"]);

                        if (dr["CustomSetupChargeID"] != System.DBNull.Value)
                        {
                            oSetup.CustomSetupChargeID = Convert.ToInt32(dr["CustomSetupChargeID"]);
                        }

                        if (dr["CustomSetupChargeType"] != System.DBNull.Value)
                        {
                            // Enum.ToObject does not check that the integer is a defined member,
                            // so an unexpected stored value yields an enum value with no name
                            // rather than an error.
                            oSetup.CustomSetupChargeType =
                                (CustomSetupChargeType)Enum.ToObject(typeof(CustomSetupChargeType),
                                    Convert.ToInt32(dr["CustomSetupChargeType"]));
                        }

                        if (dr["CustomSetupChargeEdited"] != System.DBNull.Value)
                        {
                            oSetup.CustomSetupChargeEdited = Convert.ToBoolean(dr["CustomSetupChargeEdited"]);
                        }

                        if (dr["DealerFreightTaxable"] != System.DBNull.Value)
                        {
                            // Plain integer-to-enum casts, with no range check. The same pattern
                            // is repeated for each Dealer*Taxable column.
                            oSetup.DealerFreightTaxable = (TaxCalculationTypes)(Convert.ToInt32(dr["DealerFreightTaxable"]));
                        }

                        if (dr["DealerHandlingTaxable"] != System.DBNull.Value)
                        {
                            oSetup.DealerHandlingTaxable = (TaxCalculationTypes)(Convert.ToInt32(dr["DealerHandlingTaxable"]));
                        }

                        if (dr["DealerMiscTaxable"] != System.DBNull.Value)
                        {
                            oSetup.DealerMiscTaxable = (TaxCalculationTypes)(Convert.ToInt32(dr["DealerMiscTaxable"]));
                        }

                        if (dr["DealerTaxable"] != System.DBNull.Value)
                        {
                            oSetup.DealerTaxable = (TaxCalculationTypes)(Convert.ToInt32(dr["DealerTaxable"]));
                        }

                        if (dr["SurtaxAmount"] != System.DBNull.Value)
                        {
                            // The surtax is the only amount read as decimal. Note the column is
                            // SurtaxAmount but the property is TotalSurtaxAmt.
                            oSetup.TotalSurtaxAmt = Convert.ToDecimal(dr["SurtaxAmount"]);
                        }
                        if(dr["BrandID"] != DBNull.Value)
                        {
                            oSetup.BrandID = Convert.ToInt32(dr["BrandID"]);
                        }
                        if (dr["ProductCode"] != DBNull.Value)
                        {
                            oSetup.ProductCode = (string)dr["ProductCode"];
                        }
                        if (dr["DealerVendorID"] != DBNull.Value)
                        {
                            oSetup.DealerVendorID = (Guid)dr["DealerVendorID"];
                        }
                        // This runs while dr is still reading on pplusConn.
                        // GetSetupChargeLineItems therefore queries through a connection of its
                        // own instead of issuing a second command on pplusConn.
                        oSetup.LineItems = GetSetupChargeLineItems(oSetup.SetupChargeID);
                        setupLst.Add(oSetup);
                    }

                    dr.Close();
                }
            }

            return setupLst;
        }

        /// <summary>
        /// Opens a fresh connection from sDataBaseLocation on every call and returns one
        /// SetupChargeLineItem per linked row, with only LineItemID filled in. The query has no
        /// ORDER BY, so the list follows whatever order SQL Server returns. A charge with no links
        /// gives an empty list.
        /// </summary>
        private SetupChargeLineItemList GetSetupChargeLineItems(Guid SetupChargeID)
        {
            SetupChargeLineItemList retSetupChargList = new SetupChargeLineItemList();
            using (SqlConnection PPLUSworkingConn = new SqlConnection())
            {
                PPLUSworkingConn.ConnectionString = sDataBaseLocation;
                PPLUSworkingConn.Open();

                string SelectStrQLI = "Select LineItemID from QuoteSetupChargesToLineItems where SetupChargeID = @SetupChargeID";

                using (SqlCommand ucommandQLI = new SqlCommand(SelectStrQLI, PPLUSworkingConn))
                {
                    // The parameter is typed explicitly as UniqueIdentifier rather than inferred
                    // by AddWithValue as elsewhere; either way the Guid is sent as a parameter,
                    // not spliced into the SQL text.
                    SqlParameter id = new SqlParameter("@SetupChargeID", SqlDbType.UniqueIdentifier);
                    id.Value = SetupChargeID;
                    ucommandQLI.Parameters.Add(id);

                    ucommandQLI.CommandTimeout = CommandTimeOut;

                    ucommandQLI.CommandType = CommandType.Text;

                    using (SqlDataReader uSetupsQLIDataReader = ucommandQLI.ExecuteReader())
                    {
                        while (uSetupsQLIDataReader.Read())
                        {
                            SetupChargeLineItem sQLI = new SetupChargeLineItem();
                            // Reads the single selected column by ordinal. GetGuid throws if that
                            // column is NULL.
                            sQLI.LineItemID = uSetupsQLIDataReader.GetGuid(0);//lineitemID
                            retSetupChargList.Add(sQLI);
                        }
                        uSetupsQLIDataReader.Close();
                        PPLUSworkingConn.Close();
                    }
                }
            }
            return retSetupChargList;
        }
        #endregion

        /// <summary>
        /// A Guid.Empty QuoteID returns an empty list without touching the database. Otherwise the
        /// procedure's rows are mapped in the order it returns them. EntryDate, HistoryAction, ID,
        /// MachineID and QuoteID are cast directly, so a NULL in any of them throws and the partial
        /// list is lost.
        /// </summary>
        public override HistoryEntryList LoadQuoteHistory(Guid QuoteID)
        {
            HistoryEntryList historyEntryList = new HistoryEntryList();

            if (QuoteID != Guid.Empty)
            {
                using (SqlConnection PPLUSworkingConn = new SqlConnection())
                {
                    PPLUSworkingConn.ConnectionString = sDataBaseLocation;
                    PPLUSworkingConn.Open();

                    using (SqlCommand Command = new SqlCommand("LoadQuoteHistory", PPLUSworkingConn))
                    {
                        Command.CommandTimeout = CommandTimeOut;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.AddWithValue("@ID", QuoteID);

                        using (SqlDataReader dr = Command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                HistoryEntry historyEntry = new HistoryEntry();

                                historyEntry.EntryDate = (DateTime)dr["EntryDate"];
                                // An unboxing cast to an enum succeeds only when the boxed column
                                // value has exactly the enum's underlying type. A column of a
                                // different integer width would throw InvalidCastException here
                                // and again at the QuoteStatus cast below.
                                historyEntry.HistoryAction = (HistoryAction)dr["HistoryAction"];
                                historyEntry.ID = (Guid)dr["ID"];
                                historyEntry.MachineID = (Guid)dr["MachineID"];
                                historyEntry.QuoteID = (Guid)dr["QuoteID"];
                                if (dr["UserName"] != System.DBNull.Value)
                                {
                                    historyEntry.UserName = (string)dr["UserName"];
                                }
                                if (dr["Sequence"] != System.DBNull.Value)
                                {
                                    historyEntry.Sequence = (int)dr["Sequence"];
                                }
                                if (dr["Note"] != System.DBNull.Value)
                                {
                                    historyEntry.Note = (string)dr["Note"];
                                }
                                if (dr["AdditionalDetail"] != System.DBNull.Value)
                                {
                                    historyEntry.AdditionalDetail = (string)dr["AdditionalDetail"];
                                }
                                if (dr["QuoteStatus"] != System.DBNull.Value)
                                {
                                    historyEntry.Status = (QuoteStatus)dr["QuoteStatus"];
                                }
                                if (dr["Data"] != System.DBNull.Value)
                                {
                                    // This mirrors the save path further down, which stores
                                    // Zip.ZipData of GetSerialization(): the bytes are unzipped,
                                    // then LoadSerialization rebuilds the detail headers on the
                                    // entry's existing list.
                                    historyEntry.HistoryEntryDetailHeaderList.LoadSerialization(Zip.UnZipData((byte[])dr["Data"]));
                                }

                                historyEntryList.Add(historyEntry);
                            }
                            dr.Close();
                            PPLUSworkingConn.Close();
                        }
                    }
                }
            }


            return historyEntryList;
        }
        /// <summary>
        /// A Guid.Empty QuoteID returns an empty collection. Otherwise each row adds one pair of
        /// integers to the collection.
        /// </summary>
        public override LineItemMasterLineNumbers GetLineItemHistoryLineNumbers(Guid QuoteID)
        {
            LineItemMasterLineNumbers lineItemHistoryKeys = new LineItemMasterLineNumbers();
            if (QuoteID != Guid.Empty)
            {
                using (SqlConnection PPLUSworkingConn = new SqlConnection())
                {
                    PPLUSworkingConn.ConnectionString = sDataBaseLocation;
                    PPLUSworkingConn.Open();

                    using (SqlCommand Command = new SqlCommand("GetLineItemHistoryLinenumbersForQuote", PPLUSworkingConn))
                    {
                        Command.CommandTimeout = CommandTimeOut;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.AddWithValue("@QuoteID", QuoteID);

                        using (SqlDataReader dr = Command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                // Both values are read by ordinal as int, so the procedure's first
                                // two columns must be non-null ints, in the order AddItem expects.
                                lineItemHistoryKeys.AddItem(dr.GetInt32(0), dr.GetInt32(1));
                            }
                            dr.Close();
                            PPLUSworkingConn.Close();
                        }
                    }
                }
            }
            return lineItemHistoryKeys;
        }

        /// <summary>
        /// Maps rows the same way as LoadQuoteHistory, but builds HistoryEntryLineItem objects
        /// constructed as AddModify and filters by quote plus majorNumber. Only master numbers are
        /// read here: no minor numbers, Status or AdditionalDetail, so those keep their defaults.
        /// </summary>
        public override HistoryEntryList LoadLineItemMasterHistory(Guid quoteID, int majorNumber)
        {
            var historyEntryList = new HistoryEntryList();

            if (quoteID != Guid.Empty)
            {
                using (SqlConnection PPLUSworkingConn = new SqlConnection())
                {
                    PPLUSworkingConn.ConnectionString = sDataBaseLocation;
                    PPLUSworkingConn.Open();

                    using (SqlCommand Command = new SqlCommand("GetLineItemMasterHistoryRecords", PPLUSworkingConn))
                    {
                        Command.CommandTimeout = CommandTimeOut;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.AddWithValue("@QuoteID", quoteID);
                        Command.Parameters.AddWithValue("@MajorNumber", majorNumber);

                        using (SqlDataReader dr = Command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                var historyEntry = new HistoryEntryLineItem(LineItemHistoryTypes.AddModify);

                                historyEntry.EntryDate = (DateTime)dr["EntryDate"];
                                historyEntry.HistoryAction = (HistoryAction)dr["HistoryAction"];
                                historyEntry.ID = (Guid)dr["ID"];
                                historyEntry.MachineID = (Guid)dr["MachineID"];
                                historyEntry.QuoteID = (Guid)dr["QuoteID"];
                                if (dr["UserName"] != System.DBNull.Value)
                                {
                                    historyEntry.UserName = (string)dr["UserName"];
                                }
                                // LineItemID, the old and new master numbers and QuoteHistoryID
                                // are required columns; a NULL in any of them throws.
                                historyEntry.LineItemID = (Guid)dr["LineItemID"];
                                historyEntry.OldMasterNumber = (int)dr["OldMasterNumber"];
                                historyEntry.NewMasterNumber = (int)dr["NewMasterNumber"];
                                historyEntry.QuoteHistoryID = (Guid)dr["QuoteHistoryID"];
                                if (dr["Sequence"] != System.DBNull.Value)
                                {
                                    historyEntry.Sequence = (int)dr["Sequence"];
                                }
                                if (dr["Data"] != System.DBNull.Value)
                                {
                                    historyEntry.HistoryEntryDetailHeaderList.LoadSerialization(Zip.UnZipData((byte[])dr["Data"]));
                                }
                                if (dr["Note"] != System.DBNull.Value)
                                {
                                    // Note is read with ToString() here, whereas the other loaders
                                    // cast to string; for a string column both give the same text.
                                    historyEntry.Note = dr["Note"].ToString();
                                }
                                historyEntryList.Add(historyEntry);
                            }
                            dr.Close();
                            PPLUSworkingConn.Close();
                        }
                    }
                }
            }

            return historyEntryList;
        }
        /// <summary>
        /// Like LoadLineItemMasterHistory, but narrowed further by minorNumber, and it also reads
        /// the old and new minor numbers. Entries are built with the parameterless
        /// HistoryEntryLineItem constructor rather than the AddModify one.
        /// </summary>
        public override HistoryEntryList LoadLineItemHistory(Guid QuoteID, int majorNumber, int minorNumber)
        {
            var historyEntryList = new HistoryEntryList();

            if (QuoteID != Guid.Empty)
            {
                using (SqlConnection PPLUSworkingConn = new SqlConnection())
                {
                    PPLUSworkingConn.ConnectionString = sDataBaseLocation;
                    PPLUSworkingConn.Open();

                    using (SqlCommand Command = new SqlCommand("GetLineItemHistoryRecords", PPLUSworkingConn))
                    {
                        Command.CommandTimeout = CommandTimeOut;
                        Command.CommandType = CommandType.StoredProcedure;

                        Command.Parameters.AddWithValue("@QuoteID", QuoteID);
                        Command.Parameters.AddWithValue("@MajorNumber", majorNumber);
                        Command.Parameters.AddWithValue("@MinorNumber", minorNumber);

                        using (SqlDataReader dr = Command.ExecuteReader())
                        {
                            while (dr.Read())
                            {
                                var historyEntry = new HistoryEntryLineItem();

                                historyEntry.EntryDate = (DateTime)dr["EntryDate"];
                                historyEntry.HistoryAction = (HistoryAction)dr["HistoryAction"];
                                historyEntry.ID = (Guid)dr["ID"];
                                historyEntry.MachineID = (Guid)dr["MachineID"];
                                historyEntry.QuoteID = (Guid)dr["QuoteID"];
                                if (dr["UserName"] != System.DBNull.Value)
                                {
                                    historyEntry.UserName = (string)dr["UserName"];
                                }
                                historyEntry.LineItemID = (Guid)dr["LineItemID"];
                                // All four old and new master and minor number columns are unboxed
                                // as int and must be non-null.
                                historyEntry.OldMasterNumber = (int)dr["OldMasterNumber"];
                                historyEntry.OldMinorNumber = (int)dr["OldMinorNumber"];
                                historyEntry.NewMasterNumber = (int)dr["NewMasterNumber"];
                                historyEntry.NewMinorNumber = (int)dr["NewMinorNumber"];
                                historyEntry.QuoteHistoryID = (Guid)dr["QuoteHistoryID"];
                                if (dr["Sequence"] != System.DBNull.Value)
                                {
                                    historyEntry.Sequence = (int)dr["Sequence"];
                                }
                                if (dr["Data"] != System.DBNull.Value)
                                {
                                    historyEntry.HistoryEntryDetailHeaderList.LoadSerialization(Zip.UnZipData((byte[])dr["Data"]));
                                }
                                if (dr["Note"] != System.DBNull.Value)
                                {
                                    historyEntry.Note = (string)dr["Note"];
                                }
                                historyEntryList.Add(historyEntry);
                            }
                            dr.Close();
                            PPLUSworkingConn.Close();
                        }
                    }
                }
            }

            return historyEntryList;
        }
        /// <summary>
        /// The steps run in a fixed order on one connection. First the quote is reloaded from the
        /// database, and its stored row and previous history XML are fetched, or the XML is created
        /// if there is none. Next, fresh history XML is built from the reloaded quote and compared
        /// with the previous XML. The resulting detail headers and the current status are copied
        /// onto he, and finally the new XML and then the history row are saved.
        /// </summary>
        public override void SaveResourceSchedulingQuoteNotesHistory(HistoryEntry he, clsQuotation oQuote)
        {
            using (SqlConnection PPLUSworkingConn = new SqlConnection())
            {
                PPLUSworkingConn.ConnectionString = sDataBaseLocation;
                PPLUSworkingConn.Open();

                // The ref only replaces this method's local oQuote reference; the caller's
                // variable is unaffected, because oQuote was not itself passed by ref.
                LoadQuote(ref oQuote);

                var existingData = GetExistingQuote(oQuote.QuotationID, PPLUSworkingConn);
                var historyXmlTemp = LoadOrCreateQuoteHistoryXML(oQuote.QuotationID, existingData, PPLUSworkingConn);
                var oldQuoteNotes = oQuote.Notes;
                HistoryXMLCreation historyXMLCreation = new HistoryXMLCreation(this, AppConfig);

                var newQuoteHistory = historyXMLCreation.CreateQuoteHistoryXML(oQuote);

                // GenerateQuoteHistory compares the new XML with historyXmlTemp, the earlier
                // snapshot. Only its detail headers are taken below; the HistoryAction comes from
                // he.
                var qEntry = historyXMLCreation.GenerateQuoteHistory(oQuote, newQuoteHistory, historyXmlTemp, he.HistoryAction);

                he.HistoryEntryDetailHeaderList = qEntry.HistoryEntryDetailHeaderList;
                // The status is read back from the database rather than taken from oQuote, so it
                // reflects what is stored for the quote.
                he.Status = GetQuoteStatus(oQuote.QuotationID);

                // The new XML snapshot becomes the baseline for the next comparison. The history
                // row is then inserted with the quote's NewQuoteLastModified, so the procedures
                // receive a real @QuoteLastModified value.
                SaveQuoteHistoryXML(oQuote.QuotationID, newQuoteHistory.GetSerialization(), PPLUSworkingConn);
                SaveQuoteHistory(he, PPLUSworkingConn, existingData.NewQuoteLastModified);
                PPLUSworkingConn.Close();
            }

        }
        public override void SaveQuoteHistory(HistoryEntry he)
        {
            lock(m_oLockObject)
            { 
                using (var ppConn = new SqlConnection())
                {
                    ppConn.ConnectionString = sDataBaseLocation;
                    ppConn.Open();
                    SaveQuoteHistory(he, ppConn, DateTime.MinValue);
                    ppConn.Close();
                }
            }
        }
        private Guid SaveQuoteHistory(HistoryEntry he, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            using (SqlCommand Command = CreateCommand(pplusConn, "InsertQuoteHistory", CommandType.StoredProcedure))
            {
                Command.Parameters.AddWithValue("@ID", he.ID);
                Command.Parameters.AddWithValue("@QuoteID", he.QuoteID);
                Command.Parameters.AddWithValue("@HistoryAction", Convert.ToInt32(he.HistoryAction));

                // UserName precedence: the name for the current gUserID if one is set, otherwise
                // the entry's own UserName, otherwise NULL. For example, gUserID empty and
                // he.UserName "" gives NULL.
                if (gUserID != Guid.Empty)
                {
                    Command.Parameters.AddWithValue("@UserName", GetUserName(gUserID));
                }
                else if (!string.IsNullOrEmpty(he.UserName))
                {
                    Command.Parameters.AddWithValue("@UserName", he.UserName);
                }
                else
                {
                    Command.Parameters.AddWithValue("@UserName", DBNull.Value);
                }

                Command.Parameters.AddWithValue("@MachineID", gMachineID);
                Command.Parameters.AddWithValue("@Sequence", he.Sequence);
                Command.Parameters.AddWithValue("@QuoteStatus", Convert.ToInt32(he.Status));

                // Null and empty notes are both stored as NULL. On reload, a NULL note is skipped,
                // so Note keeps the HistoryEntry default rather than coming back as "".
                if (he.Note != null && he.Note.Length > 0)
                {
                    Command.Parameters.AddWithValue("@Note", he.Note);
                }
                else
                {
                    Command.Parameters.AddWithValue("@Note", System.DBNull.Value);
                }

                if (he.AdditionalDetail != null && he.AdditionalDetail.Length > 0)
                {
                    Command.Parameters.AddWithValue("@AdditionalDetail", he.AdditionalDetail);
                }
                else
                {
                    Command.Parameters.AddWithValue("@AdditionalDetail", System.DBNull.Value);
                }

                if (he.HistoryEntryDetailHeaderList.Count > 0)
                {
                    // The headers are serialized, zipped and stored by AddQuoteHistoryDetail on
                    // the same connection. The Guid it returns is the foreign key written into
                    // this row.
                    Command.Parameters.AddWithValue("@DetailFK", AddQuoteHistoryDetail(pplusConn, Zip.ZipData(he.HistoryEntryDetailHeaderList.GetSerialization()), quoteLastModified));
                }
                else
                {
                    Command.Parameters.AddWithValue("@DetailFK", System.DBNull.Value);
                }

                // The parameter is left out entirely rather than sent as NULL, so the procedure
                // falls back to whatever default it declares for it.
                if (quoteLastModified != DateTime.MinValue)
                {
                    Command.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                }

                Command.ExecuteNonQuery();
            }

            return he.ID;
        }
        /// <summary>
        /// Writes one line-item history row, including old and new master and minor numbers and the
        /// parent QuoteHistoryID. Unlike SaveQuoteHistory, the user name always comes from
        /// GetUserName(gUserID), even when gUserID is Guid.Empty; he.UserName is ignored, and a
        /// null or empty result is stored as NULL.
        /// </summary>
        private void SaveLineItemHistory(HistoryEntryLineItem he, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            using (SqlCommand Command = CreateCommand(pplusConn, "InsertLineItemHistory", CommandType.StoredProcedure))
            {
                Command.Parameters.AddWithValue("@ID", he.ID);
                Command.Parameters.AddWithValue("@LineItemID", he.LineItemID);
                Command.Parameters.AddWithValue("@QuoteID", he.QuoteID);
                string userName = GetUserName(gUserID);
                if (userName != null && userName.Length > 0)
                {
                    Command.Parameters.AddWithValue("@UserName", userName);
                }
                else
                {
                    Command.Parameters.AddWithValue("@UserName", DBNull.Value);
                }
                Command.Parameters.AddWithValue("@MachineID", gMachineID);
                Command.Parameters.AddWithValue("@Sequence", he.Sequence);
                Command.Parameters.AddWithValue("@HistoryAction", Convert.ToInt32(he.HistoryAction));
                Command.Parameters.AddWithValue("@OldMasterNumber", he.OldMasterNumber);
                Command.Parameters.AddWithValue("@OldMinorNumber", he.OldMinorNumber);
                Command.Parameters.AddWithValue("@NewMasterNumber", he.NewMasterNumber);
                Command.Parameters.AddWithValue("@NewMinorNumber", he.NewMinorNumber);
                Command.Parameters.AddWithValue("@QuoteHistoryID", he.QuoteHistoryID);

                if (he.HistoryEntryDetailHeaderList.Count > 0)
                {
                    // Same detail-first order as the quote history: the zipped headers go to the
                    // line-item detail procedure, and its returned Guid is used as @DetailFK.
                    Command.Parameters.AddWithValue("@DetailFK", AddLineItemHistoryDetail(pplusConn, Zip.ZipData(he.HistoryEntryDetailHeaderList.GetSerialization()), quoteLastModified));
                }
                else
                {
                    Command.Parameters.AddWithValue("@DetailFK", System.DBNull.Value);
                }
                if (!string.IsNullOrEmpty(he.Note))
                {
                    Command.Parameters.AddWithValue("@Note", he.Note);
                }
                else
                {
                    Command.Parameters.AddWithValue("@Note", System.DBNull.Value);
                }

                if (quoteLastModified != DateTime.MinValue)
                {
                    Command.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                }

                Command.ExecuteNonQuery();
            }
        }
        /// <summary>
        /// The master-level counterpart of SaveLineItemHistory. It sends only the old and new
        /// master numbers and uses the master-specific insert and detail procedures; user name,
        /// note and timestamp handling are the same.
        /// </summary>
        private void SaveLineItemMasterHistory(HistoryEntryLineItem he, SqlConnection pplusConn, DateTime quoteLastModified)
        {
            using (SqlCommand Command = CreateCommand(pplusConn, "InsertLineItemMasterHistory",
                CommandType.StoredProcedure))
            {
                Command.Parameters.AddWithValue("@ID", he.ID);
                Command.Parameters.AddWithValue("@LineItemID", he.LineItemID);
                Command.Parameters.AddWithValue("@QuoteID", he.QuoteID);
                string userName = GetUserName(gUserID);
                if (userName != null && userName.Length > 0)
                {
                    Command.Parameters.AddWithValue("@UserName", userName);
                }
                else
                {
                    Command.Parameters.AddWithValue("@UserName", DBNull.Value);
                }
                Command.Parameters.AddWithValue("@MachineID", gMachineID);
                Command.Parameters.AddWithValue("@Sequence", he.Sequence);
                Command.Parameters.AddWithValue("@HistoryAction", Convert.ToInt32(he.HistoryAction));
                Command.Parameters.AddWithValue("@OldMasterNumber", he.OldMasterNumber);
                Command.Parameters.AddWithValue("@NewMasterNumber", he.NewMasterNumber);
                Command.Parameters.AddWithValue("@QuoteHistoryID", he.QuoteHistoryID);

                if (he.HistoryEntryDetailHeaderList.Count > 0)
                {
                    Command.Parameters.AddWithValue("@DetailFK", AddLineItemMasterHistoryDetail(pplusConn, Zip.ZipData(he.HistoryEntryDetailHeaderList.GetSerialization()), quoteLastModified));
                }
                else
                {
                    Command.Parameters.AddWithValue("@DetailFK", System.DBNull.Value);
                }

                if (!string.IsNullOrEmpty(he.Note))
                {
                    Command.Parameters.AddWithValue("@Note", he.Note);
                }
                else
                {
                    Command.Parameters.AddWithValue("@Note", System.DBNull.Value);
                }

                if (quoteLastModified != DateTime.MinValue)
                {
                    Command.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                }

                Command.ExecuteNonQuery();
            }
        }
        private Guid AddLineItemMasterHistoryDetail(SqlConnection pplusConn, byte[] data, DateTime quoteLastModified)
        {
            Guid historyEntryDetailHeaderID;
            historyEntryDetailHeaderID = Guid.NewGuid();
            using (SqlCommand Command = CreateCommand(pplusConn, "InsertLineItemMasterHistoryDetail", CommandType.StoredProcedure))
            {
                Command.Parameters.AddWithValue("@ID", historyEntryDetailHeaderID);
                Command.Parameters.AddWithValue("@Data", data);
                if (quoteLastModified != DateTime.MinValue)
                {
                    Command.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                }

                Command.ExecuteNonQuery();
            }
            return historyEntryDetailHeaderID;
        }
        /// <summary>
        /// Identical to AddLineItemMasterHistoryDetail except that it calls the line-item detail
        /// procedure.
        /// </summary>
        private Guid AddLineItemHistoryDetail(SqlConnection pplusConn, byte[] data, DateTime quoteLastModified)
        {
            Guid historyEntryDetailHeaderID;
            historyEntryDetailHeaderID = Guid.NewGuid();
            using (SqlCommand Command = CreateCommand(pplusConn, "InsertLineItemHistoryDetail", CommandType.StoredProcedure))
            {
                Command.Parameters.AddWithValue("@ID", historyEntryDetailHeaderID);
                Command.Parameters.AddWithValue("@Data", data);
                if (quoteLastModified != DateTime.MinValue)
                {
                    Command.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                }
                Command.ExecuteNonQuery();
            }
            return historyEntryDetailHeaderID;
        }
        /// <summary>
        /// Identical to the other detail helpers except that it calls the quote detail procedure.
        /// It is used by SaveQuoteHistory whenever an entry has detail headers.
        /// </summary>
        private Guid AddQuoteHistoryDetail(SqlConnection pplusConn, byte[] data, DateTime quoteLastModified)
        {
            Guid historyEntryDetailHeaderID;
            historyEntryDetailHeaderID = Guid.NewGuid();
            using (SqlCommand Command = CreateCommand(pplusConn, "InsertQuoteHistoryDetail", CommandType.StoredProcedure))
            {
                Command.Parameters.AddWithValue("@ID", historyEntryDetailHeaderID);
                Command.Parameters.AddWithValue("@Data", data);
                if (quoteLastModified != DateTime.MinValue)
                {
                    Command.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                }
                Command.ExecuteNonQuery();
            }
            return historyEntryDetailHeaderID;
        }
    }
}
