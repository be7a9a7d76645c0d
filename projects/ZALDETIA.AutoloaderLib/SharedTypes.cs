using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace ZALDETIA.AutoloaderLib
{
    /// <summary>Where a downloaded chunk came from (the data access module reports it as an int).</summary>
    public enum DownloadSources { None, FromServer, FromCache }

    /// <summary>How the files of a list are fetched.</summary>
    public enum DownloadType { None, ChunkedNZipped, ChunkedNCompressed }

    /// <summary>Part the machine plays in the shared data cache.</summary>
    public enum CacheRoles { None, UpdateFromServerAndPopulateFullCache, UpdateFromCacheOnly }

    /// <summary>Where the data cache lives (AutoloaderLib.GetCacheType).</summary>
    public enum CacheTypes { None, Local, Network }

    /// <summary>What an ArchiveData entry keeps.</summary>
    public enum ArchiveType { PK, Image, PKandImage }

    /// <summary>Where a needed PK version stands in the cache.</summary>
    public enum PKCacheLocationType { None, FullPKCache, FullPKZipCache, PatchCache }

    /// <summary>How the rows of a SQL-to-Access table are filtered.</summary>
    public enum SQLToAccessFilterType { None, Client, ClientGrouping }

    /// <summary>Kind of a PK assembly.</summary>
    public enum PKDLLTypes { Common, Library, PKLibrary, Window }

    /// <summary>Process that a RestartProcess entry restarts.</summary>
    public enum ProcessType { Autoloader, Client }

    /// <summary>State of a RestartProcess entry.</summary>
    public enum RestartStatus { None, Restart, Restarted }

    /// <summary>Kind of the local database (the file extension tells them apart).</summary>
    public enum DataProviderType { OleDb, SQLite, SQLCE, SQLServer }

    /// <summary>How a run of the Autoloader from BaseCamp was canceled.</summary>
    public enum AutoloaderBaseCampCancelType { None, AutoCancel }

    /// <summary>Outcome of a PK binary patch in a BaseCamp run (performance data).</summary>
    public enum AutoloaderBaseCampBinaryPatchResult { NotIncluded, Succeeded, Failed }

    /// <summary>
    /// Exit code of an Autoloader run, as BaseCamp's service reads it (0 updated, 1 error,
    /// 2 Autoloader update needed, 3 updated with the Autoloader running, 5 no updates).
    /// </summary>
    public enum AutoLoaderCheckExistingRegistryReturnCode
    {
        Success = 0,
        ErrorOccurred = 1,
        AutoloaderUpdateNeeded = 2,
        SuccessAutoloaderRunning = 3,
        NoNetworkPathAvailable = 4,
        NoUpdatesNeeded = 5,
        InvalidAutoloaderStatus = 9
    }

    /// <summary>Number of a failed update section in the error message list the server receives.</summary>
    public enum AutoLoaderServerSideUpdateTypes { getAppFiles = 1 }

    /// <summary>Number of an error message in the error message list.</summary>
    public enum AutoloaderErrorMessageDefs { err_UpdateCacheBeforeContinuing = 1 }

    public partial class AutoloaderLib
    {
        /// <summary>Update sections whose failure is reported (config: which prevent login, which warn).</summary>
        [Flags]
        public enum AutoloaderSectionsThatCanFail
        {
            None = 0,
            ApplicationFiles = 1,
            PKFiles = 2,
            DBIntegrationDatabases = 4,
            SQLToAccessDatabases = 8
        }
    }

    /// <summary>Names and images the Autoloader's windows show (config: branding); a config that names none keeps the config reader's defaults.</summary>
    public class BrandingConfiguration
    {
        public string ApplicationName { get; set; } = "Paradigm+";
        public string ApplicationLogo { get; set; } = "application.jpg";
        public string ApplicationIcon { get; set; } = "application.ico";
        public bool HideFenmeroLogo { get; set; }
    }

    /// <summary>The user's settings as the server sends them.</summary>
    public class UserSettings
    {
        public bool? UseSCCM { get; set; }

        public static UserSettings LoadSerialization(string serialized)
        {
            return string.IsNullOrEmpty(serialized) ? new UserSettings() : Serialization.Load<UserSettings>(serialized);
        }
    }

    /// <summary>One brand of a PK version: its name, PK versions, and the file lists of its PK files.</summary>
    public class BrandVersion
    {
        public int BrandID { get; set; }
        public string BrandName { get; set; }
        public int ConfiguratorType { get; set; }
        public int PKVersion { get; set; }
        public int BrandPKVersion { get; set; }
        public int SourcePKVersion { get; set; }
        public int BinaryDiffVersion { get; set; }
        public int PublishVersion { get; set; }
        public bool CanPurge { get; set; }
        [XmlIgnore] public FileStructList PkFiles { get; set; }
        [XmlIgnore] public FileStructList PkPatchFiles { get; set; }
        [XmlIgnore] public FileStructList PkManualFiles { get; set; }
        [XmlIgnore] public FileStructList PkManualPatchFiles { get; set; }
        [XmlIgnore] public FileStructList PkUnzippedFiles { get; set; }

        /// <summary>The brand id, the key brand access is checked by.</summary>
        [XmlIgnore] public int Key { get { return BrandID; } }

        public BrandVersion Clone()
        {
            BrandVersion bv = (BrandVersion)MemberwiseClone();
            bv.PkFiles = PkFiles == null ? null : PkFiles.Clone();
            bv.PkPatchFiles = PkPatchFiles == null ? null : PkPatchFiles.Clone();
            bv.PkManualFiles = PkManualFiles == null ? null : PkManualFiles.Clone();
            bv.PkManualPatchFiles = PkManualPatchFiles == null ? null : PkManualPatchFiles.Clone();
            bv.PkUnzippedFiles = PkUnzippedFiles == null ? null : PkUnzippedFiles.Clone();
            return bv;
        }
    }

    /// <summary>The brands of one configurator type and PK version.</summary>
    public class BrandVersionList : List<BrandVersion>
    {
        public BrandVersionList() { }
        public BrandVersionList(IEnumerable<BrandVersion> brands) : base(brands) { }

        public int ConfiguratorType { get; set; }
        public int PKVersion { get; set; }

        /// <summary>The brand ids of a list; null for a null list.</summary>
        public static List<int> GetBrandIDs(BrandVersionList list)
        {
            return list == null ? null : list.Select(b => b.BrandID).ToList();
        }

        /// <summary>Adds the brands of a list serialized as the server sends it.</summary>
        public void LoadSerialization(string serialized)
        {
            BrandVersionList loaded = Serialization.Load<BrandVersionList>(serialized);
            AddRange(loaded);
            if (loaded.Count > 0)
            {
                ConfiguratorType = loaded[0].ConfiguratorType;
                PKVersion = loaded[0].PKVersion;
            }
        }
    }

    /// <summary>
    /// A set of Braberen schema versions: the highest one published and the local one (-1: none), the next
    /// version to apply (AutoloaderLib records the highest applied plus 1 and applies the local one to the highest).
    /// </summary>
    public class VersionsSet
    {
        public int SetNumber { get; set; }
        public int HighestCurrentVersion { get; set; }
        public int LocalCurrentVersion { get; set; }
        public bool IsLocalOutOfDate { get { return LocalCurrentVersion <= HighestCurrentVersion; } }
    }

    public class VersionsSetList : List<VersionsSet>, ICloneable
    {
        public VersionsSet GetVersionsSetBySetNumber(int setNumber)
        {
            return this.FirstOrDefault(s => s.SetNumber == setNumber);
        }

        public object Clone()
        {
            VersionsSetList copy = new VersionsSetList();
            foreach (VersionsSet set in this)
                copy.Add(new VersionsSet { SetNumber = set.SetNumber, HighestCurrentVersion = set.HighestCurrentVersion, LocalCurrentVersion = set.LocalCurrentVersion });
            return copy;
        }
    }

    /// <summary>One table version column of a DBVersions row.</summary>
    public class DBTableVersion
    {
        public DBTableVersion(string tableName, int version)
        {
            TableName = tableName;
            Version = version;
        }

        public string TableName { get; private set; }
        public int Version { get; private set; }
    }

    /// <summary>One DBVersions row: the client (or grouping) it is kept for and its table versions.</summary>
    public class DBVersionsRecord
    {
        private readonly Dictionary<string, int> m_oVersions = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

        public DBVersionsRecord(Guid key)
        {
            Key = key;
        }

        public Guid Key { get; private set; }
        public SQLToAccessFilterType FilterType { get; set; }

        public void AddTableVersion(DBTableVersion tableVersion)
        {
            m_oVersions[tableVersion.TableName] = tableVersion.Version;
        }

        /// <summary>The version of a table column, -1 where the row has none.</summary>
        public int GetTableVersion(string columnName)
        {
            int version;
            return m_oVersions.TryGetValue(columnName, out version) ? version : -1;
        }
    }

    /// <summary>The rows of a local database's DBVersions table.</summary>
    public class DBVersions
    {
        private readonly List<DBVersionsRecord> m_oRecords = new List<DBVersionsRecord>();

        public void AddVersionRecord(DBVersionsRecord record)
        {
            m_oRecords.Add(record);
        }

        /// <summary>The version of a table column in the row kept for key, -1 where there is none.</summary>
        public int GetTableVersion(Guid key, string columnName)
        {
            DBVersionsRecord record = m_oRecords.FirstOrDefault(r => r.Key == key);
            return record == null ? -1 : record.GetTableVersion(columnName);
        }

        /// <summary>The keys of the rows kept for one filter type.</summary>
        public List<Guid> GetAllFiltersInTable(SQLToAccessFilterType filterType)
        {
            return m_oRecords.Where(r => r.Key != Guid.Empty && r.FilterType == filterType).Select(r => r.Key).ToList();
        }
    }

    /// <summary>A PK version released for transformation or synchronization, per brand.</summary>
    public class SynchronizedPKBrandVersionInfoEntry
    {
        public int ConfiguratorType { get; set; }
        public int PKVersion { get; set; }
        public int BrandID { get; set; }
        public bool IsTransformationRelease { get; set; }
        public DateTime DateReleased { get; set; }
    }

    public class SynchronizedPKBrandVersionInfoList : List<SynchronizedPKBrandVersionInfoEntry>
    {
        public void LoadSerialization(string serialized)
        {
            AddRange(Serialization.Load<SynchronizedPKBrandVersionInfoList>(serialized));
        }
    }

    /// <summary>One incremental row update of a SQL-to-Access table.</summary>
    public class SqlToAccessIncrementalUpdate
    {
        public int UpdateID { get; set; }
        public int Version { get; set; }
        public int ChunkCount { get; set; }
        public bool Base64 { get; set; }
    }

    public class SqlToAccessIncrementalUpdateList : List<SqlToAccessIncrementalUpdate>
    {
        public void LoadSerialization(string serialized)
        {
            AddRange(Serialization.Load<SqlToAccessIncrementalUpdateList>(serialized));
        }
    }

    /// <summary>The PK versions a PK version depends on, per brand.</summary>
    public class PKDependency
    {
        public int ConfiguratorType { get; set; }
        public int PKVersion { get; set; }
        public int BrandID { get; set; }
        public int PKDependentOn { get; set; }
    }

    public class PKDependencyList : List<PKDependency> { }

    /// <summary>A brand whose PK files use another brand's.</summary>
    public class BrandLevelDependency
    {
        public int ReferencingBrandID { get; set; }
        public int ReferencedBrandID { get; set; }
    }

    public class BrandLevelDependencyList : List<BrandLevelDependency> { }

    /// <summary>A PK version and the brands it holds.</summary>
    public class PKBrandDependencies
    {
        public PKBrandDependencies() { Brands = new List<int>(); }
        public PKBrandDependencies(int pkVersion) : this() { PKVersion = pkVersion; }

        public int PKVersion { get; set; }
        public List<int> Brands { get; set; }
    }

    public class PKBrandDependenciesList : List<PKBrandDependencies>
    {
        public PKBrandDependencies GetPKBrandDependencies(int pkVersion)
        {
            return Find(d => d.PKVersion == pkVersion);
        }

        /// <summary>Adds brands to the entry of a PK version, creating it where there is none.</summary>
        public void AddBrands(int pkVersion, IEnumerable<int> brands)
        {
            PKBrandDependencies entry = GetPKBrandDependencies(pkVersion);
            if (entry == null)
                Add(entry = new PKBrandDependencies(pkVersion));
            entry.Brands.AddRange(brands.Where(b => !entry.Brands.Contains(b)));
        }

        public void LoadSerialization(string serialized)
        {
            AddRange(Serialization.Load<PKBrandDependenciesList>(serialized));
        }
    }

    /// <summary>The PK assemblies of a PK version and their versions.</summary>
    public class PKDLLInfo
    {
        public string Name { get; set; }
        public string Version { get; set; }
        public PKDLLTypes PKDLLType { get; set; }
    }

    public class PKDLLInfoList : List<PKDLLInfo> { }

    /// <summary>The release version of an image zip file.</summary>
    public class ImageReleaseVersion
    {
        public string ZipFileName { get; set; }
        public int Version { get; set; }
    }

    public class ImageReleaseVersionsList : List<ImageReleaseVersion>
    {
        public void LoadSerialization(string serialized)
        {
            AddRange(Serialization.Load<ImageReleaseVersionsList>(serialized));
        }
    }

    /// <summary>Log lines of an update, sent to the server for one session.</summary>
    public class AutoLoaderUpdateLogList : List<string>
    {
        public string SessionID { get; set; }

        public string GetSerialization()
        {
            return Serialization.Save(this);
        }
    }

    /// <summary>Serializes the lists the server and the local files exchange as XML.</summary>
    internal static class Serialization
    {
        public static T Load<T>(string xml)
        {
            using (StringReader reader = new StringReader(xml))
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
        }

        public static string Save<T>(T value)
        {
            using (StringWriter writer = new StringWriter())
            {
                new XmlSerializer(typeof(T)).Serialize(writer, value);
                return writer.ToString();
            }
        }
    }
}

