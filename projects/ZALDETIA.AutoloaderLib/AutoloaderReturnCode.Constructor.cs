using System.Xml.Serialization;

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// Outcome of an Autoloader data-access call (DataAccessManager, AutoloaderCacheDataAccess). The
    /// names that the parts read in other spellings stand for the same value.
    /// </summary>
    public enum AutoloaderReturnCode
    {
        Success,
        Failed,
        Canceled,
        Unknown,
        SystemError,
        ServerUpdating,
        AutoloaderDisabled,
        AutoloaderWindowsServiceError,
        UnableToGetDataFromRemoteServer,
        WebServerDownloadNotAllowed,
        AccessingFileDuringUpdate,
        CacheNotFound,
        CacheDataBad,
        CacheDataCorrupted,
        Autoloader_Success_Updates_Avail,
        // The other spellings stay out of the SOAP messages, which carry each value by one name.
        [XmlIgnore] SUCCESS = Success,
        [XmlIgnore] AUTOLOADER_SUCCESSFUL = Success,
        [XmlIgnore] GENERAL_FAILURE = Failed
    }

    /// <summary>
    /// State of a folder or file of the local Autoloader cache, as AutoloaderCacheDataAccess finds it.
    /// Its IsCacheDataValid reports data the cache holds as WRITE_LOCK_EXISTS, the value that
    /// AutoloaderLib reads as Valid.
    /// </summary>
    public enum AutoloaderCacheCode
    {
        VALID,
        INVALID,
        DOES_NOT_EXIST,
        WRITE_LOCK_EXISTS,
        REGENERATE,
        Valid = WRITE_LOCK_EXISTS,
        valid = WRITE_LOCK_EXISTS,
        Success = VALID,
        CacheDataValid = WRITE_LOCK_EXISTS,
        CacheDataExists = WRITE_LOCK_EXISTS,
        CacheDataExpired = INVALID,
        CacheDataNotOnLocal = DOES_NOT_EXIST
    }
}
