using System;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;
using ZALDETIA.LocalDataAccess;
using WeltaRia;
using WeltaRia.WebCommon;
using TormeVex.TerminalServer;

namespace TormeVex.Brands
{
    /// <summary>
    /// Summary description for BrandsHelper.
    /// </summary>
    public static class BrandsHelper
    {
        #region Public Methods

        /// <summary>
        /// This function will create the brands structure.
        /// </summary>
        /// <param name="sBrandsConnectionString"></param>
        /// <param name="eBrandStatus"></param>
        public static BrandList GetBrands(string sBrandsConnectionString, bool bRemote, BrandStatus eBrandStatus, DBSchemaVersions? SchemaVersion, bool TopLevelOnly, string dbPassword)
        {
            // Starts as an empty list so a missing local file still returns a list, never
            // null; load errors are passed on to the caller.
            BrandList lBrands = new BrandList();

            System.Data.SqlClient.SqlConnection oBrandsConn = null;
            IDbConnection oSharedPPConn = null;

            try
            {
                // When bRemote is true the string is a SQL Server connection string; otherwise it
                // is read as a file path, and a missing file quietly yields an empty list.
                if (bRemote)
                {
                    oBrandsConn = new System.Data.SqlClient.SqlConnection(sBrandsConnectionString);
                    oBrandsConn.Open();

                    lBrands = GetBrands(oBrandsConn, eBrandStatus, SchemaVersion, TopLevelOnly);
                }
                else if (File.Exists(sBrandsConnectionString))
                {
                    FileInfo brandsFileInfo = new FileInfo(sBrandsConnectionString);
                    // The extension is upper-cased, so ".mdb" and ".Db3" pick the same provider as
                    // ".MDB" and ".DB3".
                    string brandsFileExtension = brandsFileInfo.Extension.ToUpper();

                    if (brandsFileExtension == ".MDB")
                    {
                        oSharedPPConn = new System.Data.OleDb.OleDbConnection(GetOledbConnectionFromDatabaseLocation(sBrandsConnectionString));
                    }
                    else if (brandsFileExtension == ".DB3")
                    {
                        // The second argument asks the SQLiteConnection to parse the connection
                        // string as given.
                        oSharedPPConn = new System.Data.SQLite.SQLiteConnection(GetSQLiteConnectionFromDatabaseLocation(sBrandsConnectionString, dbPassword), true);
                    }
                    else
                    {
                        // This throw is passed on to the caller by the catch below.
                        throw new Exception("Unable to determine local database type for " + sBrandsConnectionString);
                    }

                    // Open happens after provider selection; if it throws, the finally still
                    // disposes the connection that was created.
                    oSharedPPConn.Open();

                    // A local file has no schema version passed from here, so the reading code
                    // treats every optional column as possibly present.
                    lBrands = GetBrands(oSharedPPConn, eBrandStatus, SchemaVersion, TopLevelOnly);

                }
            }
            catch
            {
                throw;
            }
            finally
            {
                // Each connection is closed only if open, then disposed separately, so a
                // half-built or failed connection is still released.
                if (oBrandsConn != null && oBrandsConn.State == ConnectionState.Open)
                {
                    oBrandsConn.Close();
                }

                if (oSharedPPConn != null && oSharedPPConn.State == ConnectionState.Open)
                {
                    oSharedPPConn.Close();
                }

                if (oBrandsConn != null)
                {
                    oBrandsConn.Dispose();
                }

                if (oSharedPPConn != null)
                {
                    oSharedPPConn.Dispose();
                }
            }

            return lBrands;
        }

