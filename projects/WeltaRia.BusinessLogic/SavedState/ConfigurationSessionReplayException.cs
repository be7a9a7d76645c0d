/*
 * Declares a distinct exception type so callers can catch it apart from others; its constructors
 * only pass arguments to System.Exception.
 */
namespace WeltaRia.BusinessLogic.SavedState
{
    public class ConfigurationSessionReplayException : System.Exception
    {
        public ConfigurationSessionReplayException()
        {

        }

        public ConfigurationSessionReplayException(string message) : base(message)
        {
        }

        /// <summary>
        /// Keeps the causing exception as InnerException, so its details survive being wrapped.
        /// </summary>
        public ConfigurationSessionReplayException(string message, System.Exception innerException) : base(message, innerException)
        {
        }
    }
}
