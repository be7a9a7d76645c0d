/*
 * Checks whether locally cached update files are complete, for database data, incremental database
 * updates and PK brand packages, and also reads the terminal-service settings, builds exclusion
 * lists and writes file entries for the local manifest. Each cache check follows the same path:
 * build a folder path under "\Braberen\", work out the expected chunk count and a file-name prefix
 * from a server call or an XML manifest, then ask m_oDataAccessModule whether the folder matches.
 * Messages from that check are collected in a temporary string list and copied into the caller's
 * AutoloaderServerSideUpdateRecordList as CacheValidation records. CheckCacheForPkDataNew tries
 * the unzipped cache, then the full zip cache, then the patch cache for each brand, and records
 * the outcome in the shared CachePKVersionsNeeded list, which decides the final answer.
 * IsUserInternal asks the data access module once and keeps the answer for every later call.
 */
using System;
using System.Xml;
using System.Security.Cryptography;
using System.IO;
using ZALDETIA.Autoloader;
using System.Diagnostics;
using System.Xml.Serialization;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Security;
using System.Reflection;
using System.Data.OleDb;
using System.Net.Mail;
using System.Threading;
using Ionic.Zip;
using System.Text.RegularExpressions;
using System.Management;
using System.DirectoryServices;
using Microsoft.Win32;
using ZALDETIA.Autoloader.Shared;

namespace ZALDETIA.AutoloaderLib
{
	public partial class AutoloaderLib
	{
		#region Utilities

		#region other methods


        /// <summary>
        /// Returns true only when the cache folder for one incremental version passes
        /// IsCacheDataValid. Example: database "Sales" with a path-derived extension, external
        /// user, table "Orders", version 5 gives
        /// "\Braberen\Sales&lt;ext&gt;\External\Orders\&lt;table guid&gt;\5" and the prefix
        /// "5.zip.". Messages go straight into the caller's string list through the ref parameter.
        /// </summary>
        private bool CheckCacheForSqlToAccessIncrementalUpdate(DBStruct DbDatabase, DBTable DbTable, bool InternalUser, SqlToAccessIncrementalUpdate IncrementalUpdate, ref List<string> cacheValidationErrors)
        {
            // With no chunks to look for, the method reports the cache as not present instead of
            // asking the data module, so a zero or negative count never counts as valid.
            if(IncrementalUpdate.ChunkCount <= 0)
            {
                return false;
            }
            
            // An empty database or table name drops its whole folder segment, so no empty folder
            // name is ever inserted. The extension comes from the provider type that DBFactory
            // derives from DBPath.
            string cachePath = "\\Braberen\\" + 
                               (string.IsNullOrEmpty(DbDatabase.DBName) ? string.Empty : DbDatabase.DBName + DBFactory.GetDbFileExtension(DBFactory.GetDataProviderType(DbDatabase.DBPath) , true) + "\\") + 
                               (InternalUser ? "Internal" : "External") + "\\" + 
                               (string.IsNullOrEmpty(DbTable.TableName) ? string.Empty : DbTable.TableName + "\\") + 
                               DbTable.GUID.ToString() + "\\" +
                               IncrementalUpdate.Version.ToString();
            // The prefix is the version followed by ".zip.", the same shape the manifest-based
            // checks get by cutting a chunk name after its last dot.
            string cacheFileFormat = IncrementalUpdate.Version.ToString() + ".zip.";

            // The version string is also passed as the last-attempted version.
            AutoloaderCacheCode val = m_oDataAccessModule.IsCacheDataValid(cachePath, cacheFileFormat, IncrementalUpdate.ChunkCount, IncrementalUpdate.Version.ToString(), null, ref cacheValidationErrors, false);

            // Any result code other than Valid, including partial or unknown states, is reported
            // as false.
            return val == AutoloaderCacheCode.Valid;
        }


