/*
 * Fetches manifests, file sizes, chunk counts and file chunks through the data access module, from
 * the update server or the local cache, turns its return codes into booleans and logs failures.
 * Most public methods first create the module if needed and check the session, then pass
 * UpdateServer and SessionID along; the chunked-zip overloads can use another server and skip the
 * session check. GetZippedPKManifest resolves up to three product knowledge manifests in a fixed
 * order (unzipped, patch, zip). Each one is tried from the cache, checked for corruption, fetched
 * from the server as a fallback and written back to the cache, and a manual manifest is then read
 * from the cache. The GetChunkedNZipped overloads all lead to one method that fetches a chunk,
 * verifies its length and retries once without the data cache.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml.XPath;
using System.IO;
using System.Diagnostics;
using ZALDETIA.Autoloader;
using System.Windows.Forms;
using Xceed.Compression.Formats;
using System.Security.Cryptography;
using System.Data;
using Xceed.Compression;

namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib
    {
        /// <summary>
        /// Returns true only on ERC_SUCCESS. isAutoloaderDisabled is only ever set to true here and
        /// never reset, so the caller must initialise it to false.
        /// </summary>
        public bool GetServerManifest(ref string xmlApplications, Guid userID, ref bool isAutoloaderDisabled)
        {
            bool bReturn = false;
            // The module is created on first use, and every data-access call below depends on it.
            if (m_oDataAccessModule == null) InitDataAccessModule();
            // With an invalid session this returns false before any server call, leaving both ref
            // arguments as the caller passed them.
            if (!IsSessionIdValid()) return bReturn;
            AutoloaderReturnCode arc = m_oDataAccessModule.GetServerManifestForUser(ref xmlApplications, userID, UpdateServer, SessionID);

            if (arc != AutoloaderReturnCode.ERC_SUCCESS)
                oLogUtil.PostMessage("Failed to get server's manifest: " + arc.ToString(), "AutoloaderLib.GetServerManifest");
            else
                bReturn = true;

            // A disabled autoloader counts as a failure (already logged above) and is also
            // reported through the flag, so callers can tell it apart from other errors.
            if (arc == AutoloaderReturnCode.ERC_DISABLED_AUTOLOADER)
                isAutoloaderDisabled = true;

            return bReturn;
        }

        /// <summary>
        /// Any code other than ERC_SUCCESS gives false, and the log message names the server that
        /// was asked.
        /// </summary>
        public bool GetConfiguratorManifest(ref string manifest, ref string configuratorPath, ref Guid configuratorVersionID, string configuratorID, int configuratorVersion, int pkVersion)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;
            AutoloaderReturnCode arc = m_oDataAccessModule.GetServerConfiguratorManifest(ref manifest, ref configuratorPath, ref configuratorVersionID, configuratorID, configuratorVersion, pkVersion, UpdateServer, SessionID);
            if (arc != AutoloaderReturnCode.ERC_SUCCESS)
            {
                oLogUtil.PostMessage("Failed to get configurator manifest from server " + UpdateServer, "AutoloaderLib.GetConfiguratorManifest");
                return false;
            }
            return true;
        }

        public bool GetPKManifest(ref string pkManifest, int configuratorVersion, int pkVersion)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;
            // The configurator is taken from the ConfiguratorID property as a string, not from a
            // parameter.
            AutoloaderReturnCode arc = m_oDataAccessModule.GetServerPKManifest(ref pkManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID);
            if (arc != AutoloaderReturnCode.ERC_SUCCESS)
            {
                oLogUtil.PostMessage("Failed to get product knowledge manifest from server " + UpdateServer, "AutoloaderLib.GetPKManifest");
                return false;
            }
            return true;
        }

        public bool GetZippedPKManifest(ref string pkManifest, int configuratorVersion, int pkVersion, string cachePath)
        {
            string manualManifest, pkPatchManifest, pkUnzippedManifest, pkManualPatchManifest;
            // Uses an empty brand and discards the patch, unzipped and manual manifests, returning
            // only the zip manifest in pkManifest.
            return GetZippedPKManifest(ref pkManifest, configuratorVersion, pkVersion, String.Empty, out pkPatchManifest, out pkUnzippedManifest, cachePath, out manualManifest, out pkManualPatchManifest);
        }

        /// <summary>
        /// Only the zip-manifest stage decides the return value. The one exception is a valid
        /// cached manual manifest in the UpdateFromCacheOnly role, which can turn false into true.
        /// All out parameters start empty, so every path leaves them assigned. Only the zip stage
        /// runs inside the try block, so an exception in the unzipped or patch stages leaves the
        /// method.
        /// </summary>
        public bool GetZippedPKManifest(ref string pkManifest, int configuratorVersion, int pkVersion, string sBrand, out string pkPatchManifest, out string pkUnzippedManifest, string cachePath, out string pkManualManifest, out string pkManualPatchManifest)
        {
            pkPatchManifest = String.Empty;
            pkUnzippedManifest = String.Empty;
            pkManualManifest = String.Empty;
            pkManualPatchManifest = String.Empty;
            if (m_oDataAccessModule == null) InitDataAccessModule();
            // An invalid session returns false with every out parameter empty and pkManifest
            // unchanged.
            if (!IsSessionIdValid()) return false;
            String manifestName = String.Empty;
            // These status variables are shared by the three stages. Each stage resets them first,
            // so a corruption flag or save decision from one stage cannot carry into the next.
            AutoloaderReturnCode arc = AutoloaderReturnCode.ERC_UNDEFINED_VALUE;
            AutoloaderCacheCode acc = AutoloaderCacheCode.ACC_NODATA;
            // The same error list collects results from every IsCacheDataValid call in the method.
            List<string> errors = new List<string>();
            bool bSaveToCache = false;
            bool bDownloadedFromCache = false;
            bool bPrintError = false;

            //
            // get the patch manifest from the server and save it to the cache
            //
            // SEG-31138 Flag UsePKPatchFiles is used to pick the file to download.
            if (UsePKPatchFiles)
            {
                // The unzipped manifest is only looked up for clients in the UpdateFromCacheOnly
                // role.
                if (CacheRole == CacheRoles.UpdateFromCacheOnly)
                {
                    manifestName = GetPKManifestName(pkVersion, sBrand, PKManifestFileType.UnzippedFiles);
                    acc = m_oDataAccessModule.IsCacheDataValid(cachePath, manifestName, ref errors);
                    if (acc == AutoloaderCacheCode.ACC_DATAVALID)
                    {
                        bDownloadedFromCache = true;
                        arc = m_oDataAccessModule.GetPKManifest(ref pkUnzippedManifest, cachePath + @"\" + manifestName);
                        // An empty message means the cached text passed the corruption check. Any
                        // other text marks it corrupt and sends this stage to the server fallback
                        // below.
                        var message = this.CheckPKManifestCorruption(pkUnzippedManifest, manifestName, PKManifestFileType.UnzippedFiles);
                        if (string.IsNullOrEmpty(message) == false)
                        {
                            this.oLogUtil.PostMessage(message + " Attempting to retrieve from server instead.", "AutoloaderLib.GetZippedPKManifest");
                            bPrintError = true;
                        }
                        else
                        {
                            bDownloadedFromCache = true;
                        }

                    }
                    // The server is asked only if the cached manifest is invalid or corrupt and
                    // the unzipped folder still holds files. For cachePath "C:\c", pkVersion 12
                    // and brand "B", that folder is "C:\c\pk12.unzipped\B".
                    if (acc == AutoloaderCacheCode.ACC_DATAINVALID || bPrintError)
                    {
                        var patchCachePath = cachePath + @"\pk" + pkVersion + ".unzipped" + @"\" + sBrand;
                        AutoloaderCacheCode acPatchesCachedFiles = m_oDataAccessModule.IsCacheDataValid(patchCachePath, null, 0, null, null, ref errors, true);

                        // Old data counts as present here, so the server manifest is fetched and
                        // saved over the cached one.
                        if (acPatchesCachedFiles == AutoloaderCacheCode.ACC_DATAVALID || acPatchesCachedFiles == AutoloaderCacheCode.ACC_DATAOLD)
                        {
                            bSaveToCache = true;
                            bDownloadedFromCache = false;
                            arc = m_oDataAccessModule.GetServerUnzippedPKManifest(ref pkUnzippedManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand);
                        }
                        else
                        {
                            // With no files in the folder there is no server call. The code
                            // becomes ERC_MISSING_CRITICALFILE if the cached copy was corrupt,
                            // otherwise ERC_NO_ADMINSETTINGS, and the log names the cache as the
                            // source.
                            bDownloadedFromCache = true;
                            if (bPrintError)
                            {
                                arc = AutoloaderReturnCode.ERC_MISSING_CRITICALFILE;
                            }
                            else
                            {
                                arc = AutoloaderReturnCode.ERC_NO_ADMINSETTINGS;
                            }
                        }
                    }
                    // When the cache state was neither valid nor invalid (for example ACC_NODATA),
                    // arc is still ERC_UNDEFINED_VALUE at this point. The output is cleared and
                    // the not-found message is logged.
                    if (arc != AutoloaderReturnCode.ERC_SUCCESS)
                    {
                        pkUnzippedManifest = String.Empty;
                        oLogUtil.PostMessage("Unzipped pk manifest " + manifestName + " from " + (bDownloadedFromCache ? "the cache" : "server " + UpdateServer) + " was not found. Autoloader returned code " + arc.ToString(), "AutoloaderLib.GetZippedPKManifest");
                    }
                    else if (bSaveToCache)
                    {
                        // Only manifests fetched from the server are written back; a manifest read
                        // from the cache is not rewritten.
                        WriteFileToCache(cachePath + "\\" + manifestName, pkUnzippedManifest);
                    }
                }
                // Resets the shared state before the patch stage.
                arc = AutoloaderReturnCode.ERC_UNDEFINED_VALUE;
                acc = AutoloaderCacheCode.ACC_NODATA;
                bSaveToCache = false;
                bDownloadedFromCache = false;
                bPrintError = false;

                // For brand "B" and pkVersion 12 this gives "Bmanifest12.patch.xml".
                manifestName = GetPKManifestName(pkVersion, sBrand, PKManifestFileType.PatchFiles);
                acc = m_oDataAccessModule.IsCacheDataValid(cachePath, manifestName, ref errors);
                if (acc == AutoloaderCacheCode.ACC_DATAVALID)
                {
                    arc = m_oDataAccessModule.GetPKManifest(ref pkPatchManifest, cachePath + @"\" + manifestName);
                    var message = this.CheckPKManifestCorruption(pkPatchManifest, manifestName, PKManifestFileType.PatchFiles);
                    if (string.IsNullOrEmpty(message) == false)
                    {
                        this.oLogUtil.PostMessage(message + " Attempting to retrieve from server instead.", "AutoloaderLib.GetZippedPKManifest");
                        bPrintError = true;
                    }
                    else
                    {
                        bDownloadedFromCache = true;
                    }
                }
                // An invalid cached patch manifest goes through the folder-gated path only in the
                // UpdateFromCacheOnly role, while a corrupt one always does. Other roles take the
                // else branch and download directly.
                if ((acc == AutoloaderCacheCode.ACC_DATAINVALID && CacheRole == CacheRoles.UpdateFromCacheOnly) || bPrintError)
                {
                    var patchCachePath = cachePath + @"\pk" + pkVersion + ".patch" + @"\" + sBrand;
                    // Unlike the unzipped stage, this folder check passes pkVersion as a string.
                    AutoloaderCacheCode acPatchesCachedFiles = m_oDataAccessModule.IsCacheDataValid(patchCachePath, null, 0, pkVersion.ToString(), null, ref errors, true);

                    if (acPatchesCachedFiles == AutoloaderCacheCode.ACC_DATAVALID || acPatchesCachedFiles == AutoloaderCacheCode.ACC_DATAOLD)
                    {
                        bSaveToCache = true;
                        arc = m_oDataAccessModule.GetServerZippedPKPatchManifest(ref pkPatchManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand);


                    }
                    else
                    {
                        bDownloadedFromCache = true;
                        if ( bPrintError )
                        {
                            arc = AutoloaderReturnCode.ERC_MISSING_CRITICALFILE;
                        }
                        else
                        {
                            arc = AutoloaderReturnCode.ERC_NO_ADMINSETTINGS;
                        }
                    }
                }
                else
                {
                    // The server is asked whenever no good cached copy was loaded, but the result
                    // is saved only if the cached copy was invalid. With ACC_DATAOLD or ACC_NODATA
                    // the file is downloaded and not written to the cache.
                    bSaveToCache = acc == AutoloaderCacheCode.ACC_DATAINVALID;
                    if (!bDownloadedFromCache)
                        arc = m_oDataAccessModule.GetServerZippedPKPatchManifest(ref pkPatchManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand);
                }
                if (arc != AutoloaderReturnCode.ERC_SUCCESS)
                {
                    pkPatchManifest = String.Empty;
                    oLogUtil.PostMessage("Patch pk manifest " + manifestName + " from " + (bDownloadedFromCache ? "the cache" : "server " + UpdateServer) + " was not found. Autoloader returned code " + arc.ToString(), "AutoloaderLib.GetZippedPKManifest");
                }
                else if (bSaveToCache)
                {
                    WriteFileToCache(cachePath + "\\" + manifestName, pkPatchManifest);
                }

                // Uses the overload that holds its own flag, so the patch manual manifest cannot
                // change this method's return value.
                GetManualPKManifest(pkVersion, sBrand, cachePath, out pkManualPatchManifest, true);
            }

            //
            // get the manifest from the server and save it to the cache
            //

            bool bReturnVal = false;
            try
            {

                // Resets the shared state before the zip stage.
                arc = AutoloaderReturnCode.ERC_UNDEFINED_VALUE;
                acc = AutoloaderCacheCode.ACC_NODATA;
                bSaveToCache = false;
                bDownloadedFromCache = false;
                bPrintError = false;

                // The zip type adds no suffix, so brand "B" and pkVersion 12 give
                // "Bmanifest12.xml".
                manifestName = GetPKManifestName(pkVersion, sBrand, PKManifestFileType.ZipFiles);
                acc = m_oDataAccessModule.IsCacheDataValid(cachePath, manifestName, ref errors);
                if (acc == AutoloaderCacheCode.ACC_DATAVALID)
                {
                    arc = m_oDataAccessModule.GetPKManifest(ref pkManifest, cachePath + @"\" + manifestName);
                    var message = this.CheckPKManifestCorruption(pkManifest, manifestName, PKManifestFileType.ZipFiles);
                    if (string.IsNullOrEmpty(message) == false)
                    {
                        this.oLogUtil.PostMessage(message + " Attempting to retrieve from server instead.", "AutoloaderLib.GetZippedPKManifest");
                        bPrintError = true;
                    }
                    else
                    {
                        bDownloadedFromCache = true;
                    }
                }
                if ((acc == AutoloaderCacheCode.ACC_DATAINVALID && CacheRole == CacheRoles.UpdateFromCacheOnly) || bPrintError)
                {
                    // SEG-31138 Only get the pk from the server IF there are any files that exist in the cache.
                    string sCachePath = cachePath + @"\pk" + pkVersion + @"\" + sBrand;
                    // The folder checked here is cachePath\pk<version>\<brand>, for example
                    // "C:\c\pk12\B", which has no ".patch" or ".unzipped" part.
                    AutoloaderCacheCode cacheFilesStatus = m_oDataAccessModule.IsCacheDataValid(sCachePath, null, 0, pkVersion.ToString(), null, ref errors, true);

                    if (cacheFilesStatus == AutoloaderCacheCode.ACC_DATAVALID || cacheFilesStatus == AutoloaderCacheCode.ACC_DATAOLD)
                    {
                        bSaveToCache = true;
                        arc = m_oDataAccessModule.GetServerZippedPKManifest(ref pkManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand);
                    }
                    else
                    {
                        bDownloadedFromCache = true;
                        if (bPrintError )
                        {
                            arc = AutoloaderReturnCode.ERC_MISSING_CRITICALFILE;
                        }
                        else
                        {
                            arc = AutoloaderReturnCode.ERC_NO_ADMINSETTINGS;
                        }
                    }

                }
                else
                {
                    // As in the patch stage, a direct download is saved to the cache only when the
                    // cached copy was invalid.
                    bSaveToCache = acc == AutoloaderCacheCode.ACC_DATAINVALID;
                    if (!bDownloadedFromCache)
                        arc = m_oDataAccessModule.GetServerZippedPKManifest(ref pkManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand);
                }

                // On failure pkManifest is cleared. A cached read that failed the corruption
                // check and then had no server fallback would otherwise still hold the corrupt
                // text.
                if (arc != AutoloaderReturnCode.ERC_SUCCESS)
                {
                    pkManifest = String.Empty;
                    oLogUtil.PostMessage("Failed to download product knowledge manifest " + manifestName + " from " + (bDownloadedFromCache ? "the cache" : "server " + UpdateServer) + ". Autoloader returned code " + arc.ToString(), "AutoloaderLib.GetZippedPKManifest");
                    bReturnVal = false;
                }
                else
                {
                    oLogUtil.PostMessage("Successfully retrieved product knowledge manifest " + manifestName + " from " + (bDownloadedFromCache ? "the cache" : "server " + UpdateServer), "AutoloaderLib.GetZippedPKManifest");

                    if (bSaveToCache)
                    {
                        WriteFileToCache(cachePath + "\\" + manifestName, pkManifest);
                    }

                    bReturnVal = true;
                }
            }
            catch (System.Exception e1)
            {
                // Any exception in the zip stage is logged with its stack trace and turns the
                // result into false. It does not stop the manual manifest step below.
                oLogUtil.PostMessage("Exception occurred while getting the pk manifest " + manifestName + " from " + (bDownloadedFromCache ? "the cache" : "server " + UpdateServer)
                    + ": " + e1.Message + Environment.NewLine + e1.StackTrace.ToString(), "AutoloaderLib.GetZippedPKManifest");
                bReturnVal = false;
            }

            // see /SF#458733/ #2
            // the caller will continue to get non-patch zips, but the contents will 
            // be stopped by the check of SelectedPKDownloadType in PKManifest 
            GetManualPKManifest(pkVersion, sBrand, cachePath, out pkManualManifest, ref bReturnVal, false);

            return bReturnVal;
        }

        /// <summary>
        /// The local flag starts as true, so the override inside the worker never fires and no
        /// caller's result is affected.
        /// </summary>
        private void GetManualPKManifest(int pkVersion, string sBrand, string cachePath, out string pkManualManifest, bool bUsePKPatchFiles)
        {
            bool flag = true;
            GetManualPKManifest(pkVersion, sBrand, cachePath, out pkManualManifest, ref flag, bUsePKPatchFiles);
        }
        // uses default explicitly for manual-pk-patch-manifest
        private void GetManualPKManifest(int pkVersion, string sBrand, string cachePath, out string pkManualManifest, ref bool bReturnFlag, bool bUsePKPatchFiles)
        {
            AutoloaderReturnCode arc;
            AutoloaderCacheCode acc;
            string sManualManifestName = String.Empty;
            string sManualCachePath = String.Empty;
            List<string> asErrors = new List<string>();

            pkManualManifest = String.Empty;
            sManualManifestName = GetPKManifestName(pkVersion, sBrand, bUsePKPatchFiles ? PKManifestFileType.PatchManual : PKManifestFileType.Manual);
            
            // Manual PK
            sManualCachePath = cachePath + @"\pk" + pkVersion + (bUsePKPatchFiles ? ".patch" : string.Empty) + ".manual\\" + sBrand;
            // Unlike the other cache checks, this call passes false as the last argument.
            acc = m_oDataAccessModule.IsCacheDataValid(sManualCachePath, sManualManifestName, ref asErrors, false);
            if (acc == AutoloaderCacheCode.ACC_DATAVALID)
            {
                arc = m_oDataAccessModule.GetPKManifest(ref pkManualManifest, sManualCachePath + @"\" + sManualManifestName);
                if (arc == AutoloaderReturnCode.ERC_SUCCESS)
                {
                    // A corrupt manual manifest is blanked and processing stops, so neither the
                    // success message nor the flag override below applies.
                    var sCorruption = this.CheckPKManifestCorruption(pkManualManifest, sManualManifestName, bUsePKPatchFiles ? PKManifestFileType.PatchManual : PKManifestFileType.Manual);

                    // A corrupt manifest is cleared and the method returns before the success
                    // message and the flag change below.
                    if (string.IsNullOrEmpty(sCorruption) == false)
                    {
                        pkManualManifest = String.Empty;
                        this.oLogUtil.PostMessage("Product knowledge manifest " + sManualManifestName + " is corrupted.", "AutoloaderLib.GetZippedPKManifest");
                        return;
                    }

                    oLogUtil.PostMessage("Successfully retrieved product knowledge manifest " + sManualManifestName + " from the cache.", "AutoloaderLib.GetZippedPKManifest");
                    // A cache-only client that has a valid manual manifest is treated as having
                    // succeeded even if the zip manifest failed.
                    if ((CacheRole == CacheRoles.UpdateFromCacheOnly) && !bReturnFlag)
                    {
                        bReturnFlag = true;
                        return;
                    }

                }
                else
                {
                    oLogUtil.PostMessage("Failed to retrieve product knowledge manifest " + sManualManifestName + " from the cache.", "AutoloaderLib.GetZippedPKManifest");
                    return;
                }
            }
            else
            {
                oLogUtil.PostMessage("Product knowledge manifest " + sManualManifestName + " not present in cache.", "AutoloaderLib.GetZippedPKManifest");
            }

        }

        public string GetPKManifestName(int pkVersion, string brandName, PKManifestFileType manifestFileType)
        {
            // The name is built as brand + "manifest" + version + an optional suffix + ".xml". A
            // null brand joins as an empty string, so it gives "manifest12.xml".
            string manifestName = brandName + "manifest" + pkVersion.ToString();

            // ZipFiles and any other unlisted type add no suffix. For example, ("B", 12,
            // PatchManual) gives "Bmanifest12.patch.manual.xml".
            switch (manifestFileType)
            {
                case PKManifestFileType.PatchFiles:
                    manifestName += ".patch";
                    break;

                case PKManifestFileType.UnzippedFiles:
                    manifestName += ".unzipped";
                    break;
                
                case PKManifestFileType.Manual:
                    manifestName += ".manual";
                    break;

                case PKManifestFileType.PatchManual:
                    manifestName += ".patch.manual";
                    break;
            }
            manifestName += ".xml";
            return manifestName;
        }

        /// <summary>
        /// There is no session check, because the manifest is read from the given cache file path
        /// and not from the server.
        /// </summary>
        public bool GetManualImageManifest(string ManifestCacheFilePath, out string manualImageManifest)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();

            AutoloaderReturnCode arc = m_oDataAccessModule.GetManualImageManifest(out manualImageManifest, ManifestCacheFilePath);

            if (arc.Equals(AutoloaderReturnCode.ERC_SUCCESS) == false)
            {
                return false;
            }
            return true;
        }

        public bool GetFileSize(ref int fileSize, String fileName)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;
            // fileSize is reset only after the session check, so an invalid session leaves the
            // caller's value in place.
            fileSize = 0;
            AutoloaderReturnCode arc = m_oDataAccessModule.GetFileSize(ref fileSize, fileName, UpdateServer, SessionID);
            if (arc != AutoloaderReturnCode.ERC_SUCCESS)
                return false;
            return true;
        }
        public bool GetTotalFileChunk(ref int totalChunk, String filename)
        {
            // An empty second name means only the single file is counted.
            return GetTotalFileChunk(ref totalChunk, filename, "");
        }
        /// <summary>
        /// Returns the raw module code instead of a boolean, and ERC_MISSING_ID for an invalid
        /// session. Base64 is set to true first so the out parameter is assigned on every path.
        /// </summary>
        public AutoloaderReturnCode GetTotalFileChunkForSQLToAccess(ref int totalChunk, String DatabaseName, String TableName, bool IsInternalUser, Guid FilterRecord, String Version, out bool Base64)
        {
            Base64 = true;
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return AutoloaderReturnCode.ERC_MISSING_ID;
            totalChunk = 0;

            AutoloaderReturnCode arc = AutoloaderReturnCode.ERC_UNDEFINED_VALUE;
            arc = m_oDataAccessModule.GetTotalFileChunkForSQLToAccess(ref totalChunk, DatabaseName, TableName, IsInternalUser, FilterRecord, Version, UpdateServer, SessionID, ref Base64);
            return arc;
        }


        [Obsolete]
        public bool GetXMLRowUpdates(ref List<string> XMLUpdates, String DatabaseName, String TableName, bool IsInternalUser, Guid FilterRecord, int StartingVersion, int EndingVersion)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;

            AutoloaderReturnCode arc = AutoloaderReturnCode.ERC_UNDEFINED_VALUE;
            // XMLUpdates is filled by the module, and this returns true only on ERC_SUCCESS.
            arc = m_oDataAccessModule.GetXMLRowUpdates(ref XMLUpdates, DatabaseName, TableName, IsInternalUser, FilterRecord, StartingVersion, EndingVersion, UpdateServer, SessionID);

            if (arc != AutoloaderReturnCode.ERC_SUCCESS)
                return false;

            return true;
        }

        /// <summary>
        /// The server returns Base64 text of an Xceed-compressed document. It is decoded,
        /// decompressed and turned into a string with Encoding.Default (the system code page), then
        /// loaded into IncrementalUpdates. A null or empty reply returns true and leaves
        /// IncrementalUpdates untouched.
        /// </summary>
        public bool GetListOfXMLRowUpdates(ref SqlToAccessIncrementalUpdateList IncrementalUpdates, String DatabaseName, 
                                            String TableName, bool IsInternalUser, Guid FilterRecord, int StartingVersion, int EndingVersion)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;

            string XMLUpdates = null;
            AutoloaderReturnCode arc = AutoloaderReturnCode.ERC_UNDEFINED_VALUE;
            arc = m_oDataAccessModule.GetListOfXMLRowUpdates(ref XMLUpdates, DatabaseName, TableName, IsInternalUser, FilterRecord, StartingVersion, EndingVersion, UpdateServer, SessionID);

            if (arc != AutoloaderReturnCode.ERC_SUCCESS)
                return false;

            if (!String.IsNullOrEmpty(XMLUpdates))
            {
                // The Xceed license key has to be set before QuickCompression is called.
                Xceed.Compression.Licenser.LicenseKey = XCEED_LICENSE;

                // Convert.FromBase64String throws FormatException on malformed input, and nothing
                // in this method catches it.
                byte[] compressedXML = Convert.FromBase64String(XMLUpdates);
                byte[] uncompressedXML = Xceed.Compression.QuickCompression.Decompress(compressedXML);
                XMLUpdates = System.Text.Encoding.Default.GetString(uncompressedXML);

                IncrementalUpdates.LoadSerialization(XMLUpdates);
            }
            return true;
        }

        /// <summary>
        /// Sends both names joined by "|", for example "a.zip|b.zip". A null or empty second name
        /// sends only the first.
        /// </summary>
        public bool GetTotalFileChunk(ref int totalChunk, String filename, String filename2)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;
            totalChunk = 0;
            AutoloaderReturnCode arc = AutoloaderReturnCode.ERC_UNDEFINED_VALUE;
            String seperator = "|";

            String files = filename;
            if (filename2 != null && filename2 != "")
            {
                files += seperator + filename2;
            }
            arc = m_oDataAccessModule.GetTotalFileChunk(ref totalChunk, files, UpdateServer, SessionID);
            if (arc != AutoloaderReturnCode.ERC_SUCCESS)
                return false;
            return true;
        }
        public bool GetTotalFileChunk(ref int totalChunk, String filename, long version)
        {
            // The version is sent as text, and -1 fills the version parameter that is not read.
            return GetTotalFileChunk(ref totalChunk, filename, -1, version.ToString() );
        }
        /// <summary>
        /// IgnoredVersion is not read. The request string becomes
        /// "&lt;name&gt;\&lt;version&gt;|&lt;name&gt;", so "pk.zip" with version "7" is sent as
        /// "pk.zip\7|pk.zip".
        /// </summary>
        public bool GetTotalFileChunk(ref int totalChunk, String filename, long IgnoredVersion, String version)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;
            totalChunk = 0;
            AutoloaderReturnCode arc = AutoloaderReturnCode.ERC_UNDEFINED_VALUE;
            filename = filename + @"\" + version + "|" + filename;
            arc = m_oDataAccessModule.GetTotalFileChunk(ref totalChunk, filename, UpdateServer, SessionID);
            if (arc != AutoloaderReturnCode.ERC_SUCCESS)
                return false;
            return true;
        }

        /// <summary>
        /// Writes into the caller's stream only when the chunk length equals chunkSize exactly. A
        /// shorter or longer chunk is rejected and nothing is written. The stream is never
        /// reassigned.
        /// </summary>
        public bool GetChunked(ref FileStream fileStream, String fileName, int offset, int chunkSize)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();

            byte[] FileData = null;
            if (!IsSessionIdValid()) return false;
            FileData = m_oDataAccessModule.GetFileChunk(fileName, offset, chunkSize, UpdateServer, SessionID);
            if (FileData != null)
            {
                if (FileData.Length != chunkSize)
                {
                    oLogUtil.PostMessage("Failed getting chunk " + offset + " for file " + fileName, "AutoloaderLib.GetChunked");
                    return false;
                }
                fileStream.Write(FileData, 0, chunkSize);
            }
            else
            {
                oLogUtil.PostMessage("Failed getting chunk " + offset + " for file " + fileName, "AutoloaderLib.GetChunked");
                return false;
            }
            return true;
        }

        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, String fileName, int chunkSize)
        {
            // Defaults are UpdateServer, a session check and no data cache.
            return GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, UpdateServer, true, false);
        }

        /// <summary>
        /// Discards the download source and the return code from the full overload.
        /// </summary>
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, String fileName, int chunkSize, String bestServer, bool Validate, bool UseDataCache)
        {
            DownloadSources Source = DownloadSources.None;
            ZALDETIA.Autoloader.AutoloaderReturnCode returnCode = ZALDETIA.Autoloader.AutoloaderReturnCode.ERC_SUCCESS;
            // bestServer is passed on as the server to download from and check the session with.
            return GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, bestServer, Validate, UseDataCache, out Source, ref returnCode);
        }

        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, String fileName, int chunkSize, String bestServer, bool Validate, bool UseDataCache, out DownloadSources DownloadSource, ref ZALDETIA.Autoloader.AutoloaderReturnCode Arc)
        {
            bool FileInCache = false;
            bool useGlobalDataCache = false;
            // FileInCache starts false and the global data cache is not used.
            return GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, bestServer, Validate, UseDataCache, ref FileInCache, out DownloadSource, ref Arc, useGlobalDataCache);
        }
       
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, String fileName, int chunkSize, String bestServer, bool Validate, bool UseDataCache, ref bool FileInCache, out DownloadSources DownloadSource, ref ZALDETIA.Autoloader.AutoloaderReturnCode Arc, bool useGlobalDataCache)
        {
            // Downloading from the web server is allowed for every role except
            // UpdateFromCacheOnly.
            var allowDownloadFromWebServer = CacheRole != CacheRoles.UpdateFromCacheOnly;
            return this.GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, bestServer, Validate, UseDataCache, ref FileInCache, out DownloadSource, ref Arc, useGlobalDataCache, allowDownloadFromWebServer);
        }
        /// <summary>
        /// Early returns at the session check and on the disabled or no-admin-settings codes leave
        /// DownloadSource as None. Otherwise DownloadSource reflects the last attempt, even when
        /// the method fails. fileChunkNZip is replaced only by verified data.
        /// </summary>
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, String fileName, int chunkSize, String bestServer, bool Validate, bool UseDataCache, ref bool FileInCache, out DownloadSources DownloadSource, ref ZALDETIA.Autoloader.AutoloaderReturnCode Arc, bool useGlobalDataCache, bool allowDownloadFromWebServer)
        {
            DownloadSource = DownloadSources.None;
            if (m_oDataAccessModule == null) InitDataAccessModule();
            // The session is checked against bestServer, and only when Validate is true.
            if (Validate && !IsSessionIdValid(bestServer)) return false;
            int SourceLoc = 0;

            byte[] FileData = m_oDataAccessModule.GetFileChunkNZip(fileName, bestServer, SessionID, chunkSize, UseDataCache
                                                                                , ref FileInCache, ref SourceLoc, ref Arc, useGlobalDataCache, allowDownloadFromWebServer);

            // These two codes stop processing before any verification or retry, since a second
            // request would meet the same condition.
            if ((Arc == ZALDETIA.Autoloader.AutoloaderReturnCode.ERC_DISABLED_AUTOLOADER) || (Arc == ZALDETIA.Autoloader.AutoloaderReturnCode.ERC_NO_ADMINSETTINGS))
            {
                return false;
            }

            // A chunkSize of 0 or less, such as the -1 passed by the two-argument overload, skips
            // the length check, so only a null result fails.
            bool FileChunkDataVerified = VerifyFileChunkData(FileData, chunkSize, fileName, bestServer);
            //SF #444785 - Attempt Re-Download if Verify failed.
            if (!FileChunkDataVerified)
            {
                oLogUtil.PostMessage("Reattempting download for file " + fileName + ".", "AutoloaderLib.GetChunkedNZipped");
                FileInCache = false;
                // The retry turns off both the data cache and the global cache and clears
                // FileInCache, so a bad cached copy is not handed back again.
                FileData = m_oDataAccessModule.GetFileChunkNZip(fileName, bestServer, SessionID, chunkSize, false
                                                                                , ref FileInCache, ref SourceLoc, ref Arc, false, allowDownloadFromWebServer);
                // Unlike the first attempt, only ERC_NO_ADMINSETTINGS ends the retry early, and
                // any other code goes on to verification.
                if (Arc == ZALDETIA.Autoloader.AutoloaderReturnCode.ERC_NO_ADMINSETTINGS)
                {
                    return false;
                }
                FileChunkDataVerified = VerifyFileChunkData(FileData, chunkSize, fileName, bestServer);
            }

            DownloadSource = (DownloadSources)SourceLoc;
            if (FileChunkDataVerified)
            {
                fileChunkNZip = FileData;
            }
            else
            {
                return false;
            }

            return true;
        }

        public bool CopyFilesFromCache(String SourcePath, String DestPath, List<String> FoldersToSkip)
        {
            // This method does not create the data access module, so it relies on an earlier call
            // having done so.
            return m_oDataAccessModule.CopyFilesFromCache(SourcePath, DestPath, FoldersToSkip);
        }

        public bool CopyFilesToCache(String SourcePath, String DestPath, List<String> FoldersToSkip)
        {
            // Like CopyFilesFromCache, this relies on the module already existing.
            return m_oDataAccessModule.CopyFilesToCache(SourcePath, DestPath, FoldersToSkip);
        }

        /// <summary>
        /// Verify that the chunk is what was sent and not the string resulting from an error
        /// </summary>
        /// <param name="FileChunkData"></param>
        /// <param name="ChunkSize">size of chunk (optional; 0 if not checking size)</param>
        /// <param name="FileName"></param>
        /// <returns></returns>
        private bool VerifyFileChunkData(byte[] FileChunkData, int ChunkSize, string FileName, string BestServer)
        {
            // A null chunk always fails. A positive ChunkSize must match the length exactly, and
            // zero or a negative value accepts any length.
            if (FileChunkData != null)
            {
                //If ChunkSize is 0, then we don't check size
                if (ChunkSize > 0 && (FileChunkData.Length != ChunkSize))
                {
                    oLogUtil.PostMessage("Failed getting zip and chunk for file " + FileName + " because the file size does not match the server [" + BestServer + "]", "AutoloaderLib.VerifyFileChunkData");
                    return false;
                }
            }
            else
            {
                oLogUtil.PostMessage("Failed getting zip and chunk for file " + FileName + " [" + BestServer + "]!", "AutoloaderLib.VerifyFileChunkData");
                return false;
            }
            return true;
        }

        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, String fileName)
        {
            // A size of -1 turns off the length check, so a chunk of any length is accepted.
            return GetChunkedNZipped(ref fileChunkNZip, fileName, -1, UpdateServer, true, false);
        }

        [Obsolete("This function appears to not be used anymore")]
        public bool GetChunkedNCompressed(ref byte[] fileChunkNCompress, String fileName, int index, ref int FileZipType, out DownloadSources DownloadSource)
        {
            // Forwards with an empty second file name and false for the flag.
            return GetChunkedNCompressed(ref fileChunkNCompress, fileName, index, "", ref FileZipType, false, out DownloadSource);
        }

        [Obsolete("This function appears to not be used anymore")]
        public bool GetChunkedNCompressed(ref byte[] fileChunkNCompress, String fileName, int index, string filename2, ref int FileZipType, out DownloadSources DownloadSource)
        {
            // Forwards with false for the flag.
            return GetChunkedNCompressed(ref fileChunkNCompress, fileName, index, filename2, ref FileZipType, false, out DownloadSource);
        }

        /// <summary>
        /// Fetches a whole incremental update in one request. fileChunkNZip is left unchanged when
        /// the module returns null.
        /// </summary>
        public bool GetSqlToAccessIncrementalUpdateNoChunkedNZipped(ref byte[] fileChunkNZip, int UpdateID)
        {
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;

            byte[] newfileChunkNZip = m_oDataAccessModule.GetSqlToAccessIncrementalUpdateNoChunkNZip(UpdateID, UpdateServer, SessionID);

            if (newfileChunkNZip != null)
            {
                fileChunkNZip = newfileChunkNZip;
                return true;
            }
            else
            {
                oLogUtil.PostMessage("Failed getting incremental update " + UpdateID, "AutoloaderLib.GetSqlToAccessIncrementalUpdateNoChunkedNZipped");
                return false;
            }

        }

        public bool GetSqlToAccessIncrementalUpdateChunkedNZipped(ref byte[] fileChunkNZip, int UpdateID, int ChunkNumber, String CacheFileLocation, ref bool FileInCache, bool Base64, out DownloadSources DownloadSource)
        {
            DownloadSource = DownloadSources.None;
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;
            int SourceLoc = 0;
            // The module decides between CacheFileLocation and the server, and SourceLoc reports
            // which one was used.
            byte[] newfileChunkNZip = m_oDataAccessModule.GetSqlToAccessIncrementalUpdateChunkNZipFromCacheOrServer(UpdateID, UpdateServer, SessionID, ChunkNumber, CacheFileLocation, ref FileInCache, Base64, ref SourceLoc);

            // DownloadSource is set before the null check, so it reflects the source even when the
            // method returns false.
            DownloadSource = (DownloadSources)SourceLoc;

            if (newfileChunkNZip != null)
            {
                fileChunkNZip = newfileChunkNZip;
                return true;
            }
            else
            {
                oLogUtil.PostMessage("Failed getting zip and chunk for incremental update " + UpdateID, "AutoloaderLib.GetSqlToAccessIncrementalUpdateChunkedNZipped");
                return false;
            }
        }

        /// <summary>
        /// Works like the incremental-update variant, but selects the data by database, table,
        /// filter record and version. All of these go into the failure log.
        /// </summary>
        public bool GetSqlToAccessChunkedNZipped(ref byte[] fileChunkNZip, String DatabaseName, String TableName, Guid FilterRecord, bool IsInternalUser, String Version, int ChunkNumber, String CacheFileLocation, ref bool FileInCache, bool Base64, out DownloadSources DownloadSource)
        {
            DownloadSource = DownloadSources.None;
            if (m_oDataAccessModule == null) InitDataAccessModule();
            if (!IsSessionIdValid()) return false;
            int SourceLoc = 0;
            byte[] newfileChunkNZip = m_oDataAccessModule.GetSqlToAccessFileChunkNZipFromCacheOrServer(DatabaseName, TableName, IsInternalUser, FilterRecord, Version, UpdateServer, SessionID, ChunkNumber, CacheFileLocation, ref FileInCache, Base64, ref SourceLoc);

            // The source is recorded before the result is checked, so it is set on failure as
            // well.
            DownloadSource = (DownloadSources)SourceLoc;

            if (newfileChunkNZip != null)
            {
                fileChunkNZip = newfileChunkNZip;
                return true;
            }
            else
            {
                oLogUtil.PostMessage("Failed getting zip and chunk for database " + DatabaseName + "." + TableName + " Filter: " + FilterRecord.ToString() + " Version: " + Version, "AutoloaderLib.GetSqlToAccessChunkedNZipped");
                return false;
            }
        }
    }
}
