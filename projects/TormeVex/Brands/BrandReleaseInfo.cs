using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;

namespace TormeVex.Brands
{
    /// <summary>
    /// Collection of BrandReleaseInfos
    /// </summary>
    public class BrandReleaseInfoList : System.Collections.Generic.List<BrandReleaseInfo>
    {
        /// <summary>
        /// Populates the BrandReleaseInfoList
        /// </summary>
        /// <param name="Brands">List of Brands that includes Connection Info</param>
        /// <param name="PKVersion">New PKVersion number of the new Release</param>
        public void Populate(BrandList Brands, int PKVersion, HotFixDatabases lHFDatabases)
        {
            // The list is rebuilt from scratch. Each new item queries its release info, but the
            // static cache means each CP connection string is queried only once.
            this.Clear();

            //Create BrandReleaseInfo objects
            foreach (Brand oBrand in Brands)
            {
                // The constructor runs Set, which may open a database connection the first time
                // each CP connection string is seen.
                BrandReleaseInfo bri = new BrandReleaseInfo(oBrand, PKVersion, lHFDatabases);
                this.Add(bri);
            }
        }

        /// <summary>
        /// Default Constructor
        /// </summary>
        public BrandReleaseInfoList() { }

        /// <summary>
        /// Gets a BrandReleaseInfo from this list for a particular Brand
        /// </summary>
        /// <param name="oBrand">The TormeVex.Brands.Brand object to return a BrandReleaseInfo for</param>
        /// <returns>BrandReleaseInfo for a Brand. NULL if the Brand was not in the list.</returns>
        public BrandReleaseInfo this[Brand oBrand]
        {
            get
            {
                // This forwards to the BrandID indexer, so a null oBrand throws and a brand that
                // is not in the list gives null.
                return this[oBrand.BrandID];
            }
        }

        /// <summary>
        /// Gets a BrandReleaseInfo from this list for a particular BrandID
        /// </summary>
        /// <param name="BrandID"></param>
        /// <returns></returns>
        public BrandReleaseInfo this[int BrandID]
        {
            get
            {
                // This is a linear scan, and the first item with a matching BrandID is returned.
                foreach (BrandReleaseInfo b in this)
                {
                    if (b.BrandID == BrandID)
                    {
                        return b;
                    }
                }

                return null;
            }
        }

        /// <summary>
        /// Resets the IncludedInRelease property to False
        /// </summary>
        public void ResetIncludedInRelease()
        {
            foreach (BrandReleaseInfo bri in this)
            {
                bri.IncludedInRelease = false;
            }
        }

        /// <summary>
        /// Displays the list of all BrandReleaseInfos
        /// </summary>
        public void Display()
        {
            foreach (BrandReleaseInfo bri in this)
            {
                bri.Display();
            }
        }
    }

    /// <summary>
    /// A BrandReleaseInfo is a single structure which is used to hold all required 
    /// information for a brand for CPGenericUtility release operations.
    /// </summary>
    public class BrandReleaseInfo
    {
        /// <summary>
        /// Enumeration of release types that will be found in the PKReleaseInfoTable
        /// </summary>
        private enum ReleaseType
        {
            /// <summary>
            /// Release
            /// </summary>
            Release, //0
            /// <summary>
            /// Full Release
            /// </summary>
            FullRelease,
            /// <summary>
            /// Incremental Release
            /// </summary>
            IncrementalRelease,
            /// <summary>
            /// Normal Releases of All Types
            /// </summary>
            NormalRelease,
            /// <summary>
            /// Hot Fix Releases of All Types
            /// </summary>
            HotFixRelease,
            /// <summary>
            /// Normal Full Releases
            /// </summary>
            NormalFullRelease,
            /// <summary>
            /// Normal Incremental Releases
            /// </summary>
            NormalIncrementalRelease,
            /// <summary>
            /// Hot Fix Full Releases
            /// </summary>
            HotFixFullRelease,
            /// <summary>
            /// Hot Fix Incremental Releases
            /// </summary>
            HotFixIncrementalRelease,
            /// <summary>
            /// Server Releases
            /// </summary>
            ServerRelease,
            /// <summary>
            /// Full General Releases
            /// </summary>
            FullGeneralRelease
        }