		/// <summary>
		/// This will call into the method below(overloaded) and look for all tables for the corresponding
		/// database.  A null table is required for this logic.
		/// </summary>
        private bool CheckCacheForSqlToAccessData(DBStruct DbDatabase, bool InternalUser, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
		{			
            // The default table stands for the whole database. The overload takes its
            // database-level branch when the table GUID is Guid.Empty and uses DBVersion as the
            // version.
            bool val = CheckCacheForSqlToAccessData(DbDatabase, default(DBTable), InternalUser, ref cacheValidationErrors);
			// Only external users get per-table checks, and only after the database-level check
			// passed. For internal users the database-level result alone is returned.
			if (val && !InternalUser)
			{
				foreach (DBTable DbTable in DbDatabase.alTables)
				{
					// Tables with an empty GUID have no cache of their own and are skipped; they
					// do not affect the result.
					if (DbTable.GUID != Guid.Empty)
					{
                        val &= CheckCacheForSqlToAccessData(DbDatabase, DbTable, InternalUser, ref cacheValidationErrors);
					}

					// The first failing table ends the loop, so tables after it are not checked
					// and add no messages to the error list.
					if (!val)
					{
						break;
					}
				}
			}
			return val;
		}
		
		/// <summary>
		/// This method loops through a local cache and verifies that all files have been downloaded from the server.
		/// </summary>
        private bool CheckCacheForSqlToAccessData(DBStruct DbDatabase, DBTable DbTable ,bool InternalUser, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
		{
			//return value
			bool bRetVal = false;
			
		    //first construct the version based on table version data if a table exists.
		    string TablePath = DbTable.GUID == Guid.Empty ? DbDatabase.DBVersion : DbTable.NewVersion.ToString();
            // Filled by GetTotalFileChunkForSQLToAccess through ref; it is the number of chunks
            // the server says belong to this database or table version.
            int totalFileCount = 0;

            bool zipped;
            // The version sent is DBVersion for the database level or the table's NewVersion
            // otherwise. If this call does not return Success, the method returns false without
            // adding any message.
            AutoloaderReturnCode arc = GetTotalFileChunkForSQLToAccess(ref totalFileCount,
                                                                       DbDatabase.DBName,
                                                                       DbTable.TableName,
                                                                       InternalUser,
                                                                       DbTable.GUID,
                                                                       TablePath,
                                                                       out zipped);

		    // Unlike the incremental check, the folder built here ends at the table GUID with no
		    // version folder. The version is passed separately as TablePath. Example prefixes:
		    // "Sales.Orders.zip." for a table, "Sales.zip." for the database level.
		    if (arc == AutoloaderReturnCode.Success)
		    {
		        //Get the cache path we'll need to look into
                string CachePath = "\\Braberen\\" +
                                   (string.IsNullOrEmpty(DbDatabase.DBName) ? string.Empty : DbDatabase.DBName + DBFactory.GetDbFileExtension(DBFactory.GetDataProviderType(DbDatabase.DBPath), true) + "\\") +
                                   (InternalUser ? "Internal" : "External") + "\\" +
                                   (string.IsNullOrEmpty(DbTable.TableName) ? string.Empty : DbTable.TableName + "\\") +
                                   DbTable.GUID.ToString();

		        //Get the cache file format we'll need to look for.  It's standard across all tables in Sql To Access
                string cacheFileFormat = (DbDatabase.DBName ?? string.Empty) + (string.IsNullOrEmpty(DbTable.TableName) ? string.Empty : "." + DbTable.TableName) + ".zip.";

                // IsCacheDataValid reports through a plain List<string>, so messages are gathered
                // here and converted into update records below.
                List<string> cacheValidationErrors253 = new List<string>();

		        //invoke the AutoloaderLib method to check the cache.
                bool bIsValid = m_oDataAccessModule.IsCacheDataValid(CachePath, cacheFileFormat, totalFileCount, TablePath, null, ref cacheValidationErrors253, false) == AutoloaderCacheCode.Valid;

		        //if it's valid, set the return value.
		        if (bIsValid)
		        {
		            // bRetVal stays false for every other result code, and for a failed
		            // chunk-count lookup.
		            bRetVal = true;
		        }

                // Messages are copied even when the cache proved valid, so the record list can
                // hold warnings from a passing check. A null record list means the messages are
                // dropped.
                if (cacheValidationErrors != null && cacheValidationErrors253.Count > 0)
                {
                    foreach (String Error in cacheValidationErrors253)
                    {
                        // A record of type CacheValidation is fetched for each message, and
                        // RecordUpdateError attaches that message to it.
                        AutoloaderServerSideUpdateRecord AutoloaderErrorRecord = cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(UpdateTypes.CacheValidation));
                        cacheValidationErrors.RecordUpdateError(AutoloaderErrorRecord, Error);
                    }
                }
		    }
			
			return bRetVal;
		}

        /// <summary>
        /// Example: PK 12, path "Cfg", brand "BrandA" gives "\Braberen\Cfg\pk12\BrandA". With no
        /// brand the result ends at "pk12".
        /// </summary>
        private string GetBrandCachePath(int PKVersion, string BrandName, string ConfiguratorPath)
        {
            // These three builders produce the same layouts that the validation methods below
            // build inline, so a change to the folder scheme has to be made in both places.
            string CachePath = string.Empty;

            //build the disk path
            CachePath = "\\Braberen\\" + ConfiguratorPath + "\\pk" + PKVersion.ToString();
            if (!string.IsNullOrEmpty(BrandName))
            {
                CachePath += "\\" + BrandName;
            }
            return CachePath;
        }

        /// <summary>
        /// This is the same layout with ".unzipped" after the version:
        /// "\Braberen\Cfg\pk12.unzipped\BrandA".
        /// </summary>
        private string GetBrandCacheUnzippedPath(int PKVersion, string BrandName, string ConfiguratorPath)
        {
            string CachePath = string.Empty;

            //build the disk path
            CachePath = "\\Braberen\\" + ConfiguratorPath + "\\pk" + PKVersion.ToString() + ".unzipped";
            if (!string.IsNullOrEmpty(BrandName))
            {
                CachePath += "\\" + BrandName;
            }
            return CachePath;
        }

        /// <summary>
        /// This is the same layout with ".patch" after the version:
        /// "\Braberen\Cfg\pk12.patch\BrandA".
        /// </summary>
        private string GetBrandCachePatchPath(int PKVersion, string BrandName, string ConfiguratorPath)
        {
            string CachePath = string.Empty;

            //build the disk path
            CachePath = "\\Braberen\\" + ConfiguratorPath + "\\pk" + PKVersion.ToString() + ".patch";
            if (!string.IsNullOrEmpty(BrandName))
            {
                CachePath += "\\" + BrandName;
            }
            return CachePath;
        }

        /// <summary>
        /// Checks the zip cache of a PK version and of every version it depends on, and returns
        /// false as soon as a brand lookup, a manifest fetch or a cache check fails. If
        /// GetAllRelatedVersions3 fails, the result is false with nothing checked. A version found
        /// locally by IsPKExist, or any version when CheckCacheEvenIfPresentOnLocalMachine is true,
        /// is passed over without touching the cache.
        /// </summary>
        private bool CheckCacheForPkData(int PKVersion, int ConfiguratorVersion, string ConfiguratorPath, Guid UserID, bool CheckCacheEvenIfPresentOnLocalMachine)
        {
            bool bVersionIsInvalid = false;
            bool bRetVal = false;
            PKBrandDependenciesList PKDependencies;
            List<int> installedPKs = null;
            if (GetAllRelatedVersions3(new int[] { PKVersion }, out PKDependencies, false))
            {
                // The dependency list may not contain the requested version itself, so an entry
                // for it is added and the loop below always visits it.
                if (PKDependencies.GetPKBrandDependencies(PKVersion) == null)
                {
                    PKBrandDependencies newPKBrandDependency = new PKBrandDependencies(PKVersion);
                    PKDependencies.Add(newPKBrandDependency);
                }

                foreach (PKBrandDependencies PKBrandDependency in PKDependencies)
                {
                    // Each pass checks one version from the dependency list, the requested one
                    // included. The brand list, folder names and manifest are all fetched for that
                    // version.
                    int inCheckHistoryPKVersion = PKBrandDependency.PKVersion;
                    BrandVersionList allPkBrands = new BrandVersionList();
                    bRetVal = GetBrandVersions(ref allPkBrands, this.ConfiguratorID, inCheckHistoryPKVersion, UserID);
                    if (!bRetVal)
                    {
                        break;
                    }
                    // For the requested version no installed-brand filter is used. For a
                    // dependency version, only the brand IDs listed in its dependency record are
                    // taken into account.
                    if (inCheckHistoryPKVersion == PKVersion)
                    {
                        installedPKs = null;
                    }
                    else
                    {
                        installedPKs = PKDependencies.GetPKBrandDependencies(inCheckHistoryPKVersion).Brands;
                    }
                    BrandVersionList localPkBrandPKs = null;
                    // IsPKExist also returns the brands it found locally. When it returns a list,
                    // that list replaces the dependency record's brand IDs as the filter below.
                    if (!IsPKExist(ConfiguratorPath, PKVersion, allPkBrands, out localPkBrandPKs, installedPKs))
                    {
                        if (!CheckCacheEvenIfPresentOnLocalMachine)
                        {
                            int totalFileCount = 0;
                            string pkManifestData = string.Empty;
                            string cachePath = string.Empty;
                            string cacheFileFormat = string.Empty;
                            string lastAttempedVersion = string.Empty;

                            //Editor mode Cache check
                            List<int> installedBrands = null;

                            if (localPkBrandPKs == null)
                            {
                                installedBrands = installedPKs;
                            }
                            else
                            {
                                installedBrands = new List<int>();
                                foreach (BrandVersion brandVersion in localPkBrandPKs)
                                {
                                    installedBrands.Add(brandVersion.BrandID);
                                }
                            }

                            // The second argument tells GetAccessibleBrandVersions whether a brand
                            // filter exists at all. A null filter lets it use its unfiltered path.
                            foreach (BrandVersion brand in GetAccessibleBrandVersions(allPkBrands, installedBrands != null, installedBrands))
                            {
                                // Only brands whose package version equals the version being
                                // checked are validated; other brands in the list are left out.
                                if (brand.BrandPKVersion == inCheckHistoryPKVersion)//changed from PKVersion to inCheckHistoryPKVersion
                                {
                                    pkManifestData = string.Empty;								
                                    string mappedDriveLetter = "\\Braberen\\" + ConfiguratorPath;
                                    string UnzippedManifestData;
                                    string zippedManifestData;
                                    string ManualUnzippedManifestData;
                                    string patchManifestData;
                                    // Only the ref manifest string is used here; the out manifests
                                    // are ignored. A failed fetch leaves bRetVal false, which also
                                    // ends the outer loop below.
                                    bRetVal = GetZippedPKManifest(ref pkManifestData, ConfiguratorVersion, inCheckHistoryPKVersion, brand.BrandName, out UnzippedManifestData, out zippedManifestData, mappedDriveLetter, out ManualUnzippedManifestData, out patchManifestData); //changed PkVersion to inCheckHistoryPKVersion
                                    if (!bRetVal)
                                    {
                                        break;
                                    }
                                    //get the total file count on the server.
                                    totalFileCount = 0;
                                    cacheFileFormat = string.Empty;

                                    XmlDocument xmlDoc = new XmlDocument();
                                    // With no resolver set, the manifest is parsed without loading
                                    // any external DTD or entity.
                                    xmlDoc.XmlResolver = null;
                                    xmlDoc.LoadXml(pkManifestData);
                                    if (xmlDoc.DocumentElement != null)
                                    {
                                        // Each "file" child of the root counts as one expected
                                        // chunk. The first file's name is kept to derive the
                                        // prefix that the other chunk names share.
                                        XmlNodeList nodeList = xmlDoc.DocumentElement.SelectNodes("file");
                                        if (nodeList != null && nodeList.Count > 0)
                                        {
                                            totalFileCount = nodeList.Count;

                                            XmlNode attribute1 = nodeList[0].Attributes.GetNamedItem("name");

                                            if (attribute1 != null)
                                            {
                                                cacheFileFormat = attribute1.Value;
                                            }
                                        }
                                    }
                                    
                                    //didn't attempt to validate cache because GetTotalFileChunk didn't succeed, but not
                                    //bad enough to return out
                                    if (totalFileCount > 0)
                                    {
                                        //strip out everything except the chunk #.zip 


                                        cacheFileFormat = cacheFileFormat.Substring(cacheFileFormat.LastIndexOf("\\") + 1);
                                        // The folder part is cut away, then everything after the
                                        // last dot. Example: "pk12\BrandA\pk12.zip.003" becomes
                                        // "pk12.zip.003" and then "pk12.zip.". A name with no dot
                                        // gives an empty prefix.
                                        cacheFileFormat = cacheFileFormat.Substring(0, cacheFileFormat.LastIndexOf(".") + 1);

                                        cachePath = "\\Braberen\\" + ConfiguratorPath + "\\pk" + inCheckHistoryPKVersion.ToString();//changed PkVersion to inCheckHistoryPKVersion
                                        if (!string.IsNullOrEmpty(brand.BrandName))
                                        {
                                            cachePath += "\\" + brand.BrandName;
                                        }

                                        if (!string.IsNullOrEmpty(brand.BrandName))
                                        {
                                            // Named brands pass "-1" as the last-attempted
                                            // version. The unnamed base brand passes the PK
                                            // version number itself.
                                            lastAttempedVersion = "-1";
                                        }
                                        else
                                        {
                                            lastAttempedVersion = inCheckHistoryPKVersion.ToString(); ;//changed PkVersion to inCheckHistoryPKVersion
                                        }

                                        //17.00.05 - TFS 350 - Validate PK Cache
                                        List<string> vecCacheValidationErrors254 = new List<string>();
                                        
                                        // A manifest with no file nodes skips this call and leaves
                                        // bVersionIsInvalid unchanged.
                                        bVersionIsInvalid = m_oDataAccessModule.IsCacheDataValid(cachePath, cacheFileFormat, totalFileCount, lastAttempedVersion, null,
                                                                                                 ref vecCacheValidationErrors254, false) != AutoloaderCacheCode.Valid;

                                    }
                                }
                            }

                            // Stop checking further versions once a lookup failed or a cache check
                            // reported the cache invalid.
                            if (!bRetVal || bVersionIsInvalid)
                            {
                                break;
                            }                            
                        }
                    }
                }
            }
            // True only when every lookup succeeded and the last cache check run did not report
            // the cache invalid.
            return bRetVal && !bVersionIsInvalid;
        }

        /// <summary>
        /// Works out, for each brand of a PK version and its dependencies, which local cache can
        /// supply it: unzipped, full zip, or patch. A patch counts only if the base version named
        /// by BinaryDiffVersion can be found too. Each outcome is appended to the member list
        /// CachePKVersionsNeeded, which recursive calls share. AreAllCacheVersionsLocated over that
        /// list decides the final answer. BrandIDToCheck of -1 checks all brands; any other value
        /// checks only that brand.
        /// </summary>
        private bool CheckCacheForPkDataNew(int PKVersion, int ConfiguratorVersion, string ConfiguratorPath, Guid UserID, bool CheckCacheEvenIfPresentOnLocalMachine, int BrandIDToCheck, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            bool bVersionIsValid = false;
            bool bRetVal = false;

            // The list is created on first use and not cleared here, so entries from earlier calls
            // and from recursion stay in it and count in the final check.
            if (CachePKVersionsNeeded == null)
            {
                CachePKVersionsNeeded = new CachePKVersionList();
            }
            PKBrandDependenciesList PKDependencies;
            if (GetAllRelatedVersions3(new int[] { PKVersion }, out PKDependencies, false))
            {
                if (PKDependencies.GetPKBrandDependencies(PKVersion) == null)
                {
                    PKBrandDependencies newPKBrandDependency = new PKBrandDependencies(PKVersion);
                    PKDependencies.Add(newPKBrandDependency);
                }

                // Each pass handles one version from the dependency list, the requested version
                // included, which was added above if it was missing.
                foreach (PKBrandDependencies PKBrandDependency in PKDependencies)
                {
                    int inCheckHistoryPKVersion = PKBrandDependency.PKVersion;
                    BrandVersionList allPkBrands = new BrandVersionList();
                    bRetVal = GetBrandVersions(ref allPkBrands, this.ConfiguratorID, inCheckHistoryPKVersion, UserID);
                    if (!bRetVal)
                    {
                        break;
                    }

                    List<int> installedPKs = null;
                    // The requested version is checked without a brand filter. A dependency
                    // version is limited to the brand IDs its dependency record lists.
                    if (inCheckHistoryPKVersion == PKVersion)
                    {
                        installedPKs = null;
                    }
                    else
                    {
                        installedPKs = PKDependencies.GetPKBrandDependencies(inCheckHistoryPKVersion).Brands;
                    }

                    //17.00.05 - TFS 350 - Validate PK Cache
                    BrandVersionList localPkBrandPKs = null;
                    // A version already present locally, or any version when
                    // CheckCacheEvenIfPresentOnLocalMachine is true, is treated as valid and adds
                    // no entries to CachePKVersionsNeeded.
                    if (IsPKExist(ConfiguratorPath, PKVersion, allPkBrands, out localPkBrandPKs, installedPKs) || CheckCacheEvenIfPresentOnLocalMachine)
                    {
                        bVersionIsValid = true;
                    }
                    else
                    {
                        List<int> installedBrands = null;

                        // When IsPKExist returns the locally found brands, their IDs replace the
                        // dependency record's list as the filter passed to
                        // GetAccessibleBrandVersions.
                        if (localPkBrandPKs == null)
                        {
                            installedBrands = installedPKs;
                        }
                        else
                        {
                            installedBrands = new List<int>();
                            foreach (BrandVersion brandVersion in localPkBrandPKs)
                            {
                                installedBrands.Add(brandVersion.BrandID);
                            }
                        }

                        // These are the names of the version's named brands. They are passed as
                        // names to skip when the unzipped cache is checked, and
                        // ValidateUnzippedBrandCache keeps the list only for the unnamed base
                        // brand.
                        List<string> VendorBrands = new List<string>();
                        foreach (BrandVersion vendorBrand in allPkBrands)
                        {
                            if (vendorBrand.BrandName != string.Empty)
                            {
                                VendorBrands.Add(vendorBrand.BrandName);
                            }
                        }

                        // Starting at true lets a version with no matching brand pass this step
                        // without any check.
                        bVersionIsValid = true;
                        foreach (BrandVersion brand in GetAccessibleBrandVersions(allPkBrands, installedBrands != null, installedBrands))
                        {
                            if (BrandIDToCheck == -1 || brand.BrandID == BrandIDToCheck)
                            {
                                // Only brands whose package version equals their own PKVersion are
                                // checked and recorded; brands pointing at another package version
                                // are skipped here.
                                if (brand.BrandPKVersion == brand.PKVersion)
                                {
                                    // One entry per checked brand. PKLocation is set before each
                                    // attempt, so after the chain it names the cache that passed,
                                    // or None when none did.
                                    CachePKVersion Cache = new CachePKVersion();
                                    Cache.BrandVersionInfo = brand.Clone();
                                    Cache.PKLocation = PKCacheLocationType.FullPKCache;
                                    // The order matters: unzipped first, then the full zip cache,
                                    // then the patch cache. Each later check runs only if the
                                    // earlier one failed, and every failed attempt may add
                                    // messages to cacheValidationErrors.
                                    bVersionIsValid = ValidateUnzippedBrandCache(brand, inCheckHistoryPKVersion, ConfiguratorVersion, ConfiguratorPath, VendorBrands, ref cacheValidationErrors);
                                    if (!bVersionIsValid)
                                    {
                                        Cache.PKLocation = PKCacheLocationType.FullPKZipCache;
                                        bVersionIsValid = ValidateBrandCache(brand, inCheckHistoryPKVersion, ConfiguratorVersion, ConfiguratorPath, false, ref cacheValidationErrors);
                                    }
                                    if (!bVersionIsValid)
                                    {
                                        Cache.PKLocation = PKCacheLocationType.PatchCache;
                                        bVersionIsValid = ValidateBrandCache(brand, inCheckHistoryPKVersion, ConfiguratorVersion, ConfiguratorPath, true, ref cacheValidationErrors);
                                        if (bVersionIsValid)
                                        {
                                            // A patch is usable only if its base version is also
                                            // available. The recursive call checks that base for
                                            // the same brand ID, always runs the cache checks, and
                                            // adds the base entries to the shared list. Example:
                                            // brand 7 at PK 12 patched from PK 11 adds entries for
                                            // PK 12 and PK 11.
                                            bVersionIsValid = CheckCacheForPkDataNew(brand.BinaryDiffVersion, ConfiguratorVersion, ConfiguratorPath, UserID, false, brand.BrandID, ref cacheValidationErrors);
                                        }
                                        if(!bVersionIsValid)
                                        {
                                            Cache.PKLocation = PKCacheLocationType.None;
                                        }
                                    }
                                    // The entry is added even when PKLocation is None, so
                                    // AreAllCacheVersionsLocated can see and report the missing
                                    // brand.
                                    CachePKVersionsNeeded.Add(Cache);
                                }
                            }
                        }


                        // bRetVal false means the brand lookup failed. bVersionIsValid false means
                        // the brand checked last in this version found no usable cache.
                        if (!bRetVal || !bVersionIsValid)
                        {
                            break;
                        }
                    }
                }
            }

            // This replaces the loop's result. The answer depends on every entry in
            // CachePKVersionsNeeded, including entries added by recursive calls and earlier calls.
            // It is evaluated even when the brand lookup failed.
            bVersionIsValid = CachePKVersionsNeeded.AreAllCacheVersionsLocated(ref cacheValidationErrors);

            if (bRetVal && bVersionIsValid)
            {
                return true;
            } else
            {
                return false;
            }   
        }

        /// <summary>
        /// Checks one brand's zip cache, full or patch depending on bCheckPatchFiles, and returns
        /// false without checking when the brand's package version differs from PKVersion or the
        /// manifests cannot be fetched. The manifests are fetched once and shared by both attempts
        /// below.
        /// </summary>
        private bool ValidateBrandCache(BrandVersion Brand, int PKVersion, int ConfiguratorVersion, string ConfiguratorPath, bool bCheckPatchFiles, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {

            //Verify unzipped cache

            bool bRetVal = true;
            string zippedManifestData = string.Empty;
            string manualUnzippedManifestData = string.Empty;
            string cacheFormat = string.Empty;
            string ManualPatchManifestData = string.Empty;
            string PatchManifestData = string.Empty;
            String MappedDriveLetter = "\\Braberen\\" + ConfiguratorPath;

            //Set the brand to check
            if (Brand.BrandPKVersion != PKVersion) return false;

            //Get the manifests to verify
            if (!GetZippedPKManifest(ref cacheFormat, ConfiguratorVersion, PKVersion, Brand.BrandName, out zippedManifestData, out manualUnzippedManifestData, MappedDriveLetter, out ManualPatchManifestData, out PatchManifestData, ref cacheValidationErrors)) return false;

            // The manual-file cache is tried first and the regular cache only if it fails. The
            // four manifest strings are passed by position, so their order here must match the
            // order the overload below expects.
            bRetVal = ValidateBrandCache(Brand, PKVersion, ConfiguratorVersion, ConfiguratorPath, bCheckPatchFiles, ref cacheValidationErrors,
                                         true, PatchManifestData, zippedManifestData, ManualPatchManifestData, cacheFormat);

            if (!bRetVal)
            {
                bRetVal = ValidateBrandCache(Brand, PKVersion, ConfiguratorVersion, ConfiguratorPath, bCheckPatchFiles, ref cacheValidationErrors,
                             false, PatchManifestData, zippedManifestData, ManualPatchManifestData, cacheFormat);
            }

            return bRetVal;
        }

        /// <summary>
        /// Picks the manifest that matches the patch and manual flags, counts its file nodes,
        /// builds the matching cache folder and asks IsCacheDataValid whether the chunks are there.
        /// A manifest with no file nodes returns false without calling the data module and without
        /// recording messages.
        /// </summary>
        private bool ValidateBrandCache(BrandVersion Brand, int PKVersion, int ConfiguratorVersion, string ConfiguratorPath, bool bCheckPatchFiles, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors, 
                                       bool bHandleManualFiles, string sPKManualPatchManifest, string sPatchManifest, string sPKManualManifest, string sPkManifest)
        {

            bool bRetVal = false;
            string cacheFileFormat = string.Empty;
            int totalFileCount = 0;
            long? fileChunkSize = null;
            bool bValidateSize = true;

            //Get chunk information
            if (bCheckPatchFiles)
            {
                if (bHandleManualFiles)
                {
                    // Together the two flags select one of four manifests: manual patch, patch,
                    // manual, or the regular manifest.
                    totalFileCount = GetManifestFileCount(sPKManualPatchManifest, out cacheFileFormat, out fileChunkSize);
                }
                else
                {
                    totalFileCount = GetManifestFileCount(sPatchManifest, out cacheFileFormat, out fileChunkSize);
                }
            }
            else if (bHandleManualFiles)
            {
                totalFileCount = GetManifestFileCount(sPKManualManifest, out cacheFileFormat, out fileChunkSize);
            }
            else
            {
                totalFileCount = GetManifestFileCount(sPkManifest, out cacheFileFormat, out fileChunkSize);
            }

            //Validate
            if (totalFileCount > 0)
            {
                cacheFileFormat = cacheFileFormat.Substring(cacheFileFormat.LastIndexOf("\\") + 1);
                // The prefix comes from the first file name, as in CheckCacheForPkData. Example:
                // "pk12.patch\pk12.zip.001" becomes "pk12.zip.".
                cacheFileFormat = cacheFileFormat.Substring(0, cacheFileFormat.LastIndexOf(".") + 1);

                // Folder suffixes stack in this order. Example: PK 12, patch and manual, brand
                // "BrandA", path "Cfg" gives "\Braberen\Cfg\pk12.patch.manual\BrandA".
                string cachePath = "\\Braberen\\" + ConfiguratorPath + "\\pk" + PKVersion.ToString();
                if (bCheckPatchFiles)
                {
                    cachePath += ".patch";
                }
                if (bHandleManualFiles)
                {
                    cachePath += ".manual";
                }
                if (!string.IsNullOrEmpty(Brand.BrandName))
                {
                    cachePath += "\\" + Brand.BrandName;
                }

                string lastAttempedVersion;
                // Named brands pass "-1" as the last-attempted version; the unnamed base brand
                // passes the PK version.
                if (!string.IsNullOrEmpty(Brand.BrandName))
                {
                    lastAttempedVersion = "-1";
                }
                else
                {
                    lastAttempedVersion = PKVersion.ToString();
                }

                // Size checks are turned off for manual files and when the cache role is
                // UpdateFromCacheOnly. Otherwise the summed manifest size is passed, which may be
                // null when size validation is disabled in GetManifestFileCount.
                if (bHandleManualFiles || CacheRole.Equals(CacheRoles.UpdateFromCacheOnly))
                {
                    bValidateSize = false;
                }
                else
                {
                    bValidateSize = true;
                }

                //Process Cache Requests
                List<string> vecCacheValidationErrors254 = new List<string>();

                //17.00.05 - TFS 350 - Validate PK Cache
                AutoloaderCacheCode acStatus = m_oDataAccessModule.IsCacheDataValid(cachePath, cacheFileFormat, totalFileCount, lastAttempedVersion, fileChunkSize,
                                                                             ref vecCacheValidationErrors254, false, bValidateSize);
                
                // Every other result code leaves bRetVal false.
                if (acStatus == AutoloaderCacheCode.Valid)
                {
                    bRetVal = true;
                }

                // Messages are recorded even when the cache is valid, and they are dropped when
                // the record list is null.
                if (cacheValidationErrors != null && vecCacheValidationErrors254.Count > 0)
                {
                    foreach (String Error in vecCacheValidationErrors254)
                    {
                        AutoloaderServerSideUpdateRecord AutoloaderErrorRecord = cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(UpdateTypes.CacheValidation));
                        // Each record is tagged with the PK version and brand name so the failing
                        // brand can be identified.
                        AutoloaderErrorRecord.PKVersion = PKVersion;
                        AutoloaderErrorRecord.PKBrands = Brand.BrandName;
                        cacheValidationErrors.RecordUpdateError(AutoloaderErrorRecord, Error);
                    }
                }
            }
            return bRetVal;
        }

        /// <summary>
        /// Checks the extracted cache folder "pk&lt;version&gt;.unzipped" for one brand. The
        /// manifest is fetched only when UsePKPatchFiles is set. Without it the unzipped manifest
        /// stays empty and the method returns false, so the caller moves on to the zip checks.
        /// </summary>
        private bool ValidateUnzippedBrandCache(BrandVersion Brand, int PKVersion, int ConfiguratorVersion, string ConfiguratorPath, List<string> BrandNamesToSkip, ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            bool bRetVal = false;
            string zippedManifestData = string.Empty;
            string unzippedManifestData = string.Empty;
            string cacheFileFormat = string.Empty;
            int totalFileCount = 0;
            long? fileChunkSize = null;
            string ManualPatchManifestData = string.Empty;
            string PatchManifestData = string.Empty;

            // Named brands check only their own folder and need no skip list. The base brand keeps
            // it so the named brands' subfolders are not counted as its files. A null name is not
            // equal to string.Empty, so it also keeps the list.
            if (Brand.BrandName != string.Empty)
                BrandNamesToSkip = null;

            //Set the brand to check
            if (Brand.BrandPKVersion != PKVersion) return false;
            String MappedDriveLetter = "\\Braberen\\" + ConfiguratorPath;

            //Get the manifests to verify
            if (UsePKPatchFiles)
            {
                if (!GetZippedPKManifest(ref cacheFileFormat, ConfiguratorVersion, PKVersion, Brand.BrandName, out zippedManifestData, out unzippedManifestData, MappedDriveLetter, out ManualPatchManifestData, out PatchManifestData, ref cacheValidationErrors)) return false;   
            }

            // Only the count and total size are used from the manifest. The prefix is cleared
            // below because the unzipped check takes no file-name pattern.
            if (unzippedManifestData != string.Empty)
            {
                totalFileCount = GetManifestFileCount(unzippedManifestData, out cacheFileFormat, out fileChunkSize);
                if (totalFileCount > 0)
                {
                    cacheFileFormat = string.Empty;

                    string cachePath = "\\Braberen\\" + ConfiguratorPath + "\\pk" + PKVersion.ToString() + ".unzipped";
                    if (!string.IsNullOrEmpty(Brand.BrandName))
                    {
                        cachePath += "\\" + Brand.BrandName;
                    }

                    //17.00.05 - TFS 350 - Validate PK Cache
                    List<string> vecCacheValidationErrors255 = new List<string>();
                    // Unlike the zip checks, this call takes a file count, an optional total size
                    // and the brand folders to skip.
                    AutoloaderCacheCode acStatus = m_oDataAccessModule.IsUnzippedCacheDataValid(cachePath, totalFileCount, BrandNamesToSkip, fileChunkSize, ref vecCacheValidationErrors255);
                    if (acStatus == AutoloaderCacheCode.Valid)
                        bRetVal = true;

                    // Messages are copied whether or not the check passed, tagged with the PK
                    // version and brand name.
                    if (cacheValidationErrors != null && vecCacheValidationErrors255.Count > 0)
                    {
                        foreach (String Error in vecCacheValidationErrors255)
                        {
                            AutoloaderServerSideUpdateRecord AutoloaderErrorRecord = cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(UpdateTypes.CacheValidation));
                            AutoloaderErrorRecord.PKVersion = PKVersion;
                            AutoloaderErrorRecord.PKBrands = Brand.BrandName;
                            cacheValidationErrors.RecordUpdateError(AutoloaderErrorRecord, Error);
                        }
                    }
                }
            }
            return bRetVal;
        }

