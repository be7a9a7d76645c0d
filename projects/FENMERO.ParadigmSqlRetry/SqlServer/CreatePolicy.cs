using System;
using System.ComponentModel;
using System.Linq;
using Polly;
using Polly.Contrib.Simmy.Behavior;
using Polly.Contrib.WaitAndRetry;
using Polly.Retry;
using FENMERO.ParadigmSqlRetry.Simmy;

namespace FENMERO.ParadigmSqlRetry.SqlServer
{
    /// <summary>
    /// Holds the logic for creating the retry policy and the circuit breaker policy
    /// to be used when running operations against the SQL Server database.
    /// </summary>
    internal class CreatePolicy
    {
        /// <summary>
        /// Key that identifies a request was handled by the circuit breaker by storing
        /// an exception.
        /// </summary>
        public const string CircuitBreakerName = "FENMERO.ParadigmSqlRetry.SqlServer.Retry.CircuitBreaker";

        /// <summary>
        /// Configure instance of chaos experiments to test retry policy.
        /// </summary>
        private readonly ChaosTesting _chaosTesting;

        /// <summary>
        /// Holds the configuration for the policy that houses the retry and circuit breaker
        /// behaviours to use.
        /// </summary>
        private readonly PolicyConfiguration _policyConfiguration;

        /// <summary>
        /// Initializes an instance of the CreatePolicy class.
        /// </summary>
        /// <param name="policyConfiguration">Holds the configuration for the policy that
        /// houses the retry and circuit breaker behaviours to use.</param>
        /// <param name="chaosConfiguration">The configuration of Simmy (used for chaos tests)</param>
        public CreatePolicy(PolicyConfiguration policyConfiguration, ChaosConfiguration chaosConfiguration)
        {
            _policyConfiguration = policyConfiguration;
            _chaosTesting = new ChaosTesting(chaosConfiguration);
        }

        /// <summary>
        /// Create the retry policy that will be used when running operations against
        /// the SQL Server database.
        /// </summary>
#pragma warning disable AZ0012 // Possible breaking change - this is a highly specialized class for SqlServer, not meant to be used outside our org
        public Policy Create(Action<Exception, TimeSpan, Context> onRetry, bool failFast)
#pragma warning restore AZ0012
        {
            // Each computed delay is clamped to this ceiling, so no single wait exceeds 15 seconds
            // however far the jittered backoff grows.
            var maxDelay = TimeSpan.FromSeconds(15);

            // Yields RetryCount delays from a 1 second median with decorrelated jitter; with
            // failFast the first delay is zero. With RetryCount 8 there are up to 8 retries, 9
            // attempts in all.
            var delay = Backoff.DecorrelatedJitterBackoffV2(TimeSpan.FromSeconds(1), _policyConfiguration.RetryCount, fastFirst: failFast)
                .Select(s => TimeSpan.FromTicks(Math.Min(s.Ticks, maxDelay.Ticks)));

            // Create the policy that would open the circuit if a prior call
            // from the operation resulted in an exception.
            var circuitBreakerPolicy = CreateFallBackPolicy();

            // grab an instance of retry chaos strategy (used for testing retry and other policies)
            var chaosPolicy = _chaosTesting.CreateRetryChaos();

            // Create the policy that will perform retry operation against certain
            // SQL Server exceptions.
            var waitAndRetryPolicy = Policy
                .Handle<Exception>(exception => SqlServerTransientExceptionDetector.ShouldRetryOn(exception, _policyConfiguration.RetryAllExceptions))
                .Or<TimeoutException>()
                .OrInner<Win32Exception>(exception =>
                    SqlServerTransientExceptionDetector.ShouldRetryOn(exception, _policyConfiguration.RetryAllExceptions))
                .WaitAndRetry(delay, onRetry);


            // The breaker is outermost, so it sees only the final failure after retries are
            // exhausted; chaos is innermost, so injected faults go through the retry policy like
            // real ones.
            return chaosPolicy != null ?
                circuitBreakerPolicy.Wrap(waitAndRetryPolicy.Wrap((ISyncPolicy)chaosPolicy)) :
                circuitBreakerPolicy.Wrap(waitAndRetryPolicy);
        }


        /// <summary>
        /// Create the retry policy that will be used when running operations against
        /// the SQL Server database.
        /// </summary>
#pragma warning disable AZ0012 // Possible breaking change
        public AsyncPolicy CreateAsync(Action<Exception, TimeSpan, Context> onRetry, bool failFast)
#pragma warning restore AZ0012
        {
            // Same ceiling as the synchronous policy: no wait exceeds 15 seconds.
            var maxDelay = TimeSpan.FromSeconds(15);

            // Same schedule as the synchronous policy so both paths retry alike.
            var delay = Backoff.DecorrelatedJitterBackoffV2(TimeSpan.FromSeconds(1), _policyConfiguration.RetryCount, fastFirst: failFast)
                .Select(s => TimeSpan.FromTicks(Math.Min(s.Ticks, maxDelay.Ticks)));

            // build chaos policy instance for testing retry
            var chaosPolicy = _chaosTesting.CreateRetryChaosAsync();

            // Create the policy that would open the circuit if a prior call
            // from the operation resulted in an exception.
            var circuitBreakerPolicy = CreateFallBackPolicyAsync();

            // Create the policy that will perform retry operation against certain
            // SQL Server exceptions.
            var waitAndRetryPolicy = Policy
                .Handle<Exception>(exception => 
                    SqlServerTransientExceptionDetector.ShouldRetryOn(exception, _policyConfiguration.RetryAllExceptions))
                .Or<TimeoutException>()
                .OrInner<Win32Exception>(exception =>
                    SqlServerTransientExceptionDetector.ShouldRetryOn(exception, _policyConfiguration.RetryAllExceptions))
                .WaitAndRetryAsync(delay, onRetry);

            // Same nesting as the synchronous policy: breaker outside retry, chaos inside retry
            // when enabled.
            return chaosPolicy != null ?
                circuitBreakerPolicy.WrapAsync(waitAndRetryPolicy.WrapAsync(chaosPolicy)) :
                circuitBreakerPolicy.WrapAsync(waitAndRetryPolicy);
        }

        /// <summary>
        /// Creates a synchronous circuit breaker policy that will break whenever
        /// an exception is thrown by the wrapped operation.
        /// </summary>
        private Policy CreateFallBackPolicy()
            => Policy.Handle<Exception>().CircuitBreaker(1, TimeSpan.Zero, ModifyException, OnReset);

        /// <summary>
        /// Creates an asynchronous circuit breaker policy that will break whenever
        /// an exception is thrown by the wrapped operation.
        /// </summary>
        private AsyncPolicy CreateFallBackPolicyAsync()
            => Policy.Handle<Exception>().CircuitBreakerAsync(1, TimeSpan.Zero, ModifyException, OnReset);

        /// <summary>
        /// Required by CircuitBreaker since are not going to recover
        /// from the exception automatically.
        /// </summary>
        private void OnReset()
        { }

        /// <summary>
        /// Enrich the thrown exception with a known key, so that the calling
        /// method can identify the error and handle it accordingly.
        /// </summary>
        private void ModifyException(Exception error, TimeSpan breaker)
        {
            // Tags the exception so that, if it reaches another policy built here, ShouldRetryOn
            // sees it as already handled and does not retry it again. The Contains check keeps
            // Data.Add from throwing on a second tag.
            if (error != null && !error.Data.Contains(CircuitBreakerName))
            {
                error.Data.Add(CircuitBreakerName, true);
            }
        }
    }
}
