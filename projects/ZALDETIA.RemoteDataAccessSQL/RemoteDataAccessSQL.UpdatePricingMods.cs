/*
 * Saves parts of a quotation to SQL Server. Pricing modifier rows for a line item are replaced
 * outright: existing rows are deleted, then one row is inserted per modifier. Insurance charges
 * and setup charges are reconciled against their current rows through data adapters. History XML
 * for quotes and line item masters is read compressed, or built and stored when absent. The
 * EditQuote overloads funnel into one that calls AddSmartQuote, and most helpers run on an open
 * connection the caller passes in; a nullable integer line key, when present, switches the pricing
 * tables from Guid keys to the integer column.
 */
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using ZALDETIA.UpdatePKBusinessLogic;

using Newtonsoft.Json;

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Text;
using System.Transactions;
using System.Web;
using System.Windows.Forms;

using System.Reflection.Emit;

using System.Net.Http;
using System.Runtime.CompilerServices;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region private methods

        /// <summary>
        /// Replaces all LineItemPriceMods rows of the line item with one row per entry of
        /// oLI.PricingModifiers, in collection order. No transaction is started here, so the delete
        /// and the inserts commit only as the caller's connection and ambient context allow.
        /// </summary>
        private void UpdatePricingMods(TormeVex.Quotation.clsLineItem oLI
                                        , SqlConnection pplusConn, long? LineItemIDInt, DateTime quoteLastModified)
        {
            // Deleting first means modifiers dropped from the collection vanish and ModOrder
            // restarts at zero; an empty PricingModifiers leaves the line item with no rows.
            DeleteLineItemPriceMods(oLI.LineItemID, pplusConn, LineItemIDInt);

            string sSQL = string.Empty;

            // This key choice and the parameter branch inside the loop both test
            // LineItemIDInt.HasValue, so the SQL text and the parameters added always match.
            if (!LineItemIDInt.HasValue)
            {
                sSQL = "INSERT LineItemPriceMods (ID,LineItemID,ModName,ModValue,ModVisible,ModOrder,Custom,[OverRide],OriginalValue,ModItemNumber,ModQuantity,ModOverrideType,SequenceID,Grouper,QuoteLastModified) ";
                sSQL += "VALUES (@ID,@LineItemID,@ModName,@ModValue,@ModVisible,@ModOrder,@Custom,@OverRide,@OriginalValue,@ModItemNumber,@ModQuantity,@ModOverrideType,@SequenceID,@Grouper,@QuoteLastModified)";
            }
            else
            {
                sSQL = "INSERT LineItemPriceMods (LineItemIDInt,ModName,ModValue,ModVisible,ModOrder,Custom,[OverRide],OriginalValue,ModItemNumber,ModQuantity,ModOverrideType,SequenceID,Grouper,QuoteLastModified) ";
                sSQL += "VALUES (@LineItemIDInt,@ModName,@ModValue,@ModVisible,@ModOrder,@Custom,@OverRide,@OriginalValue,@ModItemNumber,@ModQuantity,@ModOverrideType,@SequenceID,@Grouper,@QuoteLastModified)";
            }

            // Becomes ModOrder, the modifier's position in the collection: the first modifier gets
            // 0, the second 1, and so on.
            int intIndex = 0;

            foreach (TormeVex.NameValue.clsNameValueVisible oNV in oLI.PricingModifiers)
            {
                // A fresh command per modifier gives each insert its own parameter set; reusing
                // one command would mean clearing the parameters between rows.
                using (SqlCommand oCmd = new SqlCommand(sSQL, pplusConn))
                {
                    if (LineItemIDInt.HasValue)
                    {
                        oCmd.Parameters.AddWithValue("@LineItemIDInt", LineItemIDInt.Value);
                    }
                    else
                    {
                        // Each Guid-keyed row gets its own new ID; the integer-keyed insert
                        // supplies no ID column.
                        oCmd.Parameters.AddWithValue("@ID", Guid.NewGuid());
                        oCmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                    }

                    oCmd.Parameters.AddWithValue("@ModName", oNV.Name);
                    // Value is converted to a float; a value that cannot be read as a number
                    // throws here, and the rows already inserted for earlier modifiers stay.
                    oCmd.Parameters.AddWithValue("@ModValue", Convert.ToSingle(oNV.Value));
                    oCmd.Parameters.AddWithValue("@ModVisible", oNV.Visible);
                    oCmd.Parameters.AddWithValue("@ModOrder", intIndex);
                    oCmd.Parameters.AddWithValue("@Custom", oNV.Custom);
                    oCmd.Parameters.AddWithValue("@OverRide", oNV.Override);
                    // An empty OriginalValue falls back to the current value: Value "12.5" with
                    // OriginalValue "" stores 12.5 in both columns. OriginalValue must not be
                    // null, since its Length is read.
                    oCmd.Parameters.AddWithValue("@OriginalValue", oNV.OriginalValue.Length > 0 ? Convert.ToSingle(oNV.OriginalValue) : Convert.ToSingle(oNV.Value));
                    // A null or empty item number is stored as SQL NULL, not as an empty string.
                    oCmd.Parameters.AddWithValue("@ModItemNumber", !string.IsNullOrEmpty(oNV.ModItemNumber) ? (object)oNV.ModItemNumber : DBNull.Value);
                    oCmd.Parameters.AddWithValue("@ModQuantity", oNV.ModQuantity);
                    oCmd.Parameters.AddWithValue("@ModOverrideType", (int)oNV.ModOverrideType);
                    // A negative SequenceID means none: -1 is stored as NULL, while 0 and above
                    // are stored as given. The object cast lets both arms of the conditional share
                    // one type.
                    oCmd.Parameters.AddWithValue("@SequenceID", oNV.SequenceID >=0 ? oNV.SequenceID : (object)DBNull.Value);
                    oCmd.Parameters.AddWithValue("@Grouper", !string.IsNullOrEmpty(oNV.Grouper) ? (object)oNV.Grouper : DBNull.Value);
                    // Every row of this save carries the same quote modification stamp.
                    oCmd.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);

                    oCmd.ExecuteNonQuery();
                }
                intIndex++;
            }
        }


        /// <summary>
        /// Same flow as UpdatePricingMods, applied to PricingModifiersCustomer and the
        /// LineItemCustomerPriceMods table, with the same key switch and the same ModOrder
        /// numbering from zero.
        /// </summary>
        private void UpdatePricingModsCustomer(TormeVex.Quotation.clsLineItem oLI
                                                , SqlConnection pplusConn, long? LineItemIDInt, DateTime quoteLastModified)
        {
            // Clears the customer rows first, so the inserts below rebuild the whole set.
            DeleteLineItemCustomerPriceMods(oLI.LineItemID, pplusConn, LineItemIDInt);

            string sSQL = string.Empty;

            if (!LineItemIDInt.HasValue)
            {
                sSQL = "INSERT LineItemCustomerPriceMods (ID,LineItemID,ModName,ModValue,ModVisible,ModOrder,Custom,[OverRide],OriginalValue,ModItemNumber,ModQuantity,ModOverrideType,SequenceID,Grouper,QuoteLastModified)";
                sSQL += "VALUES (@ID,@LineItemID,@ModName,@ModValue,@ModVisible,@ModOrder,@Custom,@OverRide,@OriginalValue,@ModItemNumber,@ModQuantity,@ModOverrideType,@SequenceID,@Grouper,@QuoteLastModified)";
            }
            else
            {
                sSQL = "INSERT LineItemCustomerPriceMods (LineItemIDInt,ModName,ModValue,ModVisible,ModOrder,Custom,[OverRide],OriginalValue,ModItemNumber,ModQuantity,ModOverrideType,SequenceID,Grouper,QuoteLastModified)";
                sSQL += "VALUES (@LineItemIDInt,@ModName,@ModValue,@ModVisible,@ModOrder,@Custom,@OverRide,@OriginalValue,@ModItemNumber,@ModQuantity,@ModOverrideType,@SequenceID,@Grouper,@QuoteLastModified)";
            }

            int intIndex = 0;

            foreach (TormeVex.NameValue.clsNameValueVisible oNV in oLI.PricingModifiersCustomer)
            {
                using (SqlCommand oCmd = new SqlCommand(sSQL, pplusConn))
                {
                    if (LineItemIDInt.HasValue)
                    {
                        oCmd.Parameters.AddWithValue("@LineItemIDInt", LineItemIDInt.Value);
                    }
                    else
                    {
                        oCmd.Parameters.AddWithValue("@ID", Guid.NewGuid());
                        oCmd.Parameters.AddWithValue("@LineItemID", oLI.LineItemID);
                    }
                    oCmd.Parameters.AddWithValue("@ModName", oNV.Name);
                    oCmd.Parameters.AddWithValue("@ModValue", Convert.ToSingle(oNV.Value));
                    oCmd.Parameters.AddWithValue("@ModVisible", oNV.Visible);
                    oCmd.Parameters.AddWithValue("@ModOrder", intIndex);
                    oCmd.Parameters.AddWithValue("@Custom", oNV.Custom);
                    oCmd.Parameters.AddWithValue("@OverRide", oNV.Override);
                    // As above, an empty OriginalValue falls back to the current value.
                    oCmd.Parameters.AddWithValue("@OriginalValue", oNV.OriginalValue.Length > 0 ? Convert.ToSingle(oNV.OriginalValue) : Convert.ToSingle(oNV.Value));
                    oCmd.Parameters.AddWithValue("@ModItemNumber", !string.IsNullOrEmpty(oNV.ModItemNumber) ? (object)oNV.ModItemNumber : DBNull.Value);
                    oCmd.Parameters.AddWithValue("@ModQuantity", oNV.ModQuantity);
                    oCmd.Parameters.AddWithValue("@ModOverrideType", (int)oNV.ModOverrideType);
                    oCmd.Parameters.AddWithValue("@SequenceID", oNV.SequenceID >= 0 ? oNV.SequenceID : (object)DBNull.Value);
                    oCmd.Parameters.AddWithValue("@Grouper", !string.IsNullOrEmpty(oNV.Grouper) ? (object)oNV.Grouper : DBNull.Value);
                    oCmd.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);

                    oCmd.ExecuteNonQuery();
                }
                intIndex++;
            }
        }

        /// <summary>
        /// Removes the line item's pricing modifier rows by whichever key is in use: the Guid
        /// LineItemID when LineItemIDInt is null, otherwise the integer column. It must use the
        /// same key as the inserts that follow it in UpdatePricingMods.
        /// </summary>
        private void DeleteLineItemPriceMods(Guid LineItemID, SqlConnection pplusConn, long? LineItemIDInt)
        {

            SqlCommand cmd = new SqlCommand();
            cmd.Connection = pplusConn;
            cmd.CommandType = CommandType.Text;

            cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
            if (!LineItemIDInt.HasValue)
            {
                cmd.CommandText = "DELETE FROM LineItemPriceMods WHERE LineItemID = @Line";
                // The Guid key is sent as a typed UniqueIdentifier parameter.
                cmd.Parameters.Add("@Line", SqlDbType.UniqueIdentifier).Value = LineItemID;
            }
            else 
            {
                cmd.CommandText = "DELETE FROM LineItemPriceMods WHERE LineItemIDInt = @Line";
                cmd.Parameters.AddWithValue("@Line", LineItemIDInt);
            }

            cmd.ExecuteNonQuery();
        }

    

        /// <summary>
        /// Runs a stored procedure keyed only by the Guid line item ID; this delete has no
        /// integer-key path.
        /// </summary>
        private void DeleteLineItemCostMods(Guid LineItemID, SqlConnection pplusConn)
        {
            SqlCommand cmd = new SqlCommand("dbo.DeleteLineItemCostMods", pplusConn);
            cmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
            cmd.CommandType = CommandType.StoredProcedure;
            cmd.Parameters.AddWithValue("@LineItemID", LineItemID);
            cmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Customer-side counterpart of DeleteLineItemPriceMods; the SQL text and the parameter are
        /// chosen by two matching HasValue tests.
        /// </summary>
        private void DeleteLineItemCustomerPriceMods(Guid LineItemID, SqlConnection pplusConn, long? LineItemIDInt)
        {
            string strCmd = string.Empty;

            if (!LineItemIDInt.HasValue)
            {
                strCmd = "DELETE FROM LineItemCustomerPriceMods WHERE LineItemID = @Line";
            }
            else
            {
                strCmd = "DELETE FROM LineItemCustomerPriceMods WHERE LineItemIDInt = @Line";
            }

            SqlCommand oCmd = new SqlCommand(strCmd, pplusConn);
            oCmd.CommandType = CommandType.Text;
            oCmd.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
            if (!LineItemIDInt.HasValue)
            {
                oCmd.Parameters.Add("@Line", SqlDbType.UniqueIdentifier).Value = LineItemID;
            }
            else
            {
                oCmd.Parameters.AddWithValue("@Line", LineItemIDInt.Value);
            }
            oCmd.ExecuteNonQuery();
        }

        /// <summary>
        /// Convenience overload that drops the quote history ID it gets back.
        /// </summary>
        public override bool EditQuote(clsQuotation oQD, bool DeleteMissingLines)
        {
            Guid tmpQuoteHistoryID = Guid.Empty;
            return EditQuote(oQD, DeleteMissingLines, out tmpQuoteHistoryID);
        }

        public override bool EditQuote(clsQuotation oQD, bool DeleteMissingLines, out Guid quoteHistoryID)
        {
            return EditQuote(oQD, out quoteHistoryID);
        }

        public override bool EditQuote(clsQuotation oQD)
        {
            Guid tmpQuoteHistoryID = Guid.Empty;
            return EditQuote(oQD, out tmpQuoteHistoryID);
        }

        public override bool EditQuote(clsQuotation oQD, out Guid quoteHistoryID)
        {
            return this.EditQuote(oQD, overrideHistoryAction: null, quoteHistoryID: out quoteHistoryID);
        }

        /// <summary>
        /// All EditQuote overloads end here. Saving is delegated to AddSmartQuote, and its
        /// related-data flag and date outputs are discarded. The method returns true whenever
        /// AddSmartQuote returns, so failures reach callers only as exceptions.
        /// </summary>
        public bool EditQuote(clsQuotation oQD, HistoryAction? overrideHistoryAction, out Guid quoteHistoryID)
        {
            bool couldHaveRelatedDataInOtherQuotes;
            DateTime quoteDateCreated;
            DateTime quoteLastModified;

            AddSmartQuote(oQD, overrideHistoryAction, out quoteHistoryID, out couldHaveRelatedDataInOtherQuotes, out quoteDateCreated, out quoteLastModified);

            return true;
        }

        private void SetInsertCommandFromParameters(string tableName, SqlCommand command)
        {
            const string prefix = "INSERT INTO [";
            const string columnsEnd = "] (";
            const string valuesEnd = ") VALUES (";
            const string suffix = ")";

            // Computes the exact length of the text. For T with @A and @Bc: 28 fixed, plus 3 and 5
            // for the names, 4 brackets and 2 commas, which gives 42. That is exactly the length
            // of the text built below.
            int capacity = prefix.Length + columnsEnd.Length + valuesEnd.Length + suffix.Length + tableName.Length;
            foreach (SqlParameter parameter in command.Parameters)
            {
                capacity += parameter.ParameterName.Length; // columns
                capacity += parameter.ParameterName.Length - 1; // values
            }
            capacity += command.Parameters.Count * 2; // [ ]
            capacity += (command.Parameters.Count * 2) - 2; // commas

            // Maximum capacity equals the computed capacity, so any text longer than predicted
            // throws on Append. With no parameters the comma term goes negative and the count
            // comes out too small, so at least one parameter is needed.
            var commandText = new StringBuilder(capacity, capacity);

            commandText.Append(prefix).Append(tableName).Append(columnsEnd);
            var first = true;
            foreach (SqlParameter parameter in command.Parameters)
            {
                // A comma goes before every column except the first.
                if (first) first = false; else commandText.Append(',');

                // Skips the leading '@' by appending the name from index 1.
                commandText.Append('[').Append(parameter.ParameterName, 1, parameter.ParameterName.Length - 1).Append(']');
            }
            commandText.Append(valuesEnd);
            first = true;
            foreach (SqlParameter parameter in command.Parameters)
            {
                if (first) first = false; else commandText.Append(',');

                commandText.Append(parameter.ParameterName);
            }
            commandText.Append(suffix);

            command.CommandText = commandText.ToString();
            command.CommandType = CommandType.Text;
        }

        private void SetUpdateCommandFromParameters(string tableName, SqlCommand command, SqlParameter key)
        {
            const string prefix = "UPDATE [";
            const string setEnd = "] SET ";
            const string whereEnd = " WHERE ";

            // Trace for the example: 22 fixed, plus 5 for @ID and 9 for @Name, plus 6 for brackets
            // and "=", plus 0 commas, which gives 42. That matches the text exactly. With n
            // parameters, n-2 commas separate the n-1 assignments.
            int capacity = prefix.Length + setEnd.Length + whereEnd.Length + tableName.Length;
            foreach (SqlParameter parameter in command.Parameters)
            {
                capacity += parameter.ParameterName.Length; // columns
                capacity += parameter.ParameterName.Length - 1; // values
            }
            capacity += command.Parameters.Count * 3; // [ ]=
            capacity += command.Parameters.Count - 2; // commas

            var commandText = new StringBuilder(capacity, capacity);

            commandText.Append(prefix).Append(tableName).Append(setEnd);
            var first = true;
            foreach (SqlParameter parameter in command.Parameters)
            {
                // The key parameter is left out of SET and emitted only in the WHERE clause.
                if (parameter != key)
                {
                    if (first) first = false; else commandText.Append(',');
                    commandText.Append('[').Append(parameter.ParameterName, 1, parameter.ParameterName.Length - 1).Append("]=").Append(parameter.ParameterName);
                }
            }
            commandText.Append(whereEnd);
            commandText.Append('[').Append(key.ParameterName, 1, key.ParameterName.Length - 1).Append("]=").Append(key.ParameterName);

            command.CommandText = commandText.ToString();
            command.CommandType = CommandType.Text;
        }

        /// <summary>
        /// Returns the decompressed history XML of a line item master. It returns null when the
        /// procedure yields no row or a NULL first column.
        /// </summary>
        private string LoadLineItemMasterHistoryXML(Guid lineItemMasterID, SqlConnection pplusConn)
        {
            string retVal = null;
            SqlCommand command = new SqlCommand("GetLineItemMasterHistoryXML", pplusConn);
            command.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
            command.CommandType = CommandType.StoredProcedure;
            command.Parameters.AddWithValue("@ID", lineItemMasterID);
            SqlDataReader reader = command.ExecuteReader();
            if (reader.Read() && !reader.IsDBNull(0))
            {
                retVal = Zip.UnZipData((byte[])reader[0]);
            }
            reader.Close();
            return retVal;
        }

        /// <summary>
        /// Three cases. A stored blob is decompressed and returned. With no blob and a stub-like
        /// quote, the result is null and nothing is saved. Otherwise the full quote is loaded, its
        /// history XML is built and saved compressed, so the next call takes the first path.
        /// </summary>
        private string LoadOrCreateQuoteHistoryXML(Guid quoteID, QuoteExistingData existingData, SqlConnection conn)
        {
            string quoteHistoryXML;
            if (existingData.HistoryXMLComp == null)
            {
                if (existingData.QuoteSeemsLikeStub)
                {
                    quoteHistoryXML = null;
                }
                else
                {
                    clsQuotation quote = new clsQuotation();
                    quote.QuotationID = quoteID;
                    LoadQuote(ref quote);
                    HistoryXMLCreation creation = new HistoryXMLCreation(this, base.AppConfig);
                    quoteHistoryXML = creation.CreateQuoteHistoryXML(quote).GetSerialization();
                    SaveQuoteHistoryXML(quoteID, quoteHistoryXML, conn);
                }
            }
            else
            {
                quoteHistoryXML = Zip.UnZipData(existingData.HistoryXMLComp);
            }
            return quoteHistoryXML;
        }

        /// <summary>
        /// Same load-or-create pattern for a line item master, but with no stub check: a missing
        /// blob always leads to loading the master, building its history XML and saving it.
        /// </summary>
        private string LoadOrCreateLIMHistoryXML(Guid lineItemMasterID, byte[] historyXMLComp, SqlConnection conn)
        {
            string limHistoryXML = null;
            if (historyXMLComp == null)
            {
                clsLineItemMaster lineItemMaster = new clsLineItemMaster();
                lineItemMaster.LineItemMasterID = lineItemMasterID;
                this.LoadLineItemMaster(ref lineItemMaster);
                HistoryXMLCreation creation = new HistoryXMLCreation(this, base.AppConfig);
                limHistoryXML = creation.CreateLineItemMasterHistoryXML(lineItemMaster).GetSerialization();
                this.SaveLineItemMasterHistoryXML(lineItemMasterID, limHistoryXML, conn);
            }
            else
            {
                limHistoryXML = Zip.UnZipData(historyXMLComp);
            }
            return limHistoryXML;
        }

        /// <summary>
        /// Stores the XML compressed with Zip.ZipData; the load methods read it back with
        /// Zip.UnZipData.
        /// </summary>
        private void SaveLineItemMasterHistoryXML(Guid lineItemMasterID, string lineItemMasterHistoryXML, SqlConnection pplusConn)
        {
            SqlCommand command = new SqlCommand("UpdateLineItemMasterXMLComp", pplusConn);
            command.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
            command.CommandType = CommandType.StoredProcedure;
            command.Parameters.AddWithValue("@ID", lineItemMasterID);
            command.Parameters.AddWithValue("@HistoryXMLComp", Zip.ZipData(lineItemMasterHistoryXML));
            command.ExecuteNonQuery();
        }

        /// <summary>
        /// Quote-level counterpart of SaveLineItemMasterHistoryXML, compressed the same way.
        /// </summary>
        private void SaveQuoteHistoryXML(Guid quoteID, string quoteHistoryXML, SqlConnection pplusConn)
        {
            SqlCommand command = new SqlCommand("UpdateQuoteHistoryXMLComp", pplusConn);
            command.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
            command.CommandType = CommandType.StoredProcedure;
            command.Parameters.AddWithValue("@ID", quoteID);
            command.Parameters.AddWithValue("@HistoryXMLComp", Zip.ZipData(quoteHistoryXML));
            command.ExecuteNonQuery();

        }

        /// <summary>
        /// Deletes one setup charge and its line item links. When conn is null, it opens its own
        /// connection and closes it in finally; a connection passed in is left open.
        /// </summary>
        private void DeleteSetupCharge(Guid SetupChargeID, SqlConnection conn)
        {
            bool bOnwer = false;

            try
            {
                if (conn == null)
                {
                    bOnwer = true;

                    conn = new SqlConnection(sDataBaseLocation);
                    conn.Open();
                }

                // Delete the SetupChargeToLineItems
                SqlCommand cmd = new SqlCommand("delete from QuoteSetupChargesToLineItems where setupchargeid = @SetupChargeID", conn);
                SqlParameter param = new SqlParameter("@SetupChargeID", System.Data.SqlDbType.UniqueIdentifier);
                param.Value = SetupChargeID;
                cmd.Parameters.Add(param);
                // Link rows are removed before the charge row, so no link is left naming a deleted
                // charge.
                cmd.ExecuteNonQuery();

                // Delete the SetupCharge record
                cmd = new SqlCommand("delete from QuoteSetupCharges where setupchargeid = @SetupChargeID", conn);
                param = new SqlParameter("@SetupChargeID", System.Data.SqlDbType.UniqueIdentifier);
                param.Value = SetupChargeID;
                cmd.Parameters.Add(param);
                cmd.ExecuteNonQuery();
            }
            finally
            {
                if (bOnwer)
                    conn.Close();
            }
        }

        /// <summary>
        /// Runs a fixed series of savers on one connection. Notes and workflow info receive
        /// existingData.NewQuoteLastModified. Workflow info is written only when flagged
        /// SaveRequired. Touch quote line groups are saved only for ABTest or ExhibitProduction
        /// quotes, product categories whenever a touch quote exists, and A/B test codes only for a
        /// non-empty list.
        /// </summary>
        private void SaveQuoteSchemaIndependentFunctions(clsQuotation oQD, SqlConnection pplusConn, QuoteExistingData existingData)
        {
            SaveQuoteProductGroupDates(oQD, pplusConn);
            SaveQuoteSpecialOrderAttachment(oQD, pplusConn);
            m_oResourceSchedulingDataAccess.SaveQuoteNotes(oQD.QuotationID, oQD.Notes, pplusConn, existingData.NewQuoteLastModified);
            SaveDealerVendorQuotes(oQD, pplusConn);
            SaveQuoteAttachments(oQD, pplusConn);
            if (oQD.QuoteWFInfo.SaveRequired)
            {
                SaveQuoteWFInfo(oQD.QuoteWFInfo, false, pplusConn, existingData.NewQuoteLastModified);
            }
            SaveQuotePayments(oQD.QuotationID, oQD.QuotePayments, pplusConn);
            SaveQuoteInsuranceCharges(oQD, pplusConn);
            SaveCustomOrderVerificationFields(oQD, pplusConn);
            SaveQuoteDiscounts(oQD, pplusConn);
            SaveQuoteDiscountCalculatedValues(oQD, pplusConn);

            if (oQD.TouchQuote != null && (oQD.TouchQuote.QuoteType == TabletQuoteType.ABTest || oQD.TouchQuote.QuoteType == TabletQuoteType.ExhibitProduction))
            {
                SaveTouchQuoteLineGroups(oQD, pplusConn);
            }

            SaveAssociatedProductGroups(oQD, pplusConn);
            if (oQD.TouchQuote != null)
                SaveTouchQuoteProductCategories(oQD.QuotationID, oQD.TouchQuote.ProductCategories, pplusConn);

            if (oQD.TestCodes != null && oQD.TestCodes.Count > 0)
                SaveABTestCodes(oQD.QuotationID, oQD.TestCodes, pplusConn);
        }

        /// <summary>
        /// Writes the quote's project when it is new or when the current user can write to it. An
        /// existing project that nobody holds is locked for the write and unlocked afterwards.
        /// </summary>
        private void SaveProjectInfo(clsQuotation quoteData, SqlConnection pplusConn)
        {

            if (quoteData == null || quoteData.ProjectInfo == null) return;
            bool newProject = false;
            bool checkedOut = false;
            DateTime lastServerUpdate = DateTime.MinValue;

            // Determine project status
            LockReason currentStatus = LockReason.Archived;
            LockReason Locker = LockReason.Unknown;

            ProjectData thisProject = quoteData.ProjectInfo;
            bool hasOpportunity = false;
            // What counts as having a project depends on configuration. With project-level
            // opportunity data, it needs an OpportunityID that is non-empty and not "-1";
            // otherwise it needs a non-empty ProjectName.
            if (this.AppConfig != null && this.AppConfig.ProjectLevelDataForOpportunities)
            {
                hasOpportunity = !string.IsNullOrEmpty(thisProject.OpportunityID) && thisProject.OpportunityID != "-1";
            }
            else
            {
                hasOpportunity = !string.IsNullOrEmpty(thisProject.ProjectName);
            }

            // ProjectID -1 marks an unsaved project. A lookup result below zero means no match, so
            // the project is inserted; otherwise the found ID is copied onto both the project and
            // the quote.
            if ((thisProject.ProjectID == -1) && (hasOpportunity))
            {

                int iProjectID = GetProjectID(thisProject.ProjectName, thisProject.OpportunityID, this.AppConfig != null? this.AppConfig.ProjectLevelDataForOpportunities:false);
                if (iProjectID < 0) //Insert
                {
                    newProject = true;
                }
                else //Update
                {
                    thisProject.ProjectID = iProjectID;
                    quoteData.ProjectID = iProjectID;
                }
            }
            else if (!newProject)
            {
                // A quote still without a project ID takes the project's ID.
                if (quoteData.ProjectID < 0)
                {
                    quoteData.ProjectID = thisProject.ProjectID;
                }
            }

            // Check to see if you can write to the project
            if (!newProject)
            {
                // Writable when checked out, or when the lock is Personal and Locker comes back
                // Unknown. A new project skips this check and keeps status Archived.
                currentStatus = GetProjectLock(thisProject.ProjectID, UserID, false, out Locker, pplusConn);
                checkedOut = ((currentStatus == LockReason.CheckedOut) ||
                    ((currentStatus == LockReason.Personal) && (Locker == LockReason.Unknown)));
            }

            // Write the project
            if ((newProject) || (checkedOut))
            {
                int newProjectId;
                lastServerUpdate = quoteData.LastServerUpdate;
                // A missing server update time is replaced with the local current time.
                if (lastServerUpdate == DateTime.MinValue)
                {
                    lastServerUpdate = DateTime.Now;
                }

                // Only a successful save updates the ID and timestamp; the quote's ProjectID is
                // overwritten only for a new project.
                if (this.AddOrSaveProject(thisProject, out newProjectId, lastServerUpdate, pplusConn))
                {
                    thisProject.ProjectID = newProjectId;
                    thisProject.LastServerUpdate = lastServerUpdate;
                    //  If this is an existing quote that has changed projects, update the quotation table
                    if (newProject)
                    {
                        quoteData.ProjectID = thisProject.ProjectID;
                    }
                }
            }
            // Clean up locks
            if (currentStatus == LockReason.CheckedOut || currentStatus == LockReason.Personal)
            {
                // You Locked it, so clean up
                if (Locker == LockReason.Unknown)
                {
                    UnlockProject(thisProject.ProjectID, pplusConn);
                }
            }
        }

        /// <summary>
        /// Save insurance rate IDs associated with a quote
        /// </summary>
        /// <param name="QuoteData">The quote whose insurance charges are saved.</param>
        /// <param name="pplusConn">An open connection to the database.</param>
        public void SaveQuoteInsuranceCharges(clsQuotation QuoteData, SqlConnection pplusConn)
        {
            if (QuoteData == null ||
                QuoteData.InsuranceCharges == null)
            {
                //Noting to save
                return;
            }

            // Works on a clone, so removing matched charges leaves the quote's own list unchanged.
            // Whatever remains after the row pass gets inserted.
            InsuranceChargeList existingCharges = QuoteData.InsuranceCharges.Clone();

            using (SqlDataAdapter adapter = new SqlDataAdapter())
            {
                // define the sql command to retrieve the quote insurance charges
                adapter.SelectCommand = new SqlCommand("Select * from QuoteInsuranceCharges where QuoteID = @QuoteID", pplusConn);

                SqlParameter param = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                param.Value = QuoteData.QuotationID;
                adapter.SelectCommand.Parameters.Add(param);

                // The command builder generates the INSERT, UPDATE and DELETE used by
                // adapter.Update from the SELECT, which needs a key or unique column in
                // QuoteInsuranceCharges.
                using (SqlCommandBuilder builder = new SqlCommandBuilder(adapter))
                {
                    using (DataTable table = new DataTable())
                    {
                        adapter.Fill(table);

                        // update each subrecord
                        foreach (DataRow row in table.Rows)
                        {
                            // Rows are matched by ChargeID. A matched charge is removed from the
                            // clone, so a second row with the same ChargeID finds nothing and is
                            // deleted.
                            InsuranceCharge charge = existingCharges.Find(chargeData => { return chargeData.ChargeID == Convert.ToInt32(row["ChargeID"]); });
                            if (charge != null)
                            {
                                charge.FillData(row);
                                existingCharges.Remove(charge);
                            }
                            else
                            {
                                // Only marks the row deleted; the DELETE runs at adapter.Update.
                                row.Delete();
                            }
                        }

                        // add any new values not found in the existing values table
                        foreach (InsuranceCharge charge in existingCharges)
                        {
                            DataRow newrow = table.Rows.Add();
                            // QuoteID is set before the charge fills its own columns.
                            newrow["QuoteID"] = QuoteData.QuotationID;
                            charge.FillData(newrow);
                        }

                        // update the quote subrecord
                        adapter.Update(table);
                    }
                }
            }
        }

        /// <summary>
        /// Reconciles QuoteSetupCharges with alList by charge Name. Matching rows are updated and
        /// their line item links saved. Unmatched rows are deleted at once through
        /// DeleteSetupCharge. Charges with no row are added as new rows, and adapter.Update writes
        /// all row changes at the end. It owns and closes the connection only when conn is null.
        /// </summary>
        public override void SaveSetupCharges(SetupChargeList alList, System.Guid QuoteID, SqlConnection conn)
        {
            bool bOnwer = false;

            try
            {
                // Perform a SELECT * FROM SetupChargeData for this QuoteID
                // if conn is null, bOwner = true and create a new SqlConnection
                if (conn == null)
                {
                    bOnwer = true;

                    conn = new SqlConnection(sDataBaseLocation);
                    conn.Open();
                }
                SqlCommand cmdGetSetupChargeData = new SqlCommand("Select * from QuoteSetupCharges where QuoteID = @QuoteID", conn);

                // set the quoteid for this select
                SqlParameter param = new SqlParameter("@QuoteID", System.Data.SqlDbType.UniqueIdentifier);
                param.Value = QuoteID;
                cmdGetSetupChargeData.Parameters.Add(param);

                // set the command timeout and command type
                cmdGetSetupChargeData.CommandTimeout = RemoteDataAccessSQL.CommandTimeOut;
                cmdGetSetupChargeData.CommandType = CommandType.Text;

                // do the select and create a new dataset object
                SqlDataAdapter dataAdapter = new SqlDataAdapter(cmdGetSetupChargeData);
                DataSet dataSet;
                dataSet = new DataSet();

                // do this so that the primary key is filled in and so I do not have to set it manually.
                SqlCommandBuilder builder = new SqlCommandBuilder(dataAdapter);
                dataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                // fille the dataset with this table
                dataAdapter.Fill(dataSet, "QuoteSetupCharges");

                // Make a copy of the alSetupCharges param
                SetupChargeList alSetupCharges = new SetupChargeList();
                // Charges still in this copy after the row pass have no existing row and are
                // inserted below.
                alSetupCharges.AddRange(alList);

                foreach (DataRow row in dataSet.Tables[0].Rows)
                {
                    // If two rows share a Name, the first consumes the charge and the second is
                    // deleted.
                    if (alSetupCharges.HasCharge(row["Name"].ToString()))
                    {
                        SetupCharge setupCharge = alSetupCharges[row["Name"].ToString()];

                        // Update the existing row with this setup charge
                        FillSetupChargeRow(setupCharge, QuoteID, row);
                        // Remove it from the copy
                        alSetupCharges.Remove(setupCharge);
                        // Save the line items of this setup charge
                        SaveSetupChargeToLineItems(setupCharge.SetupChargeID, setupCharge.LineItems, conn);
                    }
                    else
                    {
                        // Delete this setup charge since it is not
                        // among the charges passed in
                        DeleteSetupCharge(new Guid(row["SetupChargeID"].ToString()), conn);
                    }
                }

                // Each charge left here gets a new row and its line item links.
                foreach (SetupCharge comp in alSetupCharges)
                {
                    // Charges in the copy that do not exist yet, add them
                    DataRow newRow = dataSet.Tables[0].NewRow();
                    FillSetupChargeRow(comp, QuoteID, newRow);
                    dataSet.Tables[0].Rows.Add(newRow);
                    // Save the line items of this setup charge
                    SaveSetupChargeToLineItems(comp.SetupChargeID, comp.LineItems, conn);
                }

                // Save Setup Charge Data to Database
                dataAdapter.Update(dataSet, "QuoteSetupCharges");
            }
            finally
            {
                // Only a connection opened here is closed; a caller's connection stays open.
                if (bOnwer)
                {
                    conn.Close();
                }
            }
        }
        #endregion
    }
}