        /// <summary>
        /// Returns the number of "file" children of the manifest root. It also gives back the first
        /// file's name as the cache file format and, when DoValidateCacheTotalFileSize is on, the
        /// sum of all filesize attributes. An empty manifest returns 0 with an empty format and a
        /// null size.
        /// </summary>
        private int GetManifestFileCount(string sManifestFileData, out string CacheFileFormat, out long? fileChunkSize)
        {
            int totalFileCount = 0;
            CacheFileFormat = string.Empty;
            fileChunkSize = null;

            if (sManifestFileData != string.Empty)
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.XmlResolver = null;
                xmlDoc.LoadXml(sManifestFileData);
                if (xmlDoc.DocumentElement != null)
                {
                    XmlNodeList nodeList = xmlDoc.DocumentElement.SelectNodes("file");
                    if (nodeList != null && nodeList.Count > 0)
                    {
                        totalFileCount = nodeList.Count;

                        // Only the first file's name is read; callers cut it down to the prefix
                        // that all chunk names share.
                        XmlNode attribute1 = nodeList[0].Attributes.GetNamedItem("name");

                        if (attribute1 != null)
                        {
                            CacheFileFormat = attribute1.Value;
                        }

                        // With size validation off, fileChunkSize stays null and callers skip the
                        // size comparison. With it on, every file node needs a numeric filesize
                        // attribute, otherwise the lookup or long.Parse throws. Example: sizes 100
                        // and 250 give 350.
                        if (DoValidateCacheTotalFileSize())
                        {
                            foreach(XmlNode fileNode in nodeList)
                            {
                                if(fileChunkSize.HasValue)
                                {
                                    fileChunkSize = fileChunkSize + long.Parse(fileNode.Attributes["filesize"].Value);
                                }
                                else
                                {
                                    fileChunkSize = long.Parse(fileNode.Attributes["filesize"].Value);
                                }
                            }
                        }

                    }
                }
            }
            return totalFileCount;
        }

