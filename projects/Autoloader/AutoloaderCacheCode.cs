namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// State of a folder of the local Autoloader cache, as AutoloaderCacheDataAccess finds it.
    /// </summary>
    public enum AutoloaderCacheCode
    {
        VALID,
        INVALID,
        DOES_NOT_EXIST,
        WRITE_LOCK_EXISTS,
        REGENERATE
    }
}
