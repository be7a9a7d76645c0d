/*
 * Decides whether an exception from a SQL operation should be retried by the wait-and-retry
 * policy. Anything already tagged by the circuit breaker is refused first. After that, one of two
 * rules applies: a broad one that retries everything except InvalidOperationException, or a narrow
 * one that accepts TimeoutException and SqlException whose errors carry listed numbers. A separate
 * overload judges Win32Exception by its native error code.
 */
using System;
using System.ComponentModel;
using System.Data.SqlClient;
using static FENMERO.ParadigmSqlRetry.SqlServer.CreatePolicy;

namespace FENMERO.ParadigmSqlRetry.SqlServer
{
    internal static class SqlServerTransientExceptionDetector
    {
        /// <summary>
        /// Determines if the exception thrown from the SQL operation
        /// is a transient exception that can be retried or not.
        /// </summary>
        /// <param name="ex">Exception thrown from the SQL operation.</param>
        /// <param name="retryAllExceptions">Flag to indicate that even though transient errors were not found it will retry those.</param>
        /// <returns>True if retryable</returns>
        public static bool ShouldRetryOn(Exception ex, bool retryAllExceptions)
        {
            // A null exception skips every check and ends in false.
            if (ex != null)
            {
                // The tag check runs before the retryAllExceptions flag, so a tagged exception is
                // never retried whatever the flag says.
                if (CheckAlreadyHandled(ex))
                {
                    return false;
                }


                // This branch bypasses the number list entirely, so an ArgumentException returns
                // true here while an InvalidOperationException returns false.
                if (retryAllExceptions)
                {
                    return CheckAllowedExceptions(ex);
                }

                if (ex is TimeoutException)
                {
                    return true;
                }

                if (ex is SqlException sqlEx)
                {
                    // Errors are checked in order and the first one with a listed number decides.
                    // Number 0 returns at once either way, so errors after it are never looked at,
                    // while unlisted numbers let the loop go on.
                    foreach (SqlError err in sqlEx.Errors)
                    {
                        switch (err.Number)
                        {
                            case 0:
                                {
                                    // Number 0 counts only with class 20 or 11, state 0, a
                                    // non-null server, no inner exception, and a message equal to
                                    // Resources.SQL_SevereError under a case-insensitive
                                    // current-culture comparison.
                                    if (err.Class == 20 || err.Class == 11)
                                    {
                                        if (err.State == 0 && err.Server != null && ex.InnerException == null)
                                        {
                                            if (String.Equals(err.Message, Resources.SQL_SevereError, StringComparison.CurrentCultureIgnoreCase))
                                            {
                                                return true;
                                            }
                                        }
                                    }
                                    return false;
                                }
                            case 20:
                            case 53:
                            case 64:
                            case 121:
                            case 233:
                            case 615:
                            case 1205:
                            case 4060:
                            case 10053:
                            case 10054:
                            case 10060:
                            case 10928:
                            case 10929:
                            case 11001:
                            case 40197:
                            case 40501:
                            case 40532:
                            case 40540:
                            case 40545:
                            case 40613:
                            case 40627:
                            case 41301:
                            case 41302:
                            case 41305:
                            case 41325:
                            case 41839:
                            case 49918:
                            case 49919:
                            case 49920:
                                return true;
                        }
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// The is test also matches types derived from InvalidOperationException, such as
        /// ObjectDisposedException, so those are refused too.
        /// </summary>
        private static bool CheckAllowedExceptions(Exception ex)
        {
            if (ex is InvalidOperationException)
            {
                return false;
            }


            return true;
        }

        private static bool CheckAlreadyHandled(Exception error)
        {
            if (error.Data.Contains(CircuitBreakerName))
            {
                // A key stored with false does not count as handled, and only a value converting
                // to true does.
                if (Convert.ToBoolean(error.Data[CircuitBreakerName]))
                {
                    return true;
                }
            }
            return false;
        }

        public static bool ShouldRetryOn(Win32Exception ex)
        {
            int ERROR_WAIT_TIMEOUT = 258;
            int ERROR_SEM_TIMEOUT = 289;

            // ex is dereferenced with no null check, so callers must pass an instance.
            int errorCode = ex.NativeErrorCode;
            switch (errorCode)
            {
                case int n when (n == ERROR_WAIT_TIMEOUT || n == ERROR_SEM_TIMEOUT): return true;
                default: return false;
            }
        }
    }
}
