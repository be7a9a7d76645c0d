using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ZALDETIA.Autoloader;

namespace ZALDETIA.AutoloaderLib
{
    /// <summary>The members of AutoloaderLib that the Autoloader's download code (Autoloader) calls.</summary>
    public partial class AutoloaderLib
    {
        /// <summary>Logs a message; a failure also goes out by the failure email where the config sets one up.</summary>
        public void PostMessageToLogFile(string errorDescription, string errorSource, bool isFailure)
        {
            PostMessageToLogFile(errorDescription, errorSource);
            if (isFailure)
                SendFailureEmailIfRequired(errorDescription);
        }

        /// <summary>
        /// Locks a folder of the data cache: a read lock (toCachePath) where it holds the files
        /// of the version, else a write lock (fromCachePath) for filling it from the download.
        /// </summary>
        public bool GetCacheLock(AutoloaderStatusThreadHelper threadHelper, ref string toCachePath, ref string fromCachePath, string cachePath, string filePrefix,
            int fileCount, string version, long? expectedSize, ref List<string> cacheValidationErrors, bool includeSubFolders = false, bool lockMacLevel = false)
        {
            if (m_oDataAccessModule == null)
                InitDataAccessModule();
            if (m_oDataAccessModule.GetReadLock(ref toCachePath, cachePath, filePrefix, fileCount, version, expectedSize, ref cacheValidationErrors, includeSubFolders) == AutoloaderCacheCode.VALID)
                return true;
            return m_oDataAccessModule.GetWriteLock(ref fromCachePath, cachePath, true, filePrefix) == AutoloaderCacheCode.VALID;
        }

        public bool UpdateVersionFile(string versionDirectory, string version)
        {
            return m_oDataAccessModule.UpdateVersionFile(versionDirectory, version);
        }

        /// <summary>The global data cache of the config (location and account).</summary>
        public GlobalDataCacheServerInfo GlobalDataCacheServerInfo
        {
            get { return new GlobalDataCacheServerInfo(m_bGlobalCacheEnabled, m_sGlobalCacheLocation, m_sGlobalCacheUser, m_sGlobalCachePassword, m_sGlobalCacheDomain); }
        }

        /// <summary>Whether the global data cache holds the files of a version in a folder.</summary>
        public bool IsGlobalDataCacheValid(string cachePath, int fileCount, string version)
        {
            return m_oDataAccessModule.IsGlobalDataCacheValid(m_sGlobalCacheLocation, cachePath, fileCount, version);
        }

        /// <summary>The first web server that holds all the PK files, else the update server.</summary>
        public string PickBestServerForPK(FileStructList pkFiles)
        {
            if (pkFiles == null || pkFiles.Count <= 0)
                return UpdateServer;
            foreach (object server in m_alWebHostingServers)
            {
                string bestServer = server + AutoloaderService;
                try
                {
                    if (m_oDataAccessModule.AreFilesExist(bestServer, SessionID, pkFiles.Select(f => BRABEREN_BASE_PATH + f.FileName).ToArray()))
                        return bestServer;
                }
                catch (Exception ex)
                {
                    PostMessageToLogFile("Exception occurred while finding server [" + server + "]... \n" + ex.Message, "AutoloaderLib.PickBestServerForPK");
                }
            }
            return UpdateServer;
        }

        /// <summary>Creates or patches the local database of a downloaded PK version (ApplyDBPatches).</summary>
        public bool PerformParadigmPlusLocalDatabaseProcessing(int pkVersion, string workingPath, string brandName, int brandID, int sourcePKVersion, int brandPKVersion, DateTime sourceCreatedDate)
        {
            return ApplyDBPatches(pkVersion, workingPath, brandName, brandID, sourcePKVersion, brandPKVersion);
        }

        /// <summary>The server's record of a PK version of a configurator version, with its PK assemblies and dependencies.</summary>
        public bool GetConfiguratorVersionID(ref Guid versionID, ref string clientVersion, Guid configuratorID, int configuratorVersion, int pkVersion,
            ref int manifestVersion, ref int requiresConfigUpdate, ref int percentage, ref PKDLLInfoList pkDLLInfoList, ref string resultsInfo,
            ref int parentLevel, ref PKDependencyList pkDependencyList, ref DateTime sourceCreatedDate)
        {
            if (!IsSessionIdValid())
                return false;
            string dependencies = string.Empty;
            AutoloaderReturnCode rc = m_oDataAccessModule.GetConfiguratorVersionID(ref versionID, ref clientVersion, configuratorID, configuratorVersion, pkVersion,
                ref manifestVersion, ref requiresConfigUpdate, ref percentage, ref resultsInfo, ref parentLevel, ref dependencies, ref sourceCreatedDate, UpdateServer, SessionID);
            if (rc != AutoloaderReturnCode.Success)
                return false;
            if (!string.IsNullOrEmpty(dependencies))
                pkDependencyList.AddRange(Serialization.Load<PKDependencyList>(dependencies));
            return true;
        }

