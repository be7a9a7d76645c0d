namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// Outcome of a cache data-access call (AutoloaderCacheDataAccess).
    /// </summary>
    public enum AutoloaderReturnCode
    {
        SUCCESS,
        GENERAL_FAILURE
    }
}
