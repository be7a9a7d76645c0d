/*
 * Reads and writes SQL Server tables through ADO.NET: product tree image overlay rules, global
 * settings, AB test definitions and per-quote AB test codes, synchronization timestamps,
 * configurator and PK version data, and product builder SKU records. The public methods take a
 * connection from GetSqlConnection and run commands on it without calling Open, except
 * GetQuoteHashCodeTypeVersion, which opens its own. The private AB test code helpers work on a
 * connection the caller passes in. GetProductTreeImageOverlay gets its SQL text from
 * BuildGetProductTreeImageOverlayQuery. SaveABTestCodes uses ConditionalUpdate so that only fields
 * whose values change mark a row as modified. GetCurrentConfiguratorPKInformation runs up to three
 * lookups in a fixed order on one connection and stops at the first that reports DataFailure or
 * NoRecordsFound.
 */
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.Brands;
using TormeVex.NameValue;
using TormeVex.Quotation;
using TormeVex.StockUnits;
using ZALDETIA.IDataAccess;
using ZALDETIA.User;
using WeltaRia.WebCommon;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {

        /// <summary>
        /// Returns image overlay rule list for passed query filter.
        /// </summary>
        public override IEnumerable<ProdNodeImageOverlay> GetProductTreeImageOverlay(string queryFilter)
        {
            #region DB Objects

            // These are the out targets of the TryParse calls below and are reused for every row,
            // so each row overwrites the values left by the previous row.
            int treeNodeID;
            byte treeNodeType;
            int brandID;
            DateTime startDate;
            DateTime endDate;
            string imageLocation;

            // Stays empty when no row passes the checks, so callers get an empty list and never
            // null.
            List<ProdNodeImageOverlay> prodNodeImageOverlays = new List<ProdNodeImageOverlay>();

            // The builder places queryFilter after WHERE, so the filter is written against the
            // PTOIR and PTOI aliases of the rules and images tables.
            string query = this.BuildGetProductTreeImageOverlayQuery(queryFilter);

            #endregion

            #region Execute DB Query 

            // The nested using blocks dispose the reader, the command and the connection in that
            // order, including when a row conversion throws partway through the loop.
            using (SqlConnection sqlConn = GetSqlConnection())
            {
                using (SqlCommand sCmd = new SqlCommand(query, sqlConn))
                {
                    using (SqlDataReader sDtaRdr = sCmd.ExecuteReader())
                    {
                        while (sDtaRdr.Read())
                        {
                            // A row is kept only when its four key columns are non-null and
                            // TreeNodeID, TreeNodeType and BrandID parse. A TreeNodeType of 300
                            // fails byte.TryParse, whose range is 0 to 255, so that row is skipped
                            // without any error.
                            if (sDtaRdr["TreeNodeID"] != DBNull.Value && sDtaRdr["TreeNodeType"] != DBNull.Value && sDtaRdr["BrandID"] != DBNull.Value
                                && sDtaRdr["ImageLocation"] != DBNull.Value && Int32.TryParse(sDtaRdr["TreeNodeID"].ToString(), out treeNodeID)
                                && byte.TryParse(sDtaRdr["TreeNodeType"].ToString(), out treeNodeType) && Int32.TryParse(sDtaRdr["BrandID"].ToString(), out brandID))
                            {
                                // The dates are optional. A DBNull cell turns into an empty
                                // string, TryParse fails and sets the value to DateTime.MinValue,
                                // and the return value is ignored, so a missing StartDate or
                                // EndDate reaches the overlay as MinValue.
                                DateTime.TryParse(sDtaRdr["StartDate"].ToString(), out startDate);
                                DateTime.TryParse(sDtaRdr["EndDate"].ToString(), out endDate);
                                imageLocation = sDtaRdr["ImageLocation"].ToString();

                                // The location passes through ReplacePlusWithSpace before it is
                                // stored. The emptiness test below still checks the raw value.
                                string formattedImageLocation = TormeVex.StringHelper.ReplacePlusWithSpace(imageLocation);

                                // An empty string passes the DBNull check above, so this test is
                                // what drops rows whose ImageLocation is stored as an empty
                                // string.
                                if (!string.IsNullOrEmpty(imageLocation))
                                {
                                    // Each row becomes its own ProdNodeImageOverlay that holds
                                    // exactly one ImageOverlay. Rows for the same brand and node
                                    // are not merged, so a pair can appear several times. The cast
                                    // to InTreeTypes does not check that the byte is a defined
                                    // member.
                                    prodNodeImageOverlays.Add(new ProdNodeImageOverlay(
                                        brandID,
                                        treeNodeID,
                                        (InTreeTypes)treeNodeType,
                                        new List<IImageOverlay>()
                                        {
                                            new ImageOverlay(formattedImageLocation, startDate, endDate)
                                        }));
                                }
                            }
                        }
                    }
                }
            }

            #endregion

            return prodNodeImageOverlays;
        }

        /// <summary>
        /// Build query to get product tree image overlays based on query filter.
        /// </summary>
        private string BuildGetProductTreeImageOverlayQuery(string queryFilter)
        {
            // The inner join on ImageID keeps only rules whose image row exists.
            StringBuilder sB = new StringBuilder();
            sB.Append(@"SELECT PTOIR.TreeNodeID, PTOIR.TreeNodeType, PTOIR.BrandID, PTOIR.StartDate, PTOIR.EndDate, PTOI.ImageLocation  
                                        FROM ProductTreeOverlayImageRules PTOIR 
                                        INNER JOIN ProductTreeOverlayImages PTOI on PTOIR.ImageID = PTOI.ID");

            // With a null or empty filter every joined rule comes back. Otherwise the filter
            // follows WHERE unchanged: "PTOIR.BrandID = 5" gives "... ON PTOIR.ImageID = PTOI.ID
            // WHERE PTOIR.BrandID = 5".
            if (!string.IsNullOrEmpty(queryFilter))
            {
                sB.Append(" WHERE ");
                sB.Append(queryFilter);
            }

            return sB.ToString();
        }

        public override string GetGlobalSetting(string settingName)
        {
            // This value is returned when no row matches. A stored NULL also turns into an empty
            // string through ToString, so both cases look the same to the caller.
            string returnValue = "";
            string sSQL = "SELECT SettingValue FROM GlobalSettings WHERE SettingName = @SettingName";
            using (SqlConnection conTemp = GetSqlConnection())
            {
                using (SqlCommand curCmd = new SqlCommand(sSQL, conTemp))
                {
                    // A null name is sent as an empty string, so it matches only a setting whose
                    // name is empty.
                    curCmd.Parameters.AddWithValue("@SettingName", settingName ?? string.Empty);
                    SqlDataReader curRead = curCmd.ExecuteReader();
                    // Only the first row is read. There is no ORDER BY, so if several rows share a
                    // name the server decides which one is returned.
                    if (curRead.Read())
                        returnValue = curRead["SettingValue"].ToString();
                    curRead.Close();
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Whether database location is latest Calnovio version
        /// </summary>
        public override bool IsCalnovioEnvironment()
        {
            // Passes the database location and the m_IsCalnovioEnvironment field by ref to
            // ApplicationDatabaseSchema, so the helper can write a result into the field and later
            // calls can see it.
            return ApplicationDatabaseSchema.IsCalnovioEnvironment(sDataBaseLocation, ref m_IsCalnovioEnvironment);
        }

        public override ABTestDefinitionCollection GetAllABTests()
        {
            ABTestDefinitionCollection testDefinitions;
            // A definition is returned only when Status is 0, StartDate is on or before today, and
            // EndDate is NULL or later than today. A test whose EndDate equals today is already
            // excluded.
            string sSQL = @"SELECT TestCode, Status, ActionCode, StartDate, EndDate, TestDefinition, LastUpdated 
                                    FROM ABTestDefinitions WHERE Status = 0 AND StartDate <= @today AND (EndDate IS NULL OR EndDate > @today)";
            using (SqlConnection conTemp = GetSqlConnection())
            {
                using (SqlCommand curCmd = new SqlCommand(sSQL, conTemp))
                {
                    // DateTime.Today carries no time of day. A StartDate of today at 09:00 is
                    // therefore greater than @today, and that test stays out until tomorrow.
                    curCmd.Parameters.AddWithValue("@today", DateTime.Today);
                    using (SqlDataReader curRead = curCmd.ExecuteReader())
                    {
                        // ABTestDefinition.FillABTestDefinitions maps the rows while the reader is
                        // open. The reader is disposed as soon as that call returns.
                        testDefinitions = ABTestDefinition.FillABTestDefinitions(curRead);
                    }
                }
            }

            return testDefinitions;
        }

        /// <summary>
        /// Brings the stored AB test codes for one quote into line with testCodes in a single
        /// SqlDataAdapter.Update. Codes not yet stored are inserted, stored codes with any changed
        /// field are updated, and stored codes missing from testCodes are deleted. The caller
        /// supplies the connection and keeps ownership of it.
        /// </summary>
        private void SaveABTestCodes(Guid quotationID, ABTestCodeCollection testCodes, SqlConnection pplusConn)
        {
            using (SqlCommand cmd = new SqlCommand("SELECT QuoteID,Code,ActionCode,TestGroup,Reason FROM ABTestCodes WHERE QuoteID = @QuoteID", pplusConn))
            {
                using (SqlCommand updateCommand = new SqlCommand("UPDATE ABTestCodes SET ActionCode = @ActionCode, TestGroup = @TestGroup, Reason = @Reason WHERE QuoteID = @QuoteID AND Code = @Code", pplusConn))
                {
                    using (SqlCommand deleteCommand = new SqlCommand("DELETE FROM ABTestCodes WHERE QuoteID = @QuoteID AND Code = @Code", pplusConn))
                    {
                        using (SqlCommand insertCommand = new SqlCommand("INSERT INTO ABTestCodes (QuoteID,Code,ActionCode,TestGroup,Reason) VALUES (@QuoteID,@Code,@ActionCode,@TestGroup,@Reason)", pplusConn))
                        {
                            cmd.Parameters.AddWithValue("@QuoteID", quotationID);

                            // A parameter that names a source column takes its value from each
                            // DataRow when Update runs. @QuoteID is instead fixed to quotationID,
                            // because every row handled here belongs to that quote.
                            updateCommand.Parameters.Add("@ActionCode", System.Data.SqlDbType.VarChar, 50, "ActionCode");
                            updateCommand.Parameters.Add("@TestGroup", System.Data.SqlDbType.Int, 4, "TestGroup");
                            updateCommand.Parameters.Add("@Reason", System.Data.SqlDbType.Int, 4, "Reason");
                            updateCommand.Parameters.AddWithValue("@QuoteID", quotationID);
                            updateCommand.Parameters.Add("@Code", System.Data.SqlDbType.VarChar, 50, "Code");

                            deleteCommand.Parameters.AddWithValue("@QuoteID", quotationID);
                            // The delete needs only the key, so QuoteID and the row's Code are
                            // enough.
                            deleteCommand.Parameters.Add("@Code", System.Data.SqlDbType.VarChar, 50, "Code");

                            insertCommand.Parameters.AddWithValue("@QuoteID", quotationID);
                            insertCommand.Parameters.Add("@Code", System.Data.SqlDbType.VarChar, 50, "Code");
                            insertCommand.Parameters.Add("@ActionCode", System.Data.SqlDbType.VarChar, 50, "ActionCode");
                            insertCommand.Parameters.Add("@TestGroup", System.Data.SqlDbType.Int, 4, "TestGroup");
                            insertCommand.Parameters.Add("@Reason", System.Data.SqlDbType.Int, 4, "Reason");

                            // The adapter runs cmd for Fill. During Update it runs one of the
                            // three commands for each row, chosen by the row's state.
                            using (SqlDataAdapter adapter = new SqlDataAdapter(cmd))
                            {
                                adapter.UpdateCommand = updateCommand;
                                adapter.DeleteCommand = deleteCommand;
                                adapter.InsertCommand = insertCommand;

                                DataTable table = new DataTable();
                                adapter.Fill(table);
                                // The key is set after Fill so that Rows.Find can look rows up by
                                // quote and code. Columns 0 and 1 are QuoteID and Code because of
                                // the order of the SELECT list.
                                table.PrimaryKey = new DataColumn[] { table.Columns[0], table.Columns[1] };

                                foreach (ABTestCode code in testCodes)
                                {
                                    // The values passed to Find must follow the PrimaryKey order:
                                    // quotationID first, then the code.
                                    DataRow row = table.Rows.Find(new object[] { quotationID, code.Code });
                                    if (row == null)
                                    {
                                        // A row created here has state Added, so Update sends it
                                        // through insertCommand.
                                        row = table.NewRow();
                                        row["QuoteID"] = quotationID;
                                        row["Code"] = code.Code;
                                        row["ActionCode"] = code.ActionCode;
                                        row["TestGroup"] = (int) code.Group;
                                        row["Reason"] = (int) code.Reason;
                                        table.Rows.Add(row);
                                    }
                                    else
                                    {
                                        // Each field is written only when its value differs, so a
                                        // row with no changes stays Unchanged and no UPDATE is
                                        // sent for it. Group and Reason are cast to int so that
                                        // ConditionalUpdate unboxes the Int columns as the same
                                        // type.
                                        ConditionalUpdate(row, "ActionCode", code.ActionCode);
                                        ConditionalUpdate(row, "TestGroup", (int) code.Group);
                                        ConditionalUpdate(row, "Reason", (int) code.Reason);
                                    }
                                }

                                // This loop runs after the upsert loop, so the rows just added are
                                // found in testCodes and stay. A row loaded by Fill is only marked
                                // Deleted by Delete and is not removed from Rows, so the loop
                                // keeps walking the same set of rows.
                                foreach (DataRow row in table.Rows)
                                {
                                    if (!testCodes.HasTestCode(row["Code"].ToString()))
                                    {
                                        row.Delete();
                                    }
                                }

                                // Update sends one statement per Added, Modified or Deleted row.
                                // When nothing changed, the whole method costs only the initial
                                // SELECT.
                                adapter.Update(table);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads every stored code for the quote into a new collection on the caller's connection.
        /// A quote with no rows gives an empty collection.
        /// </summary>
        private ABTestCodeCollection GetTestCodesForQuote(Guid quoteID, SqlConnection connection)
        {
            ABTestCodeCollection testCodes = new ABTestCodeCollection();
            string sSQL = "SELECT Code,ActionCode,TestGroup,Reason FROM ABTestCodes WHERE QuoteID = @QuoteID";
            using (SqlCommand cmd = new SqlCommand(sSQL, connection))
            {
                cmd.Parameters.AddWithValue("@QuoteID", quoteID);
                using (SqlDataReader spreadRead = cmd.ExecuteReader())
                {
                    while (spreadRead.Read())
                    {
                        // Columns are read by ordinal in SELECT order. GetString throws on a NULL
                        // Code or ActionCode, and the integers are cast to the enums without a
                        // range check.
                        testCodes.AddTestCode(spreadRead.GetString(0), spreadRead.GetString(1),
                                              (ABTestGroup)spreadRead.GetInt32(2), (ABTestGroupReason)spreadRead.GetInt32(3));
                    }
                }
            }

            return testCodes;
        }

        /// <summary>
        /// Assigns the value only when it differs and returns true in that case, which leaves
        /// RowState untouched when the values are equal. The (T) cast unboxes the stored object, so
        /// T must be the column's exact CLR type, for example int for an Int column. A DBNull cell
        /// makes that cast throw InvalidCastException.
        /// </summary>
        private bool ConditionalUpdate<T>(DataRow row, string field, T value) where T : IEquatable<T>
        {
            if (!value.Equals((T)row[field]))
            {
                row[field] = value;
                return true;
            }

            return false;
        }

        public override DateTime GetSynchronizationTableLastModified(LocalSynchronizationTableType tableType)
        {
            // DateTime.MinValue is what the caller gets when no row exists for the table type.
            DateTime last = DateTime.MinValue;
            object temp;
            using (var conn = this.GetSqlConnection())
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT LastModified FROM LocalSynchronizationTables WHERE TypeID = @TypeID";
                    // The enum goes to the query as its integer value, because TypeID is matched
                    // as a number.
                    cmd.Parameters.AddWithValue("@TypeID", Convert.ToInt32(tableType));
                    // ExecuteScalar returns null when no row matches, and the check below leaves
                    // the result at MinValue in that case.
                    temp = cmd.ExecuteScalar();
                }
            }

            if (temp != null)
                last = Convert.ToDateTime(temp);

            return last;
        }

        public override QuoteHashCodeTypeVersion GetQuoteHashCodeTypeVersion(Guid quoteID)
        {
            // Builds its connection directly from sDataBaseLocation and opens it here.
            // RemoteDataAccessSQLStatic does the work on that open connection, and the using block
            // disposes the connection when the call returns.
            using (var conn = new SqlConnection(sDataBaseLocation))
            {
                conn.Open();
                return RemoteDataAccessSQLStatic.GetQuoteHashCodeTypeVersion(quoteID, conn);
            }
        }

        /// <summary>
        /// The values of the pamameters can be set in as a bitwise or(|) and retrieved using a bitwise and (&)
        /// In the effort to avoid multiple queries some of the queries are mutually exclusive but should not impact result
        /// </summary>
        public ReturnCodes GetCurrentConfiguratorPKInformation(ref int configuratorVersion, ref string workingPath, ref int pkVersion, ref bool UserHasAccessToAllBrands, ref List<int> UserBrands, Guid ConfiguratorID, Guid UserID, CurrentConfiguratorVersionData DataToRetrieve, BrandFilterType brandFilterType)
        {
            // Every ref result is reset before any query runs. A caller therefore sees 0, an empty
            // string or false for anything that was not requested or not reached before an early
            // return.
            UserHasAccessToAllBrands = false;
            workingPath = String.Empty;
            configuratorVersion = 0;
            pkVersion = 0;
            ReturnCodes connectionReturnCode = ReturnCodes.Success;

            using (SqlConnection conn = this.GetSqlConnection())
            {
                // The stored procedure step runs only when at least one of ConfiguratorVersion,
                // PKVersion or BrandFilteredPKVersion is set. When none is set,
                // connectionReturnCode stays Success.
                if ((DataToRetrieve & (CurrentConfiguratorVersionData.ConfiguratorVersion | CurrentConfiguratorVersionData.PKVersion | CurrentConfiguratorVersionData.BrandFilteredPKVersion)) != 0)
                {
                    string pKTypeList = "";
                    bool bRetrieveLatestConfiguratorVersion = (DataToRetrieve & CurrentConfiguratorVersionData.ConfiguratorVersion) != 0;
                    bool bRetrieveLatestPKVersion = (DataToRetrieve & CurrentConfiguratorVersionData.PKVersion) != 0;
                    bool bNeedUserBrands = (DataToRetrieve & CurrentConfiguratorVersionData.BrandFilteredPKVersion) != 0;
                    // The brand list narrows the PK version lookup, so asking for
                    // BrandFilteredPKVersion also turns on @bRetrieveLatestPKVersion.
                    if (bNeedUserBrands)
                        bRetrieveLatestPKVersion = true;
                    string userSecurity = this.GetUserSecurity(conn, UserID);
                    bool IsTestPKAllowed = UserSecurityParser.ValidateSecurity(userSecurity, "InternalTestPK");
                    bool IsInternalPKAllowed = UserSecurityParser.ValidateSecurity(userSecurity, "InternalPK");
                    bool isUserInGroupManufacturer = UserIsManufacturer(UserID);
                    bool bAlwaysAutoDownload = UserSecurityParser.ValidateSecurity(userSecurity, "AlwaysAutoDownloadServerPK");
                    bool bDoNotAutoDownload = UserSecurityParser.ValidateSecurity(userSecurity, "DoNotAutoDownloadServerPK");
                    // PublicTest is always searched. Internal and InternalTest are searched when
                    // the user's security string allows them. Customer is searched for
                    // manufacturers or users with AlwaysAutoDownloadServerPK, but
                    // DoNotAutoDownloadServerPK overrides both.
                    List<int> pkTypesToSearch = new List<int>();
                    pkTypesToSearch.Add( Convert.ToInt32(PKTypes.PublicTest));  //Always add PublicTest
                    if (IsInternalPKAllowed)
                        pkTypesToSearch.Add( Convert.ToInt32(PKTypes.Internal));
                    if (IsTestPKAllowed)
                        pkTypesToSearch.Add( Convert.ToInt32(PKTypes.InternalTest));
                    if ((isUserInGroupManufacturer || bAlwaysAutoDownload) && !bDoNotAutoDownload)
                        pkTypesToSearch.Add( Convert.ToInt32(PKTypes.Customer));
                    // Every value is followed by a comma, so the integers 2 and 5 would produce
                    // "2,5,", and that trailing comma is what the procedure receives.
                    foreach (int pkType in pkTypesToSearch)
                        pKTypeList += pkType.ToString() + ",";

                    string brandClause = String.Empty;
                    // The brand list is built only when brand filtering is requested and
                    // UserBrands holds ids. [4, 7] becomes "4,7" with no trailing comma. Otherwise
                    // @brandList is not added to the command at all.
                    if (bNeedUserBrands && UserBrands != null && UserBrands.Count > 0)
                        brandClause = String.Join(",", UserBrands.ConvertAll<string>(delegate(int i) { return i.ToString(); }).ToArray());

                    using (SqlCommand cmd = new SqlCommand("dbo.GetCurrentConfiguratorPKInformation", conn))
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("@bRetrieveLatestConfiguratorVersion", bRetrieveLatestConfiguratorVersion);
                        cmd.Parameters.AddWithValue("@bRetrieveLatestPKVersion", bRetrieveLatestPKVersion);
                        cmd.Parameters.AddWithValue("@configuratorID", ConfiguratorID);
                        cmd.Parameters.AddWithValue("@pkTypeList", pKTypeList);
                        if (!string.IsNullOrEmpty(brandClause))
                            cmd.Parameters.AddWithValue("@brandList", brandClause);

                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            // Only the first result row is read. No row at all sets
                            // NoRecordsFound.
                            if (reader.Read())
                            {
                                bool bErrorWithNullData = false;
                                // Each requested column is checked on its own. A NULL in either
                                // one sets DataFailure, but a value already read for the other
                                // column stays in its ref argument.
                                if (bRetrieveLatestConfiguratorVersion)
                                {
                                    var field = reader["CurrentConfiguratorVersion"];
                                    if (field == null || field == DBNull.Value)
                                    {
                                        bErrorWithNullData = true;
                                    }
                                    else
                                    {
                                        configuratorVersion = Convert.ToInt32(field);
                                    }
                                }
                                if (bRetrieveLatestPKVersion)
                                {
                                    var field = reader["CurrentPKVersion"];
                                    if (field == null || field == DBNull.Value)
                                    {
                                        bErrorWithNullData = true;
                                    }
                                    else
                                    {
                                        pkVersion = Convert.ToInt32(reader["CurrentPKVersion"]);
                                    }
                                }
                                if (bErrorWithNullData)
                                {
                                    connectionReturnCode = ReturnCodes.DataFailure;
                                }
                                else
                                {
                                    connectionReturnCode = ReturnCodes.Success;
                                }
                            }
                            else
                                connectionReturnCode = ReturnCodes.NoRecordsFound;  //Return Code is synonyms for unable to connect
                        }
                    }
                }

                // Every path through the rest of the method passes this line, so on return
                // UserBrands is null unless the UserBrands step below fills it.
                UserBrands = null;  //Clear out UserBrands in case we didn't need it

                // A failure from the procedure step ends the method here, before the WorkingPath
                // and brand lookups run.
                if (connectionReturnCode == ReturnCodes.DataFailure || connectionReturnCode == ReturnCodes.NoRecordsFound)
                    return connectionReturnCode;

                // A NULL WorkingPath gives DataFailure and a missing Versions row gives
                // NoRecordsFound. Either result stops the method before the brand lookup.
                if ((DataToRetrieve & CurrentConfiguratorVersionData.WorkingPath) != 0)
                {
                    using (SqlCommand cmd = new SqlCommand("SELECT WorkingPath FROM Versions WHERE ConfiguratorID = '" + ConfiguratorID.ToString() + "'", conn))
                    {
                        cmd.CommandType = CommandType.Text;
                        using (SqlDataReader reader = cmd.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                if (!reader.IsDBNull(0))
                                {
                                    workingPath = reader.GetString(0);
                                    connectionReturnCode = ReturnCodes.Success;
                                }
                                else
                                    connectionReturnCode = ReturnCodes.DataFailure;  //Return Code is synonyms for unable to connect
                            }
                            else
                                connectionReturnCode = ReturnCodes.NoRecordsFound;  //Return Code is synonyms for unable to connect
                        }
                    }
                }

                if (connectionReturnCode == ReturnCodes.DataFailure || connectionReturnCode == ReturnCodes.NoRecordsFound)
                    return connectionReturnCode;

                // For OEMOnly and OEMAndOwnerBrand the user's brand ids are read into a new list,
                // and NULL ids are skipped. A user with no rows gets an empty list. Any other
                // filter type leaves the list null and sets UserHasAccessToAllBrands to true.
                if ((DataToRetrieve & CurrentConfiguratorVersionData.UserBrands) != 0)
                {
                    if ((brandFilterType == BrandFilterType.OEMOnly) || (brandFilterType == BrandFilterType.OEMAndOwnerBrand))
                    {
                        UserBrands = new List<int>();
                        using (SqlCommand cmd = new SqlCommand("SELECT BrandID FROM UsersToBrands WHERE UserID = '" + UserID.ToString() + "'", conn))
                        {
                            cmd.CommandType = CommandType.Text;
                            using (SqlDataReader reader = cmd.ExecuteReader())
                            {
                                while (reader.Read())
                                {
                                    var field = reader["BrandID"];
                                    if (field != null && field != DBNull.Value)
                                        UserBrands.Add(Convert.ToInt32(field));
                                }
                            }
                        }
                    }
                    else
                        UserHasAccessToAllBrands = true;
                }
            }

            // Success unless a step failed. When no flags are set, the method returns Success with
            // every ref value left at its reset default.
            return connectionReturnCode;
        }

        /// <summary>
        /// Writes one ProductBuilderSKURecords row for each line item master of the quote, matched
        /// by LineItemMasterID, using the same four filter options for each of them.
        /// </summary>
        public override bool SaveSKUFilteringInformation(clsQuotation quote, string FilterOption1, string FilterOption2, string FilterOption3, string FilterOption4)
        {
            bool bResult = false;

            // The batch looks up the existing row's ID for the LineItemMasterID and updates that
            // row, or inserts a new row when none exists. LastUpdated always comes from the server
            // clock through GETDATE(). The update branch leaves ClientID and CompanyID unchanged.
            string query = @"DECLARE @ID integer;
                               IF EXISTS (SELECT ID FROM ProductBuilderSKURecords 
                               WHERE LineItemMasterID = @LineItemMasterID)
                               BEGIN
                                  SELECT @ID = ID FROM ProductBuilderSKURecords 
                                  WHERE LineItemMasterID = @LineItemMasterID

                                  UPDATE ProductBuilderSKURecords
                                  SET Description = @Description,
                                  FilterOption1 = @FilterOption1,
                                  FilterOption2 = @FilterOption2,
                                  FilterOption3 = @FilterOption3,
                                  FilterOption4 = @FilterOption4,
                                  SKUIdentifier = @SKUIdentifier,
                                  CustomerPrice = @CustomerPrice,
                                  GrossMarginPercent = @GrossMarginPercent,
                                  Hash = @Hash,
                                  LastUpdated = GETDATE(),
                                  LineItemMasterID = @LineItemMasterID
                                  WHERE ID = @ID
                               END
                               ELSE
                               BEGIN
                                  INSERT INTO ProductBuilderSKURecords
                                     (ClientID, SKUIdentifier, CompanyID, FilterOption1, FilterOption2, FilterOption3, FilterOption4, Description, CustomerPrice, GrossMarginPercent, Hash, LastUpdated, LineItemMasterID)
                                  VALUES
                                     (@ClientID, @SKUIdentifier, @CompanyID, @FilterOption1, @FilterOption2, @FilterOption3, @FilterOption4, @Description, @CustomerPrice, @GrossMarginPercent, @Hash, GETDATE(), @LineItemMasterID)
                               END";


        using (SqlConnection connection = GetSqlConnection())
            {
                using (SqlCommand cmd = new SqlCommand(query, connection))
                {
                    // One command is reused for every master. Clearing its parameters on each pass
                    // keeps the same names from being added twice.
                    cmd.CommandType = CommandType.Text;
                    foreach (clsLineItemMaster lim in quote.LineItemMasters)
                    {
                        // Masters with hard-stop limitations are skipped, and no row is written or
                        // changed for them.
                        if (!lim.HasHardStopLimitations())
                        {
                            cmd.Parameters.Clear();
                            if (lim.SKUIdentifier != lim.OldSKUIdentifier && !String.IsNullOrEmpty(lim.OldSKUIdentifier))
                            {
                                cmd.Parameters.AddWithValue("OldSKUIdentifier", lim.OldSKUIdentifier);
                            }
                            else
                            {
                                cmd.Parameters.AddWithValue("OldSKUIdentifier", lim.SKUIdentifier);
                            }
                            cmd.Parameters.AddWithValue("ClientID", quote.ClientID);
                            cmd.Parameters.AddWithValue("SKUIdentifier", lim.SKUIdentifier);
                            cmd.Parameters.AddWithValue("CompanyID", quote.TwoStepCompanyID);
                            // A null filter option is sent as DBNull, so the column is stored as
                            // NULL. The same pattern applies to options 2 to 4.
                            if (FilterOption1 != null)
                            {
                                cmd.Parameters.AddWithValue("FilterOption1", FilterOption1);
                            }
                            else
                            {
                                cmd.Parameters.AddWithValue("FilterOption1", DBNull.Value);
                            }
                            if (FilterOption2 != null)
                            {
                                cmd.Parameters.AddWithValue("FilterOption2", FilterOption2);
                            }
                            else
                            {
                                cmd.Parameters.AddWithValue("FilterOption2", DBNull.Value);
                            }
                            if (FilterOption3 != null)
                            {
                                cmd.Parameters.AddWithValue("FilterOption3", FilterOption3);
                            }
                            else
                            {
                                cmd.Parameters.AddWithValue("FilterOption3", DBNull.Value);
                            }
                            if (FilterOption4 != null)
                            {
                                cmd.Parameters.AddWithValue("FilterOption4", FilterOption4);
                            }
                            else
                            {
                                cmd.Parameters.AddWithValue("FilterOption4", DBNull.Value);
                            }

                            // These defaults are sent when no price or hash is found: an empty
                            // Hash, and NULL CustomerPrice and GrossMarginPercent.
                            string hash = string.Empty;
                            decimal? gm = null;
                            double? customerPrice = null;
                            // Price and hash come only from the first line item, and only when
                            // that item is a clsLineItem.
                            if (lim.LineItems.Count > 0 && lim.LineItems[0] is clsLineItem)
                            {
                                clsLineItem li = (clsLineItem)lim.LineItems[0];
                                // A gross margin is computed only for an overridden customer
                                // price, from the override price and the original price. Without
                                // an override, both price columns stay NULL.
                                if (li.HasCustomerPriceOverride())
                                {
                                    gm = Pricing.CalculateGrossMarginFromPrice(Convert.ToDecimal(li.CustomerPrice), Convert.ToDecimal(li.OriginalCustomerPrice));
                                    customerPrice = li.CustomerPrice;
                                }
                                // When the StockUnitHashCodeList extra field is present, its
                                // serialized list is loaded. The ZensaVik.Full hash is preferred,
                                // ZensaVik.ExactUnitConfiguration is the fallback, and if neither
                                // exists the hash stays empty.
                                clsNameValue temp = li.ExtraDataClass.ExtraFields["StockUnitHashCodeList"];
                                if (temp != null)
                                {
                                    StockUnitHashCodeList shcl = new StockUnitHashCodeList();
                                    shcl.LoadSerialization(temp.Value);
                                    StockUnitHashCode shc = shcl.FindByHashingMethod(ZensaVik.Full);
                                    if (shc == null)
                                        shc = shcl.FindByHashingMethod(ZensaVik.ExactUnitConfiguration);
                                    hash = shc != null ? shc.HashCode : string.Empty;
                                }
                            }

                            cmd.Parameters.AddWithValue("Description", lim.Description);
                            if (customerPrice != null) { 
                                cmd.Parameters.AddWithValue("CustomerPrice", customerPrice);
                            } else {
                                cmd.Parameters.AddWithValue("CustomerPrice", DBNull.Value);
                            }
                            if (gm != null) { 
                                cmd.Parameters.AddWithValue("GrossMarginPercent", gm); 
                            } else {
                                cmd.Parameters.AddWithValue("GrossMarginPercent", DBNull.Value);
                            }
                            cmd.Parameters.AddWithValue("Hash", hash);
                            cmd.Parameters.AddWithValue("LineItemMasterID", lim.LineItemMasterID);
                            // Each qualifying master costs one round trip to the server.
                            cmd.ExecuteNonQuery();
                        }
                    }
                }
            }
            // Reached only when every execution succeeded. An exception from the database leaves
            // the method before this line.
            bResult = true;
            return bResult;

        }

        /// <summary>
        /// Finds the product builder SKU records based on the parameters
        /// Field symantics:
        /// null - Not filtered on this field
        /// *    - Wild carded field
        /// Empty String - Only matches blank or null fields
        /// Value - Only matches this value
        /// </summary>
        /// <param name="ClientID">Client the Company belongs to</param>
        /// <param name="CompanyID">Company SKUS will be returned for</param>
        /// <param name="SKUIdentifier">Full or patial SKUIdentifier to filter on</param>
        /// <param name="FilterOption1">Filter Option 1 or null</param>
        /// <param name="FilterOption2">Filter Option 2 or null</param>
        /// <param name="FilterOption3">Filter Option 3 or null</param>
        /// <param name="FilterOption4">Filter Option 4 or null</param>
        /// <param name="Description">Description to filter on</param>
        /// <returns>ProductBuilderRecordList (can be empty)</returns>
        public override ProductBuilderRecordList FindProductBuilderSKURecords(Guid ClientID, Guid CompanyID, string SKUIdentifier, string FilterOption1, string FilterOption2, string FilterOption3, string FilterOption4, string Description)
        {
            // Returned empty when no record matches.
            ProductBuilderRecordList productBuilderRecordList = new ProductBuilderRecordList();

            using (SqlConnection connection = GetSqlConnection())
            {
                using (SqlCommand command = new SqlCommand())
                {
                    command.Connection = connection;
                    StringBuilder stringBuilder = new StringBuilder();
                    // ClientID and CompanyID always filter the rows. The inner join drops records
                    // whose LineItemMasterID has no LineItemMaster row.
                    stringBuilder.AppendLine(@"SELECT PBSKUR.SKUIdentifier, PBSKUR.Description, PBSKUR.LineItemMasterID, PBSKUR.CustomerPrice, LIM.QuoteID
                                    FROM ProductBuilderSKURecords PBSKUR
                                    INNER JOIN LineItemMaster LIM ON LIM.LineItemMasterID = PBSKUR.LineItemMasterID
                                    WHERE ClientID = @ClientID
                                    AND CompanyID = @CompanyID");
                    command.Parameters.AddWithValue("ClientID", ClientID);
                    command.Parameters.AddWithValue("CompanyID", CompanyID);
                    // For SKUIdentifier and Description, null, empty and "*" all skip the filter.
                    // Any other value passes through the two SQLHelper calls and is compared with
                    // LIKE.
                    if (!String.IsNullOrEmpty(SKUIdentifier) && SKUIdentifier != "*")
                    {
                        stringBuilder.AppendLine("AND SKUIdentifier LIKE @SKUIdentifier");
                        command.Parameters.AddWithValue("SKUIdentifier", SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(SKUIdentifier)));
                    }
                    if (!String.IsNullOrEmpty(Description) && Description != "*")
                    {
                        stringBuilder.AppendLine("AND Description LIKE @Description");
                        command.Parameters.AddWithValue("Description", SQLHelper.MakeSQLStatementForWildCardSearch(SQLHelper.MakeSQLStatementSafeQuotesAllowed(Description)));
                    }
                    // For the filter options only null skips the filter. Any other value,
                    // including "" or "*", is compared with =, so "*" matches only a stored
                    // asterisk and "" matches only stored empty strings, never NULL.
                    if (FilterOption1 != null)
                    {
                        stringBuilder.AppendLine("AND FilterOption1 = @FilterOption1");
                        command.Parameters.AddWithValue("FilterOption1", FilterOption1);
                    }
                    if (FilterOption2 != null)
                    {
                        stringBuilder.AppendLine("AND FilterOption2 = @FilterOption2");
                        command.Parameters.AddWithValue("FilterOption2", FilterOption2);
                    }
                    if (FilterOption3 != null)
                    {
                        stringBuilder.AppendLine("AND FilterOption3 = @FilterOption3");
                        command.Parameters.AddWithValue("FilterOption3", FilterOption3);
                    }
                    if (FilterOption4 != null)
                    {
                        stringBuilder.AppendLine("AND FilterOption4 = @FilterOption4");
                        command.Parameters.AddWithValue("FilterOption4", FilterOption4);
                    }

                    // AppendLine put each condition on its own line, so the clauses stay separated
                    // in the final text.
                    command.CommandText = stringBuilder.ToString();

                    using (SqlDataReader spreadRead = command.ExecuteReader())
                    {
                        
                        while (spreadRead.Read())
                        {
                            // A NULL Description becomes an empty string and a NULL CustomerPrice
                            // stays null. LineItemMasterID and QuoteID are cast straight to Guid.
                            string sku = spreadRead["SKUIdentifier"].ToString();
                            string desc = string.Empty;
                            if (spreadRead["Description"] != DBNull.Value)
                            {
                                desc = spreadRead["Description"].ToString();
                            }
                            Guid lineItemMasterID = (Guid)spreadRead["LineItemMasterID"];
                            double? customerPrice = null;
                            if (spreadRead["CustomerPrice"] != DBNull.Value)
                            {
                                // The price goes through its string form into Double.Parse, so
                                // both the conversion and the parse use the current culture.
                                customerPrice = Double.Parse(spreadRead["CustomerPrice"].ToString());
                            }
                            Guid quoteId = (Guid)spreadRead["QuoteID"];
                            productBuilderRecordList.Add(new ProductBuilderRecord(sku, desc, lineItemMasterID, customerPrice, quoteId));
                        }

                    }
                }
            }
            return productBuilderRecordList;
        }

        /// <summary>
        /// Gets a LineItemMaster based on an SKUIdentifier
        /// </summary>
        /// <param name="SKUIdentifier">SKUIdentifier to retrieve</param>
        /// <returns> clsLineItemMaster </returns>
        public clsLineItemMaster GetProductBuilderLineItemMaster(string SKUIdentifier, Guid clientID)
        {
            // If no id is found, the master keeps whatever LineItemMasterID its constructor gives
            // it, and the loads below run with that value.
            clsLineItemMaster selectedLineItemMaster = new clsLineItemMaster();

            List<Guid> lineItemMasterIDs = new List<Guid>();
            using (SqlConnection connection = GetSqlConnection())
            {
                using (SqlCommand command = new SqlCommand())
                {
                    string sql;
                    sql = "SELECT LineItemsMasterID FROM LineItemMasterToSKUIdentifier WHERE SKUIdentifier = @SKUIdenfier";
                    command.CommandText = sql;
                    command.Connection = connection;
                    // A null SKU is sent as DBNull. Because = never matches NULL, no ids come back
                    // in that case.
                    command.Parameters.AddWithValue("SKUIdenfier", (object)SKUIdentifier ?? DBNull.Value);

                    using (SqlDataReader spreadRead = command.ExecuteReader())
                    {
                        while (spreadRead.Read())
                        {
                            Guid lineItemMasterID = (Guid)spreadRead[0];
                            lineItemMasterIDs.Add(lineItemMasterID);
                        }
                    }

                    // Only when the SKU maps to several masters is the list narrowed to those
                    // whose quote belongs to clientID. A single match is used without checking the
                    // client.
                    if (lineItemMasterIDs.Count > 1)
                    {


                        sql = @"SELECT LineItemMasterID FROM LineItemMaster LIM
                                        INNER JOIN Quotes Q ON LIM.QuoteID = Q.QuoteID
                                        WHERE ClientID = @ClientID
                                        AND LIM.LineItemMasterID IN ({0})";
                        command.Parameters.Clear();
                        command.Parameters.AddWithValue("ClientID", clientID);
                        StringBuilder stringBuilder = new StringBuilder();
                        // Adds one parameter per id. Three ids give "@id0, @id1, @id2", which
                        // String.Format places inside IN (...).
                        for (int i = 0; i < lineItemMasterIDs.Count; i++)
                        {
                            if (i > 0)
                            {
                                stringBuilder.Append(", @id" + i);
                            }
                            else
                            {
                                stringBuilder.Append("@id" + i);
                            }
                            command.Parameters.AddWithValue("id" + i, lineItemMasterIDs[i]);
                        }
                        sql = String.Format(sql, stringBuilder.ToString());
                        command.CommandText = sql;
                        // The list is cleared before the narrowed result is read. If none of the
                        // masters belongs to the client, the list ends up empty.
                        lineItemMasterIDs.Clear();
                        using (SqlDataReader clientRead = command.ExecuteReader())
                        {
                            while (clientRead.Read())
                            {
                                lineItemMasterIDs.Add((Guid)clientRead[0]);
                            }
                        }
                    }
                }
            }

            // The first remaining id is used. There is no ORDER BY, so with several ids left the
            // server's row order decides which one that is.
            if (lineItemMasterIDs.Count > 0)
            {
                selectedLineItemMaster.LineItemMasterID = lineItemMasterIDs[0];
            }
            // Loads the master first, then all its line items at the maximum line row schema
            // version, including unit configurations, on a separate connection.
            LoadLineItemMaster(ref selectedLineItemMaster);
            LineLoadingOptions options = new LineLoadingOptions();
            options.LoadUnitConfigurations = true;
            using (SqlConnection connection = GetSqlConnection())
            {
                LoadAllLineItemsForMaster(selectedLineItemMaster.LineItemMasterID, selectedLineItemMaster, QuoteRowSchemaVersions.MaxLineRowSchemaVersion, options, connection);
            }
            // ResetFieldsForCopy runs after both loads, so it acts on the master together with its
            // complete set of line items.
            selectedLineItemMaster.ResetFieldsForCopy(true, false, false, true, true, false);

            return selectedLineItemMaster;
        }

    }
}
