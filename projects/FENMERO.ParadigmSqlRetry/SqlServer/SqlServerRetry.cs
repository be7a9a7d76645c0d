using System;
using System.Data.SqlClient;
using System.Threading.Tasks;
using Polly;
using Polly.Retry;
using FENMERO.ParadigmSqlRetry.Simmy;

namespace FENMERO.ParadigmSqlRetry.SqlServer
{
    /// <summary>
    /// Represents the methods to implement for SQL Server Retry.
    /// </summary>
    public class SqlServerRetry
    {
        /// <summary>
        /// Optional; OnRetry checks it for null before calling it.
        /// </summary>
        private readonly Action<RetryError> _onRetryError;
        private readonly Policy _sqlRetryPolicy;
        private readonly AsyncPolicy _sqlRetryAsyncPolicy;
        private readonly string _sqlServerConnectionString;

        /// <summary>Initializes a new instance of the <see cref="SqlServerRetry"/> class.</summary>
        /// <param name="sqlServerConnectionString">The connection string to use for SQL Server.</param>
        /// <param name="onRetryError">Executes when a retry needs to be made.</param>
        public SqlServerRetry(string sqlServerConnectionString, Action<RetryError> onRetryError) : this(sqlServerConnectionString, onRetryError, true, 8) { }

        /// <summary>Initializes a new instance of the <see cref="SqlServerRetry"/> class.</summary>
        /// <param name="sqlServerConnectionString">The connection string to use for SQL Server.</param>
        /// <param name="onRetryError">Executes when a retry needs to be made.</param>
        /// <param name="retryAllExceptions">If retry needs to happen for all exceptions.</param>
        /// <param name="retryCount">If the retry count is not zero, it retries upto retryCount number of times in a panic mode when a throttling occurs. </param>
        public SqlServerRetry(string sqlServerConnectionString, Action<RetryError> onRetryError, bool retryAllExceptions = true, int retryCount = 8) : 
            this(sqlServerConnectionString, onRetryError, retryAllExceptions, retryCount, false, 0) { }

        /// <summary>Initializes a new instance of the <see cref="SqlServerRetry"/> class that is given a connection string, the number of times to retry a call on failure, and an optional delegate to execute at each retry attempt.</summary>
        /// <param name="sqlServerConnectionString">The connection string to use for SQL Server.</param>
        /// <param name="onRetryError">Executes when a retry needs to be made.</param>
        /// <param name="retryAllExceptions">If retry needs to happen for all exceptions.</param>
        /// <param name="retryCount">If the retry count is not zero, it retries up to retryCount number of times in a panic mode when a throttling occurs. </param>
        /// <param name="enableChaos">Set to true to enable chaos policy (which simulates failure). To be used for unit testing</param>
        /// <param name="chaosRate">A number between 0 and 1.0. Used to set how frequently the chaos policy should fail. Applies only when enableChaos is set to true</param>
        /// <param name="chaosfailAtMostOnce">If set to true, and chaos policy is enabled (enableChaos = true), ensures chaos policy fails at most once. This is usually used for unit tests.</param>  
        public SqlServerRetry(string sqlServerConnectionString, Action<RetryError> onRetryError, bool retryAllExceptions = true, int retryCount = 8, bool enableChaos = false, double chaosRate = 0, bool chaosfailAtMostOnce = false)
        {
            _sqlServerConnectionString = sqlServerConnectionString;
            _onRetryError = onRetryError;

            //Create the policy that can be used to retry for longer periods in throttling situations and used to inject failures for testing

            // create the context for the policies to use
            var createPolicy = new CreatePolicy(new PolicyConfiguration(retryAllExceptions, retryCount), new ChaosConfiguration(enableChaos, chaosRate, chaosfailAtMostOnce));

            // chaosfailAtMostOnce also sets failFast, so in that mode the first retry waits zero
            // seconds and tests do not sleep.
            this._sqlRetryPolicy = createPolicy.Create(OnRetry, chaosfailAtMostOnce);
            this._sqlRetryAsyncPolicy = createPolicy.CreateAsync(OnRetry, chaosfailAtMostOnce);
        }

        /// <summary>
        /// Creates a new SQL connection, which is opened for the scope of the method passing returning the results obtained.
        /// </summary>
        /// <typeparam name="TResult">The return type of the method</typeparam>
        /// <param name="process">The method which uses the connection</param>
        /// <returns>The result of the method</returns>
        public TResult ExecuteWithRetry<TResult>(Func<SqlConnection, TResult> process)
             => this._sqlRetryPolicy.Execute(() =>
             {
                 // A fresh connection per attempt, so a retry never reuses a connection left
                 // broken by the failed attempt.
                 using (var conn = new SqlConnection(this._sqlServerConnectionString))
                 {
                     conn.Open();
                     return process(conn);
                 }
             });
        /// <summary>
        /// Creates a new SQL connection, which is opened for the scope of the method
        /// </summary>
        /// <typeparam name="TResult">The return type of the method</typeparam>
        /// <param name="process">The task which uses the connection and returns a task</param>
        /// <returns>A Task object that represents the asynchronous operation</returns>
        public async Task<TResult> ExecuteWithRetryAsync<TResult>(Func<SqlConnection, Task<TResult>> process)
            => await _sqlRetryAsyncPolicy.ExecuteAsync(async () =>
            {
                // Disposed at the end of each attempt, before the policy waits and retries.
                using var conn = new SqlConnection(_sqlServerConnectionString);

                await conn.OpenAsync();

                return await process(conn);
            });

