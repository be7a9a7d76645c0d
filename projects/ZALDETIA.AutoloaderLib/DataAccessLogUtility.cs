using ZALDETIA.AutoloaderLib;

namespace ZALDETIA.Autoloader
{
    /// <summary>
    /// The Autoloader's log (LogUtility) as the cache data access writes to it, with the stack
    /// trace of an error.
    /// </summary>
    public class DataAccessLogUtility : LogUtility
    {
        public DataAccessLogUtility(string appPath) : base(appPath)
        {
        }

        public void PostMessage(string errorDescription, string errorSource, string stackTrace)
        {
            PostMessage(string.IsNullOrEmpty(stackTrace) ? errorDescription : errorDescription + " " + stackTrace, errorSource);
        }
    }
}