namespace ZALDETIA.AutoloaderLib.Shared
{
    /// <summary>Nodes of AutoloaderStatus.xml, one for each part of an update that has finished.</summary>
    public enum NodeTypes
    {
        PK, Configurator, BraberenDB, ReportingDB, ConvertBraberenDB, ChangeBraberenDBPassword,
        Databases, SqlToAccessDatabases, BrandedDatabases, AutoloaderUpdates
    }
}

namespace ZALDETIA.Autoloader.Shared
{
    /// <summary>What went wrong in one kind of update (UpdateTypes), sent to the server.</summary>
    public class AutoloaderServerSideUpdateRecord
    {
        public AutoloaderServerSideUpdateRecord() { Brands = new List<string>(); BrandVersions = new List<string>(); }

        public int UpdateType { get; set; }
        public int PKVersion { get; set; }
        public string PKBrands { get; set; }
        public string Error { get; set; }
        public bool Finished { get; set; }
        public List<string> Brands { get; set; }
        public List<string> BrandVersions { get; set; }

        public void RecordBrandProcessed(string brandName)
        {
            Brands.Add(brandName);
        }

        public void RecordBrandVersionProcessed(int brandID, int brandPKVersion)
        {
            BrandVersions.Add(brandID + ":" + brandPKVersion);
        }
    }

