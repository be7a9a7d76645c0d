/*
 * Wraps the Autoloader's local data cache and its SOAP web services behind one object. The cache
 * members forward to one AutoloaderCacheDataAccess, whose folder and log Init sets. Each web call
 * builds a fresh AutoloaderServices proxy through Service, which sets the target URL, the optional
 * timeout and the session ID in a SOAP header. Chunk downloads go through
 * GetChunkFromCacheOrServer: it tries the cache first, falls back to the server through a
 * delegate, and writes what it fetched back to the cache. Older web methods answer ReturnCodes,
 * which ToReturnCode folds into AutoloaderReturnCode, while later ones return that type directly.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ZALDETIA.AutoloaderLib;
using ZALDETIA.AutoloaderLib.sAutoloader;

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// The Autoloader's data access: the local data cache (AutoloaderCacheDataAccess) and the
    /// AutoloaderServices and SecureServices web services, whose address each call names.
    /// </summary>
    public class DataAccessManager
    {
        /// <summary>
        /// Created with the manager and never replaced, so every cache member and the chunk
        /// download paths share this one instance; Init only gives it a log and a folder.
        /// </summary>
        private readonly AutoloaderCacheDataAccess m_oCache = new AutoloaderCacheDataAccess();
        /// <summary>
        /// Starts empty rather than null, so FirstOrDefault in Service(sessionID) and
        /// AuthenticateUserSimple yields a null URL instead of throwing if Init has not run.
        /// </summary>
        private List<string> m_lstWebServers = new List<string>();
        /// <summary>
        /// Appended to the first configured server to form the secure service URL in
        /// AuthenticateUserSimple; Init sets it.
        /// </summary>
        private string m_sSecureService;
        /// <summary>
        /// Gates every cache read and write-back in the chunk download paths, together with the
        /// per-call useDataCache flag; both must be true.
        /// </summary>
        private bool m_bDataCacheEnabled;
        /// <summary>
        /// Zero or negative leaves each proxy at its default timeout; a positive value is turned
        /// into milliseconds in Service.
        /// </summary>
        private int m_iTimeOutMinutes;

        /// <summary>Whether the signed-in user is internal (AutoloaderLib sets it after sending the machine information).</summary>
        public bool IsInternalUser { get; set; }

        /// <summary>
        /// Stores the settings later calls read and prepares the local cache; of the many
        /// arguments, only the server list, secure service, cache flag, cache directory and timeout
        /// are kept here.
        /// </summary>
        public void Init(List<string> webServers, string secureService, bool dataCacheEnabled, string dataCacheDirectory,
            string globalCacheLocation, string globalCacheUser, string globalCachePassword, string globalCacheDomain,
            bool internalUser, bool globalCacheEnabled, bool httpsViaProxy, int maxMessageSize, int timeOutMinutes)
        {
            // Keeps the caller's list object itself rather than a copy, so later changes the
            // caller makes to that list change which server Service(sessionID) picks.
            m_lstWebServers = webServers;
            m_sSecureService = secureService;
            m_bDataCacheEnabled = dataCacheEnabled;
            m_iTimeOutMinutes = timeOutMinutes;
            // The log is attached before the cache's Init runs, so the cache already holds it
            // during Init; it is rooted at the application's base directory.
            m_oCache.Log = new DataAccessLogUtility(AppDomain.CurrentDomain.BaseDirectory);
            // Points the shared cache at the data cache directory; all forwarding cache members
            // below work against this folder.
            m_oCache.Init(dataCacheDirectory);
        }

        /// <summary>The proxy of the update server, carrying the session.</summary>
        private AutoloaderServices Service(string updateServer, string sessionID)
        {
            // A new proxy per call, so no URL, timeout or session header carries over from one
            // call to the next.
            AutoloaderServices services = new AutoloaderServices();
            // The caller names the server on each call; a null server leaves the proxy without an
            // address.
            services.Url = updateServer;
            // The proxy Timeout is in milliseconds: for example, 5 minutes gives 5 * 60000 =
            // 300000 ms. Values of zero or less skip this and keep the proxy's default.
            if (m_iTimeOutMinutes > 0)
                services.Timeout = m_iTimeOutMinutes * 60000;
            // The session travels in this SOAP header rather than as a method argument, so every
            // web method called through this proxy carries it.
            services.ZALDETIASoapHeaderValue = new ZALDETIASoapHeader();
            services.ZALDETIASoapHeaderValue.SessionID = sessionID;
            return services;
        }

        /// <summary>The first configured web server: the calls that name none go there.</summary>
        private AutoloaderServices Service(string sessionID)
        {
            // Skips null and empty entries and takes the first real one; with an empty or
            // all-blank list FirstOrDefault gives null, and the proxy gets no URL.
            return Service(m_lstWebServers.FirstOrDefault(s => !string.IsNullOrEmpty(s)), sessionID);
        }

        /// <summary>
        /// Folds the older services' ReturnCodes into AutoloaderReturnCode: only Success maps to
        /// Success, and every other code becomes Failed, so the caller cannot tell the failures
        /// apart.
        /// </summary>
        private static AutoloaderReturnCode ToReturnCode(ReturnCodes code)
        {
            return code == ReturnCodes.Success ? AutoloaderReturnCode.Success : AutoloaderReturnCode.Failed;
        }

        /// <summary>The bytes a web method sends as Base64: none (null) where it sends nothing, empty for an empty chunk.</summary>
        private static byte[] FromBase64(string data)
        {
            // Null stays null, so the caller can tell no data from an empty chunk: an empty string
            // decodes to an empty array. A string that is not valid Base64 makes
            // Convert.FromBase64String throw FormatException.
            return data == null ? null : Convert.FromBase64String(data);
        }

        #region local data cache
        /// <summary>
        /// All members from here through TryDeletingFilesFoldersInCache, except
        /// IsGlobalDataCacheValid, pass their arguments unchanged to the shared cache set up in
        /// Init and return its answer as is.
        /// </summary>
        public AutoloaderCacheCode IsCacheDataValid(string cachePath, string fileName, ref List<string> cacheValidationErrors)
        {
            return m_oCache.IsCacheDataValid(cachePath, fileName, ref cacheValidationErrors);
        }

        public AutoloaderCacheCode IsCacheDataValid(string cachePath, string fileName, ref List<string> cacheValidationErrors, bool createFolderIfDoesNotExist)
        {
            return m_oCache.IsCacheDataValid(cachePath, fileName, ref cacheValidationErrors, createFolderIfDoesNotExist);
        }

        public AutoloaderCacheCode IsCacheDataValid(string cachePath, string fileFormat, int fileCount, string fileVersion, long? fileChunkSize, ref List<string> cacheValidationErrors, bool includeSubFolders)
        {
            return m_oCache.IsCacheDataValid(cachePath, fileFormat, fileCount, fileVersion, fileChunkSize, ref cacheValidationErrors, includeSubFolders);
        }

        public AutoloaderCacheCode IsCacheDataValid(string cachePath, string fileFormat, int fileCount, string fileVersion, long? fileChunkSize, ref List<string> cacheValidationErrors, bool includeSubFolders, bool createFolderIfDoesNotExist)
        {
            return m_oCache.IsCacheDataValid(cachePath, fileFormat, fileCount, fileVersion, fileChunkSize, ref cacheValidationErrors, includeSubFolders, createFolderIfDoesNotExist);
        }

        public AutoloaderCacheCode IsUnzippedCacheDataValid(string cachePath, int fileCount, List<string> brandNamesToSkip, long? fileChunkSize, ref List<string> cacheValidationErrors)
        {
            return m_oCache.IsUnzippedCacheDataValid(cachePath, fileCount, brandNamesToSkip, fileChunkSize, ref cacheValidationErrors);
        }

        public AutoloaderCacheCode GetFileCount(ref int fileCount, string cachePath, string fileFormat)
        {
            return m_oCache.GetFileCount(ref fileCount, cachePath, fileFormat);
        }

        public AutoloaderReturnCode GetPKManifest(out string pkManifest, string filePathName)
        {
            return m_oCache.GetPKManifest(out pkManifest, filePathName);
        }

        public AutoloaderReturnCode GetManualImageManifest(out string manualImageManifest, string filePathName)
        {
            return m_oCache.GetManualImageManifest(out manualImageManifest, filePathName);
        }

        public bool CopyFilesFromCache(string cachePath, string destinationFolder, List<string> foldersToSkip)
        {
            return m_oCache.CopyFilesFromCache(cachePath, destinationFolder, foldersToSkip);
        }

        public bool CopyFilesToCache(string sourceFolder, string destCachePath, List<string> foldersToSkip)
        {
            return m_oCache.CopyFilesToCache(sourceFolder, destCachePath, foldersToSkip);
        }

        public bool CopyFileChunkFromCache(string cacheFile, string destinationFilePath, int fileSize)
        {
            return m_oCache.CopyFileChunkFromCache(cacheFile, destinationFilePath, fileSize);
        }

        public IEnumerable<string> FindDirectoriesInCache(string cachePath, bool checkManualFiles, bool imageFiles)
        {
            return m_oCache.FindDirectoriesInCache(cachePath, checkManualFiles, imageFiles);
        }

        public bool WriteFileToCache(string relativePath, string fileData)
        {
            return m_oCache.WriteFileToCache(relativePath, fileData);
        }

        public bool WriteFileToCache(string relativePath, byte[] data)
        {
            return m_oCache.WriteFileToCache(relativePath, data);
        }

        public bool ClearOldCacheLocks()
        {
            return m_oCache.ClearOldCacheLocks();
        }

        public bool RemoveLock(string lockFile)
        {
            return m_oCache.RemoveLock(lockFile);
        }

        /// <summary>
        /// A read lock only comes back through readLock after the same checks as IsCacheDataValid
        /// with these arguments; the validation errors come back through the ref list.
        /// </summary>
        public AutoloaderCacheCode GetReadLock(ref string readLock, string cachePath, string fileFormat, int fileCount, string fileVersion, long? fileChunkSize, ref List<string> cacheValidationErrors, bool includeSubFolders)
        {
            return m_oCache.GetReadLock(ref readLock, cachePath, fileFormat, fileCount, fileVersion, fileChunkSize, ref cacheValidationErrors, includeSubFolders);
        }

        /// <summary>
        /// The lock name comes back through writeLock; RemoveLock takes that name to release it.
        /// </summary>
        public AutoloaderCacheCode GetWriteLock(ref string writeLock, string cachePath, bool deleteOldFiles, string oldFilesFormat)
        {
            return m_oCache.GetWriteLock(ref writeLock, cachePath, deleteOldFiles, oldFilesFormat);
        }

        public bool UpdateVersionFile(string versionDirectory, string versionData)
        {
            return m_oCache.UpdateVersionFile(versionDirectory, versionData);
        }

        /// <summary>Whether the global data cache (another cache folder) holds the files of a version.</summary>
        public bool IsGlobalDataCacheValid(string globalCacheLocation, string cachePath, int fileCount, string version)
        {
            // A separate cache object for the global location, so the shared local cache keeps its
            // own folder; it writes to the same log.
            AutoloaderCacheDataAccess globalCache = new AutoloaderCacheDataAccess { Log = m_oCache.Log };
            // Points this temporary cache at the global location, so the check below looks there
            // and not in the local data cache directory.
            globalCache.Init(globalCacheLocation);
            List<string> errors = new List<string>();
            // Matches any file format ("*"), checks no chunk size and no subfolders. The
            // validation errors are collected into a local list and then dropped, so the caller
            // only learns whether the result is exactly Valid.
            return globalCache.IsCacheDataValid(cachePath, "*", fileCount, version, null, ref errors, false) == AutoloaderCacheCode.Valid;
        }

        public bool TryDeletingFilesFoldersInCache(IEnumerable<string> foldersToDelete, IEnumerable<string> filesToDelete, out string message)
        {
            return m_oCache.TryDeletingFilesFoldersInCache(foldersToDelete, filesToDelete, out message);
        }

        /// <summary>
        /// A chunk of a file: from the data cache where it holds it, else from the web server
        /// (unless only the cache may be used), written to the cache for the next machine.
        /// </summary>
        private byte[] GetChunkFromCacheOrServer(string cacheFile, int expectedSize, bool useDataCache, ref bool fileInCache, out int downloadSource, bool allowDownloadFromWebServer, ref AutoloaderReturnCode autoloaderRC, Func<byte[]> fromServer)
        {
            // The out value must be set on every path; None stays only when downloads are not
            // allowed and the cache has no usable chunk.
            downloadSource = (int)DownloadSources.None;
            // The cache is used only when the caller asks for it, Init enabled it and a cache file
            // name is given; otherwise the call goes straight to the download rules below.
            if (useDataCache && m_bDataCacheEnabled && !string.IsNullOrEmpty(cacheFile))
            {
                byte[] chunk = null;
                // A chunk counts as cached only when the cache call succeeds and also fills the
                // array; either failure falls through to the server.
                if (m_oCache.GetFileChunkNZip(ref chunk, cacheFile, expectedSize) && chunk != null)
                {
                    // Only ever set to true here; when the chunk comes from the server, the
                    // caller's earlier value of fileInCache is left as it was.
                    fileInCache = true;
                    downloadSource = (int)DownloadSources.FromCache;
                    return chunk;
                }
            }
            // When the cache had nothing, this is the one place the return code is changed: the
            // method returns null and reports WebServerDownloadNotAllowed. On the other paths the
            // caller's code is left as it was.
            if (!allowDownloadFromWebServer)
            {
                autoloaderRC = AutoloaderReturnCode.WebServerDownloadNotAllowed;
                return null;
            }
            // The server call runs only here, after the cache lookup failed or was skipped;
            // exceptions from the proxy pass through to the caller.
            byte[] data = fromServer();
            downloadSource = (int)DownloadSources.FromServer;
            // Writes back under the same cache rules as the read, and only non-null data. The data
            // is returned whether or not the write succeeds.
            if (data != null && useDataCache && m_bDataCacheEnabled && !string.IsNullOrEmpty(cacheFile))
                m_oCache.WriteFileToCache(cacheFile, data);
            return data;
        }

        public byte[] GetFileChunkNZip(string fileName, string updateServer, string sessionID, int chunkSize, bool useDataCache, ref bool fileInCache,
            out int downloadSource, ref AutoloaderReturnCode autoloaderRC, bool useGlobalDataCache, bool allowDownloadFromWebServer)
        {
            // The expected size handed to the cache lookup is the chunk size. The server call is
            // built lazily, so no proxy is created when the cache serves the chunk.
            return GetChunkFromCacheOrServer(fileName, chunkSize, useDataCache, ref fileInCache, out downloadSource, allowDownloadFromWebServer, ref autoloaderRC,
                () => FromBase64(Service(updateServer, sessionID).GetFileChunkNZip(fileName)));
        }

        public byte[] GetFileChunkNCompress(string fileName, int index, ref int fileZipType, string updateServer, string sessionID, bool useDataCache,
            ref bool fileInCache, out int downloadSource, ref AutoloaderReturnCode autoloaderRC, bool useGlobalDataCache, bool allowDownloadFromWebServer)
        {
            // Unlike the shared helper, no cache file name is checked here: the cache lookup goes
            // by file name, index and zip type.
            if (useDataCache && m_bDataCacheEnabled)
            {
                byte[] chunk = null;
                // The zip type is handed to the cache lookup as given; the cache may need it to
                // find the chunk.
                if (m_oCache.GetFileChunkNCompress(ref chunk, fileName, index, fileZipType) && chunk != null)
                {
                    fileInCache = true;
                    downloadSource = (int)DownloadSources.FromCache;
                    return chunk;
                }
            }
            // Set only after the cache missed, because the cache branch returns early with
            // FromCache.
            downloadSource = (int)DownloadSources.None;
            if (!allowDownloadFromWebServer)
            {
                autoloaderRC = AutoloaderReturnCode.WebServerDownloadNotAllowed;
                return null;
            }
            // Marked FromServer before the call. A chunk fetched here is not written back to the
            // cache, unlike the chunks fetched through GetChunkFromCacheOrServer.
            downloadSource = (int)DownloadSources.FromServer;
            return FromBase64(Service(updateServer, sessionID).GetFileChunkNCompress(fileName, index));
        }

        public byte[] GetFileChunkNCompress(string fileName, int index, ref int fileZipType, string updateServer, string sessionID, bool useDataCache,
            ref bool fileInCache, ref AutoloaderReturnCode autoloaderRC)
        {
            int downloadSource;
            // Always allows the web server download, so this overload never reports
            // WebServerDownloadNotAllowed; the download source is received and dropped.
            return GetFileChunkNCompress(fileName, index, ref fileZipType, updateServer, sessionID, useDataCache, ref fileInCache, out downloadSource, ref autoloaderRC, false, true);
        }

        public byte[] GetSqlToAccessFileChunkNZipFromCacheOrServer(string databaseName, string tableName, bool isInternalUser, Guid filterRecord, string version,
            string updateServer, string sessionID, int chunkNumber, string cacheFileLocation, ref bool fileInCache, bool base64, out int downloadSource)
        {
            AutoloaderReturnCode rc = AutoloaderReturnCode.Success;
            // Cache use is always requested and downloads are always allowed; whether the cache is
            // read still depends on Init's cache flag and a non-empty cacheFileLocation. Expected
            // size 0 goes to the cache lookup, and the local return code is discarded.
            return GetChunkFromCacheOrServer(cacheFileLocation, 0, true, ref fileInCache, out downloadSource, true, ref rc,
                () => FromBase64(Service(updateServer, sessionID).GetSqlToAccessFileChunkNZip(databaseName, tableName, isInternalUser, filterRecord, version, chunkNumber)));
        }

        public byte[] GetSqlToAccessIncrementalUpdateChunkNZipFromCacheOrServer(int updateID, string updateServer, string sessionID, int chunkNumber,
            string cacheFileLocation, ref bool fileInCache, bool base64, out int downloadSource)
        {
            AutoloaderReturnCode rc = AutoloaderReturnCode.Success;
            // The same cache-then-server path as the full-table chunk, but for one incremental
            // update's chunk.
            return GetChunkFromCacheOrServer(cacheFileLocation, 0, true, ref fileInCache, out downloadSource, true, ref rc,
                () => FromBase64(Service(updateServer, sessionID).GetSqlToAccessIncrementalUpdateChunkNZip(updateID, chunkNumber)));
        }
        #endregion

        #region AutoloaderServices of AutoloaderLib
        /// <summary>
        /// Each member in this region builds its own proxy against the named server with the
        /// caller's session, makes one web call and returns its result, mapped through ToReturnCode
        /// where the service answers ReturnCodes.
        /// </summary>
        public bool IsLoggedInRemotely(string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).IsLoggedInRemotely();
        }

        public AutoloaderReturnCode GetServerManifest(ref string serverManifest, string updateServer, string sessionID)
        {
            // The ref argument is handed on to the proxy, so the manifest written by the service
            // comes back to the caller's variable.
            return ToReturnCode(Service(updateServer, sessionID).GetServerManifest(ref serverManifest));
        }

        public AutoloaderReturnCode GetServerManifestForUser(ref string xmlApplications, Guid userID, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetServerManifestForUser(ref xmlApplications, userID));
        }

        public AutoloaderReturnCode GetServerConfiguratorManifest(ref string manifest, ref string configuratorPath, ref Guid configuratorVersionID, string configuratorID,
            int configuratorVersion, int pkVersion, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetServerConfiguratorManifest(ref manifest, ref configuratorPath, ref configuratorVersionID, configuratorID, configuratorVersion, pkVersion));
        }

        public AutoloaderReturnCode GetServerPKManifest(ref string pkManifest, int configuratorVersion, string configuratorID, int pkVersion, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetServerPKManifest(ref pkManifest, configuratorVersion, configuratorID, pkVersion));
        }

        public AutoloaderReturnCode GetServerZippedPKManifest(ref string pkManifest, int configuratorVersion, string configuratorID, int pkVersion, string updateServer, string sessionID, string brand)
        {
            // A null or empty brand asks for the whole zipped manifest and maps the ReturnCodes
            // answer.
            if (string.IsNullOrEmpty(brand))
                return ToReturnCode(Service(updateServer, sessionID).GetServerZippedPKManifest(ref pkManifest, configuratorVersion, configuratorID, pkVersion));
            // With a brand named, the brand-specific method is called, and its
            // AutoloaderReturnCode is returned without mapping.
            return Service(updateServer, sessionID).GetServerZippedBrandPKManifest(ref pkManifest, configuratorVersion, configuratorID, pkVersion, brand);
        }

        public AutoloaderReturnCode GetCurrentConfiguratorVersion(ref int configuratorVersion, ref string workingPath, Guid configuratorID, Guid userID, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetCurrentConfiguratorVersion(ref configuratorVersion, ref workingPath, configuratorID, userID));
        }

        public AutoloaderReturnCode GetCurrentPKVersion(ref int pkVersion, Guid configuratorID, Guid userID, bool checkTestPK, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetCurrentPKVersion(ref pkVersion, configuratorID, userID, checkTestPK));
        }

        public AutoloaderReturnCode GetCurrentBraberenDBVersion(ref int dbVersion, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetCurrentBraberenDBVersion(ref dbVersion));
        }

        public AutoloaderReturnCode GetFileSize(ref int fileSize, string fileName, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetFileSize(ref fileSize, fileName));
        }

        public AutoloaderReturnCode GetTotalFileChunk(ref int totalChunk, string fileName, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetTotalFileChunk(ref totalChunk, fileName));
        }

        public string GetFile(string fileName, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetFile(fileName);
        }

        public byte[] GetFileChunk(string fileName, int offset, int chunkSize, string updateServer, string sessionID)
        {
            return FromBase64(Service(updateServer, sessionID).GetFileChunk(fileName, offset, chunkSize));
        }

        public AutoloaderReturnCode AddMachineInfo(Guid userID, Guid machineID, string machineName, string machineInfo, string updateServer, string sessionID, string internalIPAddress)
        {
            return ToReturnCode(Service(updateServer, sessionID).AddMachineInformation(userID, machineID, machineName, machineInfo, internalIPAddress));
        }

        public AutoloaderReturnCode AddDownloadInfo(Guid userID, Guid machineID, int autoloaderStatus, float avgTransferRate, string updateServer, string sessionID,
            string errorDetail, int cacheRole, string upgraderVersion)
        {
            return ToReturnCode(Service(updateServer, sessionID).AddDownloadInformation(userID, machineID, autoloaderStatus, avgTransferRate, errorDetail, cacheRole, upgraderVersion));
        }

        public AutoloaderReturnCode GetServerConfigurators(ref string[] data, Guid userID, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetServerConfigurators(ref data, userID));
        }

        public AutoloaderReturnCode GetServerConfigurator(ref string[] data, Guid configuratorID, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetServerConfigurator(ref data, configuratorID));
        }

        public AutoloaderReturnCode GetAuthenticationTicket(ref string ticket, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetAuthenticationTicket(ref ticket));
        }

        public bool AreFilesExist(string updateServer, string sessionID, string[] files)
        {
            AutoloaderServices services = Service(updateServer, sessionID);
            // IsAlive is called first; if it returns false, && skips the file check and the result
            // is false.
            return services.IsAlive() && services.AreFilesExist(files, true);
        }

        public AutoloaderReturnCode GetApplicationName(ref string applicationName, Guid applicationID, string updateServer, string sessionID)
        {
            return ToReturnCode(Service(updateServer, sessionID).GetApplicationName(ref applicationName, applicationID));
        }
        #endregion

        #region SecureServices
        /// <summary>Signs the user in at the secure service; the session lasts until the server ends it.</summary>
        public bool AuthenticateUserSimple(string userName, string password, ref Guid userID, ref string sessionID, string webAuthenticationKey, out DateTime expiration)
        {
            // A proxy of the separate secure service: no session header and no timeout are set on
            // it, unlike proxies from Service.
            ZALDETIA.Autoloader.sSecureServices.SecureServices services = new ZALDETIA.Autoloader.sSecureServices.SecureServices();
            // First non-blank web server followed by the secure service path. If no server is
            // configured, string concatenation treats the null as empty, and the URL is the secure
            // path alone.
            services.Url = m_lstWebServers.FirstOrDefault(s => !string.IsNullOrEmpty(s)) + m_sSecureService;
            // Set to DateTime.MaxValue on every call; nothing from the service changes it.
            expiration = DateTime.MaxValue;
            // The service fills the user ID and session ID as out values, overwriting whatever the
            // caller passed in.
            return services.AuthenticateUserSimple(userName, password, out userID, out sessionID);
        }
        #endregion

        #region later AutoloaderServices
        /// <summary>
        /// The methods in this region return the service's AutoloaderReturnCode unmapped or pass
        /// results straight back, each through a fresh proxy from Service.
        /// </summary>
        public AutoloaderReturnCode CheckBrandedDatabaseUpdate(ref string missingResults, string query, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).CheckBrandedDatabaseUpdate(ref missingResults, query);
        }

        public AutoloaderReturnCode CheckDatabaseUpdate(ref string missingResults, string query, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).CheckDatabaseUpdate(ref missingResults, query);
        }

        public AutoloaderReturnCode CheckSqlToAccessUpdate(ref string tablesStruct, string tablesToGet, bool isInternalUser, string updateServer, string sessionID, bool populateCache)
        {
            return Service(updateServer, sessionID).CheckSqlToAccessUpdate(ref tablesStruct, tablesToGet, isInternalUser, populateCache);
        }

        public AutoloaderReturnCode GetAllRelatedVersions(ref List<Guid> versionIDList, Guid configuratorID, List<Guid> versionsToProcess, string updateServer, string sessionID)
        {
            // The proxy takes an array by ref, so a null list is sent as an empty array.
            Guid[] ids = versionIDList == null ? new Guid[0] : versionIDList.ToArray();
            // versionsToProcess must not be null: LINQ's ToArray throws ArgumentNullException on a
            // null source.
            AutoloaderReturnCode rc = Service(updateServer, sessionID).GetAllRelatedVersions(ref ids, configuratorID, versionsToProcess.ToArray());
            // A null array from the service comes back as an empty list, so after the call the
            // caller's list is never null.
            versionIDList = ids == null ? new List<Guid>() : ids.ToList();
            return rc;
        }

        public AutoloaderReturnCode GetAllRelatedVersions(ref List<int> versionList, Guid configuratorID, int rootPKVersion, string updateServer, string sessionID)
        {
            int[] versions = versionList == null ? new int[0] : versionList.ToArray();
            // The same array round trip as the Guid overload, for plain PK version numbers counted
            // from the root PK version.
            AutoloaderReturnCode rc = Service(updateServer, sessionID).GetAllRelatedPKVersions(ref versions, configuratorID, rootPKVersion);
            versionList = versions == null ? new List<int>() : versions.ToList();
            return rc;
        }

        public AutoloaderReturnCode GetAllRelatedVersions3(ref string serializedVersionIDList, Guid configuratorID, int[] pkVersions, string updateServer, string sessionID, bool retrieveVersionIDs, object unused)
        {
            // The version list travels as a serialized string in both directions, so no list
            // conversion is needed here.
            return Service(updateServer, sessionID).GetAllRelatedVersions3(ref serializedVersionIDList, configuratorID, pkVersions, retrieveVersionIDs);
        }

        public bool GetAutoloaderThrottleClientExceptions(string updateServer, string sessionID, string clientIds)
        {
            return Service(updateServer, sessionID).GetAutoloaderThrottleClientExceptions(clientIds);
        }

        public int GetAutoloaderThrottleRecordCount(string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetAutoloaderThrottleRecordCount();
        }

        public void GetAutoloaderThrottleSettings(string updateServer, string sessionID, ref int maxThrottleCount, ref string email, ref string throttleProfile, ref bool usingThrottling)
        {
            Service(updateServer, sessionID).GetAutoloaderThrottleSettings(ref maxThrottleCount, ref email, ref throttleProfile, ref usingThrottling);
        }

        public AutoloaderReturnCode GetBraberenDBPassword(out string encryptedPassword, string sessionID)
        {
            // Takes no server argument: the call goes to the first configured web server, through
            // Service(sessionID).
            return Service(sessionID).GetBraberenDBPassword(out encryptedPassword);
        }

        public AutoloaderReturnCode GetBrandVersions(ref string serializedBrandVersions, Guid configuratorID, int pkVersion, Guid userID, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetBrandVersions(ref serializedBrandVersions, configuratorID, pkVersion, userID);
        }

        public AutoloaderReturnCode GetCacheManagerPKTargets(string inputParams, ref string outputParams, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetCacheManagerPKTargets(inputParams, ref outputParams);
        }

        public void GetClients(Guid userID, ref string clientsXML)
        {
            // A single argument resolves to the Service(sessionID) overload: the first configured
            // web server, with a null session ID in the header.
            Service(null).GetClients(userID, ref clientsXML);
        }

        public string GetClientsForUser(string updateServer, string sessionID, Guid userID)
        {
            return Service(updateServer, sessionID).GetClientsForUser(userID);
        }

        public AutoloaderReturnCode GetCurrentConfiguratorPKInformation(ref int configuratorVersion, ref string workingPath, ref int pkVersion, ref bool userHasAccessToAllBrands,
            ref int[] userBrands, Guid configuratorID, Guid userID, bool checkTestPK, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetCurrentConfiguratorPKInformation(ref configuratorVersion, ref workingPath, ref pkVersion, ref userHasAccessToAllBrands, ref userBrands, configuratorID, userID, checkTestPK);
        }

        public AutoloaderReturnCode GetCurrentTransformationPKInformation(ref string serializedList, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetCurrentTransformationPKInformation(ref serializedList);
        }

        public AutoloaderReturnCode GetCustomDBLastUpdate(string userID, ref DateTime lastUpdate, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetCustomDBLastUpdate(userID, ref lastUpdate);
        }

        public AutoloaderReturnCode GetCustomDBLastUpdateForMachine(string machineID, ref DateTime lastUpdate, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetCustomDBLastUpdateForMachine(machineID, ref lastUpdate);
        }

        public AutoloaderReturnCode GetImageReleaseVersions(string zipFileNames, ref string serializedImageReleaseVersions, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetImageReleaseVersions(zipFileNames, ref serializedImageReleaseVersions);
        }

        public void GetListOfAllowablePK(string updateServer, string sessionID, out List<int> allowable)
        {
            int[] versions = Service(updateServer, sessionID).GetListOfAllowablePK();
            // A null answer becomes an empty list, so the out value is always a list.
            allowable = versions == null ? new List<int>() : versions.ToList();
        }

        public AutoloaderReturnCode GetListOfAutoloaderFilesWithVersions(ref string[] autoloaderFiles, ref string[] autoloaderFileVersions, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetListOfAutoloaderFilesWithVersions(ref autoloaderFiles, ref autoloaderFileVersions);
        }

        public AutoloaderReturnCode GetListOfXMLRowUpdates(ref string xmlUpdatesCompressed, string databaseName, string tableName, bool isInternalUser, Guid filterRecord,
            int startingVersion, int endingVersion, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetListOfXMLRowUpdates(ref xmlUpdatesCompressed, databaseName, tableName, isInternalUser, filterRecord, startingVersion, endingVersion);
        }

        public AutoloaderReturnCode GetReportingDBPassword(out string password, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetReportingDBPassword(out password);
        }

        public void GetReportingDBVersionAndPKVendors(ref AutoloaderReturnCode reportingReturnCode, ref int reportingVersion, ref AutoloaderReturnCode vendorReturnCode,
            ref string[] vendorBackendNames, string updateServer, string sessionID)
        {
            Service(updateServer, sessionID).GetReportingDBVersionAndPKVendors(ref reportingReturnCode, ref reportingVersion, ref vendorReturnCode, ref vendorBackendNames);
        }

        public AutoloaderReturnCode GetServerUnzippedPKManifest(ref string pkManifest, int configuratorVersion, string configuratorID, int pkVersion, string updateServer, string sessionID, string brand)
        {
            return Service(updateServer, sessionID).GetServerUnzippedPKManifest(ref pkManifest, configuratorVersion, configuratorID, pkVersion, brand);
        }

        public AutoloaderReturnCode GetServerZippedManifest(ref string serverManifest, string fileName, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).GetServerZippedManifest(ref serverManifest, fileName);
        }

        public AutoloaderReturnCode GetServerZippedPKPatchManifest(ref string pkPatchManifest, int configuratorVersion, string configuratorID, int pkVersion, string updateServer, string sessionID, string brand)
        {
            return Service(updateServer, sessionID).GetServerZippedPKPatchManifest(ref pkPatchManifest, configuratorVersion, configuratorID, pkVersion, brand);
        }

        public byte[] GetSqlToAccessIncrementalUpdateNoChunkNZip(int updateID, string updateServer, string sessionID)
        {
            // The whole incremental update in one call; the result is decoded with the same null
            // and empty rules as the chunked calls.
            return FromBase64(Service(updateServer, sessionID).GetSqlToAccessIncrementalUpdateNoChunkNZip(updateID));
        }

        public AutoloaderReturnCode GetTotalFileChunkForSQLToAccess(ref int totalChunk, string databaseName, string tableName, bool isInternalUser, Guid filterRecord,
            string version, string updateServer, string sessionID, out bool base64)
        {
            // base64 comes from the service and tells the caller how the chunks of this table are
            // encoded.
            return Service(updateServer, sessionID).GetTotalFileChunkForSQLToAccess(ref totalChunk, databaseName, tableName, isInternalUser, filterRecord, version, out base64);
        }

        public string GetUserSettings(string updateServer, string sessionID, string userID)
        {
            return Service(updateServer, sessionID).GetUserSettings(userID);
        }

        public AutoloaderReturnCode GetXMLRowUpdates(ref List<string> xmlUpdates, string databaseName, string tableName, bool isInternalUser, Guid filterRecord,
            int startingVersion, int endingVersion, string updateServer, string sessionID)
        {
            // Sends the caller's current updates as the array the proxy takes by ref; a null list
            // goes as an empty array.
            string[] updates = xmlUpdates == null ? new string[0] : xmlUpdates.ToArray();
            AutoloaderReturnCode rc = Service(updateServer, sessionID).GetXMLRowUpdates(ref updates, databaseName, tableName, isInternalUser, filterRecord, startingVersion, endingVersion);
            // The updates written by the service replace the caller's list; a null array becomes
            // an empty list.
            xmlUpdates = updates == null ? new List<string>() : updates.ToList();
            return rc;
        }

        public AutoloaderReturnCode GetConfiguratorVersionID(ref Guid versionID, ref string clientVersion, Guid configuratorID, int configuratorVersion, int pkVersion,
            ref int manifestVersion, ref int requiresConfigUpdate, ref int percentage, ref string resultsInfo, ref int parentLevel, ref string pkDependencies,
            ref DateTime sourceCreatedDate, string updateServer, string sessionID)
        {
            // All ref values pass straight through, so the service's answers land in the caller's
            // variables.
            return Service(updateServer, sessionID).GetConfiguratorVersionID(ref versionID, ref clientVersion, configuratorID, configuratorVersion, pkVersion,
                ref manifestVersion, ref requiresConfigUpdate, ref percentage, ref resultsInfo, ref parentLevel, ref pkDependencies, ref sourceCreatedDate);
        }

        public void InsertAutoloaderServerSideRecords(string updateServer, string sessionID, string serializedRecords)
        {
            Service(updateServer, sessionID).InsertAutoloaderServerSideRecords(serializedRecords);
        }

        public void InsertAutoloaderSession(string updateServer, string sessionID, Guid userID, Guid machineID, DateTime startTime)
        {
            Service(updateServer, sessionID).InsertAutoloaderSession(userID, machineID, startTime);
        }

        public void InsertOrUpdateAutoloaderThrottleRecord(string updateServer, string sessionID, string machineID, int progress)
        {
            Service(updateServer, sessionID).InsertOrUpdateAutoloaderThrottleRecord(machineID, progress);
        }

        public AutoloaderReturnCode IsUserInternal(string userID, ref bool isInternal, string updateServer, string sessionID)
        {
            return Service(updateServer, sessionID).IsUserInternal(userID, ref isInternal);
        }

        public AutoloaderReturnCode SaveAutoLoaderUpdateLogging(string updateServer, string sessionID, string serializedLog)
        {
            return Service(updateServer, sessionID).SaveAutoLoaderUpdateLogging(serializedLog);
        }

        public void UpdateAutoloaderSession(string updateServer, string sessionID, int status, DateTime endTime)
        {
            Service(updateServer, sessionID).UpdateAutoloaderSession(status, endTime);
        }

        public void WriteCacheManagerSessionData(DateTime startTime, DateTime endTime, Guid userID, Guid machineID, string cacheDirectory, string updateServer, string sessionID)
        {
            Service(updateServer, sessionID).WriteCacheManagerSessionData(startTime, endTime, userID, machineID, cacheDirectory);
        }
        #endregion
    }
}
