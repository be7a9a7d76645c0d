using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Data.SqlTypes;
using System.Reflection;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// The members of the server data access that its pieces call and that no
    /// piece holds: the loaders of the tables beside a quote's and a line's rows, the parameter
    /// fillers of the quote and line saves (one parameter per column, named as the object's
    /// field), and the line item master save the managers call.
    /// </summary>
    public partial class RemoteDataAccessSQL
    {
        /// <summary>Whether unit configurations are stored once per hash code rather than with each line.</summary>
        public bool UseUnitConfigHashing { get; set; } = true;

        /// <summary>The server's EnableCatalogVersionFilteringRules setting, read once and kept in GlobalSettings.</summary>
        public override bool CatalogVersionFilteringRulesEnabled
        {
            get
            {
                GlobalSetting setting;
                if (!GlobalSettings.TryGetValue("EnableCatalogVersionFilteringRules", out setting))
                {
                    using (SqlConnection conn = GetSqlConnection())
                    using (SqlCommand cmd = new SqlCommand("SELECT SettingValue FROM GlobalSettings WHERE SettingName = @SettingName", conn))
                    {
                        cmd.Parameters.AddWithValue("@SettingName", "EnableCatalogVersionFilteringRules");
                        object value = cmd.ExecuteScalar();
                        setting = new GlobalSetting("EnableCatalogVersionFilteringRules", value == null || value == DBNull.Value ? bool.FalseString : Convert.ToBoolean(value).ToString());
                    }
                    GlobalSettings[setting.Name] = setting;
                }
                return bool.Parse(setting.Value);
            }
        }

        /// <summary>Adds a parameter for each simple field of the object (text, number, date, ID, flag or enum) that the command has none for yet.</summary>
        private static void AddFieldParameters(SqlCommand cmd, object source)
        {
            foreach (PropertyInfo property in source.GetType().GetProperties(BindingFlags.Public | BindingFlags.Instance))
            {
                if (!property.CanRead || property.GetIndexParameters().Length != 0 || cmd.Parameters.Contains("@" + property.Name))
                    continue;
                Type type = Nullable.GetUnderlyingType(property.PropertyType) ?? property.PropertyType;
                if (!(type.IsPrimitive || type.IsEnum || type == typeof(string) || type == typeof(decimal) || type == typeof(DateTime) || type == typeof(Guid) || type == typeof(byte[])))
                    continue;
                object value = property.GetValue(source);
                if (value is DateTime date && date < SqlDateTime.MinValue.Value)
                    value = null;
                cmd.Parameters.AddWithValue("@" + property.Name, value == null ? DBNull.Value : (type.IsEnum ? Convert.ToInt32(value) : value));
            }
        }

        /// <summary>
        /// The Quotes columns of the save: the owner the loads read back as the quote's PIT, the
        /// creation date (the server's time on insert, kept on update) and this save's
        /// last-modified stamp, then one parameter per field of the quote.
        /// </summary>
        private void FillQuoteParameters(SqlCommand cmd, clsQuotation quote, QuoteExistingData existingQuote)
        {
            cmd.Parameters.AddWithValue("@UserID", quote.PIT.gUserID);
            cmd.Parameters.AddWithValue("@CreationDate", existingQuote.QuoteExists && existingQuote.CreationDate != DateTime.MinValue ? existingQuote.CreationDate : existingQuote.ServerTime);
            cmd.Parameters.AddWithValue("@QuoteLastModified", existingQuote.NewQuoteLastModified);
            AddFieldParameters(cmd, quote);
        }

        /// <summary>The LineItems columns of the save: one parameter per field of the line.</summary>
        private void FillLineItemParameters(SqlCommand cmd, clsLineItem lineItem, DateTime quoteLastModified, LineItemExistingData priorState)
        {
            AddFieldParameters(cmd, lineItem);
        }

        /// <summary>The LineItemMaster columns the master holds under another name (as the version one load reads them).</summary>
        private static readonly Dictionary<string, string> LineItemMasterColumns = new Dictionary<string, string>
        {
            { "UnitDrawingComp", "SerializedDrawingPrimesNative" }, { "SpecialUnitDrawingComp", "SpecialUnitDrawingNative" },
            { "HashCodeNoLineItemNumbers", "HashCodeNoLineNumbers" }, { "TotalPrice", "Price" }, { "MasterName", "LineItemMasterName" },
            { "PKVersion", "ProductKnowledgeVer" }, { "LineNumber", "Number" }, { "FromQuoteTemplate", "isFromQuoteTemplate" },
            { "UnitConfigHashCode", "UnitConfigurationHashCode" }, { "UnitConfigHashCodeCheckDigit", "UnitConfigurationHashCheckDigit" },
            { "UnitDrawingHashCodeCheckDigit", "UnitDrawingHashCheckDigit" }, { "CanceledTiny", "CanceledValue" }
        };

        /// <summary>Fills the master from its LineItemMaster row; the drawing needs loading from its hash when the row holds none.</summary>
        private void FillLineItemMasterObject(clsLineItemMaster lineItemMaster, IDataRecord row, ref bool loadUnitDrawing)
        {
            ModelData.Fill(lineItemMaster, row);
            DataTable renamed = new DataTable();
            List<object> values = new List<object>();
            for (int i = 0; i < row.FieldCount; i++)
            {
                string property;
                if (row.IsDBNull(i))
                    continue;
                if (LineItemMasterColumns.TryGetValue(row.GetName(i), out property))
                {
                    renamed.Columns.Add(property, row.GetFieldType(i));
                    values.Add(row.GetValue(i));
                }
                else if (row.GetName(i) == "DealerVendorID")
                    lineItemMaster.DealerVendor.VendorID = Convert.ToInt32(row[i]);
                else if (row.GetName(i) == "DealerVendorQuoteID")
                    lineItemMaster.DealerVendor.QuoteID = (Guid)row[i];
                else if (row.GetName(i) == "ReportValues")
                    lineItemMaster.ReportValues.LoadBinarySerialization(Zip.UnZipDataByte((byte[])row[i]));
            }
            ModelData.Fill(lineItemMaster, renamed.Rows.Add(values.ToArray()));
            lineItemMaster.OriginalLineItemMasterID = lineItemMaster.LineItemMasterID;
            lineItemMaster.OrigNumber = lineItemMaster.Number;
            lineItemMaster.OriginalUnitConfigurationHashCode = lineItemMaster.UnitConfigurationHashCode;
            loadUnitDrawing = lineItemMaster.SerializedDrawingPrimesNative == null;
        }

        /// <summary>Loads the master's line items (from its LineItems rows, in line number order) with their related tables; child lines come with their parents.</summary>
        private void LoadAllLineItemsForMaster(Guid lineItemMasterID, clsLineItemMaster lineItemMaster, QuoteRowSchemaVersions version, LineLoadingOptions loadingOptions, SqlConnection conn)
        {
            List<clsLineItem> lines = new List<clsLineItem>();
            using (SqlCommand cmd = new SqlCommand("SELECT * FROM LineItems WHERE LineItemMasterID = @LineItemMasterID AND ParentLineItemID IS NULL ORDER BY LineNumber", conn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        clsLineItem line = new clsLineItem();
                        ModelData.Fill(line, reader);
                        lines.Add(line);
                    }
                }
            }
            foreach (clsLineItem line in lines)
            {
                LoadLineItem(line, version, conn, LineItemTables.None, loadingOptions);
                lineItemMaster.LineItems.Add(line);
            }
        }

        /// <summary>The version one line row has no tables beside it: the row is the whole line (the columns the line names otherwise under its names).</summary>
        private void LoadLineItemSchemaVersionOne(clsLineItem lineItem, SqlConnection conn, LineItemTables tablesInUse, LineLoadingOptions loadingOptions)
        {
            using (SqlCommand cmd = new SqlCommand("SELECT *, LineNumber AS Number, UnitDrawingComp AS SerializedDrawingPrimesNative, UnitDrawingHashCodeCheckDigit AS UnitDrawingHashCheckDigit, CanceledTiny AS Canceled FROM LineItems WHERE LineItemID = @LineItemID", conn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.Parameters.AddWithValue("@LineItemID", lineItem.LineItemID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                        ModelData.Fill(lineItem, reader);
                }
            }
        }

        /// <summary>Deletes the master's line items, except those kept.</summary>
        private void DeleteLineItemsForMaster(Guid lineItemMasterID, ICollection<Guid> keepLineItemIDs, SqlTransaction transaction, SqlConnection conn)
        {
            using (SqlCommand cmd = new SqlCommand("SELECT LineItemID FROM LineItems WHERE LineItemMasterID = @LineItemMasterID", conn, transaction))
            {
                cmd.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);
                List<Guid> delete = new List<Guid>();
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        if (keepLineItemIDs == null || !keepLineItemIDs.Contains(reader.GetGuid(0)))
                            delete.Add(reader.GetGuid(0));
                    }
                }
                cmd.CommandText = "DELETE FROM LineItems WHERE LineItemID = @LineItemID";
                cmd.Parameters.Clear();
                SqlParameter id = cmd.Parameters.Add("@LineItemID", SqlDbType.UniqueIdentifier);
                foreach (Guid lineItemID in delete)
                {
                    id.Value = lineItemID;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>Fills the object from the row of the table for the key, when there is one.</summary>
        private void LoadRow(object target, string table, string keyColumn, Guid key, SqlConnection conn, string columns = "*")
        {
            using (SqlCommand cmd = new SqlCommand("SELECT " + columns + " FROM " + table + " WHERE " + keyColumn + " = @Key", conn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.Parameters.AddWithValue("@Key", key);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    if (reader.Read())
                        ModelData.Fill(target, reader);
                }
            }
        }

        private void LoadQuoteProductGroupDates(clsQuotation quote, SqlConnection conn)
        {
            LoadRow(quote, "QuoteDates", "QuoteID", quote.QuotationID, conn);
        }

        private void LoadLineItemProductGroupDates(clsLineItem lineItem, SqlConnection conn)
        {
            LoadRow(lineItem, "LineItemDates", "LineItemID", lineItem.LineItemID, conn);
        }

        private void LoadLineItemsTaxes(clsLineItem lineItem, SqlConnection conn)
        {
            LoadRow(lineItem, "LineItemsTaxes", "LineItemID", lineItem.LineItemID, conn, "*, SurtaxAmount AS TotalSurtaxAmt");
        }

        /// <summary>The attachments SaveQuoteSpecialOrderAttachment wrote (QuoteSpecialOrderAttachment).</summary>
        private void LoadQuoteSpecialOrderAttachment(clsQuotation quote, SqlConnection conn)
        {
            string[] names;
            quote.SpecialOrderAttachmentDataMulti = LoadAttachments("QuoteSpecialOrderAttachment", "QuoteID", quote.QuotationID, conn, out names);
        }

        /// <summary>The attachments SaveLineItemSpecialOrderAttachment wrote (LineItemsSpecialOrderAttachment).</summary>
        private void LoadLineItemSpecialOrderAttachment(clsLineItem lineItem, SqlConnection conn)
        {
            string[] names;
            lineItem.SpecialOrderAttachmentDataMulti = LoadAttachments("LineItemsSpecialOrderAttachment", "LineItemID", lineItem.LineItemID, conn, out names);
            lineItem.SpecialOrderAttachmentFileNameMulti = names;
        }

        /// <summary>The attachments' data, and their file names (which the saves take the rows from).</summary>
        private byte[][] LoadAttachments(string table, string keyColumn, Guid key, SqlConnection conn, out string[] fileNames)
        {
            List<byte[]> attachments = new List<byte[]>();
            List<string> names = new List<string>();
            using (SqlCommand cmd = new SqlCommand("SELECT SpecialOrderAttachmentData, SpecialOrderAttachmentFileName FROM " + table + " WHERE " + keyColumn + " = @Key", conn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.Parameters.AddWithValue("@Key", key);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        attachments.Add(reader.IsDBNull(0) ? new byte[0] : (byte[])reader[0]);
                        names.Add(reader.IsDBNull(1) ? string.Empty : reader.GetString(1));
                    }
                }
            }
            fileNames = names.ToArray();
            return attachments.ToArray();
        }

        /// <summary>The vendor quotes SaveDealerVendorQuotes wrote (DealerVendorQuotes).</summary>
        private void LoadDealerVendorQuotes(clsQuotation quote, SqlConnection conn)
        {
            quote.DealerVendors = LoadDealerVendors(quote.QuotationID, conn);
        }

        private List<LineItemMasterDealerVendor> LoadDealerVendors(Guid quoteID, SqlConnection conn)
        {
            List<LineItemMasterDealerVendor> vendors = new List<LineItemMasterDealerVendor>();
            // The columns as SaveDealerVendorQuotes writes them (QuoteID is the quote's own).
            using (SqlCommand cmd = new SqlCommand("SELECT DealerVendorID AS VendorID, DealerVendorQuoteNumber AS QuoteNumber, DealerVendorQuoteID AS QuoteID, LineItemCount, VendorQuoteStatus, ErrorMessage, QuoteXML FROM DealerVendorQuotes WHERE QuoteID = @QuoteID", conn))
            {
                cmd.CommandTimeout = CommandTimeOut;
                cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        LineItemMasterDealerVendor vendor = new LineItemMasterDealerVendor();
                        ModelData.Fill(vendor, reader);
                        if (!reader.IsDBNull(6))
                            vendor.QuoteXML = Zip.UnZipData((byte[])reader[6]);
                        vendors.Add(vendor);
                    }
                }
            }
            return vendors;
        }

        /// <summary>The search result's vendor quotes, as the quote's.</summary>
        private void LoadDealerVendorQuotesForSearch(QuoteSearchResult quote, SqlConnection conn)
        {
            quote.DealerVendors = LoadDealerVendors(quote.QuotationID, conn);
        }

        /// <summary>The names of the vendors of the search result's vendor quotes that are not on this server (DealerVendors).</summary>
        private void LoadNonFENMEROVendorInfo(QuoteSearchResult quote, SqlConnection conn)
        {
            List<string> names = new List<string>();
            foreach (LineItemMasterDealerVendor vendor in quote.DealerVendors)
            {
                string name = GetDealerVendorName(vendor.VendorID);
                if (!string.IsNullOrEmpty(name) && !names.Contains(name))
                    names.Add(name);
            }
            quote.NonFENMEROVendorNames = string.Join(", ", names);
        }

        /// <summary>
        /// Replaces the line's applied promotions with its current ones, keyed by the line's integer ID
        /// (as LoadLineItemPromotions reads them back, with their unit counts); as the left-out copy
        /// of this member does it, within the connection.
        /// </summary>
        private void UpdateLineItemPromotions(clsLineItem lineItem, SqlConnection conn, long? lineItemIDInt)
        {
            if (lineItem.AppliedPromotions.Count == 0 && !lineItemIDInt.HasValue)
                return;
            if (!lineItemIDInt.HasValue)
                throw new NullReferenceException("Line item promotions require that the LineItems table be updated to use LineItemIDInt values.");
            using (SqlCommand cmd = new SqlCommand("dbo.DeleteLineItemPromotions", conn) { CommandType = CommandType.StoredProcedure, CommandTimeout = CommandTimeOut })
            {
                cmd.Parameters.AddWithValue("@LineItemIDInt", lineItemIDInt);
                cmd.ExecuteNonQuery();
                cmd.CommandText = "dbo.AddLineItemPromotion";
                SqlParameter promotion = cmd.Parameters.Add("@PromotionID", SqlDbType.Int);
                SqlParameter qualifying = cmd.Parameters.Add("@QualifyingUnitCount", SqlDbType.Int);
                SqlParameter applied = cmd.Parameters.Add("@AppliedUnitCount", SqlDbType.Int);
                foreach (AppliedPromotion promo in lineItem.AppliedPromotions)
                {
                    promotion.Value = promo.PromotionID;
                    qualifying.Value = promo.QualifyingUnitCount;
                    applied.Value = promo.AppliedUnitCount;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>Writes the line's EDI string, which LoadEDIString reads back (dbo.SaveLineItemEDIString, as the left-out copy of this member); none leaves the stored one.</summary>
        private void UpdateLineItemCustomerIntegrationData(clsLineItem lineItem, SqlConnection conn, DateTime quoteLastModified)
        {
            if (lineItem == null || string.IsNullOrEmpty(lineItem.EDIString))
                return;
            using (SqlCommand cmd = new SqlCommand("dbo.SaveLineItemEDIString", conn) { CommandType = CommandType.StoredProcedure, CommandTimeout = CommandTimeOut })
            {
                cmd.Parameters.AddWithValue("@LineItemID", lineItem.LineItemID);
                cmd.Parameters.AddWithValue("@EDIString", lineItem.EDIString);
                cmd.Parameters.AddWithValue("@QuoteLastModified", quoteLastModified);
                cmd.ExecuteNonQuery();
            }
        }

        /// <summary>The unit configuration's attributes as the history compares them, zipped.</summary>
        private byte[] GenerateAttributeData(clsLineItemMaster lineItemMaster)
        {
            return Zip.ZipData(new AttributeDisplayData(lineItemMaster, lineItemMaster.GetConfiguratorID(ConfiguratorTypes.Unit), false, false).GetSerialization(true));
        }

        /// <summary>Saves the master within its quote: the quote is loaded, the master put in the place of the one with its ID (or added) and the quote saved.</summary>
        public override bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, bool ForceSaveAllLines, DateTime? quoteLastModified, HistoryAction? overrideHistoryAction, QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion)
        {
            clsQuotation quote = new clsQuotation { QuotationID = QuoteID };
            if (!LoadQuote(ref quote))
                return false;
            int index = quote.LineItemMasters.FindIndex(m => m.LineItemMasterID == oIM.LineItemMasterID);
            if (index >= 0)
                quote.LineItemMasters[index] = oIM;
            else
                quote.AddLineItemMaster(oIM);
            Guid historyID;
            return AddSmartQuote(quote, UserID, out historyID);
        }

        private bool AddSmartLineItemMaster(Guid quoteID, clsLineItemMaster lineItemMaster)
        {
            return AddSmartLineItemMaster(quoteID, lineItemMaster, Guid.Empty, false, null, null, null);
        }

        /// <summary>The users' last update outside a transaction (RemoteDataAccessSQL.SaveReasonCodes.cs, .UpdateConfirmedByForAppointments.cs).</summary>
        private void UpdateUsersLastServerUpdate(SqlConnection conn, bool externalOnly)
        {
            UpdateUsersLastServerUpdate(conn, externalOnly, null);
        }

        /// <summary>The quote's project, loaded only when the quote names one (RemoteDataAccessSQL.GetQuoteNumber.cs).</summary>
        private void LoadProjectData(clsQuotation oQD, SqlConnection oPPlusConn)
        {
            LoadProjectData(oQD, oPPlusConn, false);
        }
    }
}
