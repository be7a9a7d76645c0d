/*
 * Reads product-knowledge version dependencies, configurator details and quote identifiers from a
 * SQL Server database for this partial class. Most public methods put their query in a lambda
 * passed to m_oRetry.ExecuteWithRetry, which supplies the SqlConnection and, for some overloads, a
 * SqlTransaction. Several methods also hold m_oLockObject while they do so. GetUsedPKVersions uses
 * the stored rows from the GetPKDependencies procedure for each requested version. When there are
 * none, it reads the DLL list serialized in the version XML and recurses into each newly found
 * version, sharing one AlreadyChecked list across all levels. The brand filter is the same
 * everywhere: brand 0, or a null BrandsToCheck, always passes. GetPKVersion2 and GetNewestVersion
 * build a ConfiguratorStruct from a matching row, and the quote helpers map line items, line item
 * masters and quote numbers to quote IDs and schema versions.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.IDataAccess;
using TormeVex;
using Brands = TormeVex.Brands;

namespace ZALDETIA.RemoteDataAccessSQL
{
    public partial class RemoteDataAccessSQL : ARemoteDataAccessSQL
    {
        #region  Database Information Retrieval

        /// <summary>
        /// Returns the versions that the requested PKVersions depend on, each with its brand IDs.
        /// Requested versions are left out and the rest are sorted by version. Example: PKVersions
        /// {10} has no stored rows, and its XML lists DLLs (version 12, brand 3) and (version 10,
        /// brand 0). Version 10 is skipped because it was requested. Version 12 gets brand 3 when
        /// BrandsToCheck is null, is added to AlreadyChecked, and is expanded by a recursive call.
        /// AlreadyChecked is read and extended only on the XML path, so it must be non-null
        /// whenever that path runs, and the caller sees it grow.
        /// </summary>
        public CommonLibrary.Brands.PKBrandDependenciesList GetUsedPKVersions(System.Guid ConfiguratorID, int[] PKVersions, List<Int32> AlreadyChecked, List<Int32> BrandsToCheck)
        {
            // Each recursion level makes its own ExecuteWithRetry call rather than reusing this
            // lambda's conn.
            return m_oRetry.ExecuteWithRetry(conn =>
                {
                    Brands.PKBrandDependenciesList oList = new Brands.PKBrandDependenciesList();
                    // The enum is turned into an int because the procedures and GetPKVersionXML
                    // take the configurator type as an int. GetConfiguratorType takes
                    // m_oLockObject and its own ExecuteWithRetry call.
                    int iConfiguratorType = Convert.ToInt32(this.GetConfiguratorType(ConfiguratorID));

                    foreach (int iPKVersion in PKVersions)
                    {
                        //Get Brand dependency information
                        Brands.PKBrandDependenciesList oTempBrands = GetPKDependencies(iConfiguratorType, iPKVersion, BrandsToCheck, conn);
                        // Stored dependency rows take precedence: the XML is read only when the
                        // procedure returns nothing for this version, and only that path recurses.
                        if (oTempBrands.Count == 0)
                        {
                            //Get DLL information from the xml saved with the PK
                            CommonLibrary.PKDLLInfoByVersionList oDLLs = new CommonLibrary.PKDLLInfoByVersionList();
                            string sXML = GetPKVersionXML(iConfiguratorType, iPKVersion, conn);
                            // A null or empty XML string adds nothing for this version, so the
                            // version contributes no dependencies at all.
                            if (sXML != null && sXML.Length > 0)
                            {
                                oDLLs.LoadSerialization(sXML);
                                foreach (CommonLibrary.PKDLLInfoByVersion oDLL in oDLLs)
                                {
                                    int iVersion = oDLL.DLLPKVersion;
                                    bool bIsInList = false;
                                    int iBrandID;

                                    // A DLL whose version is itself one of the requested versions
                                    // is not reported, so requested versions never show up as
                                    // dependencies of one another.
                                    for (int i = 0; i < PKVersions.Length; i++)
                                    {
                                        if (PKVersions[i] == iVersion)
                                        {
                                            bIsInList = true;
                                            break;
                                        }
                                    }
                                    if (!bIsInList)
                                    {
                                        iBrandID = oDLL.BrandID;
                                        // Brand 0 and a null BrandsToCheck both pass the filter;
                                        // otherwise the brand must be in BrandsToCheck. Example:
                                        // BrandsToCheck {3} keeps brands 0 and 3 and drops brand
                                        // 5.
                                        if (iBrandID == 0 || BrandsToCheck == null || BrandsToCheck.Contains(iBrandID))
                                        {
                                            // GetPKBrandDependencies is treated as returning null
                                            // when no entry exists yet for that version, and a new
                                            // entry is created and added in that case.
                                            Brands.PKBrandDependencies oDep = oList.GetPKBrandDependencies(iVersion);
                                            if (oDep == null)
                                            {
                                                oDep = new Brands.PKBrandDependencies(iVersion);
                                                oList.Add(oDep);
                                            }
                                            if (!oDep.Brands.Contains(oDLL.BrandID))
                                            {
                                                oDep.Brands.Add(iBrandID);
                                            }
                                            // This guard ends recursion on cycles. Example: 12
                                            // depends on 14 and 14 depends on 12. Expanding 12
                                            // adds 14 to AlreadyChecked and recurses. The call for
                                            // 14 then finds 12 already checked and does not
                                            // recurse again.
                                            if (!AlreadyChecked.Contains(iVersion))
                                            {
                                                AlreadyChecked.Add(iVersion);
                                                // The nested call shares this AlreadyChecked list
                                                // and removes only iVersion from its own result. Its
                                                // deeper dependencies are then merged into this list
                                                // as a union of brands per version.
                                                foreach (CommonLibrary.Brands.PKBrandDependencies oBrand in GetUsedPKVersions(ConfiguratorID, new int[] { iVersion }, AlreadyChecked, BrandsToCheck))
                                                {
                                                    // Merges the nested result into this list: a new
                                                    // version is added as is, and an existing one gains
                                                    // only the brands it lacks. Example: an existing
                                                    // entry 14:[3] merged with 14:[3,5] becomes
                                                    // 14:[3,5].
                                                    Brands.PKBrandDependencies oExisting = oList.GetPKBrandDependencies(oBrand.PKVersion);
                                                    if (oExisting == null)
                                                    {
                                                        oList.Add(oBrand);
                                                    }
                                                    else
                                                    {
                                                        foreach (int iNewBrand in oBrand.Brands)
                                                        {
                                                            if (!oExisting.Brands.Contains(iNewBrand))
                                                            {
                                                                oExisting.Brands.Add(iNewBrand);
                                                            }
                                                        }

                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                        else
                        {
                            //Add the stored dependency information
                            foreach (Brands.PKBrandDependencies oBrand in oTempBrands)
                            {
                                // Stored rows are merged in the same way. Entries from
                                // GetPKDependencies are added by reference, so later brand
                                // additions change those same objects.
                                Brands.PKBrandDependencies oExisting = oList.GetPKBrandDependencies(oBrand.PKVersion);
                                if (oExisting == null)
                                {
                                    oList.Add(oBrand);
                                }
                                else
                                {
                                    foreach (int iNewBrand in oBrand.Brands)
                                    {
                                        if (!oExisting.Brands.Contains(iNewBrand))
                                        {
                                            oExisting.Brands.Add(iNewBrand);
                                        }
                                    }

                                }
                            }
                            // Filtering-rule dependencies are looked up only on the stored-rows
                            // path, and only when CatalogVersionFilteringRulesEnabled is set.
                            if (CatalogVersionFilteringRulesEnabled)
                            {
                                // If brand version filtering rules apply, add any dependencies from those rules as needed
                                using (SqlCommand cmd = new SqlCommand("dbo.GetNeededVersionsFromBrandVersionFilteringRules", conn))
                                {
                                    cmd.CommandType = CommandType.StoredProcedure;
                                    cmd.Parameters.AddWithValue("@ConfiguratorType", iConfiguratorType);
                                    cmd.Parameters.AddWithValue("@PKVersion", iPKVersion);

                                    using (SqlDataReader reader = cmd.ExecuteReader())
                                    {
                                        while (reader.Read())
                                        {
                                            // Each row names a brand and the version it needs. The
                                            // brand filter is the same one used for stored rows
                                            // and XML DLLs.
                                            int brandID = Convert.ToInt32(reader["BrandID"]);
                                            if (brandID == 0 || BrandsToCheck == null || BrandsToCheck.Contains(brandID))
                                            {
                                                int brandVersion = Convert.ToInt32(reader["BrandVersion"]);

                                                // BrandVersion is the dependency version key.
                                                // Example: rows (brand 3, version 20) and (brand 5,
                                                // version 20) give one entry 20:[3,5] when both
                                                // brands pass the filter.
                                                Brands.PKBrandDependencies oExisting = oList.GetPKBrandDependencies(brandVersion);
                                                if (oExisting == null)
                                                {
                                                    oExisting = new Brands.PKBrandDependencies(brandVersion);
                                                    oList.Add(oExisting);
                                                }
                                                if (!oExisting.Brands.Contains(brandID))
                                                {
                                                    oExisting.Brands.Add(brandID);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
       
                        }
                    }

                    //remove any base PK that was requested
                    for (int iRange = oList.Count - 1; iRange >= 0; iRange--)
                    {
                        // The loop walks backward so that RemoveAt does not shift entries that
                        // have not been visited yet. Example: [10,12,14] with PKVersions {10,14}
                        // removes index 2, keeps index 1 and removes index 0, leaving [12].
                        int iPKVersion = oList[iRange].PKVersion;
                        for (int j = 0; j < PKVersions.Length; j++)
                        {
                            if (PKVersions[j] == iPKVersion)
                            {
                                oList.RemoveAt(iRange);
                                break;
                            }
                        }

                    }

                    // The list is sorted by ascending PKVersion. Example: entries for 20, 12 and
                    // 15 come out as 12, 15, 20.
                    oList.Sort(delegate (Brands.PKBrandDependencies x, Brands.PKBrandDependencies y)
                    {
                        return x.PKVersion.CompareTo(y.PKVersion);
                    });

                    return oList;
                });
        }

        /// <summary>
        /// Fills a table named BrandVersionData with one brand's version rows for the configurator
        /// that GetConfiguratorID returns for ConfiguratorTypes.PenFurniture. Only rows whose
        /// BrandPKVersion equals their PKVersion are included, newest BrandPKVersion first.
        /// </summary>
        public override WeltaRia.WebCommon.FastSerializableDataSet GetPKArchiveInfoForBrand(int BrandID)
        {
            return m_oRetry.ExecuteWithRetry(conn =>
               {
                   Guid ConfiguratorID = GetConfiguratorID(ConfiguratorTypes.PenFurniture, conn);
                   ParadigmPlus.WebCommon.FastSerializableDataSet oDS = new ParadigmPlus.WebCommon.FastSerializableDataSet();
                   // Lines are joined with NewLine so that the clauses do not run together. NOLOCK
                   // reads without shared locks, so rows that are not yet committed can appear in
                   // the result.
                   string SQLCommand = "SELECT BV.BrandPKVersion, BV.PublishVersion, V.Archive, V.ReleaseDate FROM BrandVersions BV WITH (NOLOCK)" + System.Environment.NewLine +
                    "INNER JOIN Versions V WITH (NOLOCK) ON BV.PKVersion = V.PKVersion" + System.Environment.NewLine +
                          "WHERE BV.BrandPKVersion = BV.PKVersion AND BV.BrandID = @BrandID AND V.ConfiguratorID = @ConfiguratorID" + System.Environment.NewLine +
                          "ORDER BY BV.BrandPKVersion DESC";

                   using (SqlCommand oCom = new SqlCommand(SQLCommand, conn))
                   {
                       oCom.Parameters.AddWithValue("@BrandID", BrandID);
                       oCom.Parameters.AddWithValue("@ConfiguratorID", ConfiguratorID);
                       oCom.CommandTimeout = CommandTimeOut;
                       oCom.CommandType = CommandType.Text;

                       using (SqlDataAdapter oAdapter = new SqlDataAdapter(oCom))
                       {
                           // AddWithKey also loads primary key information into the new table, so
                           // the DataSet knows the key columns.
                           oAdapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                           oAdapter.Fill(oDS, "BrandVersionData");
                       }
                   }

                   return oDS;

               });

        }

        /// <summary>
        /// The public overload takes m_oLockObject and gets a connection from ExecuteWithRetry.
        /// GetUsedPKVersions calls the private overload directly with its own conn, without this
        /// lock.
        /// </summary>
        public override CommonLibrary.Brands.PKBrandDependenciesList GetPKDependencies(int ConfiguratorType, int PKVersion, List<Int32> BrandsToCheck)
        {
            lock (m_oLockObject)
            {
                return m_oRetry.ExecuteWithRetry(conn =>
                {
                    return GetPKDependencies(ConfiguratorType, PKVersion, BrandsToCheck, conn);
                });
            }
        }

        /// <summary>
        /// Groups the procedure's rows by PKDependency, keeping each brand once per dependency.
        /// Example: rows (brand 3, dependency 12), (brand 5, dependency 12) and (brand 7,
        /// dependency 14) with BrandsToCheck {3} give only 12:[3]. With a null filter they give
        /// 12:[3,5] and 14:[7]. An empty result set gives an empty list, never null.
        /// </summary>
        private CommonLibrary.Brands.PKBrandDependenciesList GetPKDependencies(int ConfiguratorType, int PKVersion, List<Int32> BrandsToCheck, SqlConnection Conn)
        {
             CommonLibrary.Brands.PKBrandDependenciesList oList = new TormeVex.Brands.PKBrandDependenciesList();

            using (SqlCommand oCom = new SqlCommand("GetPKDependencies", Conn))
            {
                oCom.CommandType = CommandType.StoredProcedure;
                oCom.Parameters.AddWithValue("@ConfiguratorType", ConfiguratorType);
                oCom.Parameters.AddWithValue("@PKVersion", PKVersion);

                using (SqlDataReader reader = oCom.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        int iBrand = System.Convert.ToInt32(reader["BrandID"]);
                        if (iBrand == 0 || BrandsToCheck == null || BrandsToCheck.Contains(iBrand))
                        {
                            int iDependency = System.Convert.ToInt32(reader["PKDependency"]);
                            Brands.PKBrandDependencies oDep = oList.GetPKBrandDependencies(iDependency);
                            if (oDep == null)
                            {
                                oDep = new Brands.PKBrandDependencies(iDependency);
                                oList.Add(oDep);
                            }
                            if (!oDep.Brands.Contains(iBrand))
                            {
                                oDep.Brands.Add(iBrand);
                            }
                        }
                    }
                }
            }

            return oList;
        }

        public override ConfiguratorTypes GetConfiguratorType(Guid ConfiguratorID)
        {
            //Some applications call this without having first loaded any configurators.  
            //For this one case, detect when we are getting the PenFurniturePK and return it's type from there.
            if (ConfiguratorID == new Guid("201891C3-47B7-4B32-926F-68FA57E4834F"))
                return ConfiguratorTypes.PenFurniture;

            lock (m_oLockObject)
            {
                return m_oRetry.ExecuteWithRetry(conn =>
                {
                    // If no Configurators row matches, the method still returns PenFurniture
                    // rather than failing.
                    ConfiguratorTypes oType = ConfiguratorTypes.PenFurniture;
                    using (SqlCommand oCom = new SqlCommand("Select ConfiguratorType from Configurators where ConfiguratorID = @ConfiguratorID", conn))
                    {
                        oCom.CommandType = CommandType.Text;
                        oCom.Parameters.AddWithValue("@ConfiguratorID", ConfiguratorID);
                        using (SqlDataReader reader = oCom.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                // GetInt32 expects a non-null int in the first column, which is
                                // then cast to the enum.
                                oType = (ConfiguratorTypes)reader.GetInt32(0);
                            }
                        }
                    }

                    return oType;
                });
                
            }
        }

        public override CommonLibrary.ConfiguratorStruct GetPKVersion2(System.Guid ConfiguratorID, int PKVersion)
        {
            // A null LCID makes the main overload choose the language itself.
            return GetPKVersion2(ConfiguratorID, PKVersion, null);
        }

        /// <summary>
        /// Picks the LCID first. If AppConfig is present and CheckForTranslatedPrefsGlobalChanges
        /// is false, it becomes -1. Otherwise a null LCID becomes the current culture's LCID, and a
        /// value from the caller is kept. A caller can also pass -1 directly to skip the
        /// translation join.
        /// </summary>
        public override CommonLibrary.ConfiguratorStruct GetPKVersion2(System.Guid ConfiguratorID, int PKVersion, int? LCID)
        {
            if (AppConfig != null && !AppConfig.CheckForTranslatedPrefsGlobalChanges)
            {
                LCID = -1;
            }
            else if (!LCID.HasValue)
            {
                LCID = System.Globalization.CultureInfo.CurrentCulture.LCID;
            }

            return m_oRetry.ExecuteWithRetry(conn =>
            {
                CommonLibrary.ConfiguratorStruct oStruct = null;

                string SQLCommand;

                // For English (US) language (which is the default) translated prefs and GCs do not exist, so do not perform expensive join
                if (LCID == -1)
                {
                    // The query selects every configurator row with this PKVersion, ordered by
                    // fldorder, and the loop below keeps only the row whose ConfiguratorID
                    // matches.
                    SQLCommand = "Select Configurators.ConfiguratorID, ConfiguratorName, ConfiguratorType, " +
                        "AssemblyName, ClassName, LastUpdateCheck, TTL, Version, VersionID, Versions.PKVersion, WorkingPath, GlobalChanges, Preferences, localdataaccesstype, " +
                        "IncrementalPKType, CompiledPKDLLType " +
                        "FROM Configurators INNER JOIN Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID " +
                        "where Versions.Pkversion = @PKVersion order by fldorder";
                }
                else
                {
                    // The LEFT JOIN keeps the configurator row even when no translation exists for
                    // @LCID; the translated columns are then DBNull.
                    SQLCommand = "Select c.ConfiguratorID, c.ConfiguratorName, c.ConfiguratorType, " +
                        "c.AssemblyName, c.ClassName, ";
                    SQLCommand += "c.LastUpdateCheck, c.TTL, v.Version, v.VersionID, v.PKVersion, v.WorkingPath, c.GlobalChanges, tpg.GlobalChanges AS TranslatedGlobalChanges, ";
                    SQLCommand += "c.Preferences, tpg.Preferences AS TranslatedPreferences, v.localdataaccesstype, v.IncrementalPKType, v.CompiledPKDLLType ";
                    SQLCommand += "FROM Configurators c ";
                    SQLCommand += "INNER JOIN Versions v ON c.ConfiguratorID = v.ConfiguratorID ";
                    SQLCommand += " LEFT JOIN TranslatedPrefsAndGCs tpg ON tpg.ConfiguratorID = c.ConfiguratorID AND tpg.LCID = @LCID";
                    SQLCommand += " WHERE v.Pkversion = @PKVersion ";
                    SQLCommand += "ORDER BY fldorder";
                }

                using (SqlCommand oCom = new SqlCommand(SQLCommand, conn))
                {

                oCom.CommandType = CommandType.Text;
                oCom.CommandTimeout = CommandTimeOut;
                oCom.Parameters.AddWithValue("@PKVersion", PKVersion.ToString());
                oCom.Parameters.AddWithValue("@LCID", LCID);
                using (SqlDataReader reader = oCom.ExecuteReader())
                {

                while (reader.Read())
                {
                    // If more than one row matches, each one builds a new struct and the last row
                    // read wins.
                    if ((Guid)reader["ConfiguratorID"] == ConfiguratorID)
                    {
                        oStruct = new CommonLibrary.ConfiguratorStruct();
                        oStruct.AssemblyName = (string)reader["AssemblyName"];
                        oStruct.ClassName = (string)reader["ClassName"];
                        oStruct.ConfiguratorID = (Guid)reader["ConfiguratorID"];
                        oStruct.ConfiguratorName = (string)reader["ConfiguratorName"];
                        // These columns are cast directly, so each must be non-null; a DBNull
                        // value would make the cast throw InvalidCastException.
                        oStruct.LastUpdateCheck = (DateTime)reader["LastUpdateCheck"];
                        oStruct.TTL = (int)reader["TTL"];
                        oStruct.VersionNumber = (int)reader["Version"];
                        oStruct.Version = (Guid)reader["VersionID"];
                        oStruct.WorkingPath = (string)reader["WorkingPath"];
                        oStruct.PKVersion = (int)reader["PkVersion"];
                        oStruct.ConfiguratorType = (int) reader["ConfiguratorType"];
                        // Nullable columns are copied only when present; otherwise the struct
                        // keeps its default for that field.
                        if (reader["IncrementalPKType"] != DBNull.Value)
                        {
                            oStruct.IncrementalPKType = (int)reader["IncrementalPKType"];
                        }
                        if (reader["CompiledPKDLLType"] != DBNull.Value)
                        {
                            oStruct.CompiledPKDLLType = (int)reader["CompiledPKDLLType"];
                        }
                        if (reader["LocalDataAccessType"] != DBNull.Value)
                        {
                            oStruct.LocalDataAccessType = (int)reader["LocalDataAccessType"];
                        }
                        
                        // The XML and brand information are loaded here, for each matching row,
                        // through the overloads that take no connection argument.
                        oStruct.PKVersionXML = GetPKVersionXML(oStruct.ConfiguratorType, oStruct.PKVersion);
                        oStruct.BrandPKVersionInformation = GetBrandPKVersions(oStruct.ConfiguratorType, oStruct.PKVersion);
                        // BrandIDs is a new list built from the keys of BrandPKVersionInformation,
                        // so changing it does not change that collection.
                        oStruct.BrandIDs = new List<Int32>(oStruct.BrandPKVersionInformation.Keys);

                        // If user has selected the non-default language, use language-specific
                        // GCs and Prefs
		                if (LCID != -1 && reader["TranslatedGlobalChanges"] != DBNull.Value &&
                            ((String)reader["TranslatedGlobalChanges"]).ToString() != "")
                        {
                            // Translated text is used only when LCID is not -1 and the translated
                            // value is neither null nor empty; otherwise the base column is used,
                            // or "" when that is null. Example: LCID 1036 with an empty
                            // translation falls back to GlobalChanges.
                            oStruct.GlobalChanges = (string)reader["TranslatedGlobalChanges"];
                        }
                        else if (reader["GlobalChanges"] != DBNull.Value)
                        {
                            oStruct.GlobalChanges = (string)reader["GlobalChanges"];
                        }
                        else
                        {
                            oStruct.GlobalChanges = "";
                        }

                        // Preferences follow the same three-step fallback as GlobalChanges.
                        if (LCID != -1 && reader["TranslatedPreferences"] != DBNull.Value &&
                            ((String)reader["TranslatedPreferences"]).ToString() != "")
                        {
                            oStruct.Preferences = (string)reader["TranslatedPreferences"];
                        }
                        else if (reader["Preferences"] != DBNull.Value)
                        {
                            oStruct.Preferences = (string)reader["Preferences"];
                        }
                        else
                        {
                            oStruct.Preferences = "";
                        }
                    }
                }
                }
                }

                // The result is null when no row matched ConfiguratorID.
                return oStruct;

            });
            
        }

        public override CommonLibrary.ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID)
        {
            // A null LCID makes the main overload choose the language itself.
            return GetNewestVersion(ConfiguratorID, null);
        }

        /// <summary>
        /// Returns the current version of a configurator, found by the join condition
        /// CurrentVersion = VersionID. The LCID is chosen exactly as in GetPKVersion2. Unlike that
        /// method, it also reads GlobalChangesSeries.
        /// </summary>
        public override CommonLibrary.ConfiguratorStruct GetNewestVersion(Guid ConfiguratorID, int? LCID)
        {
            if (AppConfig != null && !AppConfig.CheckForTranslatedPrefsGlobalChanges)
            {
                LCID = -1;
            }
            else if (!LCID.HasValue)
            {
                LCID = System.Globalization.CultureInfo.CurrentCulture.LCID;
            }

            return m_oRetry.ExecuteWithRetry(conn =>
                {
                    CommonLibrary.ConfiguratorStruct oStruct = null;

                    string SQLCommand;
                    // For English (US) language (which is the default) translated prefs and GCs do not exist, so do not perform expensive join
                    if (LCID == -1)
                    {
                        SQLCommand = "Select Configurators.ConfiguratorID, ConfiguratorName, ConfiguratorType, " +
                            "AssemblyName, ClassName, LastUpdateCheck, TTL, Version, VersionID, Versions.PKVersion, " +
                            "WorkingPath, GlobalChanges, GlobalChangesSeries, Preferences, localdataaccesstype, " +
                            "IncrementalPKType, CompiledPKDLLType " +
                            "FROM Configurators INNER JOIN Versions ON Configurators.ConfiguratorID = Versions.ConfiguratorID " +
                            "where Configurators.CurrentVersion = Versions.VersionID order by fldorder";
                    }
                    else
                    {
                        SQLCommand = "SELECT c.ConfiguratorID, c.ConfiguratorName, c.ConfiguratorType, c.AssemblyName, c.ClassName, c.LastUpdateCheck, ";
                        SQLCommand += "c.TTL, v.Version, v.VersionID, v.PKVersion, v.WorkingPath, c.GlobalChanges, tpg.GlobalChanges AS TranslatedGlobalChanges, c.GlobalChangesSeries, c.Preferences, tpg.Preferences AS TranslatedPreferences, ";
                        SQLCommand += "v.localdataaccesstype, v.IncrementalPKType, v.CompiledPKDLLType ";
                        SQLCommand += "FROM Configurators c ";
                        SQLCommand += "INNER JOIN Versions v ";
                        SQLCommand += "ON c.ConfiguratorID = v.ConfiguratorID ";
                        SQLCommand += " LEFT JOIN TranslatedPrefsAndGCs tpg ON tpg.ConfiguratorID = c.ConfiguratorID AND tpg.LCID = @LCID ";
                        SQLCommand += "WHERE c.CurrentVersion = v.VersionID ";
                        SQLCommand += "ORDER BY fldorder";
                    }
                    using (SqlCommand oCom = new SqlCommand(SQLCommand, conn))
                    {
                        oCom.CommandType = CommandType.Text;
                        oCom.CommandTimeout = CommandTimeOut;
                        // @LCID is the only parameter; there is no version filter, so the loop
                        // scans every configurator's current-version row.
                        oCom.Parameters.AddWithValue("@LCID", LCID);

                        using (SqlDataReader reader = oCom.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                if ((Guid)reader["ConfiguratorID"] == ConfiguratorID)
                                {
                                    oStruct = new CommonLibrary.ConfiguratorStruct();
                                    oStruct.AssemblyName = (string)reader["AssemblyName"];
                                    oStruct.ClassName = (string)reader["ClassName"];
                                    oStruct.ConfiguratorID = (Guid)reader["ConfiguratorID"];
                                    oStruct.ConfiguratorName = (string)reader["ConfiguratorName"];
                                    oStruct.LastUpdateCheck = (DateTime)reader["LastUpdateCheck"];
                                    oStruct.TTL = (int)reader["TTL"];
                                    oStruct.VersionNumber = (int)reader["Version"];
                                    oStruct.Version = (Guid)reader["VersionID"];
                                    oStruct.WorkingPath = (string)reader["WorkingPath"];
                                    oStruct.PKVersion = (int)reader["PkVersion"];
                                    oStruct.ConfiguratorType = (int) reader["ConfiguratorType"];
                                    if (reader["IncrementalPKType"] != DBNull.Value)
                                    {
                                        oStruct.IncrementalPKType = (int)reader["IncrementalPKType"];
                                    }
                                    if (reader["CompiledPKDLLType"] != DBNull.Value)
                                    {
                                        oStruct.CompiledPKDLLType = (int)reader["CompiledPKDLLType"];
                                    }
                                    if (reader["LocalDataAccessType"] != DBNull.Value)
                                    {
                                        oStruct.LocalDataAccessType = (int)reader["LocalDataAccessType"];
                                    }

                                    // If user has selected the non-default language, use language-specific
                                    // GCs and Prefs
                                    if (LCID != -1 && reader["TranslatedGlobalChanges"] != DBNull.Value &&
                                        ((String)reader["TranslatedGlobalChanges"]).ToString() != "")
                                    {
                                        oStruct.GlobalChanges = (string)reader["TranslatedGlobalChanges"];
                                    }
                                    else if (reader["GlobalChanges"] != DBNull.Value)
                                    {
                                        oStruct.GlobalChanges = (string)reader["GlobalChanges"];
                                    }
                                    else
                                    {
                                        oStruct.GlobalChanges = "";
                                    }

                                    // Preferences follow the same three-step fallback as
                                    // GlobalChanges.
                                    if (LCID != -1 && reader["TranslatedPreferences"] != DBNull.Value &&
                                        ((String)reader["TranslatedPreferences"]).ToString() != "")
                                    {
                                        oStruct.Preferences = (string)reader["TranslatedPreferences"];
                                    }
                                    else if (reader["Preferences"] != DBNull.Value)
                                    {
                                        oStruct.Preferences = (string)reader["Preferences"];
                                    }
                                    else
                                    {
                                        oStruct.Preferences = "";
                                    }

                                    // A null GlobalChangesSeries becomes string.Empty, so callers
                                    // never see null in this field.
                                    if (reader["GlobalChangesSeries"] != DBNull.Value)
                                    {
                                        oStruct.GlobalChangesSeries = (string)reader["GlobalChangesSeries"];
                                    }
                                    else
                                    {
                                        oStruct.GlobalChangesSeries = string.Empty;
                                    }
                                }
                            }
                        }
                    }

                    // The XML and brand information are loaded once, after the reader has been
                    // disposed, through the same conn, so no other reader is open on the
                    // connection while they run.
                    if (oStruct != null)
                    {
                        oStruct.PKVersionXML = GetPKVersionXML(oStruct.ConfiguratorType, oStruct.PKVersion, conn);
                        oStruct.BrandPKVersionInformation = GetBrandPKVersions(oStruct.ConfiguratorType, oStruct.PKVersion, conn);
                        oStruct.BrandIDs = new List<Int32>(oStruct.BrandPKVersionInformation.Keys);
                    }

                    return oStruct;
                });
            
        }

        #endregion


        #region  Items in a Quote
        
        /// <summary>
        /// Returns the schema version for a line item master, or LatestVersion when there is no row
        /// or the value is null. It takes m_oLockObject but uses the caller's connection without
        /// ExecuteWithRetry. The lock is reentrant for a thread that already holds it.
        /// </summary>
        private CommonLibrary.Quotation.QuoteRowSchemaVersions GetQuoteSchemaVersionByLineItemMaster(Guid lineItemMasterID, SqlConnection conn)
        {
            lock (m_oLockObject)
            {
                CommonLibrary.Quotation.QuoteRowSchemaVersions eVersion = CommonLibrary.Quotation.QuoteRowSchemaVersions.LatestVersion;
                
                using (SqlCommand oCom = new SqlCommand("dbo.GetQuoteSchemaVersionByLineItemMaster", conn))
                {
                    oCom.CommandType = CommandType.StoredProcedure;
                    oCom.CommandTimeout = CommandTimeOut;
                    oCom.Parameters.AddWithValue("@LineItemMasterID", lineItemMasterID);

                    using (SqlDataReader reader = oCom.ExecuteReader())
                    {
                        if (reader.Read())
                        {
                            if (!reader.IsDBNull(0))
                            {
                                eVersion = (CommonLibrary.Quotation.QuoteRowSchemaVersions)reader.GetInt32(0);
                            }
                        }

                        reader.Close();
                    }
                }

                return eVersion;
            }
        }

        /// <summary>
        /// Returns the quote's RowVersion as a schema version. A null RowVersion gives
        /// LatestVersion. When no quote row exists, it gives Version4919 if AppConfig is null or
        /// SwitchToLatestDBSchemaVersion is true, and LatestVersion otherwise.
        /// </summary>
        public override CommonLibrary.Quotation.QuoteRowSchemaVersions GetQuoteSchemaVersion(Guid QuoteID)
        {
            lock (m_oLockObject)
            {
                return this.m_oRetry.ExecuteWithRetry(conn =>
                {
                    CommonLibrary.Quotation.QuoteRowSchemaVersions eVersion = CommonLibrary.Quotation.QuoteRowSchemaVersions.LatestVersion;
                    using (SqlCommand oCom = new SqlCommand("Select Quotes.RowVersion from Quotes where quotes.quoteid = @QuoteID", conn))
                    {
                        // The parameter is declared as UniqueIdentifier explicitly rather than
                        // having AddWithValue infer the type.
                        SqlParameter parameter = new SqlParameter("@QuoteID", SqlDbType.UniqueIdentifier);
                        parameter.Value = QuoteID;
                        oCom.Parameters.Add(parameter);
                        oCom.CommandType = CommandType.Text;
                        oCom.CommandTimeout = CommandTimeOut;

                        using (SqlDataReader reader = oCom.ExecuteReader())
                        {
                            if (reader.Read())
                            {
                                if (reader.IsDBNull(0) == false)
                                {
                                    eVersion = (CommonLibrary.Quotation.QuoteRowSchemaVersions)reader.GetInt32(0);
                                }
                            }
                            else
                            {
                                if (this.AppConfig == null || (this.AppConfig != null && this.AppConfig.SwitchToLatestDBSchemaVersion == true))
                                {
                                    eVersion = TormeVex.Quotation.QuoteRowSchemaVersions.Version4919;
                                }
                            }
                        }

                    }

                    return eVersion;
                });                

            }
        }

        public override CommonLibrary.Quotation.QuoteRowSchemaVersions GetQuoteSchemaVersion(string QuoteNumber)
        {
            // Resolves the number to an ID first, then reads the schema version. The two steps
            // make two separate lock and ExecuteWithRetry calls, so each step takes its own lock.
            return this.GetQuoteSchemaVersion(this.GetQuoteID(QuoteNumber));
        }

        /// <summary>
        /// Takes m_oLockObject and passes the connection, CommandTimeOut and the ID to
        /// RemoteDataAccessSQLStatic.GetQuoteIDFromLineItemMaster, returning its result.
        /// </summary>
        public Guid GetQuoteIDFromLineItemMaster(Guid LineItemMasterID)
        {
            lock (m_oLockObject)
            {
                return this.m_oRetry.ExecuteWithRetry(conn =>
                {
                    return RemoteDataAccessSQLStatic.GetQuoteIDFromLineItemMaster(conn, RemoteDataAccessSQL.CommandTimeOut, LineItemMasterID);
                });

            }
        }

        /// <summary>
        /// Follows line item to line item master to quote, inside the caller's connection and
        /// transaction, so it can run within a larger transaction. If nothing matches, Guid.Empty
        /// is returned; TOP 1 limits the result to a single row.
        /// </summary>
        public override Guid GetQuoteID(Guid LineItemID, SqlConnection conn, SqlTransaction trans)
        {
            Guid QuoteID = Guid.Empty;

            using (SqlCommand oCom = new SqlCommand("Select top 1 Quotes.QuoteID from Quotes inner join lineitemmaster on lineitemmaster.quoteid = quotes.quoteid inner join lineitems on lineitemmaster.lineitemmasterid = lineitems.lineitemmasterid where lineitems.lineitemid = @LineItemID", conn, trans))
            {
                oCom.CommandType = CommandType.Text;
                oCom.CommandTimeout = CommandTimeOut;
                oCom.Parameters.AddWithValue("@LineItemID", LineItemID);

                using (SqlDataReader reader = oCom.ExecuteReader())
                {
                    if (reader.Read())
                    {
                        QuoteID = (Guid)reader.GetGuid(0);
                    }
                }
            }

            return QuoteID;
        }
        public override Guid GetQuoteID(Guid LineItemID)
        {
            lock (m_oLockObject)
            {
                // Uses the ExecuteWithRetry overload that supplies both a connection and a
                // transaction, then delegates to the three-argument GetQuoteID.
                return this.m_oRetry.ExecuteWithRetry((conn, trans) =>
                {
                    return this.GetQuoteID(LineItemID, conn, trans);

                });                
            }
        }

        /// <summary>
        /// Looks up a quote by its number inside the caller's connection and transaction;
        /// Guid.Empty is returned when no quote has that number.
        /// </summary>
        public override Guid GetQuoteID(string QuoteNumber, SqlConnection conn, SqlTransaction trans)
        {
            Guid QuoteID = Guid.Empty;

            using (SqlCommand oCom = new SqlCommand("Select QuoteID from Quotes where QuoteNumber = @QuoteNumber", conn, trans))
            {
                // The parameter is declared as VarChar of size 50, so it is sent as varchar
                // instead of the nvarchar that AddWithValue would infer from a string.
                SqlParameter parameter = new SqlParameter("@QuoteNumber", System.Data.SqlDbType.VarChar, 50);
                parameter.Value = QuoteNumber;
                oCom.Parameters.Add(parameter);
                oCom.CommandType = CommandType.Text;
                oCom.CommandTimeout = CommandTimeOut;

                using (SqlDataReader reader = oCom.ExecuteReader())
                {
                    // Only the first row is read, so if several quotes share a number, only the
                    // first one returned is used.
                    if (reader.Read())
                    {
                        QuoteID = (Guid)reader.GetGuid(0);
                    }
                }
            }

            return QuoteID;
        }
        
        public override Guid GetQuoteID(string QuoteNumber)
        {
            lock (m_oLockObject)
            {
                // Takes m_oLockObject and gets both a connection and a transaction from
                // ExecuteWithRetry for the quote-number lookup.
                return this.m_oRetry.ExecuteWithRetry((conn, trans) =>
                {
                    return this.GetQuoteID(QuoteNumber, conn, trans);
                });
            }
        }

        #endregion
    }

}
