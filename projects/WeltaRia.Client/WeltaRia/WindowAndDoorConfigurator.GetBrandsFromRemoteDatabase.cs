#define VersionNumberStuff
#define NoController
#define GridBackup
#define REPReporting
#define SKURebuild
#define SalesTax
#define VarValTestingHarnesses
#define QuotationHelperClass
#define BrandPreferences
#define PointsHeadquarters
#define BrandLinePreferences
#define BundleProduct
#define PrintCatalog
#define NewConfiguratorsOnly
#define PriceMeasureOverride
#define MarkUpLabor
#define CanadianPricing
#define UtilitySubPrograms
#define enablesubcontractors
using System;
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data;
using System.IO;
using System.Windows;
using System.Windows.Forms;
using System.Windows.Resources;
using System.Xml.Serialization;
using TormeVex;
using TormeVex.Brands;
using TormeVex.ABTesting;
using TormeVex.CentralizedProductFiltering;
using TormeVex.Compatibility;
using TormeVex.Preferences;
using TormeVex.Security;
using ZALDETIA.ErrorHandler;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using WeltaRia.ProgrammingPoints;
using WeltaRia.ProgrammingPoints.ParadigmPlus;
using WeltaRia.ProgrammingPoints.WindowAndDoor;
using WeltaRia.ProgrammingPoints.BraberenQuoteDesigner;
using ZALDETIA.PartsClassLibrary;
using WeltaRia.Updates;
using ZALDETIA.WindowClassLibrary;
using ZALDETIA.PartsDataAccessInterface;
using ZALDETIA.PartsDataAccess;
using ZALDETIA.LogUtility;
using ZALDETIA.DataAccessInterface;
using ZALDETIA.RoomConfigurator;
using ZALDETIA.RoomConfigurator.ProgrammingPoints;
using WeltaRia.DECGraphic;
using WeltaRia.DECGraphic.UI;
using WeltaRia.Compatibility.UI;
using ZALDETIA.StockUnitDataAccess;
using System.Windows.Documents;
using System.Windows.Media.Animation;
using System.Runtime.InteropServices;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationConfiguration;
using TormeVex.Configurator;
using TormeVex.Localization;
using TormeVex.Quotation;

