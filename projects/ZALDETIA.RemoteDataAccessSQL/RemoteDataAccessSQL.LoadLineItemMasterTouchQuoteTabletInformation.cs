/*
 * Loads and saves the tablet-side quote data for quotes and line item masters, always over a
 * SqlConnection the caller has already opened, except for the public
 * SaveTouchQuoteProductCategories, which opens and disposes its own. Loading reads one row into a
 * new tablet information object and into assessment fields on the line item master's TouchQuote,
 * unzipping the compressed serialized columns. Saving does the reverse: it zips serializations and
 * sends zero, empty or Guid.Empty values as database NULL. Line groups, product categories and
 * takeoff data are saved one stored procedure call per item, collecting the returned IDs into a
 * comma-separated keep list that is then handed to a matching delete procedure. Single-row records
 * (tablet information, MyBuild, 360 XML) are written when there is data and deleted when there is
 * none.
 */
using System;
using System.Data;
using System.Data.SqlClient;

using TormeVex;
using TormeVex.Quotation;
using Microsoft.VisualBasic;


namespace ZALDETIA.RemoteDataAccessSQL
{
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Reads at most one row for oIM.LineItemMasterID; when no row matches, nothing on oIM is
        /// changed. Columns are read by ordinal, so every index below must stay in step with the
        /// order of the select list.
        /// </summary>
        private void LoadLineItemMasterTouchQuoteTabletInformation(TormeVex.Quotation.clsLineItemMaster oIM, SqlConnection pplusConn)
        {
            // NOLOCK reads without taking shared locks, so the row may reflect changes from
            // transactions that are not yet committed.
            using (SqlCommand sqlCmd = new SqlCommand("select ManufacturerBrandID, ZALRINEXProductCategory, ZALRINEXProductType, OpeningCondition, Location, QuoteLineOptionID, QuoteLineGroupID, OpeningConditionText, ZALRINEXProductTypeText, ItemName, LineNumber, AssessmentConfiguratorID, AssessmentConfiguratorVersion, AssessmentPKVersion, AssessmentBrandID, AssessmentPKCultureID, AssessmentUnitConfigurationComp, AssessmentMismatchesComp, AssessmentStackedUnitConfigurationComp, ProductId, AssessmentGridComp from LineItemMasterTabletInformation WITH (NOLOCK) where LineItemMasterID = @LineItemMasterID", pplusConn))
            {
                sqlCmd.CommandType = CommandType.Text;
                sqlCmd.Parameters.AddWithValue("@LineItemMasterID", oIM.LineItemMasterID);
                using (SqlDataReader recReader = sqlCmd.ExecuteReader())
                {
                    // Only the first matching row is used; any further rows are ignored.
                    if (recReader.Read() != false)
                    {
                        // A fresh object is filled, so a property whose column is NULL keeps
                        // whatever value the new object starts with.
                        var newInfo = new TormeVex.Quotation.TouchQuoteLineItemMasterTabletInformation();

                        // Each column is checked for DBNull first because the typed getters such
                        // as GetInt32 throw on a NULL value.
                        if (!recReader.IsDBNull(0)) { newInfo.ManufacturerBrandID = recReader.GetInt32(0); }
                        if (!recReader.IsDBNull(1)) { newInfo.ZALRINEXProductCategory = recReader.GetInt32(1); }
                        if (!recReader.IsDBNull(2)) { newInfo.ZALRINEXProductType = recReader.GetInt32(2); }
                        if (!recReader.IsDBNull(3)) { newInfo.OpeningCondition = recReader.GetInt32(3); }
                        if (!recReader.IsDBNull(4)) { newInfo.Location = recReader.GetString(4); }
                        if (!recReader.IsDBNull(5)) { newInfo.QuoteLineOptionID = recReader.GetGuid(5); }
                        if (!recReader.IsDBNull(6)) { newInfo.QuoteLineGroupID = recReader.GetGuid(6); }
                        if (!recReader.IsDBNull(7)) { newInfo.OpeningConditionText = recReader.GetString(7); }
                        if (!recReader.IsDBNull(8)) { newInfo.ZALRINEXProductTypeText = recReader.GetString(8); }
                        if (!recReader.IsDBNull(9)) { newInfo.ItemName = recReader.GetString(9); }
                        if (!recReader.IsDBNull(10)) { newInfo.LineNumber = recReader.GetInt32(10); }

                        // TabletInformation is replaced only when a row was found; without a row
                        // the previous object stays in place.
                        oIM.TouchQuote.TabletInformation = newInfo;

                        //Assessment Unit Config might not be a static product
                        if (!recReader.IsDBNull(11)) { oIM.TouchQuote.AssessmentConfiguratorID = recReader.GetGuid(11); }
                        // Ordinals 11 to 15 go straight onto TouchQuote rather than onto the
                        // tablet information object, and column AssessmentPKVersion (ordinal 13)
                        // feeds AssessmentProductKnowledgeVer.
                        if (!recReader.IsDBNull(12)) { oIM.TouchQuote.AssessmentConfiguratorVersion = recReader.GetGuid(12); }
                        if (!recReader.IsDBNull(13)) { oIM.TouchQuote.AssessmentProductKnowledgeVer = recReader.GetInt32(13); }
                        if (!recReader.IsDBNull(14)) { oIM.TouchQuote.AssessmentBrandID = recReader.GetInt32(14); }
                        if (!recReader.IsDBNull(15)) { oIM.TouchQuote.AssessmentPKCultureID = recReader.GetInt32(15); }
                        //unit config comp
                        if (!recReader.IsDBNull(16)) { oIM.TouchQuote.AssessmentUnitConfigurationNative = (byte[])recReader[16]; }
                        //mismatches comp
                        if (!recReader.IsDBNull(17))
                        {
                            // The column holds the zipped serialization written by
                            // SaveLineItemMasterTouchQuoteTabletInformation; a new list is built,
                            // so any mismatches already on the TouchQuote are replaced, not
                            // merged.
                            string val = TormeVex.Zip.UnZipData((byte[])recReader[17]);
                            oIM.TouchQuote.AssessmentMismatches = new AssessmentMismatchQuestionList();
                            oIM.TouchQuote.AssessmentMismatches.LoadSerialization(val);
                        }

                        //Stacked unit config may not exist
                        //unit config comp
                        if (!recReader.IsDBNull(18)) { oIM.TouchQuote.AssessmentStackedUnitConfigurationNative = (byte[])recReader[18]; }

                        // ProductId is read whenever present, independently of whether the unit
                        // configuration columns were set.
                        if (!recReader.IsDBNull(19)) { oIM.TouchQuote.ProductId = recReader.GetInt32(19); }

                        //dynamic assessment grid comp
                        if (!recReader.IsDBNull(20))
                        {
                            // Same unzip and deserialize path as the mismatches column, producing
                            // a new AssessmentGrid from the zipped serialization.
                            string val = TormeVex.Zip.UnZipData((byte[])recReader[20]);
                            oIM.TouchQuote.AssessmentGrid = new AssessmentGrid();
                            oIM.TouchQuote.AssessmentGrid.LoadSerialization(val);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns an empty collection when the quote has no mappings; otherwise one entry per row
        /// in reader order. Both columns are read without NULL checks, so the query assumes neither
        /// ID nor ProductCategory is NULL, since GetInt32 throws on NULL.
        /// </summary>
        private TouchQuoteProductCategories LoadTouchQuoteProductCategories(Guid QuoteID, SqlConnection FENMEROConnection )
        {
            TouchQuoteProductCategories ret = new TouchQuoteProductCategories();
            string sqlSelect = @"SELECT ID, ProductCategory 
                                  FROM ZALRINEXProductCategoryToQuote
                                  WHERE QuoteID = @QuoteID";
            using (SqlCommand sqlCmd = new SqlCommand(sqlSelect, FENMEROConnection))
            {
                sqlCmd.CommandType = CommandType.Text;
                sqlCmd.Parameters.AddWithValue("@QuoteID", QuoteID);

                using (SqlDataReader recReader = sqlCmd.ExecuteReader())
                {
                    while (recReader.Read() != false)
                    {
                        TormeVex.Quotation.TouchQuoteProductCategory oPC = new TormeVex.Quotation.TouchQuoteProductCategory();
                        oPC.ID = recReader.GetInt32(0);
                        oPC.Category = recReader.GetInt32(1);
                        ret.Add(oPC);
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Does nothing at all, not even the delete, when the quotation has no TouchQuote.
        /// </summary>
        private void SaveTouchQuoteLineGroups(TormeVex.Quotation.clsQuotation oQD, SqlConnection pplusConn )
        {
            if (oQD.TouchQuote != null)
            {
                // Collects the ID of every group saved in this pass as a comma-separated string
                // for DeleteTouchQuoteLineGroups.
                string GroupKeepers = string.Empty;
                foreach (TormeVex.Quotation.TouchQuoteLineGroup oGroup in oQD.TouchQuote.LineGroups)
                {
                    
                        using (SqlCommand sqlCmd = new SqlCommand("SaveQuoteLineGroups", pplusConn))
                        {
                            sqlCmd.CommandType = CommandType.StoredProcedure;

                            // A group whose ID is Guid.Empty is sent as NULL rather than as the
                            // zero GUID.
                            if (oGroup.ID == Guid.Empty ) { sqlCmd.Parameters.AddWithValue("@GroupID", DBNull.Value); }
                            else { sqlCmd.Parameters.AddWithValue("@GroupID", oGroup.ID); }
                            sqlCmd.Parameters.AddWithValue("@QuoteID", oQD.QuotationID);
                            sqlCmd.Parameters.AddWithValue("@GroupName", oGroup.Name);
                            sqlCmd.Parameters.AddWithValue("@GroupOrder", oGroup.Order);
                            // A category ID of zero or below is sent as NULL.
                            if (oGroup.ZALRINEXCategoryID > 0) { sqlCmd.Parameters.AddWithValue("@ZALRINEXProductCategory", oGroup.ZALRINEXCategoryID); }
                            else { sqlCmd.Parameters.AddWithValue("@ZALRINEXProductCategory", DBNull.Value); }
                            if (oGroup.SourceID != Guid.Empty) { sqlCmd.Parameters.AddWithValue("@SourceGroupID", oGroup.SourceID); } else { sqlCmd.Parameters.AddWithValue("@SourceGroupID", DBNull.Value); }
                            // BrandID is compared with null, so it is passed when set and replaced
                            // by DBNull when not.
                            if (oGroup.BrandID != null) { sqlCmd.Parameters.AddWithValue("@BrandID", oGroup.BrandID); } else { sqlCmd.Parameters.AddWithValue("@BrandID", DBNull.Value); }

                            // ExecuteScalar yields the first column of the first result row, or
                            // null when the procedure returns no rows; the value is parsed through
                            // its string form, so the procedure has to return something that reads
                            // as a GUID.
                            object recReader = sqlCmd.ExecuteScalar();
                            // When the procedure returns nothing, the group keeps the ID it
                            // already had.
                            if (recReader != null) { oGroup.ID = new Guid(recReader.ToString()); }

                            // The ID is appended after the call so an ID just assigned by the
                            // procedure is kept too. Example: groups with IDs A and B build "A,B,"
                            // and the trailing comma is removed below to give "A,B".
                            GroupKeepers = GroupKeepers + oGroup.ID.ToString() + ",";
                        }
                    
                }

                //strip the trailing comma
                if (GroupKeepers.Length > 0) { GroupKeepers = GroupKeepers.Substring(0, GroupKeepers.Length - 1); }
                // Runs after every group has been saved, so the keep list is complete; with no
                // groups the list passed is the empty string.
                DeleteTouchQuoteLineGroups(oQD.QuotationID, pplusConn, GroupKeepers);
            }
        }

        /// <summary>
        /// Opens a connection from sDataBaseLocation for this one save and disposes it when the
        /// private overload returns.
        /// </summary>
        public override void SaveTouchQuoteProductCategories(Guid quoteID, TouchQuoteProductCategories categories )
        {
            using (SqlConnection FENMEROConnection = new SqlConnection(this.sDataBaseLocation)) 
            {
                FENMEROConnection.Open();
                SaveTouchQuoteProductCategories(quoteID, categories, FENMEROConnection);
            }
        }

        /// <summary>
        /// A null collection skips both the saves and the delete, while an empty collection still
        /// calls the delete with an empty keep list.
        /// </summary>
        private void SaveTouchQuoteProductCategories(Guid quoteID, TouchQuoteProductCategories categories, SqlConnection FENMEROConnection)
        {

            if (categories != null)
            {
                string CategoryKeepers = string.Empty;
                foreach (TormeVex.Quotation.TouchQuoteProductCategory cat in categories)
                {

                        using (SqlCommand sqlCmd = new SqlCommand("SaveZALRINEXProductCategoryToQuoteMappings", FENMEROConnection))
                        {
                        sqlCmd.CommandType = CommandType.StoredProcedure;

                        // The current cat.ID is passed as it stands, including for a category that
                        // has not been stored yet.
                        sqlCmd.Parameters.AddWithValue("@MappingID", cat.ID);
                        sqlCmd.Parameters.AddWithValue("@QuoteID", quoteID);
                        // Category is converted with Convert.ToInt32 before being sent, so
                        // whatever type it has must be convertible to an integer.
                        sqlCmd.Parameters.AddWithValue("@ProductCategory", Convert.ToInt32(cat.Category));
                        var recReader = sqlCmd.ExecuteScalar();

                        // Only a positive returned value replaces cat.ID; a null or non-positive
                        // result leaves the existing ID in place, and that ID still goes into the
                        // keep list.
                        if (recReader != null && Convert.ToInt32(recReader) > 0) { cat.ID = Convert.ToInt32(recReader); }
                        CategoryKeepers = CategoryKeepers + cat.ID.ToString() + ",";
                        }

                }

                //Strip the trailing comma
                if (CategoryKeepers.Length > 0) { CategoryKeepers = CategoryKeepers.Substring(0, CategoryKeepers.Length - 1); }
                // Called after the loop so every saved mapping ID is in CategoryKeepers; the
                // method name is spelled as declared below.
                DeleteTouchQuoteProductCategroies(quoteID, FENMEROConnection, CategoryKeepers);
            }
        }

        /// <summary>
        /// Hands the quote ID and the comma-separated keep list to the stored procedure; which
        /// mapping rows it removes is decided inside the procedure.
        /// </summary>
        private void DeleteTouchQuoteProductCategroies(Guid QuoteID, SqlConnection FENMEROConnection, string IDs)
        {
            using (SqlCommand sqlCmd = new SqlCommand("DeleteZALRINEXProductCategoryToQuoteMappings", FENMEROConnection))
            {
                sqlCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                sqlCmd.Parameters.AddWithValue("@IDs", IDs);
                sqlCmd.CommandType = CommandType.StoredProcedure;
                sqlCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Passes the quote ID and a comma-separated ID list to the DeleteQuoteLineOptions
        /// procedure, which decides what to remove.
        /// </summary>
        private void DeleteTouchQuoteLineOptions(Guid QuoteID, SqlConnection pplusConn, string IDs)
        {
            using (SqlCommand sqlCmd = new SqlCommand("DeleteQuoteLineOptions", pplusConn))
            {
                sqlCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                sqlCmd.Parameters.AddWithValue("@IDs", IDs);
                sqlCmd.CommandType = CommandType.StoredProcedure;
                sqlCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Receives the keep list built by SaveTouchQuoteLineGroups, with its trailing comma
        /// already stripped.
        /// </summary>
        private void DeleteTouchQuoteLineGroups(Guid QuoteID, SqlConnection pplusConn, string IDs)
        {
            using (SqlCommand sqlCmd = new SqlCommand("DeleteLineGroups", pplusConn))
            {
                sqlCmd.Parameters.AddWithValue("@QuoteID", QuoteID);
                sqlCmd.Parameters.AddWithValue("@IDs", IDs);
                sqlCmd.CommandType = CommandType.StoredProcedure;
                sqlCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Receives the keep list built by SaveLineItemMasterTouchQuoteTakeoffData for the same
        /// line item master.
        /// </summary>
        private void DeleteLineItemMasterTouchQuoteTakeoffData(Guid lineitemMasterID, SqlConnection pplusConn, string IDs)
        {
            using (SqlCommand sqlCmd = new SqlCommand("DeleteLineItemMasterTakeoffData", pplusConn))
            {
                sqlCmd.Parameters.AddWithValue("@LineItemMasterID", lineitemMasterID);
                sqlCmd.Parameters.AddWithValue("@IDs", IDs);
                sqlCmd.CommandType = CommandType.StoredProcedure;
                sqlCmd.ExecuteNonQuery();
            } 
        }

        /// <summary>
        /// Called by SaveLineItemMasterTouchQuoteTabletInformation when the TouchQuote reports no
        /// data.
        /// </summary>
        private void DeleteLineItemMasterTouchQuoteTabletInformationData(Guid lineitemMasterID, SqlConnection pplusConn)
        {
            using (SqlCommand sqlCmd = new SqlCommand("DeleteLineItemMasterTabletInformation", pplusConn))
            {
                sqlCmd.Parameters.AddWithValue("@LineItemMasterID", lineitemMasterID);
                sqlCmd.CommandType = CommandType.StoredProcedure;
                sqlCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Removes every attachment row for the line item master with a plain SQL statement, with
        /// no keep list.
        /// </summary>
        private void DeleteLineItemMasterAttachments(Guid lineitemMasterID, SqlConnection pplusConn)
        {
            using (SqlCommand sqlCmd = new SqlCommand("DELETE FROM QuoteAttachments WHERE LineItemMasterID = @LineItemMasterID", pplusConn))
            {
                sqlCmd.Parameters.AddWithValue("@LineItemMasterID", lineitemMasterID);
                sqlCmd.CommandType = CommandType.Text;
                sqlCmd.ExecuteNonQuery();
            }
        }

        /// <summary>
        /// Unlike SaveTouchQuoteLineGroups there is no null check here, so oIM.TouchQuote and its
        /// TakeoffData must be set before this is called.
        /// </summary>
        private void SaveLineItemMasterTouchQuoteTakeoffData(TormeVex.Quotation.clsLineItemMaster oIM, SqlConnection pplusConn)
        {
            string TakeoffDataKeepers = string.Empty;
            foreach (TormeVex.Quotation.TouchQuoteLineItemMasterTakeoffData takeoff in oIM.TouchQuote.TakeoffData)
            {
                using (SqlCommand sqlCmd = new SqlCommand("SaveLineItemMasterTakeoffData", pplusConn))
                {
                    sqlCmd.CommandType = CommandType.StoredProcedure;

                    sqlCmd.Parameters.AddWithValue("@TakeoffDataID", takeoff.ID);
                    sqlCmd.Parameters.AddWithValue("@LineItemMasterID", oIM.LineItemMasterID);
                    sqlCmd.Parameters.AddWithValue("@Name", takeoff.Name);
                    // NumericValue is always sent as it stands, while StringValue below falls back
                    // to NULL when null or empty.
                    sqlCmd.Parameters.AddWithValue("@NumericValue", takeoff.NumericValue);
                    if(!string.IsNullOrEmpty(takeoff.StringValue)) { sqlCmd.Parameters.AddWithValue("@StringValue", takeoff.StringValue); }
                    else { sqlCmd.Parameters.AddWithValue("@StringValue", DBNull.Value); }

                    var recReader = sqlCmd.ExecuteScalar();

                    // As with the category mappings, only a positive returned ID replaces
                    // takeoff.ID.
                    if (recReader != null && Convert.ToInt32(recReader) > 0) { takeoff.ID = Convert.ToInt32(recReader); }
                    TakeoffDataKeepers = TakeoffDataKeepers + takeoff.ID.ToString() + ",";

                }
            }

            //Strip the trailing comma
            if (TakeoffDataKeepers.Length > 0) { TakeoffDataKeepers = TakeoffDataKeepers.Substring(0, TakeoffDataKeepers.Length - 1); }
            // Always runs, even when TakeoffData is empty, in which case the keep list passed is
            // the empty string.
            DeleteLineItemMasterTouchQuoteTakeoffData(oIM.LineItemMasterID, pplusConn, TakeoffDataKeepers);
        }

        /// <summary>
        /// TouchQuote.HasData chooses between one save procedure call and deleting the row. In the
        /// save branch TabletInformation must be non-null, as its properties are read without
        /// checks.
        /// </summary>
        private void SaveLineItemMasterTouchQuoteTabletInformation(TormeVex.Quotation.clsLineItemMaster oIM, SqlConnection pplusConn)
        {
            if (oIM.TouchQuote.HasData())
            {
                using (SqlCommand sqlCmd = new SqlCommand("SaveLineItemMasterTabletInformation", pplusConn))
                {
                    sqlCmd.CommandType = CommandType.StoredProcedure;

                    sqlCmd.Parameters.AddWithValue("@LineItemMasterID", oIM.LineItemMasterID);

                    // The same mapping is used for every tablet field: null or empty strings,
                    // numbers of zero or below, and Guid.Empty are all sent as NULL. Example:
                    // LineNumber 0 is stored as NULL, while LineNumber 3 is stored as 3.
                    if (!string.IsNullOrEmpty(oIM.TouchQuote.TabletInformation.Location)) { sqlCmd.Parameters.AddWithValue("@Location", oIM.TouchQuote.TabletInformation.Location); }
                    else { sqlCmd.Parameters.AddWithValue("@Location", DBNull.Value); }

                    if (oIM.TouchQuote.TabletInformation.ManufacturerBrandID > 0) { sqlCmd.Parameters.AddWithValue("@ManufacturerBrandID", oIM.TouchQuote.TabletInformation.ManufacturerBrandID); }
                    else { sqlCmd.Parameters.AddWithValue("@ManufacturerBrandID", DBNull.Value); }

                    if (oIM.TouchQuote.TabletInformation.OpeningCondition > 0) { sqlCmd.Parameters.AddWithValue("@OpeningCondition", oIM.TouchQuote.TabletInformation.OpeningCondition); }
                    else { sqlCmd.Parameters.AddWithValue("@OpeningCondition", DBNull.Value); }

                    if (!string.IsNullOrEmpty(oIM.TouchQuote.TabletInformation.OpeningConditionText)) { sqlCmd.Parameters.AddWithValue("@OpeningConditionText", oIM.TouchQuote.TabletInformation.OpeningConditionText); }
                    else { sqlCmd.Parameters.AddWithValue("@OpeningConditionText", DBNull.Value); }

                    if (oIM.TouchQuote.TabletInformation.QuoteLineGroupID != Guid.Empty) { sqlCmd.Parameters.AddWithValue("@QuoteLineGroupID", oIM.TouchQuote.TabletInformation.QuoteLineGroupID); }
                    else { sqlCmd.Parameters.AddWithValue("@QuoteLineGroupID", DBNull.Value); }

                    if (oIM.TouchQuote.TabletInformation.QuoteLineOptionID != Guid.Empty) { sqlCmd.Parameters.AddWithValue("@QuoteLineOptionID", oIM.TouchQuote.TabletInformation.QuoteLineOptionID); }
                    else { sqlCmd.Parameters.AddWithValue("@QuoteLineOptionID", DBNull.Value); }

                    if (oIM.TouchQuote.TabletInformation.ZALRINEXProductCategory > 0) { sqlCmd.Parameters.AddWithValue("@ZALRINEXProductCategory", oIM.TouchQuote.TabletInformation.ZALRINEXProductCategory); }
                    else { sqlCmd.Parameters.AddWithValue("@ZALRINEXProductCategory", DBNull.Value); }

                    if (oIM.TouchQuote.TabletInformation.ZALRINEXProductType > 0) { sqlCmd.Parameters.AddWithValue("@ZALRINEXProductType", oIM.TouchQuote.TabletInformation.ZALRINEXProductType); }
                    else { sqlCmd.Parameters.AddWithValue("@ZALRINEXProductType", DBNull.Value); }

                    if (!string.IsNullOrEmpty(oIM.TouchQuote.TabletInformation.ZALRINEXProductTypeText)) { sqlCmd.Parameters.AddWithValue("@ZALRINEXProductTypeText", oIM.TouchQuote.TabletInformation.ZALRINEXProductTypeText); }
                    else { sqlCmd.Parameters.AddWithValue("@ZALRINEXProductTypeText", DBNull.Value); }

                    if (!string.IsNullOrEmpty(oIM.TouchQuote.TabletInformation.ItemName)) { sqlCmd.Parameters.AddWithValue("@ItemName", oIM.TouchQuote.TabletInformation.ItemName); }
                    else { sqlCmd.Parameters.AddWithValue("@ItemName", DBNull.Value); }

                    if (oIM.TouchQuote.TabletInformation.LineNumber > 0) { sqlCmd.Parameters.AddWithValue("@LineNumber", oIM.TouchQuote.TabletInformation.LineNumber); }
                    else { sqlCmd.Parameters.AddWithValue("@LineNumber", DBNull.Value); }

                    // The assessment parameters use explicit SqlDbType values so that the NULL
                    // branch still sends correctly typed parameters. @ProductId is added only in
                    // this branch; the else branch sends no @ProductId parameter.
                    if (oIM.TouchQuote.HasAssessmentUnitConfiguration())
                    {
                        sqlCmd.Parameters.Add("@AssessmentConfiguratorID", SqlDbType.UniqueIdentifier).Value = oIM.TouchQuote.AssessmentConfiguratorID;
                        sqlCmd.Parameters.Add("@AssessmentConfiguratorVersion", SqlDbType.UniqueIdentifier).Value = oIM.TouchQuote.AssessmentConfiguratorVersion;
                        sqlCmd.Parameters.Add("@AssessmentPKVersion", SqlDbType.Int).Value = oIM.TouchQuote.AssessmentProductKnowledgeVer;
                        sqlCmd.Parameters.Add("@AssessmentBrandID", SqlDbType.Int).Value = oIM.TouchQuote.AssessmentBrandID;
                        sqlCmd.Parameters.Add("@AssessmentPKCultureID", SqlDbType.Int).Value = oIM.TouchQuote.AssessmentPKCultureID;

                        // The unit configuration bytes are stored as they are, without ZipData,
                        // matching the load, which reads column 16 straight into the native byte
                        // array.
                        sqlCmd.Parameters.Add("@AssessmentUnitConfigurationComp", SqlDbType.VarBinary).Value = oIM.TouchQuote.AssessmentUnitConfigurationNative;

                        // The stacked configuration is only considered when a unit configuration
                        // exists; without one it is always NULL.
                        if (oIM.TouchQuote.HasAssessmentStackedUnitConfiguration())
                        {
                            sqlCmd.Parameters.Add("@AssessmentStackedUnitConfigurationComp", SqlDbType.VarBinary).Value = oIM.TouchQuote.AssessmentStackedUnitConfigurationNative;
                        }
                        else
                        {
                            sqlCmd.Parameters.Add("@AssessmentStackedUnitConfigurationComp", SqlDbType.VarBinary).Value = DBNull.Value;
                        }

                        sqlCmd.Parameters.Add("@ProductId", SqlDbType.Int).Value = oIM.TouchQuote.ProductId;
                    }
                    else
                    {
                        sqlCmd.Parameters.Add("@AssessmentConfiguratorID", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
                        sqlCmd.Parameters.Add("@AssessmentConfiguratorVersion", SqlDbType.UniqueIdentifier).Value = DBNull.Value;
                        sqlCmd.Parameters.Add("@AssessmentPKVersion", SqlDbType.Int).Value = DBNull.Value;
                        sqlCmd.Parameters.Add("@AssessmentBrandID", SqlDbType.Int).Value = DBNull.Value;
                        sqlCmd.Parameters.Add("@AssessmentPKCultureID", SqlDbType.Int).Value = DBNull.Value;

                        sqlCmd.Parameters.Add("@AssessmentUnitConfigurationComp", SqlDbType.VarBinary).Value = DBNull.Value;

                        sqlCmd.Parameters.Add("@AssessmentStackedUnitConfigurationComp", SqlDbType.VarBinary).Value = DBNull.Value;
                    }

                    //mismatches comp
                    if (oIM.TouchQuote.HasAssessmentMismatches())
                    {
                        // The serialization is zipped before storage, mirroring the UnZipData and
                        // LoadSerialization pair in LoadLineItemMasterTouchQuoteTabletInformation,
                        // so the two formats have to stay in step.
                        string val = oIM.TouchQuote.AssessmentMismatches.GetSerialization();
                        sqlCmd.Parameters.Add("@AssessmentMismatchesComp", SqlDbType.VarBinary).Value = TormeVex.Zip.ZipData(val);
                    }
                    else { sqlCmd.Parameters.Add("@AssessmentMismatchesComp", SqlDbType.VarBinary).Value = DBNull.Value; }

                    //dynamic assessment grid comp
                    if (oIM.TouchQuote.HasAssessmentGrid())
                    {
                        // Same zip path as the mismatches; the grid is loaded back with UnZipData
                        // and LoadSerialization.
                        string val = oIM.TouchQuote.AssessmentGrid.GetSerialization();
                        sqlCmd.Parameters.Add("@AssessmentGridComp", SqlDbType.VarBinary).Value = TormeVex.Zip.ZipData(val);
                    }
                    else { sqlCmd.Parameters.Add("@AssessmentGridComp", SqlDbType.VarBinary).Value = DBNull.Value; }

                    // One execution writes every tablet and assessment column; how insert versus
                    // update is chosen is left to the stored procedure.
                    sqlCmd.ExecuteNonQuery();

                }

            }
            else
            {
                // delete the record
                DeleteLineItemMasterTouchQuoteTabletInformationData(oIM.LineItemMasterID, pplusConn);
            }
        }

        private void SaveLineItemMasterMyBuildInformation(TormeVex.Quotation.clsLineItemMaster oIM, SqlConnection pplusConn)
        {

            // inserts or updates data in the MyBuild table for the Line Item Master
            // deletes the row when the build has no data
            using (SqlCommand sqlCmd = pplusConn.CreateCommand())
            {
                
                // Added before the branch because both the DELETE and the upsert statement use
                // @LineItemMasterID.
                sqlCmd.Parameters.AddWithValue("@LineItemMasterID", oIM.LineItemMasterID);

                // CreateCommand leaves CommandType at its Text default, so the statements below
                // run as ad hoc SQL.
                if (!oIM.MyBuild.HasData())
                {
                    sqlCmd.CommandText = @"DELETE FROM LineItemMasterMyBuild WHERE LineItemMasterID = @LineItemMasterID";
                }
                else
                {
                    // A single batch checks for an existing row and updates it, otherwise inserts
                    // one, so at most one MyBuild row per line item master is written by this
                    // method.
                    sqlCmd.CommandText = @"IF EXISTS (SELECT 1 FROM LineItemMasterMyBuild WHERE LineItemMasterID = @LineItemMasterID) BEGIN UPDATE LineItemMasterMyBuild SET MyBuildLineID=@MyBuildLineID,MyBuildData=@MyBuildData WHERE LineItemMasterID = @LineItemMasterID END ELSE BEGIN INSERT LineItemMasterMyBuild (LineItemMasterID, MyBuildLineID,MyBuildData) VALUES (@LineItemMasterID, @MyBuildLineID,@MyBuildData) END";

                    sqlCmd.Parameters.AddWithValue("@MyBuildLineID", oIM.MyBuild.MyBuildLineID);
                    
                    // AddWithValue infers the parameter type from MyBuildDataNative as it is
                    // passed.
                    sqlCmd.Parameters.AddWithValue("@MyBuildData", oIM.MyBuild.MyBuildDataNative);
                }
                sqlCmd.ExecuteNonQuery();
            }
        }

        private void SaveLineItemMaster360LineInformation(TormeVex.Quotation.clsLineItemMaster oIM, SqlConnection pplusConn)
        {

            // inserts or updates data in the 360 table for the Line Item Master
            // deletes data if there is no header data

            using (SqlCommand sqlCmd = pplusConn.CreateCommand())
            {
                // Shared by the delete and the upsert, as in SaveLineItemMasterMyBuildInformation.
                sqlCmd.Parameters.AddWithValue("@LineItemMasterID", oIM.LineItemMasterID);

                // Only the XML decides: when it is null or empty the row is deleted, even if the
                // version and name fields are set.
                if (string.IsNullOrEmpty(oIM.i360LineXML))
                {
                    sqlCmd.CommandText = @"DELETE FROM LineItemMasterProductConfigurator360XML WHERE LineItemMasterID = @LineItemMasterID";
                }
                else
                {
                    // The same exists-then-update-else-insert batch as the MyBuild save, writing
                    // the XML together with its configurator version, configuration version and
                    // name.
                    sqlCmd.CommandText = @"IF EXISTS (SELECT 1 FROM LineItemMasterProductConfigurator360XML WHERE LineItemMasterID = @LineItemMasterID) BEGIN UPDATE LineItemMasterProductConfigurator360XML SET ProductConfigurator360XML=@ProductConfigurator360XML,ConfiguratorVersion=@ConfiguratorVersion,ConfigurationVersion=@ConfigurationVersion,ConfigurationName=@ConfigurationName WHERE LineItemMasterID = @LineItemMasterID END ELSE BEGIN INSERT LineItemMasterProductConfigurator360XML (LineItemMasterID,ProductConfigurator360XML,ConfiguratorVersion,ConfigurationVersion,ConfigurationName) VALUES (@LineItemMasterID,@ProductConfigurator360XML,@ConfiguratorVersion,@ConfigurationVersion,@ConfigurationName) END";

                    // The four values are passed with AddWithValue, which takes each parameter's
                    // type from the value supplied.
                    sqlCmd.Parameters.AddWithValue("@ProductConfigurator360XML", oIM.i360LineXML);
                    sqlCmd.Parameters.AddWithValue("@ConfiguratorVersion", oIM.i360ConfiguratorVersion);
                    sqlCmd.Parameters.AddWithValue("@ConfigurationVersion", oIM.i360ConfigurationVersion);
                    sqlCmd.Parameters.AddWithValue("@ConfigurationName", oIM.i360ConfigurationName);
                }
                sqlCmd.ExecuteNonQuery();
            }
        }

    }

}