        /// <summary>
        /// Returns an empty string when the manifest text looks like well-formed XML, otherwise a
        /// message naming the manifest kind and file. Example: a patch manifest "a.xml" holding
        /// only spaces gives "The patch pk manifest file a.xml is corrupt. The file was empty."
        /// </summary>
        private string CheckPKManifestCorruption(string pkManifest, string name, PKManifestFileType type)
        {
            string retVal = string.Empty;

    
            
            // Manifest kinds not listed below keep the plain "The " prefix.
            string description = "The ";
            if (type == PKManifestFileType.PatchFiles)
            {
                description = "The patch ";
            }
            else if (type == PKManifestFileType.UnzippedFiles)
            {
                description = "The unzipped ";
            }
            else if (type == PKManifestFileType.Manual)
            {
                description = "The manual ";
            }
            else if (type == PKManifestFileType.PatchManual)
            {
                description = "The manual patch ";
            }
            description += "pk manifest file " + name + " is corrupt. ";

            // The cheap checks run first: blank after trimming, first character, last character. A
            // full parse runs only when all three pass. Only XmlException is caught, so pkManifest
            // must not be null.
            try
            {
                //xml format verification
                string trimmedString = pkManifest.Trim();

                if (string.IsNullOrEmpty(trimmedString))
                {
                    retVal = description + "The file was empty.";
                }
                else if (!trimmedString.StartsWith("<"))
                {
                    retVal = description + "It does not begin with \"<\".";
                }
                else if (!trimmedString.EndsWith(">"))
                {
                    retVal = description + "It does not end with \">\".";
                }
                else
                {
                    //Loading the xml tests for all open/close tags
                    XmlDocument xmlDoc = new XmlDocument();
                    xmlDoc.XmlResolver = null;
                    xmlDoc.LoadXml(pkManifest);
                }

            }
            catch (XmlException xmlex)
            {
                // The parser's message and stack trace are put into the returned text and not
                // rethrown.
                retVal = description + "The following error occurred: " + xmlex.Message + Environment.NewLine + xmlex.StackTrace;
            }

            return retVal;
        }