namespace WeltaRia
{
    public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator, IConfiguratorNoDomain
    {

        #region Initialization of Configurator

        #region Private Methods: Brand Methods

        /// <summary>
        /// Get the brand list from a remote paradigm db.
        /// </summary>
        /// <param name="sPPDatabaseString"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private BrandList GetBrandsFromRemoteDatabase(string sPPDatabaseString, out DBSchemaVersions eMainPPDatabaseSchemaVersion)
        {
            // The schema version is read on the same open connection and handed to GetBrands, so
            // the brand query matches that schema.
            using (SqlConnection SQLPPConn = new SqlConnection(sPPDatabaseString))
            {
                SQLPPConn.Open();
                RemoteDataAccess oTempDA = new RemoteDataAccess();
                eMainPPDatabaseSchemaVersion = oTempDA.GetDBSchema(SQLPPConn);
                return BrandsHelper.GetBrands(SQLPPConn, BrandStatus.AllBrands, eMainPPDatabaseSchemaVersion, false);
            }
        }

        /// <summary>
        /// Get the brand list from a local paradigm db.
        /// </summary>
        /// <param name="sPPDatabaseString"></param>
        /// <param name="eLocalDatabaseType"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private BrandList GetBrandsFromLocalDatabase(string sPPDatabaseString, DataProviderType? eLocalDatabaseType, out DBSchemaVersions eMainPPDatabaseSchemaVersion)
        {

            IDbConnection connection;
            // A local database with no known provider type cannot be opened, so the caller gets an
            // exception instead of a null list.
            if (eLocalDatabaseType.HasValue)
            {
                if (eLocalDatabaseType.Value == DataProviderType.Sqlite)
                {
                    // SQLite is chosen only for DataProviderType.Sqlite. Every other provider type
                    // is opened through OLE DB.
                    connection = new System.Data.SQLite.SQLiteConnection(BrandsHelper.GetSQLiteConnectionFromDatabaseLocation(sPPDatabaseString, this.GetLocalDBPasswordForSQLLite(sPPDatabaseString)), true);
                }
                else
                {
                    connection = new OleDbConnection(BrandsHelper.GetOledbConnectionFromDatabaseLocation(sPPDatabaseString));
                }
                // The connection is opened before the try block, so a failed open does not reach
                // the finally. Once open, it is always closed and disposed, even if reading the
                // schema or the brands throws.
                connection.Open();
                try
                {
                    eMainPPDatabaseSchemaVersion = LocalDataAccess.GetDBSchemaStatic(connection);
                    return BrandsHelper.GetBrands(connection, BrandStatus.AllBrands, eMainPPDatabaseSchemaVersion, false);
                }
                finally
                {
                    connection.Close();
                    connection.Dispose();
                }
            }
            else
            {
                throw new Exception(string.Format(Strings.UnableToDetermineLocalDatabaseTypeFor0, sPPDatabaseString));
            }

        }

        /// <summary>
        /// Get the peeking is believing local remote database name from clover point.
        /// </summary>
        /// <param name="BrandID"></param>
        /// <param name="CPConnectionString"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private static string GetLatestHotFixDatabase(int BrandID, string CPConnectionString)
        {

            // Any failure, including a bad connection string or a missing table, ends as an empty
            // name. The caller treats an empty name as an error and throws.
            string DBName = string.Empty;
            try
            {

                using (SqlConnection cCPConn = new SqlConnection(CPConnectionString))
                {
                    cCPConn.Open();
                    using (SqlCommand oCmd = new SqlCommand("SELECT DatabaseName FROM HotFixDatabases WHERE BrandID = @BrandID", cCPConn))
                    {
                        oCmd.Parameters.AddWithValue("@BrandID", BrandID);
                        using (SqlDataReader SQLDR = oCmd.ExecuteReader())
                        {
                            //with the added code for the Peek is belivign we should really only be selecting 1 lowly value but its a good insurance policy to do the read
                            //in the event someone adds data into the database that should not be there.
                            if (SQLDR.Read())
                            {
                                // A NULL DatabaseName is also returned as an empty string. Only
                                // the first row is read.
                                if (!SQLDR.IsDBNull(0))
                                {
                                    DBName = SQLDR.GetString(0);
                                }
                            }
                        }
                    }
                }
            }
            catch
            {
            }

            return DBName;

        }



        /// <summary>
        /// Set the version data for the brands.
        /// </summary>
        /// <param name="PKLocation"></param>
        /// <remarks></remarks>
        private void PopulateBrandVersionInformation(string PKLocation)
        {

            // Without per-brand PK versions, nothing is populated and m_alPKDLLList stays as it
            // was, possibly null.
            if (m_brandPKversions != null)
            {
                if (m_alPKDLLList == null)
                {
                    m_alPKDLLList = new PKDLLInfoByVersionList();
                }
                foreach (Brand br in m_lBrands)
                {
                    // Brands already in the list are skipped, so calling this again only adds new
                    // brands. Every brand in m_lBrands must have an entry in m_brandPKversions, or
                    // the dictionary lookup throws.
                    if (m_alPKDLLList.FirstOrDefault(delegate(PKDLLInfoByVersion item) { return item.BrandID == br.BrandID; }) == null)
                    {
                        m_alPKDLLList.AddBrand(GetPKDLLInfo(br, m_brandPKversions[br.BrandID], PKLocation));
                    }
                }
            }

        }


        /// <summary>
        /// Get the pkdllinfo for the brand.   isends back cached data if it exists.
        /// </summary>
        /// <param name="br"></param>
        /// <param name="version"></param>
        /// <param name="PKLocation"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private PKDLLInfoByVersionList GetPKDLLInfo(Brand br, int version, string PKLocation)
        {

            //NOTE: This could be re-factored into a caching function that first attempts to get data from a cache or variable and then falls back on getting the object
            //from disk or from the remote database.
            //First See if it already exists
            PKDLLInfoByVersionList retItem = GetCachedPKDLLInfo(br.BrandID, version);

            if (retItem == null)
            {
                retItem = new PKDLLInfoByVersionList();

                // PKLocation is joined with no separator, so it must already end in a backslash.
                // For example, "C:\PK\", version 7, backend "Main" and brand 12 give
                // C:\PK\7\Main\PK_DLLList_12.dat. With no backend name, the folder level is
                // skipped: C:\PK\7\PK_DLLList_12.dat.
                FileInfo f = new FileInfo(PKLocation + version.ToString() + (string.IsNullOrEmpty(br.BackendName) ? string.Empty : "\\" + br.BackendName) + "\\PK_DLLList_" + br.BrandID.ToString() + ".dat");
                // When the file is missing, an empty list is returned and nothing is cached, so
                // the next call for the same brand and version checks the disk again.
                if (f.Exists == true)
                {
                    //try to open
                    byte[] binarySerialization = System.IO.File.ReadAllBytes(f.FullName);
                    // Only a list loaded from disk is cached. Reloading it later would give data
                    // without the DLLs.
                    retItem.LoadBinarySerialization(binarySerialization);
                    //we should cache this file as if we load the data again it will get data that has no DLL 
                    AddToCachedDLLInfo(br.BrandID, version, retItem);
                }
            }

            return retItem;

        }

        /// <summary>
        /// Get cached dll info .. outside this is NULL.
        /// </summary>
        /// <param name="brandID"></param>
        /// <param name="pKVersion"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private PKDLLInfoByVersionList GetCachedPKDLLInfo(int brandID, int pKVersion)
        {

            lock (m_oLockObject)
            {
                // Cache entries are keyed as "brandID|version", so brand 12 at PK version 7 is
                // "12|7". A key that is present but holds null is treated the same as a missing
                // one.
                if (m_alDataCachedByBrandAndPKVersion.ContainsKey(brandID.ToString() + "|" + pKVersion.ToString()) && m_alDataCachedByBrandAndPKVersion[brandID.ToString() + "|" + pKVersion.ToString()] != null)
                {
                    return m_alDataCachedByBrandAndPKVersion[brandID.ToString() + "|" + pKVersion.ToString()];
                }
                return null;
            }

        }

        /// <summary>
        /// Add the pkdll info to the cache
        /// </summary>
        /// <param name="brandID"></param>
        /// <param name="pKVersion"></param>
        /// <param name="DLLInfoCallerWantsToCache"></param>
        /// <remarks></remarks>
        private void AddToCachedDLLInfo(int brandID, int pKVersion, PKDLLInfoByVersionList DLLInfoCallerWantsToCache)
        {
            lock (m_oLockObject)
            {
                // The first list cached for a key wins. Later adds for the same brand and version
                // are ignored, not replaced.
                if (!m_alDataCachedByBrandAndPKVersion.ContainsKey(brandID.ToString() + "|" + pKVersion.ToString()))
                {
                    m_alDataCachedByBrandAndPKVersion.Add(brandID.ToString() + "|" + pKVersion.ToString(), DLLInfoCallerWantsToCache);
                }
            }
        }


        /// <summary>
        /// Get the local database password.
        /// </summary>
        /// <param name="databasePath"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private string GetLocalDBPassword(string databasePath)
        {
            // The database type is detected from the folder that holds the file, not from the file
            // name passed in.
            BrandDatabaseType databaseType = BrandsHelper.Exists_PPlusDBFile(Path.GetDirectoryName(databasePath));
            switch (databaseType)
            {
                case BrandDatabaseType.AccessDB:
                    {
                        return "<ACCESS_DB_PASSWORD>";
                    }

                case BrandDatabaseType.SQLite:
                    {
                        return GetLocalDBPasswordForSQLLite(databasePath);
                    }

                default:
                    {
                        return null;
                    }
            }

        }

        /// <summary>
        /// Get the local database password.
        /// </summary>
        /// <param name="databasePath"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private string GetLocalDBPasswordForSQLLite(string databasePath)
        {
            string ret = string.Empty;
            // The SQLite password is read from PKInfo.dat in the same folder as the database. If
            // that file is absent, the password is an empty string.
            if (File.Exists(Path.GetDirectoryName(databasePath) + @"\PKInfo.dat") == true)
            {
                ret = new Encryption(XOREncryptorDecryptor.EncryptDecrypt(System.Text.Encoding.UTF8.GetString(m_btPKDatKey))).Decrypt(Path.GetDirectoryName(databasePath) + @"\PKInfo.dat");
            }
            return ret;
        }

        /// <summary>
        /// Initialize one PP DataAccess object.
        /// </summary>
        /// <param name="remote"></param>
        /// <param name="brand"></param>
        /// <param name="brandSetup"></param>
        /// <param name="operatingPath"></param>
        /// <param name="appPath"></param>
        /// <param name="appMDBPath"></param>
        /// <param name="appImagesPath"></param>
        /// <param name="schemaVersion"></param>
        /// <param name="brands"></param>
        /// <param name="referenceBrandSetupList"></param>
        /// <param name="appConfig"></param>
        /// <returns></returns>
        /// <remarks>Pass in the schema version so nobody has to requery the database.</remarks>
        /// 
        protected virtual IAppDataAccess InitializeSingleDataAccess(bool remote,
                                                            Brand brand,
                                                            BrandDataAccessInitialization brandSetup,
                                                            string operatingPath,
                                                            string appPath,
                                                            string appMDBPath,
                                                            string appImagesPath,
                                                            DBSchemaVersions? schemaVersion,
                                                            BrandList brands,
                                                            List<BrandDataAccessInitialization> referenceBrandSetupList,
                                                            ParadigmPlusAppConfig appConfig)
        {
            bool translatorEnabled =
                 this.m_bEnableTranslator || appConfig.EnableTranslator;

            DateTime docDate;
            // The document date follows this order. A read-only document uses its last-modified
            // date. Otherwise the effective date is used, and if neither is set, today.
            if (this.bReadOnly && this.m_dtLastModifiedDate != DateTime.MinValue)
            {
                docDate = this.m_dtLastModifiedDate;

            }
            else if (this.dtEffectiveDate != DateTime.MinValue)
            {
                docDate = this.dtEffectiveDate;
            }
            else
            {
                docDate = DateTime.Today;
            }
            // per vendor pk SKU data access
            IStockUnitDataAccess vendorSKUDataAccess = this.m_oSKUDA;
            // Only vendor PK brands get their own clone of the SKU data access. All other brands
            // share m_oSKUDA as it is.
            if (vendorSKUDataAccess != null && !string.IsNullOrEmpty(brand.PKVendorBackendName))
            {
                List<int> brandIDs = new List<int>();
                if (brand.IsTopLevel)
                {
                    brandIDs.Add(brand.BrandID);
                    vendorSKUDataAccess = vendorSKUDataAccess.Clone(brandIDs);
                }
                else // get sku data for parent brands at the same time
                {
                    vendorSKUDataAccess = vendorSKUDataAccess.Clone(brandIDs);
                }

            }
            IAppDataAccess brandDataAccess;

            CentralizedProductFilterRuleSet filterRuleSet = new CentralizedProductFilterRuleSet();
            // Every brand starts with an empty rule set. TryGetValue sets the out value to null
            // when the brand has no rules, so it is replaced with an empty set again.
            if (this.CentralizedProductFilterRulesNoDomain != null && this.CentralizedProductFilterRulesNoDomain.Count > 0)
            {
                this.CentralizedProductFilterRulesNoDomain.TryGetValue(brand.BrandID, out filterRuleSet);
                if (filterRuleSet == null)
                {
                    filterRuleSet = new CentralizedProductFilterRuleSet();
                }
            }

            if (remote)
            {
                RemoteDataAccess remoteDataAccess = new RemoteDataAccess();
                remoteDataAccess.WorkingPath = brandSetup.WorkingPath;
                remoteDataAccess.Initialize(brandSetup.PPDatabaseString,
                                                 brandSetup.Preferences,
                                                 brandSetup.CPDatabaseString,
                                                 this.sUserXML,
                                                 this.moClassFactory,
                                                 this.m_oUser,
                                                 brandSetup.Client,
                                                 ppl,
                                                 brandSetup.PKDataMethod,
                                                 appConfig,
                                                 brandSetup.PKVersion,
                                                 this.m_ahPropertyBag,
                                                 this.dtEffectiveDate,
                                                 this.m_dtMarkupDate,
                                                 translatorEnabled,
                                                 brandSetup.Quote,
                                                 brands,
                                                 brandSetup.BrandID,
                                                 NumericDisplayParameters.DisplayMeasurementType,
                                                 NumericDisplayParameters.BackendMeasurementType,
                                                 appConfig.PKCustomSetupChargeName,
                                                 vendorSKUDataAccess,
                                                 schemaVersion,
                                                 brandSetup.Discounts,
                                                 brandSetup.Promotions,
                                                 brandSetup.AppliedPromotions,
                                                 brandSetup.Warranties,
                                                 docDate,
                                                 referenceBrandSetupList,
                                                 filterRuleSet, WebContext);
                remoteDataAccess.DLLList = this.m_alPKDLLList;
                brandDataAccess = remoteDataAccess;
                // PK version -1 is the test PK. Only that version copies the RaptorDB choice onto
                // the data access.
                if (this.pkversionnum == -1)
                {
                    remoteDataAccess.UseRaptorDB = this.UseRaptorDBForTestPK;
                }
            }
            else
            {

                // A local brand with no database location cannot be opened. A negative
                // pkversionnum reports the missing test database; any other value reports the
                // missing regular database.
                if (string.IsNullOrEmpty(brandSetup.PPDatabaseString))
                {
                    if (this.pkversionnum < 0)
                    {
                        throw new MissingTestHarnessLocalDBException(string.Format(Strings.ErrorForMissingLocalTestDatabase, brandSetup.PKMDBPath));
                    }
                    else
                    {
                        throw new MissingTestHarnessLocalDBException(string.Format(Strings.ErrorForMissingLocalDatabase, brandSetup.PKMDBPath));
                    }
                }

                LocalDataAccess localDataAccess = new LocalDataAccess();
                localDataAccess.WorkingPath = brandSetup.WorkingPath;
                //Only enable RAM GB Threshold for SQLite 
                if (this.m_lBrands.Count <= appConfig.SQLiteBufferSettings.BrandThreshold && (long)(new Microsoft.VisualBasic.Devices.ComputerInfo().TotalPhysicalMemory - 2048UL) >= appConfig.SQLiteBufferSettings.RequiredMemory * 1048576)
                {
                    // The configured buffer is split evenly across all loaded brands, so each one
                    // gets an equal share. For example, Size 1000 with 4 brands gives each brand
                    // 250. Integer division drops any remainder.
                    localDataAccess.SQLiteBufferSize =
                        appConfig.SQLiteBufferSettings.Size / this.m_lBrands.Count;
                }
                localDataAccess.Initialize(brandSetup.PPDatabaseString,
                                           brandSetup.Preferences,
                                           brandSetup.CPDatabaseString,
                                           this.sUserXML,
                                           this.moClassFactory,
                                           this.m_oUser,
                                           brandSetup.Client,
                                           ppl,
                                           brandSetup.PKDataMethod,
                                           appConfig,
                                           brandSetup.PKVersion,
                                           this.m_ahPropertyBag,
                                           this.dtEffectiveDate,
                                           this.m_dtMarkupDate,
                                           translatorEnabled,
                                           brandSetup.Quote,
                                           brands,
                                           brandSetup.BrandID,
                                           NumericDisplayParameters.DisplayMeasurementType,
                                           NumericDisplayParameters.BackendMeasurementType,
                                           appConfig.PKCustomSetupChargeName,
                                           vendorSKUDataAccess,
                                           schemaVersion,
                                           brandSetup.Discounts,
                                           brandSetup.Promotions,
                                           brandSetup.AppliedPromotions,
                                           brandSetup.Warranties,
                                           docDate,
                                           referenceBrandSetupList,
                                           GetLocalDBPassword(brandSetup.PPDatabaseString),
                                           filterRuleSet, WebContext);


                localDataAccess.DLLList = this.m_alPKDLLList;
                // As with the remote branch, only PK version -1 takes the RaptorDB setting.
                if (this.pkversionnum == -1)
                {
                    localDataAccess.UseRaptorDB = this.UseRaptorDBForTestPK;
                }
                brandDataAccess = localDataAccess;
            }
            // custom application programming points
            CustomConfiguratorProductGroupsSettings customConfiguratorProductGroupsSettings = new CustomConfiguratorProductGroupsSettings(this.ApplicationObject, this.m_oQuote){ProductGroups = brandDataAccess.ProductGroups, ProductGroupsByName = brandDataAccess.ProductGroupsByName, DebugMode = this.DebugMode};
            // The client ID comes from the client info if there is one, otherwise from the quote.
            // With neither, it stays at the default.
            if (this.oClientInfo != null)
            {
                customConfiguratorProductGroupsSettings.ClientID = this.oClientInfo.ClientID;
            }
            else if (this.m_oQuote != null)
            {
                customConfiguratorProductGroupsSettings.ClientID = this.m_oQuote.ClientID;
            }
            this.ProgrammingPoints.SetCustomConfiguratorProductGroups(
                customConfiguratorProductGroupsSettings);

            // These paths and settings are assigned after Initialize, so Initialize itself does
            // not see them.
            brandDataAccess.DebugMode = this.bDebug;
            brandDataAccess.OperatingPath = operatingPath;
            brandDataAccess.AppDomainPrivatePath = this.sprivatepath;

            brandDataAccess.PKDataCache = this.m_oPKDataCache;
            brandDataAccess.PricingVersion = this.m_ePricingVersion;
            brandDataAccess.AppPath = appPath;
            brandDataAccess.AppMDBPath = appMDBPath;
            brandDataAccess.AppImagesPath = appImagesPath;
            brandDataAccess.ConfiguratorPath = this.spkpath;
            brandDataAccess.ConfiguratorImagesPath = brandSetup.ConfiguratorImagesPath;
            brandDataAccess.PKPath = brandSetup.PKPath;
            brandDataAccess.PKMDBPath = brandSetup.PKMDBPath;
            brandDataAccess.ConfiguratorImagesRelativePath = brand.PKVendorBackendName;

            // return the IAppDataAccess
            return brandDataAccess;
        }


        /// <summary>
        /// Returns a content structure for the given brand
        /// </summary>
        /// <param name="brand"></param>
        /// <param name="remote"></param>
        /// <param name="pkLocation"></param>
        /// <param name="configuratorImagesPath"></param>
        /// <param name="pkMDBPath"></param>
        /// <param name="braberenDatabaseString"></param>
        /// <param name="pkVersion"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private BrandDataAccessInitialization GetBrandDataAccessSetup(Brand brand, bool remote, string pkLocation, string configuratorImagesPath, string pkMDBPath, string braberenDatabaseString, int pkVersion)
        {

            BrandDataAccessInitialization brandSetup = new BrandDataAccessInitialization();

            // Brand ID and connection string
            brandSetup.BrandID = brand.BrandID;
            // Remote brands connect with the SQL connection string, while local brands use the
            // database file location set by SetBrandConnectionString.
            brandSetup.PPDatabaseString = remote ? brand.SqlConnectionString : brand.LocalDatabaseLocation;

            // Other standard params
            brandSetup.PKDataMethod = this.ePKDataMethod;
            brandSetup.PKVersion = pkVersion;

            // An empty backend name adds no subfolder, so all three paths become pkLocation or
            // pkMDBPath as given.
            string brandBackendFolder = string.IsNullOrEmpty(brand.BackendName) ? string.Empty : @"\" + brand.BackendName;
            brandSetup.WorkingPath = pkLocation + brandBackendFolder;
            brandSetup.PKPath = pkLocation + brandBackendFolder;
            brandSetup.PKMDBPath = pkMDBPath + brandBackendFolder;

            // Preferences
            if (this.m_lPreferences == null)
            {
                brandSetup.Preferences = new clsPreferencesList(true); // NON-NULL object with no preferences will look at brand file for preferences
            }
            else if (this.SetPreferencesOnDataAccessObject == true)
            {
                brandSetup.Preferences = this.m_lPreferences.FilterMe(brand.BrandID);
            }
            else
            {
                brandSetup.Preferences = new clsPreferencesList(); // don't load preference in this app domain
            }

            // Quotation and ClientInfo                
            clsQuotation oQuote;
            ClientInfo oClientInfo;
            DiscountInfoList availableDiscounts;
            PromotionList availablePromotions;
            AppliedPromotionList appliedPromotions;
            WarrantyList warrantiesAvailable;

            // Brands without a PK vendor use the configurator's own quote, client, discounts,
            // promotions and warranties.
            if (string.IsNullOrEmpty(brand.PKVendorBackendName))
            {
                oQuote = this.m_oQuote;
                oClientInfo = this.oClientInfo;
                availableDiscounts = this.m_AvailableDiscounts;
                availablePromotions = this.m_AvailablePromotions;
                appliedPromotions = this.m_AppliedPromotions;
                warrantiesAvailable = this.m_lWarrantiesAvailable;
            }
            else
            {
                // Unless vendor clients are enabled, a vendor brand still prices with the brand's
                // client, discounts, promotions and warranties.
                if (!this.m_oAppConfigCP.VendorPKUsesVendorClients) // pk vendor always default to brand clients
                {
                    oClientInfo = this.oClientInfo;
                    availableDiscounts = this.m_AvailableDiscounts;
                    availablePromotions = this.m_AvailablePromotions;
                    appliedPromotions = this.m_AppliedPromotions;
                    warrantiesAvailable = this.m_lWarrantiesAvailable;
                }
                else
                {
                    ConfiguratorInfoByPKVendor configInfo = null;
                    // The vendor lookup uses the upper-cased vendor name, so the dictionary must
                    // be keyed in upper case. An unknown vendor leaves the client and all discount
                    // and promotion lists null.
                    if (this.m_oConfiguratorInfoByPKVendor != null && this.m_oConfiguratorInfoByPKVendor.TryGetValue(brand.PKVendorBackendName.ToUpper(), out configInfo))
                    {
                        oClientInfo = configInfo.ClientInfo;
                        availableDiscounts = configInfo.Discounts;
                        availablePromotions = configInfo.Promotions;
                        appliedPromotions = configInfo.AppliedPromotions;
                    }
                    else
                    {
                        oClientInfo = null;
                        availableDiscounts = null;
                        availablePromotions = null;
                        appliedPromotions = null;
                    }
                    // Vendor brands priced with vendor clients never get warranties.
                    warrantiesAvailable = null;
                }

                // Vendor images live in a subfolder named after the vendor under the configurator
                // images path.
                configuratorImagesPath =
                    Path.Combine(configuratorImagesPath, brand.PKVendorBackendName);

                // All vendor brands share one separate vendor quote, not the main quote.
                oQuote = this.GetPKVendorQuote();

                // We need to pass null to disable the Center Point database.
                braberenDatabaseString = null;
            }

            brandSetup.Quote = oQuote;
            brandSetup.Client = oClientInfo;
            brandSetup.Discounts =
      availableDiscounts;
            brandSetup.Promotions =
      availablePromotions;
            brandSetup.AppliedPromotions =
                   appliedPromotions;
            brandSetup.Warranties =
               warrantiesAvailable;

            // Configurator Images path
            brandSetup.ConfiguratorImagesPath = configuratorImagesPath;

            // Braberen database string
            brandSetup.CPDatabaseString = braberenDatabaseString;

            // return the structure
            return brandSetup;
        }

        private clsQuotation GetPKVendorQuote()
        {
            // The vendor quote is built once, from the main quote's values at the first call.
            // Later changes to the main quote are not copied. While there is no main quote, null
            // is returned and the build is tried again on the next call.
            if (this.m_oPKVendorQuote == null && this.m_oQuote != null)
            {
                this.m_oPKVendorQuote = new clsQuotation();
                this.m_oPKVendorQuote.XMLEDIImport = this.m_oQuote.XMLEDIImport;
                this.m_oPKVendorQuote.FirstOrderDate = this.m_oQuote.FirstOrderDate;
                this.m_oPKVendorQuote.OrderDate = this.m_oQuote.OrderDate;
                this.m_oPKVendorQuote.WasBooked = this.m_oQuote.WasBooked;
                this.m_oPKVendorQuote.clientinfo = this.m_oQuote.clientinfo;
                this.m_oPKVendorQuote.MarkupType = this.m_oQuote.MarkupType;

                // this is needed to set the vendor PK values to not round because the pk vendor forms dont use rounded
                this.m_oPKVendorQuote.HashCodeTypeVersion = this.m_oQuote.HashCodeTypeVersion;
            }

            return this.m_oPKVendorQuote;
        }

        /// <summary>
        /// Allows the designer to specifiy specific PK versions per brand in the Brand list passed in.
        /// </summary>
        /// <param name="brandID"></param>
        /// <param name="version"></param>
        public void AddBrandPKVersion(int brandID, int version)
        {
            // Adds the specific PK version for a given brand
            if (this.m_brandPKversions == null)
            {
                // The last version registered for a brand replaces any earlier one.
                this.m_brandPKversions = new Dictionary<int, int>();
            }
            if (this.m_brandPKversions.ContainsKey(brandID))
            {
                this.m_brandPKversions[brandID] = version;
            }
            else
            {
                this.m_brandPKversions.Add(brandID, version);
            }
        }

        /// <summary>
        /// Allows the designer to specifiy specific configurator versions per brand in the Brand list passed in.
        /// </summary>
        /// <param name="brandID"></param>
        /// <param name="version"></param>
        public void AddBrandConfiguraotrVersion(int brandID, Guid version)
        {
            // Adds the specific Configurator version for a given brand
            if (m_brandConfiguratorVersions == null)
                m_brandConfiguratorVersions = new Dictionary<int, Guid>();
            // The last configurator version registered for a brand replaces any earlier one.
            if (m_brandConfiguratorVersions.ContainsKey(brandID))
                m_brandConfiguratorVersions[brandID] = version;
            else
                m_brandConfiguratorVersions.Add(brandID, version);
        }

        /// <summary>
        /// Allows the setting of the connection string for the brand after the constructor.
        /// </summary>
        /// <param name="brand"></param>
        /// <param name="RemoteParam"></param>
        /// <param name="Nonversioned"></param>
        /// <param name="sPPDatabaseString"></param>
        /// <param name="sCPDatabaseString"></param>
        /// <param name="sPKMDBPath"></param>
        /// <remarks></remarks>
        private void SetBrandConnectionString(Brand brand, bool RemoteParam, bool Nonversioned, string sPPDatabaseString, string sCPDatabaseString, string sPKMDBPath)
        {
            if (RemoteParam == true)
            {
                //set the database string 
                brand.SetSqlConnectionFromParadigmConnection(sPPDatabaseString);
                //If this was specified to not be versioned don't apply the Version and just use the standard connection opened.
                //Otherwise apply the original behavior (brands stored in CP can set their own versions and use the password, etc.)
                //We should still ignore the version in the HashCode (if we do use versioned databases for whatever reason that's up to the calling code now by
                //setting the pkversionnum to the correct number instead of neg 1.
                if (!Nonversioned)
                {
                    // pkversionnum above 0 selects a versioned database. Exactly -1 leaves the
                    // connection unversioned. Below -1 selects the hotfix database named in the
                    // BrabeRen database. A value of 0 falls through both branches and changes
                    // nothing.
                    if (this.pkversionnum > 0)
                    {
                        //If this brand was initialized with a different PK version set it in this cached version of the Brand Object.
                        //Fixes opening the same file in the test harness for different brands using PK versions.

                        int brandPKVersion;
                        // A version registered for this brand through AddBrandPKVersion takes
                        // precedence over the global pkversionnum.
                        if (this.m_brandPKversions != null && this.m_brandPKversions.ContainsKey(brand.BrandID))
                        {
                            brandPKVersion = this.m_brandPKversions[brand.BrandID];
                        }
                        else
                        {
                            brandPKVersion = this.pkversionnum;
                        }
                        //If a custom PK Version is negative one, use the general PK version
                        if (brandPKVersion == -1)
                        {
                            brandPKVersion = this.pkversionnum;
                        }
                        brand.SqlConnectionString = Brand.CreateVersionedParadigmPlusConnectionStringFromUnversionedParadigmPlusConnectionString(brand.SqlConnectionString, brandPKVersion);
                    }
                    else if (this.pkversionnum < -1)
                    {
                        // Hotfix databases are stored in the CP database                                    

                        string databaseName = GetLatestHotFixDatabase(brand.BrandID, sCPDatabaseString);
                        // Without a hotfix database name, no brand connection can be built, so
                        // initialization stops here.
                        if (string.IsNullOrEmpty(databaseName))
                        {
                            throw new ApplicationException(Strings.UnableToReadTheHotfixDatabaseNamesFromTheBrabeRenOrFENMERODatabase);
                        }
                        else
                        {
                            brand.SqlConnectionString = BrandsHelper.GetSqlConnectionFromParadigmConnection(brand.SqlConnectionString, databaseName);
                        }
                    }
                }
            }
            else
            {
                string brandBackendFolder = string.IsNullOrEmpty(brand.BackendName) ? string.Empty : @"\" + brand.BackendName;
                BrandDatabaseType databaseType = BrandsHelper.Exists_PPlusDBFile(sPKMDBPath + brandBackendFolder);
                // The brand folder decides the file type: paradigmplus.mdb for Access,
                // paradigmplus.db3 for SQLite. If neither is found, LocalDatabaseLocation is left
                // unchanged.
                if (databaseType == BrandDatabaseType.AccessDB)
                {
                    brand.LocalDatabaseLocation = sPKMDBPath + brandBackendFolder + @"\paradigmplus.mdb";
                }
                else if (databaseType == BrandDatabaseType.SQLite)
                {
                    brand.LocalDatabaseLocation = sPKMDBPath + brandBackendFolder  + @"\ParadigmPlus.db3";
                }
            }
        }

        /// <summary>
        /// Initialize the SKU data access object.
        /// </summary>
        /// <param name="AppMDBPath"></param>
        /// <param name="appConfig"></param>
        /// <remarks></remarks>
        private void InitializeSKUDataAccess(string AppMDBPath, ParadigmPlusAppConfig appConfig)
        {

            // The field is cleared first, so when no source is available, SKU data access stays
            // null.
            this.m_oSKUDA = null;
            if (this.UseRemoteSkuDataAccess())
            {
                string connectionString = appConfig.BraberenConnectionString;
                // If the app config has no BrabeRen connection string, the BrabeRen config's
                // SQL Server string is used. If both are empty, no remote SKU access is created.
                if (string.IsNullOrEmpty(connectionString))
                {
                    PrepareAppConfigCP();
                    if (this.m_oAppConfigCP != null)
                    {
                        connectionString = this.m_oAppConfigCP.SQLServerConnectionString;
                    }
                }

                if (string.IsNullOrEmpty(connectionString) == false)
                {
                    SKURemoteDataAccessSQL skuDataAccess = new SKURemoteDataAccessSQL();
                    skuDataAccess.Initialize(connectionString, this.oClientInfo);
                    this.m_oSKUDA = skuDataAccess;
                }
            }
            else
            {
                //Ensure access DB exists before trying to retreive the SKU data
                string skuFolderPath = @"Configurators\SKU\SKU2\pk1\";
                // Local SKU access is created only when the SKU folder exists under AppMDBPath.
                if (System.IO.Directory.Exists(Path.Combine(AppMDBPath, skuFolderPath)))
                {
                    SKULocalDataAccess skuDataAccess = new SKULocalDataAccess();
                    skuDataAccess.Initialize(AppMDBPath, this.oClientInfo, m_oAppConfigCP);
                    this.m_oSKUDA = skuDataAccess;
                }
            }
        }

        /// <summary>
        /// Determines which data access will be used to retrieve the SKU data
        /// </summary>
        /// <returns></returns>
        /// <remarks></remarks>
        private bool UseRemoteSkuDataAccess()
        {
            // Remote sessions always use BrabeRen for SKU data. Local sessions use it only for
            // a manufacturer user who is not in local mode.
            if (bRemote)
            {
                return true;
            }
            else
            {
                return (this.m_oUser.Manufacturer && !this.m_oUser.LocalMode); // retrieve from Braberen using SQL DB access
            }
        }

        /// <summary>
        /// If a custom brand winds up calling CreateDataAccessObject, on the logging, this event is captured and the data access object created.
        /// </summary>
        /// <param name="Remote"></param>
        /// <param name="Nonversioned"></param>
        /// <returns></returns>
        /// <remarks></remarks>
        private IDataAccess OnNewDataAccessRequested(bool Remote, bool Nonversioned)
        {

            // The new data access is built for the brand and app config the current data access is
            // using. It is registered with the A/B test framework before being returned.
            IAppDataAccess retItem = this.InitializeDataAccess(Remote, Nonversioned, true, this.oDA.CurrentBrandID, this.oDA.ParadigmPlusAppConfig);
            this.InitializeABTestFramework(retItem);
            return retItem;

        }

        /// <summary>
        /// The custom brand that released the data access no longer owns it, so it is disposed
        /// here.
        /// </summary>
        private void OnDataAccessReleased(IDataAccess ReleasedDA)
        {
            // being enterprising -- give a chance for the custom brand to dispose something 
            ReleasedDA.Dispose();
        }

        #endregion Private method: Brand Operations

        #region Private Methods: Launching Points Components

        /// <summary>
        /// Get a new instance of the convertor service
        /// </summary>
        /// <returns></returns>
        /// <remarks>Used by ConvertWGToLIMForNewLine and ConvertLIMToWGForExistingLine</remarks>
        protected Convertor GetConvertor()
        {
            // Each call returns a new convertor. Verbose debugging turns on exactly when a verbose
            // log callback is supplied.
            return new WeltaRia.BusinessLogic.Convertor(this.m_NoClientStockUnits,this.m_ConfigAppObject, UseUXConfigurator()){CallerVerboseDebugLog = this.CallerVerboseDebugLog, VerboseDebugging = this.CallerVerboseDebugLog != null};
        }

        /// <summary>
        /// Show the support form used to define a special order line item
        /// </summary>
        /// <param name="lineItemMaster"></param>
        /// <remarks></remarks>
        private void ShowSpecialOrderForm(clsLineItemMaster lineItemMaster)
        {
            SpecialOrderFormOverrideParameters specialOrderFormProgrammingPointParameters =
                new SpecialOrderFormOverrideParameters(lineItemMaster,
                                                       this.oDA.ParadigmPlusAppConfig.AllowCustomSpecialOrderDrawings,
                                                       this.oDA.ParadigmPlusAppConfig.SetSpecialOrderCommentsOnLineItemChildLines,
                                                       this.ApplicationObject,
                                                       this.m_oQuote,
                                                       this.m_oAppConfigCP);
            // When a programming point claims the special-order form, it replaces the built-in
            // form completely.
            if (this.ProgrammingPoints.UseSpecialOrderFormOverride(specialOrderFormProgrammingPointParameters))
            {
                this.ProgrammingPoints.SpecialOrderFormOverride(specialOrderFormProgrammingPointParameters);
            }
            else
            {

                ParadigmPlusAppConfig appConfig;

                // The built-in form takes its settings from the line's own brand, so that brand
                // must be loaded in m_dctDataAccess.
                appConfig = this.m_dctDataAccess.All[lineItemMaster.BrandID].ParadigmPlusAppConfig;
                using (FormSpecialOrder frmSpecial = new FormSpecialOrder(this.iconAppIcon, lineItemMaster, appConfig.AllowCustomSpecialOrderDrawings, appConfig.SetSpecialOrderCommentsOnLineItemChildLines))
                {
                    frmSpecial.Initialize();
                    frmSpecial.ShowDialog();
                }
            }
        }

        /// <summary>
        /// Converts a window group containing a single configured unit into a Paradigm+ LIM 
        /// </summary>
        /// <param name="shellLIM"></param>
        /// <param name="wg"></param>
        /// <param name="StainedGlassStatus">Stained Glass status enumeration</param>
        /// <param name="allowSpecialOrderPopup"></param>
        /// <param name="generateGroupings"></param>
        /// <returns></returns>
        /// <remarks>
        /// This version takes the newly configured LIM and sends it back up to Paradigm+ as a new line, the major difference being that
        /// we don't assume the LIM exists in the database.
        /// Use this method if NewLine = true for the calling procedure(s)
        /// </remarks>
        private clsLineItemMaster ConvertWGToLIMForNewLine(clsLineItemMaster shellLIM,
            AWindowGroup wg,
            TormeVex.ConfigurationStatus StainedGlassStatus,
            bool allowSpecialOrderPopup,
            bool generateGroupings)
        {
            Action<clsLineItemMaster> showSpecialOrderForm;
            // Passing a null callback means the convertor never shows the special-order form for
            // this line.
            if (allowSpecialOrderPopup)
            {
                showSpecialOrderForm = ShowSpecialOrderForm;
            }
            else
            {
                showSpecialOrderForm = null;
            }
            clsLineItemMaster retItem = this.GetConvertor().ConvertWGToLIMForNewLine(shellLIM,
                wg,
                StainedGlassStatus,
                this.m_oAppConfigCP,
                this.m_bIsDealerQuoteLine,
                this.bKeepOverRidePricing,
                this.m_bKeepOverriddenCustomerPricing,
                this.GetConfiguratorVersion(),
                showSpecialOrderForm,
                DECGraphic.DecGraphicResources.Strings.SpecialDescription,
                m_iNextMinorLineNumber,
                InitialConfigurationMethods.Default,
                generateGroupings);
            // The converted group becomes the configurator's current window group after the
            // conversion.
            this.windowgroup = wg;
            return retItem;
        }

        /// <summary>
        /// Converts a window group containing a single configured unit into a Paradigm+ LIM 
        /// </summary>
        /// <param name="oldLIM"></param>
        /// <param name="wg"></param>
        /// <param name="priceLockingFlag"></param>
        /// <param name="generateGroupings"></param>
        /// <param name="syncSpecialOrderBOM"></param>
        /// <param name="generateSpecialBOM">generates the special BOM for the LIM if the LIM is special order</param>
        /// <param name="copyLM"></param>
        /// <param name="combinedUpdateAndChangeForAlternate"></param>
        /// <param name="generateBOMForClientMachine"></param>
        /// <param name="updatedConfigurationMethod"></param>
        /// <param name="forBOMGeneration"></param>
        /// <param name="assessment">The environment window group being updated for the BOM being generated</param>
        /// <param name="primaryWindowGroupIsAssessment"></param>
        /// <returns></returns>
        /// <remarks>
        /// This version takes the newly configured LIM and updates the Paradigm+ line that is already in existence.
        /// </remarks>
        private clsLineItemMaster ConvertWGToLIMForExistingLine(
                                clsLineItemMaster oldLIM,
                                AWindowGroup wg,
                                bool priceLockingFlag,
                                bool generateGroupings,
                                bool syncSpecialOrderBOM,
                                bool generateSpecialBOM,
                                bool copyLM,
                                bool combinedUpdateAndChangeForAlternate,
                                bool generateBOMForClientMachine,
                                InitialConfigurationMethods updatedConfigurationMethod,
                                bool forBOMGeneration,
                                AWindowGroup assessment,
            bool primaryWindowGroupIsAssessment)
        {

            clsLineItemMaster retItem = this.GetConvertor().ConvertWGToLIMForExistingLine(oldLIM,
                                                                                                wg,
                                                                                                priceLockingFlag,
                                                                                                generateGroupings,
                                                                                                syncSpecialOrderBOM,
                                                                                                generateSpecialBOM,
                                                                                                copyLM,
                                                                                                combinedUpdateAndChangeForAlternate,
                                                                                                generateBOMForClientMachine,
                                                                                                this.m_oAppConfigCP,
                                                                                                this.bKeepOverRidePricing,
                                                                                                this.m_bKeepOverriddenCustomerPricing,
                                                                                                this.GetConfiguratorVersion(),
                                                                                                DECGraphic.DecGraphicResources.Strings.SpecialDescription,
                                                                                                this.m_iNextMinorLineNumber,
                                                                                                updatedConfigurationMethod,
                                                                                                this.m_bKeepLineNumbersOnCopy,
                                                                                                this.m_dctDataAccess,
                                                                                                forBOMGeneration,
                                                                                                assessment,
                                                                                                primaryWindowGroupIsAssessment,
                                                                                                this.UpdateAssessmentBasedOnConfiguration,
                                                                                                this.NumericDisplayParameters);
            // As with new lines, the converted group becomes the current window group.
            this.windowgroup = wg;
            return retItem;
        }

        #endregion Private Methods: Launching Points Components

        #region  Private Methods: Data Conversion

        /// <summary>
        /// Converts a Paradigm+ LIM to a window group so it can be built in the configurator interface
        /// </summary>
        /// <param name="lom"></param>
        /// <param name="newLineFromCopy">Flags the BL that this is a copy job for special SKU fix</param>
        /// <param name="LoadAssessmentConfiguration">Telling the Convertor what kind of load of the line item master we are doing</param>
        /// <param name="updateTheWorld">True if this is an existing line being ugpdated</param>
        /// <returns></returns>
        private AWindowGroup ConvertExistingLIMToWG(clsLineItemMaster lom, bool newLineFromCopy, TQWinAssessmentTypes LoadAssessmentConfiguration, bool updateTheWorld)
        {

            // Assessment configurations and updates of a Paradigm brand load the assessment
            // brand's data access, not the line's own brand.
            bool loadAssessmentBrand = LoadAssessmentConfiguration == TQWinAssessmentTypes.Configuration
                || LoadAssessmentConfiguration == TQWinAssessmentTypes.UpdatingParadigmBrand;
            IAppDataAccess openDataAccess;
            if (loadAssessmentBrand)
            {
                openDataAccess =
                    this.m_dctDataAccess.All[lom.TouchQuote.AssessmentBrandID];
            }
            else
            {
                openDataAccess = this.m_dctDataAccess.All[lom.BrandID];
            }
            // The brand configuration file is loaded before conversion so that the convertor sees
            // that brand's settings.
            openDataAccess.LoadBrandConfigurationFile();
            

            ConvertLIMToWGParams parameters =
                new ConvertLIMToWGParams();
            parameters.LoadAssessmentConfiguration =
                LoadAssessmentConfiguration;
            parameters.DataAccess = openDataAccess;
            parameters.ScreensRequired = this.bScreensRequired;
            // A copied line gets new IDs and the copy context, so it does not share identity with
            // the line it came from.
            if (newLineFromCopy)
            {
                parameters.Context = WindowGroupContexts.Copy;
            }
            else
            {
                parameters.Context = WindowGroupContexts.Default;
            }
            parameters.ParentConfiguratorType = this.ParentConfiguratorType;
            parameters.UpdateTheWorld = updateTheWorld;
            parameters.ResetIDs = newLineFromCopy;

            return this.GetConvertor().ConvertLIMToWG(lom, parameters);
        }

        ///<summary>
        ///Return the new blank window group.
        ///</summary>
        /// <param name="shellLIM"></param>
        /// <returns></returns>
        public AWindowGroup GetNewWindowGroup(clsLineItemMaster shellLIM)
        {
            // The final true is passed through to the convertor unchanged. The new group is built
            // with the current data access, not a per-brand one.
            return WeltaRia.BusinessLogic.Convertor.GetNewWindowGroup(shellLIM, this.oDA, this.bScreensRequired, this.ParentConfiguratorType, true);
        }

        #endregion Private Methods: Data Conversion

        #endregion
    }
}
