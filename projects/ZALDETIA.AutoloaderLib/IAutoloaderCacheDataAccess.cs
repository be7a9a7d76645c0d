namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// The local Autoloader cache, as AutoloaderCacheDataAccess implements it.
    /// </summary>
    internal interface IAutoloaderCacheDataAccess
    {
    }
}
