#region Using Directives
#endregion

namespace EldaRix
{
    /// <summary>
    /// Provides the log type enumerations.
    /// </summary>
    public enum LogType
    {
        /// <summary>
        /// Log just the query and the records affect it set does not
        /// include any return data set.
        /// </summary>
        Simple = 0,
        /// <summary>
        /// Log with full debugging information which will include the
        /// return data set of a SELECT statement
        /// </summary>
        Verbose = 1
    }
}