        /// <summary>
        /// Returns true only when every named file in the manifest exists under sCacheFilePath, and
        /// stops at the first missing one. File nodes without a name attribute are ignored, and a
        /// manifest with no file nodes returns true.
        /// </summary>
        private bool ValidateManifestFiles(string sManifestFileData, string sCacheFilePath)
        {
            bool bRetVal = true;

            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(sManifestFileData);
            if (xmlDoc.DocumentElement != null)
            {
                XmlNodeList nodeList = xmlDoc.DocumentElement.SelectNodes("file");
                if (nodeList != null)
                {
                    foreach (XmlNode file in nodeList)
                    {
                        XmlNode attribute1 = file.Attributes.GetNamedItem("name");
                        if (attribute1 != null)
                        {
                            string FilePath = sCacheFilePath + "\\" + attribute1.Value;
                            FileInfo oFile = new FileInfo(FilePath);
                            if (!oFile.Exists)
                            {
                                bRetVal = false;
                                break;
                            }
                        }
                    }
                }
            }


            return bRetVal;
        }

		#endregion //other methods

		#endregion

        #region Local Manifest

        /// <summary>
        /// Parses the Terminal Service Paths config file.  This will load variables into memory
        /// that set where the databases live for the xml file copies.
        /// </summary>
        private void ParseTerminalServicePathsConfig()
        {
            //load the location of the config file
            String ConfigPath = typeof(AutoloaderLib).Assembly.Location;
            // The directory of the loaded assembly is the base, and TerminalServerPathsConfig is
            // appended by plain concatenation, so it has to carry its own leading separator.
            ConfigPath = Path.GetDirectoryName(ConfigPath);//get the service directory path
            ConfigPath += TerminalServerPathsConfig;//set the full path to the file

            //if the file exists, load the config, otherwise we will use defaults.
            if (File.Exists(ConfigPath))
            {
                XmlDocument doc = new XmlDocument();
                doc.XmlResolver = null;
                // A missing file leaves all fields at their current values. Element names are
                // compared lowercased and trimmed, unknown elements are ignored, and a repeated
                // element overwrites the earlier value.
                doc.Load(ConfigPath); //load the document for processing

                XmlNode FileRoot = doc.DocumentElement;//set the root XML node
                foreach (XmlNode Child in FileRoot.ChildNodes) //loop through all node structure
                {
                    if (Child.Name.ToLower().Trim() == "tsdatabasepath") //if this is a tsdatabasepath node
                    {
                        //set the Database Directory
                        this.m_sTerminalServerDatabaseDirectory = Child.InnerText;

                        //if USERNAME environment var exists, extend to call it
                        String UserName = System.Environment.GetEnvironmentVariable("USERNAME");
                        // Each Windows user gets a separate database folder under the configured
                        // path when USERNAME is set.
                        if (UserName != null && UserName.Length > 0)
                        {
                            this.m_sTerminalServerDatabaseDirectory = Path.Combine(this.m_sTerminalServerDatabaseDirectory, UserName);
                        }

                        //make sure we're not ending in \\
                        if (this.m_sTerminalServerDatabaseDirectory.EndsWith("\\"))
                        {
                            // Removes a single trailing backslash. Example: "D:\TS\" becomes
                            // "D:\TS". This can only apply when no user name was appended.
                            this.m_sTerminalServerDatabaseDirectory = this.m_sTerminalServerDatabaseDirectory.Substring(0, this.m_sTerminalServerDatabaseDirectory.LastIndexOf("\\"));
                        }

                    }
                    else if (Child.Name.ToLower().Trim() == "portfilespath")
                    {
                        this.m_sPortsFileDirectory = Child.InnerText;
                    }
                    else if (Child.Name.ToLower().Trim() == "minutesfromwarningtoshutdown")
                    {
                        // TryParse sets the out field to its default on failure, so an unparsable
                        // value gives 0 minutes or false rather than keeping the previous value.
                        int.TryParse(Child.InnerText, out this.m_iMinutesFromWarningToShutdownForTS);
                    }
                    else if (Child.Name.ToLower().Trim() == "forcetsshutdown")
                    {
                        bool.TryParse(Child.InnerText, out this.m_bForceTerminalServicesShutdown);
                    }
                    else if (Child.Name.ToLower().Trim() == "emailserver")
                    {
                        this.m_sEmailServer = Child.InnerText;
                    }
                    else if (Child.Name.ToLower().Trim() == "emailfrom")
                    {
                        this.m_sEmailFrom = Child.InnerText;
                    }
                    else if (Child.Name.ToLower().Trim() == "emailto")
                    {
                        this.m_sEmailTo = Child.InnerText;
                    }

                }
            }
        
        }