    /// <summary>The update records of one session.</summary>
    public class AutoloaderServerSideUpdateRecordList : List<AutoloaderServerSideUpdateRecord>
    {
        public AutoloaderServerSideUpdateRecordList() { }
        public AutoloaderServerSideUpdateRecordList(string sessionID) { SessionID = sessionID; }

        public string SessionID { get; set; }

        /// <summary>A new record of an update type, kept in the list once an error or finish is recorded.</summary>
        public AutoloaderServerSideUpdateRecord GetUpdateRecord(int updateType)
        {
            return new AutoloaderServerSideUpdateRecord { UpdateType = updateType };
        }

        public void RecordUpdateError(AutoloaderServerSideUpdateRecord record, string error)
        {
            record.Error = error;
            if (!Contains(record))
                Add(record);
        }

        public void RecordUpdateFinished(AutoloaderServerSideUpdateRecord record)
        {
            record.Finished = true;
            if (!Contains(record))
                Add(record);
        }

        public string GetSerialization()
        {
            return ZALDETIA.AutoloaderLib.Serialization.Save(this);
        }
    }

    /// <summary>Settings of the XML files the Autoloader writes.</summary>
    public static class XmlSettingHelper
    {
        public static XmlWriterSettings GetSettings()
        {
            return new XmlWriterSettings { Indent = true };
        }
    }
}
