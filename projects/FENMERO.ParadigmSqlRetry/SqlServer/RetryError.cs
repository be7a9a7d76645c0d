using System;

namespace FENMERO.ParadigmSqlRetry.SqlServer
{
    /// <summary>
    /// Passed to the onRetryError callback before each wait, carrying the exception that caused the
    /// retry and how long the policy will wait before the next attempt.
    /// </summary>
    public class RetryError
    {
        /// <summary>Initializes a new instance of the <see cref="RetryError"/> class.</summary>
        /// <param name="error">The Exception that would cause the retry.</param>
        /// <param name="currentSleepDuration">The period of time that would be used before the next retry.</param>
        public RetryError(Exception error, TimeSpan currentSleepDuration)
        {
            Error = error;
            CurrentSleepDuration = currentSleepDuration;
        }

        /// <summary>
        /// Gets the Exception that would cause the retry.
        /// </summary>
        public Exception Error { get; }

        /// <summary>
        /// Gets the period of time that would be used before the next retry.
        /// </summary>
        public TimeSpan CurrentSleepDuration { get; }
    }
}