		/// <summary>
		/// The whole path is uppercased because LocalFileCheck compares upper-cased full paths against
		/// these entries. Example: root "C:\App" and entry "\Data\Temp\" give "C:\APP\DATA\TEMP".
		/// </summary>
		private void GenerateExclusionListsForLocalManifest(string RootPath, ref List<string> lExcludedDirectories, ref List<string> lExcludedFiles)
        {
			//Exclude directories
            string BasePath = RootPath.EndsWith("\\") ? RootPath : RootPath + "\\";
            // Entries may start with a backslash or not; both join the root with exactly one
            // separator. Only paths that exist on disk and are not already listed are added. The
            // ref lists are appended to, not cleared.
            for (int i = 0; i < m_lstExcludedLocalManifestDirectories.Count; i++)
            {
                string Path = (BasePath + (m_lstExcludedLocalManifestDirectories[i].StartsWith("\\") ? m_lstExcludedLocalManifestDirectories[i].TrimStart('\\') : m_lstExcludedLocalManifestDirectories[i])).ToUpper();
				// The trailing separator is removed so entries compare equal to
				// DirectoryInfo.FullName, which LocalFileCheck uses.
				Path = Path.TrimEnd('\\');

				if (Directory.Exists(Path) && !lExcludedDirectories.Contains(Path))
				{
					lExcludedDirectories.Add(Path);
				}
			}

			//Exclude files
			for (int i = 0; i < m_lstExcludedLocalManifestFiles.Count; i++)
			{
				// Files are handled the same way as directories, but must exist as files to be
				// added.
				string Path = (BasePath + (m_lstExcludedLocalManifestFiles[i].StartsWith("\\") ? m_lstExcludedLocalManifestFiles[i].TrimStart('\\') : m_lstExcludedLocalManifestFiles[i])).ToUpper();
				Path = Path.TrimEnd('\\');

				if (File.Exists(Path) && !lExcludedFiles.Contains(Path))
				{
					lExcludedFiles.Add(Path);
				}
			}		
		}

