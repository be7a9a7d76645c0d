/*
 * Downloads lists of file chunks into a temporary folder. It can reuse copies left in earlier temp
 * folders, read from or write to a shared data cache, and record per-chunk progress in XML
 * manifests. Both download methods follow the same order: pick a server, try to take a cache lock,
 * loop over the chunks with a per-chunk fetch, then update the cache version file and release the
 * lock in a finally block. Both methods share the m_sCacheLock, m_oDownloadInfo and
 * m_sAutoloaderErrorMessage fields. The remaining helpers close "open" attribute values in the
 * manifest XML once a section or file is finished.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using System.ServiceModel;
using System.ServiceProcess;

using ZALDETIA.AutoloaderLib.Resources;

using System.IO;



using ZALDETIA.AutoloaderLib;
using Ionic.Zip;
using System.Linq;

namespace ZALDETIA.Autoloader
{
    public partial class Autoloader
    {
        /// <summary>
        /// Fetches every chunk in PKFileList into sTempPath and returns true only when each
        /// attempted chunk succeeded and no early exit was taken. Early exits are cancellation, a
        /// server-updating reply, an exception, or a manual-file run that got a mac-level lock.
        /// GetPatchFiles and HandleManualFiles change the cache path and lock name. With
        /// HandleManualFiles, chunks are copied from the cache instead of downloaded, and no
        /// manifest is updated. bUsingPkDownloadThread switches progress from per-file bars to a
        /// shared bar that is reset every third chunk.
        /// </summary>
        private bool GetChunkedNZippedPKFilesForBrand(AutoloaderStatusThreadHelper ThreadHelper, string sTempPath,
            bool bUsingPkDownloadThread,
            FileStructList PKFileList,
            BrandVersion BrandToDownload,
            bool GetPatchFiles,
            bool HandleManualFiles = false)
        {
            // Every loop iteration assigns fileSucceeded, either from the temp-folder reuse or
            // from the cache copy or download call. overallSuccess starts true and is ANDed with
            // each chunk's result.
            var fileSucceeded = false;
            var overallSuccess = true;

            // Manifest that each successfully fetched non-manual chunk is marked in, through
            // UpdateFilesManifest or UpdatePKManifest depending on the progress mode.
            var pkManifestFullPath = RootDirectory + @"\PKManifest.xml";
            int numFilesDownloaded = 0;
            bool bFileUpdated = false;
            string serverIp = "";
            // Internal users always download from UpdateServer. Others get the server
            // PickBestServerForPK chooses for this list, with UpdateServer as the fallback when it
            // returns null or an empty string.
            if (!oAutoloaderLib.InternalUser)
            {
                serverIp = oAutoloaderLib.PickBestServerForPK(PKFileList);
                if (serverIp == null || serverIp.Length == 0) { serverIp = UpdateServer; }
            }
            else
            {
                serverIp = UpdateServer;
            }
            // Only a server other than the default one is announced in the status line.
            if (serverIp != UpdateServer)
            {
                try
                {
                    string s = serverIp.Substring(0, serverIp.IndexOf("/", 7, serverIp.Length - 7));
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateStatus, string.Format(Strings.DownloadingFromServerIP, s));
                }
                catch
                {
                    // When the host can't be cut out, a generic "downloading from server" status
                    // is shown instead.
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateStatus, Strings.DownloadingFromServer);
                }
            }
            // Set when a mac-level cache lock is held. It enables writing each chunk back to the
            // cache and updating the version file at the end.
            bool cacheAndDatacacheOccurredOk = false;
            // Set when only the plain lock file was obtained. It is passed to GetChunkedNZipped
            // for every chunk.
            bool globalDataCacheOccurredOk = false;
            bool globalDataCacheIsValid = false;

            try
            {
                // Only a real brand (BrandID above zero) adds a "\BrandName" folder. A null brand
                // or an ID of zero or less uses the shared folder.
                var brandRelativePath = (BrandToDownload != null && BrandToDownload.BrandID > 0 ? @"\" + BrandToDownload.BrandName : string.Empty);
                // Example: version 5003 with GetPatchFiles and brand "X" gives
                // BraberenBasePath\ConfiguratorPath\pk5003.patch\X. With HandleManualFiles as
                // well, it gives ...\pk5003.patch.manual\X.
                var appPath = BraberenBasePath + @"\" + ConfiguratorPath + @"\pk" + PKFileList.Version  + (GetPatchFiles ? ".patch" : "") + (HandleManualFiles ? ".manual" : "") + brandRelativePath;
                if (oAutoloaderLib.DataCacheEnabled)
                {
                    string lockFilename = String.Empty;
                    string macLockFilename = String.Empty;

                    string macControlFileName = String.Empty;
                    
                    // The two else keywords bind to the nearest if. Without a brand, the name is
                    // "pk<version>.patch.zip." or "pk<version>.zip.". With a brand, the name is
                    // taken from the first file of the list that matches the manual and patch
                    // flags.
                    if (BrandToDownload == null || BrandToDownload.BrandID <= 0)
                        if (GetPatchFiles) macControlFileName = "pk" + PKFileList.Version + ".patch.zip.";
                        else macControlFileName = "pk" + PKFileList.Version + ".zip.";
                    else
                    {
                        if (HandleManualFiles)
                        {
                            if (GetPatchFiles)
                            {
                                if (BrandToDownload.PkManualPatchFiles != null && BrandToDownload.PkManualPatchFiles.Count > 0)
                                    macControlFileName = BrandToDownload.PkManualPatchFiles[0].FileName;
                            }
                            else
                            {
                                if (BrandToDownload.PkManualFiles != null && BrandToDownload.PkManualFiles.Count > 0)
                                    macControlFileName = BrandToDownload.PkManualFiles[0].FileName;
                            }
                        }
                        else
                            if (BrandToDownload.PkFiles != null && BrandToDownload.PkFiles.Count > 0)
                                macControlFileName = BrandToDownload.PkFiles[0].FileName;

                        // Keeps only the last path segment. A name with no backslash is kept
                        // whole, because LastIndexOf returns -1 and Substring(0) copies
                        // everything.
                        macControlFileName = macControlFileName.Substring(macControlFileName.LastIndexOf("\\") + 1);
                        // Cuts everything after the last dot but keeps the dot, so "brand.zip"
                        // becomes "brand.", matching the trailing dot of the unbranded names. An
                        // empty list leaves the name empty, because Substring(0, 0) is used.
                        macControlFileName = macControlFileName.Substring(0, macControlFileName.LastIndexOf(".") + 1);
                    }

                    // Filled by reference inside GetCacheLock. It is logged both on the
                    // manual-file early return and after the normal lock attempt.
                    List<string> cacheValidationErrors = new List<string>();

                    // Stays null unless total-size validation is switched on. When it is on, it
                    // holds the sum of every chunk's expected FileSize.
                    long? totalFilesExpectedSize = null;
                    if (oAutoloaderLib.DoValidateCacheTotalFileSize())
                        totalFilesExpectedSize = PKFileList.Sum(x => x.FileSize);

                    // Here we want to get locks on both the brand level and mac level to use during this update.

                    bool lockMacLevel = true;
                    // Manual-file runs and machines whose role only updates from the cache don't
                    // ask for the mac-level lock.
                    if (HandleManualFiles || CacheRoles.UpdateFromCacheOnly == oAutoloaderLib.CacheRole) lockMacLevel = false;

                    if (oAutoloaderLib.GetCacheLock(ThreadHelper, ref lockFilename, ref macLockFilename, appPath, macControlFileName, PKFileList.Count, PKFileList.Version.ToString(), totalFilesExpectedSize, ref cacheValidationErrors, false, lockMacLevel))
                    {
                        // The mac lock name is checked first. If both names come back, the mac
                        // lock wins and the plain lock name is not kept in m_sCacheLock.
                        if (!string.IsNullOrEmpty(macLockFilename))
                        {
                            cacheAndDatacacheOccurredOk = true;
                            m_sCacheLock = macLockFilename;
                            // A manual-file run that gets the mac-level lock logs an error,
                            // deletes the lock file and returns false. The finally block still
                            // runs with m_sCacheLock set, so RemoveLock is called on that path and
                            // the field is cleared.
                            if (HandleManualFiles)
                            {
                                oAutoloaderLib.PostMessageToLogFile(string.Format("Failed to get a read lock for file {0}", PKFileList[0].FileName), "GetChunkedNZippedPKFilesForBrand", true);

                                System.IO.File.Delete(m_sCacheLock);

                                if (cacheValidationErrors.Count > 0)
                                    LogCacheValidationErrors(cacheValidationErrors, BrandToDownload, null);

                                return false;
                            }
                        }
                        else if (!string.IsNullOrEmpty(lockFilename))
                        {
                            globalDataCacheOccurredOk = true;
                            m_sCacheLock = lockFilename;
                            if (HandleManualFiles)
                            {
                                // With only the plain lock, a manual-file run continues and copies
                                // its chunks out of the cache in the loop below.
                                oAutoloaderLib.PostMessageToLogFile(string.Format("Manual File: {0} is present in cache, will use Manual Files instead of Managed Files", PKFileList[0].FileName), "GetChunkedNZippedPKFilesForBrand", false);
                            }
                        }
                    }

                    if (cacheValidationErrors.Count > 0)
                        LogCacheValidationErrors(cacheValidationErrors, BrandToDownload, null);
                }
                else
                {
                    // Without the data cache, no lock is taken and m_sCacheLock stays as it was,
                    // so the finally block releases a lock only if one was already recorded.
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateStatus, Strings.ConnectingToTheServer);
                }

                
                // The global data cache is consulted only for non-internal users with valid server
                // info. Its result is passed to every GetChunkedNZipped call.
                if (oAutoloaderLib.GlobalDataCacheServerInfo.IsValid(false) && !oAutoloaderLib.IsInternalUser)
                {
                    globalDataCacheIsValid = oAutoloaderLib.IsGlobalDataCacheValid(appPath, PKFileList.Count, PKFileList.Version.ToString());
                    // The global-cache status is shown only when the local data cache is off.
                    if (globalDataCacheIsValid && !oAutoloaderLib.DataCacheEnabled)
                    {
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateStatus, Strings.DownloadingFromGlobalCache);
                    }
                }

                //setup a file specific progress bar instead of the big one
                int fileSpecificProgressPart = 0;
                int overallBarIncrement = 1;
                if (bUsingPkDownloadThread)
                {
                    fileSpecificProgressPart = 0;
                    // Example: with MaxProgressBarValue 100 the increment is 34, so three
                    // increments (102) fill the bar. That matches the reset every third chunk
                    // further down.
                    overallBarIncrement = ThreadHelper.oTStatus.MaxProgressBarValue / 3 + 1;
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetupSetupProgressBar
                        , 0
                        , ThreadHelper.oTStatus.MaxProgressBarValue
                        , overallBarIncrement);

                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileType, Strings.ProductKnowledge);
                }
                // Start time of the whole loop. It is used only for the performance record written
                // after a fully successful run.
                DateTime dtStart = DateTime.Now;
                foreach (var fileStruct in PKFileList)
                {
                    bool getFileFromTempCache = false;

                    // Cancellation is checked before each chunk. Returning here still runs the
                    // finally block, which releases any cache lock.
                    if (ThreadHelper.oThreadedUI.Canceled)
                        return false;
                    // A one-based count of attempted chunks. It drives refreshLock and not the
                    // progress values.
                    numFilesDownloaded++;
                    if (!bUsingPkDownloadThread)
                    {
                        // In per-file mode the bar is reset to range 0..1 with step 1, so a single
                        // update fills it for this chunk.
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetupSetupProgressBar, 0, 1, 1);
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileName, fileStruct.FileName);
                    }
                    else
                    {
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileName, fileStruct.FileName);
                    }

                    // Directories are created, hidden, only when not running as a service. In the
                    // service case nothing is written to the temp folder, except that a chunk
                    // reused from an earlier temp folder is still copied there.
                    if (!RunningFromService)
                    {
                        // Used only for its DirectoryName, the chunk's own subfolder beneath
                        // sTempPath, which may be deeper than sTempPath itself.
                        var info = new FileInfo(sTempPath + fileStruct.FileName);
                        //make sure the temp directory exists
                        var dirInfo = new DirectoryInfo(sTempPath);
                        if (!dirInfo.Exists)
                        {
                            dirInfo.Create();
                            dirInfo.Attributes = FileAttributes.Hidden;
                        }
                        dirInfo = null;
                        //make sure the destination directory exists
                        var subDirInfo = new DirectoryInfo(info.DirectoryName);
                        if (!subDirInfo.Exists)
                        {
                            subDirInfo.Create();
                            subDirInfo.Attributes = FileAttributes.Hidden;
                        }
                        subDirInfo = null;
                    }

                    // Stays null unless GetChunkedNZipped fills it. Chunks reused from an earlier
                    // temp folder or copied from the cache never load their bytes here.
                    byte[] thisFile = null;
                    // The per-chunk timer runs only in per-file mode. In thread mode the rate
                    // fields are shown as "--".
                    if (!bUsingPkDownloadThread)
                    {
                        m_oDownloadInfo.StartTimer();
                    }

                    //every 50th file, we'll see if our lock is expired
                    //we do this because we got our lock at the brand level, which has all files in it, so could potentially take longer than our default lock time
                    var refreshLock = numFilesDownloaded % 50 == 0;

                    string remainingHostDownloadPath;
                    // Chunk names may already include BraberenBasePath. The prefix is added
                    // only when it is absent, so it is never doubled.
                    if (fileStruct.FileName.IndexOf(BraberenBasePath) == -1)
                    {
                        remainingHostDownloadPath = BraberenBasePath + fileStruct.FileName;
                    }
                    else
                    {
                        remainingHostDownloadPath = fileStruct.FileName;
                    }
                    var fileFoundInPreviousTemp = false;

                    // A chunk is reused from an earlier temp folder only when its size equals the
                    // expected size exactly. The "Braberen" text is removed from the path
                    // because those folders are laid out without it. The first match wins.
                    foreach (string previousTempDirectory in m_alPreviousTempDirectories)
                    {
                        // Trimming the backslashes stops Path.Combine from treating the chunk path
                        // as rooted, which would discard previousTempDirectory. The Replace runs
                        // on the whole combined path, previousTempDirectory included.
                        var test = new System.IO.FileInfo(Path.Combine(previousTempDirectory, remainingHostDownloadPath.Trim('\\'))
                            .Replace("Braberen", ""));
                        if (test.Exists && test.Length == fileStruct.FileSize)
                        {
                            // Overwrites any copy already in the current temp folder.
                            test.CopyTo(sTempPath + fileStruct.FileName, true);

                            oAutoloaderLib.PostMessageToLogFile("A Copy of " + fileStruct.FileName + " already exists.",
                                "GetChunkedNZippedPKFilesForBrand", false);
                            // getFileFromTempCache tells later steps that the bytes are on disk in
                            // sTempPath and not in thisFile.
                            fileSucceeded = fileFoundInPreviousTemp = getFileFromTempCache = true;
                            break;
                        }
                    }

                    // These stay None and Success when the chunk was reused from an earlier temp
                    // folder, so the log then reports the source as None.
                    DownloadSources downloadSource = DownloadSources.None;
                    AutoloaderReturnCode autoloaderReturnCode = AutoloaderReturnCode.Success;
                    if (!fileFoundInPreviousTemp)
                    {
                        if (HandleManualFiles)
                        {
                            // Manual chunks are copied straight from the cache into the temp
                            // folder and never downloaded. A failed copy leaves downloadSource as
                            // None.
                            fileSucceeded = oAutoloaderLib.CopyFileChunkFromCache(remainingHostDownloadPath, sTempPath + fileStruct.FileName, fileStruct.FileSize);
                            if (fileSucceeded)
                            {
                                getFileFromTempCache = true;
                                downloadSource = DownloadSources.FromCache;
                            }
                        }
                        else
                        {
                            // GetChunkedNZipped fills thisFile and reports bFileUpdated,
                            // downloadSource and autoloaderReturnCode. The global-cache path
                            // argument is null here, unlike in GetChunkedNZippedFiles.
                            fileSucceeded = oAutoloaderLib.GetChunkedNZipped
                            (
                                ref thisFile, remainingHostDownloadPath, fileStruct.FileSize
                                , serverIp, refreshLock, globalDataCacheOccurredOk
                                , ref bFileUpdated, out downloadSource, ref autoloaderReturnCode
                                , globalDataCacheIsValid, null
                            );
                        }
                    }

                    // A server-updating reply stops the whole run before the chunk's result is
                    // counted. It uses m_oALThreadHelper and not the ThreadHelper argument,
                    // cancelling directly in silent mode or after a message box otherwise.
                    if (autoloaderReturnCode == AutoloaderReturnCode.ServerUpdating)
                    {
                        oAutoloaderLib.PostMessageToLogFile(AUTOLOADER_DISABLED_MESSAGE, "Autoloader.GetFileChunkedNZipped");
                        
                        if (IsSilentMode)
                        {
                            m_oALThreadHelper.oThreadedUI.CancelAutoloader(AutoloaderLib.AutoloaderBaseCampCancelType.AutoCancel);
                        }
                        else
                        {
                            MessageBox.Show(Strings.AutoloaderDisabledMessage, "Autoloader", MessageBoxButtons.OK, MessageBoxIcon.None);
                            RunDelegateOnThreadedUI(m_oALThreadHelper.oThreadedUI, m_oALThreadHelper.oDCancelAutoloader, new object[] { AutoloaderBaseCampCancelType.AutoCancel });
                        }
                        return false;
                    }

                    // A failed chunk also ends the loop through the break below, so later chunks
                    // aren't tried and overallSuccess stays false.
                    overallSuccess &= fileSucceeded;
                    if (fileSucceeded)
                    {
                        oAutoloaderLib.PostMessageToLogFile("Updated file " + fileStruct.FileName + ".[Download Source: " + downloadSource + "]", "Autoloader.GetChunkedNZippedPKFilesForBrand");

                        double totalKbytes;

                        // Size is read from the file on disk when the chunk was copied, because
                        // thisFile is null in that case.
                        if (getFileFromTempCache)
                        {
                            var left = new FileInfo(sTempPath + fileStruct.FileName);
                            totalKbytes = left.Length / 1024d;
                        }
                        else
                        {
                            totalKbytes = thisFile.Length / 1024d;
                        }

                        //Download any information that we have
                        if (!bUsingPkDownloadThread)
                        {
                            m_oDownloadInfo.StopTimer(totalKbytes);
                        }
                        // Adds this chunk to the running kilobyte totals. bFileUpdated keeps
                        // whatever value the last GetChunkedNZipped call set.
                        m_oDownloadInfo.AddToTotalFilesKB(bFileUpdated, totalKbytes);

                        //write the file to the temp directory and store the file path in a list for the installer thread
                        if (!RunningFromService && !getFileFromTempCache)
                        {
                            File.WriteAllBytes(sTempPath + fileStruct.FileName, thisFile);
                        }

                        // Per-file mode steps both bars, refreshes percent, time left and rate,
                        // and marks the chunk in the files manifest unless it is a manual file.
                        if (!bUsingPkDownloadThread)
                        {
                            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateTotalProgressBar);
                            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateProgressBar);
                            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetPercentCompleted, m_oDownloadInfo.PercentCompleted.ToString());
                            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, m_oDownloadInfo.EstTimeLeft);
                            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetTransferRate, m_oDownloadInfo.CurrentAvgTransferRate.ToString("f2"));
                            if (!HandleManualFiles) UpdateFilesManifest(fileStruct.FileName, pkManifestFullPath);
                        }
                        else
                        {
                            // Trace with increment 34: chunk 1 raises the bar to 34 and chunk 2 to
                            // 68. Chunk 3 resets it to 0, steps the total bar once and then adds
                            // 34. The pattern repeats, so the total bar advances once per three
                            // chunks.
                            fileSpecificProgressPart++;
                            if (fileSpecificProgressPart == 3
                            )
                            {
                                fileSpecificProgressPart = 0;
                                RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetupSetupProgressBar
                                    , 0
                                    , ThreadHelper.oTStatus.MaxProgressBarValue
                                    , overallBarIncrement);
                                RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateTotalProgressBar);
                            }
                            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateProgressBarInt, overallBarIncrement);
                            // Percent is the total bar's current value over its maximum. For
                            // example, 45 of 180 gives 0.25, then 25, shown rounded to two
                            // decimals.
                            var totalCompletedPercentage = Convert.ToSingle(Convert.ToSingle(RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDGetCurrentTotalProgressBarValue)) / ThreadHelper.oTStatus.MaxTotalProgressBarValue);
                            totalCompletedPercentage *= 100;
                            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetPercentCompleted, Convert.ToString((decimal)Math.Round((decimal)totalCompletedPercentage, 2)));
                            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, "--");
                            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetTransferRate, "--");
                            // Thread mode marks progress through UpdatePKManifest instead of
                            // UpdateFilesManifest, and also skips manual files.
                            if (!HandleManualFiles) UpdatePKManifest(fileStruct.FileName, pkManifestFullPath);
                        }

                        //if the data came from the disk or it first hand, save it to cache
                        if (cacheAndDatacacheOccurredOk)
                        {
                            if (fileFoundInPreviousTemp)
                            {
                                // A reused chunk is read back from the temp folder so that its
                                // bytes can be written to the cache.
                                thisFile = File.ReadAllBytes(sTempPath + fileStruct.FileName);
                            }

                            // The cache entry is keyed by the same path used to fetch the chunk.
                            oAutoloaderLib.WriteFileToCache(remainingHostDownloadPath, thisFile);
                        }
                    }
                    else
                    {
                        // The timer is stopped with zero kilobytes so a failed chunk adds nothing
                        // to the transfer rate.
                        m_oDownloadInfo.StopTimer(0);

                        string downloadSourceMessage = "Failed to update file " + fileStruct.FileName + ".[Download Source: " + downloadSource + "]";
                        oAutoloaderLib.PostMessageToLogFile(downloadSourceMessage, "Autoloader.GetChunkedNZippedPKFilesForBrand", true);

                        break;
                    }
                }

                //Updates the version file to the last version in the pkfilelist
                if (overallSuccess & cacheAndDatacacheOccurredOk)
                {
                    oAutoloaderLib.UpdateVersionFile(appPath, PKFileList.Version.ToString());
                }
                if(overallSuccess)
                {
                    // Size comes from the expected FileSize values, not from the bytes received or
                    // copied.
                    double KBytesUpdated = PKFileList.Sum(x => x.FileSize) / 1024d;
                    DateTime dtEnd = DateTime.Now;

                    AutoloaderDownloadPerformanceData oPerformanceData = new AutoloaderDownloadPerformanceData();
                    oPerformanceData.StartTime = dtStart;
                    oPerformanceData.EndTime = dtEnd;
                    // Formatting with "#0.00" and parsing back rounds the values to two decimals.
                    oPerformanceData.AutoloaderDownloadSize = Convert.ToDouble(KBytesUpdated.ToString("#0.00"));
                    oPerformanceData.AutoloaderDownloadAvgTransferRate = Convert.ToDouble(m_oDownloadInfo.CurrentAvgTransferRate.ToString("#0.00"));
                    oPerformanceData.RunningFromService = RunningFromService;
                    oPerformanceData.TotalsFilesKBFromWebServices = Convert.ToDouble(KBytesUpdated.ToString("#0.00"));
                    oPerformanceData.CacheType = oAutoloaderLib.GetCacheType();
                    oPerformanceData.RunFromBaseCamp = m_bRunFromBaseCamp;
                    oPerformanceData.RunWithUI = !IsSilentMode;
                    oPerformanceData.TotalChunks = PKFileList.Count;
                    // Without a brand, BrandID is left at the record's default.
                    if (BrandToDownload != null) { oPerformanceData.BrandID = BrandToDownload.BrandID; }
                    oPerformanceData.IsBinaryPatch = GetPatchFiles;

                    // A performance record is added only when overallSuccess is true.
                    m_oAutoloaderPerformanceDataContainer.Add(oPerformanceData);
                }

                if (!overallSuccess)
                {
                    oAutoloaderLib.PostMessageToLogFile("Some parts of updating PK failed", "Autoloader.GetChunkedNZippedPKFilesForBrand", true);
                }
            }
            catch (Exception ex)
            {
                // Any exception in the setup or the loop is logged and turns the result into
                // false. The finally block still releases the lock.
                oAutoloaderLib.PostMessageToLogFile("Exception Occurred: " + ex.Message, "Autoloader.GetChunkedNZippedPKFilesForBrand", true);
                overallSuccess = false;
            }

            finally
            {
                //Release the lock
                if (m_sCacheLock != null && m_sCacheLock.Length > 0)
                {
                    oAutoloaderLib.RemoveLock(m_sCacheLock);
                    m_sCacheLock = string.Empty;
                    // The cancel button is re-enabled here only in per-file mode and only when a
                    // lock was held.
                    if (!bUsingPkDownloadThread)
                    {
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDEnableCancelBtn);
                    }
                }
            }

            return overallSuccess;

        }

        /// <summary>
        /// Gets all the files in the FileStructList from the server, unzips them if they are zipped,
        /// decrypts them if necessary, then resaves them in the desired location.
        /// </summary>
        private bool GetChunkedNZippedFiles(AutoloaderStatusThreadHelper ThreadHelper,
            FileStructList fileList,
            ref List<string> cacheValidationErrors, ref DownloadSources downloadSource)
        {
            // Downloads every chunk of a general file list from UpdateServer. fileList.AppPath is
            // prefixed to each chunk's path. Failures are recorded in m_sAutoloaderErrorMessage,
            // and downloadSource reports the source of the last chunk attempted.
            RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateStatus, Strings.Downloading);

            // Stays false until setup is done, so an exception before the loop returns false. It
            // is set to true just before the loop.
            var overallSuccess = false;
            bool fileUpdated = false;
            var cacheAndDatacacheOccurredOk = false;
            var globalDataCacheOccurredOk = false;
            var globalDataCacheIsValid = false;

            

            try
            {
                // Here, we want to pull the name of the list to get our manifest location
                var firstFile = fileList.Count > 0 ? fileList[0].FileName : string.Empty;

                // Here, we get the name to turn into a "Directory"
                // If we expect a normal list of files - we will have a full list of files "Configurator\\53\\**.zip", we want the directory name "53"
                // If we expect a binary patch list of files - we will have a single file "Configurator\\pk5003.patch.zip", we want to query the (5003) value

                var unVersionedDirectory = firstFile.Substring(firstFile.LastIndexOf("\\"));

                // Trim off .zip extension 
                unVersionedDirectory = unVersionedDirectory.Substring(0, unVersionedDirectory.LastIndexOf(".")); // Unversioned Directory Contains ".zip" still
                // Trace: firstFile "Configurator\53\abc.zip" gives unVersionedDirectory "\abc" and
                // manifestPath "Configurator\53". A patch file "Configurator\pk5003.patch.zip"
                // gives "\pk5003.patch" and "Configurator". An empty list or a name with no
                // backslash makes Substring throw, so the call is caught and returns false.
                var manifestPath = firstFile.Remove(firstFile.IndexOf(unVersionedDirectory));

                // The cache paths, lock and version file all use this AppPath-prefixed folder.
                manifestPath = fileList.AppPath + manifestPath;



                if (oAutoloaderLib.DataCacheEnabled)
                {
                    string lockFilename = String.Empty;
                    string macLockFilename = String.Empty;

                    long? totalFilesExpectedSize = null;
                    if (oAutoloaderLib.DoValidateCacheTotalFileSize())
                        totalFilesExpectedSize = fileList.Sum(x => x.FileSize);

                    // The lock name is unVersionedDirectory without its leading backslash, such as
                    // "abc" or "pk5003.patch". Unlike the brand method, no mac-level flag is
                    // passed here.
                    if (oAutoloaderLib.GetCacheLock(ThreadHelper,
                        ref lockFilename, ref macLockFilename,
                        manifestPath, unVersionedDirectory.TrimStart('\\') /*Zip Name*/,
                        fileList.Count, fileList.Version.ToString(),
                        totalFilesExpectedSize, ref cacheValidationErrors, false))
                    {
                        // The same priority applies as in the brand method: a mac lock enables
                        // cache write-back and the version-file update, while a plain lock only
                        // feeds GetChunkedNZipped.
                        if (!string.IsNullOrEmpty(macLockFilename))
                        {
                            cacheAndDatacacheOccurredOk = true;
                            m_sCacheLock = macLockFilename;
                        }
                        else if (!string.IsNullOrEmpty(lockFilename))
                        {
                            globalDataCacheOccurredOk = true;
                            m_sCacheLock = lockFilename;
                        }
                    }
                }




                if (oAutoloaderLib.GlobalDataCacheServerInfo.IsValid(false) && !oAutoloaderLib.IsInternalUser)
                {
                    // Global-cache validity is checked against manifestPath\Version, for example
                    // "Configurator\53\53".
                    globalDataCacheIsValid = oAutoloaderLib.IsGlobalDataCacheValid(manifestPath + "\\" + fileList.Version, fileList.Count, fileList.Version.ToString());
                    if (globalDataCacheIsValid && !oAutoloaderLib.DataCacheEnabled)
                    {
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateStatus, Strings.DownloadingFromGlobalCache);
                    }
                }

                bool fileSucceeded = false;
                overallSuccess = true;

                int numFilesDownloaded = 0;
                // This method never calls PickBestServerForPK and always downloads from
                // UpdateServer.
                string serverIp = UpdateServer;
                foreach (var fileStruct in fileList)
                {
                    // Returning on cancel still runs the finally block, which re-enables the
                    // cancel button.
                    if (ThreadHelper.oThreadedUI.Canceled)
                        return false;
                    numFilesDownloaded++;
                    // Each chunk gets its own 0..1 bar with step 1, filled by the single update
                    // after success.
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetupSetupProgressBar, 0, 1, 1);
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileName, fileStruct.FileName);
                    

                    // Only if we are not RunningFromService
                    //make sure the install directory exists
                    if (!RunningFromService)
                    {
                        // First we need to create the tempDirectory
                        // If anybody else comes through prior to us removing this directory - they will attempt to also create it - and they won't fail
                        // https://msdn.microsoft.com/en-us/library/aa312068(v=vs.60).aspx
                        var mainDirInfo = new DirectoryInfo(TempDirectory);
                        // TempDirectory and the chunk's subfolder are both created hidden.
                        // DirectoryInfo.Create doesn't fail when the folder already exists.
                        if (!mainDirInfo.Exists)
                        {
                            mainDirInfo.Create();
                            mainDirInfo.Attributes = FileAttributes.Hidden;
                        }
                        mainDirInfo = null;
                        //make sure the destination directory exists
                        var fileinfo = new FileInfo(TempDirectory + fileStruct.FileName);
                        // The chunk's name may carry subfolders, so its parent folder is created
                        // separately from TempDirectory.
                        var dirInfo = new DirectoryInfo(fileinfo.DirectoryName);
                        if (!dirInfo.Exists)
                        {
                            dirInfo.Create();
                            dirInfo.Attributes = FileAttributes.Hidden;
                        }
                        dirInfo = null;
                    }

                    byte[] thisFile = null;
                    // The timer runs for every chunk here, because this method has no thread mode.
                    m_oDownloadInfo.StartTimer();

                    //every 50th file, we'll see if our lock is expired
                    //we do this because we got our lock at the brand level, which has all files in it, so could potentially take longer than our default lock time
                    var refreshLock = numFilesDownloaded % 50 == 0;

                    AutoloaderReturnCode autoloaderReturnCode = AutoloaderReturnCode.Success;
                    // When the global cache is valid, the last argument is manifestPath\Version
                    // plus the chunk's last path segment. For example, "Configurator\53" + "\53" +
                    // "\abc.zip" gives "Configurator\53\53\abc.zip". Otherwise it is null.
                    fileSucceeded = oAutoloaderLib.GetChunkedNZipped
                        (
                            ref thisFile, fileList.AppPath + fileStruct.FileName, fileStruct.FileSize
                            , serverIp, refreshLock, globalDataCacheOccurredOk
                            , ref fileUpdated, out downloadSource, ref autoloaderReturnCode
                            , globalDataCacheIsValid, globalDataCacheIsValid ? manifestPath + "\\" + fileList.Version + fileStruct.FileName.Substring(fileStruct.FileName.LastIndexOf("\\")) : null
                        );

                    if (autoloaderReturnCode == AutoloaderReturnCode.ServerUpdating)
                    {
                        // The disabled message is stored in m_sAutoloaderErrorMessage as well as
                        // logged, overwriting any earlier message.
                        m_sAutoloaderErrorMessage = AUTOLOADER_DISABLED_MESSAGE;
                        oAutoloaderLib.PostMessageToLogFile(AUTOLOADER_DISABLED_MESSAGE, "Autoloader.GetFileChunkedNZipped");

                        if (IsSilentMode)
                        {
                            m_oALThreadHelper.oThreadedUI.CancelAutoloader(AutoloaderLib.AutoloaderBaseCampCancelType.AutoCancel);
                        }
                        else
                        {
                            // We need to do this to get messagewindow to pop up synchronously in GetFiles. (Like it does on LayoutVersion)
                            MessageBox.Show(Strings.AutoloaderDisabledMessage, "Autoloader", MessageBoxButtons.OK, MessageBoxIcon.None);

                            RunDelegateOnThreadedUI(m_oALThreadHelper.oThreadedUI, m_oALThreadHelper.oDCancelAutoloader, new object[] { AutoloaderBaseCampCancelType.AutoCancel });
                        }

                        return false;
                    }

                    overallSuccess &= fileSucceeded;
                    if (fileSucceeded)
                    {
                        // Every successful chunk here comes from GetChunkedNZipped, so thisFile
                        // holds its bytes.
                        double totalKbytes = thisFile.Length / 1024d;

                        // Download any information that we have
                        m_oDownloadInfo.StopTimer(totalKbytes);
                        m_oDownloadInfo.AddToTotalFilesKB(fileUpdated, totalKbytes);

                        //if the data came from the disk or it first hand, save it to cache
                        if (cacheAndDatacacheOccurredOk)
                        {
                            oAutoloaderLib.WriteFileToCache(fileList.AppPath + fileStruct.FileName, thisFile);
                        }

                        //write the file to the temp directory and store the file path in a list for the installer thread
                        if (!RunningFromService)
                        {
                            File.WriteAllBytes(TempDirectory + fileStruct.FileName, thisFile);
                        }
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateTotalProgressBar);
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateProgressBar);
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetPercentCompleted, m_oDownloadInfo.PercentCompleted.ToString());
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, m_oDownloadInfo.EstTimeLeft);
                        RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetTransferRate, m_oDownloadInfo.CurrentAvgTransferRate.ToString("f2"));

                        // The files manifest is updated only when the list names one.
                        if (!String.IsNullOrEmpty(fileList.ManifestFileName)) { UpdateFilesManifest(fileStruct.FileName, fileList.ManifestFileName); }
                    }
                    else
                    {
                        // The timer is stopped with zero kilobytes so a failed chunk adds nothing
                        // to the transfer rate.
                        m_oDownloadInfo.StopTimer(0);
                        string downloadSourceMessage = "Failed to update file " + fileStruct.FileName + ".[Download Source: " + downloadSource + "]";
                        // ?? keeps the first error already recorded, so a later failure doesn't
                        // replace it.
                        m_sAutoloaderErrorMessage = m_sAutoloaderErrorMessage ?? downloadSourceMessage;
                        oAutoloaderLib.PostMessageToLogFile(downloadSourceMessage, "AutoloaderManager.GetChunkedNZippedFiles", true);

                        break;
                    }
                }

                //Updates the version file to the last version in the cachefilelist only if the cache is used
                if (overallSuccess && cacheAndDatacacheOccurredOk && fileList.Version > 0)
                {
                    oAutoloaderLib.UpdateVersionFile(manifestPath, fileList.Version.ToString());
                }
            }
            catch (Exception ex)
            {
                // The exception message is stored only if no earlier error was recorded.
                overallSuccess = false;
                string errorMessage = "Exception Occurred: " + ex.Message;
                m_sAutoloaderErrorMessage = m_sAutoloaderErrorMessage ?? errorMessage;
                oAutoloaderLib.PostMessageToLogFile(errorMessage, "AutoloaderManager.GetChunkedNZippedFiles", true);
            }

            finally
            {
                //release lock
                if (m_sCacheLock != null && m_sCacheLock.Length > 0)
                {
                    // Releases the lock taken above and clears the shared field so later calls
                    // don't release it again.
                    oAutoloaderLib.RemoveLock(m_sCacheLock);
                    m_sCacheLock = string.Empty;
                    RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDEnableCancelBtn);
                }
                // This runs whether or not a lock was held, so the cancel button is re-enabled on
                // every exit. With a lock, the call is made twice.
                RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDEnableCancelBtn);
            }

            return overallSuccess;
        }

        /// <summary>
        /// Updates the status of the Manifest Node specified to show that that node has been updated.
        /// </summary>
        /// <param name="nodeType">Enum that specifies which section to updated in the manifest.</param>
        private void UpdateManifestNode(AutoloaderLib.Shared.NodeTypes nodeType)
        {
            try
            {
                //open the manifest file
                bool error = false;
                // The manifest is always AutoloaderManifest.xml under RootDirectory. A missing or
                // unreadable file ends up in the catch below.
                string manifestFilePath = Path.Combine(RootDirectory, "AutoloaderManifest.xml");
                var manifestFile = new XmlDocument();
                manifestFile.Load(manifestFilePath);
                XmlNodeList updateStatuses = null;

                if (manifestFile.DocumentElement != null)
                {
                    // GetNodeName's result is used as a relative XPath, so only direct children of
                    // the root element with that name are matched.
                    updateStatuses = manifestFile.DocumentElement.SelectNodes(GetNodeName(nodeType));
                }

                if (updateStatuses != null)
                {
                    // Every attribute of every matched node whose value is "open" is set to
                    // "closed", whatever the attribute's name.
                    foreach (XmlNode node in updateStatuses)
                    {
                        foreach (XmlAttribute att in node.Attributes)
                        {
                            if (att.Value == "open")
                            {
                                // Despite its name, error is set to true when at least one value
                                // was changed.
                                error = true;
                                att.Value = "closed";
                            }
                        }
                    }


                    //make sure the status has been updated
                    if (!error)
                    {
                        // When nothing was open, the failure is logged and the document is not
                        // saved. A missing root element skips both the log and the save.
                        oAutoloaderLib.PostMessageToLogFile("Failed to update status for " + nodeType.ToString(), "Autoloader.UpdateManifestNode", true);
                        return;
                    }

                    //save the file
                    manifestFile.Save(manifestFilePath);
                }
            }
            catch (Exception ex)
            {
                // Load, XPath and save errors are logged as errors and not rethrown.
                oAutoloaderLib.PostMessageToLogFile("Error occurred trying to update the manifest node: " + ex.Message, "Autoloader.UpdateManifestNode", true);
            }
        }

        /// <summary>
        /// Takes a NodeTypes and returns the corresponding XML Node Name.
        /// </summary>
        private string GetNodeName(AutoloaderLib.Shared.NodeTypes nodeType)
        {
            // Any node type not listed below maps to the empty string.
            string name = string.Empty;
            switch (nodeType)
            {
                case AutoloaderLib.Shared.NodeTypes.PK:
                    name = "ProductKnowledge";
                    break;
                case AutoloaderLib.Shared.NodeTypes.Configurator:
                    name = "Configurator";
                    break;
                case AutoloaderLib.Shared.NodeTypes.BraberenDB:
                    name = "BraberenDB";
                    break;
                case AutoloaderLib.Shared.NodeTypes.ReportingDB:
                    name = "ReportingDB";
                    break;
                case AutoloaderLib.Shared.NodeTypes.ConvertBraberenDB:
                    name = "ConvertBraberenDB";
                    break;
                case AutoloaderLib.Shared.NodeTypes.ChangeBraberenDBPassword:
                    name = "ChangeBraberenDBPassword";
                    break;
                // Some XML names differ from the enum names: Databases maps to "DBIntegration" and
                // SqlToAccessDatabases to "SqlToAccess".
                case AutoloaderLib.Shared.NodeTypes.Databases:
                    name = "DBIntegration";
                    break;
                case AutoloaderLib.Shared.NodeTypes.SqlToAccessDatabases:
                    name = "SqlToAccess";
                    break;
                case AutoloaderLib.Shared.NodeTypes.BrandedDatabases:
                    name = "BrandedDatabases";
                    break;
                case AutoloaderLib.Shared.NodeTypes.AutoloaderUpdates:
                    name = "AutoloaderUpdates";
                    break;
                default:
                    break;
            }
            return name;
        }

        /// <summary>
        /// Takes a file name and updates the corresponding file node to show it has been updated.
        /// </summary>
        private void UpdateFilesManifest(string finishedFile, string manifestFile)
        {
            try
            {
                //open the manifest file
                bool error = false;
                var manifestFileContents = new XmlDocument();
                // manifestFile is a full path here, and the whole document is loaded and rewritten
                // for each finished file.
                manifestFileContents.Load(manifestFile);
                // Every File node whose name matches is updated, so duplicate entries are all
                // closed.
                foreach (XmlNode node in manifestFileContents.SelectNodes("/AutoloaderManifest/Files/File"))
                {
                    // Attributes are scanned in document order. An "open" value is closed only
                    // when it appears after the matching name attribute on the same node.
                    bool keepChecking = false;
                    foreach (XmlAttribute att in node.Attributes)
                    {
                        // The name must equal finishedFile exactly, with the same case and the
                        // same path form.
                        if (att.Name == "name" && att.Value == finishedFile)
                        {
                            keepChecking = true;
                        }
                        //also update the attribute to show the file has been updated
                        if (att.Value == "open" && keepChecking)
                        {
                            // error becomes true once any value was closed, and then the document
                            // is saved.
                            error = true;
                            att.Value = "closed";
                        }
                    }
                }

                //make sure the status has been updated
                if (!error)
                {
                    // An unmatched or already closed file is logged as a plain message, not as an
                    // error, and the file isn't saved.
                    oAutoloaderLib.PostMessageToLogFile("Failed to update status for file " + finishedFile, "Autoloader.UpdateFileManifest", false);
                }
                else
                {
                    //save the file
                    manifestFileContents.Save(manifestFile);
                }
            }
            catch (Exception ex)
            {
                // Failures here are logged as non-critical and never stop the download loop that
                // calls this method.
                oAutoloaderLib.PostMessageToLogFile(string.Format("Ignoring non-critical issue updating {0}: {1}", manifestFile, ex.Message), "Autoloader.UpdateFileManifest", false);
            }
        }
    }
}
