using Polly;

namespace FENMERO.ParadigmSqlRetry.SqlServer
{
    /// <summary>
    /// Settings shared by the synchronous and asynchronous retry policies. The defaults here (12
    /// retries) differ from the defaults in SqlServerRetry (8 retries), which always passes its own
    /// values.
    /// </summary>
    public class PolicyConfiguration
    {
        public PolicyConfiguration(bool retryAllExceptions = true, int retryCount = 12)
        {
            RetryAllExceptions = retryAllExceptions;
            // The number of retries after the first attempt, not the total number of attempts;
            // zero means one attempt and no waits.
            RetryCount = retryCount;
        }

        /// <summary>
        /// Overrider the retry logic to retry against all known transient exceptions
        /// that is, when it returns False, use the base logic to decide if the error is retryable.
        /// </summary>
        public bool RetryAllExceptions { get; }

        /// <summary>
        /// Specifies how many times the policy would attempt an action before its outcome
        /// is used by other policies like circuit breaker.
        /// </summary>
        public int RetryCount { get; }
    }
}