		/// <summary>
		/// Writes one "file" element with name, content hash and size for ServerFile, but only when
		/// the local copy exists and no exclusion rule matches. Otherwise it writes nothing. The
		/// exclusion lists must hold upper-cased full paths as built by
		/// GenerateExclusionListsForLocalManifest.
		/// </summary>
		private void LocalFileCheck(string ServerFile, XmlWriter w, string LocalRootPath, List<string> lExcludedDirectories, List<string> lExcludedFiles)
		{
			FileInfo oFile = new FileInfo(ToLocalPath(LocalRootPath + ServerFile));
			if (!oFile.Exists)
			{
				return;
			}

			//Directory to check excluded?
			DirectoryInfo oDir = oFile.Directory;

			//do not let the autoloader manifest go its built
			if (oDir.FullName.EndsWith("\\save", true, System.Threading.Thread.CurrentThread.CurrentCulture))
			{
				return;
			}

			//check directories.
            foreach (string sExcludeDir in lExcludedDirectories)
			{
				// Only the file's immediate folder is compared, so files in subfolders of an
				// excluded directory are not excluded by this rule.
				if (oDir.FullName.ToUpper().Equals(sExcludeDir))
				{
					return;
				}
			}

			//check files.
            foreach (string sExcludeFile in lExcludedFiles)
			{
				if (oFile.FullName.ToUpper().Equals(sExcludeFile))
				{
					return;
				}
			}

			//do not allow lock files.
			if (oFile.Extension == ".ldb")
			{
				return;
			}
            List<string> systemFilesExcludedFromLocalManifest = new List<string>() {
                                                                         "asimanifest.xml", 
                                                                         "autoloadermanifest.xml", 
                                                                         "properties.xml", 
                                                                         "braberen.mdb",
                                                                         "braberen2.mdb",
                                                                         "braberen.sdf",
                                                                         "braberen2.db3",
                                                                         "reporting.mdb",
                                                                         "reporting.db3"
                                                                         };

            // Names are lowercased before the lookup, so these fixed names match in any letter
            // case.
            if (systemFilesExcludedFromLocalManifest.Contains(oFile.Name.ToLower()))
            {
                return;
            }
            

            //17.00.08 TFS 39924 - Don't allow pk00000 files
            Match mPkMatch = m_oPKRegex.Match(oDir.Name);
            // Files whose immediate folder name matches m_oPKRegex are left out of the manifest.
            if (mPkMatch.Success)
            {
                return;
            }

			w.WriteStartElement("file");
            //no need to write the mapped drive letter for local dir check
            //include the relative path to the file on the server.
            string NameAttribute = ServerFile;
            // The name is the server-relative path as passed in, not the local full path.
            w.WriteAttributeString("name", NameAttribute);

            //17.00.08 TFS 39924 - Use Hash instead of Version
            string VersionAttribute = GenerateHashValue(oFile.FullName);
            w.WriteAttributeString("version", VersionAttribute);
		    // The size is the byte length cast to int; GetManifestFileCount reads it back with
		    // long.Parse.
		    int FileSize = (int)oFile.Length;
            w.WriteAttributeString("filesize", FileSize.ToString());

			w.WriteEndElement();	

            return;
		}
		
		#endregion
        /// <summary>
        /// The answer is fetched once and stored in m_bIsUserInternal, so later calls return it
        /// whatever gUserID they pass. A call that does not return Success is stored as false and
        /// is not retried.
        /// </summary>
        public bool IsUserInternal(Guid gUserID)
        {
            if (!m_bIsUserInternal.HasValue)
            {
                AutoloaderReturnCode arcRetVal;
                bool bIsInternal = false;

                // Casting to object forces a reference null test, bypassing any == operator the
                // module type may define.
                if ((object)m_oDataAccessModule == null)
                {
                    InitDataAccessModule();
                }
                arcRetVal = m_oDataAccessModule.IsUserInternal(gUserID.ToString(), ref bIsInternal, this.UpdateServer, this.SessionID);
                
                if (arcRetVal != AutoloaderReturnCode.Success)
                {
                    bIsInternal = false;
                }
                m_bIsUserInternal = bIsInternal;
            }
            return m_bIsUserInternal.Value;
        }
    }
}
