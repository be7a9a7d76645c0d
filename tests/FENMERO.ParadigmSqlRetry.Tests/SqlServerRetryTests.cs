/*
 * Tests SqlServerRetry with a process delegate that throws a scripted run of exceptions and then
 * returns how many times it was called. Every retry is passed to a callback that appends it to
 * _retries, so tests can count retries and inspect them. The cases cover which exception types and
 * SQL error numbers are retried, how retryAll changes that, the circuit breaker's tag on an
 * exception after retries run out, and chaos mode's single injected failure. NewSqlException
 * builds SqlException instances through non-public members.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using FENMERO.ParadigmSqlRetry;
using FENMERO.ParadigmSqlRetry.SqlServer;
using Xunit;

namespace FENMERO.ParadigmSqlRetry.Tests
{
    public class SqlServerRetryTests
    {
        /// <summary>
        /// Key in Exception.Data that marks an error the retry gave up on.
        /// </summary>
        private const string CircuitBreakerName = "FENMERO.ParadigmSqlRetry.SqlServer.Retry.CircuitBreaker";
        private const string NoServer = "Server=127.0.0.1,1;Database=none;Connect Timeout=1";

        /// <summary>
        /// xUnit makes a new class instance for each test, so each test sees only its own retries
        /// here.
        /// </summary>
        private readonly List<RetryError> _retries = new List<RetryError>();

        // chaosfailAtMostOnce also makes the first wait zero, so these tests do not sleep.
        private SqlServerRetry Retry(bool retryAll, int retryCount, bool chaos = false)
            => new SqlServerRetry(NoServer, _retries.Add, retryAll, retryCount, chaos, chaos ? 1.0 : 0, true);

        /// <summary>Runs a process that throws the given failures in turn, then returns the number of calls.</summary>
        private static int Run(SqlServerRetry retry, params Exception[] failures)
        {
            // Counts every call, failed or not: with one scripted failure, the first call throws
            // and the second returns 2.
            var calls = 0;
            return retry.ExecuteWithRetry((OnDemandConnection c) =>
            {
                if (calls < failures.Length)
                    throw failures[calls++];
                return ++calls;
            });
        }

        [Fact]
        public void TransientFailure_IsRetried_AndReportedToTheCallback()
        {
            // Not retryAll and a count of 3: the timeout is retried once, and the second call
            // succeeds.
            Assert.Equal(2, Run(Retry(false, 3), new TimeoutException("busy")));
            var retry = Assert.Single(_retries);
            Assert.IsType<TimeoutException>(retry.Error);
            Assert.Equal(TimeSpan.Zero, retry.CurrentSleepDuration);
        }

        [Fact]
        public void RetriesExhausted_GivesUp_WithTheErrorTaggedByTheCircuitBreaker()
        {
            var calls = 0;
            var retry = Retry(true, 1);
            // retryAll with a count of 1 allows the first call plus one retry, which is 2 calls
            // before giving up.
            var ex = Assert.Throws<ApplicationException>(() => retry.ExecuteWithRetry((OnDemandConnection c) => { calls++; throw new ApplicationException("down"); }));
            Assert.Equal(2, calls);
            // Data stores a boxed true under the breaker's key.
            Assert.Equal(true, ex.Data[CircuitBreakerName]);

            // An error already tagged by a breaker is not retried again.
            calls = 0;
            // Rethrowing the already tagged exception stops the retry after the first call.
            Assert.Throws<ApplicationException>(() => retry.ExecuteWithRetry((OnDemandConnection c) => { calls++; throw ex; }));
            Assert.Equal(1, calls);
        }

        /// <summary>
        /// With retryAll, ArgumentException is retried but InvalidOperationException is not;
        /// without it, ArgumentException is not retried either.
        /// </summary>
        [Theory]
        [InlineData(true, typeof(ArgumentException), 2)]
        [InlineData(true, typeof(InvalidOperationException), 1)]
        [InlineData(false, typeof(ArgumentException), 1)]
        public void WhichErrorsAreRetried_DependsOnRetryAllExceptions(bool retryAll, Type error, int calls)
        {
            var retry = Retry(retryAll, 3);
            // An expected count of 1 means the first failure escapes without a retry.
            if (calls == 1)
                Assert.Throws(error, () => Run(retry, (Exception)Activator.CreateInstance(error)));
            else
                Assert.Equal(calls, Run(retry, (Exception)Activator.CreateInstance(error)));
        }

        /// <summary>
        /// 1205 is retried and 2627 is not; with number 0 and class 20, only the first message is
        /// retried.
        /// </summary>
        [Theory]
        [InlineData(1205, 14, "deadlock", true)]
        [InlineData(2627, 14, "duplicate key", false)]
        [InlineData(0, 20, "A SEVERE error occurred on the current command.  The results, if any, should be discarded.", true)]
        [InlineData(0, 20, "Another error.", false)]
        public void SqlErrors_AreRetriedByNumber(int number, byte errorClass, string message, bool retried)
        {
            var sqlEx = NewSqlException(number, errorClass, message);
            var retry = Retry(false, 3);
            if (retried)
                Assert.Equal(2, Run(retry, sqlEx));
            else
                Assert.Same(sqlEx, Assert.Throws<SqlException>(() => Run(retry, sqlEx)));
        }

        [Fact]
        public void ChaosMode_InjectsOneFailure_ThatTheRetryPolicyAbsorbs()
        {
            // No failures are scripted, so the only retry comes from the injected timeout, and the
            // single call returns 1.
            Assert.Equal(1, Run(Retry(false, 3, chaos: true)));
            Assert.IsType<TimeoutException>(Assert.Single(_retries).Error);
        }

        // SqlException has no public constructor; Mono's System.Data builds one from an error list.
        private static SqlException NewSqlException(int number, byte errorClass, string message)
        {
            var flags = BindingFlags.NonPublic | BindingFlags.Instance;
            // Arguments in order: number, state, class, server, message, procedure, line number
            // and a null last argument.
            var error = (SqlError)typeof(SqlError).GetConstructors(flags).First(c => c.GetParameters().Length == 8)
                .Invoke(new object[] { number, (byte)0, errorClass, "server", message, "proc", 1, null });
            var errors = (SqlErrorCollection)Activator.CreateInstance(typeof(SqlErrorCollection), true);
            typeof(SqlErrorCollection).GetMethod("Add", flags).Invoke(errors, new object[] { error });
            // The static CreateException factory wraps the error collection in a SqlException.
            return (SqlException)typeof(SqlException).GetMethod("CreateException", BindingFlags.NonPublic | BindingFlags.Static, null,
                new[] { typeof(SqlErrorCollection), typeof(string) }, null).Invoke(null, new object[] { errors, "1" });
        }
    }
}
