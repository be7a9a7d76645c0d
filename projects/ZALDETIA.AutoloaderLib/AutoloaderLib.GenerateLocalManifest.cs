/*
 * Builds a local manifest by walking a server manifest XML and checking each listed file against
 * the local application folder. It also wraps the data access module calls that fetch manifests,
 * file sizes, chunk counts and file chunks from the update server. Most public methods first
 * create m_oDataAccessModule if it is null, then check the session, then call the module with
 * UpdateServer and SessionID and turn the return code into a bool, logging failures through
 * oLogUtil. GetZippedPKManifest fetches several product knowledge listings in a fixed order,
 * preferring cache copies, falling back to the server and writing server copies back to the cache.
 * The GetChunkedNZipped overloads all end in one method that checks chunk length and retries once
 * without the data cache.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Text;
using System.Xml;
using System.Diagnostics;
using System.Security.AccessControl;
using ZALDETIA.Autoloader;
using ZALDETIA.AutoloaderLib;
using ZALDETIA.Autoloader.Shared;

namespace ZALDETIA.AutoloaderLib
{
    /// <summary>
    /// Control the manifest files and their operations
    /// </summary>
    public partial class AutoloaderLib
    {

        #region "internal public functions for updater"

        /// <summary>
        /// Build local apppath manifest based on the server's
        /// </summary>
        /// <param name="LocalRootAppPath">path of the app's root directory</param>
        /// <param name="ServerManifest">xml represented by a string</param>
        /// <returns>the local manifest xml</returns>
        public string GenerateLocalManifest(string LocalRootAppPath, string ServerManifest)
        {
            // Both lists are filled by GenerateExclusionListsForLocalManifest through ref and are
            // then handed unchanged to LocalFileCheck for every file entry, so they are built once
            // per manifest rather than once per file.
            List<string> newExclusionList = new List<string>();
            List<string> exclusionPlatformSpecificList = new List<string>();
            GenerateExclusionListsForLocalManifest(LocalRootAppPath, ref newExclusionList, ref exclusionPlatformSpecificList);

            StringBuilder xmlDoc = new StringBuilder();
            // The writer targets the StringBuilder, so the XML text only exists in memory; it is
            // read after the using block has disposed the writer.
            using (XmlWriter XWriter = XmlWriter.Create(xmlDoc, ZALDETIA.Autoloader.Shared.XmlSettingHelper.GetSettings()))
            {
                XWriter.WriteStartElement("ZALDETIAManifest");
                XWriter.WriteAttributeString("version", "1.0");

                // When the folder does not exist it is created, and the returned manifest holds
                // only the empty root element, because the server manifest is never read in that
                // case.
                DirectoryInfo LocalDirectory = new DirectoryInfo(LocalRootAppPath);
                string name = "";
                if (LocalDirectory.Exists)
                {
                    // Dropping comments and whitespace nodes means every node the loop sees is
                    // markup whose Name is worth comparing.
                    XmlReaderSettings XSettings = new XmlReaderSettings();
                    XSettings.IgnoreComments = true;
                    XSettings.IgnoreWhitespace = true;
                    using (XmlReader XReader = XmlReader.Create(new StringReader(ServerManifest), XSettings))
                    {
                        bool skipped = false;
                        while (skipped || XReader.Read())
                        {
                            skipped = false;
                            // ToLower makes the match case-insensitive, so "Files" and "FILES" are
                            // treated alike. Only the first attribute is examined, so a culture
                            // attribute in any other position does not cause the group to be
                            // skipped.
                            if (XReader.Name.ToLower() == "files" && XReader.HasAttributes)
                            {
                                XReader.MoveToFirstAttribute();
                                // A files group whose culture is not in m_alLocalizations is
                                // skipped as a whole, together with every file element inside it,
                                // so files for unneeded languages never reach LocalFileCheck.
                                if (XReader.Name.ToLower() == "culture" && !m_alLocalizations.Contains(XReader.Value))
                                {
                                    XReader.Skip();
                                    // Skip already leaves the reader on the next node, so the loop
                                    // restarts on that node without reading past it.
                                    skipped = true;
                                    continue; // just skip the whole file-family thing if you don't need it
                                }
                            }
                            // Only element nodes named file are processed; end tags and the
                            // attribute position left by MoveToFirstAttribute do not match.
                            if (XReader.NodeType == XmlNodeType.Element && (XReader.Name.ToLower() == "file"))
                            {
                                if (XReader.MoveToAttribute("name"))
                                {
                                    name = XReader.Value;
                                }

                                // Entries whose name attribute is empty are not passed on for
                                // checking.
                                if (!string.IsNullOrEmpty(name))
                                {
                                    // The writer is passed along, so any file entries inside the
                                    // root element come from LocalFileCheck; the entries follow
                                    // the order of the server manifest.
                                    LocalFileCheck(name, XWriter, LocalDirectory.FullName, newExclusionList, exclusionPlatformSpecificList);
                                }
                            }
                        }
                    }
                }
                else
                {
                    LocalDirectory.Create();
                }
                // Closing the root and flushing must happen before the StringBuilder is read,
                // otherwise the returned text could be incomplete.
                XWriter.WriteEndElement();
                XWriter.Flush();
            }

            return xmlDoc.ToString();
        }

        /// <summary>
        /// Retrieve the server manifest from the repository
        /// </summary>
        /// <param name="serverManifest">server manifest</param>
        /// <returns>true if successful; otherwise, false</returns>
        public bool GetServerManifest(ref string serverManifest)
        {
            // The result stays false both when the session is invalid and when the module call
            // fails; only the failed call is logged.
            bool f_bRetVal = false;
            // possibly null if this function is called from the Loader.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return f_bRetVal;

            AutoloaderReturnCode f_eRetCode = AutoloaderReturnCode.AutoloaderWindowsServiceError;
            f_eRetCode =
                m_oDataAccessModule.GetServerManifest(ref serverManifest,
                                                      UpdateServer,
                                                      SessionID);
            // Any code other than Success counts as failure; serverManifest then holds whatever
            // the module left in it.
            if (f_eRetCode != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("Failed to get server's manifest", "AutoloaderLib.GetServerManifest");
            }
            else
            {
                f_bRetVal = true;
            }

            return f_bRetVal;
        }


        // Similar to above function, except it gets zipped files.
        public bool GetServerZippedManifest(ref string serverManifest, string fileName)
        {
            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return false;

            // possibly null if this function is called from the Loader.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // Here the session is checked before the module is created, the reverse of the order
            // used by the other methods.
            AutoloaderReturnCode f_eRetCode = m_oDataAccessModule.GetServerZippedManifest(ref serverManifest, fileName, UpdateServer, SessionID);

            // Only Success counts; every other return code gives false and logs the file name.
            bool bSuccess = (f_eRetCode == AutoloaderReturnCode.Success);

            if (!bSuccess)
            {
                oLogUtil.PostMessage("Failed to get manifest file " + fileName, "AutoloaderLib.GetServerManifest2");
            }

            return bSuccess;
        }

        /// <summary>
        /// Uses a local flag, so callers of this overload cannot tell a disabled autoloader from
        /// any other failure.
        /// </summary>
        public bool GetServerManifest(ref string xmlApplications, Guid userID)
        {
            bool isAutoloaderDisabled = false;
            return GetServerManifest(ref xmlApplications, userID, ref isAutoloaderDisabled);
        }

        /// <summary>
        /// Per-user variant: the module picks the applications for userID. isAutoloaderDisabled is
        /// only ever set to true, never reset, so the caller must set it to false first if it
        /// reuses the variable.
        /// </summary>
        public bool GetServerManifest(ref string xmlApplications, Guid userID, ref bool isAutoloaderDisabled)
        {
            bool f_bRetVal = false;
            // possibly null if this function is called from the Loader.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return f_bRetVal;

            AutoloaderReturnCode f_eRetCode = AutoloaderReturnCode.AutoloaderWindowsServiceError;
            f_eRetCode = m_oDataAccessModule.GetServerManifestForUser(ref xmlApplications, userID, UpdateServer, SessionID);
            // The failing code is included in the log message, unlike the other manifest methods.
            if (f_eRetCode != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("Failed to get server's manifest: " + f_eRetCode, "AutoloaderLib.GetServerManifest");
            }
            else
            {
                f_bRetVal = true;
            }

            // AutoloaderDisabled is not Success, so the method returns false and logs, and it also
            // raises the flag so the caller can tell this case apart.
            if (f_eRetCode == AutoloaderReturnCode.AutoloaderDisabled)
            {
                isAutoloaderDisabled = true;
            }
            return f_bRetVal;
        }

        public bool GetConfiguratorManifest(ref string manifest, ref string configuratorPath, ref Guid configuratorVersionID,
                                            string configuratorID, int configuratorVersion, int pkVersion)
        {
            //possibly null if this function is called from the Loader.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return false;

            // configuratorPath and configuratorVersionID are filled by the module through ref,
            // along with the manifest.
            AutoloaderReturnCode f_eRetCode = m_oDataAccessModule.GetServerConfiguratorManifest(ref manifest,
                                                                                                ref configuratorPath,
                                                                                                ref configuratorVersionID,
                                                                                                configuratorID,
                                                                                                configuratorVersion,
                                                                                                pkVersion,
                                                                                                UpdateServer,
                                                                                                SessionID);
            // On failure the log names UpdateServer so the failing server can be identified.
            if (f_eRetCode != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("Failed to get configurator manifest from server " + UpdateServer, "AutoloaderLib.GetConfiguratorManifest");
                return false;
            }
            return true;
        }

        public bool GetPKManifest(ref string pkManifest, int configuratorVersion, int pkVersion)
        {
            // possibly null if this function is called from the Loader.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return false;

            // The configurator ID comes from the ConfiguratorID property, not from a parameter, so
            // callers cannot request another configurator's listing.
            AutoloaderReturnCode f_eRetCode = m_oDataAccessModule.GetServerPKManifest(ref pkManifest,
                                                                                      configuratorVersion,
                                                                                      ConfiguratorID.ToString(),
                                                                                      pkVersion,
                                                                                      UpdateServer,
                                                                                      SessionID);
            if (f_eRetCode != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("Failed to get product knowledge manifest from server " + UpdateServer, "AutoloaderLib.GetPKManifest");
                return false;
            }
            
            return true;
        }

        /// <summary>
        /// Discards the patch, unzipped and manual listings and passes an empty brand, so only
        /// pkManifest reaches the caller.
        /// </summary>
        public bool GetZippedPKManifest(ref string pkManifest, int configuratorVersion, int pkVersion, string cachePath)
        {
            string pkPatchManifest, pkUnzippedManifest, pkManualManifest, pkManualPatchManifest;
            return GetZippedPKManifest(ref pkManifest, configuratorVersion, pkVersion, String.Empty, out pkPatchManifest, out pkUnzippedManifest, cachePath, out pkManualManifest, out pkManualPatchManifest);

        }

        public bool GetZippedPKManifest(ref string pkManifest, int configuratorVersion, int pkVersion, string sBrand,
                                        out string pkPatchManifest, out string pkUnzippedManifest, string cachePath, 
                                        out string pkManualManifest, out string pkManualPatchManifest)
        {
            // A fresh error list is created here and dropped after the call, so cache validation
            // errors are not reported to callers of this overload.
            AutoloaderServerSideUpdateRecordList alCacheValidationErrors = new AutoloaderServerSideUpdateRecordList();
            return GetZippedPKManifest(ref pkManifest, configuratorVersion, pkVersion, sBrand,
                                        out pkPatchManifest, out pkUnzippedManifest, cachePath, 
                                        out pkManualManifest, out pkManualPatchManifest,
                                        ref alCacheValidationErrors);
        }

        /// <summary>
        /// Fetches up to five listings in order: unzipped and patch (only with patch files in use),
        /// manual patch, zipped, then manual. The result depends on the zipped listing, and in
        /// cache-only role also on the manual one. A failure in one listing empties or logs it and
        /// moves on rather than stopping.
        /// </summary>
        public bool GetZippedPKManifest(ref string pkManifest, int configuratorVersion, int pkVersion, string sBrand,
                                        out string pkPatchManifest, out string pkUnzippedManifest, string cachePath, 
                                        out string pkManualManifest, out string pkManualPatchManifest,
                                        ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {

            // Every out value starts empty so that the early return on an invalid session still
            // assigns them, and a skipped stage leaves its listing empty.
            pkPatchManifest = String.Empty;
            pkUnzippedManifest = String.Empty;
            pkManualManifest = String.Empty;
            pkManualPatchManifest = String.Empty;

            // possibly null if this function is called from the Loader.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return false;

            string fileName = String.Empty;
            // These defaults mean a stage that finds neither a valid nor an expired cache copy,
            // and does not download, ends with CacheDataBad.
            AutoloaderReturnCode f_eRetCode = AutoloaderReturnCode.CacheDataBad;
            AutoloaderCacheCode f_eCacheCode = AutoloaderCacheCode.CacheDataNotOnLocal;
            // Collects messages from every IsCacheDataValid call in every stage, including the
            // manual ones; they are turned into update records only at the end.
            List<string> alTempErrors = new List<string>();

            bool bDataDownloadedFromServer = false;
            bool bDataDownloadedFromCache = false;
            bool bCorruptedFlag = false;
            bool bReturnFlag = false;


            if (UsePKPatchFiles)
            {
                // Always use the unzipped file listing when updating from cache only
                if (CacheRole == CacheRoles.UpdateFromCacheOnly)
                {
                    // Example: pkVersion 12 and brand "B" give "Bmanifest12.unzipped.xml", looked
                    // up directly under cachePath.
                    fileName = GetPKManifestName(pkVersion, sBrand, PKManifestFileType.UnzippedFiles);
                    f_eCacheCode = m_oDataAccessModule.IsCacheDataValid(cachePath, fileName, ref alTempErrors);
                    if (f_eCacheCode == AutoloaderCacheCode.CacheDataValid)
                    {
                        // Marking the source as cache before the corruption check keeps the later
                        // log wording on "the cache" if the fallback also fails.
                        bDataDownloadedFromCache = true;
                        f_eRetCode = m_oDataAccessModule.GetPKManifest(out pkUnzippedManifest, cachePath + "\\" + fileName);
                        string corruptMessage = CheckPKManifestCorruption(pkUnzippedManifest, fileName, PKManifestFileType.UnzippedFiles);
                        if (!string.IsNullOrEmpty(corruptMessage))
                        {
                            oLogUtil.PostMessage(corruptMessage + " Attempting to retrieve from server instead.", "AutoloaderLib.GetZippedPKManifest");
                            bCorruptedFlag = true;
                        }
                        else
                        {
                            bDataDownloadedFromCache = true;
                        }
                    }
                    // An expired or corrupt copy is replaced from the server only when the content
                    // folder for this listing exists in the cache, for example
                    // cachePath\pk12.unzipped\B; otherwise no download happens and the code
                    // records why.
                    if (f_eCacheCode == AutoloaderCacheCode.CacheDataExpired || bCorruptedFlag)
                    {
                        string folderPath = cachePath + "\\pk" + pkVersion + ".unzipped\\" + sBrand + "";
                        AutoloaderCacheCode subFolderCacheCode = m_oDataAccessModule.IsCacheDataValid(folderPath, null, 0, null, null, ref alTempErrors, true);
                        if (subFolderCacheCode == AutoloaderCacheCode.CacheDataValid || subFolderCacheCode == AutoloaderCacheCode.CacheDataExists)
                        {
                            bDataDownloadedFromServer = true;
                            f_eRetCode = m_oDataAccessModule.GetServerUnzippedPKManifest(ref pkUnzippedManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand);
                        }
                        else
                        {
                            bDataDownloadedFromCache = true;
                            if (bCorruptedFlag)
                            {
                                f_eRetCode = AutoloaderReturnCode.CacheDataCorrupted;
                            }
                            else
                            {
                                f_eRetCode = AutoloaderReturnCode.CacheNotFound;
                            }
                        } 
                    }
                    // Clearing on failure means a corrupt cache copy is never returned through
                    // pkUnzippedManifest.
                    if (f_eRetCode != AutoloaderReturnCode.Success)
                    {
                        pkUnzippedManifest = string.Empty;
                        oLogUtil.PostMessage("Unzipped pk manifest " + fileName + " from " + (bDataDownloadedFromCache ? "the cache" : "server " + UpdateServer) + " was not found. Autoloader returned code " + f_eRetCode, "AutoloaderLib.GetZippedPKManifest");
                    }
                    else
                    {
                        // Only a listing that came from the server is written back, which replaces
                        // the expired or corrupt cache file.
                        if (bDataDownloadedFromServer)
                        {
                            WriteFileToCache(cachePath + "\\" + fileName, pkUnzippedManifest);
                        }
                    }
                }

                // Resetting all stage state keeps the patch listing's decisions from inheriting
                // the unzipped stage's flags and codes.
                f_eRetCode = AutoloaderReturnCode.CacheDataBad;
                f_eCacheCode = AutoloaderCacheCode.CacheDataNotOnLocal;
                bDataDownloadedFromServer = false;
                bDataDownloadedFromCache = false;
                bCorruptedFlag = false;

                // Example: "Bmanifest12.patch.xml". Unlike the unzipped listing, this stage runs
                // in every cache role.
                fileName = GetPKManifestName(pkVersion, sBrand, PKManifestFileType.PatchFiles);
                f_eCacheCode = m_oDataAccessModule.IsCacheDataValid(cachePath, fileName, ref alTempErrors);
                if (f_eCacheCode == AutoloaderCacheCode.CacheDataValid)
                {

                    f_eRetCode = m_oDataAccessModule.GetPKManifest(out pkPatchManifest, cachePath + "\\" + fileName);
                    string corruptMessage = CheckPKManifestCorruption(pkPatchManifest, fileName, PKManifestFileType.PatchFiles);
                    if (!string.IsNullOrEmpty(corruptMessage))
                    {
                        oLogUtil.PostMessage(corruptMessage + " Attempting to retrieve from server instead.", "AutoloaderLib.GetZippedPKManifest");
                        bCorruptedFlag = true;
                    }
                    else
                    {
                        bDataDownloadedFromCache = true;
                    }
                }
                // A corrupt copy always takes the folder check. An expired copy takes it only in
                // cache-only role; in other roles it goes to the else branch and is downloaded
                // from the server directly.
                if ((f_eCacheCode == AutoloaderCacheCode.CacheDataExpired && CacheRole == CacheRoles.UpdateFromCacheOnly) || bCorruptedFlag)
                {
                    string folderPath = cachePath + "\\pk" + pkVersion + ".patch\\" + sBrand + "";
                    // Unlike the unzipped stage, the folder check here also passes the pk version
                    // as text.
                    AutoloaderCacheCode subFolderCacheCode = m_oDataAccessModule.IsCacheDataValid(folderPath, null, 0, pkVersion.ToString(), null, ref alTempErrors, true);
                    if (subFolderCacheCode == AutoloaderCacheCode.CacheDataValid || subFolderCacheCode == AutoloaderCacheCode.CacheDataExists)
                    {
                        bDataDownloadedFromServer = true;
                        f_eRetCode = m_oDataAccessModule.GetServerZippedPKPatchManifest(ref pkPatchManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand); 
                    }
                    else
                    {
                        bDataDownloadedFromCache = true;
                        if (bCorruptedFlag)
                        {
                            f_eRetCode = AutoloaderReturnCode.CacheDataCorrupted;
                        }
                        else
                        {
                            f_eRetCode = AutoloaderReturnCode.CacheNotFound;
                        }
                    } 
                }
                else
                {
                    // An expired copy downloaded here is marked for writing back. When no cache
                    // copy existed the listing is still downloaded, but the flag stays false, so
                    // it is not written to the cache.
                    bDataDownloadedFromServer = (f_eCacheCode == AutoloaderCacheCode.CacheDataExpired);
                    if (!bDataDownloadedFromCache)
                    {
                        f_eRetCode = m_oDataAccessModule.GetServerZippedPKPatchManifest(ref pkPatchManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand); 
                    }
                }
                // Failure empties pkPatchManifest; success with a server download refreshes
                // cachePath\Bmanifest12.patch.xml.
                if (f_eRetCode != AutoloaderReturnCode.Success)
                {
                    pkPatchManifest = string.Empty;
                    oLogUtil.PostMessage("Patch pk manifest " + fileName + " from " + (bDataDownloadedFromCache ? "the cache" : "server " + UpdateServer) + " was not found. Autoloader returned code " + f_eRetCode, "AutoloaderLib.GetZippedPKManifest");
                }
                else
                {
                    if (bDataDownloadedFromServer)
                    {
                        WriteFileToCache(cachePath + "\\" + fileName, pkPatchManifest);
                    }
                }

                // Reads the manual patch listing from the cache only. bReturnFlag is false at this
                // point and is reset right after, so this stage never decides the final result.
                GetManualPKManifest(pkVersion, sBrand, cachePath, out pkManualPatchManifest, ref bReturnFlag, /* bUsePKPatchFiles */ true, ref alTempErrors);
            }
            bReturnFlag = false;

            // Only the zipped listing stage is inside the try; an exception there is logged with
            // its stack trace and gives false, but the manual listing is still read afterwards.
            try
            {
                // if we are only updating the cache, always use the zipped file listing
                f_eRetCode = AutoloaderReturnCode.CacheDataBad;
                f_eCacheCode = AutoloaderCacheCode.CacheDataNotOnLocal;
                bDataDownloadedFromServer = false;
                bDataDownloadedFromCache = false;
                bCorruptedFlag = false;

                // Example: ZipFiles adds no suffix, giving "Bmanifest12.xml"; its content folder
                // is cachePath\pk12\B.
                fileName = GetPKManifestName(pkVersion, sBrand, PKManifestFileType.ZipFiles);
                f_eCacheCode = m_oDataAccessModule.IsCacheDataValid(cachePath, fileName, ref alTempErrors);
                if (f_eCacheCode == AutoloaderCacheCode.CacheDataValid)
                {
                    f_eRetCode = m_oDataAccessModule.GetPKManifest(out pkManifest, cachePath + "\\" + fileName);
                    string corruptMessage = CheckPKManifestCorruption(pkManifest, fileName, PKManifestFileType.ZipFiles);
                    if (!string.IsNullOrEmpty(corruptMessage))
                    {
                        oLogUtil.PostMessage(corruptMessage + " Attempting to retrieve from server instead.", "AutoloaderLib.GetZippedPKManifest");
                        bCorruptedFlag = true;
                    }
                    else
                    {
                        bDataDownloadedFromCache = true;
                    }
                }
                // Same cache, corruption and folder rules as the patch listing, using the zipped
                // content folder.
                if ((f_eCacheCode == AutoloaderCacheCode.CacheDataExpired && CacheRole == CacheRoles.UpdateFromCacheOnly) || bCorruptedFlag)
                {
                    string folderPath = cachePath + "\\pk" + pkVersion + "\\" + sBrand + "";
                    AutoloaderCacheCode subFolderCacheCode = m_oDataAccessModule.IsCacheDataValid(folderPath, null, 0, pkVersion.ToString(), null, ref alTempErrors, true);
                    if (subFolderCacheCode == AutoloaderCacheCode.CacheDataValid || subFolderCacheCode == AutoloaderCacheCode.CacheDataExists)
                    {
                        bDataDownloadedFromServer = true;
                        f_eRetCode = m_oDataAccessModule.GetServerZippedPKManifest(ref pkManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand); 
                    }
                    else
                    {
                        bDataDownloadedFromCache = true;
                        if (bCorruptedFlag)
                        {
                            f_eRetCode = AutoloaderReturnCode.CacheDataCorrupted;
                        }
                        else
                        {
                            f_eRetCode = AutoloaderReturnCode.CacheNotFound;
                        }
                    } 
                }
                else
                {
                    bDataDownloadedFromServer = (f_eCacheCode == AutoloaderCacheCode.CacheDataExpired);
                    if (!bDataDownloadedFromCache)
                    {
                        f_eRetCode = m_oDataAccessModule.GetServerZippedPKManifest(ref pkManifest, configuratorVersion, ConfiguratorID.ToString(), pkVersion, UpdateServer, SessionID, sBrand); 
                    }
                }
                // bReturnFlag becomes true only if the zipped listing was obtained; each outcome
                // is logged with its source.
                if (f_eRetCode != AutoloaderReturnCode.Success)
                {
                    oLogUtil.PostMessage("Failed to download product knowledge manifest " + fileName + " from " + (bDataDownloadedFromCache ? "the cache" : "server " + UpdateServer) + ". Autoloader returned code " + f_eRetCode, "AutoloaderLib.GetZippedPKManifest");
                    bReturnFlag = false;
                }
                else
                {
                    oLogUtil.PostMessage("Successfully retrieved product knowledge manifest " + fileName + " from " + (bDataDownloadedFromCache ? "the cache" : "server " + UpdateServer), "AutoloaderLib.GetZippedPKManifest");
                    if (bDataDownloadedFromServer)
                    {
                        WriteFileToCache(cachePath + "\\" + fileName, pkManifest);
                    }

                    bReturnFlag = true;
                }
            }
            catch (Exception ex)
            {
                oLogUtil.PostMessage("Exception occurred while getting the pk manifest " + fileName + " from " + (bDataDownloadedFromCache ? "the cache" : "server " + UpdateServer) + ": " + ex.Message + Environment.NewLine + ex.StackTrace.ToString(), "AutoloaderLib.GetZippedPKManifest");
                bReturnFlag = false;
            }

            // In cache-only role, a failed zipped stage can still end in true: with bReturnFlag
            // false, a valid uncorrupted manual listing in the cache sets it to true.
            GetManualPKManifest(pkVersion, sBrand, cachePath, out pkManualManifest, ref bReturnFlag, /* bUsePKPatchFiles */ false, ref alTempErrors);

            // Errors are only copied when the caller supplied a list; each message is recorded
            // against a CacheValidation update record tagged with this pk version and brand.
            if (cacheValidationErrors != null && alTempErrors.Count > 0)
            {
                foreach (string alTempError in alTempErrors)
                {
                    AutoloaderServerSideUpdateRecord asur = cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(AutoloaderLib.UpdateTypes.CacheValidation));
                    asur.PKVersion = pkVersion;
                    asur.PKBrands = sBrand;
                    cacheValidationErrors.RecordUpdateError(asur, alTempError);
                }
            }

            return bReturnFlag;
        }

        /// <summary>
        /// Reads a manual listing from the cache only and never contacts the server. The folder is
        /// cachePath\pk12.manual\B, or cachePath\pk12.patch.manual\B in patch mode. It only changes
        /// bReturnFlag from false to true, and only in cache-only role.
        /// </summary>
        private void GetManualPKManifest(int pkVersion, string sBrand, string cachePath, out string pkManualManifest, ref bool bReturnFlag, bool bUsePKPatchFiles, ref List<string> alTempErrors)
        {
            AutoloaderReturnCode f_eRetCode;
            AutoloaderCacheCode f_eCacheCode;
            string fileName = string.Empty;
            string folderPath = string.Empty;
            pkManualManifest = string.Empty;

            // Example: pkVersion 12, brand "B", patch mode gives "Bmanifest12.patch.manual.xml";
            // otherwise "Bmanifest12.manual.xml".
            fileName = GetPKManifestName(pkVersion, sBrand, (bUsePKPatchFiles ? PKManifestFileType.PatchManual : PKManifestFileType.Manual));
            folderPath = cachePath + "\\pk" + pkVersion + (bUsePKPatchFiles ? ".patch" : string.Empty) + ".manual\\" + sBrand + "";
            // Validation messages go into the shared alTempErrors list, so they are reported
            // together with the other stages' messages.
            f_eCacheCode = m_oDataAccessModule.IsCacheDataValid(folderPath, fileName, ref alTempErrors, false);
            if (f_eCacheCode == AutoloaderCacheCode.CacheDataValid)
            {
                f_eRetCode = m_oDataAccessModule.GetPKManifest(out pkManualManifest, folderPath + "\\" + fileName);
                if (f_eRetCode.Equals(AutoloaderReturnCode.Success))
                {
                    string corruptMessage = CheckPKManifestCorruption(pkManualManifest, fileName, (bUsePKPatchFiles ? PKManifestFileType.PatchManual : PKManifestFileType.Manual));
                    if (!string.IsNullOrEmpty(corruptMessage))
                    {
                        pkManualManifest = string.Empty;
                        // The method returns here, so a corrupt listing never counts as success.
                        oLogUtil.PostMessage("Product knowledge manifest " + fileName + " is corrupted.", "AutoloaderLib.GetZippedPKManifest");
                        return;
                    }

                    // Reaching this point means the listing was read and passed the corruption
                    // check, so pkManualManifest holds it.
                    oLogUtil.PostMessage("Successfully retrieved product knowledge manifest " + fileName + " from the cache.", "AutoloaderLib.GetZippedPKManifest");

                    // Only raises a false flag in cache-only role; a flag that is already true, or
                    // any other role, leaves the result as the zipped stage set it.
                    if (CacheRole == CacheRoles.UpdateFromCacheOnly && !bReturnFlag)
                    {
                        // file was already in the cache. 
                        bReturnFlag = true;
                        return;
                    }
                }
                else
                {
                    oLogUtil.PostMessage("Failed to retrieve product knowledge manifest " + fileName + " from the cache.", "AutoloaderLib.GetZippedPKManifest");
                    return;
                }
            }
            else
            {
                // A missing manual listing is only logged; bReturnFlag and the empty
                // pkManualManifest are left as they were.
                oLogUtil.PostMessage("Product knowledge manifest " + fileName + " not present in cache.", "AutoloaderLib.GetZippedPKManifest");
            }
        }

        /// <summary>
        /// Builds brand + "manifest" + version, then an infix by type, then ".xml". Example: 12,
        /// "B", PatchFiles gives "Bmanifest12.patch.xml". ZipFiles, and any type without a case,
        /// gives "Bmanifest12.xml".
        /// </summary>
        public string GetPKManifestName(int pkVersion, string brandName, PKManifestFileType manifestFileType)
        {
            string fileName = brandName + "manifest" + pkVersion.ToString();
            switch (manifestFileType)
            {
                case PKManifestFileType.PatchFiles:
                    fileName += ".patch";
                    break;
                case PKManifestFileType.UnzippedFiles:
                    fileName += ".unzipped";
                    break;
                case PKManifestFileType.Manual:
                    fileName += ".manual";
                    break;
                case PKManifestFileType.PatchManual:
                    fileName += ".patch.manual";
                    break;
            }
            fileName += ".xml";

            return fileName;
        }

        /// <summary>
        /// Reads from a local cache path, so unlike most methods here there is no session check;
        /// any code other than Success gives false.
        /// </summary>
        public bool GetManualImageManifest(string ManifestCacheFilePath, out string manualImageManifest)
        {
            //possibly null if this function is called from the Loader.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            AutoloaderReturnCode f_eRetCode = m_oDataAccessModule.GetManualImageManifest(out manualImageManifest, ManifestCacheFilePath);
            if (!f_eRetCode.Equals(AutoloaderReturnCode.Success))
                return false;
            return true;
        }

        /// <summary>
        /// fileSize is reset to 0 only after the session check, so on an invalid session the
        /// caller's value is left untouched.
        /// </summary>
        public bool GetFileSize(ref int fileSize, string fileName)
        {
            //possibly null if this function is called from the Loader.
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return false;
            fileSize = 0;

            AutoloaderReturnCode f_eRetCode = m_oDataAccessModule.GetFileSize(ref fileSize, fileName, UpdateServer, SessionID);
            if (f_eRetCode != AutoloaderReturnCode.Success)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// Passing an empty second name means no "|" delimiter is added to the request.
        /// </summary>
        public bool GetTotalFileChunk(ref int totalChunk, string filename)
        {

            return GetTotalFileChunk(ref totalChunk, filename, "");
        }

        /// <summary>
        /// Returns the module's code as is rather than a bool. Base64 starts true and stays true
        /// when the session is invalid, which returns Failed; totalChunk is reset only once the
        /// session is valid.
        /// </summary>
        public AutoloaderReturnCode GetTotalFileChunkForSQLToAccess(ref int totalChunk, string DatabaseName, string TableName, bool IsInternalUser, Guid FilterRecord, string Version, out bool Base64)
        {
            Base64 = true;
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            if (!IsSessionIdValid()) return AutoloaderReturnCode.Failed;
            totalChunk = 0;
            AutoloaderReturnCode f_eRetCode = AutoloaderReturnCode.AutoloaderWindowsServiceError;
            f_eRetCode = m_oDataAccessModule.GetTotalFileChunkForSQLToAccess(ref totalChunk, DatabaseName, TableName, IsInternalUser, FilterRecord, Version, UpdateServer, SessionID, out Base64);
            return f_eRetCode;
        }

        [Obsolete]
        public bool GetXMLRowUpdates(ref List<string> XMLUpdates, string DatabaseName, string TableName, bool IsInternalUser, Guid FilterRecord, int StartingVersion, int EndingVersion)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            if (!IsSessionIdValid()) return false;
            AutoloaderReturnCode f_eRetCode = AutoloaderReturnCode.AutoloaderWindowsServiceError;
            f_eRetCode = m_oDataAccessModule.GetXMLRowUpdates(ref XMLUpdates, DatabaseName, TableName, IsInternalUser, FilterRecord, StartingVersion, EndingVersion, UpdateServer, SessionID);
            if (f_eRetCode != AutoloaderReturnCode.Success)
            {
                return false;
            }
            return true;
        }

        /// <summary>
        /// The module returns the updates as one compressed string; it is decompressed and loaded
        /// into the caller's list. A null or empty result still returns true and leaves
        /// IncrementalUpdates untouched.
        /// </summary>
        public bool GetListOfXMLRowUpdates(ref SqlToAccessIncrementalUpdateList IncrementalUpdates, string DatabaseName, string TableName, bool IsInternalUser, Guid FilterRecord, int StartingVersion, int EndingVersion)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            if (!IsSessionIdValid()) return false;
            string XMLUpdatesCompressed = null;
            AutoloaderReturnCode f_eRetCode = AutoloaderReturnCode.AutoloaderWindowsServiceError;

            f_eRetCode = m_oDataAccessModule.GetListOfXMLRowUpdates(ref XMLUpdatesCompressed, DatabaseName, TableName, IsInternalUser, FilterRecord, StartingVersion, EndingVersion, UpdateServer, SessionID);

            if (f_eRetCode != AutoloaderReturnCode.Success)
            {
                return false;
            }
            
            // IncrementalUpdates must already be an instance when data arrives, because
            // LoadSerialization is called on it.
            if (!string.IsNullOrEmpty(XMLUpdatesCompressed))
            {
                XMLUpdatesCompressed = DecompressData(XMLUpdatesCompressed);
                IncrementalUpdates.LoadSerialization(XMLUpdatesCompressed);
            }

            return true;
        }

        /// <summary>
        /// Two names are joined into one request with "|"; example "app.exe" and "cfg.xml" become
        /// "app.exe|cfg.xml". A null or empty filename2 sends filename alone.
        /// </summary>
        public bool GetTotalFileChunk(ref int totalChunk, string filename, string filename2)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return false;

            totalChunk = 0;

            AutoloaderReturnCode f_eRetCode = AutoloaderReturnCode.AutoloaderWindowsServiceError;
            string delimiter = "|";
            String sFilename = filename;
            if (filename2 != null && filename2 != "")
                sFilename = sFilename + delimiter + filename2;
            f_eRetCode = m_oDataAccessModule.GetTotalFileChunk(ref totalChunk, sFilename, UpdateServer, SessionID);
            if (f_eRetCode != AutoloaderReturnCode.Success)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Converts the numeric version to text and forwards -1 as IgnoredVersion.
        /// </summary>
        public bool GetTotalFileChunk(ref int totalChunk, string filename, long version)
        {
            return GetTotalFileChunk(ref totalChunk, filename, -1, version.ToString());
        }

        /// <summary>
        /// Builds the request as name, backslash, version, "|", name; example "lib.dll" with
        /// version "7" becomes "lib.dll\7|lib.dll".
        /// </summary>
        public bool GetTotalFileChunk(ref int totalChunk, string filename, long IgnoredVersion, string version)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }

            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return false;

            totalChunk = 0;

            AutoloaderReturnCode f_eRetCode = AutoloaderReturnCode.AutoloaderWindowsServiceError;

            filename = (filename + "\\" + version + "|" + filename);
            f_eRetCode = m_oDataAccessModule.GetTotalFileChunk(ref totalChunk, filename, UpdateServer, SessionID);
            if (f_eRetCode != AutoloaderReturnCode.Success)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Writes the chunk at the stream's current position. offset only goes into the request and
        /// the log, and the stream is not positioned here.
        /// </summary>
        public bool GetChunked(ref FileStream fileStream, string fileName, int offset, int chunkSize)
        {
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            byte[] byteAry = null;

            // do not proceed if the session is invalid
            if (!IsSessionIdValid()) return false;

            byteAry = m_oDataAccessModule.GetFileChunk(fileName, offset, chunkSize, UpdateServer, SessionID);
            if (byteAry != null)
            {
                // A short or long chunk is rejected before anything is written, so the stream
                // receives either exactly chunkSize bytes or nothing.
                if (byteAry.Length != chunkSize)
                {
                    oLogUtil.PostMessage("Failed getting chunk " + offset + " for file " + fileName, "AutoloaderLib.GetChunked");
                    return false;
                }
                fileStream.Write(byteAry, 0, chunkSize);
            }
            else
            {
                oLogUtil.PostMessage("Failed getting chunk " + offset + " for file " + fileName, "AutoloaderLib.GetChunked");
                return false;
            }

            return true;
        }

        /// <summary>
        /// Defaults: UpdateServer as the server, session validated, data cache not used.
        /// </summary>
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, string fileName, int chunkSize)
        {
            return GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, UpdateServer, true, false);
        }

        /// <summary>
        /// Discards the download source; the return code starts as Success so that only a value set
        /// by the module matters.
        /// </summary>
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, string fileName, int chunkSize, string bestServer, bool Validate, bool UseDataCache)
        {
            DownloadSources o;
            AutoloaderReturnCode f_eRetCode = AutoloaderReturnCode.Success;
            return GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, bestServer, Validate, UseDataCache, out o, ref f_eRetCode);
        }

        /// <summary>
        /// FileInCache starts false and the global data cache is turned off.
        /// </summary>
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, string fileName, int chunkSize, string bestServer, bool Validate, bool UseDataCache, out DownloadSources DownloadSource, ref AutoloaderReturnCode Arc)
        {
            bool FileInCache = false;
            bool useGlobalDataCache = false;
            return GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, bestServer, Validate, UseDataCache, ref FileInCache, out DownloadSource, ref Arc, useGlobalDataCache);
        }

        /// <summary>
        /// Downloading from the web server is allowed unless the cache role is UpdateFromCacheOnly.
        /// </summary>
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, string fileName, int chunkSize, string bestServer, bool Validate, bool UseDataCache, ref bool FileInCache, out DownloadSources DownloadSource, ref AutoloaderReturnCode Arc, bool useGlobalDataCache)
        {
            return GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, bestServer, Validate, UseDataCache, ref FileInCache, out DownloadSource, ref Arc, useGlobalDataCache, (this.CacheRole != CacheRoles.UpdateFromCacheOnly));
        }

        /// <summary>
        /// Fetches one zipped chunk, checks its length and retries once. fileChunkNZip is replaced
        /// only on success, so on failure the caller's array is left as it was. DownloadSource
        /// stays None when the method returns before the end.
        /// </summary>
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, string fileName, int chunkSize, string bestServer, bool Validate, bool UseDataCache, ref bool FileInCache, out DownloadSources DownloadSource, ref AutoloaderReturnCode Arc, bool useGlobalDataCache, bool allowDownloadFromWebServer)
        {
            DownloadSource = DownloadSources.None;
            if (m_oDataAccessModule == null)
            {
                InitDataAccessModule();
            }
            // The session is checked against bestServer, and only when Validate is true.
            if ((Validate && !IsSessionIdValid(bestServer))) return false;
            Int32 eDownloadSource = 0;
            byte[] bResult = m_oDataAccessModule.GetFileChunkNZip(fileName, bestServer, SessionID, chunkSize, UseDataCache, ref FileInCache, out eDownloadSource, ref Arc, useGlobalDataCache, allowDownloadFromWebServer);

            if (Arc != AutoloaderReturnCode.Success)
            {
                oLogUtil.PostMessage("File " + fileName + " returned the following return code: " + Arc.ToString(), "AutoloaderLib.GetChunkedNZipped");
            }

            // These three codes end the call at once. Any other non-success code still goes on to
            // the length check, so the decision then rests on the data returned.
            if (Arc == AutoloaderReturnCode.AutoloaderDisabled || Arc == AutoloaderReturnCode.CacheNotFound || Arc == AutoloaderReturnCode.Failed)
            {
                return false; // don't do the additional steps when this file hasn't been downloaded or updated
            }

            bool vfcdResult = VerifyFileChunkData(bResult, chunkSize, fileName, bestServer);
            if (!vfcdResult) // to meet ASITII-3946 requirement
            {
                oLogUtil.PostMessage("Reattempting download for file " + fileName + ".", "AutoloaderLib.GetChunkedNZipped");
                FileInCache = false;
                // The retry turns off both the data cache and the global cache and resets
                // FileInCache, so a bad cached copy cannot be returned again.
                bResult = m_oDataAccessModule.GetFileChunkNZip(fileName, bestServer, SessionID, chunkSize, false, ref FileInCache, out eDownloadSource, ref Arc, false, allowDownloadFromWebServer);
                if (Arc != AutoloaderReturnCode.Success)
                {
                    oLogUtil.PostMessage("Retrying file " + fileName + " returned the following return code: " + Arc.ToString(), "AutoloaderLib.GetChunkedNZipped");
                }

                // After the retry only CacheNotFound stops early; other codes go on to a second
                // length check.
                if (Arc == AutoloaderReturnCode.CacheNotFound)
                {
                    return false; // don't do the additional steps when this file hasn't been downloaded or updated
                }

                vfcdResult = VerifyFileChunkData(bResult, chunkSize, fileName, bestServer);
            }
            // DownloadSource reports the source of the last attempt, which is the retry whenever
            // one was made.
            DownloadSource = ((DownloadSources)eDownloadSource);
            if (vfcdResult)
            {
                fileChunkNZip = bResult;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Unlike most methods here, these two cache copy helpers neither call InitDataAccessModule
        /// nor check the session.
        /// </summary>
        public bool CopyFilesFromCache(string SourcePath, string DestPath, List<string> FoldersToSkip)
        {
            return m_oDataAccessModule.CopyFilesFromCache(SourcePath, DestPath, FoldersToSkip);

        }

        public bool CopyFilesToCache(string SourcePath, string DestPath, List<string> FoldersToSkip)
        {
            return m_oDataAccessModule.CopyFilesToCache(SourcePath, DestPath, FoldersToSkip);
        }

        /// <summary>
        /// A null chunk always fails. A length mismatch fails only when ChunkSize is positive;
        /// example: ChunkSize 4096 rejects 4000 bytes, while ChunkSize -1 accepts any non-null
        /// array.
        /// </summary>
        private bool VerifyFileChunkData(byte[] FileChunkData, int ChunkSize, string FileName, string BestServer)
        {
            if (FileChunkData != null)
            {
                if (ChunkSize > 0 && FileChunkData.Length != ChunkSize)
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

        /// <summary>
        /// A chunk size of -1 turns off the length comparison in VerifyFileChunkData, so any
        /// non-null data is accepted.
        /// </summary>
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, string fileName)
        {
            return GetChunkedNZipped(ref fileChunkNZip, fileName, -1, UpdateServer, true, false);
        }

        #endregion
    }
}