        //Class members
        private int m_iBrandID;
        private string m_sBrandBackendName;
        private string m_sSourceDBName;
        private string m_sSourceDBConn;
        private string m_sVersionDBName;
        private string m_sVersionDBConn;
        private string m_sHFDBName;
        private string m_sHFDBConn;
        private string m_sLastHFDBName;
        private string m_sLastHFDBConn;
        private int m_iLastRelease;
        private int m_iLastFullRelease;
        private int m_iLastIncRelease;
        private int m_iLastNormalRelease;
        private int m_iLastHFRelease;
        private int m_iLastNormalFullRelease;
        private int m_iLastNormalIncRelease;
        private int m_iLastHFFullRelease;
        private int m_iLastHFIncRelease;
        private int m_iLastServerRelease;
        private bool m_bIncludedInRelease;

        /// <summary>
        /// BrandID for the Release Info object
        /// </summary>
        public int BrandID
        {
            get { return this.m_iBrandID; }
            set { this.m_iBrandID = value; }
        }

        /// <summary>
        /// Brand's Backend Name
        /// </summary>
        public string BrandBackendName
        {
            get { return m_sBrandBackendName; }
            set { m_sBrandBackendName = value; }
        }

        /// <summary>
        /// Name of the Brand Source Database
        /// </summary>
        public string SourceDBName
        {
            get { return this.m_sSourceDBName; }
            set { this.m_sSourceDBName = value; }
        }

        /// <summary>
        /// Connection String for the Brand Source Database
        /// </summary>
        public string SourceDBConnectionString
        {
            get { return this.m_sSourceDBConn; }
            set { this.m_sSourceDBConn = value; }
        }

        /// <summary>
        /// Brand Versions Database Name
        /// </summary>
        public string VersionDBName
        {
            get { return this.m_sVersionDBName; }
            set { this.m_sVersionDBName = value; }
        }

        /// <summary>
        /// Connection string for the Version Database
        /// </summary>
        public string VersionDBConnectionString
        {
            get { return this.m_sVersionDBConn; }
            set { this.m_sVersionDBConn = value; }
        }

        /// <summary>
        /// Name of the Hot Fix Database
        /// </summary>
        public string HotFixDBName
        {
            get { return this.m_sHFDBName; }
            set { this.m_sHFDBName = value; }
        }

        /// <summary>
        /// Connection String for the HotFix Database
        /// </summary>
        public string HotFixDBConnectionString
        {
            get { return this.m_sHFDBConn; }
            set { this.m_sHFDBConn = value; }
        }

        /// <summary>
        /// Gets or Sets the last Hot Fix database name used on a release.
        /// If the last used Hot Fix database is not the current Hot Fix Database
        /// then we have to ask the user if they want to perform an incremental release
        /// either from the last release or from that Hot Fix Database.
        /// </summary>
        public string LastHotFixDBName
        {
            get { return this.m_sLastHFDBName; }
            set { this.m_sLastHFDBName = value; }
        }

        /// <summary>
        /// Connection string for the last hot fix database used.
        /// </summary>
        public string LastHotFixDBConnectionString
        {
            get { return this.m_sLastHFDBConn; }
            set { this.m_sLastHFDBConn = value; }
        }

        /// <summary>
        /// Last release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastRelease
        {
            get { return this.m_iLastRelease; }
            set { this.m_iLastRelease = value; }
        }
        /// <summary>
        /// Last Full Release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastFullRelease
        {
            get { return this.m_iLastFullRelease; }
            set { this.m_iLastFullRelease = value; }
        }

