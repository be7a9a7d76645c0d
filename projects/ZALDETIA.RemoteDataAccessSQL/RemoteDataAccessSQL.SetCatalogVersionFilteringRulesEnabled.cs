/*
 * Stores one global setting and answers version and dependency queries against SQL Server tables:
 * GlobalSettings, BrandVersions, Versions, Configurators, CentralizedProductFilterRuleVersions and
 * TranslatedPrefsAndGCs. SetCatalogVersionFilteringRulesEnabled writes the setting and mirrors it
 * into the in-memory GlobalSettings dictionary, so later reads see the new value.
 * GetUsedPKVersions builds a dependency list for a set of PK versions. It calls the private
 * GetPKDependencies on one connection, falls back to the version XML when that call returns
 * nothing, and recurses on the versions it finds. A shared AlreadyChecked list stops repeat
 * expansion. The public GetPKDependencies and GetConfiguratorType both lock m_oLockObject, so
 * calls to them are serialized.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Data;
using System.Data.SqlClient;

using WeltaRia.WebCommon;
using TormeVex;
using TormeVex.Brands;

namespace ZALDETIA.RemoteDataAccessSQL
{
	// This is a Partial Class/Class Extender for use in pairing with a main DLL project
	public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
	{
        #region IObjectDataAccess Members

        /// <summary>
        /// This function allows the caller to set the CatalogVersionFilteringRulesEnabled
        /// property for the RDA.
        /// </summary>
        /// <param name="Enabled">A flag indicating if the CatalogVersionFilteringRulesEnabled
        /// property should be set to enabled or disabled.</param>
        /// <returns>A flag indicating if the operation completed successfully.</returns>
        public override bool SetCatalogVersionFilteringRulesEnabled(bool Enabled)
        {
            // Stays false unless every step below finishes, because the bare catch turns any
            // exception, including a database error, into a false result.
            bool bResult = false;

            // Only the first returned row is read, so any duplicate rows for this setting name are
            // ignored.
            string sQuery = "SELECT SettingValue FROM GlobalSettings WHERE SettingName = 'EnableCatalogVersionFilteringRules'";

            try
            {
                using (SqlConnection oSqlConn = this.GetSqlConnection())
                {
                    // Records whether the setting row exists, which later chooses between UPDATE
                    // and INSERT.
                    bool bSettingExists = false;

                    using (SqlCommand oSqlComm = new SqlCommand(sQuery, oSqlConn))
                    {
                        //Reinitialize the Query for Dataset retrieval
                        SqlDataReader oReader = oSqlComm.ExecuteReader();

                        // When no row exists, bSettingExists stays false and execution falls
                        // through to the INSERT branch.
                        if (oReader.Read())
                        {
                            bSettingExists = true;

                            // The stored text is parsed with Convert.ToBoolean, which accepts the
                            // "True"/"False" text that Enabled.ToString() writes. If the stored
                            // value already equals the request, nothing is written. Only the cache
                            // is synced before the early return, which also skips
                            // UpdateUserLastUpdatedForAllClient and MarkPKBrandVersionsForPurging.
                            // For example, stored "True" with Enabled true returns true at once. A
                            // stored value that is not boolean text throws, and the catch returns
                            // false.
                            if (Convert.ToBoolean(oReader["SettingValue"]) == Enabled)
                            {
                                // The cache entry is created when absent or overwritten when
                                // present, so its Value always ends up as Enabled.ToString().
                                if (!GlobalSettings.ContainsKey("EnableCatalogVersionFilteringRules"))
                                {
                                    TormeVex.GlobalSetting oGlobalSetting = new TormeVex.GlobalSetting("EnableCatalogVersionFilteringRules", Enabled.ToString());
                                    GlobalSettings.Add("EnableCatalogVersionFilteringRules", oGlobalSetting);
                                }
                                else
                                {
                                    GlobalSettings["EnableCatalogVersionFilteringRules"].Value = Enabled.ToString();
                                }

                                // Returning from inside the using blocks still disposes the
                                // command and the connection.
                                return true;
                            }
                        }

                        // The reader is closed before new commands run on the same connection,
                        // since a SqlConnection without multiple active result sets allows only
                        // one open reader at a time.
                        oReader.Close();
                    }

                    // Reached only when the row is missing or its stored value differs from
                    // Enabled.
                    if (bSettingExists)
                    {
                        sQuery = "UPDATE GlobalSettings SET SettingValue = @SettingValue WHERE SettingName = 'EnableCatalogVersionFilteringRules'";
                        using (SqlCommand oSqlComm = new SqlCommand(sQuery, oSqlConn))
                        {
                            oSqlComm.Parameters.AddWithValue("@SettingValue", Enabled.ToString());
                            oSqlComm.ExecuteNonQuery();
                        }
                    }
                    else
                    {
                        // The INSERT gives no column list, so it relies on GlobalSettings having
                        // exactly two columns in the order name, then value.
                        sQuery = "INSERT INTO GlobalSettings VALUES ('EnableCatalogVersionFilteringRules', @SettingValue)";
                        using (SqlCommand oSqlComm = new SqlCommand(sQuery, oSqlConn))
                        {
                            oSqlComm.Parameters.AddWithValue("@SettingValue", Enabled.ToString());
                            oSqlComm.ExecuteNonQuery();
                        }
                    }

                    // Runs only after a real write. If it throws, the row has already been
                    // written, but the cache update and purge below are skipped and false is
                    // returned.
                    UpdateUserLastUpdatedForAllClient(oSqlConn);

                    if (!GlobalSettings.ContainsKey("EnableCatalogVersionFilteringRules"))
                    {
                        TormeVex.GlobalSetting oGlobalSetting = new TormeVex.GlobalSetting("EnableCatalogVersionFilteringRules", Enabled.ToString());
                        GlobalSettings.Add("EnableCatalogVersionFilteringRules", oGlobalSetting);
                    }
                    else
                    {
                        GlobalSettings["EnableCatalogVersionFilteringRules"].Value = Enabled.ToString();
                    }
                    
                    // Reached only when the stored value actually changed, so unchanged requests
                    // never trigger purging.
                    MarkPKBrandVersionsForPurging();

                    // Set only after the write, the client update, the cache sync and the purge
                    // have all completed without an exception.
                    bResult = true;
                }
            }
            catch
            {
                bResult = false;
            }

            return bResult;
        }

        /// <summary>
        /// Returns version numbers for one brand, newest first. For VersionType.PK it reads
        /// BrandVersions rows that are the brand's own version (PKVersion equals BrandPKVersion),
        /// have a DLL list file and belong to a PK-type configurator. For other rule types it reads
        /// CentralizedProductFilterRuleVersions. An empty list means no matching rows.
        /// </summary>
        public override List<int> GetVersionsByBrand(int BrandID, VersionType RuleType, bool IncludeArchivedAndPurged)
        {
            List<int> oVersions = new List<int>();
            string sQuery = string.Empty;

            // Only VersionType.PK takes the join query; every other VersionType value uses the
            // filter-rule table.
            if (RuleType == VersionType.PK)
            {
                // Get the PK PKVersion for a specific Brand
                sQuery = "SELECT DISTINCT BV.PKVersion AS [Version] FROM BrandVersions BV WITH (NOLOCK)";
                sQuery += Environment.NewLine + "INNER JOIN Versions V WITH (NOLOCK) ON BV.BrandPKVersion = V.PKVersion";
                sQuery += Environment.NewLine + "INNER JOIN Configurators C WITH (NOLOCK) ON V.ConfiguratorID = C.ConfiguratorID";
                sQuery += Environment.NewLine + "WHERE BV.PKVersion = BV.BrandPKVersion AND V.HasPKDLLListFile = 1 AND BrandID = @BrandID";
                // The configurator type is inlined as an integer literal taken from the enum, not
                // as a parameter.
                sQuery += Environment.NewLine + "AND C.ConfiguratorType = " + ((int)ConfiguratorTypes.PK).ToString();
                if (!IncludeArchivedAndPurged)
                {
                    // A NULL Archive counts as not archived, so those versions are kept when
                    // archived ones are excluded.
                    sQuery += Environment.NewLine + "AND (V.Archive = 0 OR V.Archive IS NULL)";
                }
                // DISTINCT plus this ordering gives each PK version once, highest first, for
                // example 42, 40, 37.
                sQuery += Environment.NewLine + "ORDER BY BV.PKVersion DESC";
            }
            else
            {
                // Get the Versions for a specific Brand
                sQuery = "SELECT CPFRV.VersionNumber AS [Version] FROM CentralizedProductFilterRuleVersions CPFRV WITH (NOLOCK) WHERE BrandID = @BrandID ORDER BY CPFRV.VersionNumber DESC";
            }
            using (SqlConnection oSqlConn = this.GetSqlConnection())
            {
                using (SqlCommand oSqlComm = new SqlCommand(sQuery, oSqlConn))
                {
                    // Both query texts reference only @BrandID, so this one parameter serves
                    // either branch.
                    oSqlComm.Parameters.AddWithValue("@BrandID", BrandID);

                    // Execute the Query
                    SqlDataReader oReader = oSqlComm.ExecuteReader();

                    while (oReader.Read())
                    {
                        // NULL version values are skipped. The cast to int requires the column to
                        // be a SQL int, and any other type throws.
                        if (!oReader.IsDBNull(0))
                        {
                            oVersions.Add((int)oReader["Version"]);
                        }
                    }
                    oReader.Close();
                }
            }

            return oVersions;
        }

        /// <summary>
        /// Convenience overload that always includes archived and purged versions.
        /// </summary>
        public override List<int> GetVersionsByBrand(int BrandID, VersionType RuleType)
        {
            return GetVersionsByBrand(BrandID, RuleType, true);
        }

        /// <summary>
        /// Determine if any brands have pkdll list.
        /// </summary>
        /// <returns></returns>
        public override List<int> GetBrandIDsHasPKDLLListFile()
        {
            // Collects distinct BrandIDs whose BrandVersions row sits at the highest pkversion in
            // the whole Versions table, across all configurators, and whose joined version has
            // HasPKDLLListFile = 1. The WHERE test on HasPKDLLListFile drops LEFT JOIN rows with
            // no matching version, so the join behaves like an inner join. An empty list means no
            // brand qualifies.
            List<int> brandIDs = new List<int>();

            using (SqlConnection conn = this.GetSqlConnection())
            {
                string q;
                q =
                @"SELECT DISTINCT BrandID FROM BrandVersions bv LEFT JOIN Versions v ON bv.BrandPKVersion = v.PKVersion
                                WHERE bv.pkversion = (SELECT MAX(pkversion) FROM Versions) AND HasPKDLLListFile = 1";


                using (SqlCommand comm = new SqlCommand(q, conn))
                {
                    // Execute the Query
                    SqlDataReader dataReader = comm.ExecuteReader();

                    while (dataReader.Read())
                    {
                        if (!dataReader.IsDBNull(0))
                        {
                            // The cast requires BrandID to be a SQL int; NULL rows were already
                            // skipped by the check above.
                            brandIDs.Add((int)dataReader["BrandID"]);
                        }
                    }
                    dataReader.Close();
                }
            }

            return brandIDs;

        }

        /// <summary>
        /// Determine if all brands have pkdll list or not, regardless of configurator type
        /// </summary>
        /// <returns></returns>
        public override bool AllBandsHasPKDLLListFile()
        {
            // Starts true, so if the query returns no rows the method reports true. For example, a
            // PK configurator with no BrandVersions rows at its latest version yields true.
            bool bResult = true;
            using (SqlConnection conn = this.GetSqlConnection())
            {
                string q;
                // The latest version is chosen per configurator: the subquery takes the highest
                // pkversion among Versions rows for the PK configurator ID only.
                q =
                @"SELECT v.HasPKDLLListFile FROM BrandVersions bv LEFT JOIN Versions v ON bv.BrandPKVersion = v.PKVersion
                                WHERE bv.pkversion = (SELECT MAX(pkversion) FROM Versions where Versions.ConfiguratorID = @ConfiguratorID) AND v.ConfiguratorID = @ConfiguratorID";
                using (SqlCommand comm = new SqlCommand(q, conn))
                {
                    // The same @ConfiguratorID value is used both in the subquery and in the outer
                    // filter on v.ConfiguratorID.
                    comm.Parameters.AddWithValue("@ConfiguratorID", GetConfiguratorID(ConfiguratorTypes.PK));
                    using (SqlDataReader dataReader = comm.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            // A NULL flag, whether from a missing Versions row through the LEFT
                            // JOIN or a NULL column, counts as having no list file. The first such
                            // row ends the loop with false.
                            if (dataReader["HasPKDLLListFile"] == DBNull.Value)
                            {
                                bResult = false;
                                break;
                            }
                            else if ((bool)dataReader["HasPKDLLListFile"] == false)
                            {
                                bResult = false;
                                break;
                            }
                        }
                    }
                }
            }
            return bResult;
        }


        public override bool PKBrandHasDLLListFile(Guid ConfiguratorID, int PKVersion, int BrandID)
        {
            // True only if at least one joined row for this brand and pkversion has a non-NULL
            // true HasPKDLLListFile. No rows, or only NULL or false flags, give false.
            bool bResult = false;
            using (SqlConnection conn = this.GetSqlConnection())
            {
                string q;
                q =
                    @"SELECT v.HasPKDLLListFile FROM BrandVersions bv JOIN Versions v ON bv.BrandPKVersion = v.PKVersion
                                WHERE bv.pkversion = @PKVersion And bv.BrandID = @BrandID";
                using (SqlCommand comm = new SqlCommand(q, conn))
                {
                    comm.Parameters.AddWithValue("@BrandID", BrandID);
                    comm.Parameters.AddWithValue("@PKVersion", PKVersion);
                    SqlDataReader dataReader = comm.ExecuteReader();
                    while (dataReader.Read())
                    {
                        // The DBNull check runs first, so the bool cast never sees a NULL value.
                        if (dataReader["HasPKDLLListFile"] != DBNull.Value && (bool)dataReader["HasPKDLLListFile"])
                        {
                            bResult = true;
                        }

                    }
                    dataReader.Close();

                }
            }
            return bResult;
        }


        /// <summary>
        /// Gets dependencies and hence used PKVersions.
        /// </summary>
        /// <param name="ConfiguratorID"></param>
        /// <param name="PKVersions"></param>
        /// <returns>PKBrandDependenciesList</returns>
        /// <remarks>Returned list should never contain the passed version(s)</remarks>
        public PKBrandDependenciesList GetUsedPKVersions(Guid ConfiguratorID, int[] PKVersions, List<int> AlreadyChecked, List<int> BrandsToCheck)
        {
            // Accumulates one entry per dependent PK version, each with the set of brands that use
            // it. For each requested version it uses stored-procedure dependencies when there are
            // any. Otherwise it reads the version XML and recurses into every version found there.
            // AlreadyChecked must be non-null on the XML path and is mutated for the caller. A
            // null BrandsToCheck means no brand filtering.
            PKBrandDependenciesList oUsedPKVersions = new PKBrandDependenciesList();

            using (SqlConnection oSqlConn = this.GetSqlConnection())
            {
                // The configurator type is resolved once and passed as an int to the stored
                // procedures for every requested version.
                int ConfiguratorType = Convert.ToInt32(GetConfiguratorType(ConfiguratorID));

                foreach (int PKVersion in PKVersions)
                {
                    // The private overload reuses this method's open connection and does not take
                    // m_oLockObject.
                    PKBrandDependenciesList oDependencies = GetPKDependencies(ConfiguratorType, PKVersion, BrandsToCheck, oSqlConn);

                    // If GetPKDependencies returns no results, the PKVersion is probably too 
                    // old to have a BrandVersionFilteringRule available for it.
                    // So check for a PKRule and get any PKVersions from that.
                    if (oDependencies.Count == 0)
                    {
                        // Used for dependency checking of the specified PK Version
                        PKDLLInfoByVersionList oInfoByVersionList = new PKDLLInfoByVersionList();

                        // The XML lists the DLL PK version and brand behind each entry of the
                        // requested version.
                        string sXML = GetPKVersionXML(ConfiguratorType, PKVersion);

                        // A null or empty XML adds no dependencies for this version.
                        if (sXML != null && sXML.Length > 0)
                        {
                            oInfoByVersionList.LoadSerialization(sXML);
                            foreach (PKDLLInfoByVersion oVersionInfo in oInfoByVersionList)
                            {
                                int RelevantPKVersion = oVersionInfo.DLLPKVersion;

                                // Check if the PKVersion is one of the ones we are checking the dependencies for...
                                bool bExcludePKVersion = false;
                                // Versions that are themselves in the requested set are skipped
                                // here and are also removed again at the end.
                                for (int i = 0; i < PKVersions.Length; i++)
                                {
                                    if (PKVersions[i] == RelevantPKVersion)
                                    {
                                        bExcludePKVersion = true;
                                        break;
                                    }
                                }
                                if (!bExcludePKVersion)
                                {
                                    int BrandIDToCheck = oVersionInfo.BrandID;
                                    if (BrandIDToCheck == 0 || BrandsToCheck == null || BrandsToCheck.Contains(BrandIDToCheck))
                                    {
                                        // If the GetPKDependencies() function didn't return any rules for this PKVersion,
                                        // Then at most, the PK Version can be used by the Brand that the XML was made from...
                                        PKBrandDependencies oCurrentDependency = oUsedPKVersions.GetPKBrandDependencies(RelevantPKVersion);

                                        // The entry for this version is created on first sight, so
                                        // each PK version appears only once in oUsedPKVersions.
                                        if (oCurrentDependency == null)
                                        {
                                            oCurrentDependency = new PKBrandDependencies(RelevantPKVersion);
                                            oUsedPKVersions.Add(oCurrentDependency);
                                        }

                                        // Get the Brands Used by this PKVersion
                                        if (!oCurrentDependency.Brands.Contains(oVersionInfo.BrandID))
                                        {
                                            oCurrentDependency.Brands.Add(BrandIDToCheck);
                                        }

                                        // This check is to prevent Infinite recursion
                                        if (!AlreadyChecked.Contains(RelevantPKVersion))
                                        {
                                            AlreadyChecked.Add(RelevantPKVersion);
                                            // The recursive call shares the same AlreadyChecked
                                            // list, so each version is expanded at most once across
                                            // all levels and a cycle is stopped.
                                            PKBrandDependenciesList oDependencyPKList = GetUsedPKVersions(ConfiguratorID, new int[] { RelevantPKVersion }, AlreadyChecked, BrandsToCheck);

                                            // Make sure that we properly combine the results into the PK Version collection
                                            // For repeated PKVersions perform a Brand Union...
                                            foreach (PKBrandDependencies ExistingResult in oDependencyPKList)
                                            {
                                                // Results from the recursion are merged by PK
                                                // version. New versions are appended, and existing
                                                // ones get a union of brands with no duplicates, for
                                                // example brands [3] plus [3, 5] become [3, 5].
                                                PKBrandDependencies PKBindingMatch = oUsedPKVersions.GetPKBrandDependencies(ExistingResult.PKVersion);
                                                if (PKBindingMatch == null)
                                                {
                                                    oUsedPKVersions.Add(ExistingResult);
                                                }
                                                else
                                                {
                                                    foreach (int Brand in ExistingResult.Brands)
                                                    {
                                                        if (!PKBindingMatch.Brands.Contains(Brand))
                                                        {
                                                            PKBindingMatch.Brands.Add(Brand);
                                                        }
                                                    }
                                                }
                                            } // foreach result in PK Version Dependency Graph
                                        } // checked for infinite recursion...
                                    } // if brand has authorization to be processed...
                                } // if Not a dependency of itself...
                            } // foreach XML file...
                        } // else Downlevel PK with no BrandVersion Filtering Rules available...
                    } // if no results from stored procedure...
                    else
                    {
                        // Stored-procedure results are merged with the same union-by-version rule
                        // as the recursive results. These versions are not expanded further by
                        // recursion.
                        foreach (PKBrandDependencies ExistingResult in oDependencies)
                        {
                            PKBrandDependencies PKBindingMatch = oUsedPKVersions.GetPKBrandDependencies(ExistingResult.PKVersion);
                            if (PKBindingMatch == null)
                            {
                                oUsedPKVersions.Add(ExistingResult);
                            }
                            else
                            {
                                foreach (int Brand in ExistingResult.Brands)
                                {
                                    if (!PKBindingMatch.Brands.Contains(Brand))
                                    {
                                        PKBindingMatch.Brands.Add(Brand);
                                    }
                                }
                            }
                        }

                        // Code inserted for Bug 102289
                        if (CatalogVersionFilteringRulesEnabled)
                        {
                            // Runs only when CatalogVersionFilteringRulesEnabled is true. It adds
                            // the versions that the brand version filtering rules require for this
                            // PKVersion, on the same connection, as a second pass after
                            // GetPKDependencies.
                            using (SqlCommand oSqlComm = new SqlCommand("dbo.GetNeededVersionsFromBrandVersionFilteringRules", oSqlConn))
                            {
                                //Reinitialize the Query for Dataset retrieval
                                oSqlComm.CommandType = System.Data.CommandType.StoredProcedure;
                                oSqlComm.Parameters.AddWithValue("@ConfiguratorType", ConfiguratorType);
                                oSqlComm.Parameters.AddWithValue("@PKVersion", PKVersion);

                                using (SqlDataReader oReader = oSqlComm.ExecuteReader())
                                {
                                    while (oReader.Read())
                                    {
                                        // Rows pass the same brand filter as the other paths. Each
                                        // BrandVersion value becomes, or extends, an entry with
                                        // this brand added once.
                                        int BrandIDToCheck = Convert.ToInt32(oReader["BrandID"]);
                                        if (BrandIDToCheck == 0 || BrandsToCheck == null || BrandsToCheck.Contains(BrandIDToCheck))
                                        {
                                            int Version = Convert.ToInt32(oReader["BrandVersion"]);
                                            PKBrandDependencies oCurrentDependency = oUsedPKVersions.GetPKBrandDependencies(Version);

                                            if (oCurrentDependency == null)
                                            {
                                                oCurrentDependency = new PKBrandDependencies(Version);
                                                oUsedPKVersions.Add(oCurrentDependency);
                                            }

                                            // Get the Brands Used by this PKVersion
                                            if (!oCurrentDependency.Brands.Contains(BrandIDToCheck))
                                            {
                                                oCurrentDependency.Brands.Add(BrandIDToCheck);
                                            }
                                        }
                                    } // while data exists...
                                }
                            } // Using Query...
                        } // if using brand version filtering rules...
                    }
                } // foreach PKVersion expected...
            }

            // Make sure we don't include the PK version that we requested as a dependency...
            for (int PKBindingCounter = oUsedPKVersions.Count - 1; PKBindingCounter >= 0; PKBindingCounter--)
            {
                int PKBindingVersion = oUsedPKVersions[PKBindingCounter].PKVersion;

                for (int i = 0; i < PKVersions.Length; i++)
                {
                    if (PKVersions[i] == PKBindingVersion)
                    {
                        oUsedPKVersions.RemoveAt(PKBindingCounter);
                        break;
                    }
                }
            }

            // The final list is ordered by PKVersion ascending, whatever order the paths added
            // entries in.
            oUsedPKVersions.Sort(delegate(PKBrandDependencies x, PKBrandDependencies y)
            {
                return x.PKVersion.CompareTo(y.PKVersion);
            });
            return oUsedPKVersions;
        }

        /// <summary>
        /// Fills a table named "BrandVersionData" with the brand's own PK versions (BrandPKVersion
        /// equals PKVersion) for the PK configurator, newest first. Each row carries the publish
        /// version, archive flag and release date.
        /// </summary>
        public override FastSerializableDataSet GetPKArchiveInfoForBrand(int BrandID)
        {
            Guid ConfiguratorID = GetConfiguratorID(TormeVex.ConfiguratorTypes.PK);

            FastSerializableDataSet oDset = new FastSerializableDataSet();

            // Connect to the Database
            using (SqlConnection oSqlConn = this.GetSqlConnection())
            {
                string sQuery = @"SELECT BV.BrandPKVersion, BV.PublishVersion, V.Archive, V.ReleaseDate FROM BrandVersions BV WITH (NOLOCK)" + Environment.NewLine +
                "INNER JOIN Versions V WITH (NOLOCK) ON BV.PKVersion = V.PKVersion" +
                Environment.NewLine + "WHERE BV.BrandPKVersion = BV.PKVersion AND BV.BrandID = @BrandID AND V.ConfiguratorID = @ConfiguratorID" +
                Environment.NewLine + "ORDER BY BV.BrandPKVersion DESC";

                using (SqlCommand oSqlComm = new SqlCommand(sQuery, oSqlConn))
                {
                    // "Add" is fine here because we are creating a new command each time.
                    oSqlComm.Parameters.AddWithValue("@BrandID", BrandID);
                    oSqlComm.Parameters.AddWithValue("@ConfiguratorID", ConfiguratorID);
                    // Uses the class-wide CommandTimeOut instead of the default command timeout.
                    oSqlComm.CommandTimeout = CommandTimeOut;
                    oSqlComm.CommandType = CommandType.Text;

                    //Fill the New DataAdapter and Dataset
                    using (SqlDataAdapter oSqlDataAdapter = new SqlDataAdapter(oSqlComm))
                    {
                        // AddWithKey also brings primary-key schema into the new table, not just
                        // its columns.
                        oSqlDataAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;

                        oSqlDataAdapter.Fill(oDset, "BrandVersionData");
                    }
                }
            }

            return oDset;
        }

        /// <summary>
        /// Retrieves the List of Brands and their related PKVersion.
        /// </summary>
        /// <param name="ConfiguratorType">The Type of Configurator to check for.</param>
        /// <param name="PKVersion">The PKVersion to Check against.</param>
        /// <param name="BrandsToCheck">A delimiter of Brands to Check against - used for Data Access accounting.</param>
        /// <returns>A List of Brands that apply to the PKVersion Given.</returns>
        public override PKBrandDependenciesList GetPKDependencies(int ConfiguratorType, int PKVersion, List<int> BrandsToCheck)
        {
            // Serializes callers on m_oLockObject, which GetConfiguratorType also locks. It opens
            // a connection only for this call and disposes it on return.
            lock (m_oLockObject)
            {
                using (SqlConnection oSqlConn = this.GetSqlConnection())
                {
                    return this.GetPKDependencies(ConfiguratorType, PKVersion, BrandsToCheck, oSqlConn);
                }
            }
        }

        /// <summary>
        /// Groups the GetPKDependencies procedure rows by PKDependency. For example, rows (brand 3,
        /// dep 10), (brand 5, dep 10) and (brand 3, dep 12) give {10: [3, 5], 12: [3]}. Brands are
        /// kept once per dependency, and entries stay in first-seen order.
        /// </summary>
        private PKBrandDependenciesList GetPKDependencies(int ConfiguratorType, int PKVersion, List<int> BrandsToCheck, SqlConnection Conn)
        {
            PKBrandDependenciesList oDependencies = new PKBrandDependenciesList();

            using (SqlCommand oSqlComm = new SqlCommand("GetPKDependencies", Conn))
            {
                //Reinitialize the Query for Dataset retrieval
                oSqlComm.CommandType = CommandType.StoredProcedure;
                oSqlComm.Parameters.AddWithValue("@ConfiguratorType", ConfiguratorType);
                oSqlComm.Parameters.AddWithValue("@PKVersion", PKVersion);

                using (SqlDataReader oReader = oSqlComm.ExecuteReader())
                {
                    while (oReader.Read())
                    {
                        // Convert.ToInt32 accepts any numeric column type, but a NULL value
                        // throws.
                        int BrandID = Convert.ToInt32(oReader["BrandID"]);
                        if (BrandID == 0 || BrandsToCheck == null || BrandsToCheck.Contains(BrandID))
                        {
                            int Dependency = Convert.ToInt32(oReader["PKDependency"]);
                            PKBrandDependencies oCurrentDependency = oDependencies.GetPKBrandDependencies(Dependency);

                            if (oCurrentDependency == null)
                            {
                                oCurrentDependency = new PKBrandDependencies(Dependency);
                                oDependencies.Add(oCurrentDependency);
                            }

                            if (!oCurrentDependency.Brands.Contains(BrandID))
                            {
                                oCurrentDependency.Brands.Add(BrandID);
                            }
                        }
                    }
                }
            }

            return oDependencies;
        }

        /// <summary>
        /// Returns the ConfiguratorType given a ConfiguratorID.
        /// </summary>
        /// <param name="ConfiguratorID">The ConfiguratorID to be checked.</param>
        /// <returns>A Configurator Type.</returns>
        public override ConfiguratorTypes GetConfiguratorType(Guid ConfiguratorID)
        {
            // This fixed ID returns type 0 at once, with no lock or database call.
            if (ConfiguratorID == new Guid("201891C3-47B7-4B32-926F-68FA57E4834F")) // WebCarInfo
            {
                return 0;
            }

            lock (m_oLockObject)
            {
                // Stays 0 when no Configurators row matches, so an unknown ID gives the same
                // result as the fixed ID above.
                ConfiguratorTypes CType = 0;

                using (SqlConnection objSqlCon = new SqlConnection())
                {
                    // Builds its own connection from sDataBaseLocation instead of using
                    // GetSqlConnection.
                    objSqlCon.ConnectionString = this.sDataBaseLocation;
                    objSqlCon.Open();

                    using (SqlCommand ObjSqlComm = new SqlCommand("Select ConfiguratorType from Configurators where ConfiguratorID = @ConfiguratorID", objSqlCon))
                    {
                        ObjSqlComm.CommandType = CommandType.Text;
                        ObjSqlComm.Parameters.AddWithValue("@ConfiguratorID", ConfiguratorID);

                        using (SqlDataReader objDr = ObjSqlComm.ExecuteReader())
                        {
                            if (objDr.Read())
                            {
                                // GetInt32 requires an int column; a NULL ConfiguratorType would
                                // throw.
                                CType = (ConfiguratorTypes)objDr.GetInt32(0);
                            }
                        }
                    }
                }

                return CType;
            }
        }

        /// <summary>
        /// Retrieves a Configurator Owned by the Remote Data Access Source.
        /// </summary>
        /// <param name="ConfiguratorID">The Configurator ID to pull data for.</param>
        /// <param name="PKVersion">The PK Version to pull the configurator for.</param>
        /// <returns>A populated ConfiguratorStruct for the Specified Source</returns>
        public override ConfiguratorStruct GetPKVersion2(Guid ConfiguratorID, int PKVersion)
        {
            // A null LCID lets the other overload choose the culture.
            return this.GetPKVersion2(ConfiguratorID, PKVersion, null);
        }

        /// <summary>
        /// Retrieves a Configurator Owned by the Remote Data Access Source.
        /// </summary>
        /// <param name="ConfiguratorID">The Configurator ID to pull data for.</param>
        /// <param name="PKVersion">The PK Version to pull the configurator for.</param>
        /// <returns>A populated ConfiguratorStruct for the Specified Source</returns>
        public override ConfiguratorStruct GetPKVersion2(Guid ConfiguratorID, int PKVersion, int? LCID)
        {
            // When AppConfig exists and translated checks are off, LCID is forced to -1, which
            // selects the untranslated query even if the caller passed a culture. Otherwise a
            // missing LCID becomes the current culture's LCID. If AppConfig is null, a value the
            // caller passed is kept unchanged.
            if (this.AppConfig != null && AppConfig.CheckForTranslatedPrefsGlobalChanges == false)
            {
                LCID = -1;
            }
            else if (!LCID.HasValue)
            {
                LCID = System.Globalization.CultureInfo.CurrentCulture.LCID;
            }

            string sQuery;

            //Create the Query to Retrieve the Configurator Information Without Translated Properties
            if ((LCID.HasValue) && (LCID == -1))
            {
                sQuery = "Select Configurators.ConfiguratorID, ConfiguratorName, ConfiguratorType, AssemblyName, ClassName, LastUpdateCheck, TTL, Version, VersionID, Versions.PKVersion, WorkingPath, GlobalChanges, Preferences, localdataaccesstype, IncrementalPKType, CompiledPKDLLType FROM Configurators INNER JOIN Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID where Versions.Pkversion = @PKVersion order by fldorder";
            }
            else
            {
                //Create the Query to Retrieve the Configurator Information while considering translated properties in the dynamic database
                sQuery = "Select c.ConfiguratorID, c.ConfiguratorName, c.ConfiguratorType, c.AssemblyName, c.ClassName, ";
                sQuery += "c.LastUpdateCheck, c.TTL, v.Version, v.VersionID, v.PKVersion, v.WorkingPath, c.GlobalChanges, tpg.GlobalChanges AS TranslatedGlobalChanges, ";
                sQuery += "c.Preferences, tpg.Preferences AS TranslatedPreferences, v.localdataaccesstype, v.IncrementalPKType, v.CompiledPKDLLType ";
                sQuery += "FROM Configurators c ";
                sQuery += "INNER JOIN Versions v ON c.ConfiguratorID = v.ConfiguratorID ";
                // The LEFT JOIN keeps configurator rows that have no translation for this LCID;
                // their translated columns are then NULL.
                sQuery += " LEFT JOIN TranslatedPrefsAndGCs tpg ON tpg.ConfiguratorID = c.ConfiguratorID AND tpg.LCID = @LCID";
                sQuery += " WHERE v.Pkversion = @PKVersion ";
                sQuery += "ORDER BY fldorder";
            }

            //Return Variable
            ConfiguratorStruct oConfig = null;
            SqlConnection oSqlConn = new SqlConnection();
            try
            {
                //Establish and Open the Connection
                oSqlConn.ConnectionString = this.sDataBaseLocation;
                oSqlConn.Open();

                //Create the Query Command
                SqlCommand oSqlComm = new SqlCommand(sQuery, oSqlConn);
                oSqlComm.CommandType = CommandType.Text;
                oSqlComm.CommandTimeout = CommandTimeOut;
                oSqlComm.Parameters.AddWithValue("@PKVersion", PKVersion.ToString());
                // @LCID is added in both cases; the untranslated query simply does not reference
                // it.
                oSqlComm.Parameters.AddWithValue("@LCID", LCID);

                //Query the Server for the User Information
                SqlDataReader objDr = oSqlComm.ExecuteReader();

                // Each matching row builds a new struct, so if several rows match, the last one
                // wins. If none match, null is returned.
                while (objDr.Read())
                {
                    if ((Guid)objDr["ConfiguratorID"] == ConfiguratorID)
                    {
                        oConfig = new ConfiguratorStruct();
                        oConfig.AssemblyName = (string)objDr["AssemblyName"];
                        oConfig.ClassName = (string)objDr["ClassName"];
                        oConfig.ConfiguratorID = (Guid)objDr["ConfiguratorID"];
                        oConfig.ConfiguratorName = (string)objDr["ConfiguratorName"];
                        // These direct casts throw on a NULL column value; only the three type
                        // columns below are NULL-checked.
                        oConfig.LastUpdateCheck = (DateTime)objDr["LastUpdateCheck"];
                        oConfig.TTL = (int)objDr["TTL"];
                        oConfig.VersionNumber = (int)objDr["Version"];
                        oConfig.Version = (Guid)objDr["VersionID"];
                        oConfig.WorkingPath = (string)objDr["WorkingPath"];
                        oConfig.PKVersion = (int)objDr["PkVersion"];
                        oConfig.ConfiguratorType = (int)objDr["ConfiguratorType"];

                        if (objDr["IncrementalPKType"] != DBNull.Value)
                        {
                            oConfig.IncrementalPKType = (int)objDr["IncrementalPKType"];
                        }

                        if (objDr["CompiledPKDLLType"] != DBNull.Value)
                        {
                            oConfig.CompiledPKDLLType = (int)objDr["CompiledPKDLLType"];
                        }

                       if (objDr["LocalDataAccessType"] != DBNull.Value)
                        {
                            oConfig.LocalDataAccessType = (int)objDr["LocalDataAccessType"];
                        }

                        //Get the XML
                        oConfig.PKVersionXML = GetPKVersionXML(oConfig.ConfiguratorType, oConfig.PKVersion);

                        //Get and Preload the BrandPKVersions
                        oConfig.BrandPKVersionInformation = GetBrandPKVersions(oConfig.ConfiguratorType, oConfig.PKVersion);

                        //Get the BrandIDs
                        oConfig.BrandIDs = new List<int>(oConfig.BrandPKVersionInformation.Keys);


                        //Get Translated Global Changes if Available and Global Changes if translation was not successful or not set
                        if ((!(LCID.HasValue && LCID == -1)) && (objDr["TranslatedGlobalChanges"] != DBNull.Value) && (objDr["TranslatedGlobalChanges"].ToString() != ""))
                        {
                            oConfig.GlobalChanges = (string)objDr["TranslatedGlobalChanges"];
                        }
                        else if (objDr["GlobalChanges"] != DBNull.Value)
                        {
                            oConfig.GlobalChanges = (string)objDr["GlobalChanges"];
                        }
                        else
                        {
                            oConfig.GlobalChanges = "";
                        }

                        //Get Translated Preferences if Available and Preferences if translation was not successful or not set
                        if ((!(LCID.HasValue && LCID == -1)) && (objDr["TranslatedPreferences"] != DBNull.Value) && (objDr["TranslatedPreferences"].ToString() != ""))
                        {
                            oConfig.Preferences = (string)objDr["TranslatedPreferences"];
                        }
                        else if (objDr["Preferences"] != DBNull.Value)
                        {
                            oConfig.Preferences = (string)objDr["Preferences"];
                        }
                        else
                        {
                            oConfig.Preferences = "";
                        }
                    }
                }

                //Simple cleanups
                objDr.Close();
                oSqlConn.Close();
            }
            finally
            {
                // The finally block disposes the connection even when opening or reading throws.
                if (oSqlConn != null)
                {
                    oSqlConn.Dispose();
                }
            }
            return oConfig;
        }

        /// <summary>
        /// Retrieves a Configurator Owned by the Remote Data Access Source.
        /// </summary>
        /// <param name="ConfiguratorID">The Configurator ID to pull data for.</param>
        /// <returns>A populated ConfiguratorStruct for the Specified Source</returns>
        public override ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID)
        {
            // Passes a null LCID to the two-argument overload.
            return GetNewestVersion(ConfiguratorID, null);
        }
        #endregion
    }
}
