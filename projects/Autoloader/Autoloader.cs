/*
 * Downloads by chunks: two SQL-to-Access fetchers pull a table, or one of its incremental updates,
 * chunk by chunk from AutoloaderLib into a stream the caller opened, and may read or fill the
 * shared data cache along the way. GetApplicationFiles walks the files RunUpdate read from the
 * manifest and closes each one's entry as it lands in the temp folder. GetPKFiles runs a PK
 * download in two passes, first the patch files and then the full ones, and
 * GetChunkedNZippedManualPKFiles fetches the manual files for each brand. All of them share
 * m_oDownloadInfo, which InitializeProgressBar resets, and the status window, which they reach
 * through RunDelegateOnThreadedUI. The SQL fetchers also hold a cache lock in m_sCacheLock and
 * release it before they return.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using System.Diagnostics;
using System.Security.AccessControl;
using System.Management;
using System.Runtime.InteropServices;
using ZALDETIA.AutoloaderLib;
using ZALDETIA.AutoloaderLib.Shared;
using ZALDETIA.Autoloader.Shared;

namespace ZALDETIA.Autoloader
{
    public partial class Autoloader
    {
        #region Process File chunks with or without compression

        /// <summary>
        /// Get UpdateTable all in chunks compressed.
        /// </summary>
        /// <param name="DatabaseName"></param>
        /// <param name="TableName"></param>
        /// <param name="IsInternalUser"></param>
        /// <param name="FilterRecord"></param>
        /// <param name="Version"></param>
        /// <returns>AutoloaderReturnCode</returns>
        private AutoloaderReturnCode GetSqlToAccessIncrementalUpdateChunkedNZipped(AutoloaderStatusThreadHelper ThreadHelper, ref System.IO.FileStream fileStream, SqlToAccessIncrementalUpdate IncrementalUpdate, string DatabaseName, string TableName, bool IsInternalUser, Guid FilterRecord, int Version, bool startTimer, bool AllowDataCache)
        {
            // Chunks are numbered from 1, so the loop fetches chunks 1 to totalCount inclusive;
            // the catch block's log message reports this counter.
            int chunkCount = 1;
            int totalCount = 0;
            // This stays Success unless something fails. A failure is reported through bResult,
            // which turns into SystemError at the end, and a cancel returns Canceled straight from
            // the loop.
            AutoloaderReturnCode returnCode = AutoloaderReturnCode.Success;
            bool bResult = true;
            string sCachePath = string.Empty;
            string sFilePrefix = string.Empty;
            bool bWriteToDataCache = false;
            bool bReadFromDataCache = false;
            bool bFileExistsInCache = false;

            // Shown in the window and used in every log line. It takes its version from
            // IncrementalUpdate, while the cache path below uses the Version parameter.
            string sTitle = DatabaseName + "." + TableName + " Filter: " + FilterRecord.ToString() + " Version: " + IncrementalUpdate.Version.ToString();
            try
            {
                // The chunk count comes with the update record itself, so no server call is needed
                // here to learn the total, unlike GetSqlToAccessFileChunkedNZipped.
                totalCount = IncrementalUpdate.ChunkCount;
                this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileName, sTitle);
                // Resets the chunk counters and the bar to totalCount steps of one and carries the
                // last average rate forward. The timer is started per chunk below, only when
                // startTimer is set.
                InitializeProgressBar(totalCount, 1, false, ThreadHelper);
                byte[] byteArray = null;
                // The cache is used only when both the caller and the configuration allow it.
                // Otherwise every chunk comes from the download sources, with an empty cache file
                // name.
                if (AllowDataCache && oAutoloaderLib.DataCacheEnabled)
                {
                    #region Set up CachePath & FilePrefix
                    string sToCachePath = string.Empty;
                    string sFromCachePath = string.Empty;
                    // For example, database "Data", an internal user, table "T", filter G and
                    // version 7 give \Braberen\Data.mdb\Internal\T\G\7. A missing database or
                    // table name drops that segment.
                    sCachePath = @"\Braberen\" + (string.IsNullOrEmpty(DatabaseName) ? string.Empty : DatabaseName + ".mdb\\")
                        + (IsInternalUser ? "Internal" : "External") + "\\" + (string.IsNullOrEmpty(TableName) ? string.Empty : TableName + "\\") + FilterRecord.ToString() + "\\" + Version.ToString();

                    // With version 7, chunk 3 is cached as 7.zip.3 inside the folder above.
                    sFilePrefix = Version.ToString() + ".zip.";
                    #endregion
                    List<string> errorCodes = new List<string>();
                    // The lock decides the cache's role. A non-empty sFromCachePath makes this run
                    // write the chunks it gets into the cache. A non-empty sToCachePath makes it
                    // read them from the cache. If neither is set, the cache is not used.
                    if (oAutoloaderLib.GetCacheLock(ThreadHelper, ref sToCachePath, ref sFromCachePath, sCachePath, sFilePrefix, totalCount, IncrementalUpdate.Version.ToString(), null, ref errorCodes))
                    {
                        // The path that was locked is kept in the shared m_sCacheLock field, so
                        // that the finally block can release it however the method exits.
                        if (!string.IsNullOrEmpty(sFromCachePath))
                        {
                            bWriteToDataCache = true;
                            this.m_sCacheLock = sFromCachePath;
                        }
                        else if (!string.IsNullOrEmpty(sToCachePath))
                        {
                            bReadFromDataCache = true;
                            this.m_sCacheLock = sToCachePath;
                        }
                    }

                    // Validation errors are only logged, with no brand or server record, and the
                    // download goes on whatever the lock's outcome.
                    if (errorCodes.Count > 0)
                    {
                        LogCacheValidationErrors(errorCodes, null, null);
                    }
                }

                DownloadSources currentDownloadSource = DownloadSources.None;
                string sCacheFile = string.Empty;
                // The loop stops after the last chunk or after the first failed one. bResult is
                // also cleared by the break below.
                while (bResult && chunkCount <= totalCount)
                {
                    // A cancel returns at once, but the finally block still closes the stream and
                    // releases the cache lock.
                    if (ThreadHelper.oThreadedUI.Canceled)
                        return AutoloaderReturnCode.Canceled;

                    sCacheFile = string.Empty;
                    // Only when reading from the cache is the chunk's cache file named. An empty
                    // name leaves the chunk to AutoloaderLib's other sources.
                    if (bReadFromDataCache)
                        sCacheFile = Path.Combine(sCachePath, sFilePrefix + chunkCount.ToString());

                    if (startTimer)
                        this.m_oDownloadInfo.StartTimer();

                    // Fills byteArray with this chunk, sets bFileExistsInCache when it came from
                    // the cache, and reports where it came from in currentDownloadSource. The
                    // Base64 flag is passed on as the update says.
                    bResult &= oAutoloaderLib.GetSqlToAccessIncrementalUpdateChunkedNZipped(ref byteArray, IncrementalUpdate.UpdateID, chunkCount, sCacheFile, ref bFileExistsInCache, IncrementalUpdate.Base64, out currentDownloadSource);
                    if (bResult)
                    {
                        // Sizes are in kilobytes: a 51,200-byte chunk counts as 50 KB, both for
                        // the rate and for the download total.
                        double bytes = byteArray.Length / 1024d;
                        if (startTimer)
                            this.m_oDownloadInfo.StopTimer(bytes);

                        this.m_oDownloadInfo.AddToTotalFilesKB(bFileExistsInCache, bytes);
                        // When this run fills the cache, each chunk is written under the same name
                        // a later reading run will look for.
                        if (bWriteToDataCache)
                        {
                            sCacheFile = Path.Combine(sCachePath, sFilePrefix + chunkCount.ToString());
                            oAutoloaderLib.WriteFileToCache(sCacheFile, byteArray);
                        }

                        #region Append file chunk to TempDirectory\SqlToAccessTableFile
                        //Check for null in case we are unpacking from an incomplete file
                        if (fileStream != null)
                        {
                            // Each chunk is appended in order and flushed at once, so the stream
                            // holds chunks 1 to n before chunk n+1 is fetched.
                            fileStream.Write(byteArray, 0, byteArray.Length);
                            fileStream.Flush();
                        }
                        #endregion

                        // The bar steps once per chunk even without timing. The percent, time-left
                        // and rate figures are shown only for timed downloads.
                        this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateProgressBar, null);
                        if (startTimer)
                        {                            
                            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetPercentCompleted, this.m_oDownloadInfo.PercentCompleted.ToString());
                            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, this.m_oDownloadInfo.EstTimeLeft);
                            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetTransferRate, this.m_oDownloadInfo.CurrentAvgTransferRate.ToString("f2"));
                        }
                        chunkCount++;
                    }
                    else
                    {
                        // A failed chunk closes the running time measure with zero kilobytes
                        // before the loop ends.
                        this.m_oDownloadInfo.StopTimer(0);

                        oAutoloaderLib.PostMessageToLogFile("Failed getting chunk " + chunkCount.ToString() + " for file " + sTitle + ".[Download Source: " + currentDownloadSource.ToString() + "]", "Autoloader.GetSqlToAccessFileChunkedNZipped", true);
                        break;
                    }
                }

                if (bResult)
                {
                    oAutoloaderLib.PostMessageToLogFile("Updating SQL To Access incremental update " + IncrementalUpdate.UpdateID.ToString() +
                                                        " for Database Name: " + DatabaseName +
                                                        " Table Name: " + TableName +
                                                        " Filter Record: " + FilterRecord.ToString() +
                                                        ".[Download Source: " + currentDownloadSource.ToString() + "]",
                                                        "Autoloader.GetSqlToAccessIncrementalUpdateChunkedNZipped", false);
                    // The cache's version file is written only after every chunk has arrived, so a
                    // cache filled part way is not marked with this version.
                    if (bWriteToDataCache)
                        oAutoloaderLib.UpdateVersionFile(sCachePath, IncrementalUpdate.Version.ToString());
                }                
            }
            catch (Exception ex)
            {
                oAutoloaderLib.PostMessageToLogFile("An exception has occurred when getting chunk " + chunkCount.ToString() + " for file " + sTitle + ": " + ex.Message, "Autoloader.GetSqlToAccessIncrementalUpdateChunkedNZipped", true);
                // An exception turns into the SystemError result below instead of passing to the
                // caller.
                bResult &= false;
            }
            finally
            {
                #region Clean up
                // The caller's stream is closed here on every path, success, failure or cancel,
                // even though it was passed in by reference.
                if (fileStream != null)
                    fileStream.Close();
                #endregion

                // Releases the lock taken above and clears the shared field, so that the next
                // download starts without a lock, then enables the window's Cancel button again.
                if (m_sCacheLock != null && m_sCacheLock.Length > 0)
                {
                    oAutoloaderLib.RemoveLock(m_sCacheLock);
                    this.m_sCacheLock = string.Empty;
                    this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDEnableCancelBtn, null);
                }
            }

            // Any failure, whether a chunk, the lock setup or an exception, comes out as
            // SystemError. A cancel has already returned Canceled from inside the loop.
            if (!bResult)
                return AutoloaderReturnCode.SystemError;

            return returnCode;
        }

        /// <summary>
        /// Get UpdateTable in chunks compressed.  Checks DataCache using Version file.
        /// </summary>
        /// <param name="DatabaseName"></param>
        /// <param name="TableName"></param>
        /// <param name="IsInternalUser"></param>
        /// <param name="FilterRecord"></param>
        /// <param name="Version"></param>
        /// <returns>AutoloaderReturnCode</returns>
        private AutoloaderReturnCode GetSqlToAccessFileChunkedNZipped(AutoloaderStatusThreadHelper ThreadHelper, ref System.IO.FileStream fileStream, string DatabaseName, string TableName, bool IsInternalUser, Guid FilterRecord, string Version, bool startTimer, bool AllowDataCache, out DownloadSources DownloadSource)
        {
            // Assigned first, so the out value is None when the chunk count cannot be fetched or
            // no chunk is downloaded. After that, each chunk call overwrites it.
            DownloadSource = DownloadSources.None;
            int chunkCount = 1;
            int totalCount = 0;
            // This starts as SystemError but is replaced by the server's answer about the chunk
            // count. Any code other than Success skips the download and is returned as it is.
            AutoloaderReturnCode returnCode = AutoloaderReturnCode.SystemError;
            bool bResult = true;
            string sCachePath = string.Empty;
            string sFilePrefix = string.Empty;
            bool bWriteToDataCache = false;
            bool bReadFromDataCache = false;
            bool bFileExistsInCache = false;

            string sTitle = DatabaseName + "." + TableName + " Filter: " + FilterRecord.ToString() + " Version: " + Version;
            try
            {
                bool isMD5;
                // Gets the table's chunk count and whether its chunks are checked by MD5. That
                // flag is passed to each chunk call below.
                returnCode = oAutoloaderLib.GetTotalFileChunkForSQLToAccess(ref totalCount, DatabaseName, TableName, IsInternalUser, FilterRecord, Version, out isMD5);
                // If the count call fails, bResult stays true, so the method returns the server's
                // code rather than SystemError.
                if (returnCode == AutoloaderReturnCode.Success)
                {
                    this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileName, sTitle);
                    InitializeProgressBar(totalCount, 1, false, ThreadHelper);
                    byte[] byteArray = null;
                    if (AllowDataCache && oAutoloaderLib.DataCacheEnabled)
                    {
                        #region Set up CachePath & FilePrefix
                        string sToCachePath = string.Empty;
                        string sFromCachePath = string.Empty;
                        // Unlike the incremental path, this one has no version folder: the table's
                        // chunks are cached directly under the filter's folder, and their version
                        // is tracked by the version file.
                        sCachePath = @"\Braberen\" + (string.IsNullOrEmpty(DatabaseName) ? string.Empty : DatabaseName + ".mdb\\")
                            + (IsInternalUser ? "Internal" : "External") + "\\" + (string.IsNullOrEmpty(TableName) ? string.Empty : TableName + "\\") + FilterRecord.ToString();

                        // For example, database "Data" and table "T" give Data.T.zip.1,
                        // Data.T.zip.2 and so on. A null database name counts as empty, so a table
                        // alone gives .T.zip.1.
                        sFilePrefix = (DatabaseName ?? string.Empty) + (string.IsNullOrEmpty(TableName) ? string.Empty : "." + TableName) + ".zip.";
                        #endregion

                        List<string> errorCodes = new List<string>();
                        if (oAutoloaderLib.GetCacheLock(ThreadHelper, ref sToCachePath, ref sFromCachePath, sCachePath, sFilePrefix, totalCount, Version, null, ref errorCodes))
                        {
                            if (!string.IsNullOrEmpty(sFromCachePath))
                            {
                                bWriteToDataCache = true;
                                this.m_sCacheLock = sFromCachePath;
                            }
                            else if (!string.IsNullOrEmpty(sToCachePath))
                            {
                                bReadFromDataCache = true;
                                this.m_sCacheLock = sToCachePath;
                            }
                        }

                        if (errorCodes.Count > 0)
                        {
                            LogCacheValidationErrors(errorCodes, null, null);
                        }
                    }

                    string sCacheFile = string.Empty;
                    while (bResult && chunkCount <= totalCount)
                    {
                        // As in the incremental path, a cancel returns before the next chunk, and
                        // the finally block still releases the lock and closes the stream.
                        if (ThreadHelper.oThreadedUI.Canceled)
                            return AutoloaderReturnCode.Canceled;

                        sCacheFile = string.Empty;
                        if (bReadFromDataCache)
                        {
                            sCacheFile = Path.Combine(sCachePath, sFilePrefix + chunkCount.ToString());                            
                        }

                        if (startTimer)
                            this.m_oDownloadInfo.StartTimer();

                        // Fetches chunk chunkCount of the table at the requested version, from the
                        // cache file when one is named, and sets DownloadSource to where it came
                        // from.
                        bResult &= oAutoloaderLib.GetSqlToAccessChunkedNZipped(ref byteArray, DatabaseName, TableName, FilterRecord, IsInternalUser, Version, chunkCount, sCacheFile, ref bFileExistsInCache, isMD5, out DownloadSource);
                        if (bResult)
                        {
                            double bytes = byteArray.Length / 1024d;
                            if (startTimer)
                                this.m_oDownloadInfo.StopTimer(bytes);

                            this.m_oDownloadInfo.AddToTotalFilesKB(bFileExistsInCache, bytes);
                            if (bWriteToDataCache)
                            {
                                sCacheFile = Path.Combine(sCachePath, sFilePrefix + chunkCount.ToString());
                                oAutoloaderLib.WriteFileToCache(sCacheFile, byteArray);
                            }

                            #region Append file chunk to TempDirectory
                            //Check for null in case we are unpacking from an incomplete file
                            if (fileStream != null)
                            {
                                fileStream.Write(byteArray, 0, byteArray.Length);
                                fileStream.Flush();
                            }
                            #endregion

                            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateProgressBar, null);
                            if (startTimer)
                            {
                                this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetPercentCompleted, this.m_oDownloadInfo.PercentCompleted.ToString());
                                this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetEstTimeLeft, this.m_oDownloadInfo.EstTimeLeft);
                                this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetTransferRate, this.m_oDownloadInfo.CurrentAvgTransferRate.ToString("f2"));
                            }

                            chunkCount++;
                        }
                        else
                        {
                            this.m_oDownloadInfo.StopTimer(0);

                            oAutoloaderLib.PostMessageToLogFile("Failed getting chunk " + chunkCount.ToString() + " for file " + sTitle, "Autoloader.GetSqlToAccessFileChunkedNZipped", true);
                            break;
                        }
                    }

                    // The version file is updated only after a complete download, when this run
                    // filled the cache and a version was given. With zero chunks the loop is
                    // skipped and this still runs.
                    if (bResult && bWriteToDataCache && !string.IsNullOrEmpty(Version))
                        oAutoloaderLib.UpdateVersionFile(sCachePath, Version);
                }
            }
            catch (Exception ex)
            {
                oAutoloaderLib.PostMessageToLogFile("An exception has occurred when getting chunk " + chunkCount.ToString() + " for file " + sTitle + ": " + ex.Message, "Autoloader.GetSqlToAccessFileChunkedNZipped", true);
                bResult &= false;
            }
            finally
            {
                #region Clean up
                if (fileStream != null)
                    fileStream.Close();
                #endregion

                if (m_sCacheLock != null && m_sCacheLock.Length > 0)
                {
                    oAutoloaderLib.RemoveLock(m_sCacheLock);
                    this.m_sCacheLock = string.Empty;
                    this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDEnableCancelBtn, null);
                }
            }

            // With no failure, returnCode still holds the count call's Success, so a table with
            // zero chunks also succeeds.
            if (!bResult)
                return AutoloaderReturnCode.SystemError;

            return returnCode;
        }

        /// <summary>
        /// Get all application files
        /// </summary>
        /// <param name="ThreadHelper"></param>
        /// <param name="newWay">if true use GetSingleCompressedFile else GetSingleFile</param>
        /// <returns></returns>
        private bool GetApplicationFiles(AutoloaderStatusThreadHelper ThreadHelper, bool newWay)
        {
            bool updateApplicationFilesResult = false;
            bool bIterativeResult = true;
            string filesManifestFile = RootDirectory + @"\AutoloaderManifest.xml";
            bool bNZipped = false;
            // Both chunked download types mean chunks to decompress. DownloadType.None, which
            // RunUpdate sets when the manifest's zipped attribute is not True, leaves the chunks
            // as they are.
            if (alFiles.DownloadType == DownloadType.ChunkedNZipped)
                bNZipped = true;
            else if (alFiles.DownloadType == DownloadType.ChunkedNCompressed)
                bNZipped = true;

			foreach (FileStruct fs in alFiles)
			{
                if (ThreadHelper.oThreadedUI.Canceled)
                    return false;

                bool copiedPreviousFile = false;
                // Before downloading, the file is looked for in earlier temp folders. A copy is
                // reused only when its hash equals the manifest's version value for the file.
                foreach (string directory in m_alPreviousTempDirectories)
                {
                    string previousCopy = Path.Combine(directory, fs.FileName.TrimStart(new char[] { '\\' }));
                    if (File.Exists(previousCopy))
                    {
                        string hashValue = oAutoloaderLib.GenerateHashValue(previousCopy);
                        // Reusing a copy takes the same steps as a download: the file goes into
                        // the temp folder, its manifest entry is closed and the overall bar steps
                        // once.
                        if (fs.Version.Equals(hashValue))
                        {
                            oAutoloaderLib.PostMessageToLogFile("A copy of " + fs.FileName + " already exists.", "GetApplicationFiles", false);
                            FileInfo targetLocation = new FileInfo(TempDirectory + fs.FileName);
                            if (!targetLocation.Directory.Exists)
                                Directory.CreateDirectory(targetLocation.Directory.FullName);
                            File.Copy(previousCopy, TempDirectory + fs.FileName, true);
                            // Closing the entry in AutoloaderManifest.xml marks this file as done
                            // in the manifest file.
                            UpdateFilesManifest(fs.FileName, filesManifestFile);
                            this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateTotalProgressBar, null);
                            copiedPreviousFile = true;
                            break;
                        }
                    }
                }

                if (!copiedPreviousFile)
                {
                    this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDSetFileName, fs.FileName);

                    //Only update from file server/CDN when using Cluster or External; update from both if using SCCM
                    bool getFromAllSources = oAutoloaderLib.CacheRole != CacheRoles.UpdateFromCacheOnly || oAutoloaderLib.UseSCCM;
                    // Both branches write the file into the temp folder under its manifest name.
                    // newWay goes chunk by chunk with optional decompression, while the other path
                    // fetches the whole file as one.
                    if (newWay)
                        updateApplicationFilesResult = GetSingleCompressedFile(ThreadHelper, fs, fs.BasePath, string.Empty, fs.ZipType, bNZipped, getFromAllSources);
                    else //From original single file method
                        updateApplicationFilesResult = GetSingleFile(ThreadHelper, fs.FileName, fs.BasePath);

                    // The result only falls from true to false. Since a failure also breaks the
                    // loop, the method returns false as soon as one file fails.
                    bIterativeResult &= updateApplicationFilesResult;

                    if (updateApplicationFilesResult)
                    {
                        UpdateFilesManifest(fs.FileName, filesManifestFile);
                        this.RunDelegateOnThreadedUI(ThreadHelper.oThreadedUI, ThreadHelper.oDUpdateTotalProgressBar, null);
                    }
                    else
                    {
                        // Files after the failed one are not attempted, and their manifest entries
                        // stay open.
                        oAutoloaderLib.PostMessageToLogFile("Failed to update file " + fs.FileName, "Autoloader.GetApplicationFiles", true);
                        break;
                    }
                }
            }

            // An empty file list, or a list whose files all came from earlier temp folders,
            // returns true.
            return bIterativeResult;
        }

        /// <summary>
        /// Gets all PK files for given PKVersion
        /// </summary>
        /// <param name="ThreadHelper"></param>
        /// <param name="newWay"></param>
        /// <returns></returns>
        private bool GetPKFiles(AutoloaderStatusThreadHelper ThreadHelper, bool newWay, FileStructList PKFileList, BrandVersionList BrandVersions, BrandVersionList MissingBrands, AutoloaderServerSideUpdateRecord updateRecord, Int32 PKVersionToGet, bool TryToGetPatchFiles)
        {
            // Both parts of the newWay path set this value. The full-file pass below assigns it
            // again, so the result returned is that pass's result.
            bool returnValue = false;
            if (newWay)
            {
                List<int> brandsToSkip = null;
                List<int> brandsProcessedByManualFiles = new List<int>();
                // The patch pass runs first, and only when the configuration allows patch files
                // and the caller asks for them. Manual patch files go first, so that the standard
                // pass can pass over the brands they served.
                if (oAutoloaderLib.UsePKPatchFiles && TryToGetPatchFiles)
                {
                    //Try to get manual patch files, if they exist
                    GetChunkedNZippedManualPKFiles(ThreadHelper, TempDirectory, PKVersionToGet, false, BrandVersions, MissingBrands, updateRecord, true, null, ref brandsProcessedByManualFiles);
                    //Get standard patch files for other brand/versions
                    returnValue = GetChunkedNZippedPKFiles(ThreadHelper, TempDirectory, false, PKFileList, BrandVersions, MissingBrands, updateRecord, true, null, brandsProcessedByManualFiles);

                    // Outside the service, the patch zips are unpacked into the pk<version>.patch
                    // folder, and ApplyPKBinaryPatchFiles returns the brands its patches handled;
                    // those brands are then left out of the full pass.
                    if (returnValue && !RunningFromService)
                    {
                        returnValue &= UnzipPKFiles(ThreadHelper, PKFileList, BrandVersions, MissingBrands, true, null, PKVersionToGet, brandsProcessedByManualFiles);
                        if (returnValue)
                        {
                            //Is there an ILDIFF to run?
                            brandsToSkip = ApplyPKBinaryPatchFiles(ThreadHelper, BrandVersions, MissingBrands, PKVersionToGet);
                        }
                    }
                    else if (returnValue && RunningFromService) //Just determine if any brands were skipped (don't need to send patch files to clients)
                    {
                        // From the service nothing is unzipped or patched. A brand is skipped in
                        // the full pass when its PK version is the one being fetched and it has
                        // patch files.
                        brandsToSkip = new List<int>();
                        List<BrandVersion> bvsToCheck = new List<BrandVersion>(oAutoloaderLib.GetAccessibleBrandVersions(BrandVersions, MissingBrands != null, BrandVersionList.GetBrandIDs(MissingBrands)));

                        foreach (BrandVersion brandVersion in bvsToCheck)
                        {
                            // For example, if PKVersionToGet is 12, a brand at PK version 12 with
                            // two patch files is skipped, while a brand at version 11 or with no
                            // patch files still gets its full files.
                            if (brandVersion.BrandPKVersion == PKVersionToGet
                                && brandVersion.PkPatchFiles != null && brandVersion.PkPatchFiles.Count > 0)
                            {
                                brandsToSkip.Add(brandVersion.BrandID);
                            }
                        }
                    }
                }

                //Always get full files
                brandsProcessedByManualFiles.Clear();
                // The full pass runs every time, with the list that the Clear call above emptied,
                // so it records only the brands served by manual full files. That list then steers
                // GetChunkedNZippedPKFiles and UnzipPKFiles.
                GetChunkedNZippedManualPKFiles(ThreadHelper, TempDirectory, PKVersionToGet, false, BrandVersions, MissingBrands, updateRecord, false, brandsToSkip, ref brandsProcessedByManualFiles);
                // The standard full files are fetched for the brands that brandsToSkip and the
                // manual list leave over.
                returnValue = GetChunkedNZippedPKFiles(ThreadHelper, TempDirectory, false, PKFileList, BrandVersions, MissingBrands, updateRecord, false, brandsToSkip, brandsProcessedByManualFiles);

                // Only outside the service are the full zips unpacked into each brand's
                // pk<version> folder, with the manual files for the brands that had them.
                if (returnValue && !RunningFromService)
                    returnValue &= UnzipPKFiles(ThreadHelper, PKFileList, BrandVersions, MissingBrands, false, brandsToSkip, PKVersionToGet, brandsProcessedByManualFiles);
            }
            else
                returnValue = GetChunkedPKFiles(ThreadHelper, PKFileList);

            return returnValue;
        }

        #region chunked or local file methods
        /// <summary>
        /// Get the manual PK files of each accessible brand version, chunked and compressed
        /// </summary>
        /// <param name="pkVersion">pass PK Version</param>
        private void GetChunkedNZippedManualPKFiles(AutoloaderStatusThreadHelper ThreadHelper, string sTempPath, int pkVersion, bool bUsingPkDownloadThread, BrandVersionList BrandVersions, BrandVersionList MissingBrands, AutoloaderServerSideUpdateRecord updateRecord, bool GetPatchFiles, List<int> BrandsToSkip, ref List<int> BrandsProcessedByManualFiles)
        {
            // Only the brands that GetAccessibleBrandVersions returns are considered, limited to
            // the missing brands when a MissingBrands list is given.
            foreach (BrandVersion bv in oAutoloaderLib.GetAccessibleBrandVersions(BrandVersions, MissingBrands != null, BrandVersionList.GetBrandIDs(MissingBrands)))
            {
                FileStructList manualDownloadFiles = new FileStructList();

                // A skipped brand keeps the empty list made above, so nothing is downloaded for
                // it.
                if (BrandsToSkip == null || !BrandsToSkip.Contains(bv.BrandID))
                {
                    manualDownloadFiles = bv.PkManualFiles;

                    // In the patch pass, a brand whose patch is against version BinaryDiffVersion
                    // needs that version already installed. Without it, the brand's manual patch
                    // files are not fetched.
                    if (GetPatchFiles)
                    {
                        //Can only get manual patch files for brand version if the full version exists already, so ignore patch file if full version not yet applied
                        if (bv.BinaryDiffVersion > 0 && !oAutoloaderLib.IsPKExistForBrand(ConfiguratorPath, bv, bv.BinaryDiffVersion))
                            manualDownloadFiles = null;
                        else
                            manualDownloadFiles = bv.PkManualPatchFiles;
                    }

                    // A brand with no manual files of the kind this pass needs is left off the
                    // list, so the standard files are used for it.
                    if (manualDownloadFiles != null && manualDownloadFiles.Count > 0)
                    {
                        if (GetChunkedNZippedPKFilesForBrand(ThreadHelper, sTempPath, bUsingPkDownloadThread, manualDownloadFiles, bv, GetPatchFiles, true))
                        {
                            // Only a successful manual download puts the brand on the list, and
                            // records the brand and its PK version when an update record is given.
                            // A brand whose manual download fails stays off the list.
                            BrandsProcessedByManualFiles.Add(bv.BrandID);
                            if (updateRecord != null)
                            {
                                updateRecord.RecordBrandProcessed(bv.BrandName);
                                updateRecord.RecordBrandVersionProcessed(bv.BrandID, bv.BrandPKVersion);
                            }
                        }
                    }
                }
            }
        }

        #endregion
        #endregion
    }
}