        /// <summary>
        /// A file in chunks: from the global data cache where useGlobalDataCache is set and
        /// globalDataCacheFilePath names a file there, else as the other overloads get it.
        /// </summary>
        public bool GetChunkedNZipped(ref byte[] fileChunkNZip, string fileName, int chunkSize, string bestServer, bool validate, bool useDataCache,
            ref bool fileInCache, out DownloadSources downloadSource, ref AutoloaderReturnCode arc, bool useGlobalDataCache, string globalDataCacheFilePath)
        {
            if (useGlobalDataCache && !string.IsNullOrEmpty(globalDataCacheFilePath) && File.Exists(m_sGlobalCacheLocation + globalDataCacheFilePath))
            {
                fileChunkNZip = File.ReadAllBytes(m_sGlobalCacheLocation + globalDataCacheFilePath);
                fileInCache = true;
                downloadSource = DownloadSources.FromCache;
                return true;
            }
            return GetChunkedNZipped(ref fileChunkNZip, fileName, chunkSize, bestServer, validate, useDataCache, ref fileInCache, out downloadSource, ref arc,
                false, CacheRole != CacheRoles.UpdateFromCacheOnly);
        }

        /// <summary>The Versions row of a downloaded PK version, from the values the server gives for it.</summary>
        public bool UpdateLocalDatabaseNewPKVersion(Guid versionID, int version, string workingPath, int pkVersion, int localDataAccessType, int pkType,
            int incrementalPKType, int compiledDLLType, DateTime sourceCreatedDate)
        {
            return UpdateLocalDatabaseNewPKVersion(versionID, version, workingPath, pkVersion, localDataAccessType, pkType, incrementalPKType, compiledDLLType);
        }

        /// <summary>Patches the PK files of a brand (ApplyPKPatchFiles) and records the outcome in performanceData.</summary>
        public bool ApplyPKBinaryPatchFiles(string patchFolderName, int pkVersion, int previousVersion, int brandID, IEnumerable<BrandVersion> brandVersions,
            AutoloaderBinaryPatchPerformanceData performanceData, bool isZip, ref string failureReason)
        {
            if (isZip)
                foreach (string zip in Directory.GetFiles(patchFolderName, "*.zip", SearchOption.AllDirectories))
                {
                    UnzipFiles(zip, Path.GetDirectoryName(zip));
                    File.Delete(zip);
                }
            performanceData.Successful = ApplyPKPatchFiles(patchFolderName, pkVersion, previousVersion, brandID, brandVersions, ref failureReason);
            return performanceData.Successful;
        }
    }

    /// <summary>The global data cache: a shared folder and the account that reaches it.</summary>
    public class GlobalDataCacheServerInfo
    {
        public GlobalDataCacheServerInfo(bool enabled, string location, string user, string password, string domain)
        {
            Enabled = enabled;
            Location = location;
            User = user;
            Password = password;
            Domain = domain;
        }

        public bool Enabled { get; private set; }
        public string Location { get; private set; }
        public string User { get; private set; }
        public string Password { get; private set; }
        public string Domain { get; private set; }

        /// <summary>Enabled with a location; with checkAccess, the folder must also be reachable.</summary>
        public bool IsValid(bool checkAccess)
        {
            return Enabled && !string.IsNullOrEmpty(Location) && (!checkAccess || Directory.Exists(Location));
        }
    }

    /// <summary>What a PK download took, kept for each download of a run.</summary>
    public class AutoloaderDownloadPerformanceData
    {
        public DateTime StartTime { get; set; }
        public DateTime EndTime { get; set; }
        public double AutoloaderDownloadSize { get; set; }
        public double AutoloaderDownloadAvgTransferRate { get; set; }
        public double TotalsFilesKBFromCache { get; set; }
        public double TotalsFilesKBFromWebServices { get; set; }
        public CacheTypes CacheType { get; set; }
        public bool RunningFromService { get; set; }
        public bool RunFromBaseCamp { get; set; }
        public bool RunWithUI { get; set; }
        public int TotalChunks { get; set; }
        public int BrandID { get; set; }
        public bool IsBinaryPatch { get; set; }
    }

    /// <summary>What a PK binary patch took.</summary>
    public class AutoloaderBinaryPatchPerformanceData
    {
        public int BrandID { get; set; }
        public DateTime StartTime { get; set; }
        public DateTime EndTime { get; set; }
        public bool RunWithUI { get; set; }
        public bool RunFromBaseCamp { get; set; }
        public bool RunningFromService { get; set; }
        public bool Successful { get; set; }
        public double DBSizeKB { get; set; }
        public double DLLTotalSizeKB { get; set; }
        public AutoloaderBaseCampBinaryPatchResult BinaryPatchDBResult { get; set; }
    }

    /// <summary>The performance data of a run.</summary>
    public class AutoloaderPerformanceDataContainer : List<AutoloaderDownloadPerformanceData>
    {
        public AutoloaderPerformanceDataContainer() { BinaryPatchPerformanceData = new List<AutoloaderBinaryPatchPerformanceData>(); }

        public List<AutoloaderBinaryPatchPerformanceData> BinaryPatchPerformanceData { get; private set; }
    }

    /// <summary>The PK binary patches of a folder.</summary>
    public static class BinaryPatch
    {
        /// <summary>The newer patches come zipped; the older are loose patch files.</summary>
        public static bool IsUsingNewPatchFormat(string patchFolder)
        {
            return Directory.Exists(patchFolder) && Directory.GetFiles(patchFolder, "*.zip", SearchOption.AllDirectories).Length > 0;
        }
    }
}
