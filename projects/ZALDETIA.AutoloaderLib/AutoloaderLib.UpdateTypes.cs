/*
 * Defines the data types an autoloader library passes around: a numbered list of update kinds,
 * archive settings, event arguments, file and database descriptors, restart state and a PK cache
 * version list. FileStructList holds FileStruct entries together with list-level settings and can
 * copy itself entry by entry. DBStruct carries its tables in an ArrayList and per-table filter
 * flags in a dictionary of TableLevelData, while DBTable derives a filter type from its
 * SubTableData text. CachePKVersionList gathers cache entries by brand and PK version, and logs
 * every entry whose location is still None as a CacheValidation error.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Collections;
using System.Windows.Forms;
using System.Linq;
using ZALDETIA.Autoloader.Shared;
using Ionic.Zip;

namespace ZALDETIA.AutoloaderLib
{
    public partial class AutoloaderLib
    {
        /// <summary>
        /// The values are explicit and run from 1 to 17. They are converted to int where used, as
        /// AreAllCacheVersionsLocated does with CacheValidation (16), so renumbering a member
        /// changes which update record gets looked up.
        /// </summary>
        public enum UpdateTypes
        {
            PK = 1,
            Configurator = 2,
            BraberenDB = 3,
            ReportingDB = 4, 
            Databases = 5,
            DotNetFramework = 6,
            SqlToAccessDatabases = 7,
            BrandedDatabases = 8,
            Application = 9,
            ConvertBraberenDB = 10,
            ChangeBraberenDBPassword = 11,
            ZipFile = 12,
            AdditionalFile = 13,
            AdditionalBrandedDatabases = 14,
            CentralizedProductFilteringRules = 15,
            CacheValidation = 16,
            ObtainBraberenPassword = 17
        }
        
        #region REPARSE_GUID_DATA_BUFFER
        /// <summary>
        /// Sequential layout keeps the fields in declared order when the struct is marshaled to
        /// native memory.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct REPARSE_GUID_DATA_BUFFER
        {
            public uint ReparseTag;
            public ushort ReparseDataLength;
            public ushort Reserved;
            public ushort SubstituteNameOffset;
            public ushort SubstituteNameLength;
            public ushort PrintNameOffset;
            public ushort PrintNameLength;
            /// <summary>
            /// The header fields before this one take 4 + 6 × 2 = 16 bytes. The inline array is 16
            /// × 1024 − 16 = 16368 bytes, so the whole marshaled struct is 16384 bytes.
            /// </summary>
            [MarshalAs(UnmanagedType.ByValArray, SizeConst = 16 * 1024 - 16)]
            public Byte[] PathBuffer;
        }
        #endregion
    }
    #region ArchiveData
    public class ArchiveData
    {
        #region Type
        public ArchiveType Type { get; internal set; }
        #endregion
        #region PKVersionsToKeep
        /// <summary>
        /// This is the floor for kept versions: the getter raises any lower or missing value to
        /// this number.
        /// </summary>
        private const int DEFAULT_PK_VERSIONS_TO_KEEP = 2;
        /// <summary>
        /// The backing field stays null until it is set or until the getter fills in the default.
        /// </summary>
        private int? m_PKVersionsToKeep;

        public int? PKVersionsToKeep
        {
            // The getter applies only to the PK and PKandImage types, and other types read as
            // null. A null or too-small value is replaced by 2 and stored, so 1 reads as 2, while
            // 5 reads as 5 and is left unchanged.
            get
            {
                if (Type.Equals(ArchiveType.PK) || Type.Equals(ArchiveType.PKandImage))
                {
                    if (!m_PKVersionsToKeep.HasValue)
                    {
                        m_PKVersionsToKeep = DEFAULT_PK_VERSIONS_TO_KEEP;
                    }
                    else if (m_PKVersionsToKeep < DEFAULT_PK_VERSIONS_TO_KEEP && m_PKVersionsToKeep.HasValue)
                    {
                        m_PKVersionsToKeep = DEFAULT_PK_VERSIONS_TO_KEEP;
                    }

                    return m_PKVersionsToKeep;
                }

                return null;
            }
            // For any archive type other than PK or PKandImage, the assigned value is silently
            // dropped.
            internal set
            {
                if (Type.Equals(ArchiveType.PK) || Type.Equals(ArchiveType.PKandImage))
                {
                    m_PKVersionsToKeep = value;
                }
            }
        }
        #endregion
        #region CachePath
        public string CachePath { get; internal set; }
        #endregion
        #region ConfiguratorID
        public Guid? ConfiguratorID { get; internal set; }
        #endregion
        #region ConfiguratorVersion
        public int? ConfiguratorVersion { get; internal set; }
        #endregion
        #region WorkingPath
        /// <summary>
        /// WorkingPath can be set from outside the assembly; the other properties here have
        /// internal setters.
        /// </summary>
        public string WorkingPath { get; set;}
        #endregion
        #region ArchiveData
        /// <summary>
        /// Type is assigned before PKVersionsToKeep because that setter checks Type. In the other
        /// order, the value would be tested against the type's default and could be discarded.
        /// </summary>
        public ArchiveData(ArchiveType archiveType, string cachePath, int? pkversionsToKeep, int? configuratorVersion, Guid? configuratorID, string workingPath)
        {
            Type = archiveType;
            CachePath = cachePath;
            PKVersionsToKeep = pkversionsToKeep;
            ConfiguratorID = configuratorID;
            ConfiguratorVersion = configuratorVersion;
            WorkingPath = workingPath;
        }
        #endregion
    }
    #endregion

    #region MessageEventArgs
    public class MessageEventArgs : EventArgs
    {
        #region Message
        public string Message { get; private set; }
        #endregion
        #region Source
        public string Source { get; private set; }
        #endregion
        #region MessageEventArgs
        public MessageEventArgs(string message, string source)
        {
            Message = message;
            Source = source;
        }
        #endregion
    }
    #endregion
    #region FileStruct
    public struct FileStruct
    {
        public string FileName;
        public string BasePath;
        public int FileSize;
        public int FileChunk;
        public long? FileChunkSize;
        public string Version;
        public ZipTypes ZipType;
        public bool UnversionedFile;
        public bool FileExistsOnLocalMachine;

        /// <summary>
        /// Builds a new struct and copies all nine fields one by one. The strings are shared, not
        /// duplicated.
        /// </summary>
        public FileStruct Clone()
        {
            FileStruct fs = new FileStruct();
            fs.FileChunk = this.FileChunk;
            fs.FileName = this.FileName;
            fs.FileChunkSize = this.FileChunkSize;
            fs.BasePath = this.BasePath;
            fs.FileSize = this.FileSize;
            fs.Version = this.Version;
            fs.ZipType = this.ZipType;
            fs.UnversionedFile = this.UnversionedFile;
            fs.FileExistsOnLocalMachine = this.FileExistsOnLocalMachine;
            return fs;
        }
    }
    #endregion
    #region ZipFileStruct
    /// <summary>
    /// Version here is an int, unlike FileStruct.Version, which is a string.
    /// </summary>
    public struct ZipFileStruct
    {
        #region FileName
        public string FileName;
        #endregion
        #region BasePath
        public string BasePath;
        #endregion
        #region FileSize
        public int FileSize;
        #endregion
        #region FileChunk
        public int FileChunk;
        #endregion
        #region Open
        public bool Open { get; set; }
        #endregion
        #region Version
        public int Version;
        #endregion
        #region BrandID
        public int BrandID;
        #endregion
        #region AddVersionToBasePath
        public bool AddVersionToBasePath;
        #endregion
        #region SkipRuleUpdate
        public bool SkipRuleUpdate;
        #endregion
        #region FullRelease
        public bool FullRelease;
        #endregion
        #region CurrentUserHasAccessToBrand
        public bool CurrentUserHasAccessToBrand;
        #endregion
    }
    #endregion

    #region DBStruct
    public struct DBStruct
    {
        #region DBName
        public string DBName;
        #endregion
        #region DBPath
        public string DBPath;
        #endregion
        #region DBVersion
        public string DBVersion;
        #endregion
        #region TotalSize
        public int TotalSize;
        #endregion
        #region DownloadNewDB
        public bool DownloadNewDB;
        #endregion
        #region alTables
        /// <summary>
        /// This is an untyped ArrayList, so element types are not checked when items are added.
        /// </summary>
        public ArrayList alTables;
        #endregion
        #region DatabaseType
        /// <summary>
        /// The value is not stored: each read asks DBFactory to classify the current DBPath, so
        /// changing DBPath changes the result.
        /// </summary>
        public DataProviderType DatabaseType
        {
            get
            {
                return DBFactory.GetDataProviderType(DBPath);
            }
        }
        #endregion
        #region SupportManifestName
        public string SupportManifestName;
        #endregion
        #region ForCachePopulation
        public bool ForCachePopulation;
        #endregion
        #region Password
        public string Password;
        #endregion
        #region PasswordAccessKey
        public string PasswordAccessKey;
        #endregion
        #region AllTableLevelData
        /// <summary>
        /// Contains Include Parent Client, and Include Vendor Client data for each table in the "tables" array list for the current database.
        /// </summary>
        public Dictionary<string, TableLevelData> AllTableLevelData;
        #endregion
    }
    #endregion
    #region TableLevelData
    /// <summary>
    /// This is a class, so the AllTableLevelData dictionary holds references, and editing one entry
    /// changes it for every holder. Both flags start false.
    /// </summary>
    public class TableLevelData
    {
        #region IncludeParentClients
        public bool IncludeParentClients;
        #endregion
        #region IncludeVendorClients
        public bool IncludeVendorClients;
        #endregion
        #region TableLevelData
        public TableLevelData()
        {
        }
        #endregion
    }
    #endregion
    #region DBTable
    /// <summary>
    /// Stores info about a database table that is within a database we are downloading
    /// </summary>
    public struct DBTable
    {
        public string TableName;
        public int NewVersion;
        /// <summary>
        /// The current version we have on the local machine.
        /// </summary>
        public string CurrentVersion;
        public ArrayList alXMLFiles;
        /// <summary>
        /// unique identifier of table, used for brand-specific tables
        /// </summary>
        public Guid GUID;
        /// <summary>
        /// comma-delimited of data for a table that defines how to filter for client access
        /// </summary>
        public string SubTableData;
        /// <summary>
        /// The value is recomputed on each read from an exact, case-sensitive match on
        /// SubTableData. "UserClients" or "UserOrVendorClient" give Client, and "ClientGroupings"
        /// gives ClientGrouping. Null, empty or any other text, such as "userclients", gives None.
        /// </summary>
        public SQLToAccessFilterType FilterType
        {
            get
            {
                SQLToAccessFilterType filterType = SQLToAccessFilterType.None;
                if (!string.IsNullOrEmpty(SubTableData))
                {
                    if (SubTableData == "UserClients" || SubTableData == "UserOrVendorClient")
                    {
                        filterType = SQLToAccessFilterType.Client;
                    }
                    else if (SubTableData == "ClientGroupings")
                    {
                        filterType = SQLToAccessFilterType.ClientGrouping;
                    }
                }
                return filterType;
            }
        }
    }
    #endregion
       
    #region FileStructList
    /// <summary>
    /// This is a List of FileStruct values with extra list-wide settings held in public fields.
    /// Because the entries are structs, reading one returns a copy, and changing that copy does not
    /// change the list.
    /// </summary>
    public class FileStructList : List<FileStruct>
    {
        public string ListName;
        public string AppPath;
        public string UnzipDestination;
        public string ManifestFileName;
        public DownloadType DownloadType;
        /// <summary>
        /// Initialize does not set Version, so a new list starts at 0 until it is assigned.
        /// </summary>
        public int Version;
        public FileStructList()
            : base()
        {
            Initialize();
        }

        public FileStructList(int capacity)
            : base(capacity)
        {
            Initialize();
        }

        public FileStructList(IEnumerable<FileStruct> collection)
            : base(collection)
        {
            Initialize();
        }

        /// <summary>
        /// All three constructors run this, so every list starts with an empty ListName and
        /// UnzipDestination, DownloadType None, a null ManifestFileName and an AppPath of a single
        /// backslash followed by Braberen.
        /// </summary>
        private void Initialize()
        {
            ListName = string.Empty;
            UnzipDestination = string.Empty;
            DownloadType = DownloadType.None;
            ManifestFileName = null;
            AppPath = "\\Braberen";
        }

        /// <summary>
        /// Copies AppPath, DownloadType, ListName, ManifestFileName, UnzipDestination and Version, then adds
        /// a copy of each entry in the same order.
        /// </summary>
        public FileStructList Clone()
        {
            // The parameterless constructor runs Initialize first, and its defaults are then
            // overwritten by this list's values.
            FileStructList fsl = new FileStructList();

            fsl.AppPath = this.AppPath;
            fsl.DownloadType = this.DownloadType;

            fsl.ListName = ListName;
            fsl.ManifestFileName = this.ManifestFileName;
            fsl.UnzipDestination = this.UnzipDestination;
            fsl.Version = this.Version;

            foreach (FileStruct fileStruct in this)
            {
                FileStruct fs = fileStruct.Clone();
                fsl.Add(fs);
            }

            return fsl;
        }
    }
    #endregion

    #region RestartProcess
    public class RestartProcess
    {
        #region RestartStatus
        public RestartStatus RestartStatus { get; set; }
        #endregion
        #region ProcessType
        public ProcessType ProcessType { get; set; }
        #endregion
        #region RestartProcess
        public RestartProcess(ProcessType processType, RestartStatus restartStatus)
        {
            this.ProcessType = processType;
            this.RestartStatus = restartStatus;
        }
        #endregion
    }
    #endregion
    #region AutoloaderUpdateNeededException
    /// <summary>
    /// The message is fixed to "UpdateAutoloader", so the exception type and that text are the only
    /// information it carries.
    /// </summary>
    public class AutoloaderUpdateNeededException : Exception
    {
        #region AutoloaderUpdateNeededException
        public AutoloaderUpdateNeededException() : base("UpdateAutoloader")
        {
        }
        #endregion
    }
    #endregion

    #region CachePKVersionList
    /// <summary>
    /// Pairs brand version details with where that PK version was found in the cache. PKLocation
    /// None means not yet found, which AreAllCacheVersionsLocated reports as an error.
    /// </summary>
    public class CachePKVersion 
    {
        #region BrandVersionInfo
        public BrandVersion BrandVersionInfo { get; set; }
        #endregion
        #region PKLocation
        public PKCacheLocationType PKLocation { get; set; }
        #endregion
        #region CachePKVersion
        /// <summary>
        /// Init creates a fresh BrandVersion, so BrandVersionInfo is not null right after
        /// construction.
        /// </summary>
        public CachePKVersion()
            : base()
        {
            Init();
        }
        #endregion
        #region Init
        private void Init()
        {
            BrandVersionInfo = new BrandVersion();
            PKLocation = PKCacheLocationType.None;
        }
        #endregion
    }
    #endregion
    #region CachePKVersionList
    public class CachePKVersionList : System.Collections.Generic.List<CachePKVersion>
    {
        #region GetCachePKVersionListForBrand
        /// <summary>
        /// Returns a new list holding the same CachePKVersion objects, not copies, in their
        /// original order. It is empty when no entry has the given BrandID.
        /// </summary>
        public CachePKVersionList GetCachePKVersionListForBrand(int BrandID)
        {
            CachePKVersionList cachePKVersionListForBrand = new CachePKVersionList();
            foreach(CachePKVersion cachePKVersion in this)
            {
                if(cachePKVersion.BrandVersionInfo.BrandID == BrandID)
                {
                    cachePKVersionListForBrand.Add(cachePKVersion);
                }
            }

            return cachePKVersionListForBrand;
        }
        #endregion
        #region GetCachePKVersion
        /// <summary>
        /// Returns the first entry whose BrandID and PKVersion both match, or null if none does.
        /// Later duplicates are never reached.
        /// </summary>
        public CachePKVersion GetCachePKVersion(int BrandID, int PKVersion)
        {
            CachePKVersion cachePKVersionToReturn = null;
            foreach(CachePKVersion cachePKVersion in this)
            {
                if((cachePKVersion.BrandVersionInfo.BrandID == BrandID) && (cachePKVersion.BrandVersionInfo.PKVersion == PKVersion))
                {
                    cachePKVersionToReturn = cachePKVersion;
                    break;
                }
            }

            return cachePKVersionToReturn;
        }
        #endregion
        #region AreAllCacheVersionsLocated
        /// <summary>
        /// The loop does not stop at the first missing entry, so one error is recorded for each
        /// entry whose location is None. An empty list returns true.
        /// </summary>
        public bool AreAllCacheVersionsLocated(ref AutoloaderServerSideUpdateRecordList cacheValidationErrors)
        {
            bool cacheLocationsValid = true;
            foreach (CachePKVersion cachePKVersion in this)
            {
                if (cachePKVersion.PKLocation == PKCacheLocationType.None)
                {
                    cacheLocationsValid = false;
                    // The record is fetched by the numeric value of UpdateTypes.CacheValidation
                    // (16), then filled with this entry's PK version and brand name before the
                    // error is recorded.
                    AutoloaderServerSideUpdateRecord updateRecord = cacheValidationErrors.GetUpdateRecord(Convert.ToInt32(AutoloaderLib.UpdateTypes.CacheValidation));
                    updateRecord.PKVersion = cachePKVersion.BrandVersionInfo.PKVersion;
                    updateRecord.PKBrands = cachePKVersion.BrandVersionInfo.BrandName;
                    cacheValidationErrors.RecordUpdateError(updateRecord, "The required PK version " + updateRecord.PKVersion.ToString() + " is not in the cache.");
                }
            }

            return cacheLocationsValid;
        }
        #endregion
        #region GetPKVersionList
        /// <summary>
        /// Collects each distinct PKVersion once and sorts the result in ascending order. For
        /// example, entries with versions 5, 3 and 5 yield [3, 5].
        /// </summary>
        public List<int> GetPKVersionList()
        {
            List<int> pkVersionList = new List<int>();
            foreach(CachePKVersion cpkv in this)
            {
                // The Contains check scans the list built so far, which is what drops the repeats.
                if(!pkVersionList.Contains(cpkv.BrandVersionInfo.PKVersion))
                {
                    pkVersionList.Add(cpkv.BrandVersionInfo.PKVersion);
                }
            }

            pkVersionList.Sort();

            return pkVersionList;
        }
        #endregion
    }
    #endregion
}