        /// <summary>
        /// Last Incremental Release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastIncrementalRelease
        {
            get { return this.m_iLastIncRelease; }
            set { this.m_iLastIncRelease = value; }
        }

        /// <summary>
        /// Last Normal Release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastNormalRelease
        {
            get { return this.m_iLastNormalRelease;  }
            set { this.m_iLastNormalRelease = value; }
        }

        /// <summary>
        /// Last Hotfix release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastHotFixRelease
        {
            get { return this.m_iLastHFRelease; }
            set { this.m_iLastHFRelease = value; }
        }

        /// <summary>
        /// Last Normal Full Release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastNormalFullRelease
        {
            get { return this.m_iLastNormalFullRelease; }
            set { this.m_iLastNormalFullRelease = value; }
        }

        /// <summary>
        /// Last Normal Incremental Release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastNormalIncrementalRelease
        {
            get { return this.m_iLastNormalIncRelease; }
            set { this.m_iLastNormalIncRelease = value; }
        }

        /// <summary>
        /// Last HotFix Full Release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastHotFixFullRelease
        {
            get { return this.m_iLastHFFullRelease; }
            set { this.m_iLastHFFullRelease = value; }
        }

        /// <summary>
        /// Last HotFix Incremental Release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastHotFixIncrementalRelease
        {
            get { return this.m_iLastHFIncRelease; }
            set { this.m_iLastHFIncRelease = value; }
        }

        /// <summary>
        /// Last Server Release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastServerRelease
        {
            get { return this.m_iLastServerRelease; }
            set { this.m_iLastServerRelease = value; }
        }

        /// <summary>
        /// Last Full General Release for a Brand from the PKReleaseInfo table
        /// </summary>
        public int LastFullGeneralRelease
        {
            get; private set;
        }

        /// <summary>
        /// Whether the brand is included in this release or not.
        /// </summary>
        public bool IncludedInRelease
        {
            get { return m_bIncludedInRelease; }
            set { m_bIncludedInRelease = value; }
        }

        /// <summary>
        /// Default Constructor
        /// </summary>
        public BrandReleaseInfo()
        {
            SetDefaults();
        }

        /// <summary>
        /// Constructor with Brand data loaded
        /// </summary>
        /// <param name="oBrand"></param>
        public BrandReleaseInfo(Brand oBrand, int PKVersion, HotFixDatabases lHFDatabases)
        {
            this.SetDefaults();
            this.Set(oBrand, PKVersion, lHFDatabases);
        }

        /// <summary>
        /// Sets the BrandReleaseInfo values from a Brand
        /// </summary>
        /// <param name="oBrand"></param>
        public void Set(Brand oBrand, int PKVersion, HotFixDatabases lHFDatabases)
        {
            //BrandID
            this.m_iBrandID = oBrand.BrandID;

            //Brand Backend Name
            this.m_sBrandBackendName = oBrand.BackendName;

            //Source Connection String
            this.m_sSourceDBConn = oBrand.SqlConnectionString;

            //Source Database Name
            this.m_sSourceDBName = oBrand.DatabaseName;

            //Make Version Database Connection string from source database
            this.m_sVersionDBName = this.m_sSourceDBName + PKVersion.ToString();
            // The version database name is the source name with the version number appended. For
            // example, "BrandDb" with PKVersion 26 gives "BrandDb26". It is then combined with the
            // source connection to form the version connection.
            this.m_sVersionDBConn = BrandsHelper.GetSqlConnectionFromParadigmConnection(this.m_sSourceDBConn, this.m_sVersionDBName);

            //Calculate current hotfix database name
            this.m_sHFDBName = BrandsHelper.GetHotFixBrandDatabaseName(oBrand, PKVersion);

            //Make Hotfix database connection string from source database
            this.m_sHFDBConn = BrandsHelper.GetSqlConnectionFromParadigmConnection(this.m_sSourceDBConn, this.m_sHFDBName);

            //Get the last Hot Fix database name from the CP Database HotFixDatabases Table
            HotFixDatabase hf = lHFDatabases.GetByBrandID(this.m_iBrandID);
            // With no HotFixDatabases row for this brand, the last hot fix name and connection
            // keep their empty defaults.
            if (hf != null)
            {
                this.m_sLastHFDBName = hf.DatabaseName;
                this.m_sLastHFDBConn = BrandsHelper.GetSqlConnectionFromParadigmConnection(this.m_sSourceDBConn, this.m_sLastHFDBName);
            }

            //Get the release info from the Version Database
            this.SetLastReleaseInfo(oBrand.BraberenConnectionString);
        }