        /// <summary>
        /// This function will create the brands structure.
        /// </summary>
        /// <param name="oBrandsConn"></param>
        /// <param name="eBrandStatus"></param>
        public static BrandList GetBrands(System.Data.SqlClient.SqlConnection oBrandsConn, BrandStatus eBrandStatus, DBSchemaVersions? SchemaVersion, bool TopLevelOnly)
        {
            // Any error during the query or read is passed on to the caller, so a partial list is
            // not returned.
            BrandList lBrands = new BrandList();

            try
            {
                using (System.Data.SqlClient.SqlCommand SelectCmd = oBrandsConn.CreateCommand())
                {
                    //Earlier schema version dont have a stored procedure in place to retrieve brands.
                    if (SchemaVersion == null || SchemaVersion < DBSchemaVersions.WrapperPKFramework)
                    {
                        //Build the select query
                        string sCommandText = "SELECT * FROM BRANDS";

                        // BrandStatus.Unknown means no status filter; the value is inserted as an
                        // integer, not as text.
                        if (eBrandStatus != BrandStatus.Unknown)
                        {
                            sCommandText += " WHERE BrandStatus = " + Convert.ToInt32(eBrandStatus).ToString();
                        }

                        // Rows come back sorted by DisplayName, and that order is the order of the
                        // returned list.
                        sCommandText += " ORDER BY DisplayName";

                        SelectCmd.CommandText = sCommandText;
                        SelectCmd.CommandType = CommandType.Text;
                    }
                    else
                    {
                        //Call the procedure.  This stored procedure should not return hotfix databases.
                        SelectCmd.CommandText = "GetBrands";
                        SelectCmd.CommandType = CommandType.StoredProcedure;
                        // The stored procedure always receives the status, including Unknown, so
                        // how Unknown is filtered depends on the procedure.
                        SelectCmd.Parameters.AddWithValue("@BrandStatus", Convert.ToInt32(eBrandStatus));
                    }

                    using (System.Data.SqlClient.SqlDataReader oRdr = SelectCmd.ExecuteReader())
                    {
                        //Set some list status variables
                        bool populateDefinesNom = false;
                        // x keeps the ordinal of DefinesNomenclature, or -1 if the column is
                        // absent; it is read only when populateDefinesNom is true.
                        int x = -1;

                        //I know the stored procedure returns this, but this is a better way
                        //to foreward compatible
                        for (int i = 0; i < oRdr.FieldCount; i++)
                        {
                            // The match is case-sensitive and exact, so a column named differently
                            // in case is not picked up.
                            if (oRdr.GetName(i) == "DefinesNomenclature")
                            {
                                populateDefinesNom = true;
                                x = i;
                            }
                        }

                        while (oRdr.Read())
                        {
                            //If this is the new brands, we already have what what we need to
                            //populate the brands.  
                            Brand oBrand = new Brand();
                            // These five columns are required; if one is missing or null in the
                            // row, the exception ends the whole read through the outer catch.
                            oBrand.BrandID = Convert.ToInt32(oRdr["BrandID"]);
                            oBrand.Status = (BrandStatus)Convert.ToInt32(oRdr["BrandStatus"]);
                            oBrand.BackendName = oRdr["BackendName"].ToString();
                            oBrand.DisplayName = oRdr["DisplayName"].ToString();
                            oBrand.DatabaseName = oRdr["DatabaseName"].ToString();

                            if (oRdr["BrandDescription"] != DBNull.Value)
                            {
                                oBrand.Description = oRdr["BrandDescription"].ToString();
                            }

                            // A null SchemaVersion means unknown, so the newer columns are tried,
                            // and the inner catch covers the case where they are missing.
                            if (SchemaVersion == null || SchemaVersion >= DBSchemaVersions.ProductSelectionQuickCodesAndImages)
                            {
                                // Each optional group has its own catch, so a missing column skips
                                // only that group and later groups are still tried.
                                try
                                {
                                    if (oRdr["ProductTreeImageLocation"] != DBNull.Value)
                                    {
                                        oBrand.ProductTreeImageLocation = oRdr["ProductTreeImageLocation"].ToString();
                                    }

                                    if (oRdr["PKVendorBackendName"] != DBNull.Value)
                                    {
                                        oBrand.PKVendorBackendName = oRdr["PKVendorBackendName"].ToString();
                                    }
                                }
                                catch
                                {
                                }
                            }

                            if (SchemaVersion == null || SchemaVersion >= DBSchemaVersions.WrapperPKFramework)
                            {
                                try
                                {
                                    if (oRdr["PublishBrandID"] != DBNull.Value)
                                    {
                                        // Direct casts need the column to be exactly int and bool;
                                        // any other stored type throws and the rest of this group
                                        // is skipped.
                                        oBrand.PublishBrandID = (int)oRdr["PublishBrandID"];
                                    }

                                    if (oRdr["IsTopLevel"] != DBNull.Value)
                                    {
                                        oBrand.IsTopLevel = (bool)oRdr["IsTopLevel"];
                                    }
                                }
                                catch
                                {
                                }
                            }

                            //Brand Info Link Information
                            if (SchemaVersion == null || SchemaVersion >= DBSchemaVersions.ShortSideAndRadiusDimensionFiltering)
                            {
                                try
                                {
                                    if (oRdr["InfoLinkURL"] != DBNull.Value)
                                    {
                                        oBrand.InfoLinkURL = (string)oRdr["InfoLinkURL"];
                                    }

                                    if (oRdr["InfoLinkIconURL"] != DBNull.Value)
                                    {
                                        oBrand.InfoLinkIconURL = (string)oRdr["InfoLinkIconURL"];
                                    }

                                    if (oRdr["InfoLinkToolTipMessage"] != DBNull.Value)
                                    {
                                        oBrand.InfoLinkToolTipMessage = (string)oRdr["InfoLinkToolTipMessage"];
                                    }
                                }
                                catch
                                {
                                }
                            }
                            // This group is read at every schema version; only a missing column is
                            // tolerated, while a bad value ends the whole read.
                            try
                            {
                                if (oRdr["UseRandomBaseAddresses"] != DBNull.Value)
                                {
                                    oBrand.UseRandomBaseAddresses = Convert.ToBoolean(oRdr["UseRandomBaseAddresses"]);
                                }

                                if (oRdr["StartingBaseAddress"] != DBNull.Value)
                                {
                                    oBrand.StartingBaseAddress = Convert.ToInt32(oRdr["StartingBaseAddress"]);
                                }
                            }
                            catch (IndexOutOfRangeException) { }

                            if (populateDefinesNom && !oRdr.IsDBNull(x))
                                oBrand.DefinesNomenclature = Convert.ToBoolean(oRdr[x]);

                            // When TopLevelOnly is set, brands are dropped unless IsTopLevel was
                            // read as true, so rows without that column are excluded.
                            if (!TopLevelOnly || oBrand.IsTopLevel)
                            {
                                lBrands.Add(oBrand);
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return lBrands;

        }

        /// <summary>
        /// This function will create the brands structure.
        /// </summary>
        /// <param name="oBrandsConn"></param>
        /// <param name="eBrandStatus"></param>
        public static BrandList GetBrands(IDbConnection oBrandsConn, BrandStatus eBrandStatus, DBSchemaVersions? SchemaVersion, bool TopLevelOnly)
        {
            // This overload always uses plain SQL, since a generic IDbConnection such as OLE DB or
            // SQLite has no stored procedure.
            BrandList lBrands = new BrandList();
            bool bReading = false;

            try
            {
                //Build the select query
                string sCommandText = "SELECT * FROM BRANDS";

                if (eBrandStatus != BrandStatus.Unknown)
                {
                    sCommandText += " WHERE BrandStatus = " + Convert.ToInt32(eBrandStatus).ToString();
                }

                sCommandText += " ORDER BY DisplayName";

                using (IDbCommand SelectCmd = oBrandsConn.CreateCommand())
                {
                    SelectCmd.CommandText = sCommandText;
                    SelectCmd.CommandType = CommandType.Text;

                    using (IDataReader oRdr = SelectCmd.ExecuteReader())
                    {
                        bReading = true;
                        //Set some list status variables
                        bool populateDefinesNom = false;
                        int x = -1;

                        for (int i = 0; i < oRdr.FieldCount; i++)
                        {
                            if (oRdr.GetName(i) == "DefinesNomenclature")
                            {
                                populateDefinesNom = true;
                                x = i;
                            }
                        }

                        while (oRdr.Read())
                        {
                            //If this is the new brands, we already have what what we need to
                            //populate the brands.  
                            Brand oBrand = new Brand();
                            oBrand.BrandID = Convert.ToInt32(oRdr["BrandID"]);
                            oBrand.Status = (BrandStatus)Convert.ToInt32(oRdr["BrandStatus"]);
                            oBrand.BackendName = oRdr["BackendName"].ToString();
                            oBrand.DisplayName = oRdr["DisplayName"].ToString();
                            oBrand.DatabaseName = oRdr["DatabaseName"].ToString();

                            if (oRdr["BrandDescription"] != DBNull.Value)
                            {
                                oBrand.Description = oRdr["BrandDescription"].ToString();
                            }

                            if (SchemaVersion == null || SchemaVersion >= DBSchemaVersions.ProductSelectionQuickCodesAndImages)
                            {
                                try
                                {
                                    if (oRdr["ProductTreeImageLocation"] != DBNull.Value)
                                    {
                                        oBrand.ProductTreeImageLocation = oRdr["ProductTreeImageLocation"].ToString();
                                    }

                                    if (oRdr["PKVendorBackendName"] != DBNull.Value)
                                    {
                                        oBrand.PKVendorBackendName = oRdr["PKVendorBackendName"].ToString();
                                    }
                                }
                                catch
                                {

                                }
                            }

                            if (SchemaVersion == null || SchemaVersion >= DBSchemaVersions.WrapperPKFramework)
                            {
                                try
                                {
                                    if (oRdr["PublishBrandID"] != DBNull.Value)
                                    {
                                        // Convert is used here instead of direct casts, because
                                        // local providers may store ints and flags as other
                                        // numeric types.
                                        oBrand.PublishBrandID = Convert.ToInt32(oRdr["PublishBrandID"]);
                                    }

                                    if (oRdr["IsTopLevel"] != DBNull.Value)
                                    {
                                        oBrand.IsTopLevel = Convert.ToBoolean(oRdr["IsTopLevel"]);
                                    }
                                }
                                catch
                                {

                                }
                            }

                            if (SchemaVersion == null || SchemaVersion >= DBSchemaVersions.ShortSideAndRadiusDimensionFiltering)
                            {
                                try
                                {
                                    if (oRdr["InfoLinkURL"] != DBNull.Value)
                                    {
                                        oBrand.InfoLinkURL = (string)oRdr["InfoLinkURL"];
                                    }

                                    if (oRdr["InfoLinkIconURL"] != DBNull.Value)
                                    {
                                        oBrand.InfoLinkIconURL = (string)oRdr["InfoLinkIconURL"];
                                    }

                                    if (oRdr["InfoLinkToolTipMessage"] != DBNull.Value)
                                    {
                                        oBrand.InfoLinkToolTipMessage = (string)oRdr["InfoLinkToolTipMessage"];
                                    }
                                }
                                catch
                                {

                                }
                            }

                            if (populateDefinesNom && !oRdr.IsDBNull(x))
                                oBrand.DefinesNomenclature = Convert.ToBoolean(oRdr[x]);

                            // Unlike the SQL Server overload, the random base address columns are
                            // not read here, so local brands keep their defaults.
                            if (!TopLevelOnly || oBrand.IsTopLevel)
                            {
                                lBrands.Add(oBrand);
                            }
                        }
                    }
                }
            }
            catch
            {
                // A local database whose brands query cannot run, such as a PK database with no
                // BRANDS table, has no brands; an error while reading the rows is passed on, so a
                // partial list is not returned.
                if (bReading)
                    throw;
            }

            return lBrands;
        }

        //Sets each lHFBrand's BrandID and BackendName.
        public static void SetHotFixBrandIDs(BrandList lBrands, BrandList lHFBrands)
        {
            //Since the Hotfix Brand's BrandID is what enables the BrandID
            //to be used as an index to the database array, we need to find the 
            //highest BrandID in the main database list and start the hotfix
            //brand IDs from there.
            int maxMainBrandID = 0;
            foreach (Brand oBrand in lBrands)
            {
                if (oBrand.BrandID > maxMainBrandID)
                {
                    maxMainBrandID = oBrand.BrandID;
                }
            }

            //Now cycle through the hotfix brands and set the brand id.
            foreach (Brand oBrand in lHFBrands)
            {
                // If lBrands is empty the count starts at 0, so the first hotfix gets ID 1.
                maxMainBrandID++;
                oBrand.SetHotFixBrandID(maxMainBrandID);
            }

        }

        //Finds a match in the main brands list to the hotfix brand's id.
        //Returns the brand if found.  Returns null if not found.
        private static Brand FindMatchingBrand(int BrandID, BrandList lBrands)
        {
            foreach (Brand oBrand in lBrands)
            {
                if (oBrand.BrandID.Equals(BrandID))
                {
                    return oBrand;
                }
            }
            return null;
        }


        /// <summary>
        /// Buils a connection string for the OLEDB provider, using the database location provided.
        /// </summary>
        /// <param name="sDatabaseLocation"></param>
        /// <returns></returns>
        public static string GetOledbConnectionFromDatabaseLocation(string sDatabaseLocation)
        {
            // sDatabaseLocation is concatenated as is, so a path containing ';' would break the
            // connection string.
            return "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DB_PASSWORD_PLACEHOLDER;Data Source=" + sDatabaseLocation + ";";
        }

        /// <summary>
        /// Buils a connection string for the SQLite provider, using the database location provided.
        /// </summary>
        /// <param name="sDatabaseLocation"></param>
        /// <returns></returns>
        public static string GetSQLiteConnectionFromDatabaseLocation(string sDatabaseLocation, string dbPassword)
        {
            // An empty or null password leaves out the Password key, so the database is opened
            // without encryption settings.
            if (dbPassword != null && dbPassword.Length > 0)
            {
                // New=True lets SQLite create the file if it does not exist; the caller checks
                // File.Exists first.
                return "Data Source=" + sDatabaseLocation + ";Version=3;New=True;Compress=True;Password=" + dbPassword + ";";
            }
            else
            {
                return "Data Source=" + sDatabaseLocation + ";Version=3;New=True;Compress=True;";
            }
        }

        /// <summary>
        /// This function will return the numeric brand pk version for the designated information or -1 if no match is found
        /// </summary>
        /// <param name="iConfiguratorType"></param>
        /// <param name="iPkVersion"></param>
        /// <param name="iBrandID"></param>
        /// <param name="sBraberenConnectionString"></param>
        public static int GetBrandPKVersion(int iConfiguratorType, int iPkVersion, int iBrandID, string sBraberenConnectionString)
        {
            // -1 is returned both when no version is found and when the connection or query fails.
            int iBrandPKVersion = -1;

            try
            {
                using (System.Data.SqlClient.SqlConnection oBraberenConn = new System.Data.SqlClient.SqlConnection(sBraberenConnectionString))
                {
                    oBraberenConn.Open();

                    iBrandPKVersion = BrandsHelper.GetBrandPKVersion(iConfiguratorType, iPkVersion, iBrandID, oBraberenConn);
                }
            }
            catch
            {
            }

            return iBrandPKVersion;
        }

        /// <summary>
        /// This function will return the numeric brand pk version for the designated information or -1 if no match is found
        /// </summary>
        /// <param name="iConfiguratorType"></param>
        /// <param name="iPkVersion"></param>
        /// <param name="iBrandID"></param>
        /// <param name="oBraberenConn"></param>
        public static int GetBrandPKVersion(int iConfiguratorType, int iPkVersion, int iBrandID, System.Data.SqlClient.SqlConnection oBraberenConn)
        {
            int iBrandPKVersion = -1;

            try
            {
                // MAX returns one row holding NULL when nothing matches, and the IsDBNull check
                // turns that into -1.
                using (System.Data.SqlClient.SqlCommand oSqlCmd = new System.Data.SqlClient.SqlCommand("SELECT MAX(BrandPKVersion) FROM BrandVersions WHERE ConfiguratorType = " + iConfiguratorType.ToString() + " AND PKVersion = " + iPkVersion.ToString() + " AND BrandID = " + iBrandID.ToString(), oBraberenConn))
                {
                    oSqlCmd.CommandType = CommandType.Text;

                    using (System.Data.SqlClient.SqlDataReader oRdr = oSqlCmd.ExecuteReader())
                    {
                        if (oRdr.Read())
                        {
                            if (!oRdr.IsDBNull(0))
                            {
                                // GetInt32 needs the column to be a SQL int; any other type throws.
                                iBrandPKVersion = oRdr.GetInt32(0);
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return iBrandPKVersion;
        }

        /// <summary>
        /// For non-brand based PK's (i.e. Cabinet Vision, KCD, etc.), this function gets created a Brand structure with default values for use with the PP2 platform
        /// </summary>
        public static Brand GetDefaultBrand(string sDatabaseName)
        {
            return GetDefaultBrand(sDatabaseName, "Main PK");
        }

        static public Brand GetDefaultBrand(string sDatabaseName, string sDisplayName)
        {
            //Construct the default brand
            Brand oBrand = new Brand();
            // BrandID 0 is the same ID that hotfix rows use for the main database.
            oBrand.BrandID = 0;
            oBrand.Status = BrandStatus.Active;
            oBrand.BackendName = String.Empty;
            oBrand.Description = "This brand represents the default Window and Door Configurator PK.";
            oBrand.DisplayName = sDisplayName;
            oBrand.DatabaseName = sDatabaseName;

            return oBrand;
        }

        /// <summary>
        /// Searches the provided folder for a supported PP database.  This will only check
        /// for the stub database, not for individual brand databases.  For compatibility
        /// purposes, the folder still has to be provided.
        /// </summary>
        static public BrandDatabaseType Exists_PPlusDBFile(string PKFolder)
        {
            // The .mdb file is checked first, so when both files exist the Access database is
            // chosen.
            BrandDatabaseType ourdbtype = BrandDatabaseType.NotFound;
            DirectoryInfo pkFolderInfo = new DirectoryInfo(PKFolder);
            string localDBFolder = pkFolderInfo.FullName;

            if (File.Exists(Path.Combine(localDBFolder, "ParadigmPlus.mdb")))
            {
                ourdbtype = BrandDatabaseType.Access;
            }
            else if (File.Exists(Path.Combine(localDBFolder, "ParadigmPlus.db3")))
            {
                ourdbtype = BrandDatabaseType.SqlLite;
            }

            return ourdbtype;
        }

        /// <summary>
        /// Brand files are output in particular folders based on their PKVersion.
        /// Because the PP1 editor treats the databases differently, the version given is negative.
        /// This function takes in a brand (typically a main, pk) brand, and returns the subfolder
        /// that the editor would (typically) output brand files to.
        /// </summary>
        static public string GetEditorOutputPathDirectory(Brand oBrand)
        {
            // The folder name carries the negated version, so PKVersion 12 gives "pk-12"; a null
            // brand or a version of 0 or less gives "pk-1".
            return "pk" + ((oBrand != null && oBrand.PKVersion > 0) ? (-oBrand.PKVersion).ToString() : "-1");
        }

        /// <summary>
        /// Gets all Hot Fix Brands.
        /// </summary>
        /// <param name="ConnectionString"></param>
        /// <returns></returns>
        public static BrandList GetHotFixBrands(string ConnectionString, BrandList lBrands)
        {
            BrandList lHFBrands = new BrandList();

            try
            {
                using (System.Data.SqlClient.SqlConnection oCPConn = new System.Data.SqlClient.SqlConnection(ConnectionString))
                {
                    oCPConn.Open();

                    lHFBrands = GetHotFixBrands(oCPConn, lBrands);
                }
            }
            catch
            {
            }

            // A connection failure returns an empty list without renumbering anything.
            return lHFBrands;
        }

        public static BrandList GetHotFixBrands(System.Data.SqlClient.SqlConnection oCPConn, BrandList lBrands)
        {
            BrandList lHFBrands = new BrandList();

            try
            {
                string sCommand = "SELECT * FROM HotFixDatabases ORDER BY BrandID";

                using (System.Data.SqlClient.SqlCommand oCmd = new System.Data.SqlClient.SqlCommand(sCommand, oCPConn))
                {
                    oCmd.CommandType = CommandType.Text;

                    using (System.Data.SqlClient.SqlDataReader oRdr = oCmd.ExecuteReader())
                    {
                        while (oRdr.Read())
                        {
                            Brand oNewBrand = new Brand();

                            //First, we setup the basic standard Brand Properties
                            int iBrandID;
                            // A BrandID that cannot be parsed, including a null value, is treated
                            // as 0, which marks the row as the main hotfix database.
                            if (!int.TryParse(oRdr["BrandID"].ToString(), out iBrandID))
                            {
                                iBrandID = 0;
                            }
                            oNewBrand.BrandID = iBrandID;
                            oNewBrand.DatabaseName = oRdr["DatabaseName"].ToString();

                            //Now we specify that it's a hot fix and other hotfix specific properties.
                            oNewBrand.IsHotFix = true;
                            oNewBrand.IsHotFixMainDB = oNewBrand.BrandID.Equals(0) ? true : false;
                            // Int32.Parse throws on a bad PKVersion; that aborts the whole loop
                            // and the error reaches the caller.
                            oNewBrand.PKVersion = Int32.Parse(oRdr["PKVersion"].ToString());

                            //Get the rest of the properties from the main brand db.
                            Brand oMatchBrand = FindMatchingBrand(oNewBrand.BrandID, lBrands);
                            // A main hotfix row (ID 0) gets its "MainHotFix" name only when some
                            // main brand has BrandID 0, as the default brand does.
                            if (oMatchBrand != null)
                            {
                                oNewBrand.BackendName = oMatchBrand.BackendName;
                                oNewBrand.DisplayName = oMatchBrand.DisplayName + " Hotfix";
                                oNewBrand.ProductTreeImageLocation = oMatchBrand.ProductTreeImageLocation;
                                oNewBrand.PKVendorBackendName = oMatchBrand.PKVendorBackendName;
                                oNewBrand.InfoLinkURL = oMatchBrand.InfoLinkURL;
                                oNewBrand.InfoLinkIconURL = oMatchBrand.InfoLinkIconURL;
                                oNewBrand.InfoLinkToolTipMessage = oMatchBrand.InfoLinkToolTipMessage;
                                oNewBrand.DefinesNomenclature = oMatchBrand.DefinesNomenclature;
                                oNewBrand.IsTopLevel = oMatchBrand.IsTopLevel;
                                oNewBrand.PublishBrandID = oMatchBrand.PublishBrandID;

                                if (oNewBrand.IsHotFixMainDB == true)
                                {
                                    oNewBrand.BackendName = "MainHotFix";
                                    oNewBrand.DisplayName = "Main PK Hotfix";
                                }
                            }

                            //For whatever reason, if we weren't able to find a matching brand,
                            //there may be some data missing.  Better to just not include the 
                            //brand.
                            if (!string.IsNullOrEmpty(oNewBrand.BackendName))
                            {
                                lHFBrands.Add(oNewBrand);
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            //Now, we have to set a unique BrandID to each Hotfix brand.
            SetHotFixBrandIDs(lBrands, lHFBrands);

            return lHFBrands;
        }

        public static string GetSqlConnectionFromParadigmConnection(string ConnectionString, string ReplacementDBName)
        {
            return GetSqlConnectionFromParadigmConnection(ConnectionString, SQLHelper.GetConnectionStringField(ConnectionString, "database"), ReplacementDBName);
        }

        public static string GetSqlConnectionFromParadigmConnection(string ConnectionString, string DBName, string ReplacementDBName)
        {
            // Only the value of the database field is swapped; other fields are left as they are.
            return Regex.Replace(ConnectionString, @"(?i)((?:^|;)\s*(?:database|initial\s+catalog)\s*=\s*)" + Regex.Escape(DBName) + @"(?=\s*(?:;|$))", m => m.Groups[1].Value + ReplacementDBName);
        }

        public static BrandList GetBrands(string ClientDatabaseFolder, BrandStatus eBrandStatus, bool TopLevelOnly,
            bool UseSharedAppFolderForTerminalServices, SharedDatabasesForTerminalServices SharedDBsForTS, int TerminalServicesSharedPKDatabaseMinimumPKVersion)
        {
            
            string sDatabase = string.Empty;
            string pkCacheFolder = Path.Combine(ClientDatabaseFolder, @"Configurators\PP\PP1\");
            string maxLocalSharedPKCacheFolder = "";
            DirectoryInfo pkCacheDirInfo = new DirectoryInfo(pkCacheFolder);

            int maxLocalPKDatabaseFolderVersion = -1;
            int maxLocalSharedPKDatabaseFolderVersion= -1;

            string maxPKDatabaseFolder;

            BrandDatabaseType LocalDatabaseExists;

            if (pkCacheDirInfo.Exists)
            {
                DirectoryInfo[] localSpecificPKDatabaseFolders = pkCacheDirInfo.GetDirectories("pk*");
                
                int tempPKDBVer=-1;
                foreach (DirectoryInfo nextPKDatabaseFolder in localSpecificPKDatabaseFolders)
                {
                    // Substring(2) strips the "pk" prefix; names like "pk-12" parse as negative
                    // and lose to any positive version.
                    if (int.TryParse(nextPKDatabaseFolder.Name.Substring(2), out tempPKDBVer))
                    {
                        if (tempPKDBVer > maxLocalPKDatabaseFolderVersion)
                        {
                            maxLocalPKDatabaseFolderVersion = tempPKDBVer;
                        }
                    }
                }
            }

            // The shared folder is used only in a terminal session, with the option enabled and
            // the PK flag set.
            if (UseSharedAppFolderForTerminalServices && TerminalServer.TerminalServer.IsTerminalSession() && SharedDBsForTS.HasFlag(SharedDatabasesForTerminalServices.PK))
            {
                maxLocalSharedPKCacheFolder = Path.Combine(TerminalServer.TerminalServer.GetTrueBaseDirectory(), @"Configurators\PP\PP1\");
                DirectoryInfo sharedPKCacheDirInfo = new DirectoryInfo(maxLocalSharedPKCacheFolder);

                if (sharedPKCacheDirInfo.Exists)
                {
                    DirectoryInfo[] sharedSpecificPKDatabaseFolders = sharedPKCacheDirInfo.GetDirectories("pk*");

                    int tempPKDBVer=-1;
                    foreach (DirectoryInfo nextPKDatabaseFolder in sharedSpecificPKDatabaseFolders)
                    {
                        if (int.TryParse(nextPKDatabaseFolder.Name.Substring(2), out tempPKDBVer))
                        {
                            if (tempPKDBVer > maxLocalSharedPKDatabaseFolderVersion)
                            {
                                maxLocalSharedPKDatabaseFolderVersion = tempPKDBVer;
                            }
                        }
                    }
                }
            }

            // With no shared catalog, the per-user one is used. If neither exists, the path ends
            // in "pk-1", no file is found, and an empty list results.
            if (maxLocalSharedPKDatabaseFolderVersion == -1)
            {
                maxPKDatabaseFolder = Path.Combine(pkCacheFolder, ("pk" + maxLocalPKDatabaseFolderVersion.ToString()));
            }
            else
            {
                // A shared catalog below the minimum version falls back to the per-user folder,
                // even when that folder is older or missing.
                if (maxLocalSharedPKDatabaseFolderVersion >= TerminalServicesSharedPKDatabaseMinimumPKVersion)
                {
                    maxPKDatabaseFolder = Path.Combine(maxLocalSharedPKCacheFolder, ("pk" + maxLocalSharedPKDatabaseFolderVersion.ToString()));
                }
                else
                {
                    maxPKDatabaseFolder = Path.Combine(pkCacheFolder, ("pk" + maxLocalPKDatabaseFolderVersion.ToString()));
                }
            }

            LocalDatabaseExists = Exists_PPlusDBFile(maxPKDatabaseFolder);

            if (LocalDatabaseExists == BrandDatabaseType.Access)
            {
                sDatabase = Path.Combine(maxPKDatabaseFolder, "ParadigmPlus.mdb");
            }
            else if (LocalDatabaseExists == BrandDatabaseType.SqlLite)
            {
                sDatabase = Path.Combine(maxPKDatabaseFolder, "ParadigmPlus.db3");
            }

            // When no database file is found, sDatabase stays empty, the File.Exists check fails,
            // and an empty list is returned.
            return GetBrands(sDatabase, false, eBrandStatus, null, TopLevelOnly, DBSecurity.GetLocalDBPassword(LocalDatabaseExists, sDatabase));
        }

        public static BrandList GetBrands(string ppDatabase, BrandStatus brandStatus, bool topLevelOnly, BrandDatabaseType dbType)
        {
            return GetBrands(ppDatabase, false, brandStatus, null, topLevelOnly, DBSecurity.GetLocalDBPassword(dbType, ppDatabase));
        }

        #endregion

    }
}