        /// <summary>
        /// Creates a new SQL connection, which is opened for the scope of the method
        /// </summary>
        /// <param name="process">The method which uses the connection</param>
        public void ExecuteWithRetry(Action<SqlConnection> process)
           => this._sqlRetryPolicy.Execute(() =>
           {
               // New connection per attempt; the whole process runs again on retry, so it should
               // tolerate repeating.
               using var conn = new SqlConnection(this._sqlServerConnectionString);
               conn.Open();
               process(conn);
           });

        /// <summary>
        /// Creates a new SQL connection, with an associated transaction, which is opened for the scope of the method passing returning the results obtained.
        /// </summary>
        /// <typeparam name="TResult">The return type of the method</typeparam>
        /// <param name="process">The method which uses the connection</param>
        /// <returns>The result of the method</returns>
        public TResult ExecuteWithRetry<TResult>(Func<SqlConnection, SqlTransaction, TResult> process)
            => this._sqlRetryPolicy.Execute(() =>
            {
                // Each attempt gets its own connection and transaction, so a retry starts from a
                // clean transaction.
                using var conn = new SqlConnection(this._sqlServerConnectionString);
                conn.Open();

                // If process or Commit throws, disposing the uncommitted transaction rolls it back
                // before the retry.
                using var trans = conn.BeginTransaction();

                var result = process(conn, trans);

                // Commit is inside the retried block, so a transient failure during commit reruns
                // the whole process.
                trans.Commit();

                return result;
            });

        /// <summary>
        /// Creates a new SQL connection, with an associated transaction, which is opened for the scope of the method
        /// </summary>
        /// <param name="process">The method which uses the connection</param>
        public void ExecuteWithRetry(Action<SqlConnection, SqlTransaction> process)
           => this._sqlRetryPolicy.Execute(() =>
           {
               // Same per-attempt connection and transaction as the result-returning overload.
               using var conn = new SqlConnection(this._sqlServerConnectionString);
               conn.Open();

               using var trans = conn.BeginTransaction();

               process(conn, trans);

               // Without a Commit, disposal rolls the work back; an exception from process skips
               // this line.
               trans.Commit();
           });

        /// <summary>
        /// Creates a new SQL connection, which is opened for the scope of the method
        /// </summary>
        /// <typeparam name="TResult">The return type of the method</typeparam>
        /// <param name="process">The task which uses the connection and transaction, and returns a task</param>
        /// <returns>A Task object that represents the asynchronous operation</returns>
        public async Task<TResult> ExecuteWithRetryAsync<TResult>(Func<SqlConnection, SqlTransaction, Task<TResult>> process)
            => await _sqlRetryAsyncPolicy.ExecuteAsync(
                async () =>
                {
                    // Per-attempt connection, disposed when the lambda completes or throws.
                    using var conn = new SqlConnection(_sqlServerConnectionString);

                    await conn.OpenAsync();

                    // Begun synchronously after the async open; a fault before Commit rolls back
                    // on disposal.
                    using var trans = conn.BeginTransaction();

                    var result = await process(conn, trans);

                    trans.Commit();

                    return result;
                });

        /// <summary>
        /// Returns the results of the passed in method, while passing an object that contains the method to execute to open a new connection to SQL Server.
        /// </summary>
        /// <typeparam name="TResult">The return type of the method</typeparam>
        /// <param name="process">The method which uses the object to connect to SQL Server.</param>
        /// <returns>The result of the method.</returns>
        public TResult ExecuteWithRetry<TResult>(Func<OnDemandConnection, TResult> process)
            => this._sqlRetryPolicy.Execute(() =>
            {
                // The connection opens only if process reads Connection, and closes at the end of
                // each attempt.
                using var conn = new OnDemandConnection(this._sqlServerConnectionString);
                return process(conn);
            });

        /// <summary>
        /// Executes the method which has a connection available for use which is opened on demand
        /// </summary>
        /// <param name="process">The method which uses the connection</param>
        public void ExecuteWithRetry(Action<OnDemandConnection> process)
          => this._sqlRetryPolicy.Execute(() =>
          {
              using var conn = new OnDemandConnection(this._sqlServerConnectionString);
              process(conn);
          });

        /// <summary>
        /// Creates a new SQL connection, which is opened for the scope of the method
        /// </summary>
        /// <param name="process">The method which uses the connection</param>
        public void Execute(Action<SqlConnection> process)
        {
            // No retry policy and no Open call here; the callback must open the connection itself.
            using var conn = new SqlConnection(this._sqlServerConnectionString);
            process(conn);
        }

        /// <summary>
        /// Creates a new SQL connection, which is opened for the scope of the method passing returning the results obtained.
        /// </summary>
        /// <typeparam name="TResult">The return type of the method</typeparam>
        /// <param name="process">The method which uses the connection</param>
        /// <returns>The result of the method</returns>
        public TResult Execute<TResult>(Func<SqlConnection, TResult> process)
        {
            // Same as the void overload: no retries and the connection is passed in unopened.
            using (var conn = new SqlConnection(this._sqlServerConnectionString))
            {
                return process(conn);
            }
        }

        /// <summary>
        /// Adapts the Polly retry callback to RetryError; the context is not used.
        /// </summary>
        private void OnRetry(Exception error, TimeSpan currentSleepDuration, Context context)
        {
            _onRetryError?.Invoke(new RetryError(error, currentSleepDuration));
        }
    }
}
