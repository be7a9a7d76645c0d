/*
 * Gets the PK files a configurator needs and applies binary patches to them. GetPKFilesNew runs a
 * cache-only path when patch files are in use, the cache role is update-from-cache-only and the
 * cache lists needed PK versions. For each needed PK version it copies full-PK cache entries from
 * the Braberen share under a cache lock and queues every other entry for download through
 * ProcessBrandManifests and GetPKFiles. It then refreshes the local database records from the
 * server; otherwise it hands the whole request to GetPKFiles. ApplyPKBinaryPatchFiles patches each
 * accessible brand, GetChunkedPKFiles writes files chunk by chunk into PKManifest.xml, and
 * GetChunkedNZippedPKFiles picks a patch or full file list per brand. The methods share
 * m_oDownloadInfo for progress, m_oAutoloaderPerformanceDataContainer for timing records and
 * m_sCacheLock for the current cache lock.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ZALDETIA.AutoloaderLib;
using ZALDETIA.AutoloaderLib.Shared;
using ZALDETIA.Autoloader.Shared;

namespace ZALDETIA.Autoloader
{
    public partial class Autoloader
    {
        /// <summary>
        /// Returns false as soon as a download, a server query or a local database step fails for
        /// any PK version, and later versions are then left untouched. When every version in the
        /// cache-only path completes, it returns true.
        /// </summary>
        private bool GetPKFilesNew(AutoloaderStatusThreadHelper ThreadHelper, bool newWay, FileStructList PKFileList, BrandVersionList BrandVersions, BrandVersionList MissingBrands,  AutoloaderServerSideUpdateRecord updateRecord)
        {
            // Starts true so that a PK version whose entries were all copied from the cache,
            // leaving nothing to download, still counts as retrieved and goes on to the database
            // update.
            var pkFilesRetrieved = true;
            // Read only after a copy attempt in the same pass, because the fallback test checks
            // copyFromCache first and short-circuits when no copy was tried.
            var copySuccessful = false;

            // All three conditions must hold for the cache-only path; with any one false, the else
            // branch passes the caller's lists straight to GetPKFiles.
            if (oAutoloaderLib.UsePKPatchFiles && oAutoloaderLib.CacheRole == CacheRoles.UpdateFromCacheOnly && oAutoloaderLib.CachePKVersionsNeeded.Count > 0)
            {
                // The brand with ID 0 is the main PK. Without it, the database step for every PK
                // version logs "Unable to copy Main PK database" and the method returns false.
                BrandVersion mainPKVersion = null;
                foreach (var bv in BrandVersions)
                {
                    if (bv.BrandID == 0)
                    {
                        mainPKVersion = bv;
                        break;
                    }
                }

                // The outer loop goes over PK versions and the inner loop rescans every needed
                // cache entry, keeping only those whose PK version matches the current one.
                List<int> pkVersionList = oAutoloaderLib.CachePKVersionsNeeded.GetPKVersionList();
                //Due to security issues copy from cache was not working with too many paths, so switching to this method
                foreach (int pkVersion in pkVersionList)
                {
                    // Both lists are rebuilt for each PK version, so one version's download
                    // request never carries entries from another.
                    FileStructList pkPatchFiles = new FileStructList();
                    BrandVersionList bvList = new BrandVersionList();
                    var PKPatchesFound = false;

                    foreach (CachePKVersion cachePKVersion in oAutoloaderLib.CachePKVersionsNeeded)
                    {
                        // Taken per cache entry and used as the start time of that entry's
                        // performance record.
                        DateTime startTime = DateTime.Now;

                        string cacheBrandName = String.Empty;
                        // The brand name is used only in the log message, and brand ID 0 is logged
                        // as MainPK.
                        if (cachePKVersion.BrandVersionInfo.BrandID == 0)
                        {
                            cacheBrandName = "MainPK";
                        }
                        else
                        {
                            cacheBrandName = cachePKVersion.BrandVersionInfo.BrandName;
                        }

                        // Entries whose PK already exists locally for that brand are skipped
                        // entirely: they are neither copied nor downloaded.
                        if (cachePKVersion.BrandVersionInfo.PKVersion == pkVersion && !oAutoloaderLib.IsPKExistForBrand(ConfiguratorPath, cachePKVersion.BrandVersionInfo, pkVersion))
                        {
                            // Only FullPKCache entries are copied here. Entries at any other
                            // location are queued in bvList for download.
                            if (cachePKVersion.PKLocation == PKCacheLocationType.FullPKCache)
                            {
                                string msg = "Copying PK files for " + cacheBrandName + " from the cache";
                                oAutoloaderLib.PostMessageToLogFile(msg, "Autoloader.ApplyPKBinaryPatchFiles");

                                //Copy the PK only, due to security issues with too many paths
                                string statusUpdate = String.Empty;

                                // The source is relative to the Braberen share and the destination
                                // is under RootDirectory. For example, ConfiguratorPath C1,
                                // pkVersion 12 and brand BrandA give
                                // \Braberen\C1\pk12.unzipped\BrandA and
                                // RootDirectory\C1\pk12\BrandA. For the main PK the brand name is
                                // empty, so both paths end at the version folder followed by a
                                // backslash.
                                var sourceFullPath = @"\Braberen\" + ConfiguratorPath + '\\' + "pk" + Convert.ToString(pkVersion) + ".unzipped\\" + cachePKVersion.BrandVersionInfo.BrandName;
                                var destinationBasePath = RootDirectory + "\\" + ConfiguratorPath + '\\' + "pk" + Convert.ToString(pkVersion) + '\\' + cachePKVersion.BrandVersionInfo.BrandName;

                                if (cachePKVersion.BrandVersionInfo.BrandID > 0)
                                    statusUpdate = String.Format(ZALDETIA.AutoloaderLib.Resources.Strings.CopyingPKFilesFromCacheBranded, cachePKVersion.BrandVersionInfo.BrandName);
                                else
                                    statusUpdate = ZALDETIA.AutoloaderLib.Resources.Strings.CopyingPKFilesFromCache;

                                // Clears the file type and name fields and shows the copy status
                                // before the lock and copy, which can take a while.
                                this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileType, "--");
                                this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileName, "--");
                                this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateStatus, statusUpdate);
                                this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, ZALDETIA.AutoloaderLib.Resources.Strings.Copying);

                                string cacheLock = String.Empty;
                                string localStorageLock = String.Empty;
                                bool copyFromCache = false;
                                var validationErrors = new List<string>();

                                // The expected file count is the number of unzipped files for this
                                // brand. A local-storage lock takes precedence and leaves
                                // copyFromCache false, so those files take the download path
                                // below. Only a plain cache lock leads to a direct copy.
                                if (oAutoloaderLib.GetCacheLock(ThreadHelper, ref cacheLock, ref localStorageLock, sourceFullPath, "*", cachePKVersion.BrandVersionInfo.PkUnzippedFiles.Count, "", null, ref validationErrors, true))
                                {
                                    if (!String.IsNullOrEmpty(localStorageLock))
                                    {
                                        copyFromCache = false;
                                        m_sCacheLock = localStorageLock;
                                    }
                                    else if (!String.IsNullOrEmpty(cacheLock))
                                    {
                                        copyFromCache = true;
                                        m_sCacheLock = cacheLock;
                                    }
                                }

                                // Validation errors are logged whether or not the lock was
                                // obtained.
                                if (validationErrors.Count > 0)
                                    LogCacheValidationErrors(validationErrors, null, null);

                                // An empty brand name means the main PK. Its folder holds branded
                                // subfolders, so the name of every named brand in BrandVersions is
                                // passed as an exclusion to the copy.
                                if (cachePKVersion.BrandVersionInfo.BrandName == String.Empty)
                                {
                                    var excludeBrands = new List<string>();
                                    foreach (var bv in BrandVersions)
                                    {
                                        if (bv.BrandName != String.Empty) excludeBrands.Add(bv.BrandName);
                                    }

                                    // note, if we select any other cache other than the source cache, we may come across brands that source cache doesn't have that we need, so we must exclude those.
                                    if (copyFromCache)
                                        copySuccessful = oAutoloaderLib.CopyFilesFromCache(sourceFullPath, destinationBasePath, excludeBrands);
                                }
                                else if (copyFromCache)
                                {
                                    //only copy this one brand
                                    copySuccessful = oAutoloaderLib.CopyFilesFromCache(sourceFullPath, destinationBasePath, null);
                                }

                                // A skipped or failed copy is not treated as an error. The entry
                                // is queued with the others, so its files are fetched by
                                // GetPKFiles for this PK version.
                                if (!copyFromCache || !copySuccessful)
                                {
                                    //the files could not be copied from the cache, so retrieve them with the other PK files
                                    if (cachePKVersion.PKLocation == PKCacheLocationType.FullPKCache)
                                    {
                                        pkFilesRetrieved = true;
                                        bvList.Add(cachePKVersion.BrandVersionInfo);
                                        bvList.PKVersion = pkVersion;
                                    }
                                }

                                // Advances the progress display once for each unzipped file of
                                // this entry. This runs whether the files were copied or queued.
                                foreach (FileStruct fileStruct in cachePKVersion.BrandVersionInfo.PkUnzippedFiles)
                                {
                                    m_oDownloadInfo.StartTimer();
                                    this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateTotalProgressBar);
                                    this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetPercentCompleted, m_oDownloadInfo.PercentCompleted.ToString());
                                    this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, m_oDownloadInfo.EstTimeLeft);
                                    m_oDownloadInfo.StopTimer(0f);
                                }

                                // Releases whatever lock m_sCacheLock holds after the copy
                                // attempt.
                                oAutoloaderLib.RemoveLock(m_sCacheLock);

                                double TotalBytes = PKFileList.Sum(x => x.FileSize) / 1024.0;
                                DateTime endTime = DateTime.Now;
                                // One performance record is added per full-cache entry. It is
                                // marked as not a binary patch and reports the same kilobyte
                                // figure as both download size and cache size.
                                AutoloaderDownloadPerformanceData perfData = new AutoloaderDownloadPerformanceData()
                                {
                                    StartTime = startTime,
                                    EndTime = endTime,
                                    AutoloaderDownloadSize = Convert.ToDouble(TotalBytes.ToString("#0.00")),
                                    AutoloaderDownloadAvgTransferRate = Convert.ToDouble(m_oDownloadInfo.CurrentAvgTransferRate.ToString("#0.00")),
                                    RunningFromService = RunningFromService,
                                    TotalsFilesKBFromCache = Convert.ToDouble(TotalBytes.ToString("#0.00")),
                                    CacheType = oAutoloaderLib.GetCacheType(),
                                    RunFromBaseCamp = m_bRunFromBaseCamp,
                                    RunWithUI = !IsSilentMode,
                                    TotalChunks = PKFileList.Count,
                                    BrandID = cachePKVersion.BrandVersionInfo.BrandID,
                                    IsBinaryPatch = false
                                };

                                m_oAutoloaderPerformanceDataContainer.Add(perfData);
                            }
                            else
                            {
                                // Non-full-cache entries always go to the download list. A
                                // PatchCache entry also tells GetPKFiles that patches were found
                                // for this version.
                                bvList.Add(cachePKVersion.BrandVersionInfo);
                                bvList.PKVersion = pkVersion;

                                // PKPatchesFound stays false when every queued entry for this
                                // version came from the fallback or a location other than
                                // PatchCache.
                                if (cachePKVersion.PKLocation == PKCacheLocationType.PatchCache)
                                    PKPatchesFound = true;
                            }
                        }
                    }

                    //Process and Get Them
                    if (bvList.Count > 0)
                    {
                        // Builds the manifest of files to fetch into pkPatchFiles, saves it as
                        // PKManifest.xml, and then downloads. A failed download ends the whole
                        // method with false.
                        ProcessBrandManifests(ConfiguratorID, ConfiguratorVersion, pkVersion, pkPatchFiles, bvList);
                        SaveSecondaryManifest("PKManifest.xml", pkPatchFiles);
                        pkFilesRetrieved = GetPKFiles(ThreadHelper, newWay, pkPatchFiles, bvList, null, updateRecord, pkVersion, PKPatchesFound);

                        if (!pkFilesRetrieved)
                            return false;
                    }

                    // The database update runs for each PK version that was retrieved, including
                    // versions served entirely by the cache.
                    if (pkFilesRetrieved)
                    {
                        //Update the database
                        string clientVersion = string.Empty;
                        int requiresConfigUpdate = 0;
                        int percentage = 0;
                        int parentLevel = 0;
                        int manifestVersion = 0;
                        Guid configPKVersionID = Guid.Empty;
                        PKDLLInfoList pkDLLInfoList = new PKDLLInfoList();
                        PKDependencyList pkDependencyList = new PKDependencyList();
                        string resultsInfo = "";
                        BrandVersionList bvl = new BrandVersionList();
                        Guid workingconfiguratorID = ConfiguratorID;
                        int workingconfiguratorVersion = ConfiguratorVersion;
                        DateTime srcPKClientVersionCreatedDate = DateTime.MinValue;

                        // The brand versions fetched here come fresh from the server and are the
                        // ones later written locally by UpdateLocalBrandVersions, not the caller's
                        // BrandVersions.
                        if (!oAutoloaderLib.GetBrandVersions(ref bvl, workingconfiguratorID, pkVersion, UserID))
                        {
                            oAutoloaderLib.PostMessageToLogFile("Failed to get brand version information from the server for PK version " + pkVersion, "Autoloader.GetPKFilesNew", true);
                            return false;
                        }

                        // The two server calls fill the same ref values. The second also fills the
                        // DLL list text, the dependency list and the created date used by the
                        // later local updates.
                        if (!GetPKVersionInformation(workingconfiguratorID, workingconfiguratorVersion, pkVersion, ref configPKVersionID,
                            ref clientVersion, ref manifestVersion, ref requiresConfigUpdate, ref percentage, ref parentLevel,
                            ref srcPKClientVersionCreatedDate))
                        {
                            m_sAutoloaderErrorMessage = "Unable to retrieve PK information from the server for PK version " + pkVersion;
                            oAutoloaderLib.PostMessageToLogFile(m_sAutoloaderErrorMessage, "Autoloader.GetPKData", true);
                            return false;
                        }
                        if (!oAutoloaderLib.GetConfiguratorVersionID(ref configPKVersionID, ref clientVersion, workingconfiguratorID,
                            workingconfiguratorVersion, pkVersion, ref manifestVersion, ref requiresConfigUpdate, ref percentage,
                            ref pkDLLInfoList, ref resultsInfo, ref parentLevel, ref pkDependencyList, ref srcPKClientVersionCreatedDate))
                        {
                            oAutoloaderLib.PostMessageToLogFile("Failed to get configurator version information from the server for PK version " + pkVersion, "Autoloader.GetPKFilesNew", true);
                            return false;
                        }

                        // The && short-circuits, so the dependencies are not updated when the DLL
                        // list update fails. In that case the method logs the failure and carries
                        // on to delete the temp directory.
                        if (oAutoloaderLib.UpdateConfiguratorPKDLLList(resultsInfo, pkVersion) 
                            && oAutoloaderLib.UpdatePKDependencies(pkDependencyList, pkVersion))
                        {
                            if (mainPKVersion != null)
                            {
                                // Local database processing uses the main PK's brand name, ID,
                                // source PK version and brand PK version, along with the created
                                // date from the server.
                                if (!oAutoloaderLib.PerformParadigmPlusLocalDatabaseProcessing(pkVersion, ConfiguratorPath, mainPKVersion.BrandName, mainPKVersion.BrandID, mainPKVersion.SourcePKVersion, mainPKVersion.BrandPKVersion, srcPKClientVersionCreatedDate))
                                {
                                    oAutoloaderLib.PostMessageToLogFile("Unable to apply DB patches.", "Autoloader.GetPKFilesNew", true);
                                    return false;
                                }

                                // had to reach out and update Branded brandversions if any of them are at the same pk as main
                                if (oAutoloaderLib.UpdateLocalBrandVersions(bvl))
                                {
                                    oAutoloaderLib.UpdateLocalDatabaseNewPKVersion(configPKVersionID, ConfiguratorVersion, clientVersion, pkVersion, manifestVersion,
                                        requiresConfigUpdate, percentage, parentLevel, srcPKClientVersionCreatedDate);

                                    //If all went well, write to the log
                                    oAutoloaderLib.PostMessageToLogFile("Successfully downloaded PK files using patch and cache only method.", "Autoloader.GetPKFilesNew");
                                }
                                else
                                {
                                    oAutoloaderLib.PostMessageToLogFile("Unable to update local BrandVersions table.", "Autoloader.GetPKFilesNew", true);
                                    return false;
                                }
                            }
                            else
                            {
                                oAutoloaderLib.PostMessageToLogFile("Unable to copy Main PK database.", "Autoloader.GetPKFilesNew", true);
                                return false;
                            }
                        }
                        else
                        {
                            oAutoloaderLib.PostMessageToLogFile("Unable to update local pk dll tables.", "Autoloader.GetPKFilesNew", true);
                        }

                        //Remove the temp directory
                        DirectoryInfo di = new DirectoryInfo(TempDirectory);
                        if (di.Exists)
                            di.Delete(true);
                        di = null;

                        oAutoloaderLib.PostMessageToLogFile("PK version " + pkVersion + " files have been installed successfully.", "Autoloader.GetPKFilesNew");
                    }
                }
            }
            else
            {
                // In this path, the field PKVersion and the caller's lists are passed unchanged,
                // and patches are reported as found.
                pkFilesRetrieved = GetPKFiles(ThreadHelper, newWay, PKFileList, BrandVersions, MissingBrands, updateRecord, PKVersion, true);
            }

            return pkFilesRetrieved;
        }

        /// <summary>
        /// Returns the IDs of the brands whose patch applied. Brands whose BrandPKVersion differs
        /// from PKVersionToCheck, or that have no patch files, are skipped and left out. A failed
        /// patch is logged but does not stop the loop.
        /// </summary>
        private List<int> ApplyPKBinaryPatchFiles(AutoloaderStatusThreadHelper ThreadHelper, BrandVersionList BrandVersions, BrandVersionList MissingBrands, int PKVersionToCheck)
        {
            List<int> brandsApplied = new List<int>();
            // When MissingBrands is non-null, only brands on that list are considered. The same
            // filtered set is later passed to the library patch call and used for branded folder
            // matching.
            IEnumerable<BrandVersion> accessibleBrands = oAutoloaderLib.GetAccessibleBrandVersions(BrandVersions, MissingBrands != null, BrandVersionList.GetBrandIDs(MissingBrands));

            string secondaryManifestPath = string.Empty;

            foreach (BrandVersion Brand in accessibleBrands)
            {
                string brandName = Brand.BrandName;
                if (brandName == string.Empty)
                    brandName = "Main PK";
                string msg = "Applying patch files for " + brandName;
                oAutoloaderLib.PostMessageToLogFile(msg, "Autoloader.ApplyPKBinaryPatchFiles");

                // Set on the first brand visited and deleted after the loop. If no brand is
                // visited, it stays empty and nothing is deleted.
                if (secondaryManifestPath == string.Empty)
                    secondaryManifestPath = RootDirectory + '\\' + ConfiguratorPath + '\\' + "pk" + BrandVersions.PKVersion + ".patch";

                if (Brand.BrandPKVersion == PKVersionToCheck && Brand.PkPatchFiles != null && Brand.PkPatchFiles.Count > 0)
                {
                    // Paths come from the list's PKVersion. For version 12 and brand BrandA they
                    // are \pk12.patch\BrandA and \pk12\BrandA, while the main PK uses \pk12.patch
                    // and \pk12.
                    var pkPathPart = @"\pk" + BrandVersions.PKVersion.ToString();
                    var manifestPathPart = @"\pk" + BrandVersions.PKVersion.ToString() + @".patch";
                    var statusUpdate = string.Empty;

                    if (Brand.BrandID > 0)
                    {
                        manifestPathPart = manifestPathPart + '\\' + Brand.BrandName;
                        pkPathPart = pkPathPart + '\\' + Brand.BrandName;

                        statusUpdate = String.Format(ZALDETIA.AutoloaderLib.Resources.Strings.PatchingThePKFilesBranded, Brand.BrandName);
                    }
                    else
                    {
                        statusUpdate = ZALDETIA.AutoloaderLib.Resources.Strings.PatchingThePKFiles;
                    }

                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileType, "--");
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileName, "--");
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateStatus, statusUpdate);
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, ZALDETIA.AutoloaderLib.Resources.Strings.Patching);

                    // Checks the brand's patch folder to decide whether the library reads the
                    // patches in the new zip format.
                    bool isZip = BinaryPatch.IsUsingNewPatchFormat(RootDirectory + '\\' + ConfiguratorPath + manifestPathPart);

                    // The database result starts as NotIncluded. The library call receives this
                    // record and may fill in more of it before the end time and outcome are set
                    // here.
                    var performanceData = new AutoloaderBinaryPatchPerformanceData()
                    {
                        BrandID = Brand.BrandID,
                        StartTime = DateTime.Now,
                        RunWithUI = !IsSilentMode,
                        RunFromBaseCamp = m_bRunFromBaseCamp,
                        RunningFromService = RunningFromService,
                        BinaryPatchDBResult = AutoloaderBaseCampBinaryPatchResult.NotIncluded
                    };

                    string errMsg = string.Empty;
                    // The brand's own PKVersion and BinaryDiffVersion are passed, not
                    // PKVersionToCheck. The error text comes back through errMsg.
                    bool successfullyApplied = oAutoloaderLib.ApplyPKBinaryPatchFiles(RootDirectory + '\\' + ConfiguratorPath + manifestPathPart, Brand.PKVersion, Brand.BinaryDiffVersion, Brand.BrandID, accessibleBrands, performanceData, isZip, ref errMsg);
                    performanceData.EndTime = DateTime.Now;
                    performanceData.Successful = successfullyApplied;

                    if (successfullyApplied)
                    {
                        var paradigmPlusDatabasePath = RootDirectory + '\\' + ConfiguratorPath + pkPathPart;

                        // Prefers the .db3 database and falls back to .mdb. If neither file
                        // exists, DBSizeKB is left unset.
                        var dbFile = new FileInfo(Path.Combine(paradigmPlusDatabasePath, "paradigmplus.db3"));
                        if (!dbFile.Exists)
                            dbFile = new FileInfo(Path.Combine(paradigmPlusDatabasePath, "paradigmplus.mdb"));

                        if (dbFile.Exists)
                        {
                            performanceData.DBSizeKB = dbFile.Length / 1024d;
                        }

                        // DLL totals are gathered only when running silently.
                        if (IsSilentMode)
                        {
                            //branded folder will go in here because branded folder shares db with main folder
                            var folders = new List<string>();
                            // For the main PK, only subfolders are measured, never files directly
                            // in the PK folder. A subfolder is dropped when its name matches,
                            // ignoring case, any branded accessible brand.
                            if (Brand.BrandID == 0)
                            {
                                var directory = new DirectoryInfo(paradigmPlusDatabasePath);
                                foreach (var dir in directory.GetDirectories())
                                {
                                    //exclude dirs that are part of any pk configuration other than the main pk
                                    bool isBranded = false;
                                    foreach (var brand in accessibleBrands)
                                    {
                                        if (brand.BrandID != 0 && dir.Name.Equals(brand.BrandName, StringComparison.OrdinalIgnoreCase))
                                        {
                                            isBranded = true;
                                            break;
                                        }
                                    }

                                    if (!isBranded)
                                        folders.Add(dir.FullName);
                                }
                            }
                            else
                            {
                                // A branded brand measures its whole folder.
                                folders.Add(paradigmPlusDatabasePath);
                            }

                            long totalBytes = 0;
                            foreach (var folder in folders)
                            {
                                DirectoryInfo dirInfo = new DirectoryInfo(folder);
                                // Every .dll in each chosen folder and its subfolders is counted,
                                // and the byte total is divided by 1024 to give kilobytes.
                                foreach (var file in dirInfo.GetFiles("*.dll", SearchOption.AllDirectories))
                                {
                                    totalBytes += file.Length;
                                }
                            }

                            performanceData.DLLTotalSizeKB = totalBytes / 1024d;
                        }
                    }

                    // The record is stored whether or not the patch applied.
                    m_oAutoloaderPerformanceDataContainer.BinaryPatchPerformanceData.Add(performanceData);

                    if (successfullyApplied)
                    {
                        oAutoloaderLib.PostMessageToLogFile("Apply patch succeeded for " + brandName, "Autoloader.ApplyPKBinaryPatchFiles");
                        brandsApplied.Add(Brand.BrandID);
                    }
                    else
                    {
                        oAutoloaderLib.PostMessageToLogFile("Apply patch failed for " + brandName, "Autoloader.ApplyPKBinaryPatchFiles", true);
                        oAutoloaderLib.PostMessageToLogFile("Error: " + errMsg, "Autoloader.ApplyPKPatchFiles", true);
                    }
                }
            }
            
            
            // Progress is refreshed once after all brands rather than per brand.
            m_oDownloadInfo.UpdatePercentCompleted();
            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateTotalProgressBar);
            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, m_oDownloadInfo.EstTimeLeft);
            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetPercentCompleted, m_oDownloadInfo.PercentCompleted.ToString());

            // Removes the whole pkN.patch tree, including every brand's patch folder.
            if (System.IO.Directory.Exists(secondaryManifestPath))
                System.IO.Directory.Delete(secondaryManifestPath, true);
            return brandsApplied;
        }


        /// <summary>
        /// Each file name is a path relative to RootDirectory that contains a backslash. Its
        /// directory is created first, and the file is created or truncated before its chunks are
        /// written. The method stops at the first failed file and returns true for an empty list.
        /// </summary>
        private bool GetChunkedPKFiles(AutoloaderStatusThreadHelper ThreadHelper, FileStructList PKFileList)
        {
            bool retVal = false;
            bool allSuccess = true;
            string manifestPath = RootDirectory + "\\PKManifest.xml";
            foreach (FileStruct oPKFile in PKFileList)
            {
                this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileName, oPKFile.FileName);
                DirectoryInfo oDirInfo = new DirectoryInfo(RootDirectory + oPKFile.FileName.Substring(0, oPKFile.FileName.LastIndexOf("\\")));
                if (!oDirInfo.Exists)
                    oDirInfo.Create();
                FileInfo oFileInfo = new FileInfo(RootDirectory + oPKFile.FileName);
                FileStream oWriteStream = oFileInfo.Create();
                string currentPath;
                // The server path gets the Braberen base prefixed unless the file name already
                // contains it.
                if (oPKFile.FileName.IndexOf(BraberenBasePath) == -1)
                    currentPath = BraberenBasePath + oPKFile.FileName;
                else
                    currentPath = oPKFile.FileName;
                try
                {
                    // The finally block closes the stream even when GetFileChunked throws.
                    retVal = GetFileChunked(ThreadHelper, ref oWriteStream, currentPath);
                }
                finally
                {
                    if (oWriteStream != null)
                        oWriteStream.Close();
                }
                allSuccess &= retVal;
                if (retVal)
                {
                    // A file is added to the manifest only after it has been written completely,
                    // so the manifest lists only finished files.
                    UpdateFilesManifest(oPKFile.FileName, manifestPath);
                    this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateTotalProgressBar);
                }
                else
                {
                    oAutoloaderLib.PostMessageToLogFile("Failed to update file " + oPKFile.FileName, "AutoloaderManager.GetChunkedPKFiles", true);
                    // Stops at the first failure, so the remaining files are not attempted and are
                    // not added to the manifest.
                    break;
                }
                oWriteStream.Close();
                oWriteStream = null;
            }
            if (!allSuccess)
                oAutoloaderLib.PostMessageToLogFile("Some parts of updating PK failed", "AutoloaderManager.GetChunkedPKFiles", true);
            return allSuccess;
        }

        /// <summary>
        /// With no brands, the whole PKFileList is fetched once and an empty brand name is
        /// recorded. Otherwise each accessible brand is handled in turn. Brands in BrandsToSkip
        /// only advance progress, and brands in BrandsProcessedByManualFiles are passed over
        /// silently. The first failed brand stops the loop and makes the result false.
        /// </summary>
        private bool GetChunkedNZippedPKFiles(AutoloaderStatusThreadHelper ThreadHelper, String sTempPath, bool bUsingPkDownloadThread, FileStructList PKFileList, BrandVersionList BrandVersions, BrandVersionList MissingBrands, AutoloaderServerSideUpdateRecord updateRecord, bool GetPatchFiles, List<int> BrandsToSkip, List<int> BrandsProcessedByManualFiles, bool failPKDownloadIfManagedPKNotAvailable = false)
        {
            bool bRetVal = true;

            
            // A null or empty brand list means there is no brand filtering, and the combined
            // PKFileList is used as is.
            if (BrandVersions == null || BrandVersions.Count == 0)
            {
                //no brands to worry about, lets just get the pk
                bRetVal = GetChunkedNZippedPKFilesForBrand(ThreadHelper, sTempPath, bUsingPkDownloadThread, PKFileList, null, GetPatchFiles);
                // The brand name is recorded only when the download succeeded and a record was
                // supplied.
                if (bRetVal && updateRecord != null)
                    updateRecord.RecordBrandProcessed(string.Empty);


            }
            else
            {

                //brands, lets process them first (only if they're in the missing brands list, if there is one)
                IEnumerable<BrandVersion> accessibleBrands = oAutoloaderLib.GetAccessibleBrandVersions(BrandVersions, MissingBrands != null, BrandVersionList.GetBrandIDs(MissingBrands));

                foreach (BrandVersion Brand in accessibleBrands)
                {
                    if (BrandsToSkip == null || !BrandsToSkip.Contains(Brand.BrandID))
                    {
                        if (BrandsProcessedByManualFiles == null || !BrandsProcessedByManualFiles.Contains(Brand.BrandID))
                        {
                            FileStructList files = null;

                            // In patch mode, a brand whose base PK, named by BinaryDiffVersion, is
                            // missing locally has its patch list cleared on the shared
                            // BrandVersion object. It then falls into the no-files branch below,
                            // and ApplyPKBinaryPatchFiles later skips it because its patch list is
                            // null.
                            if (GetPatchFiles)
                            {
                                //Check to make sure the main PK for this brand actually exists before trying to download patch files for it

                                if (Brand.BinaryDiffVersion > 0
                                    && !oAutoloaderLib.IsPKExistForBrand(ConfiguratorPath, Brand, Brand.BinaryDiffVersion))
                                {
                                    oAutoloaderLib.PostMessageToLogFile(string.Format("PK {0} is required for using patches on Brand {1}'s PK {2}. Skipping applying patches."
                                                                                    , Brand.BinaryDiffVersion, Brand.BrandName, Brand.PKVersion), "GetChunkedNZippedPKFiles", false);
                                    Brand.PkPatchFiles = null;
                                }
                                files = Brand.PkPatchFiles;
                            }
                            else
                            {
                                files = Brand.PkFiles;
                            }

                            // Brands with no files are normally passed over without recording.
                            // Only a branded main PK, whose BrandPKVersion equals its PKVersion,
                            // turns this into a failure, and only when
                            // failPKDownloadIfManagedPKNotAvailable is set.
                            if (files != null && files.Count > 0)
                            {
                                bRetVal = GetChunkedNZippedPKFilesForBrand(ThreadHelper, sTempPath, bUsingPkDownloadThread, files, Brand, GetPatchFiles);
                            }
                            else
                            {
                                // Determine if the brand version PK version matches the PK version in the brand version. If so it means
                                // this is a branded PK and there should exist a folder for this branded main PK downloaded from the server. So if there's no
                                // files in this then we need to return false. This only happens when trying to download a branded main PK. If it's just a
                                // split PK, managed by branding, then this shouldn't return false.
                                if (Brand.BrandPKVersion.Equals(Brand.PKVersion) == true && failPKDownloadIfManagedPKNotAvailable == true)
                                {
                                    bRetVal = false;
                                    break;
                                }
                                continue;
                            }

                            // A failed brand stops the loop, so later brands are neither
                            // downloaded nor recorded.
                            if (bRetVal == false)
                            {
                                break;
                            }

                            // Both the brand name and its brand PK version are recorded only after
                            // that brand's files arrived.
                            if (updateRecord != null)
                            {
                                updateRecord.RecordBrandProcessed(Brand.BrandName);
                                updateRecord.RecordBrandVersionProcessed(Brand.BrandID, Brand.BrandPKVersion);
                            }

                        }

                    }
                    else
                    {
                        // Skipped brands still advance the progress display once per full PK file.
                        foreach (FileStruct oPKFile in Brand.PkFiles)
                        {
                            m_oDownloadInfo.StartTimer();
                            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateTotalProgressBar);
                            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetPercentCompleted, m_oDownloadInfo.PercentCompleted.ToString());
                            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, m_oDownloadInfo.EstTimeLeft);
                            m_oDownloadInfo.StopTimer(0);
                        }
                    }





                }
                

            } //brands

            // True when every brand handled succeeded, or when nothing needed downloading.
            return bRetVal;
        }
    }
}
