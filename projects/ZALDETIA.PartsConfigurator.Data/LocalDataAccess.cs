/*
 * Reads a parts catalog from Jet database files over OLE DB. Initialize must run first: it opens
 * the main file and, with brands enabled, each brand's file, probes each file's schema level,
 * stores the entries in m_oPKBrandIdToConnection, and builds the security, brand, type and token
 * restrictions that later queries append. Each query then builds its SQL per entry, adding only
 * the columns and joins that entry's schema level supports. It runs against every file, or only
 * those whose AdditionalDatabaseID matches, and merges the rows. Parts and tree nodes carry that
 * ID, so follow-up calls return to the same file.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.OleDb;
using System.IO;
using System.Linq;
using System.Text;
using TormeVex;
using TormeVex.Brands;
using ZALDETIA.PartsConfigurator;
using ZALDETIA.User;

namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>
    /// Data access for a parts catalog held in Jet databases: one main file under key 0, plus one
    /// file per brand keyed by that brand's BrandID. Every public query walks this map, or picks
    /// entries from it by AdditionalDatabaseID, and merges the results.
    /// </summary>
    public class LocalDataAccess : IDataAccess
    {
        #region Member Vars

        private bool m_DebugMode = false;
        private clsUser m_User;
        /// <summary>
        /// Set once by Initialize, and read on every call for UseTokenFiltering and
        /// NonStockPartType. Initialize dereferences the AppConfig argument, so that argument
        /// cannot be null.
        /// </summary>
        private PartsAppConfig m_AppConfig;
        /// <summary>
        /// SQL text built from the security XML. It is appended straight after the other conditions
        /// of the root, child and spacer tree queries and is passed to the full-tree builds, so it
        /// has to read as a continuation of their WHERE clause.
        /// </summary>
        private string m_sSecurityRestrictionForTree;
        /// <summary>
        /// Search counterpart of m_sSecurityRestrictionForTree. GetPartList and ExtendedSearch both
        /// hand it to GetBasePartSearchWhereClause for every file they query.
        /// </summary>
        private string m_sSecurityRestrictionForSearch;
        /// <summary>
        /// Appended to GetTreeRootNodes and passed to the full-tree builds. The child, spacer and
        /// child-part queries never add it.
        /// </summary>
        private string m_sBrandRestriction;
        /// <summary>
        /// Search counterpart of m_sBrandRestriction, handed to GetBasePartSearchWhereClause by
        /// GetPartList and ExtendedSearch.
        /// </summary>
        private string m_sBrandRestrictionForSearch;
        private string m_sTypeRestriction;
        /// <summary>
        /// Never null after Initialize, which replaces a null list with an empty one. With brands
        /// enabled it supplies the brand files to open, and it turns mapped PK brand IDs into
        /// backend names.
        /// </summary>
        private BrandList m_oBrands;
        /// <summary>
        /// Key 0 is the main file and the other keys are brand IDs. Each value holds a connection
        /// string, a schema level and an AdditionalDatabaseID. Several values can share one
        /// AdditionalDatabaseID, as when a brand has no PK vendor, so a filter by that ID can query
        /// more than one file. Loops visit entries in the dictionary's enumeration order.
        /// </summary>
        private Dictionary<int, PartsDatabaseInfo> m_oPKBrandIdToConnection;

        /// <summary>
        /// Copied from Initialize's EnableBrands argument. When it is false,
        /// GetAdditionalDataBaseID(int) returns 0 for every PK brand.
        /// </summary>
        private bool _enableBrands = false;
        /// <summary>
        /// True only for a user whose security XML grants PartsOnlyDealer. It then adds
        /// AvailableForPartsOnlyDealer = true to the root, child, spacer and child-part queries,
        /// and it is passed to the search and full-tree builders.
        /// </summary>
        private bool _partsOnlyDealer;
        /// <summary>
        /// Passed to every token filter. The root, child and spacer queries apply it only when
        /// UseTokenFiltering is on and the file has TokensAndTags.
        /// </summary>
        private int _tokenID = 0;

        #endregion

        #region Constructors
        /// <summary>
        /// Leaves the map null, so any query that walks it throws a NullReferenceException until
        /// Initialize has run.
        /// </summary>
        public LocalDataAccess()
        {
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Order matters here. The main database must be registered under key 0 before any brand
        /// file, because GetAdditionalDataBaseID(string) reads entry 0. Brand entries must be
        /// registered before GetPartBrandIDsForPKBrand, which only looks up keys that are already
        /// in the map.
        /// </summary>
        public void Initialize(string DataBasePath, bool DebugMode, clsUser User, PartsAppConfig AppConfig, string SecurityXML,
            int CurrentPKBrandID, BrandList oBrands, bool EnableBrands, System.Func<List<int>> CustomAllowedBrand, ClientInfo client, DiscountInfoList discounts, string tokenName,
            bool vendorPKUsesVendorClients, Dictionary<string, ConfiguratorInfoByPKVendor> pkVendorConfiguratorInfoByBackendName)
        {
            // With no user, _partsOnlyDealer stays false and no parts-only filtering is applied.
            if (User != null)
            {
                // Reads the user's own SecurityXML property, not the SecurityXML argument from
                // which the tree, search and brand restrictions are built below.
                _partsOnlyDealer = UserSecurityParser.ValidateSecurity(User.SecurityXML, "PartsOnlyDealer");
            }

            // Substituting an empty list keeps the brand loop, GetPKBrandName and the PK brand
            // name lookup in GetPartList from ever meeting a null list.
            m_oBrands = oBrands != null ? oBrands : new BrandList();
            // A new map on every call, so a second Initialize replaces the earlier files rather
            // than failing on duplicate keys.
            m_oPKBrandIdToConnection = new Dictionary<int, PartsDatabaseInfo>();

            // A missing main database throws here, before any field is assigned.
            VerifyDataBase(DataBasePath, true);
            // The main entry gets no PKVendor, and its AdditionalDatabaseID is never set, so it
            // keeps the PartsDatabaseInfo default.
            PartsDatabaseInfo databaseInfo = new PartsDatabaseInfo
            {
                DatabaseConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DATABASE_PASSWORD;Data Source=" + DataBasePath + ";",
                DataProviderType = DataProviderType.Jet
            };
            // This connection serves only the schema probes and closes at the end of the using
            // block. Every later query opens and closes its own connection for each file it
            // visits.
            using (OleDbConnection connection = new OleDbConnection(databaseInfo.DatabaseConnectionString))
            {
                connection.Open();
                // Every later HasSchema check on this entry reads this value, so it decides which
                // columns, joins and restrictions the queries against this file include.
                databaseInfo.SchemaVersion = GetCurrentVersion(connection);
            }
            // Each entry, main or brand, receives the same client, discounts and vendor settings.
            // GetDiscounts and GetClient later read them back through DataAccessCommon.
            databaseInfo.SetClientInfoAndDiscounts(client, discounts, vendorPKUsesVendorClients, pkVendorConfiguratorInfoByBackendName);
            m_oPKBrandIdToConnection.Add(0, databaseInfo);
            m_User = User;
            m_DebugMode = DebugMode;
            m_AppConfig = AppConfig;

            // These stay false and null unless a PK brand is selected, which tells
            // BrandRestriction not to narrow results to one PK brand's part brands.
            bool bGetPartBrands = false;
            List<int> allowedBrands = null;

            this._enableBrands = EnableBrands;
            if (EnableBrands)
            {
                // A brand whose file is missing is skipped without an error and gets no map entry.
                // GetAdditionalDataBaseID(int) then returns -1 for that brand, and
                // GetMappedTreePosition returns null for it.
                foreach (Brand brand in m_oBrands)
                {
                    // BrandID 0 is the main database's key, so only positive IDs get a file of
                    // their own. A duplicate BrandID would make Dictionary.Add throw.
                    if (brand.BrandID > 0)
                    {
                        // The brand file sits in the same folder as the main database and is named
                        // "<BackendName>.ParadigmPlusParts.mdb". The path must contain a
                        // backslash, or LastIndexOf returns -1 and Substring throws.
                        string BrandFilePath = DataBasePath.Substring(0, DataBasePath.LastIndexOf(@"\")) + "\\" + brand.BackendName + ".ParadigmPlusParts.mdb";
                        if (VerifyDataBase(BrandFilePath, false))
                        {
                            // Reassigning the local variable leaves the main entry alone; the map
                            // already holds that object by reference under key 0.
                            databaseInfo = new PartsDatabaseInfo
                            {
                                DatabaseConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Jet OLEDB:Database Password=DATABASE_PASSWORD;Data Source=" + BrandFilePath + ";",
                                PKVendor = brand.PKVendorBackendName,
                                DataProviderType = DataProviderType.Jet
                            };
                            databaseInfo.SetClientInfoAndDiscounts(client, discounts, vendorPKUsesVendorClients, pkVendorConfiguratorInfoByBackendName);
                            // The entry is added before AdditionalDatabaseID and SchemaVersion are
                            // set. Those are set on the same object afterwards, so the map still
                            // sees them.
                            m_oPKBrandIdToConnection.Add(brand.BrandID, databaseInfo);

                            if (!string.IsNullOrEmpty(brand.PKVendorBackendName))
                            {
                                // Brands with no PK vendor keep the default AdditionalDatabaseID,
                                // so their parts are tagged as though they came from the main
                                // database.
                                databaseInfo.AdditionalDatabaseID = GetAdditionalDataBaseID(brand.PKVendorBackendName);
                            }

                            // Brand files are probed one by one, so each can be at a different
                            // schema level from the main file and from the other brand files.
                            // Every query checks the level per file.
                            using (OleDbConnection connection = new OleDbConnection(databaseInfo.DatabaseConnectionString))
                            {
                                connection.Open();
                                databaseInfo.SchemaVersion = GetCurrentVersion(connection);
                            }
                        }
                    }
                }
            }

            // The brand restriction only narrows to specific brands when a PK brand is selected.
            // If that PK brand has no loaded file, allowedBrands is an empty list.
            if (CurrentPKBrandID > 0)
            {
                bGetPartBrands = true;
                // With brands disabled only key 0 is in the map, so any positive CurrentPKBrandID
                // yields an empty list here.
                allowedBrands = GetPartBrandIDsForPKBrand(CurrentPKBrandID);
            }

            // Both restrictions come from the SecurityXML argument and are computed once. Later
            // queries append the stored text without rebuilding it.
            m_sSecurityRestrictionForTree = DataAccessCommon.SecurityRestrictionForTree(SecurityXML);
            m_sSecurityRestrictionForSearch = DataAccessCommon.SecurityRestrictionForSearch(SecurityXML);
            // The second argument negates ReturnAllBrandsIfNoneSpecifiedInSecurity. This same call
            // fills m_sBrandRestrictionForSearch through its out parameter.
            m_sBrandRestriction = DataAccessCommon.BrandRestriction(SecurityXML, !AppConfig.ReturnAllBrandsIfNoneSpecifiedInSecurity,
                bGetPartBrands, allowedBrands, out m_sBrandRestrictionForSearch, CustomAllowedBrand);

            // Reset first, so a repeated Initialize under another behavior type clears a type
            // restriction left from an earlier call.
            m_sTypeRestriction = "";
            // Only Catalog behavior adds a type restriction, and only the tree child query
            // (GetTreeChildren) applies it.
            if (AppConfig.PartConfiguratorBehaviorType == PartConfiguratorBehaviorType.Catalog)
            {
                m_sTypeRestriction = DataAccessCommon.TypeRestriction();
            }

            // If the token name is not found, _tokenID stays 0.
            if (!string.IsNullOrWhiteSpace(tokenName))
            {
                // Runs last because GetTokenNodeID walks the map and reads only entries with
                // AdditionalDatabaseID 0 and TokensAndTags, so every file must already be
                // registered.
                _tokenID = GetTokenNodeID(tokenName);
            }
        }

        /// <summary>
        /// Probes for columns and tables, newest first, and returns the first schema level that
        /// exists. The checks rely on each level including everything from the levels before it, so
        /// a new level must go at the top of this chain. A file that passes no probe is treated as
        /// Initial.
        /// </summary>
        private PartSchemaVersion GetCurrentVersion(OleDbConnection connection)
        {
            // "WHERE 1=0" returns no rows, so each probe only tests whether the column or table
            // exists and reads no data.
            if (DoesQueryExecute(@"SELECT FractionalQuantityAvailable FROM Parts WHERE 1=0", connection))
            {
                // Example: a file with a LeadTime column but no FractionalQuantityAvailable column
                // and no PartClientGroupings table fails the first two probes and returns LeadTime
                // at the third.
                return PartSchemaVersion.FractionalQuantityAvailable;
            }

            // Table-level probes select the constant 1, so no particular column has to exist in
            // the table.
            if (DoesQueryExecute(@"SELECT 1 FROM PartClientGroupings WHERE 1=0", connection))
            {
                return PartSchemaVersion.PartClientGroups;
            }

            if (DoesQueryExecute(@"SELECT LeadTime FROM Parts WHERE 1=0", connection))
            {
                return PartSchemaVersion.LeadTime;
            }

            if (DoesQueryExecute(@"SELECT PartID FROM PartsToClients WHERE 1=0", connection))
            {
                return PartSchemaVersion.PartTreeFiltering;
            }

            if (DoesQueryExecute(@"SELECT ImageLocation FROM Brands WHERE 1=0", connection))
            {
                return PartSchemaVersion.TreeImages;
            }

            if (DoesQueryExecute(@"SELECT DiscountCodeName FROM Parts WHERE 1=0", connection))
            {
                return PartSchemaVersion.DiscountCodeName;
            }

            if (DoesQueryExecute(@"SELECT 1 FROM AdditionalPartsDatabases WHERE 1=0", connection))
            {
                return PartSchemaVersion.AdditionalPartsDBs;
            }

            if (DoesQueryExecute(@"SELECT ReplacementItemMasterCode FROM Parts WHERE 1=0", connection))
            {
                return PartSchemaVersion.ReplacementItemMasterCode;
            }

            if (DoesQueryExecute(@"SELECT CutLengthUnitOfMeasure FROM Parts WHERE 1=0", connection))
            {
                return PartSchemaVersion.CutLengthUnit;
            }

            if (DoesQueryExecute(@"SELECT DiscountName FROM Parts WHERE 1=0", connection))
            {
                return PartSchemaVersion.DiscountName;
            }

            if (DoesQueryExecute(@"SELECT PKBrandID FROM PKBrandsToBrands WHERE 1=0", connection))
            {
                return PartSchemaVersion.PKBrandsToBrands;
            }

            if (DoesQueryExecute(@"SELECT DXFFileName,PPXFileName FROM Parts WHERE 1=0", connection))
            {
                return PartSchemaVersion.StockUnitColumns;
            }

            if (DoesQueryExecute(@"SELECT ID FROM TokenNodes WHERE 1=0", connection))
            {
                return PartSchemaVersion.TokensAndTags;
            }

            return PartSchemaVersion.Initial;
        }

        /// <summary>
        /// Returns true only when the statement runs without an exception. Any failure, including a
        /// missing column, a missing table or a provider error, counts as false.
        /// </summary>
        private bool DoesQueryExecute(string sQuery, OleDbConnection connection)
        {
            bool success = false;
            try
            {
                using (OleDbCommand command = new OleDbCommand(sQuery, connection))
                {
                    // Only whether this throws matters. A statement that returns no rows makes
                    // ExecuteScalar return null without an error.
                    command.ExecuteScalar();
                }
                success = true;
                return true;
            }
            catch
            {
            }

            // Reached only through the catch, so success is still false here.
            return success;
        }

        /// <summary>
        /// Returns false for a missing file. When ThrowError is true it throws
        /// FileNotFoundException instead. Only the main database uses ThrowError; missing brand
        /// files are skipped.
        /// </summary>
        private bool VerifyDataBase(string DataBasePath, bool ThrowError)
        {
            bool success = true;

            // File.Exists also returns false for a null or empty path and for a path the process
            // may not read, so those count as missing too.
            if (!File.Exists(DataBasePath))
            {
                success = false;
                if (ThrowError)
                    throw new FileNotFoundException("Database " + DataBasePath + " is missing");
            }

            return success;
        }

        /// <summary>
        /// Doubles single quotes so the value can sit inside a '...' SQL literal. A null becomes an
        /// empty string, so a null part number matches PartNumber = ''.
        /// </summary>
        private static string QuoteSqlValue(string value)
        {
            // Example: O'Neil becomes O''Neil, which Jet reads back as O'Neil inside the quotes.
            return (value ?? string.Empty).Replace("'", "''");
        }

        public bool DebugMode
        {
            get { return m_DebugMode; }
            set { m_DebugMode = value; }
        }

        /// <summary>
        /// Returns the part BrandIDs that belong to a PK brand, read from that brand's own file.
        /// Key 0, or a file older than PKBrandsToBrands, returns every ID in Brands. An unknown key
        /// returns an empty list.
        /// </summary>
        public List<int> GetPartBrandIDsForPKBrand(int iPkBrandID)
        {
            // Starts empty and is returned unchanged for an unknown key or a file with no matching
            // rows.
            List<int> brandsList = new List<int>();
            // Checked before any connection opens, so an unknown key runs no query at all.
            if (!m_oPKBrandIdToConnection.ContainsKey(iPkBrandID))
                return brandsList;

            string sQuery = "SELECT ID FROM Brands";
            // Key 0 always reads every brand in the main file, even when that file has
            // PKBrandsToBrands, because the iPkBrandID > 0 test fails first.
            if (iPkBrandID > 0 && m_oPKBrandIdToConnection[iPkBrandID].HasSchema(PartSchemaVersion.PKBrandsToBrands))
            {
                // Example: PK brand 12 reads the BrandID values of rows with PKBrandID = 12 from
                // brand 12's own file. The alias lets the reader below ask for ID whichever query
                // ran.
                sQuery = "SELECT BrandID AS ID FROM PKBrandsToBrands WHERE PKBrandID = " + iPkBrandID.ToString();
            }

            // Opens the PK brand's own file, not the main file, so the IDs returned are the ones
            // stored in that brand's file.
            using (OleDbConnection connection = new OleDbConnection(m_oPKBrandIdToConnection[iPkBrandID].DatabaseConnectionString))
            {
                connection.Open();

                using (OleDbCommand command = new OleDbCommand(sQuery, connection))
                {
                    command.CommandType = CommandType.Text;

                    using (OleDbDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Convert.ToInt32 accepts any numeric column type but throws on a NULL
                            // ID.
                            brandsList.Add(Convert.ToInt32(reader["ID"]));
                        }
                        reader.Close();
                    }
                }
            }

            return brandsList;
        }

        /// <summary>
        /// Searches the files whose AdditionalDatabaseID matches and returns the first mapping
        /// found, or 0 when there is none. Files are searched in map order, so when several match,
        /// the first one registered wins.
        /// </summary>
        public int GetPKBrandID(int iPartBrandID, int AdditionalDatabaseID)
        {
            int iMappedPKBrandID = 0;

            // TOP 1 has no ORDER BY, so when one part brand maps to several PK brands, whichever
            // row Jet returns first is used.
            string sQuery = "SELECT TOP 1 PKBrandID FROM PKBrandsToBrands WHERE BrandID = " + iPartBrandID.ToString();

            // Visits every entry but queries only files with both the matching
            // AdditionalDatabaseID and the PKBrandsToBrands table; files older than that level
            // would lack the table.
            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;
                // Reset for each entry. The break below fires only after a file has actually
                // returned a row, so a matching file with no mapping lets the search move on.
                bool formFound = false;
                if (dbInfo.HasSchema(PartSchemaVersion.PKBrandsToBrands) &&
                    dbInfo.AdditionalDatabaseID == AdditionalDatabaseID)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand(sQuery, connection))
                        {
                            command.CommandType = CommandType.Text;

                            using (OleDbDataReader reader = command.ExecuteReader())
                            {
                                if (reader.Read())
                                {
                                    // Convert.ToInt32 accepts whatever integer type the PKBrandID
                                    // column holds.
                                    iMappedPKBrandID = Convert.ToInt32(reader["PKBrandID"]);
                                    formFound = true;
                                }
                            }
                        }
                    }
                }
                if (formFound)
                    break;
            }


            // Also 0 when no file has this AdditionalDatabaseID, or none of the matching files has
            // the mapping table.
            return iMappedPKBrandID;
        }

        /// <summary>
        /// Returns an empty string when there is no mapping, or when the mapped ID has no entry in
        /// the brand list.
        /// </summary>
        public string GetPKBrandName(int iPartBrandID, int AdditionalDatabaseID)
        {
            string sBackendName = string.Empty;

            // Two steps: the mapping query in GetPKBrandID, then a scan of the brand list in which
            // the first brand with that ID supplies its BackendName.
            int iPKBrandID = GetPKBrandID(iPartBrandID, AdditionalDatabaseID);
            // A mapping of 0 or less skips the scan and leaves the empty string.
            if (iPKBrandID > 0)
            {
                foreach (Brand oBrand in m_oBrands)
                {
                    if (oBrand.BrandID == iPKBrandID)
                    {
                        sBackendName = oBrand.BackendName;
                        break;
                    }
                }
            }

            return sBackendName;
        }

        /// <summary>
        /// Loads the part tree as well. Returns null when the ID is not found in the given
        /// database.
        /// </summary>
        public Part GetPart(int partID, int AdditionalDataBaseID)
        {
            // Example: partID 42 becomes the clause Parts.ID = 42. The private overload hands it
            // to GetPartList, which reads at most one part from each file with the given
            // AdditionalDatabaseID and loads that part's tree.
            return GetPart("Parts.ID = " + partID.ToString(), AdditionalDataBaseID);
        }

        public List<Part> SelectByNumber(string PartNumber)
        {
            // Example: AB'12 becomes Parts.PartNumber = 'AB''12'. Without a client there is no
            // PartsToClients join, every file is searched, and each matching part loads its tree.
            string sWhere = " Parts.PartNumber = '" + QuoteSqlValue(PartNumber) + "'";
            return GetPartList(sWhere);
        }

        /// <summary>
        /// Passing Guid.Empty gives the same query as the overload without a client, because every
        /// client branch in GetPartList tests for a non-empty ID.
        /// </summary>
        public List<Part> SelectByNumber(string PartNumber, System.Guid clientID, bool includeNonStockItems)
        {
            string sWhere = " Parts.PartNumber = '" + QuoteSqlValue(PartNumber) + "'";
            return GetPartList(sWhere, clientID: clientID, includeNonStockItems: includeNonStockItems);
        }

        /// <summary>
        /// Runs a single query against each matching file and concatenates the results. Where is
        /// inserted into the SQL as written, so callers must quote any values themselves.
        /// AdditionalDatabaseID null means all files. Example: with AdditionalDatabaseID 2, only
        /// files whose AdditionalDatabaseID is 2 are queried.
        /// </summary>
        private List<Part> GetPartList(string Where = "1=1", int? AdditionalDatabaseID = null, System.Guid? clientID = null, bool singlePart = false, bool loadTree = true, bool includeNonStockItems = true)
        {
            // Collects the parts from every queried file, appended in the order the files are
            // visited.
            List<Part> parts = new List<Part>();

            // Declared outside the loops and replaced for each row; only the list keeps earlier
            // parts.
            Part newPart = null;
            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                if (AdditionalDatabaseID.HasValue && dbInfo.AdditionalDatabaseID != AdditionalDatabaseID.Value)
                    continue;

                // The SELECT and FROM are rebuilt per entry because each file's schema level
                // decides which columns and joins exist in it.
                StringBuilder sbSelect = new StringBuilder();
                // Parts.* brings whatever columns the file has. That is why each read of a newer
                // column below sits behind the same HasSchema level that introduced it.
                sbSelect.AppendLine(
                "SELECT Parts.*, Brands.BrandName, Catalogs.CatalogName, Products.ProductName, StylesShapes.StyleShapeName ");

                if (dbInfo.HasSchema(PartSchemaVersion.TokensAndTags))
                {
                    // Aliased because Brands, Catalogs, Products and StylesShapes each have a
                    // TokenID column, and the reader could not tell four same-named columns apart.
                    sbSelect.AppendLine(", Brands.TokenID as BToken, Catalogs.TokenID as CToken, Products.TokenID as PToken, StylesShapes.TokenID as SToken ");
                }

                // Stock exists only on PartTreeFiltering files. Older files select no Stock
                // column, and the reader below never asks for one there.
                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering))
                {
                    // The Stock column comes from the PartsToClients join. That join is added
                    // below only in this same case, so the two conditions must stay in step.
                    if (clientID.HasValue && clientID.Value != System.Guid.Empty)
                    {
                        // The IIF turns each joined client row into a Stock flag: true when the
                        // row belongs to this client, false for any other client row, such as the
                        // master client's.
                        sbSelect.AppendLine(", IIF(PartsToClients.ClientID = @ClientID, true, false) AS Stock ");
                    }
                    else
                    {
                        // Keeps a Stock column in every PartTreeFiltering row, so the reader below
                        // can read it whether or not a client was given.
                        sbSelect.AppendLine(", false AS Stock ");
                    }
                }

                if (dbInfo.HasSchema(PartSchemaVersion.PKBrandsToBrands))
                {
                    // Comes from the PKBrandsToBrands join added under the same schema check
                    // below. A brand with no mapping row gives NULL through that LEFT JOIN.
                    sbSelect.AppendLine(", PKBrandsToBrands.PKBrandID ");
                }


                // Jet needs each joined pair wrapped in its own parentheses. The count opens one
                // "(" for each join line; each join line ends with ")". Four base joins plus two
                // optional ones give, for example, "FROM ((((((Parts".
                int iParenthesisOpenCount = 4;
                StringBuilder sbFrom = new StringBuilder();

                // Each join line ends with the ")" that pairs with one of the opening parentheses
                // counted above.
                sbFrom.AppendLine("LEFT JOIN Brands on Parts.BrandID = Brands.ID) ");
                sbFrom.AppendLine("LEFT JOIN Catalogs on Parts.CatalogID = Catalogs.ID) ");
                sbFrom.AppendLine("LEFT JOIN Products on Parts.ProductID = Products.ID) ");
                sbFrom.AppendLine("LEFT JOIN StylesShapes on Parts.StyleShapeID = StylesShapes.ID) ");

                if (dbInfo.HasSchema(PartSchemaVersion.PKBrandsToBrands))
                {
                    // Each optional join must raise the count before its line is appended. The
                    // line closes one parenthesis that the FROM prefix has to have opened.
                    iParenthesisOpenCount++;
                    sbFrom.AppendLine("LEFT JOIN PKBrandsToBrands ON Brands.ID = PKBrandsToBrands.BrandID) ");
                }

                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering) && clientID.HasValue && clientID.Value != System.Guid.Empty)
                {
                    iParenthesisOpenCount++;
                    // A part with several PartsToClients rows gives one row per client row. The
                    // client group added to the WHERE below keeps only this client's rows, plus
                    // the master client's when that branch applies.
                    sbFrom.AppendLine("LEFT OUTER JOIN PartsToClients ON Parts.ID = PartsToClients.PartID) ");
                }

                StringBuilder sbFullSql = new StringBuilder();
                // Example: with only the four base joins the text begins FROM ((((Parts, and the
                // four join lines close one parenthesis each, leaving none open.
                sbFullSql.Append("FROM ").Append(new string('(', iParenthesisOpenCount)).AppendLine("Parts ");
                sbFullSql.Append(sbFrom);
                // GetAllParts leaves Where at 1=1, so only the shared search conditions filter its
                // rows.
                sbFullSql.AppendLine(" WHERE " + Where);

                // Stays empty without a client join, so rows then come back in whatever order Jet
                // returns them.
                string sOrderBy = string.Empty;
                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering) && 
                    clientID.HasValue && clientID.Value != System.Guid.Empty)
                {
                    // Rows for this client's own stock sort ahead of other rows, such as those
                    // matched only through the master client.
                    sOrderBy = " ORDER BY IIF(PartsToClients.ClientID = @ClientID, 0, 1) ASC";
                }

                // This fragment is appended right after WHERE and the caller's clause, so it has
                // to continue that condition. The client group below is appended to its end.
                StringBuilder basePartSearch = DataAccessCommon.GetBasePartSearchWhereClause(
                                                    partsOnlyDealer: _partsOnlyDealer,
                                                    tokenId: _tokenID,
                                                    useTokenFiltering: m_AppConfig.UseTokenFiltering,
                                                    securityRestrictionForSearch: m_sSecurityRestrictionForSearch,
                                                    brandRestrictionForSearch: m_sBrandRestrictionForSearch,
                                                    dbInfo);

                // This appends an AND group that is opened here and closed in each branch. Without
                // includeNonStockItems, the second ")" closes the group after the PartType test.
                // The master-client branch adds an OR inside the group.
                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering) && clientID.GetValueOrDefault(System.Guid.Empty) != System.Guid.Empty)
                {
                    basePartSearch.AppendLine(" AND (PartsToClients.ClientID = @ClientID ");
                    if (!includeNonStockItems)
                    {
                        // The non-stock type is quoted into the text rather than bound, because
                        // @ClientID is the only parameter this command adds.
                        basePartSearch.AppendLine(" AND (PartType IS NULL OR NOT(PartType = '" + QuoteSqlValue(m_AppConfig.NonStockPartType) + "'))) ");
                    }
                    else if (this.MasterClientID != Guid.Empty)
                    {
                        // A Guid concatenated into a string uses its hyphenated 36-character form,
                        // the same form clientID.ToString() gives the bound @ClientID, so both IDs
                        // are written in one text format.
                        basePartSearch.AppendLine(@" OR PartsToClients.ClientID = '" + this.MasterClientID + "')");
                    }
                    else
                    {
                        basePartSearch.AppendLine(" ) ");
                    }
                }

                // Each entry gets its own connection, opened and closed within this iteration.
                using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                {
                    connection.Open();

                    // The final text runs: SELECT list, FROM with its joins, WHERE with the
                    // caller's clause, the shared conditions with the client group, then the
                    // optional ORDER BY.
                    using (OleDbCommand command = new OleDbCommand(sbSelect.ToString() + sbFullSql.ToString() + basePartSearch.ToString() + sOrderBy, connection))
                    {
                        command.CommandType = CommandType.Text;

                        // Bound under the same condition that put @ClientID into the SELECT and
                        // ORDER BY, so the text and the parameter list agree.
                        if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering) && clientID.HasValue && clientID.Value != System.Guid.Empty)
                        {
                            // OLE DB binds parameters by position, not by name. @ClientID appears
                            // both in the SELECT and in the ORDER BY, but only one value is added.
                            command.Parameters.AddWithValue("@ClientID", clientID.Value.ToString());
                        }
                        using (OleDbDataReader reader = command.ExecuteReader())
                        {
                            // Each row becomes one Part, so a part joined to several client rows
                            // can appear more than once in the result.
                            while (reader.Read())
                            {
                                // The Part records this entry's AdditionalDatabaseID, which later
                                // tree and stock calls use to find the same file again. ID and
                                // PartNumber are cast without a DBNull check, so both must be
                                // filled in every row.
                                newPart = new Part(dbInfo.AdditionalDatabaseID)
                                {
                                    PartID = (int)reader["ID"],
                                    PartNumber = (string)reader["PartNumber"]
                                };
                                // The name columns come through LEFT JOINs. A part whose foreign
                                // ID matches no row gets NULL here and keeps the property's
                                // default.
                                if (reader["BrandName"] != System.DBNull.Value)
                                {
                                    newPart.Brand = (string)reader["BrandName"];
                                }
                                if (reader["CatalogName"] != System.DBNull.Value)
                                {
                                    newPart.Catalog = (string)reader["CatalogName"];
                                }
                                if (reader["ProductName"] != System.DBNull.Value)
                                {
                                    newPart.Product = (string)reader["ProductName"];
                                }
                                if (reader["StyleShapeName"] != System.DBNull.Value)
                                {
                                    newPart.StyleShape = (string)reader["StyleShapeName"];
                                }
                                // IDs are cast straight to int, which needs these columns to come
                                // back as 32-bit integers.
                                if (reader["BrandID"] != System.DBNull.Value)
                                {
                                    newPart.BrandID = (int)reader["BrandID"];
                                }
                                if (reader["CatalogID"] != System.DBNull.Value)
                                {
                                    newPart.CatalogID = (int)reader["CatalogID"];
                                }
                                if (reader["ProductID"] != System.DBNull.Value)
                                {
                                    newPart.ProductID = (int)reader["ProductID"];
                                }
                                if (reader["StyleShapeID"] != System.DBNull.Value)
                                {
                                    newPart.StyleShapeID = (int)reader["StyleShapeID"];
                                }
                                if (reader["PartExtendedDescription"] != System.DBNull.Value)
                                {
                                    newPart.Description = (string)reader["PartExtendedDescription"];
                                }
                                if (reader["UnitOfMeasure"] != System.DBNull.Value)
                                {
                                    newPart.UnitOfMeasure = (string)reader["UnitOfMeasure"];
                                }
                                if (reader["PartListPrice"] != System.DBNull.Value)
                                {
                                    // Convert.ToSingle accepts whatever numeric type the price
                                    // column holds and narrows it to a float.
                                    newPart.ListPricePerUnit = Convert.ToSingle(reader["PartListPrice"]);
                                }
                                if (reader["PartListPriceAdder"] != System.DBNull.Value)
                                {
                                    newPart.ListPriceAdder = Convert.ToSingle(reader["PartListPriceAdder"]);
                                }
                                if (reader["AvailableDate"] != System.DBNull.Value)
                                {
                                    // Date columns are cast straight to DateTime, the type the OLE
                                    // DB provider returns for Jet date values.
                                    newPart.AvailableDate = (DateTime)reader["AvailableDate"];
                                }
                                if (reader["EndMfgDate"] != System.DBNull.Value)
                                {
                                    newPart.EndManufactureDate = (DateTime)reader["EndMfgDate"];
                                }
                                if (reader["ObsoleteDate"] != System.DBNull.Value)
                                {
                                    newPart.ObsoleteDate = (DateTime)reader["ObsoleteDate"];
                                }
                                // Yes/No columns are cast straight to bool.
                                if (reader["CutLengthAvailable"] != System.DBNull.Value)
                                {
                                    newPart.AllowsCutLength = (bool)reader["CutLengthAvailable"];
                                }
                                if (reader["Configurable"] != System.DBNull.Value)
                                {
                                    newPart.Configurable = (bool)reader["Configurable"];
                                }

                                if (reader["DrawingImageSVG"] != System.DBNull.Value)
                                {
                                    newPart.ImageFileNameSVG = (string)reader["DrawingImageSVG"];
                                }

                                if (reader["DrawingImagePNG"] != System.DBNull.Value)
                                {
                                    newPart.ImageFileNamePNG = (string)reader["DrawingImagePNG"];
                                }

                                // A part's token is inherited from the most specific level that
                                // has one: style or shape first, then product, then catalog, then
                                // brand.
                                if (dbInfo.HasSchema(PartSchemaVersion.TokensAndTags))
                                {
                                    // With no token on any of the four levels, TokenID keeps its
                                    // default.
                                    if (reader["SToken"] != System.DBNull.Value)
                                    {
                                        newPart.TokenID = (int)reader["SToken"];
                                    }
                                    else if (reader["PToken"] != System.DBNull.Value)
                                    {
                                        newPart.TokenID = (int)reader["PToken"];
                                    }
                                    else if (reader["CToken"] != System.DBNull.Value)
                                    {
                                        newPart.TokenID = (int)reader["CToken"];
                                    }
                                    else if (reader["BToken"] != System.DBNull.Value)
                                    {
                                        newPart.TokenID = (int)reader["BToken"];
                                    }
                                }

                                // Asking the reader for a column the file lacks would throw. Every
                                // newer column is therefore read only behind its HasSchema check.
                                if (dbInfo.HasSchema(PartSchemaVersion.StockUnitColumns))
                                {
                                    if (reader["DXFFileName"] != System.DBNull.Value)
                                    {
                                        newPart.StockUnitDXFImage = (string)reader["DXFFileName"];
                                    }
                                    if (reader["PPXFileName"] != System.DBNull.Value)
                                    {
                                        newPart.StockUnitPPXName = (string)reader["PPXFileName"];
                                    }

                                }

                                if (dbInfo.HasSchema(PartSchemaVersion.DiscountName) && reader["DiscountName"] != System.DBNull.Value)
                                {
                                    newPart.DiscountName = (string)reader["DiscountName"];
                                }

                                if (dbInfo.HasSchema(PartSchemaVersion.CutLengthUnit))
                                {
                                    if (reader["CutLengthUnitOfMeasure"] != System.DBNull.Value)
                                    {
                                        // ToString takes any column type, so the unit is kept as
                                        // text whatever the file stores.
                                        newPart.CutLengthUnitOfMeasure = reader["CutLengthUnitOfMeasure"].ToString();
                                    }

                                    if (reader["PricingUnitOfMeasureSource"] != System.DBNull.Value)
                                    {
                                        // The stored number is converted to a byte and then cast
                                        // to the enum, so values outside 0 to 255 throw.
                                        newPart.PricingUnitOfMeasureSource = (PartUnitOfMeasureSource)Convert.ToByte(reader["PricingUnitOfMeasureSource"]);
                                    }

                                    // Convert.ToSingle narrows the stored length to a float
                                    // whatever numeric type the column uses.
                                    if (reader["StockLength"] != System.DBNull.Value)
                                    {
                                        newPart.StockLength = Convert.ToSingle(reader["StockLength"]);
                                    }
                                }

                                if (dbInfo.HasSchema(PartSchemaVersion.LeadTime) && reader["LeadTime"] != System.DBNull.Value)
                                {
                                    // The cast needs LeadTime to come back as a 32-bit integer;
                                    // another numeric type would throw here.
                                    newPart.LeadTime = (int)reader["LeadTime"];
                                }

                                if (dbInfo.HasSchema(PartSchemaVersion.ReplacementItemMasterCode) && reader["ReplacementItemMasterCode"] != System.DBNull.Value)
                                {
                                    newPart.ReplacementItemMasterCode = Convert.ToString(reader["ReplacementItemMasterCode"]);
                                }

                                if (dbInfo.HasSchema(PartSchemaVersion.DiscountCodeName) && reader["DiscountCodeName"] != System.DBNull.Value)
                                {
                                    newPart.DiscountCodeName = Convert.ToString(reader["DiscountCodeName"]);
                                }

                                // On files older than PartTreeFiltering no Stock column is
                                // selected, so PartType keeps its default and IntegrationID stays
                                // unset.
                                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering))
                                {
                                    if (reader["IntegrationID"] != System.DBNull.Value)
                                    {
                                        newPart.IntegrationID = Convert.ToString(reader["IntegrationID"]);
                                    }

                                    // On PartTreeFiltering files with no client, "false AS Stock"
                                    // marks every part NonStock.
                                    if (reader["Stock"] != System.DBNull.Value)
                                    {
                                        // Convert.ToBoolean reads both the true or false the IIF
                                        // yields and a numeric 0 or 1.
                                        if (Convert.ToBoolean(reader["Stock"]))
                                        {
                                            newPart.PartType = PartType.Stock;
                                        }
                                        else
                                        {
                                            newPart.PartType = PartType.NonStock;
                                        }
                                    }
                                }

                                if (dbInfo.HasSchema(PartSchemaVersion.PKBrandsToBrands) && reader["PKBrandID"] != System.DBNull.Value)
                                {
                                    // NULL when the part's brand has no PKBrandsToBrands row,
                                    // since that join is a LEFT JOIN.
                                    newPart.PKBrandID = Convert.ToInt32(reader["PKBrandID"]);
                                    // Resolves the name the same way GetPKBrandName does: the
                                    // first brand in the list with that ID supplies its
                                    // BackendName. An ID of 0 or less skips the scan.
                                    if (newPart.PKBrandID > 0 && m_oBrands != null && m_oBrands.Count > 0)
                                    {
                                        foreach (Brand oPKBrand in m_oBrands)
                                        {
                                            if (oPKBrand.BrandID == newPart.PKBrandID)
                                            {
                                                newPart.PKBrandName = oPKBrand.BackendName;
                                                break;
                                            }
                                        }
                                    }
                                }

                                if (dbInfo.HasSchema(PartSchemaVersion.FractionalQuantityAvailable) &&
                                    reader["FractionalQuantityAvailable"] != System.DBNull.Value)
                                {
                                    newPart.AllowsFractionalQuantity = (bool)reader["FractionalQuantityAvailable"];
                                }

                                // Tree nodes use the AdditionalDatabaseID of the file the part
                                // was read from.
                                if (loadTree == true)
                                {
                                    // GetPartTreePosition returns null when the part has no active
                                    // tree link, and BuildPartParentTreeNodes then receives that
                                    // null. Both calls run once per part row; GetAllParts passes
                                    // loadTree false and skips them.
                                    List<ListTreeParent> lstTreeParent = GetPartTreePosition(PartID: newPart.PartID, AdditionalID: dbInfo.AdditionalDatabaseID);
                                    List<PartTreeNode> allTreeNodes = GetAllTreeNodes(dbInfo.AdditionalDatabaseID);
                                    DataAccessCommon.BuildPartParentTreeNodes(newPart, lstTreeParent, allTreeNodes);

                                }
                                parts.Add(newPart);
                                // singlePart stops reading after the first row of each file. The
                                // loop over files still continues.
                                if (singlePart)
                                    break;
                            }
                        }
                    }
                }
            }
            // Empty when no entry matches the AdditionalDatabaseID or no row passes the filters.
            return parts;
        }

        private Part GetPart(string Where, int AdditionalDatabaseID)
        {
            // With singlePart each file gives at most one part. When several files share the
            // AdditionalDatabaseID, the first file visited supplies the result.
            List<Part> parts = GetPartList(Where, AdditionalDatabaseID, loadTree: true, singlePart: true);
            if (parts.Count > 0)
            {
                return parts[0];
            }
            return null;
        }

        /// <summary>
        /// Runs the search against every file and collects the results in map order, sorted only
        /// within each file. Files without PartTreeFiltering report every part as Stock.
        /// </summary>
        public PartSearchResults ExtendedSearch(PartSearchOptions options)
        {
           
            PartSearchResults searchResults = new PartSearchResults();

            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                // A narrower column list than GetPartList. DataAccessCommon.LoadPartSearchData
                // turns each row into a search result.
                string select = "SELECT Parts.ID, Parts.PartNumber, Parts.PartExtendedDescription, Brands.BrandName, Catalogs.CatalogName, Products.ProductName, StylesShapes.StyleShapeName, Parts.AvailableDate, Parts.EndMfgDate, Parts.ObsoleteDate";

                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering))
                {
                    // The Stock subquery returns NULL for parts this client has no stock row for.
                    if (options.ClientID.HasValue)
                    {
                        // Stock is true when the client has a row whose type is NULL or not the
                        // non-stock type. This subquery holds the first @ClientID and
                        // @NonStockPartType placeholders in the text, matching the order in which
                        // the parameters are added below.
                        select += ", (SELECT TOP 1 IIF(ClientID IS NOT NULL, true, false) FROM PartsToClients WHERE ClientID =  @ClientID AND (PartType IS NULL OR NOT(PartType = @NonStockPartType)) AND PartID = Parts.ID) AS Stock";
                    }
                    else
                    {
                        // Without a client, every part from a PartTreeFiltering file comes back as
                        // not stock.
                        select += ", false AS Stock ";
                    }

                }
                else
                {
                    select += ", true AS Stock ";
                }

                // Always the four base joins in Jet's nested form. Stock state comes from
                // subqueries, so this FROM has no PartsToClients or PKBrandsToBrands join.
                string from = " FROM ((((Parts LEFT JOIN Brands ON Parts.BrandID = Brands.ID)  LEFT JOIN Catalogs ON Parts.CatalogID = Catalogs.ID) LEFT JOIN Products ON Parts.ProductID = Products.ID)  LEFT JOIN StylesShapes ON Parts.StyleShapeID = StylesShapes.ID) ";

                // 1=1 lets every later condition begin with AND, whether or not anything came
                // before it.
                string where = " WHERE 1=1 ";

                // Stock-option filters apply only on PartTreeFiltering files with a client. On
                // other files StockOption adds nothing to the WHERE.
                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering))
                {
                    if (options.ClientID.HasValue)
                    {
                        // Stock keeps parts the client has a row for whose type is NULL or not the
                        // non-stock type.
                        if (options.StockOption == StockItemSearchOption.Stock)
                        {
                            where += " AND (Parts.ID IN (SELECT PartID FROM PartsToClients WHERE ClientID = @ClientID AND (PartType IS NULL OR NOT(PartType = @NonStockPartType)))) ";
                        }
                        else if (options.StockOption == StockItemSearchOption.NonStock)
                        {
                            where += " AND (Parts.ID IN (SELECT PartID FROM PartsToClients WHERE ClientID = @ClientID AND PartType = @NonStockPartType)";
                            // NonStock means either the client's own non-stock rows, or parts the
                            // master client has that the client has no row for at all.
                            if (this.MasterClientID != Guid.Empty)
                            {
                                where += @" OR ((Parts.ID IN (SELECT PartID FROM PartsToClients WHERE (ClientID = '" + this.MasterClientID.ToString() + @"' )))";
                                where += @" AND (Parts.ID NOT IN (SELECT PartID FROM PartsToClients WHERE (ClientID = @ClientID ))))";
                            }
                            where += " ) ";
                        }
                        else if (options.StockOption == StockItemSearchOption.All)
                        {
                            where += " AND (Parts.ID IN (SELECT PartID FROM PartsToClients WHERE ClientID = @ClientID) ";
                            // All keeps any part the client has a row for, whatever its type. With
                            // a master client it also keeps any part the master client has a row
                            // for.
                            if (this.MasterClientID != Guid.Empty)
                            {
                                where += @" OR (Parts.ID IN (SELECT PartID FROM PartsToClients WHERE ClientID = '" + this.MasterClientID.ToString() + @"' )) ";
                            }
                            where += ")";
                        }
                    }
                }

                // BuildPartSearchOptionsWhereClause returns the option conditions as text and
                // their values in this dictionary. The values are bound after the client
                // parameters.
                Dictionary<string, object> extendedSearchParameters;
                where += DataAccessCommon.BuildPartSearchOptionsWhereClause(options, out extendedSearchParameters);

                string orderBy = " ORDER BY Brands.BrandName, Catalogs.CatalogName, Products.ProductName, StylesShapes.StyleShapeName";

                // The shared conditions come after the option conditions and before ORDER BY in
                // the final text.
                StringBuilder basePartSearch = DataAccessCommon.GetBasePartSearchWhereClause(
                    partsOnlyDealer: _partsOnlyDealer,
                    tokenId: _tokenID,
                    useTokenFiltering: m_AppConfig.UseTokenFiltering,
                    securityRestrictionForSearch: m_sSecurityRestrictionForSearch,
                    brandRestrictionForSearch: m_sBrandRestrictionForSearch,
                    dbInfo);

                using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                {
                    connection.Open();

                    using (OleDbCommand command = new OleDbCommand(select + from + where + basePartSearch.ToString() + orderBy, connection))
                    {
                        // Parameters are added only on PartTreeFiltering files, the only files
                        // whose client and stock text holds @ClientID or @NonStockPartType.
                        if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering))
                        {
                            if (options.ClientID.HasValue)
                            {
                                // Bound as the Guid's string form. HasValue is the only test here,
                                // so a Guid.Empty client still switches on the client filters,
                                // unlike GetPartList, which treats Guid.Empty as no client.
                                command.Parameters.AddWithValue("@ClientID", options.ClientID.Value.ToString());

                                // Each name is added once. Positional binding then supplies the
                                // values in the order they were added, even where a name appears
                                // more than once in the SQL.
                                if (command.CommandText.Contains("@NonStockPartType"))
                                {
                                    command.Parameters.AddWithValue("@NonStockPartType", m_AppConfig.NonStockPartType);
                                }
                            }
                        }

                        // The extended parameters are added after @ClientID and @NonStockPartType,
                        // so their placeholders have to come after those in the SQL text.
                        foreach (KeyValuePair<string, object> parameter in extendedSearchParameters)
                        {
                            command.Parameters.AddWithValue(parameter.Key, parameter.Value);
                        }

                        using (OleDbDataReader reader = command.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Each result is tagged with this entry's AdditionalDatabaseID.
                                // Results from different files are appended, never merged or
                                // re-sorted.
                                searchResults.Add(DataAccessCommon.LoadPartSearchData(reader, dbInfo.AdditionalDatabaseID));
                            }
                        }
                    }
                }
            }

            return searchResults;
        }

        /// <summary>
        /// Builds the tree without parts or defunct parts, then removes spacer nodes.
        /// </summary>
        public List<PartTreeNode> GetAllTreeNodes(int AdditionalDatabaseID)
        {
            // Passes every entry and lets the additionalDatabaseId argument pick the files,
            // without part IDs on the nodes.
            List<PartTreeNode> treeNodes = DataAccessCommon.GetFullTree(
                                  dbInfos: m_oPKBrandIdToConnection.Values,
                                  brandRestriction: m_sBrandRestriction,
                                  tokenId: _tokenID,
                                  useTokenFiltering: m_AppConfig.UseTokenFiltering,
                                  securityRestrictionForTree: m_sSecurityRestrictionForTree,
                                  partsOnlyDealer: _partsOnlyDealer,
                                  unFlattenNodes: false,
                                  loadPartIdsForTreeNodes: false,
                                  additionalDatabaseId: AdditionalDatabaseID);

            // Flatten any Spacer nodes
            DataAccessCommon.FlattenSpacerNodes(treeNodes);

            return treeNodes;
        }

        /// <summary>
        /// Returns the top-level nodes with ParentID = 0 from every file, where Status = false
        /// marks a node as active. The brand restriction and client-group exclusions apply only to
        /// root nodes, not to children.
        /// </summary>
        public List<PartTreeNode> GetTreeRootNodes()
        {
            List<PartTreeNode> rootNodes = new List<PartTreeNode>();
            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;


                // Image columns exist only from TreeImages on, so older files select just ID,
                // Label and ParentID.
                string sQuery = dbInfo.HasSchema(PartSchemaVersion.TreeImages) ?
                    "SELECT ID, Label, ParentID, ImageLocation, ImageToolTip, QuestionName FROM Tree WHERE ParentID = 0" :
                    "SELECT ID, Label, ParentID FROM Tree WHERE ParentID = 0";

                sQuery += " AND Status = false";
                if (_partsOnlyDealer)
                {
                    sQuery += " AND AvailableForPartsOnlyDealer = true";
                }
                if (m_AppConfig.UseTokenFiltering && dbInfo.HasSchema(PartSchemaVersion.TokensAndTags))
                {
                    // The token filter is added only when the config turns it on and this file has
                    // token tables.
                    sQuery += DataAccessCommon.TokenRestrictionForTree(_tokenID);
                }

                sQuery += m_sSecurityRestrictionForTree;
                sQuery += m_sBrandRestriction;

                // Empty unless this file excludes some brands for the client group, in which case
                // nothing more is added.
                string sClientGroupingWhere = string.Empty;
                // Client-group exclusions are checked per file. A file older than PartClientGroups
                // never filters its roots by client group.
                if (dbInfo.HasSchema(PartSchemaVersion.PartClientGroups))
                {
                    // The excluded brand IDs are loaded into dbInfo at this point, on every call.
                    DataAccessCommon.LoadBrandsExcludedByClientGroup(dbInfo);

                    // Example: exclusions 3 and 5 add AND ID IN (SELECT TreeID FROM Brands WHERE
                    // ID NOT IN (3,5)), which keeps only roots that are the tree node of a brand
                    // that is not excluded. A root no brand points to is dropped as well.
                    if (dbInfo.BrandExclusionsForClientGrouping != null && dbInfo.BrandExclusionsForClientGrouping.Count > 0)
                    {
                        // Removes roots that belong to excluded brands. The tree IDs come from
                        // Brands.TreeID.
                        sClientGroupingWhere = " AND ID IN (SELECT TreeID FROM Brands WHERE ID NOT IN (" + string.Join(",", dbInfo.BrandExclusionsForClientGrouping) + "))";
                    }
                }

                sQuery += sClientGroupingWhere;
                // Sorted by Label within each file. Roots from later files are appended after, not
                // merged into that order.
                sQuery += " ORDER BY Label";

                rootNodes.AddRange(DataAccessCommon.QueryTreeNodes(sQuery, dbInfo));
            }
            return rootNodes;
        }

        /// <summary>
        /// Unlike GetAllTreeNodes, this includes parts and defunct parts, and keeps spacer nodes.
        /// </summary>
        public List<PartTreeNode> GetFullTree()
        {
            // additionalDatabaseId null covers every file, and part IDs are loaded onto the nodes.
            return DataAccessCommon.GetFullTree(
                                dbInfos: m_oPKBrandIdToConnection.Values,
                                brandRestriction: m_sBrandRestriction,
                                tokenId: _tokenID,
                                useTokenFiltering: m_AppConfig.UseTokenFiltering,
                                securityRestrictionForTree: m_sSecurityRestrictionForTree,
                                partsOnlyDealer: _partsOnlyDealer,
                                unFlattenNodes: false,
                                loadPartIdsForTreeNodes: true,
                                additionalDatabaseId: null);
        }

        public List<Part> GetAllParts()
        {
            // Every part in every file, with only the shared search conditions applied and no tree
            // loaded.
            return GetPartList(loadTree: false);
        }

        #region Product Groups

        /// <summary>
        /// Collects the group names linked to a tree node from every file, so duplicates across
        /// files are kept.
        /// </summary>
        public List<string> GetProductGroups(int TreeID)
        {
            List<string> lst = new List<string>();
            // The same TreeID is looked up in every file, with no AdditionalDatabaseID filter.
            string sQuery = "Select Name from ProductGroupsToPartTree where TreeID = @TreeID";

            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                {
                    connection.Open();

                    using (OleDbCommand command = new OleDbCommand(sQuery, connection))
                    {
                        command.Parameters.AddWithValue("@TreeID", TreeID);
                        using (OleDbDataReader reader = command.ExecuteReader())
                        {

                            while (reader.Read())
                            {
                                // NULL names are skipped; any other value is kept as text.
                                if (reader["Name"] != System.DBNull.Value)
                                {
                                    string sName = reader["Name"].ToString();
                                    lst.Add(sName);
                                }
                            }
                        }
                    }
                }
            }

            return lst;
        }

        #endregion

        /// <summary>
        /// Queries only the file the parent came from. Results are ordered by Type, then Label,
        /// within that file.
        /// </summary>
        public List<PartTreeNode> GetTreeChildren(PartTreeNode parent)
        {
            List<PartTreeNode> children = new List<PartTreeNode>();

            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                // Only entries from the parent's file are queried. If several entries share that
                // AdditionalDatabaseID, their children are concatenated in visit order.
                if (dbInfo.AdditionalDatabaseID == parent.AdditionalDatabaseID)
                {
                    string sQuery = dbInfo.HasSchema(PartSchemaVersion.TreeImages) ?
                        "SELECT ID, Label, ParentID, ImageLocation, ImageToolTip, QuestionName FROM Tree WHERE " :
                        "SELECT ID, Label, ParentID FROM Tree WHERE ";

                    // The parent condition comes straight after WHERE, so every condition appended
                    // after it starts with AND.
                    sQuery += DataAccessCommon.ParentRestrictionForTree(parent);
                    sQuery += " AND Status = false";
                    if (_partsOnlyDealer)
                    {
                        sQuery += " AND AvailableForPartsOnlyDealer = true";
                    }
                    if (m_AppConfig.UseTokenFiltering && dbInfo.HasSchema(PartSchemaVersion.TokensAndTags))
                    {
                        sQuery += DataAccessCommon.TokenRestrictionForTree(_tokenID);
                    }

                    sQuery += m_sSecurityRestrictionForTree;
                    sQuery += m_sTypeRestriction;
                    // Ordered by Type first, so nodes of one type are grouped together before they
                    // are sorted by Label.
                    sQuery += " ORDER BY Type, Label";

                    // QueryTreeNodes runs the text against this entry and returns its nodes.
                    children.AddRange(DataAccessCommon.QueryTreeNodes(sQuery, dbInfo));
                }
            }

            return children;
        }

        /// <summary>
        /// Only Type 0 nodes are returned, and m_sTypeRestriction is not applied here.
        /// </summary>
        public List<PartTreeNode> GetSpacerChildren(PartTreeNode parent)
        {
            List<PartTreeNode> children = new List<PartTreeNode>();

            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                if (dbInfo.AdditionalDatabaseID == parent.AdditionalDatabaseID)
                {
                    string sQuery = dbInfo.HasSchema(PartSchemaVersion.TreeImages) ?
                        "SELECT ID, Label, ParentID, ImageLocation, ImageToolTip, QuestionName FROM Tree WHERE " :
                        "SELECT ID, Label, ParentID FROM Tree WHERE ";

                    sQuery += DataAccessCommon.ParentRestrictionForTree(parent);
                    sQuery += " AND Status = false";
                    if (_partsOnlyDealer)
                    {
                        sQuery += " AND AvailableForPartsOnlyDealer = true";
                    }
                    if (m_AppConfig.UseTokenFiltering && dbInfo.HasSchema(PartSchemaVersion.TokensAndTags))
                    {
                        sQuery += DataAccessCommon.TokenRestrictionForTree(_tokenID);
                    }

                    sQuery += m_sSecurityRestrictionForTree;
                    // Type 0 is the only type kept, so the ORDER BY below sorts by Label alone.
                    sQuery += " AND Type=0";
                    sQuery += " ORDER BY Label";

                    children.AddRange(DataAccessCommon.QueryTreeNodes(sQuery, dbInfo));
                }
            }

            return children;
        }

        /// <summary>
        /// Spacer nodes never have parts. The date filter keeps only parts that are already
        /// available and not yet obsolete, using the current date. Duplicate nodes are dropped by
        /// Contains, so the node type's equality decides what counts as a duplicate.
        /// </summary>
        public List<PartTreeNode> GetChildParts(PartTreeNode parent)
        {
            // A spacer parent returns an empty list before any SQL is built or any file is opened.
            if (parent.Type == PartTreeNodeType.Spacer)
            {
                return new List<PartTreeNode>(0);
            }

            // Stock is NULL for every row, since this overload has no client to test against.
            string sQuery = "SELECT Parts.ID, Parts.PartNumber, Parts.PartExtendedDescription, Parts.ObsoleteDate, NULL AS Stock ";
            // The inner join keeps only parts linked to a tree node; the parent condition below
            // picks which node.
            sQuery += " FROM Tree2Parts INNER JOIN Parts on Tree2Parts.PartID = Parts.ID WHERE ";

            // ParentRestrictionForParts builds the condition that ties Tree2Parts rows to this
            // parent, directly after WHERE.
            sQuery += DataAccessCommon.ParentRestrictionForParts(parent);
            // PartStatus = false keeps active parts, as Status = false does for tree nodes.
            sQuery += " AND Parts.PartStatus = false";
            if (_partsOnlyDealer)
            {
                sQuery += " AND Parts.AvailableForPartsOnlyDealer = true";
            }
            // DATE() is today with no time, and both tests are strict, so a part whose
            // AvailableDate or ObsoleteDate is exactly today's date is left out. A NULL date does
            // not filter.
            sQuery += " AND (AvailableDate < DATE() or AvailableDate is null) AND (ObsoleteDate > DATE() or ObsoleteDate is null)";
            sQuery += " ORDER BY Parts.PartExtendedDescription ASC";

            List<PartTreeNode> children = new List<PartTreeNode>();

            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                if (dbInfo.AdditionalDatabaseID == parent.AdditionalDatabaseID)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand(sQuery, connection))
                        {
                            command.CommandType = CommandType.Text;

                            using (OleDbDataReader reader = command.ExecuteReader())
                            {
                                // Files with no rows are skipped without calling ReadPartNodes.
                                if (reader.HasRows)
                                {
                                    // ReadPartNodes turns the rows into part nodes tagged with
                                    // this file's AdditionalDatabaseID.
                                    List<PartTreeNode> lstPartTreeNode = DataAccessCommon.ReadPartNodes(reader, dbInfo.AdditionalDatabaseID);
                                    foreach (PartTreeNode lstPart in lstPartTreeNode)
                                    {
                                        if (!children.Contains(lstPart))
                                            children.Add(lstPart);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return children;
        }

        /// <summary>
        /// On PartTreeFiltering files the inner join to PartsToClients keeps only parts that have a
        /// client row. When showNonStockItems is true, Stock is 1 only for the client's own stock
        /// rows.
        /// </summary>
        public List<PartTreeNode> GetChildParts(PartTreeNode parent, System.Guid clientID, bool showNonStockItems)
        {
            if (parent.Type == PartTreeNodeType.Spacer)
            {
                return new List<PartTreeNode>(0);
            }

            List<PartTreeNode> children = new List<PartTreeNode>();
            // The SQL is rebuilt for each entry because the Stock column and the joins depend on
            // that file's schema level.
            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                // A fresh builder per entry, so text from an earlier file never carries over.
                StringBuilder sb = new StringBuilder();
                sb.AppendLine("SELECT Parts.ID, Parts.PartNumber ");
                sb.AppendLine("       , Parts.PartExtendedDescription ");
                sb.AppendLine("       , Parts.ObsoleteDate ");
                PartsDatabaseInfo dbInfo = pair.Value;
                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering))
                {
                    if (showNonStockItems)
                    {
                        // Stock is 1 when this client has a row not of the non-stock type, and
                        // NULL when it has none.
                        sb.AppendLine("       , (SELECT TOP 1 IIF(ClientID IS NOT NULL, 1, 0) FROM PartsToClients WHERE ClientID = @ClientID AND (PartType IS NULL OR NOT(PartType = @NonStockPartType)) AND PartID = ID) AS Stock ");
                    }
                    else
                    {
                        // When non-stock items are hidden, the WHERE below already keeps only this
                        // client's stock rows, so every row can carry Stock 1.
                        sb.AppendLine("       , 1 AS Stock ");
                    }
                }
                else
                {
                    // Files older than PartTreeFiltering have no client rows, so stock is unknown
                    // and left NULL.
                    sb.AppendLine("       , NULL AS Stock ");
                }

                sb.AppendLine("FROM   Tree2Parts ");
                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering))
                {
                    // The inner join drops parts that have no PartsToClients row at all. On these
                    // files a part linked to the tree but to no client is never shown.
                    sb.AppendLine("       INNER JOIN (Parts ");
                    sb.AppendLine("              INNER JOIN PartsToClients ON Parts.ID = PartsToClients.PartID) ON Tree2Parts.PartID = Parts.ID ");
                }
                else
                {
                    sb.AppendLine("       INNER JOIN Parts ON Tree2Parts.PartID = Parts.ID");
                }

                sb.AppendLine("WHERE ");
                // The parent condition comes directly after WHERE, and each later line starts with
                // AND.
                sb.AppendLine(DataAccessCommon.ParentRestrictionForParts(parent));
                sb.AppendLine("AND Parts.PartStatus = false");
                if (_partsOnlyDealer)
                {
                    sb.AppendLine("AND Parts.AvailableForPartsOnlyDealer = true");
                }
                if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering))
                {
                    // The group opened here is closed by each branch. The non-stock branch closes
                    // it before adding the PartType test.
                    sb.AppendLine(" AND (PartsToClients.ClientID = @ClientID ");
                    if (!showNonStockItems)
                    {
                        // Example: the text becomes AND (PartsToClients.ClientID = @ClientID ) AND
                        // (PartType IS NULL OR NOT(PartType = @NonStockPartType)), so only this
                        // client's stock rows remain.
                        sb.AppendLine(" ) AND (PartType IS NULL OR NOT(PartType = @NonStockPartType))");
                    }
                    else if (this.MasterClientID != Guid.Empty)
                    {
                        // The master client's rows match as well, so a part can come back once for
                        // each matching client row.
                        sb.AppendLine(@" OR PartsToClients.ClientID = '" + this.MasterClientID.ToString() + "' )");
                    }
                    else
                    {
                        // With no master client, only this client's rows remain, of any type.
                        sb.AppendLine(" ) ");
                    }
                }
                // Same strict date window as the overload without a client.
                sb.AppendLine(" AND (AvailableDate < DATE() or AvailableDate is null) AND (ObsoleteDate > DATE() or ObsoleteDate is null)");
                sb.AppendLine("ORDER BY Parts.PartExtendedDescription ASC");

                // The SQL is built for every file, but it only runs against the file the parent
                // came from.
                if (dbInfo.AdditionalDatabaseID == parent.AdditionalDatabaseID)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand(sb.ToString(), connection))
                        {
                            if (dbInfo.HasSchema(PartSchemaVersion.PartTreeFiltering))
                            {
                                // Added first because @ClientID is the first placeholder in the
                                // text of both branches.
                                command.Parameters.AddWithValue("@ClientID", clientID.ToString());

                                if (command.CommandText.Contains("@NonStockPartType"))
                                {
                                    command.Parameters.AddWithValue("@NonStockPartType", m_AppConfig.NonStockPartType);
                                }
                            }
                            command.CommandType = CommandType.Text;

                            using (OleDbDataReader reader = command.ExecuteReader())
                            {
                                if (reader.HasRows)
                                {
                                    // ReadPartNodes tags each node with this file's
                                    // AdditionalDatabaseID.
                                    List<PartTreeNode> lstPartTreeNode = DataAccessCommon.ReadPartNodes(reader, dbInfo.AdditionalDatabaseID);
                                    foreach (PartTreeNode lstPart in lstPartTreeNode)
                                    {
                                        if (!children.Contains(lstPart))
                                            children.Add(lstPart);
                                    }
                                }
                            }
                        }
                    }
                }
            }

            return children;
        }

        /// <summary>
        /// Uses the first active tree link, ordered by Type. Returns the path from the root down to
        /// that node, or null when no link is found.
        /// </summary>
        public List<ListTreeParent> GetPartTreePosition(int PartID, int AdditionalID)
        {
            // The LEFT JOIN combined with Tree.Status = false in the WHERE drops links whose tree
            // row is missing or inactive. ORDER BY Tree.Type makes ExecuteScalar take the TreeID
            // with the lowest Type.
            string sQuery = "SELECT TreeID FROM Tree2Parts LEFT JOIN Tree ON Tree.ID = Tree2Parts.TreeID WHERE PartID = " + PartID.ToString() + " AND Tree.Status = false ORDER BY Tree.Type";
            // Entries are checked in visit order, and the method returns from inside the loop at
            // the first link found.
            foreach (KeyValuePair<int, PartsDatabaseInfo> kvPair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = kvPair.Value;

                if (dbInfo.AdditionalDatabaseID == AdditionalID)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand(sQuery, connection))
                        {
                            command.CommandType = CommandType.Text;

                            // ExecuteScalar returns the first column of the first row, or null
                            // when the query returns no rows.
                            object obj = command.ExecuteScalar();
                            if (obj != null && obj != System.DBNull.Value)
                            {
                                int id = (int)obj;

                                // IDs below 1 count as no node, matching the stop rule in
                                // GetTreeNodeHierarchy.
                                if (id >= 1)
                                {
                                    // The same command then walks up the parents. The first
                                    // matching file with a link decides the result, and later
                                    // files are not queried.
                                    return GetTreeNodeHierarchy(id, command, AdditionalID, true);
                                }
                            }
                        }
                    }
                }
            }
            // Also null when no entry has this AdditionalDatabaseID.
            return null;
        }

        /// <summary>
        /// Looks up the brand's file. The window set mapping wins, and the window tree mapping is
        /// tried only when that gives no positive ID. Returns null for an unknown brand or when
        /// neither mapping is found.
        /// </summary>
        public List<ListTreeParent> GetMappedTreePosition(string WindowTreeID, string WindowSetID, int PKBrandID, bool LoadParentHierarchy)
        {
            PartsDatabaseInfo dbInfo;

            object obj;
            // -1 marks that no tree ID has been found yet; any result below 1 is treated the same
            // way.
            int id = -1;

            // Looked up by map key, which is the PK brand ID, not by AdditionalDatabaseID. Key 0
            // selects the main file.
            m_oPKBrandIdToConnection.TryGetValue(PKBrandID, out dbInfo);
            List<ListTreeParent> lstTreeParent = null;
            if (dbInfo != null)
            {
                // Disposed in the finally block, so the connection closes even when a lookup
                // throws.
                OleDbConnection sqlConn = new OleDbConnection(dbInfo.DatabaseConnectionString);

                try
                {
                    sqlConn.Open();

                    int windowSetID;
                    // A null WindowSetID or WindowTreeID throws on .Length, so callers must pass
                    // an empty string instead.
                    if (WindowSetID.Length > 0 && int.TryParse(WindowSetID, out windowSetID))
                    {
                        using (OleDbCommand command = new OleDbCommand())
                        {
                            command.Connection = sqlConn;
                            command.CommandType = CommandType.Text;

                            command.CommandText = "SELECT PartTreeID FROM WindowSetsToPartTree WHERE WSID = @WSID";
                            command.Parameters.AddWithValue("@WSID", windowSetID);
                            // ExecuteScalar gives null when no mapping row exists, which leaves id
                            // at -1.
                            obj = command.ExecuteScalar();
                            if (obj != null && obj != System.DBNull.Value)
                            {
                                id = (int)obj;
                            }
                        }
                    }

                    int windowTreeID;
                    // Example: an empty WindowSetID with WindowTreeID 15 skips the first lookup
                    // and reads the tree mapped to window tree 15. A WindowSetID of abc fails
                    // TryParse and falls through the same way.
                    if (id < 1 && WindowTreeID.Length > 0 && int.TryParse(WindowTreeID, out windowTreeID))
                    {
                        using (OleDbCommand command = new OleDbCommand())
                        {
                            command.Connection = sqlConn;
                            command.CommandType = CommandType.Text;

                            command.CommandText = "SELECT PartTreeID FROM WindowTreeToPartTree WHERE WindowTreeID = @WindowTreeID";
                            command.Parameters.AddWithValue("@WindowTreeID", windowTreeID);
                            obj = command.ExecuteScalar();
                            if (obj != null && obj != System.DBNull.Value)
                            {
                                id = (int)obj;
                            }
                        }
                    }

                    // At or below 0 here, neither mapping produced a tree ID, and lstTreeParent
                    // stays null.
                    if (id >= 1)
                    {
                        using (OleDbCommand command = new OleDbCommand())
                        {
                            command.Connection = sqlConn;
                            command.CommandType = CommandType.Text;

                            // With LoadParentHierarchy false, the list holds only the mapped node.
                            lstTreeParent = GetTreeNodeHierarchy(id, command, dbInfo.AdditionalDatabaseID, LoadParentHierarchy);
                        }
                    }
                }
                finally
                {
                    if (sqlConn != null)
                        sqlConn.Dispose();
                }
            }

            return lstTreeParent;
        }

        /// <summary>
        /// Walks up through ParentID until it reaches a value below 1 or a missing row. When
        /// LoadParentHierarchy is true the list is reversed so the root comes first. Example: 7,
        /// whose parent is 3, whose parent is 0, gives [3, 7]. A cycle in ParentID would never end.
        /// </summary>
        private List<ListTreeParent> GetTreeNodeHierarchy(int treeID, OleDbCommand command, int additionalDBId, bool LoadParentHierarchy)
        {
            List<ListTreeParent> lstTreeParent = new List<ListTreeParent>();

            // The loop stops when treeID drops below 1, which a root's ParentID of 0 brings about.
            while (treeID >= 1)
            {
                ListTreeParent treeParent = new ListTreeParent
                (
                    treeID: treeID,
                    additionalDatabaseID: additionalDBId
                );

                // Added before the parent lookup, so the starting node is in the list even when
                // its row is missing.
                lstTreeParent.Add(treeParent);

                if (LoadParentHierarchy)
                {
                    // Each step overwrites the text of the caller's command on the caller's
                    // connection, one query per level.
                    command.CommandText = "SELECT ParentID FROM Tree WHERE ID = " + treeID.ToString();

                    object obj = command.ExecuteScalar();
                    if (obj != null && obj != System.DBNull.Value)
                    {
                        // Convert.ToInt32 accepts whatever integer type the ParentID column holds.
                        treeID = Convert.ToInt32(obj);
                    }
                    else
                    {
                        // A missing row ends the walk, and the nodes collected so far are kept.
                        treeID = -1;
                    }
                }
                else
                {
                    // Without the hierarchy, the loop runs once and returns just the starting
                    // node.
                    treeID = -1;
                }
            }

            if (LoadParentHierarchy)
            {
                // List for top most parent to child parents 
                lstTreeParent.Reverse();
            }

            return lstTreeParent;
        }

        /// <summary>
        /// Returns the first non-empty result among the matching files, or an empty list.
        /// </summary>
        public List<int> GetStyleWindowTreeIDs(int ID, int AdditionalDatabaseID)
        {
            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                if (dbInfo.AdditionalDatabaseID == AdditionalDatabaseID)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand())
                        {
                            command.Connection = connection;
                            command.CommandType = CommandType.Text;

                            // DataAccessCommon gets a command with a connection but no text, so it
                            // sets the query itself.
                            List<int> treeIDs = DataAccessCommon.GetStyleWindowTreeIDs(ID, command);
                            // A file that returns null or no IDs lets the loop try the next file
                            // with the same AdditionalDatabaseID.
                            if (treeIDs != null && treeIDs.Count > 0)
                            {
                                return treeIDs;
                            }
                        }
                    }
                }
            }

            // An empty list, never null, when no matching file returns IDs.
            return new List<int>();
        }

        /// <summary>
        /// Same first-non-empty rule as GetStyleWindowTreeIDs, using the product lookup in
        /// DataAccessCommon.
        /// </summary>
        public List<int> GetProductWindowTreeIDs(int ID, int AdditionalDatabaseID)
        {
            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                if (dbInfo.AdditionalDatabaseID == AdditionalDatabaseID)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand())
                        {
                            command.Connection = connection;
                            command.CommandType = CommandType.Text;

                            List<int> treeIDs = DataAccessCommon.GetProductWindowTreeIDs(ID, command);
                            if (treeIDs != null && treeIDs.Count > 0)
                            {
                                return treeIDs;
                            }
                        }
                    }
                }
            }

            return new List<int>();
        }

        /// <summary>
        /// Same first-non-empty rule as GetStyleWindowTreeIDs, using the catalog lookup in
        /// DataAccessCommon.
        /// </summary>
        public List<int> GetCatalogWindowTreeIDs(int ID, int AdditionalDatabaseID)
        {
            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                if (dbInfo.AdditionalDatabaseID == AdditionalDatabaseID)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand())
                        {
                            command.Connection = connection;
                            command.CommandType = CommandType.Text;
                            List<int> treeIDs = DataAccessCommon.GetCatalogWindowTreeIDs(ID, command);
                            if (treeIDs != null && treeIDs.Count > 0)
                            {
                                return treeIDs;
                            }
                        }
                    }
                }
            }


            return new List<int>();
        }

        /// <summary>
        /// Same first-non-empty rule as GetStyleWindowTreeIDs, using the brand lookup in
        /// DataAccessCommon.
        /// </summary>
        public List<int> GetBrandWindowTreeIDs(int ID, int AdditionalDatabaseID)
        {
            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                if (dbInfo.AdditionalDatabaseID == AdditionalDatabaseID)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand())
                        {
                            command.Connection = connection;
                            command.CommandType = CommandType.Text;
                            List<int> treeIDs = DataAccessCommon.GetBrandWindowTreeIDs(ID, command);
                            if (treeIDs != null && treeIDs.Count > 0)
                            {
                                return treeIDs;
                            }
                        }
                    }
                }
            }


            return new List<int>();
        }

        /// <summary>
        /// Looks only in files whose AdditionalDatabaseID is 0 and that have tokens. Returns 0 when
        /// the name is not found.
        /// </summary>
        public int GetTokenNodeID(string Name)
        {
            int ID = 0;
            string sQuery = "SELECT ID FROM TokenNodes WHERE Name = @Name";

            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                // Any entry whose AdditionalDatabaseID is 0 qualifies, main file or brand file, as
                // long as it has token tables.
                if (dbInfo.HasSchema(PartSchemaVersion.TokensAndTags) && dbInfo.AdditionalDatabaseID == 0)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand(sQuery, connection))
                        {
                            command.CommandType = CommandType.Text;
                            command.Parameters.AddWithValue("@Name", Name ?? string.Empty);

                            object obj = command.ExecuteScalar();
                            if (obj != null && obj != System.DBNull.Value)
                            {
                                // The first file with a match ends the search. The cast needs ID
                                // to come back as a 32-bit integer.
                                ID = (int)obj;
                                break;
                            }
                        }
                    }
                }
            }


            return ID;
        }

        /// <summary>
        /// Searches the same files as GetTokenNodeID, in the same order, and returns the first name
        /// found.
        /// </summary>
        public string GetTokenNodeName(int ID)
        {
            string name = string.Empty;

            string sQuery = "SELECT Name from TokenNodes WHERE ID = " + ID.ToString();

            foreach (KeyValuePair<int, PartsDatabaseInfo> pair in m_oPKBrandIdToConnection)
            {
                PartsDatabaseInfo dbInfo = pair.Value;

                if (dbInfo.HasSchema(PartSchemaVersion.TokensAndTags) && dbInfo.AdditionalDatabaseID == 0)
                {
                    using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                    {
                        connection.Open();

                        using (OleDbCommand command = new OleDbCommand(sQuery, connection))
                        {
                            command.CommandType = CommandType.Text;

                            object obj = command.ExecuteScalar();
                            if (obj != null && obj != System.DBNull.Value)
                            {
                                name = (string)obj;
                                break;
                            }
                        }
                    }
                }
            }


            return name;
        }

        /// <summary>
        /// Additional database metadata exists only in the main database, key 0.
        /// </summary>
        public string GetPKVendorBackendNameForAddlDB(int intAdditionalDBID)
        {
            // Key 0 is always in the map once Initialize has run, so this indexer finds it.
            PartsDatabaseInfo dbInfo = m_oPKBrandIdToConnection[0]; // this is (only) in the main DB

            if (!dbInfo.HasSchema(PartSchemaVersion.AdditionalPartsDBs))
            {
                // A main file older than AdditionalPartsDatabases returns null without running a
                // query.
                return null;
            }

            string sPKVendor = "SELECT PKVendorBackendName FROM AdditionalPartsDatabases  WHERE ID = " + intAdditionalDBID.ToString();

            using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
            {
                connection.Open();

                using (OleDbCommand command = new OleDbCommand(sPKVendor, connection))
                {
                    command.CommandType = CommandType.Text;

                    object obj = command.ExecuteScalar();

                    if (obj == null || obj == System.DBNull.Value)
                    {
                        return null;
                    }
                    else
                    {
                        return obj.ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Maps a PK vendor backend name to its row ID in the main file's AdditionalPartsDatabases
        /// table. It returns 0 when the file predates that table or the name has no row. Initialize
        /// calls it for each brand file that has a PK vendor.
        /// </summary>
        public int GetAdditionalDataBaseID(string PKVendorBackendName)
        {
            PartsDatabaseInfo dbInfo = m_oPKBrandIdToConnection[0]; // this is (only) in the main DB

            if (!dbInfo.HasSchema(PartSchemaVersion.AdditionalPartsDBs))
            {
                return 0;
            }

            string sAdditionalDatabaseID = "SELECT ID "
                + " FROM AdditionalPartsDatabases "
                + " WHERE PKVendorBackendName = @PKVendorBackendName";

            using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
            {
                connection.Open();

                using (OleDbCommand command = new OleDbCommand(sAdditionalDatabaseID, connection))
                {
                    command.CommandType = CommandType.Text;
                    command.Parameters.AddWithValue("@PKVendorBackendName", PKVendorBackendName ?? string.Empty);

                    object obj = command.ExecuteScalar();

                    if (obj == null || obj == System.DBNull.Value)
                    {
                        return 0;
                    }
                    else
                    {
                        return (int)obj;
                    }
                }
            }
        }

        /// <summary>
        /// Returns 0 when brands are off or the ID is 0, and -1 when the PK brand has no loaded
        /// file.
        /// </summary>
        public int GetAdditionalDataBaseID(int PKBrandID)
        {
            if (!_enableBrands || this.m_oBrands == null || PKBrandID == 0)
            {
                return 0;
            }
            PartsDatabaseInfo info;

            // PKBrandID for the represented DB
            if (m_oPKBrandIdToConnection.TryGetValue(PKBrandID, out info)) // This DB represents that Key, so return that AdditionalDatabaseID
            {
                // Example: a brand file whose PK vendor has AdditionalPartsDatabases ID 3 returns
                // 3. A brand with no PK vendor returns the default its entry was created with.
                return info.AdditionalDatabaseID;
            }

            return -1;
        }

        /// <summary>
        /// One command is reused across the matching files, with its connection swapped for each.
        /// Unlike the searches, a NULL PartType does not count as stock here.
        /// </summary>
        public bool IsPartStockPart(System.Guid clientID, Part part)
        {
            // Parameters are added in the order their placeholders appear in the text: ClientID,
            // PartID, then the non-stock type.
            using (OleDbCommand cmd = new OleDbCommand("SELECT TOP 1 1 FROM PartsToClients WHERE ClientID = @ClientID AND PartID = @PartID AND NOT(PartType = @NonStockPartType)"))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@ClientID", clientID.ToString());
                cmd.Parameters.AddWithValue("@PartID", part.PartID);
                cmd.Parameters.AddWithValue("@NonStockPartType", m_AppConfig.NonStockPartType);
                foreach (KeyValuePair<int, PartsDatabaseInfo> kvPair in m_oPKBrandIdToConnection)
                {
                    PartsDatabaseInfo dbInfo = kvPair.Value;
                    // Only entries from the part's own file are checked, found through the
                    // AdditionalDatabaseID the part was read with.
                    if (dbInfo.AdditionalDatabaseID == part.AdditionalDatabaseID)
                    {
                        using (OleDbConnection connection = new OleDbConnection(dbInfo.DatabaseConnectionString))
                        {
                            connection.Open();

                            // The command is pointed at this file's connection, which closes at
                            // the end of the using block before the next file.
                            cmd.Connection = connection;

                            object obj = cmd.ExecuteScalar();

                            if (obj != null && obj != System.DBNull.Value)
                            {
                                // Any matching file with a row is enough, and later files are not
                                // checked.
                                return true;
                            }
                        }
                    }
                }
            }
            // Also false when no entry has the part's AdditionalDatabaseID.
            return false;
        }

        /// <summary>
        /// Guid.Empty disables every master-client OR branch.
        /// </summary>
        public System.Guid MasterClientID { get; set; }

        /// <summary>
        /// Hands every entry and the requested ID to DataAccessCommon. Each entry holds the
        /// discounts set on it during Initialize.
        /// </summary>
        public DiscountInfoList GetDiscounts(int additionalDatabaseId)
        {
            return DataAccessCommon.GetDiscounts(additionalDatabaseId, m_oPKBrandIdToConnection.Values);
        }

        /// <summary>
        /// Same as GetDiscounts, for the client info set on each entry during Initialize.
        /// </summary>
        public ClientInfo GetClient(int additionalDatabaseId)
        {
            return DataAccessCommon.GetClient(additionalDatabaseId, m_oPKBrandIdToConnection.Values);
        }

        #endregion

    }
}