        /// <summary>
        /// Displays this object in a popup window for debugging
        /// </summary>
        public void Display()
        {
            StringBuilder sbBuffer = new StringBuilder();

            // This is for debugging only. All values, including connection strings, are shown in
            // one modal MessageBox.
            sbBuffer.AppendLine(CommonLibraryResources.Strings.BrandID + this.BrandID.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.BrandBackendName + this.BrandBackendName);
            sbBuffer.AppendLine(CommonLibraryResources.Strings.SourceDBName + this.SourceDBName);
            sbBuffer.AppendLine(CommonLibraryResources.Strings.SourceDBConn + this.SourceDBConnectionString);
            sbBuffer.AppendLine(CommonLibraryResources.Strings.VersionDBName + this.VersionDBName);
            sbBuffer.AppendLine(CommonLibraryResources.Strings.VersionDBConn + this.VersionDBConnectionString);
            sbBuffer.AppendLine(CommonLibraryResources.Strings.HotFixDBName + this.HotFixDBName);
            sbBuffer.AppendLine(CommonLibraryResources.Strings.HotFixDBConn + this.HotFixDBConnectionString);
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastHotFixDBName + this.m_sLastHFDBName);
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastHotFixDBConn + this.m_sLastHFDBConn);
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastRelease + this.m_iLastRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastFullRelease + this.m_iLastFullRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastIncRelease  + this.m_iLastIncRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastNormalRelase  + this.m_iLastNormalRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastHotFixRelease  + this.m_iLastHFRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastNormalFullRelease + this.m_iLastNormalFullRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastNormalIncRelease + this.m_iLastNormalIncRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastHotFixFullRelease + this.m_iLastHFFullRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastHotFixIncRelease + this.m_iLastHFIncRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastServerRelease + this.m_iLastServerRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.IncludedInRelease + this.m_bIncludedInRelease.ToString());
            sbBuffer.AppendLine(CommonLibraryResources.Strings.LastFullGeneralRelease + this.LastFullGeneralRelease.ToString());
    

            MessageBox.Show(sbBuffer.ToString());
        }

        /// <summary>
        /// Sets all the values to default values
        /// </summary>
        private void SetDefaults()
        {
            //Set Defaults
            this.m_iBrandID = 0;
            // Zero means no release of that type was found for the brand. GetBrandsRelease also
            // returns 0 in that case.
            this.m_iLastFullRelease = 0;
            this.m_iLastHFFullRelease = 0;
            this.m_iLastHFIncRelease = 0;
            this.m_iLastHFRelease = 0;
            this.m_iLastIncRelease = 0;
            this.m_iLastNormalFullRelease = 0;
            this.m_iLastNormalIncRelease = 0;
            this.m_iLastNormalRelease = 0;
            this.m_iLastServerRelease = 0;
            this.m_iLastRelease = 0;
            this.m_sBrandBackendName = string.Empty;
            this.m_sVersionDBConn = string.Empty;
            this.m_sVersionDBName = string.Empty;
            this.m_sHFDBConn = string.Empty;
            this.m_sHFDBName = string.Empty;
            this.m_sSourceDBConn = string.Empty;
            this.m_sSourceDBName = string.Empty;
            this.m_sLastHFDBConn = string.Empty;
            this.m_sLastHFDBName = string.Empty;
            this.m_bIncludedInRelease = false;
            this.LastFullGeneralRelease = 0;
        }

        /// <summary>
        /// Holds cached release information based on the version database queried.
        /// </summary>
        static Dictionary<string, DataSet> m_dsCachedReleaseInfo = new Dictionary<string, DataSet>();

        /// <summary>
        /// Pulls Release Info from the CP Database Versions/BrandVersions tables
        /// </summary>
        /// <param name="CPConnectionString"></param>
        public static void GetReleaseInfo(string CPConnectionString)
        {
            //Check to see if the data set has been cached or not
            if (!m_dsCachedReleaseInfo.ContainsKey(CPConnectionString))
            {
                // The DataSet is cached before any query runs. If connecting or a Fill fails, the
                // cached entry is removed, so a later call for the same connection string queries
                // again.
                DataSet ds = new DataSet();
                // The cache is a static dictionary keyed by the exact connection string text, so
                // two strings that differ only in spelling are cached separately.
                m_dsCachedReleaseInfo.Add(CPConnectionString, ds);

                //Connection to version database
                SqlConnection oConn = null;

                StringBuilder sSqlStr = new StringBuilder();
                //The base query for all types of queries
                sSqlStr.AppendLine("SELECT MAX(V.PKVersion), BV.BrandID");
                sSqlStr.AppendLine("FROM Versions V");
                sSqlStr.AppendLine("LEFT JOIN BrandVersions BV");
                sSqlStr.AppendLine("ON V.PKVersion = BV.PKVersion");
                // This condition is part of the ON clause. It limits which BrandVersions rows
                // join, rather than filtering out versions.
                sSqlStr.Append("AND (BV.PKVersion IS NULL OR BV.PKVersion = BV.BrandPKVersion)");

                string sQuery = sSqlStr.ToString();

                try
                {
                    using (oConn = new SqlConnection(CPConnectionString))
                    {
                        oConn.Open();

                        SqlCommand sqlComm;
                        SqlDataAdapter adapter = new SqlDataAdapter();

                        //Last released version
                        try
                        {
                            // Each Fill creates a table named after a ReleaseType member.
                            // GetBrandsRelease finds the table by that same name, so renaming a
                            // member changes the lookup.
                            sqlComm = new SqlCommand(sQuery + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            // Filling stops at the first failing query, and any tables after it in
                            // this order are not created.
                            adapter.Fill(ds, ReleaseType.Release.ToString());

                            //Set the query to limit the data returned to only Full Releases
                            StringBuilder sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            // A NULL IncrementalPKType counts as a full release here and in every
                            // other full-release filter below.
                            sbQueryPart.Append("AND (V.IncrementalPKType = " + (int)PKIncrementalType.Full + " OR V.IncrementalPKType IS NULL)");

                            //Last released full version
                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.FullRelease.ToString());

                            //Set the query to limit the data returned to only Incremental Releases
                            sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            sbQueryPart.Append("AND V.IncrementalPKType = " + (int)PKIncrementalType.Incremental);

                            //Last released incremental version
                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.IncrementalRelease.ToString());

                            //Last released normal release (both full and incremental)
                            sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            // A NULL PKReleaseType counts as a normal release. Hot fix queries
                            // match only the explicit HotFix value.
                            sbQueryPart.Append("AND (V.PKReleaseType = " + (int)PKReleaseType.Normal + " OR V.PKReleaseType IS NULL)");

                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.NormalRelease.ToString());

                            //Last released hot fix release (both full and incremental)
                            sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            sbQueryPart.Append("AND V.PKReleaseType = " + (int)PKReleaseType.HotFix);

                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.HotFixRelease.ToString());

                            //Last released normal full release
                            sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            sbQueryPart.AppendLine("AND (V.PKReleaseType = " + (int)PKReleaseType.Normal + " OR V.PKReleaseType IS NULL)");
                            sbQueryPart.Append("AND (V.IncrementalPKType = " + (int)PKIncrementalType.Full + " OR V.IncrementalPKType IS NULL)");

                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.NormalFullRelease.ToString());

                            //Last released normal incremental release
                            sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            sbQueryPart.AppendLine("AND (V.PKReleaseType = " + (int)PKReleaseType.Normal + " OR V.PKReleaseType IS NULL)");
                            sbQueryPart.Append("AND V.IncrementalPKType = " + (int)PKIncrementalType.Incremental);

                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.NormalIncrementalRelease.ToString());

                            //Last released hot fix full release
                            sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            sbQueryPart.AppendLine("AND V.PKReleaseType = " + (int)PKReleaseType.HotFix);
                            sbQueryPart.Append("AND (V.IncrementalPKType = " + (int)PKIncrementalType.Full + " OR V.IncrementalPKType IS NULL)");


                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.HotFixFullRelease.ToString());

                            //Last released hot fix incremental release
                            sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            sbQueryPart.AppendLine("AND V.PKReleaseType = " + (int)PKReleaseType.HotFix);
                            sbQueryPart.Append("AND V.IncrementalPKType = " + (int)PKIncrementalType.Incremental);

                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.HotFixIncrementalRelease.ToString());

                            //Last server releases
                            sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            // The server filter matches only PKType Server, so a NULL PKType is
                            // never counted here.
                            sbQueryPart.Append("AND V.PKType = " + (int)PKType.Server);

                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.ServerRelease.ToString());

                            //Full General Releases
                            sbQueryPart = new StringBuilder();
                            sbQueryPart.AppendLine(sQuery);
                            // A general release is a PKType of Normal or NULL combined with a full
                            // or NULL incremental type.
                            sbQueryPart.AppendLine("AND (V.PKType = " + (int)PKType.Normal + " OR V.PKType IS NULL)");
                            sbQueryPart.AppendLine("AND (V.IncrementalPKType = " + (int)PKIncrementalType.Full + " OR V.IncrementalPKType IS NULL)");

                            sqlComm = new SqlCommand(sbQueryPart.ToString() + " Group By BrandID", oConn);
                            sqlComm.CommandType = CommandType.Text;
                            adapter.SelectCommand = sqlComm;
                            adapter.Fill(ds, ReleaseType.FullGeneralRelease.ToString());

                        }
                        catch (Exception) { m_dsCachedReleaseInfo.Remove(CPConnectionString); }
                    }
                }
                catch { m_dsCachedReleaseInfo.Remove(CPConnectionString); }
                finally
                {
                    if (oConn != null)
                    {
                        oConn.Close();
                    }
                }
            }
        }

        /// <summary>
        /// Runs a query for version releases from a connection string.
        /// </summary>
        /// <param name="BrandID">Specific brand, otherwise 0 for any Brand</param>
        /// <param name="rType">The type of release to query for</param>
        /// <param name="CPConnectionString">Central Panel Connection String</param>
        /// <returns>The last release type from a CP</returns>
        private int GetBrandsRelease(int BrandID, ReleaseType rType, string CPConnectionString)
        {
            //The PKVersion to return
            int iPKVersion = 0;

            //Get the specific data row for the brand and get it's value for the given release type query
            DataSet dsCached;
            if (!m_dsCachedReleaseInfo.TryGetValue(CPConnectionString, out dsCached) || dsCached.Tables[rType.ToString()] == null)
            {
                return iPKVersion;
            }
            DataRow[] dr = dsCached.Tables[rType.ToString()].Select("BrandID = " + this.BrandID);
            // At most one row is read, because the loop returns on its first pass. A NULL MAX
            // value becomes "", which parses to 0.
            for (int x = 0; x < dr.Length; x++)
            {
                int.TryParse(dr[x][0].ToString(), out iPKVersion);
                return iPKVersion;
            }

            //Return nothing if no results exist for the brand.
            return iPKVersion;
        }

        /// <summary>
        /// Sets the last release info from a given Brand's CP Database
        /// </summary>
        /// <param name="CPConnectionString"></param>
        private void SetLastReleaseInfo(string CPConnectionString)
        {
            //If the results have not been cached, then cache for this client
            if (!m_dsCachedReleaseInfo.ContainsKey(CPConnectionString))
            {
                // GetReleaseInfo fills the shared cache, so later brands on the same CP connection
                // string reuse it without querying.
                GetReleaseInfo(CPConnectionString);
            }

            //We have the results cached, but the BrandReleaseInfos don't have access to the results
            //So set them now from the cached dataset.
            m_iLastRelease = GetBrandsRelease(this.BrandID, ReleaseType.Release, CPConnectionString);
            m_iLastFullRelease = GetBrandsRelease(this.BrandID, ReleaseType.FullRelease, CPConnectionString);
            m_iLastIncRelease = GetBrandsRelease(this.BrandID, ReleaseType.IncrementalRelease, CPConnectionString);
            m_iLastNormalRelease = GetBrandsRelease(this.BrandID, ReleaseType.NormalRelease, CPConnectionString);
            m_iLastHFRelease = GetBrandsRelease(this.BrandID, ReleaseType.HotFixRelease, CPConnectionString);
            m_iLastNormalFullRelease = GetBrandsRelease(this.BrandID, ReleaseType.NormalFullRelease, CPConnectionString);
            m_iLastNormalIncRelease = GetBrandsRelease(this.BrandID, ReleaseType.NormalIncrementalRelease, CPConnectionString);
            m_iLastHFFullRelease = GetBrandsRelease(this.BrandID, ReleaseType.HotFixFullRelease, CPConnectionString);
            m_iLastHFIncRelease = GetBrandsRelease(this.BrandID, ReleaseType.HotFixIncrementalRelease, CPConnectionString);
            m_iLastServerRelease = GetBrandsRelease(this.BrandID, ReleaseType.ServerRelease, CPConnectionString);
            this.LastFullGeneralRelease = GetBrandsRelease(this.BrandID, ReleaseType.FullGeneralRelease, CPConnectionString);
        }

        /// <summary>
        /// This builds the same base query text as GetReleaseInfo. The two must stay identical if
        /// either is changed.
        /// </summary>
        private string GetBaseQuery()
        {
            StringBuilder sbQuery = new StringBuilder();
            //The base query for all types of queries
            sbQuery.AppendLine("SELECT MAX(V.PKVersion), BV.BrandID");
            sbQuery.AppendLine("FROM Versions V");
            sbQuery.AppendLine("LEFT JOIN BrandVersions BV");
            sbQuery.AppendLine("ON V.PKVersion = BV.PKVersion");
            sbQuery.Append("AND (BV.PKVersion IS NULL OR BV.PKVersion = BV.BrandPKVersion)");

            return sbQuery.ToString();
        }

        /// <summary>
        /// Performs the query and gets the value
        /// </summary>
        /// <param name="oConn"></param>
        /// <param name="sQuery"></param>
        /// <returns></returns>
        private int GetPKVersion(SqlConnection oConn, string sQuery)
        {
            SqlDataReader odr = null;
            int iPKVersion = 0;
            try
            {
                SqlCommand cmd = new SqlCommand(sQuery, oConn);
                cmd.CommandType = CommandType.Text;
                odr = cmd.ExecuteReader();
                // Only the first row's first column is read. No row, NULL or an error all give 0.
                if (odr.Read() && !odr.IsDBNull(0))
                {
                    iPKVersion = odr.GetInt32(0);
                }
            }
            catch { }
            finally
            {
                // Only the reader is closed here. The connection belongs to the caller and stays
                // open.
                if (odr != null && !odr.IsClosed )
                {
                    odr.Close();
                }
            }

            return iPKVersion;
        }
    }
}
